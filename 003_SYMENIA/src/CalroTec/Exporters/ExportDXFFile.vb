' Converts a list of layers of 3D geometry into an ASCII DXF drawing, written as group-code and
' value line pairs. A caller fills Layers, often through GetLayer and the nested Layer class, then
' calls Write with a file name or a memory stream. Write switches the thread to
' culture-independent number formatting, reorders the layers, and emits the HEADER, TABLES and
' ENTITIES sections and the EOF marker in that order. Each entity writer funnels through
' WritePair, so all output shares the same padded group codes and six-decimal coordinates.
' Progress and completion are reported through events, and the Abort flag, which may be set while
' the export runs, stops it between layers; a 255-entry RGB table built in the constructor lets
' GetACIfromRGB map a color to the nearest color index.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels
Imports System.IO

Namespace CalroTec.Exporters
''' <summary>
''' One instance holds the layer list, the abort flag and the color table. A Write call reorders the
''' shared layer list in place, so a second Write on the same instance starts from the already
''' regrouped order rather than the order the caller built.
''' </summary>
Public Class ExportDXFFile

#Region "Delegates"
    ''' <summary>
    ''' Raised with 0 when Write starts and afterwards from WriteEntitiesSection whenever the
    ''' rounded percentage changes or 500 ms have passed. The percentage counts layers finished
    ''' before the current one, so the last value raised is not guaranteed to reach 100; rely on
    ''' ExportComplete for the end.
    ''' </summary>
    Public Event ExportProgress(percent As Integer)
    ''' <summary>
    ''' Raised exactly once per export from the Finally block, after the writer is closed and the
    ''' culture restored. The argument is Not Abort, so it is False both when a caller requested an
    ''' abort and when an exception was caught and turned into an abort.
    ''' </summary>
    Public Event ExportComplete(success As Boolean)
#End Region

#Region "Constructors"
    ''' <summary>
    ''' The color table must exist before GetACIfromRGB is called, because that function indexes the
    ''' dictionary directly; building it here means any new instance can convert colors at once.
    ''' </summary>
    Public Sub New()
        'Initialize ACI 255 dictionary
        InitColorIndex()
    End Sub
#End Region

#Region "Fields"

    ''' <summary>
    ''' Right-aligns a group code in a field three characters wide, as fixed DXF layouts show it: 0
    ''' becomes "  0", 62 becomes " 62", and 999 or 210 keep their three digits. Each GC_ field
    ''' below is formatted once with it when the instance is created.
    ''' </summary>
    Private ReadOnly _fmtGroupCode As String = "{0,3}"
    ''' <summary>
    ''' Writes an integer as plain digits with no grouping, for example 192 becomes "192"; used for
    ''' flags, counts and face indices.
    ''' </summary>
    Private ReadOnly _fmtInt As String = "{0:D}"
    ''' <summary>
    ''' Fixed-point with six decimals, so 1.5 becomes "1.500000" and -2.5 becomes "-2.500000". The
    ''' decimal separator still comes from the current culture, which is why Write swaps in a
    ''' culture-independent NumberFormatInfo before any of these strings are built.
    ''' </summary>
    Private ReadOnly _fmtDbl As String = "{0:F6}"

    ''' <summary>
    ''' Group code 0 opens every record in the file: sections, table entries, entities, SEQEND and
    ''' EOF. Readers treat a new code 0 as the end of the previous record, so the pairs of one
    ''' record must stay together and in sequence.
    ''' </summary>
    Private ReadOnly GC_ENTITY_TYPE_NAME As String = String.Format(_fmtGroupCode, 0)
    Private ReadOnly GC_TEXT As String = String.Format(_fmtGroupCode, 1)
    Private ReadOnly GC_NAME As String = String.Format(_fmtGroupCode, 2)
    Private ReadOnly GC_DESCRIPTION_TEXT As String = String.Format(_fmtGroupCode, 3)
    ''' <summary>
    ''' Group 6 names a linetype on an entity. The entity writers only emit it for the dotted,
    ''' dashed and dash-dot styles; leaving it out makes the entity use its layer's linetype, which
    ''' the layer table sets to CONTINUOUS.
    ''' </summary>
    Private ReadOnly GC_TYPE_NAME As String = String.Format(_fmtGroupCode, 6)
    ''' <summary>
    ''' Group 8 places the entity on a layer by name; the name must match an entry written in the
    ''' LAYER table for the entity to pick up that layer's settings.
    ''' </summary>
    Private ReadOnly GC_LAYER_NAME As String = String.Format(_fmtGroupCode, 8)
    ''' <summary>
    ''' Codes 72, 73 and 40 are reused with different meanings depending on the record: in LTYPE
    ''' entries they are the alignment code, the number of dash elements and the total pattern
    ''' length, while 40 is also the TEXT height and the CIRCLE radius, and 72 is also the polyface
    ''' face count.
    ''' </summary>
    Private ReadOnly GC_TABLE_SETTINGS As String = String.Format(_fmtGroupCode, 72)
    Private ReadOnly GC_TABLE_SETTINGS2 As String = String.Format(_fmtGroupCode, 73)
    Private ReadOnly GC_TABLE_SETTINGS3 As String = String.Format(_fmtGroupCode, 40)
    ''' <summary>
    ''' Group 49 is repeated once per dash element of a linetype, in pattern order; a positive
    ''' length is a drawn dash, a negative one a gap and zero a dot.
    ''' </summary>
    Private ReadOnly GC_LTYPE_LENGTH As String = String.Format(_fmtGroupCode, 49)
    ''' <summary>
    ''' Codes 10/20/30 hold the first point of an entity, 11/21/31 the second, and 12/22/32 and
    ''' 13/23/33 the third and fourth corners used by SOLID.
    ''' </summary>
    Private ReadOnly GC_X0 As String = String.Format(_fmtGroupCode, 10)
    Private ReadOnly GC_Y0 As String = String.Format(_fmtGroupCode, 20)
    Private ReadOnly GC_Z0 As String = String.Format(_fmtGroupCode, 30)
    Private ReadOnly GC_X1 As String = String.Format(_fmtGroupCode, 11)
    Private ReadOnly GC_Y1 As String = String.Format(_fmtGroupCode, 21)
    Private ReadOnly GC_Z1 As String = String.Format(_fmtGroupCode, 31)
    Private ReadOnly GC_X2 As String = String.Format(_fmtGroupCode, 12)
    Private ReadOnly GC_Y2 As String = String.Format(_fmtGroupCode, 22)
    Private ReadOnly GC_Z2 As String = String.Format(_fmtGroupCode, 32)
    Private ReadOnly GC_X3 As String = String.Format(_fmtGroupCode, 13)
    Private ReadOnly GC_Y3 As String = String.Format(_fmtGroupCode, 23)
    Private ReadOnly GC_Z3 As String = String.Format(_fmtGroupCode, 33)
    ''' <summary>
    ''' Group 62 gives each entity an explicit color index, so entity colors do not depend on the
    ''' layer color even though the layer table also writes one.
    ''' </summary>
    Private ReadOnly GC_COLOR_INDEX As String = String.Format(_fmtGroupCode, 62)
    ''' <summary>
    ''' Group 70 is shared by GC_VERTEX_FLAGS and GC_FLAGS; which meaning applies depends on whether
    ''' it follows a VERTEX, a POLYLINE or a table record.
    ''' </summary>
    Private ReadOnly GC_VERTEX_FLAGS As String = String.Format(_fmtGroupCode, 70)
    ''' <summary>
    ''' Group 66 with value 1 tells readers that VERTEX records follow the POLYLINE header and run
    ''' until the matching SEQEND.
    ''' </summary>
    Private ReadOnly GC_POLYLINE_VERTICES_FOLLOW As String = String.Format(_fmtGroupCode, 66)
    Private ReadOnly GC_FLAGS As String = String.Format(_fmtGroupCode, 70)
    ''' <summary>
    ''' On a polyface POLYLINE header, 71 and 72 carry the vertex count and face count; on a face
    ''' VERTEX record the same codes, plus 73, carry the 1-based indices of its corners, which is
    ''' why the pairs of names share values.
    ''' </summary>
    Private ReadOnly GC_POLYLINE_POLYGON_MESH_M_COUNT As String = String.Format(_fmtGroupCode, 71)
    Private ReadOnly GC_POLYLINE_POLYGON_MESH_N_COUNT As String = String.Format(_fmtGroupCode, 72)
    Private ReadOnly GC_POLYFACE_VERTEX_V1 As String = String.Format(_fmtGroupCode, 71)
    Private ReadOnly GC_POLYFACE_VERTEX_V2 As String = String.Format(_fmtGroupCode, 72)
    Private ReadOnly GC_POLYFACE_VERTEX_V3 As String = String.Format(_fmtGroupCode, 73)
    Private ReadOnly GC_POLYFACE_VERTEX_V4 As String = String.Format(_fmtGroupCode, 74)
    Private ReadOnly GC_POINT_EXTRUSION_DIRECTION_X As String = String.Format(_fmtGroupCode, 210)
    Private ReadOnly GC_POINT_EXTRUSION_DIRECTION_Y As String = String.Format(_fmtGroupCode, 220)
    Private ReadOnly GC_POINT_EXTRUSION_DIRECTION_Z As String = String.Format(_fmtGroupCode, 230)
    ''' <summary>
    ''' Group 999 is a comment line that readers skip; the header uses it for the creator text.
    ''' </summary>
    Private ReadOnly GC_COMMENT As String = String.Format(_fmtGroupCode, 999)
    ''' <summary>
    ''' Vertex flag bits, combined with Or: a polyface mesh vertex uses 64 Or 128 = 192, while a
    ''' face record uses 128 alone, and a 3D polyline vertex uses 32.
    ''' </summary>
    Private ReadOnly VF_NONE As Integer = 0
    Private ReadOnly VF_3D_POLYLINE_VERTEX As Integer = 32
    Private ReadOnly VF_3D_POLYGON_MESH As Integer = 64
    Private ReadOnly VF_POLYFACE_MESH_VERTEX As Integer = 128
    ''' <summary>
    ''' Polyline flag bits: 1 closes the polyline, 8 marks it as 3D and 64 marks a polyface mesh;
    ''' WritePolygon combines 1 Or 8 = 9 for a closed 3D outline.
    ''' </summary>
    Private ReadOnly PLF_NONE As Integer = 0
    Private ReadOnly PLF_CLOSED_POLYLINE As Integer = 1
    Private ReadOnly PLF_3D_POLYLINE As Integer = 8
    Private ReadOnly PLF_3D_POLYGON_MESH As Integer = 16
    Private ReadOnly PLF_3D_POLYFACE_MESH As Integer = 64

    Private _notSaved As Boolean = True
    ''' <summary>
    ''' Backing field for Abort; read and written only through the property so the memory barriers
    ''' apply across threads.
    ''' </summary>
    Private _abort As Boolean = False

    ''' <summary>
    ''' The list that Layers exposes and that every section writer iterates. The getter returns this
    ''' same instance, so the reordering done by reGroupLayers is visible to the caller; if it is
    ''' replaced with Nothing, Write fails inside its Try block and reports an aborted export.
    ''' </summary>
    Private _layers As List(Of Layer) = New List(Of Layer)
    ''' <summary>
    ''' Only changes the text of the creator comment written in the header; no geometry is affected.
    ''' </summary>
    Private _includeWatermark As Boolean = False

    'Autocad color index
    Private _ColorIndexDic As Dictionary(Of Short, List(Of Short)) = Nothing

#End Region

#Region "Properties"
    ''' <summary>
    ''' Memory barriers before the write and after the read let a flag set on one thread be seen by
    ''' the export loop running on another. Write resets the flag to False when it starts, so a
    ''' request made before the call is discarded; after Write returns, True means the export was
    ''' cancelled or failed.
    ''' </summary>
    Public Property Abort As Boolean
        Get
            Dim val As Boolean = _abort
            System.Threading.Thread.MemoryBarrier()
            Return val
        End Get
        Set(value As Boolean)
            System.Threading.Thread.MemoryBarrier()
            _abort = value
        End Set
    End Property
    ''' <summary>
    ''' The setter replaces the whole list; the getter hands out the live list, so adding layers to
    ''' it after Write begins changes what the running export iterates.
    ''' </summary>
    Public Property Layers() As List(Of Layer)
        Get
            Return _layers
        End Get
        Set(value As List(Of Layer))
            _layers = value
            _notSaved = True
        End Set
    End Property
    ''' <summary>
    ''' Read by WriteHeaderSection when the creator comment is built.
    ''' </summary>
    Public Property IncludeWatermark As Boolean
        Get
            Return _includeWatermark
        End Get
        Set(value As Boolean)
            _includeWatermark = value
        End Set
    End Property
#End Region

#Region "Classes"
    ''' <summary>
    ''' A bag of optional geometry collections that share one name, color and line style. Any
    ''' collection left as Nothing is skipped, several kinds may coexist on one layer, and
    ''' WriteEntitiesSection writes them in a fixed order: region, polylines, polygon, line
    ''' segments, mesh, grid, scatter, triangles, text, then symbols.
    ''' </summary>
    Public Class Layer
        ''' <summary>
        ''' Written as the DXF layer name in the table and on every entity of this layer, and
        ''' matched exactly and case-sensitively by IsLayerExists and GetLayer. reGroupLayers also
        ''' tests it for "ARROW" and "SYMBOL", and calls Contains on it, so it must not be Nothing.
        ''' </summary>
        Public Name As String = ""
        ''' <summary>
        ''' Written into the layer table and passed as the explicit color of each entity on the
        ''' layer unless a per-item entry in TriangleColorIndexList overrides it.
        ''' </summary>
        Public ColorIndex As Integer = 1
        ''' <summary>
        ''' Applied to Region, Polylines, LineSegments and Grid output only; polygons, meshes,
        ''' triangles, text and symbols ignore it. DASH_DOT and DASH_DOT_DOT both map to the single
        ''' DASHDOT linetype.
        ''' </summary>
        Public LineStyle As SVSCAD.CADDEF.SYMENIA_LINE_STYLE = SVSCAD.CADDEF.SYMENIA_LINE_STYLE.SOLID

        ''' <summary>
        ''' A region is a closed polygon with a fill color.
        ''' </summary>
        Public Region As Polygon3d = Nothing

        ''' <summary>
        ''' A list of polylines, each element of the list is a polyline.
        ''' A polyline is defined by an unclosed polygon.
        ''' </summary>
        Public Polylines As List(Of Polygon3d) = Nothing

        ''' <summary>
        ''' A polygon is defined by an closed polygon.
        ''' </summary>
        Public Polygon As Polygon3d = Nothing

        ''' <summary>
        ''' Line segments are groups of 2 point pairs.
        ''' </summary>
        Public LineSegments As Polygon3d = Nothing

        ''' <summary>
        ''' Mesh points are meshes represented as a triangle soup of 3 points. 
        ''' </summary>
        Public MeshPoints As Polygon3d = Nothing

        ''' <summary>
        ''' Mesh indexes are the indexing of mesh points. 
        ''' </summary>
        Public MeshIndexes As List(Of Integer) = Nothing

        ''' <summary>
        ''' Indicates if MeshPoints contains triangle soup (should be false) or
        ''' or if MeshPoints contains a list of the unique set of mesh points,
        ''' and MeshIndexes cotnains the triangle soup of indexes into MeshPoints
        ''' </summary>
        Public IsMeshIndexed As Boolean = False

        ''' <summary>
        ''' Grids are defined by a mesh of polylines. 
        ''' GridX are sorted in increasing order to define polylines
        ''' GridY are sorted in increasing order to define orthogonal polylines
        ''' GridZ provides the height of the polylines (one-to-one correspondance with the flattened GridX-GridY)
        ''' </summary>
        Public GridX As List(Of Double) = Nothing
        Public GridY As List(Of Double) = Nothing
        ''' <summary>
        ''' GridZ is read row by row with X varying fastest, so it needs at least GridX.Count *
        ''' GridY.Count values; with 3 X values and 2 Y values, the point at x index 1 and y index 1
        ''' reads GridZ(1 * 3 + 1) = GridZ(4). WriteEntitiesSection only checks GridX, so GridY and
        ''' GridZ must be set whenever GridX is.
        ''' </summary>
        Public GridZ As List(Of Double) = Nothing

        ''' <summary>
        ''' Scatter plots is defined by a series of points 
        ''' </summary>
        Public Scatter As Polygon3d = Nothing

        ''' <summary>
        ''' Lists are required for text
        ''' </summary>
        Public TextCoords As Polygon3d = Nothing
        ''' <summary>
        ''' Must have the same count as TextCoords; if the counts differ, none of the layer's text
        ''' is written.
        ''' </summary>
        Public TextString As List(Of String) = Nothing
        ''' <summary>
        ''' Optional per-string heights matched by position; a missing list or a shorter list falls
        ''' back to 8.25 for the strings without an entry.
        ''' </summary>
        Public TextSize As List(Of Single) = Nothing

        ''' <summary>
        ''' Triangles have a list of polygons, all with the same color.
        ''' </summary>
        Public Triangles As List(Of Polygon3d) = Nothing
        ''' <summary>
        ''' Matched by position to Triangles, and also reused by position for TextString and
        ''' SymbolCoords items on the same layer; positions beyond its end use ColorIndex.
        ''' </summary>
        Public TriangleColorIndexList As List(Of Integer) = Nothing

        ''' <summary>
        ''' Symbols are required for points
        ''' </summary>
        Public Symbols As List(Of GeneralDEF.POINT_SYMBOL) = Nothing
        ''' <summary>
        ''' Must have the same count as Symbols; each position pairs one symbol kind with one
        ''' center, and every symbol is drawn at a fixed size of 6.
        ''' </summary>
        Public SymbolCoords As Polygon3d = Nothing

    End Class
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' The writer created here is closed in the Finally block, which also closes the MemoryStream;
    ''' callers should read the bytes with members that still work on a closed MemoryStream, such as
    ''' ToArray. StreamWriter defaults to UTF-8, so non-ASCII layer names or text become multi-byte
    ''' sequences.
    ''' </summary>
    Public Sub Write(data As MemoryStream)
        Write(New StreamWriter(data))
    End Sub

    ''' <summary>
    ''' The StreamWriter is created before the inner Write enters its Try block, so an invalid path
    ''' or locked file throws straight to the caller without a message box or ExportComplete event.
    ''' An existing file at the path is overwritten.
    ''' </summary>
    Public Sub Write(filename As String)
        Write(New StreamWriter(filename))
        ' Abort is True here both after a requested cancel and after a caught exception, so a
        ' partial file is removed in either case; the writer has already been closed by then,
        ' which releases the file for deletion.
        If (Abort = True) Then
            'If this is a file, and an abort was requested, delete the output file
            If (File.Exists(filename)) Then
                File.Delete(filename)
            End If
        End If
    End Sub
#End Region

#Region "Private Functions"
    ''' <summary>
    ''' General function that creates a DXF file
    ''' </summary>
    ''' <param name="sw"></param>
    ''' <remarks></remarks>
    ''' 
    Private Sub Write(sw As StreamWriter)
        ' Stays Nothing until the culture is captured, so the Finally block only restores a
        ' culture that was actually saved.
        Dim tempCulture As Globalization.CultureInfo = Nothing

        Try
            ' Clears any stale request left from a previous run; from here on only a new request
            ' or a caught exception sets it.
            Me.Abort = False
            RaiseEvent ExportProgress(0)

            'Save culture and prepare proper number formatting
            'Using specific culture invariant formatting will not overwrite the date and other details which should take on the current culture's representation
            tempCulture = Globalization.CultureInfo.CurrentCulture
            ' A fresh NumberFormatInfo uses culture-independent symbols, so numbers come out with
            ' "." as the decimal separator whatever the user's settings. Under a culture that uses
            ' a comma, 1.5 would otherwise be written as "1,500000", which a DXF reader would not
            ' parse as one value. Dates and other formats keep the cloned culture's rules.
            Dim modCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture.Clone
            modCulture.NumberFormat = New Globalization.NumberFormatInfo
            Threading.Thread.CurrentThread.CurrentCulture = modCulture

            'Re-group layers
            reGroupLayers()

            'DXF main sections
            WriteHeaderSection(sw)
            ' The section order matters: the TABLES section defines the linetypes and layers that
            ' entities reference by name, so it must precede ENTITIES, and EOF must be the last
            ' record. reGroupLayers runs before both, so the layer table and the entity order
            ' follow the regrouped sequence.
            WriteLayersSection(sw)
            WriteEntitiesSection(sw)
            WriteEOF(sw)

        Catch ex As Exception
            ' Exceptions are not rethrown. The full exception text goes to the user and the export
            ' is marked aborted, so callers learn of the failure only through Abort,
            ' ExportComplete, or the file overload deleting its output.
            MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("TR_ExportToDXF"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Abort = True
        Finally
            ' Closing flushes any buffered output and releases the file before Write(filename) may
            ' delete it.
            If (sw IsNot Nothing) Then
                sw.Close()
            End If
            ' Restoring here, in the Finally block, puts the user's culture back even when writing
            ' threw part-way.
            If (tempCulture IsNot Nothing) Then
                System.Threading.Thread.CurrentThread.CurrentCulture = tempCulture
            End If

            ' Raised last, so handlers see a closed file and the original culture.
            RaiseEvent ExportComplete(Not Me.Abort)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one DXF pair as two lines, the code then the value; every record in the file is built
    ''' from calls to this method, in order.
    ''' </summary>
    Private Sub WritePair(groupCode As String, value As String, sw As StreamWriter)
        sw.WriteLine(groupCode)
        sw.WriteLine(value)
    End Sub

    ''' <summary>
    ''' Writes one VERTEX record with its layer, color, position and flags. A Nothing element writes
    ''' nothing at all, so the number of VERTEX records written can be lower than the collection's
    ''' count.
    ''' </summary>
    Private Sub WriteVertex(v As Geometry.Vector3d, vertexFlags As Integer, layerName As String, colorIndex As Integer, sw As StreamWriter)
        If Not (v Is Nothing) Then
            WritePair(GC_ENTITY_TYPE_NAME, "VERTEX", sw)
            WritePair(GC_LAYER_NAME, layerName, sw)
            WritePair(GC_COLOR_INDEX, colorIndex.ToString(), sw)
            WritePair(GC_X0, String.Format(_fmtDbl, v.X), sw)
            WritePair(GC_Y0, String.Format(_fmtDbl, v.Y), sw)
            WritePair(GC_Z0, String.Format(_fmtDbl, v.Z), sw)
            WritePair(GC_VERTEX_FLAGS, String.Format(_fmtInt, vertexFlags), sw)
        End If
    End Sub

    ''' <summary>
    ''' Writes a POINT entity for one scatter position; Nothing elements are skipped.
    ''' </summary>
    Private Sub WritePoint(v As Geometry.Vector3d, layerName As String, colorIndex As Integer, sw As StreamWriter)
        If Not (v Is Nothing) Then
            WritePair(GC_ENTITY_TYPE_NAME, "POINT", sw)
            WritePair(GC_LAYER_NAME, layerName, sw)
            WritePair(GC_COLOR_INDEX, colorIndex.ToString(), sw)
            WritePair(GC_X0, String.Format(_fmtDbl, v.X), sw)
            WritePair(GC_Y0, String.Format(_fmtDbl, v.Y), sw)
            WritePair(GC_Z0, String.Format(_fmtDbl, v.Z), sw)
        End If
    End Sub

    ''' <summary>
    ''' A polyface face is itself a VERTEX record: its position is always the origin, its flags are
    ''' 128 alone (not the 192 of real vertices), and groups 71 to 73 give the 1-based positions of
    ''' its corners in the VERTEX list written just before it. Group 74 is never written, so each
    ''' face is a triangle.
    ''' </summary>
    Private Sub WriteMeshFace(ix As Integer, iy As Integer, iz As Integer, layerName As String, colorIndex As Integer, sw As StreamWriter)
        WritePair(GC_ENTITY_TYPE_NAME, "VERTEX", sw)
        WritePair(GC_LAYER_NAME, layerName, sw)
        WritePair(GC_COLOR_INDEX, colorIndex.ToString(), sw)
        WritePair(GC_X0, String.Format(_fmtDbl, 0.0), sw)
        WritePair(GC_Y0, String.Format(_fmtDbl, 0.0), sw)
        WritePair(GC_Z0, String.Format(_fmtDbl, 0.0), sw)
        WritePair(GC_VERTEX_FLAGS, String.Format(_fmtInt, VF_POLYFACE_MESH_VERTEX), sw)
        WritePair(GC_POLYFACE_VERTEX_V1, String.Format(_fmtInt, ix), sw)
        WritePair(GC_POLYFACE_VERTEX_V2, String.Format(_fmtInt, iy), sw)
        WritePair(GC_POLYFACE_VERTEX_V3, String.Format(_fmtInt, iz), sw)

    End Sub

    ''' <summary>
    ''' Writes one LINE entity from v1 to v2. The optional group 6 is written right after the entity
    ''' type; SOLID and any style not listed produce no group 6, leaving the line on its layer's
    ''' linetype. The names used must match the LTYPE entries defined in WriteLayersSection.
    ''' </summary>
    Private Sub WriteLine(v1 As Geometry.Vector3d, v2 As Geometry.Vector3d, layerName As String, colorIndex As Integer, linestyle As SVSCAD.CADDEF.SYMENIA_LINE_STYLE, sw As StreamWriter)
        WritePair(GC_ENTITY_TYPE_NAME, "LINE", sw)
        Select Case linestyle
            Case SVSCAD.CADDEF.SYMENIA_LINE_STYLE.DOTTED
                WritePair(GC_TYPE_NAME, "DOT", sw)
            Case SVSCAD.CADDEF.SYMENIA_LINE_STYLE.DASH_DOT, SVSCAD.CADDEF.SYMENIA_LINE_STYLE.DASH_DOT_DOT
                WritePair(GC_TYPE_NAME, "DASHDOT", sw)
            Case SVSCAD.CADDEF.SYMENIA_LINE_STYLE.DASHED
                WritePair(GC_TYPE_NAME, "DASH", sw)
            Case Else
        End Select

        WritePair(GC_LAYER_NAME, layerName, sw)
        WritePair(GC_COLOR_INDEX, colorIndex.ToString(), sw)
        WritePair(GC_X0, String.Format(_fmtDbl, v1.X), sw)
        WritePair(GC_Y0, String.Format(_fmtDbl, v1.Y), sw)
        WritePair(GC_Z0, String.Format(_fmtDbl, v1.Z), sw)
        WritePair(GC_X1, String.Format(_fmtDbl, v2.X), sw)
        WritePair(GC_Y1, String.Format(_fmtDbl, v2.Y), sw)
        WritePair(GC_Z1, String.Format(_fmtDbl, v2.Z), sw)

    End Sub

    ''' <summary>
    ''' Writes a TEXT entity with its insertion point, height and string. The height goes through
    ''' Single.ToString rather than the six-decimal format, so 8.25 is written as "8.25"; the
    ''' culture swap in Write keeps its decimal point a period.
    ''' </summary>
    Private Sub WriteText(coord As Geometry.Vector3d, text As String, layerName As String, colorIndex As Integer, textsize As Single, sw As StreamWriter)
        WritePair(GC_ENTITY_TYPE_NAME, "TEXT", sw)
        WritePair(GC_LAYER_NAME, layerName, sw)
        WritePair(GC_COLOR_INDEX, colorIndex.ToString(), sw)
        WritePair(GC_X0, String.Format(_fmtDbl, coord.X), sw)
        WritePair(GC_Y0, String.Format(_fmtDbl, coord.Y), sw)
        WritePair(GC_Z0, String.Format(_fmtDbl, coord.Z), sw)
        WritePair(GC_TABLE_SETTINGS3, textsize.ToString(), sw)
        WritePair(GC_TEXT, text, sw)
    End Sub

    ''' <summary>
    ''' Writes a closed outline: polyline flag 1 without the 3D bit, and vertex flags 0. Each
    ''' vertex's X, Y and Z are written, and the line style maps to a linetype as in WriteLine.
    ''' </summary>
    Private Sub WriteRegion(polygon As Polygon3d, layerName As String, colorIndex As Integer, linestyle As SVSCAD.CADDEF.SYMENIA_LINE_STYLE, sw As StreamWriter)

        Dim polylineFlags As Integer
        Dim vertexFlags As Integer

        ' A Nothing polygon writes no header and no SEQEND, so no partial POLYLINE record is left
        ' open.
        If (polygon Is Nothing) Then Exit Sub

        polylineFlags = PLF_CLOSED_POLYLINE
        vertexFlags = VF_NONE

        WritePair(GC_ENTITY_TYPE_NAME, "POLYLINE", sw)
        Select Case linestyle
            Case SVSCAD.CADDEF.SYMENIA_LINE_STYLE.DOTTED
                WritePair(GC_TYPE_NAME, "DOT", sw)
            Case SVSCAD.CADDEF.SYMENIA_LINE_STYLE.DASH_DOT, SVSCAD.CADDEF.SYMENIA_LINE_STYLE.DASH_DOT_DOT
                WritePair(GC_TYPE_NAME, "DASHDOT", sw)
            Case SVSCAD.CADDEF.SYMENIA_LINE_STYLE.DASHED
                WritePair(GC_TYPE_NAME, "DASH", sw)
            Case Else
        End Select

        WritePair(GC_LAYER_NAME, layerName, sw)
        WritePair(GC_COLOR_INDEX, colorIndex.ToString(), sw)
        WritePair(GC_POLYLINE_VERTICES_FOLLOW, String.Format(_fmtInt, 1), sw)
        WritePair(GC_FLAGS, String.Format(_fmtInt, polylineFlags), sw)

        For Each v As Geometry.Vector3d In polygon
            WriteVertex(v, vertexFlags, layerName, colorIndex, sw)
        Next
        ' SEQEND closes the vertex list started by the POLYLINE header; without it readers would
        ' take the next entity as part of this polyline.
        WritePair(GC_ENTITY_TYPE_NAME, "SEQEND", sw)
        WritePair(GC_LAYER_NAME, layerName, sw)

    End Sub

    ''' <summary>
    ''' Writes an open 3D polyline, flags 8 with vertex flags 32. Nothing closes it, so a closed
    ''' shape needs its first point repeated at the end, as the outline symbols in WriteSymbol do.
    ''' An empty polygon still writes the header and SEQEND with no vertices.
    ''' </summary>
    Private Sub WritePolyline(polygon As Polygon3d, layerName As String, colorIndex As Integer, linestyle As SVSCAD.CADDEF.SYMENIA_LINE_STYLE, sw As StreamWriter)

        Dim polylineFlags As Integer
        Dim vertexFlags As Integer

        If (polygon Is Nothing) Then Exit Sub

        polylineFlags = PLF_3D_POLYLINE
        vertexFlags = VF_3D_POLYLINE_VERTEX

        WritePair(GC_ENTITY_TYPE_NAME, "POLYLINE", sw)
        Select Case linestyle
            Case SVSCAD.CADDEF.SYMENIA_LINE_STYLE.DOTTED
                WritePair(GC_TYPE_NAME, "DOT", sw)
            Case SVSCAD.CADDEF.SYMENIA_LINE_STYLE.DASH_DOT, SVSCAD.CADDEF.SYMENIA_LINE_STYLE.DASH_DOT_DOT
                WritePair(GC_TYPE_NAME, "DASHDOT", sw)
            Case SVSCAD.CADDEF.SYMENIA_LINE_STYLE.DASHED
                WritePair(GC_TYPE_NAME, "DASH", sw)
            Case Else
        End Select

        WritePair(GC_LAYER_NAME, layerName, sw)
        WritePair(GC_COLOR_INDEX, colorIndex.ToString(), sw)
        WritePair(GC_POLYLINE_VERTICES_FOLLOW, String.Format(_fmtInt, 1), sw)
        WritePair(GC_FLAGS, String.Format(_fmtInt, polylineFlags), sw)

        For Each v As Geometry.Vector3d In polygon
            WriteVertex(v, vertexFlags, layerName, colorIndex, sw)
        Next
        WritePair(GC_ENTITY_TYPE_NAME, "SEQEND", sw)
        WritePair(GC_LAYER_NAME, layerName, sw)

    End Sub

    ''' <summary>
    ''' Writes a closed 3D polyline, flags 1 Or 8 = 9, with 3D vertex flags. No linetype is written,
    ''' so polygons always use their layer's linetype regardless of Layer.LineStyle.
    ''' </summary>
    Private Sub WritePolygon(polygon As Polygon3d, layerName As String, colorIndex As Integer, sw As StreamWriter)

        Dim polylineFlags As Integer
        Dim vertexFlags As Integer

        If (polygon Is Nothing) Then Exit Sub

        polylineFlags = PLF_CLOSED_POLYLINE Or PLF_3D_POLYLINE
        vertexFlags = VF_3D_POLYLINE_VERTEX

        WritePair(GC_ENTITY_TYPE_NAME, "POLYLINE", sw)
        WritePair(GC_LAYER_NAME, layerName, sw)
        WritePair(GC_COLOR_INDEX, colorIndex.ToString(), sw)
        WritePair(GC_POLYLINE_VERTICES_FOLLOW, String.Format(_fmtInt, 1), sw)
        WritePair(GC_FLAGS, String.Format(_fmtInt, polylineFlags), sw)

        For Each v As Geometry.Vector3d In polygon
            WriteVertex(v, vertexFlags, layerName, colorIndex, sw)
        Next
        WritePair(GC_ENTITY_TYPE_NAME, "SEQEND", sw)
        WritePair(GC_LAYER_NAME, layerName, sw)


    End Sub

    ''' <summary>
    ''' Writes a filled SOLID from the first three points; further points are ignored. SOLID takes
    ''' four corners, so the third corner is written again as the fourth to make the shape a
    ''' triangle.
    ''' </summary>
    Private Sub WriteTriangle(polygon As Polygon3d, layerName As String, colorIndex As Integer, sw As StreamWriter)

        'polygon must contain at least 3 points
        If (polygon Is Nothing) OrElse (polygon.Count < 3) Then Exit Sub

        WritePair(GC_ENTITY_TYPE_NAME, "SOLID", sw)
        WritePair(GC_LAYER_NAME, layerName, sw)
        WritePair(GC_COLOR_INDEX, colorIndex.ToString(), sw)
        WritePair(GC_X0, String.Format(_fmtDbl, polygon(0).X), sw)
        WritePair(GC_Y0, String.Format(_fmtDbl, polygon(0).Y), sw)
        WritePair(GC_Z0, String.Format(_fmtDbl, polygon(0).Z), sw)
        WritePair(GC_X1, String.Format(_fmtDbl, polygon(1).X), sw)
        WritePair(GC_Y1, String.Format(_fmtDbl, polygon(1).Y), sw)
        WritePair(GC_Z1, String.Format(_fmtDbl, polygon(1).Z), sw)
        WritePair(GC_X2, String.Format(_fmtDbl, polygon(2).X), sw)
        WritePair(GC_Y2, String.Format(_fmtDbl, polygon(2).Y), sw)
        WritePair(GC_Z2, String.Format(_fmtDbl, polygon(2).Z), sw)
        WritePair(GC_X3, String.Format(_fmtDbl, polygon(2).X), sw)
        WritePair(GC_Y3, String.Format(_fmtDbl, polygon(2).Y), sw)
        WritePair(GC_Z3, String.Format(_fmtDbl, polygon(2).Z), sw)

    End Sub

    ''' <summary>
    ''' center must not be Nothing, since HasValidCoordinates is called on it directly; a center
    ''' that fails that check writes nothing. The radius is written with the six-decimal format, so
    ''' 4.8 becomes "4.800000".
    ''' </summary>
    Private Sub WriteCircle(center As Geometry.Vector3d, rad As Single, layerName As String, colorIndex As Integer, sw As StreamWriter)

        If Not center.HasValidCoordinates Then Exit Sub

        WritePair(GC_ENTITY_TYPE_NAME, "CIRCLE", sw)
        WritePair(GC_LAYER_NAME, layerName, sw)
        WritePair(GC_COLOR_INDEX, colorIndex.ToString(), sw)
        WritePair(GC_X0, String.Format(_fmtDbl, center.X), sw)
        WritePair(GC_Y0, String.Format(_fmtDbl, center.Y), sw)
        WritePair(GC_Z0, String.Format(_fmtDbl, center.Z), sw)
        WritePair(GC_TABLE_SETTINGS3, String.Format(_fmtDbl, rad), sw)

    End Sub


    ''' <summary>
    ''' Consumes points in pairs (0,1), (2,3) and so on, one LINE per pair. With 5 points the loop
    ''' visits i = 0 and 2, writing two lines and dropping the last point; with 0 or 1 points the
    ''' loop body never runs.
    ''' </summary>
    Private Sub WriteLineSegments(polygon As Polygon3d, layerName As String, colorIndex As Integer, linestyle As SVSCAD.CADDEF.SYMENIA_LINE_STYLE, sw As StreamWriter)
        If (polygon Is Nothing) Then Exit Sub

        For i As Integer = 0 To polygon.Count - 2 Step 2
            Me.WriteLine(polygon(i), polygon(i + 1), layerName, colorIndex, linestyle, sw)
        Next
    End Sub

    ''' <summary>
    ''' Writes a polyface mesh: a POLYLINE header with counts, every point as a mesh vertex, then
    ''' one face record per triangle, then SEQEND. Two input layouts are accepted: a triangle soup
    ''' where each run of three points is one face, or unique points plus a flat list of 0-based
    ''' indices, three per face.
    ''' </summary>
    Private Sub WriteMesh(meshPoints As Polygon3d, meshIndexes As List(Of Integer), isMeshIndexed As Boolean, layerName As String, colorIndex As Integer, sw As StreamWriter)
        Dim mCount As Integer
        Dim nCount As Integer
        Dim polylineFlags As Integer
        Dim vertexFlags As Integer

        'A null mesh or null indexes as well as a null mesh (with no indexes)
        If (meshPoints Is Nothing) Then Exit Sub
        ' When the mesh is not indexed, meshIndexes is ignored even if it holds data.
        If (isMeshIndexed = True) And (meshIndexes Is Nothing) Then Exit Sub

        'Important Note: For 3D polyfacemesh, all materials are bright green. There is no way to change the color in AutoCAD!!!
        If meshPoints.Count > Short.MaxValue Then Throw New InvalidDataException("Meshes with more than 32,767 vertices do not export to DXF properly. It is recommended to use a dedicated mesh format such as STL or OBJ instead.")
        ' A mesh over the vertex limit throws, which Write catches, reports to the user and turns
        ' into an aborted export. Otherwise the header uses polyline flag 64 and each vertex
        ' carries 64 Or 128 = 192.
        polylineFlags = PLF_3D_POLYFACE_MESH
        vertexFlags = VF_3D_POLYGON_MESH Or VF_POLYFACE_MESH_VERTEX

        'Set mCount = # of vertices, e.g. number of mesh points
        'Set nCount = # of faces, e.g. number of triangles
        mCount = meshPoints.Count
        ' Integer division drops incomplete triangles. An indexed mesh of 4 points with indices
        ' [0,1,2, 0,2,3] gives mCount 4 and nCount 2; a soup of 7 points gives mCount 7 and nCount
        ' 7 \ 3 = 2.
        If (isMeshIndexed) Then
            nCount = meshIndexes.Count \ 3
        Else
            nCount = meshPoints.Count \ 3
        End If

        WritePair(GC_ENTITY_TYPE_NAME, "POLYLINE", sw)
        WritePair(GC_LAYER_NAME, layerName, sw)
        WritePair(GC_COLOR_INDEX, colorIndex.ToString(), sw)
        WritePair(GC_X0, String.Format(_fmtDbl, 0.0), sw)
        WritePair(GC_Y0, String.Format(_fmtDbl, 0.0), sw)
        WritePair(GC_Z0, String.Format(_fmtDbl, 0.0), sw)
        WritePair(GC_POLYLINE_VERTICES_FOLLOW, String.Format(_fmtInt, 1), sw)  'MUST ALWAYS BE 1
        WritePair(GC_FLAGS, String.Format(_fmtInt, polylineFlags), sw)
        ' The header's counts must agree with the records that follow, since readers use them to
        ' split the vertex records from the face records.
        WritePair(GC_POLYLINE_POLYGON_MESH_M_COUNT, String.Format(_fmtInt, mCount), sw)
        WritePair(GC_POLYLINE_POLYGON_MESH_N_COUNT, String.Format(_fmtInt, nCount), sw)

        ' All vertices are written before any face, and their write order defines the 1-based
        ' positions the face records refer to.
        For Each mp As Geometry.Vector3d In meshPoints
            WriteVertex(mp, vertexFlags, layerName, colorIndex, sw)
        Next

        ' Converts 0-based indices to the 1-based numbering DXF faces use, so the index triple
        ' (0,2,3) becomes the face (1,3,4).
        If (isMeshIndexed) Then
            For i As Integer = 0 To meshIndexes.Count - 3 Step 3
                WriteMeshFace(meshIndexes(i) + 1, meshIndexes(i + 1) + 1, meshIndexes(i + 2) + 1, layerName, colorIndex, sw)
            Next
        Else
            ' For a soup, face k uses positions 3k+1 to 3k+3; with 7 points the loop visits i = 0
            ' and 3, giving faces (1,2,3) and (4,5,6), and the 7th point is written as a vertex
            ' that no face uses.
            For i As Integer = 0 To meshPoints.Count - 3 Step 3
                WriteMeshFace(i + 1, i + 2, i + 3, layerName, colorIndex, sw)
            Next
        End If

        ' One SEQEND ends both the vertex and the face records of the mesh.
        WritePair(GC_ENTITY_TYPE_NAME, "SEQEND", sw)
        WritePair(GC_LAYER_NAME, layerName, sw)


    End Sub

    ''' <summary>
    ''' Draws a height grid as polylines in two directions: one polyline per X value running along
    ''' Y, then one per Y value running along X. GridZ is indexed row by row, so both passes compute
    ''' the same index for the same (x, y) pair.
    ''' </summary>
    Private Sub WriteGrid(gridX As List(Of Double), gridY As List(Of Double), gridZ As List(Of Double), layerName As String, colorIndex As Integer, linestyle As SVSCAD.CADDEF.SYMENIA_LINE_STYLE, sw As StreamWriter)
        Dim index As Integer
        Dim gridPoints As Polygon3d
        Dim v As Geometry.Vector3d

        'Execute polyline in X-Direction
        For x As Integer = 0 To gridX.Count - 1
            gridPoints = New Polygon3d
            For y As Integer = 0 To gridY.Count - 1
                ' Row-major lookup with X varying fastest: with 4 X values, the point at x index 2
                ' and y index 1 reads GridZ(1 * 4 + 2) = GridZ(6).
                index = y * gridX.Count + x
                v = New Geometry.Vector3d(gridX(x), gridY(y), gridZ(index))
                ' Points whose coordinates fail HasValidCoordinates are dropped, so the polyline
                ' joins straight across the gap; if every point of a line is dropped,
                ' WritePolyline still writes an empty POLYLINE header and SEQEND.
                If v.HasValidCoordinates Then
                    gridPoints.Add(v)
                End If
            Next
            ' One polyline per X value, written as soon as its column is collected so only one
            ' column of points is held at a time.
            Me.WritePolyline(gridPoints, layerName, colorIndex, linestyle, sw)
        Next

        'Execute polyline in Y-Direction
        For y As Integer = 0 To gridY.Count - 1
            ' The second pass repeats the same lookup with the loops swapped, producing the
            ' orthogonal set of polylines.
            gridPoints = New Polygon3d
            For x As Integer = 0 To gridX.Count - 1
                index = y * gridX.Count + x
                v = New Geometry.Vector3d(gridX(x), gridY(y), gridZ(index))
                If v.HasValidCoordinates Then
                    gridPoints.Add(v)
                End If
            Next
            Me.WritePolyline(gridPoints, layerName, colorIndex, linestyle, sw)
        Next

    End Sub

    ''' <summary>
    ''' One POINT entity per element, in list order; the caller has already checked that the list is
    ''' not Nothing.
    ''' </summary>
    Private Sub WriteScatter(points As Polygon3d, layerName As String, colorIndex As Integer, sw As StreamWriter)
        For Each p As Vector3d In points
            Me.WritePoint(p, layerName, colorIndex, sw)
        Next
    End Sub

    ''' <summary>
    ''' The header holds only the creator comment and the $ACADVER variable; no drawing extents or
    ''' units are written.
    ''' </summary>
    Private Sub WriteHeaderSection(sw As StreamWriter)
        WritePair(GC_ENTITY_TYPE_NAME, "SECTION", sw)
        WritePair(GC_NAME, "HEADER", sw)
        ' The watermark suffix is appended only when IncludeWatermark is True; nothing else in the
        ' output changes with it.
        WritePair(GC_COMMENT, "DXF file created by " & GlobalSettings.GetBrandedSoftwareName(GlobalSettings.SYMENIA_SOFTWARE.LANROREN) & If(_includeWatermark, " - NOT FOR COMMERCIAL USE", ""), sw)
        ' Header variables use group 9 for the variable name followed by its value, here written
        ' with unpadded codes "9" and "1" rather than the padded GC_ strings.
        WritePair("9", "$ACADVER", sw)
        WritePair("1", "AC1009", sw)
        WritePair(GC_ENTITY_TYPE_NAME, "ENDSEC", sw)
    End Sub

    ''' <summary>
    ''' Writes the TABLES section: the linetype table first, then one LAYER entry per layer, then an
    ''' empty STYLE table. The linetype names defined here are the only ones the entity writers may
    ''' reference.
    ''' </summary>
    Private Sub WriteLayersSection(sw As StreamWriter)
        WritePair(GC_ENTITY_TYPE_NAME, "SECTION", sw)
        WritePair(GC_NAME, "TABLES", sw)

        '----------------
        'Line type table
        '----------------
        WritePair(GC_ENTITY_TYPE_NAME, "TABLE", sw)
        ' Opens the LTYPE table; its entries follow until the ENDTAB below.
        WritePair(GC_NAME, "LTYPE", sw)
        WritePair(GC_FLAGS, String.Format(_fmtInt, 1), sw)

        'Write smooth line
        WritePair(GC_ENTITY_TYPE_NAME, "LTYPE", sw)
        ' CONTINUOUS has zero dash elements and a pattern length of 0, and every LAYER entry below
        ' refers to it. Group 72 carries 65, the alignment code DXF expects for linetypes.
        WritePair(GC_NAME, "CONTINUOUS", sw)
        WritePair(GC_FLAGS, String.Format(_fmtInt, 64), sw)
        WritePair(GC_DESCRIPTION_TEXT, "Solid line", sw)
        WritePair(GC_TABLE_SETTINGS, String.Format(_fmtInt, 65), sw)
        WritePair(GC_TABLE_SETTINGS2, String.Format(_fmtInt, 0), sw)
        WritePair(GC_TABLE_SETTINGS3, String.Format(_fmtDbl, 0), sw)

        'Write dashed line
        WritePair(GC_ENTITY_TYPE_NAME, "LTYPE", sw)
        ' Two elements, a 5-unit dash and a 2.5-unit gap, so the total length is 5 + 2.5 = 7.5.
        WritePair(GC_NAME, "DASH", sw)
        WritePair(GC_FLAGS, String.Format(_fmtInt, 0), sw)
        WritePair(GC_DESCRIPTION_TEXT, "Dashed __ __ __ __ __ __ __ __ __ __ __ __ __ _", sw)
        WritePair(GC_TABLE_SETTINGS, String.Format(_fmtInt, 65), sw)
        WritePair(GC_TABLE_SETTINGS2, String.Format(_fmtInt, 2), sw)
        WritePair(GC_TABLE_SETTINGS3, String.Format(_fmtDbl, 7.5), sw)
        WritePair(GC_LTYPE_LENGTH, String.Format(_fmtDbl, 5), sw)
        WritePair(GC_LTYPE_LENGTH, String.Format(_fmtDbl, -2.5), sw)

        'Write dotted line
        WritePair(GC_ENTITY_TYPE_NAME, "LTYPE", sw)
        ' A zero-length element draws a dot, followed by a 2.5-unit gap, so the total length is 0
        ' + 2.5 = 2.5.
        WritePair(GC_NAME, "DOT", sw)
        WritePair(GC_FLAGS, String.Format(_fmtInt, 0), sw)
        WritePair(GC_DESCRIPTION_TEXT, "Dot... ... ... ... ... ... ... .", sw)
        WritePair(GC_TABLE_SETTINGS, String.Format(_fmtInt, 65), sw)
        WritePair(GC_TABLE_SETTINGS2, String.Format(_fmtInt, 2), sw)
        WritePair(GC_TABLE_SETTINGS3, String.Format(_fmtDbl, 2.5), sw)
        WritePair(GC_LTYPE_LENGTH, String.Format(_fmtDbl, 0.0), sw)
        WritePair(GC_LTYPE_LENGTH, String.Format(_fmtDbl, -2.5), sw)

        'Write dot-dashed line
        WritePair(GC_ENTITY_TYPE_NAME, "LTYPE", sw)
        ' Four elements: dash 5, gap 2.5, dot 0, gap 2.5, giving the total 5 + 2.5 + 0 + 2.5 = 10.
        ' Both DASH_DOT and DASH_DOT_DOT styles map to this single entry.
        WritePair(GC_NAME, "DASHDOT", sw)
        WritePair(GC_FLAGS, String.Format(_fmtInt, 0), sw)
        WritePair(GC_DESCRIPTION_TEXT, "Dash Dot__. __. __. __. __. __.", sw)
        WritePair(GC_TABLE_SETTINGS, String.Format(_fmtInt, 65), sw)
        WritePair(GC_TABLE_SETTINGS2, String.Format(_fmtInt, 4), sw)
        WritePair(GC_TABLE_SETTINGS3, String.Format(_fmtDbl, 10), sw)
        WritePair(GC_LTYPE_LENGTH, String.Format(_fmtDbl, 5), sw)
        WritePair(GC_LTYPE_LENGTH, String.Format(_fmtDbl, -2.5), sw)
        WritePair(GC_LTYPE_LENGTH, String.Format(_fmtDbl, 0), sw)
        WritePair(GC_LTYPE_LENGTH, String.Format(_fmtDbl, -2.5), sw)


        ' Closes the LTYPE table; the LAYER table must be opened by a new TABLE record.
        WritePair(GC_ENTITY_TYPE_NAME, "ENDTAB", sw)

        '------------
        '  Layers
        '------------

        WritePair(GC_ENTITY_TYPE_NAME, "TABLE", sw)
        ' Opens the LAYER table that entities refer to through group 8.
        WritePair(GC_NAME, "LAYER", sw)
        WritePair(GC_FLAGS, String.Format(_fmtInt, 6), sw)

        ' One entry per layer in the regrouped order, each with its ColorIndex and the CONTINUOUS
        ' linetype; Layer.LineStyle is not used here but applied per entity. Two layers with the
        ' same name produce two entries with that name.
        For Each l As Layer In _layers
            WritePair(GC_ENTITY_TYPE_NAME, "LAYER", sw)
            WritePair(GC_NAME, l.Name, sw)
            WritePair(GC_FLAGS, String.Format(_fmtInt, 64), sw)
            WritePair(GC_COLOR_INDEX, l.ColorIndex.ToString(), sw)
            WritePair(GC_TYPE_NAME, "CONTINUOUS", sw)
        Next
        WritePair(GC_ENTITY_TYPE_NAME, "ENDTAB", sw)

        ' An empty STYLE table: only the table header and ENDTAB are written.
        WritePair(GC_ENTITY_TYPE_NAME, "TABLE", sw)
        WritePair(GC_NAME, "STYLE", sw)
        WritePair(GC_FLAGS, String.Format(_fmtInt, 0), sw)
        WritePair(GC_ENTITY_TYPE_NAME, "ENDTAB", sw)

        WritePair(GC_ENTITY_TYPE_NAME, "ENDSEC", sw)

    End Sub


    ''' <summary>
    ''' Writes every layer's entities in the regrouped order, checking Abort and reporting progress
    ''' before each layer. Within a layer the geometry kinds are written in a fixed sequence, so
    ''' later kinds are drawn after earlier ones on the same layer.
    ''' </summary>
    Private Sub WriteEntitiesSection(sw As StreamWriter)

        WritePair(GC_ENTITY_TYPE_NAME, "SECTION", sw)
        WritePair(GC_NAME, "ENTITIES", sw)

        ' Progress state kept across layers: the last percentage raised and when it was raised.
        Dim oldTime As Date = Date.Now
        Dim oldPercent As Integer = 0
        Dim layerCount As Integer = 0

        ' Abort is only checked at the top of each layer, so a large layer already started is
        ' written completely before the loop stops; the ENDSEC and EOF that follow are still
        ' written.
        For Each currentLayer As Layer In _layers

            'Test for abort
            If (Me.Abort) Then Exit For

            'Report progress when the percentage changes, otherwise on a time basis
            Dim currentPercent As Integer = CInt(100 * layerCount / _layers.Count)
            ' Percentages use floating division then CInt rounding: with 3 layers, layerCount 1
            ' gives 33.33 → 33 and layerCount 2 gives 66.67 → 67. On the first layer the value is
            ' 0, equal to oldPercent, so nothing is raised unless 500 ms have already passed.
            If (oldPercent <> currentPercent) OrElse (Date.Now.Subtract(oldTime).TotalMilliseconds > 500) Then
                oldTime = Date.Now
                oldPercent = currentPercent
                RaiseEvent ExportProgress(oldPercent)
            End If

            ' Each geometry kind is guarded by its own Nothing check, so a layer may carry any
            ' combination of kinds.
            If Not (currentLayer.Region Is Nothing) Then
                WriteRegion(currentLayer.Region, currentLayer.Name, currentLayer.ColorIndex, currentLayer.LineStyle, sw)
            End If

            If Not (currentLayer.Polylines Is Nothing) Then
                For Each polyline In currentLayer.Polylines
                    WritePolyline(polyline, currentLayer.Name, currentLayer.ColorIndex, currentLayer.LineStyle, sw)
                Next
            End If

            If Not (currentLayer.Polygon Is Nothing) Then
                WritePolygon(currentLayer.Polygon, currentLayer.Name, currentLayer.ColorIndex, sw)
            End If

            If Not (currentLayer.LineSegments Is Nothing) Then
                WriteLineSegments(currentLayer.LineSegments, currentLayer.Name, currentLayer.ColorIndex, currentLayer.LineStyle, sw)
            End If

            If Not (currentLayer.MeshPoints Is Nothing) Then
                WriteMesh(currentLayer.MeshPoints, currentLayer.MeshIndexes, currentLayer.IsMeshIndexed, currentLayer.Name, currentLayer.ColorIndex, sw)
            End If

            If Not (currentLayer.GridX Is Nothing) Then
                WriteGrid(currentLayer.GridX, currentLayer.GridY, currentLayer.GridZ, currentLayer.Name, currentLayer.ColorIndex, currentLayer.LineStyle, sw)
            End If

            If Not (currentLayer.Scatter Is Nothing) Then
                WriteScatter(currentLayer.Scatter, currentLayer.Name, currentLayer.ColorIndex, sw)
            End If

            If Not (currentLayer.Triangles Is Nothing) Then
                ' Each triangle takes its color from TriangleColorIndexList at the same position
                ' when present; a missing or shorter list falls back to the layer color for the
                ' remaining triangles.
                For p = 0 To currentLayer.Triangles.Count - 1
                    'If coloring is assigned, use it, otherwise use base layer color
                    If (currentLayer.TriangleColorIndexList Is Nothing) OrElse (p >= currentLayer.TriangleColorIndexList.Count) Then
                        WriteTriangle(currentLayer.Triangles(p), currentLayer.Name, currentLayer.ColorIndex, sw)
                    Else
                        WriteTriangle(currentLayer.Triangles(p), currentLayer.Name, currentLayer.TriangleColorIndexList(p), sw)
                    End If
                Next
            End If

            ' Text is written only when both lists exist and their counts match; a mismatch
            ' silently drops all text on the layer rather than pairing a subset.
            If Not (currentLayer.TextCoords Is Nothing) AndAlso
               Not (currentLayer.TextString Is Nothing) AndAlso
               (currentLayer.TextCoords.Count = currentLayer.TextString.Count) Then

                For p = 0 To currentLayer.TextString.Count - 1
                    Dim textSize As Single

                    'If text size is assigned, use it, otherwise use default textsize
                    If (currentLayer.TextSize Is Nothing) OrElse (p >= currentLayer.TextSize.Count) Then
                        ' Default height used when no per-string size is supplied.
                        textSize = 8.25!
                    Else
                        textSize = currentLayer.TextSize(p)
                    End If

                    'If coloring is assigned, use it, otherwise use base layer color
                    If (currentLayer.TriangleColorIndexList Is Nothing) OrElse (p >= currentLayer.TriangleColorIndexList.Count) Then
                        WriteText(currentLayer.TextCoords(p), currentLayer.TextString(p), currentLayer.Name, currentLayer.ColorIndex, textSize, sw)
                    Else
                        WriteText(currentLayer.TextCoords(p), currentLayer.TextString(p), currentLayer.Name, currentLayer.TriangleColorIndexList(p), textSize, sw)
                    End If
                Next
            End If

            ' As with text, symbols are written only when both lists exist and have equal counts.
            If Not (currentLayer.Symbols Is Nothing) AndAlso
               Not (currentLayer.SymbolCoords Is Nothing) AndAlso
               (currentLayer.Symbols.Count = currentLayer.SymbolCoords.Count) Then


                For p = 0 To currentLayer.SymbolCoords.Count - 1
                    'If coloring is assigned, use it, otherwise use base layer color
                    If (currentLayer.TriangleColorIndexList Is Nothing) OrElse (p >= currentLayer.TriangleColorIndexList.Count) Then
                        ' Every symbol is drawn with size 6.0; WriteSymbol scales its shapes from
                        ' this value, so a circle symbol ends up with radius 6.0 * 0.8 = 4.8.
                        WriteSymbol(currentLayer.SymbolCoords(p), currentLayer.ColorIndex, 6.0, currentLayer.Name, currentLayer.Symbols(p), sw)
                    Else
                        WriteSymbol(currentLayer.SymbolCoords(p), currentLayer.TriangleColorIndexList(p), 6.0, currentLayer.Name, currentLayer.Symbols(p), sw)
                    End If
                Next
            End If

            ' Counts layers fully written; it is read at the top of the next iteration to compute
            ' the percentage, and is not advanced for a layer skipped by an abort.
            layerCount += 1
        Next

        WritePair(GC_ENTITY_TYPE_NAME, "ENDSEC", sw)

    End Sub

    ''' <summary>
    ''' Draws a marker shape around center from circles, line segments, filled triangles or closed
    ''' polylines, all sized from rad. Only X and Y of each generated point are set from center, so
    ''' Z is whatever the Vector3d constructor gives rather than center.Z. Outlines are written with
    ''' the SOLID style, so they use the layer linetype.
    ''' </summary>
    Public Sub WriteSymbol(center As Vector3d, colorIndex As Integer, rad As Double, layerName As String, ByVal aSymbol As GeneralDEF.POINT_SYMBOL, sw As StreamWriter)
        Dim polygon As New Polygon3d

        Select Case aSymbol
            Case GeneralDEF.POINT_SYMBOL.CIRCLE_OUTLINE, GeneralDEF.POINT_SYMBOL.SPHERE_OUTLINE
                ' The circle radius is shrunk to 80 % of the size, so with rad 6.0 the circle's
                ' radius is 4.8.
                rad *= 0.8
                WriteCircle(center, rad, layerName, colorIndex, sw)

            ' Two diagonal segments through the center, each ending 0.5 * rad away along both
            ' axes: with rad 6.0 the first runs from (cx+3, cy+3) to (cx−3, cy−3) and the second
            ' from (cx−3, cy+3) to (cx+3, cy−3).
            Case GeneralDEF.POINT_SYMBOL.CROSS_X
                polygon.Clear()
                Dim v As New Vector3d
                v.X = center.X + 0.5 * rad
                v.Y = center.Y + 0.5 * rad
                polygon.Add(v)

                v = New Vector3d
                v.X = center.X - 0.5 * rad
                v.Y = center.Y - 0.5 * rad
                polygon.Add(v)
                WriteLineSegments(polygon, layerName, colorIndex, SVSCAD.CADDEF.SYMENIA_LINE_STYLE.SOLID, sw)


                polygon.Clear()
                v = New Vector3d
                v.X = center.X - 0.5 * rad
                v.Y = center.Y + 0.5 * rad
                polygon.Add(v)

                v = New Vector3d
                v.X = center.X + 0.5 * rad
                v.Y = center.Y - 0.5 * rad
                polygon.Add(v)
                WriteLineSegments(polygon, layerName, colorIndex, SVSCAD.CADDEF.SYMENIA_LINE_STYLE.SOLID, sw)


            ' rad is scaled before the cross is built, so the cross arms use the shrunken value:
            ' with rad 6.0 the circle radius is 4.8 and each arm reaches 0.3 * 4.8 = 1.44 from the
            ' center.
            Case GeneralDEF.POINT_SYMBOL.RETICLE
                rad *= 0.8
                WriteCircle(center, rad, layerName, colorIndex, sw)

                polygon.Clear()

                Dim v As New Vector3d
                v.X = center.X + 0.3 * rad
                v.Y = center.Y
                polygon.Add(v)

                v = New Vector3d
                v.X = center.X - 0.3 * rad
                v.Y = center.Y
                polygon.Add(v)
                WriteLineSegments(polygon, layerName, colorIndex, SVSCAD.CADDEF.SYMENIA_LINE_STYLE.SOLID, sw)


                polygon.Clear()
                v = New Vector3d
                v.X = center.X
                v.Y = center.Y + 0.3 * rad
                polygon.Add(v)

                v = New Vector3d
                v.X = center.X
                v.Y = center.Y - 0.3 * rad
                polygon.Add(v)
                WriteLineSegments(polygon, layerName, colorIndex, SVSCAD.CADDEF.SYMENIA_LINE_STYLE.SOLID, sw)


            ' A filled triangle pointing down with its apex at the center and its top edge 0.5 *
            ' rad above it, then a horizontal segment 0.25 * rad below the center. With rad 6.0
            ' the triangle is (cx−3, cy+3), (cx+3, cy+3), (cx, cy) and the segment lies at cy−1.5
            ' from cx+3 to cx−3.
            Case GeneralDEF.POINT_SYMBOL.WATERTABLE
                polygon.Clear()

                Dim v As New Vector3d
                v.X = center.X - 0.5 * rad
                v.Y = center.Y + 0.5 * rad
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X + 0.5 * rad
                v.Y = center.Y + 0.5 * rad
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X
                v.Y = center.Y
                polygon.Add(v)
                WriteTriangle(polygon, layerName, colorIndex, sw)

                polygon.Clear()
                v = New Vector3d
                v.X = center.X + 0.5 * rad
                v.Y = center.Y - 0.25 * rad
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X - 0.5 * rad
                v.Y = center.Y - 0.25 * rad
                polygon.Add(v)
                WriteLineSegments(polygon, layerName, colorIndex, SVSCAD.CADDEF.SYMENIA_LINE_STYLE.SOLID, sw)

            ' Filled as two triangles sharing the horizontal diagonal: half-width 0.375 * rad and
            ' half-height 0.5 * rad, so with rad 6.0 the diamond spans 4.5 wide and 6 tall.
            Case GeneralDEF.POINT_SYMBOL.DIAMOND_FILLED
                polygon.Clear()
                Dim v As New Vector3d
                v.X = center.X + 0.375 * rad
                v.Y = center.Y
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X
                v.Y = center.Y + 0.5 * rad
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X - 0.375 * rad
                v.Y = center.Y
                polygon.Add(v)
                WriteTriangle(polygon, layerName, colorIndex, sw)

                polygon.Clear()
                v = New Vector3d
                v.X = center.X + 0.375 * rad
                v.Y = center.Y
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X - 0.375 * rad
                v.Y = center.Y
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X
                v.Y = center.Y - 0.5 * rad
                polygon.Add(v)
                WriteTriangle(polygon, layerName, colorIndex, sw)

            ' Same four corners as the filled diamond, with the first corner added again at the
            ' end because WritePolyline writes an open polyline.
            Case GeneralDEF.POINT_SYMBOL.DIAMOND_OUTLINE
                polygon.Clear()
                Dim v As New Vector3d
                v.X = center.X + 0.375 * rad
                v.Y = center.Y
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X
                v.Y = center.Y + 0.5 * rad
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X - 0.375 * rad
                v.Y = center.Y
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X
                v.Y = center.Y - 0.5 * rad
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X + 0.375 * rad
                v.Y = center.Y
                polygon.Add(v)
                WritePolyline(polygon, layerName, colorIndex, SVSCAD.CADDEF.SYMENIA_LINE_STYLE.SOLID, sw)

            ' Vertices sit 1/3 of rad below and 2/3 above the center, so their average height is
            ' (−0.3333 − 0.3333 + 0.6667) / 3 ≈ 0 and the triangle is centered on its centroid.
            Case GeneralDEF.POINT_SYMBOL.EQUILATERAL_UP_TRIANGLE_FILLED, GeneralDEF.POINT_SYMBOL.EQUILATERAL_UP_TRIANGLE_OUTLINE
                Dim v As New Vector3d
                polygon.Clear()
                v.X = center.X - 0.5 * rad
                v.Y = center.Y - 0.3333 * rad
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X + 0.5 * rad
                v.Y = center.Y - 0.3333 * rad
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X
                v.Y = center.Y + 0.6667 * rad
                polygon.Add(v)
                ' The filled form uses the three corners as a SOLID; the outline form appends the
                ' first corner again to close the open polyline.
                If aSymbol = GeneralDEF.POINT_SYMBOL.EQUILATERAL_UP_TRIANGLE_FILLED Then
                    WriteTriangle(polygon, layerName, colorIndex, sw)
                ElseIf aSymbol = GeneralDEF.POINT_SYMBOL.EQUILATERAL_UP_TRIANGLE_OUTLINE Then
                    v = New Vector3d
                    v.X = center.X - 0.5 * rad
                    v.Y = center.Y - 0.3333 * rad
                    polygon.Add(v)
                    WritePolyline(polygon, layerName, colorIndex, SVSCAD.CADDEF.SYMENIA_LINE_STYLE.SOLID, sw)
                End If

            ' Mirror of the upward triangle: the base is 1/3 of rad above the center and the apex
            ' 2/3 below, keeping the centroid at the center.
            Case GeneralDEF.POINT_SYMBOL.EQUILATERAL_DOWN_TRIANGLE_FILLED, GeneralDEF.POINT_SYMBOL.EQUILATERAL_DOWN_TRIANGLE_OUTLINE
                Dim v As New Vector3d
                polygon.Clear()
                v.X = center.X - 0.5 * rad
                v.Y = center.Y + 0.3333 * rad
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X + 0.5 * rad
                v.Y = center.Y + 0.3333 * rad
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X
                v.Y = center.Y - 0.6667 * rad
                polygon.Add(v)
                If aSymbol = GeneralDEF.POINT_SYMBOL.EQUILATERAL_DOWN_TRIANGLE_FILLED Then
                    WriteTriangle(polygon, layerName, colorIndex, sw)
                ElseIf aSymbol = GeneralDEF.POINT_SYMBOL.EQUILATERAL_DOWN_TRIANGLE_OUTLINE Then
                    v = New Vector3d
                    v.X = center.X - 0.5 * rad
                    v.Y = center.Y + 0.3333 * rad
                    polygon.Add(v)
                    WritePolyline(polygon, layerName, colorIndex, SVSCAD.CADDEF.SYMENIA_LINE_STYLE.SOLID, sw)
                End If

            ' The right angle sits at the lower right; the offsets −2/3, +1/3, +1/3 in X and −1/3,
            ' −1/3, +2/3 in Y each average to zero, placing the centroid at the center.
            Case GeneralDEF.POINT_SYMBOL.RIGHT_TRIANGLE_FILLED, GeneralDEF.POINT_SYMBOL.RIGHT_TRIANGLE_OUTLINE
                polygon.Clear()
                Dim v As New Vector3d
                v.X = center.X - 0.6667 * rad
                v.Y = center.Y - 0.3333 * rad
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X + 0.3333 * rad
                v.Y = center.Y - 0.3333 * rad
                polygon.Add(v)
                v = New Vector3d
                v.X = center.X + 0.3333 * rad
                v.Y = center.Y + 0.6667 * rad
                polygon.Add(v)
                If aSymbol = GeneralDEF.POINT_SYMBOL.RIGHT_TRIANGLE_FILLED Then
                    WriteTriangle(polygon, layerName, colorIndex, sw)
                ElseIf aSymbol = GeneralDEF.POINT_SYMBOL.RIGHT_TRIANGLE_OUTLINE Then
                    v = New Vector3d
                    v.X = center.X - 0.6667 * rad
                    v.Y = center.Y - 0.3333 * rad
                    polygon.Add(v)
                    WritePolyline(polygon, layerName, colorIndex, SVSCAD.CADDEF.SYMENIA_LINE_STYLE.SOLID, sw)
                End If

            ' A square of side rad centered on center. The filled form splits it along the
            ' diagonal from the upper right to the lower left into two SOLID triangles; the
            ' outline walks the four corners and repeats the first to close the polyline.
            Case GeneralDEF.POINT_SYMBOL.SQUARE_FILLED, GeneralDEF.POINT_SYMBOL.SQUARE_OUTLINE
                polygon.Clear()
                Dim v As Vector3d = Nothing
                If aSymbol = GeneralDEF.POINT_SYMBOL.SQUARE_FILLED Then
                    v = New Vector3d
                    v.X = center.X + 0.5 * rad
                    v.Y = center.Y + 0.5 * rad
                    polygon.Add(v)
                    v = New Vector3d
                    v.X = center.X + 0.5 * rad
                    v.Y = center.Y - 0.5 * rad
                    polygon.Add(v)
                    v = New Vector3d
                    v.X = center.X - 0.5 * rad
                    v.Y = center.Y - 0.5 * rad
                    polygon.Add(v)
                    WriteTriangle(polygon, layerName, colorIndex, sw)

                    polygon.Clear()
                    v = New Vector3d
                    v.X = center.X + 0.5 * rad
                    v.Y = center.Y + 0.5 * rad
                    polygon.Add(v)
                    v = New Vector3d
                    v.X = center.X - 0.5 * rad
                    v.Y = center.Y - 0.5 * rad
                    polygon.Add(v)
                    v = New Vector3d
                    v.X = center.X - 0.5 * rad
                    v.Y = center.Y + 0.5 * rad
                    polygon.Add(v)
                    WriteTriangle(polygon, layerName, colorIndex, sw)

                ElseIf aSymbol = GeneralDEF.POINT_SYMBOL.SQUARE_OUTLINE Then
                    v = New Vector3d
                    v.X = center.X + 0.5 * rad
                    v.Y = center.Y + 0.5 * rad
                    polygon.Add(v)
                    v = New Vector3d
                    v.X = center.X + 0.5 * rad
                    v.Y = center.Y - 0.5 * rad
                    polygon.Add(v)
                    v = New Vector3d
                    v.X = center.X - 0.5 * rad
                    v.Y = center.Y - 0.5 * rad
                    polygon.Add(v)
                    v = New Vector3d
                    v.X = center.X - 0.5 * rad
                    v.Y = center.Y + 0.5 * rad
                    polygon.Add(v)
                    v = New Vector3d
                    v.X = center.X + 0.5 * rad
                    v.Y = center.Y + 0.5 * rad
                    polygon.Add(v)
                    WritePolyline(polygon, layerName, colorIndex, SVSCAD.CADDEF.SYMENIA_LINE_STYLE.SOLID, sw)
                End If

            ' Any other symbol kind writes nothing.
            Case Else
                Exit Sub

        End Select
    End Sub

    ''' <summary>
    ''' Reorders _layers in place into three groups while keeping each group's original relative
    ''' order: layers with triangles first, then the remaining layers, then text and SYMBOL layers.
    ''' Since entities are written in layer order, later groups are drawn over earlier ones.
    ''' </summary>
    Private Sub reGroupLayers()
        'The goal of this function is to group normal layers first
        'in addition to grouping text last
        'This method guarantees all traingles/polys are on-top
        'in addition to text being on top

        Dim polyLayers As New List(Of Layer)
        Dim textLayers As New List(Of Layer)
        Dim notPolyLayers As New List(Of Layer)

        ' Tests run in order, so the first match decides: a name containing "ARROW"
        ' (case-sensitive) goes to the middle group even if the layer has triangles, and a layer
        ' named exactly "SYMBOL" goes last. Example: [A with text, B with triangles, ARROW1,
        ' SYMBOL] becomes [B, ARROW1, A, SYMBOL].
        For Each l As Layer In _layers
            'Arrows will be displayed on the bottom
            If (l.Name.Contains("ARROW")) Then
                notPolyLayers.Add(l)
                'Symbols will be displayed on top
            ElseIf (l.Name = "SYMBOL") Then
                textLayers.Add(l)
            ElseIf (l.Triangles IsNot Nothing) AndAlso (l.Triangles.Count > 0) Then
                polyLayers.Add(l)
            ElseIf (l.TextString IsNot Nothing) AndAlso (l.TextString.Count > 0) Then
                textLayers.Add(l)
            Else
                notPolyLayers.Add(l)
            End If
        Next

        'Clear Layers list
        _layers.Clear()
        'First, copy all layers with triangle elements
        _layers.AddRange(polyLayers)
        'Second, copy the remaining layers
        _layers.AddRange(notPolyLayers)
        'Third, copy all layers with text elements
        _layers.AddRange(textLayers)

    End Sub

    ''' <summary>
    ''' EOF must be the final record; nothing is written after it.
    ''' </summary>
    Private Sub WriteEOF(sw As StreamWriter)
        WritePair(GC_ENTITY_TYPE_NAME, "EOF", sw)
    End Sub

    ''' <summary>
    ''' Linear search by exact, case-sensitive name; an empty name or a missing list returns False,
    ''' and the first match ends the search.
    ''' </summary>
    Public Function IsLayerExists(ByVal layerName As String) As Boolean
        If String.IsNullOrEmpty(layerName) Then Return False
        If _layers Is Nothing Then Return False

        For Each aLayer As Layer In _layers
            If (aLayer.Name = layerName) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns the first layer whose name matches, or else a new Layer carrying that name and
    ''' default settings. The new layer is not added to _layers, so a caller that fills it must add
    ''' it to Layers for it to be exported.
    ''' </summary>
    Public Function GetLayer(ByVal layerName As String) As Layer
        Dim defaultLayer As Layer
        defaultLayer = New Layer

        defaultLayer.Name = layerName
        If String.IsNullOrEmpty(layerName) Then Return defaultLayer
        If _layers Is Nothing Then Return defaultLayer

        For Each aLayer As Layer In _layers
            If (aLayer.Name = layerName) Then Return aLayer
        Next

        Return defaultLayer
    End Function

#End Region

#Region "AutoCAD Color Index (ACI) 255 RGB Equivalents"
    ''' <summary>
    ''' Initializes the ACI (AutoCAD color index) dictionary
    ''' </summary>
    Public Sub InitColorIndex()
        'Initialize 255 ACI dictionary
        _ColorIndexDic = New Dictionary(Of Short, List(Of Short))
        ' Each key from 1 to 255 maps to a three-element list read by GetACIfromRGB as red, green
        ' and blue components in that order. Every key in that range must be present, because the
        ' lookup loop indexes the dictionary directly and a missing key would throw.
        _ColorIndexDic.Add(1, New List(Of Short))
        _ColorIndexDic(1).Add(CShort(255))
        _ColorIndexDic(1).Add(CShort(0))
        _ColorIndexDic(1).Add(CShort(0))
        _ColorIndexDic.Add(2, New List(Of Short))
        _ColorIndexDic(2).Add(CShort(255))
        _ColorIndexDic(2).Add(CShort(255))
        _ColorIndexDic(2).Add(CShort(0))
        _ColorIndexDic.Add(3, New List(Of Short))
        _ColorIndexDic(3).Add(CShort(0))
        _ColorIndexDic(3).Add(CShort(255))
        _ColorIndexDic(3).Add(CShort(0))
        _ColorIndexDic.Add(4, New List(Of Short))
        _ColorIndexDic(4).Add(CShort(0))
        _ColorIndexDic(4).Add(CShort(255))
        _ColorIndexDic(4).Add(CShort(255))
        _ColorIndexDic.Add(5, New List(Of Short))
        _ColorIndexDic(5).Add(CShort(0))
        _ColorIndexDic(5).Add(CShort(0))
        _ColorIndexDic(5).Add(CShort(255))
        _ColorIndexDic.Add(6, New List(Of Short))
        _ColorIndexDic(6).Add(CShort(255))
        _ColorIndexDic(6).Add(CShort(0))
        _ColorIndexDic(6).Add(CShort(255))
        _ColorIndexDic.Add(7, New List(Of Short))
        _ColorIndexDic(7).Add(CShort(255))
        _ColorIndexDic(7).Add(CShort(255))
        _ColorIndexDic(7).Add(CShort(255))
        _ColorIndexDic.Add(8, New List(Of Short))
        _ColorIndexDic(8).Add(CShort(128))
        _ColorIndexDic(8).Add(CShort(128))
        _ColorIndexDic(8).Add(CShort(128))
        _ColorIndexDic.Add(9, New List(Of Short))
        _ColorIndexDic(9).Add(CShort(192))
        _ColorIndexDic(9).Add(CShort(192))
        _ColorIndexDic(9).Add(CShort(192))
        _ColorIndexDic.Add(10, New List(Of Short))
        _ColorIndexDic(10).Add(CShort(255))
        _ColorIndexDic(10).Add(CShort(0))
        _ColorIndexDic(10).Add(CShort(0))
        _ColorIndexDic.Add(11, New List(Of Short))
        _ColorIndexDic(11).Add(CShort(255))
        _ColorIndexDic(11).Add(CShort(127))
        _ColorIndexDic(11).Add(CShort(127))
        _ColorIndexDic.Add(12, New List(Of Short))
        _ColorIndexDic(12).Add(CShort(204))
        _ColorIndexDic(12).Add(CShort(0))
        _ColorIndexDic(12).Add(CShort(0))
        _ColorIndexDic.Add(13, New List(Of Short))
        _ColorIndexDic(13).Add(CShort(204))
        _ColorIndexDic(13).Add(CShort(102))
        _ColorIndexDic(13).Add(CShort(102))
        _ColorIndexDic.Add(14, New List(Of Short))
        _ColorIndexDic(14).Add(CShort(153))
        _ColorIndexDic(14).Add(CShort(0))
        _ColorIndexDic(14).Add(CShort(0))
        _ColorIndexDic.Add(15, New List(Of Short))
        _ColorIndexDic(15).Add(CShort(153))
        _ColorIndexDic(15).Add(CShort(76))
        _ColorIndexDic(15).Add(CShort(76))
        _ColorIndexDic.Add(16, New List(Of Short))
        _ColorIndexDic(16).Add(CShort(127))
        _ColorIndexDic(16).Add(CShort(0))
        _ColorIndexDic(16).Add(CShort(0))
        _ColorIndexDic.Add(17, New List(Of Short))
        _ColorIndexDic(17).Add(CShort(127))
        _ColorIndexDic(17).Add(CShort(63))
        _ColorIndexDic(17).Add(CShort(63))
        _ColorIndexDic.Add(18, New List(Of Short))
        _ColorIndexDic(18).Add(CShort(76))
        _ColorIndexDic(18).Add(CShort(0))
        _ColorIndexDic(18).Add(CShort(0))
        _ColorIndexDic.Add(19, New List(Of Short))
        _ColorIndexDic(19).Add(CShort(76))
        _ColorIndexDic(19).Add(CShort(38))
        _ColorIndexDic(19).Add(CShort(38))
        _ColorIndexDic.Add(20, New List(Of Short))
        _ColorIndexDic(20).Add(CShort(255))
        _ColorIndexDic(20).Add(CShort(63))
        _ColorIndexDic(20).Add(CShort(0))
        _ColorIndexDic.Add(21, New List(Of Short))
        _ColorIndexDic(21).Add(CShort(255))
        _ColorIndexDic(21).Add(CShort(159))
        _ColorIndexDic(21).Add(CShort(127))
        _ColorIndexDic.Add(22, New List(Of Short))
        _ColorIndexDic(22).Add(CShort(204))
        _ColorIndexDic(22).Add(CShort(51))
        _ColorIndexDic(22).Add(CShort(0))
        _ColorIndexDic.Add(23, New List(Of Short))
        _ColorIndexDic(23).Add(CShort(204))
        _ColorIndexDic(23).Add(CShort(127))
        _ColorIndexDic(23).Add(CShort(102))
        _ColorIndexDic.Add(24, New List(Of Short))
        _ColorIndexDic(24).Add(CShort(153))
        _ColorIndexDic(24).Add(CShort(38))
        _ColorIndexDic(24).Add(CShort(0))
        _ColorIndexDic.Add(25, New List(Of Short))
        _ColorIndexDic(25).Add(CShort(153))
        _ColorIndexDic(25).Add(CShort(95))
        _ColorIndexDic(25).Add(CShort(76))
        _ColorIndexDic.Add(26, New List(Of Short))
        _ColorIndexDic(26).Add(CShort(127))
        _ColorIndexDic(26).Add(CShort(31))
        _ColorIndexDic(26).Add(CShort(0))
        _ColorIndexDic.Add(27, New List(Of Short))
        _ColorIndexDic(27).Add(CShort(127))
        _ColorIndexDic(27).Add(CShort(79))
        _ColorIndexDic(27).Add(CShort(63))
        _ColorIndexDic.Add(28, New List(Of Short))
        _ColorIndexDic(28).Add(CShort(76))
        _ColorIndexDic(28).Add(CShort(19))
        _ColorIndexDic(28).Add(CShort(0))
        _ColorIndexDic.Add(29, New List(Of Short))
        _ColorIndexDic(29).Add(CShort(76))
        _ColorIndexDic(29).Add(CShort(47))
        _ColorIndexDic(29).Add(CShort(38))
        _ColorIndexDic.Add(30, New List(Of Short))
        _ColorIndexDic(30).Add(CShort(255))
        _ColorIndexDic(30).Add(CShort(127))
        _ColorIndexDic(30).Add(CShort(0))
        _ColorIndexDic.Add(31, New List(Of Short))
        _ColorIndexDic(31).Add(CShort(255))
        _ColorIndexDic(31).Add(CShort(191))
        _ColorIndexDic(31).Add(CShort(127))
        _ColorIndexDic.Add(32, New List(Of Short))
        _ColorIndexDic(32).Add(CShort(204))
        _ColorIndexDic(32).Add(CShort(102))
        _ColorIndexDic(32).Add(CShort(0))
        _ColorIndexDic.Add(33, New List(Of Short))
        _ColorIndexDic(33).Add(CShort(204))
        _ColorIndexDic(33).Add(CShort(153))
        _ColorIndexDic(33).Add(CShort(102))
        _ColorIndexDic.Add(34, New List(Of Short))
        _ColorIndexDic(34).Add(CShort(153))
        _ColorIndexDic(34).Add(CShort(76))
        _ColorIndexDic(34).Add(CShort(0))
        _ColorIndexDic.Add(35, New List(Of Short))
        _ColorIndexDic(35).Add(CShort(153))
        _ColorIndexDic(35).Add(CShort(114))
        _ColorIndexDic(35).Add(CShort(76))
        _ColorIndexDic.Add(36, New List(Of Short))
        _ColorIndexDic(36).Add(CShort(127))
        _ColorIndexDic(36).Add(CShort(63))
        _ColorIndexDic(36).Add(CShort(0))
        _ColorIndexDic.Add(37, New List(Of Short))
        _ColorIndexDic(37).Add(CShort(127))
        _ColorIndexDic(37).Add(CShort(95))
        _ColorIndexDic(37).Add(CShort(63))
        _ColorIndexDic.Add(38, New List(Of Short))
        _ColorIndexDic(38).Add(CShort(76))
        _ColorIndexDic(38).Add(CShort(38))
        _ColorIndexDic(38).Add(CShort(0))
        _ColorIndexDic.Add(39, New List(Of Short))
        _ColorIndexDic(39).Add(CShort(76))
        _ColorIndexDic(39).Add(CShort(57))
        _ColorIndexDic(39).Add(CShort(38))
        _ColorIndexDic.Add(40, New List(Of Short))
        _ColorIndexDic(40).Add(CShort(255))
        _ColorIndexDic(40).Add(CShort(191))
        _ColorIndexDic(40).Add(CShort(0))
        _ColorIndexDic.Add(41, New List(Of Short))
        _ColorIndexDic(41).Add(CShort(255))
        _ColorIndexDic(41).Add(CShort(223))
        _ColorIndexDic(41).Add(CShort(127))
        _ColorIndexDic.Add(42, New List(Of Short))
        _ColorIndexDic(42).Add(CShort(204))
        _ColorIndexDic(42).Add(CShort(153))
        _ColorIndexDic(42).Add(CShort(0))
        _ColorIndexDic.Add(43, New List(Of Short))
        _ColorIndexDic(43).Add(CShort(204))
        _ColorIndexDic(43).Add(CShort(178))
        _ColorIndexDic(43).Add(CShort(102))
        _ColorIndexDic.Add(44, New List(Of Short))
        _ColorIndexDic(44).Add(CShort(153))
        _ColorIndexDic(44).Add(CShort(114))
        _ColorIndexDic(44).Add(CShort(0))
        _ColorIndexDic.Add(45, New List(Of Short))
        _ColorIndexDic(45).Add(CShort(153))
        _ColorIndexDic(45).Add(CShort(133))
        _ColorIndexDic(45).Add(CShort(76))
        _ColorIndexDic.Add(46, New List(Of Short))
        _ColorIndexDic(46).Add(CShort(127))
        _ColorIndexDic(46).Add(CShort(95))
        _ColorIndexDic(46).Add(CShort(0))
        _ColorIndexDic.Add(47, New List(Of Short))
        _ColorIndexDic(47).Add(CShort(127))
        _ColorIndexDic(47).Add(CShort(111))
        _ColorIndexDic(47).Add(CShort(63))
        _ColorIndexDic.Add(48, New List(Of Short))
        _ColorIndexDic(48).Add(CShort(76))
        _ColorIndexDic(48).Add(CShort(57))
        _ColorIndexDic(48).Add(CShort(0))
        _ColorIndexDic.Add(49, New List(Of Short))
        _ColorIndexDic(49).Add(CShort(76))
        _ColorIndexDic(49).Add(CShort(66))
        _ColorIndexDic(49).Add(CShort(38))
        _ColorIndexDic.Add(50, New List(Of Short))
        _ColorIndexDic(50).Add(CShort(255))
        _ColorIndexDic(50).Add(CShort(255))
        _ColorIndexDic(50).Add(CShort(0))
        _ColorIndexDic.Add(51, New List(Of Short))
        _ColorIndexDic(51).Add(CShort(255))
        _ColorIndexDic(51).Add(CShort(255))
        _ColorIndexDic(51).Add(CShort(127))
        _ColorIndexDic.Add(52, New List(Of Short))
        _ColorIndexDic(52).Add(CShort(204))
        _ColorIndexDic(52).Add(CShort(204))
        _ColorIndexDic(52).Add(CShort(0))
        _ColorIndexDic.Add(53, New List(Of Short))
        _ColorIndexDic(53).Add(CShort(204))
        _ColorIndexDic(53).Add(CShort(204))
        _ColorIndexDic(53).Add(CShort(102))
        _ColorIndexDic.Add(54, New List(Of Short))
        _ColorIndexDic(54).Add(CShort(153))
        _ColorIndexDic(54).Add(CShort(153))
        _ColorIndexDic(54).Add(CShort(0))
        _ColorIndexDic.Add(55, New List(Of Short))
        _ColorIndexDic(55).Add(CShort(153))
        _ColorIndexDic(55).Add(CShort(153))
        _ColorIndexDic(55).Add(CShort(76))
        _ColorIndexDic.Add(56, New List(Of Short))
        _ColorIndexDic(56).Add(CShort(127))
        _ColorIndexDic(56).Add(CShort(127))
        _ColorIndexDic(56).Add(CShort(0))
        _ColorIndexDic.Add(57, New List(Of Short))
        _ColorIndexDic(57).Add(CShort(127))
        _ColorIndexDic(57).Add(CShort(127))
        _ColorIndexDic(57).Add(CShort(63))
        _ColorIndexDic.Add(58, New List(Of Short))
        _ColorIndexDic(58).Add(CShort(76))
        _ColorIndexDic(58).Add(CShort(76))
        _ColorIndexDic(58).Add(CShort(0))
        _ColorIndexDic.Add(59, New List(Of Short))
        _ColorIndexDic(59).Add(CShort(76))
        _ColorIndexDic(59).Add(CShort(76))
        _ColorIndexDic(59).Add(CShort(38))
        _ColorIndexDic.Add(60, New List(Of Short))
        _ColorIndexDic(60).Add(CShort(191))
        _ColorIndexDic(60).Add(CShort(255))
        _ColorIndexDic(60).Add(CShort(0))
        _ColorIndexDic.Add(61, New List(Of Short))
        _ColorIndexDic(61).Add(CShort(223))
        _ColorIndexDic(61).Add(CShort(255))
        _ColorIndexDic(61).Add(CShort(127))
        _ColorIndexDic.Add(62, New List(Of Short))
        _ColorIndexDic(62).Add(CShort(153))
        _ColorIndexDic(62).Add(CShort(204))
        _ColorIndexDic(62).Add(CShort(0))
        _ColorIndexDic.Add(63, New List(Of Short))
        _ColorIndexDic(63).Add(CShort(178))
        _ColorIndexDic(63).Add(CShort(204))
        _ColorIndexDic(63).Add(CShort(102))
        _ColorIndexDic.Add(64, New List(Of Short))
        _ColorIndexDic(64).Add(CShort(114))
        _ColorIndexDic(64).Add(CShort(153))
        _ColorIndexDic(64).Add(CShort(0))
        _ColorIndexDic.Add(65, New List(Of Short))
        _ColorIndexDic(65).Add(CShort(133))
        _ColorIndexDic(65).Add(CShort(153))
        _ColorIndexDic(65).Add(CShort(76))
        _ColorIndexDic.Add(66, New List(Of Short))
        _ColorIndexDic(66).Add(CShort(95))
        _ColorIndexDic(66).Add(CShort(127))
        _ColorIndexDic(66).Add(CShort(0))
        _ColorIndexDic.Add(67, New List(Of Short))
        _ColorIndexDic(67).Add(CShort(111))
        _ColorIndexDic(67).Add(CShort(127))
        _ColorIndexDic(67).Add(CShort(63))
        _ColorIndexDic.Add(68, New List(Of Short))
        _ColorIndexDic(68).Add(CShort(57))
        _ColorIndexDic(68).Add(CShort(76))
        _ColorIndexDic(68).Add(CShort(0))
        _ColorIndexDic.Add(69, New List(Of Short))
        _ColorIndexDic(69).Add(CShort(66))
        _ColorIndexDic(69).Add(CShort(76))
        _ColorIndexDic(69).Add(CShort(38))
        _ColorIndexDic.Add(70, New List(Of Short))
        _ColorIndexDic(70).Add(CShort(127))
        _ColorIndexDic(70).Add(CShort(255))
        _ColorIndexDic(70).Add(CShort(0))
        _ColorIndexDic.Add(71, New List(Of Short))
        _ColorIndexDic(71).Add(CShort(191))
        _ColorIndexDic(71).Add(CShort(255))
        _ColorIndexDic(71).Add(CShort(127))
        _ColorIndexDic.Add(72, New List(Of Short))
        _ColorIndexDic(72).Add(CShort(102))
        _ColorIndexDic(72).Add(CShort(204))
        _ColorIndexDic(72).Add(CShort(0))
        _ColorIndexDic.Add(73, New List(Of Short))
        _ColorIndexDic(73).Add(CShort(153))
        _ColorIndexDic(73).Add(CShort(204))
        _ColorIndexDic(73).Add(CShort(102))
        _ColorIndexDic.Add(74, New List(Of Short))
        _ColorIndexDic(74).Add(CShort(76))
        _ColorIndexDic(74).Add(CShort(153))
        _ColorIndexDic(74).Add(CShort(0))
        _ColorIndexDic.Add(75, New List(Of Short))
        _ColorIndexDic(75).Add(CShort(114))
        _ColorIndexDic(75).Add(CShort(153))
        _ColorIndexDic(75).Add(CShort(76))
        _ColorIndexDic.Add(76, New List(Of Short))
        _ColorIndexDic(76).Add(CShort(63))
        _ColorIndexDic(76).Add(CShort(127))
        _ColorIndexDic(76).Add(CShort(0))
        _ColorIndexDic.Add(77, New List(Of Short))
        _ColorIndexDic(77).Add(CShort(95))
        _ColorIndexDic(77).Add(CShort(127))
        _ColorIndexDic(77).Add(CShort(63))
        _ColorIndexDic.Add(78, New List(Of Short))
        _ColorIndexDic(78).Add(CShort(38))
        _ColorIndexDic(78).Add(CShort(76))
        _ColorIndexDic(78).Add(CShort(0))
        _ColorIndexDic.Add(79, New List(Of Short))
        _ColorIndexDic(79).Add(CShort(57))
        _ColorIndexDic(79).Add(CShort(76))
        _ColorIndexDic(79).Add(CShort(38))
        _ColorIndexDic.Add(80, New List(Of Short))
        _ColorIndexDic(80).Add(CShort(63))
        _ColorIndexDic(80).Add(CShort(255))
        _ColorIndexDic(80).Add(CShort(0))
        _ColorIndexDic.Add(81, New List(Of Short))
        _ColorIndexDic(81).Add(CShort(159))
        _ColorIndexDic(81).Add(CShort(255))
        _ColorIndexDic(81).Add(CShort(127))
        _ColorIndexDic.Add(82, New List(Of Short))
        _ColorIndexDic(82).Add(CShort(51))
        _ColorIndexDic(82).Add(CShort(204))
        _ColorIndexDic(82).Add(CShort(0))
        _ColorIndexDic.Add(83, New List(Of Short))
        _ColorIndexDic(83).Add(CShort(127))
        _ColorIndexDic(83).Add(CShort(204))
        _ColorIndexDic(83).Add(CShort(102))
        _ColorIndexDic.Add(84, New List(Of Short))
        _ColorIndexDic(84).Add(CShort(38))
        _ColorIndexDic(84).Add(CShort(153))
        _ColorIndexDic(84).Add(CShort(0))
        _ColorIndexDic.Add(85, New List(Of Short))
        _ColorIndexDic(85).Add(CShort(95))
        _ColorIndexDic(85).Add(CShort(153))
        _ColorIndexDic(85).Add(CShort(76))
        _ColorIndexDic.Add(86, New List(Of Short))
        _ColorIndexDic(86).Add(CShort(31))
        _ColorIndexDic(86).Add(CShort(127))
        _ColorIndexDic(86).Add(CShort(0))
        _ColorIndexDic.Add(87, New List(Of Short))
        _ColorIndexDic(87).Add(CShort(79))
        _ColorIndexDic(87).Add(CShort(127))
        _ColorIndexDic(87).Add(CShort(63))
        _ColorIndexDic.Add(88, New List(Of Short))
        _ColorIndexDic(88).Add(CShort(19))
        _ColorIndexDic(88).Add(CShort(76))
        _ColorIndexDic(88).Add(CShort(0))
        _ColorIndexDic.Add(89, New List(Of Short))
        _ColorIndexDic(89).Add(CShort(47))
        _ColorIndexDic(89).Add(CShort(76))
        _ColorIndexDic(89).Add(CShort(38))
        _ColorIndexDic.Add(90, New List(Of Short))
        _ColorIndexDic(90).Add(CShort(0))
        _ColorIndexDic(90).Add(CShort(255))
        _ColorIndexDic(90).Add(CShort(0))
        _ColorIndexDic.Add(91, New List(Of Short))
        _ColorIndexDic(91).Add(CShort(127))
        _ColorIndexDic(91).Add(CShort(255))
        _ColorIndexDic(91).Add(CShort(127))
        _ColorIndexDic.Add(92, New List(Of Short))
        _ColorIndexDic(92).Add(CShort(0))
        _ColorIndexDic(92).Add(CShort(204))
        _ColorIndexDic(92).Add(CShort(0))
        _ColorIndexDic.Add(93, New List(Of Short))
        _ColorIndexDic(93).Add(CShort(102))
        _ColorIndexDic(93).Add(CShort(204))
        _ColorIndexDic(93).Add(CShort(102))
        _ColorIndexDic.Add(94, New List(Of Short))
        _ColorIndexDic(94).Add(CShort(0))
        _ColorIndexDic(94).Add(CShort(153))
        _ColorIndexDic(94).Add(CShort(0))
        _ColorIndexDic.Add(95, New List(Of Short))
        _ColorIndexDic(95).Add(CShort(76))
        _ColorIndexDic(95).Add(CShort(153))
        _ColorIndexDic(95).Add(CShort(76))
        _ColorIndexDic.Add(96, New List(Of Short))
        _ColorIndexDic(96).Add(CShort(0))
        _ColorIndexDic(96).Add(CShort(127))
        _ColorIndexDic(96).Add(CShort(0))
        _ColorIndexDic.Add(97, New List(Of Short))
        _ColorIndexDic(97).Add(CShort(63))
        _ColorIndexDic(97).Add(CShort(127))
        _ColorIndexDic(97).Add(CShort(63))
        _ColorIndexDic.Add(98, New List(Of Short))
        _ColorIndexDic(98).Add(CShort(0))
        _ColorIndexDic(98).Add(CShort(76))
        _ColorIndexDic(98).Add(CShort(0))
        _ColorIndexDic.Add(99, New List(Of Short))
        _ColorIndexDic(99).Add(CShort(38))
        _ColorIndexDic(99).Add(CShort(76))
        _ColorIndexDic(99).Add(CShort(38))
        _ColorIndexDic.Add(100, New List(Of Short))
        _ColorIndexDic(100).Add(CShort(0))
        _ColorIndexDic(100).Add(CShort(255))
        _ColorIndexDic(100).Add(CShort(63))
        _ColorIndexDic.Add(101, New List(Of Short))
        _ColorIndexDic(101).Add(CShort(127))
        _ColorIndexDic(101).Add(CShort(255))
        _ColorIndexDic(101).Add(CShort(159))
        _ColorIndexDic.Add(102, New List(Of Short))
        _ColorIndexDic(102).Add(CShort(0))
        _ColorIndexDic(102).Add(CShort(204))
        _ColorIndexDic(102).Add(CShort(51))
        _ColorIndexDic.Add(103, New List(Of Short))
        _ColorIndexDic(103).Add(CShort(102))
        _ColorIndexDic(103).Add(CShort(204))
        _ColorIndexDic(103).Add(CShort(127))
        _ColorIndexDic.Add(104, New List(Of Short))
        _ColorIndexDic(104).Add(CShort(0))
        _ColorIndexDic(104).Add(CShort(153))
        _ColorIndexDic(104).Add(CShort(38))
        _ColorIndexDic.Add(105, New List(Of Short))
        _ColorIndexDic(105).Add(CShort(76))
        _ColorIndexDic(105).Add(CShort(153))
        _ColorIndexDic(105).Add(CShort(95))
        _ColorIndexDic.Add(106, New List(Of Short))
        _ColorIndexDic(106).Add(CShort(0))
        _ColorIndexDic(106).Add(CShort(127))
        _ColorIndexDic(106).Add(CShort(31))
        _ColorIndexDic.Add(107, New List(Of Short))
        _ColorIndexDic(107).Add(CShort(63))
        _ColorIndexDic(107).Add(CShort(127))
        _ColorIndexDic(107).Add(CShort(79))
        _ColorIndexDic.Add(108, New List(Of Short))
        _ColorIndexDic(108).Add(CShort(0))
        _ColorIndexDic(108).Add(CShort(76))
        _ColorIndexDic(108).Add(CShort(19))
        _ColorIndexDic.Add(109, New List(Of Short))
        _ColorIndexDic(109).Add(CShort(38))
        _ColorIndexDic(109).Add(CShort(76))
        _ColorIndexDic(109).Add(CShort(47))
        _ColorIndexDic.Add(110, New List(Of Short))
        _ColorIndexDic(110).Add(CShort(0))
        _ColorIndexDic(110).Add(CShort(255))
        _ColorIndexDic(110).Add(CShort(127))
        _ColorIndexDic.Add(111, New List(Of Short))
        _ColorIndexDic(111).Add(CShort(127))
        _ColorIndexDic(111).Add(CShort(255))
        _ColorIndexDic(111).Add(CShort(191))
        _ColorIndexDic.Add(112, New List(Of Short))
        _ColorIndexDic(112).Add(CShort(0))
        _ColorIndexDic(112).Add(CShort(204))
        _ColorIndexDic(112).Add(CShort(102))
        _ColorIndexDic.Add(113, New List(Of Short))
        _ColorIndexDic(113).Add(CShort(102))
        _ColorIndexDic(113).Add(CShort(204))
        _ColorIndexDic(113).Add(CShort(153))
        _ColorIndexDic.Add(114, New List(Of Short))
        _ColorIndexDic(114).Add(CShort(0))
        _ColorIndexDic(114).Add(CShort(153))
        _ColorIndexDic(114).Add(CShort(76))
        _ColorIndexDic.Add(115, New List(Of Short))
        _ColorIndexDic(115).Add(CShort(76))
        _ColorIndexDic(115).Add(CShort(153))
        _ColorIndexDic(115).Add(CShort(114))
        _ColorIndexDic.Add(116, New List(Of Short))
        _ColorIndexDic(116).Add(CShort(0))
        _ColorIndexDic(116).Add(CShort(127))
        _ColorIndexDic(116).Add(CShort(63))
        _ColorIndexDic.Add(117, New List(Of Short))
        _ColorIndexDic(117).Add(CShort(63))
        _ColorIndexDic(117).Add(CShort(127))
        _ColorIndexDic(117).Add(CShort(95))
        _ColorIndexDic.Add(118, New List(Of Short))
        _ColorIndexDic(118).Add(CShort(0))
        _ColorIndexDic(118).Add(CShort(76))
        _ColorIndexDic(118).Add(CShort(38))
        _ColorIndexDic.Add(119, New List(Of Short))
        _ColorIndexDic(119).Add(CShort(38))
        _ColorIndexDic(119).Add(CShort(76))
        _ColorIndexDic(119).Add(CShort(57))
        _ColorIndexDic.Add(120, New List(Of Short))
        _ColorIndexDic(120).Add(CShort(0))
        _ColorIndexDic(120).Add(CShort(255))
        _ColorIndexDic(120).Add(CShort(191))
        _ColorIndexDic.Add(121, New List(Of Short))
        _ColorIndexDic(121).Add(CShort(127))
        _ColorIndexDic(121).Add(CShort(255))
        _ColorIndexDic(121).Add(CShort(223))
        _ColorIndexDic.Add(122, New List(Of Short))
        _ColorIndexDic(122).Add(CShort(0))
        _ColorIndexDic(122).Add(CShort(204))
        _ColorIndexDic(122).Add(CShort(153))
        _ColorIndexDic.Add(123, New List(Of Short))
        _ColorIndexDic(123).Add(CShort(102))
        _ColorIndexDic(123).Add(CShort(204))
        _ColorIndexDic(123).Add(CShort(178))
        _ColorIndexDic.Add(124, New List(Of Short))
        _ColorIndexDic(124).Add(CShort(0))
        _ColorIndexDic(124).Add(CShort(153))
        _ColorIndexDic(124).Add(CShort(114))
        _ColorIndexDic.Add(125, New List(Of Short))
        _ColorIndexDic(125).Add(CShort(76))
        _ColorIndexDic(125).Add(CShort(153))
        _ColorIndexDic(125).Add(CShort(133))
        _ColorIndexDic.Add(126, New List(Of Short))
        _ColorIndexDic(126).Add(CShort(0))
        _ColorIndexDic(126).Add(CShort(127))
        _ColorIndexDic(126).Add(CShort(95))
        _ColorIndexDic.Add(127, New List(Of Short))
        _ColorIndexDic(127).Add(CShort(63))
        _ColorIndexDic(127).Add(CShort(127))
        _ColorIndexDic(127).Add(CShort(111))
        _ColorIndexDic.Add(128, New List(Of Short))
        _ColorIndexDic(128).Add(CShort(0))
        _ColorIndexDic(128).Add(CShort(76))
        _ColorIndexDic(128).Add(CShort(57))
        _ColorIndexDic.Add(129, New List(Of Short))
        _ColorIndexDic(129).Add(CShort(38))
        _ColorIndexDic(129).Add(CShort(76))
        _ColorIndexDic(129).Add(CShort(66))
        _ColorIndexDic.Add(130, New List(Of Short))
        _ColorIndexDic(130).Add(CShort(0))
        _ColorIndexDic(130).Add(CShort(255))
        _ColorIndexDic(130).Add(CShort(255))
        _ColorIndexDic.Add(131, New List(Of Short))
        _ColorIndexDic(131).Add(CShort(127))
        _ColorIndexDic(131).Add(CShort(255))
        _ColorIndexDic(131).Add(CShort(255))
        _ColorIndexDic.Add(132, New List(Of Short))
        _ColorIndexDic(132).Add(CShort(0))
        _ColorIndexDic(132).Add(CShort(204))
        _ColorIndexDic(132).Add(CShort(204))
        _ColorIndexDic.Add(133, New List(Of Short))
        _ColorIndexDic(133).Add(CShort(102))
        _ColorIndexDic(133).Add(CShort(204))
        _ColorIndexDic(133).Add(CShort(204))
        _ColorIndexDic.Add(134, New List(Of Short))
        _ColorIndexDic(134).Add(CShort(0))
        _ColorIndexDic(134).Add(CShort(153))
        _ColorIndexDic(134).Add(CShort(153))
        _ColorIndexDic.Add(135, New List(Of Short))
        _ColorIndexDic(135).Add(CShort(76))
        _ColorIndexDic(135).Add(CShort(153))
        _ColorIndexDic(135).Add(CShort(153))
        _ColorIndexDic.Add(136, New List(Of Short))
        _ColorIndexDic(136).Add(CShort(0))
        _ColorIndexDic(136).Add(CShort(127))
        _ColorIndexDic(136).Add(CShort(127))
        _ColorIndexDic.Add(137, New List(Of Short))
        _ColorIndexDic(137).Add(CShort(63))
        _ColorIndexDic(137).Add(CShort(127))
        _ColorIndexDic(137).Add(CShort(127))
        _ColorIndexDic.Add(138, New List(Of Short))
        _ColorIndexDic(138).Add(CShort(0))
        _ColorIndexDic(138).Add(CShort(76))
        _ColorIndexDic(138).Add(CShort(76))
        _ColorIndexDic.Add(139, New List(Of Short))
        _ColorIndexDic(139).Add(CShort(38))
        _ColorIndexDic(139).Add(CShort(76))
        _ColorIndexDic(139).Add(CShort(76))
        _ColorIndexDic.Add(140, New List(Of Short))
        _ColorIndexDic(140).Add(CShort(0))
        _ColorIndexDic(140).Add(CShort(191))
        _ColorIndexDic(140).Add(CShort(255))
        _ColorIndexDic.Add(141, New List(Of Short))
        _ColorIndexDic(141).Add(CShort(127))
        _ColorIndexDic(141).Add(CShort(223))
        _ColorIndexDic(141).Add(CShort(255))
        _ColorIndexDic.Add(142, New List(Of Short))
        _ColorIndexDic(142).Add(CShort(0))
        _ColorIndexDic(142).Add(CShort(153))
        _ColorIndexDic(142).Add(CShort(204))
        _ColorIndexDic.Add(143, New List(Of Short))
        _ColorIndexDic(143).Add(CShort(102))
        _ColorIndexDic(143).Add(CShort(178))
        _ColorIndexDic(143).Add(CShort(204))
        _ColorIndexDic.Add(144, New List(Of Short))
        _ColorIndexDic(144).Add(CShort(0))
        _ColorIndexDic(144).Add(CShort(114))
        _ColorIndexDic(144).Add(CShort(153))
        _ColorIndexDic.Add(145, New List(Of Short))
        _ColorIndexDic(145).Add(CShort(76))
        _ColorIndexDic(145).Add(CShort(133))
        _ColorIndexDic(145).Add(CShort(153))
        _ColorIndexDic.Add(146, New List(Of Short))
        _ColorIndexDic(146).Add(CShort(0))
        _ColorIndexDic(146).Add(CShort(95))
        _ColorIndexDic(146).Add(CShort(127))
        _ColorIndexDic.Add(147, New List(Of Short))
        _ColorIndexDic(147).Add(CShort(63))
        _ColorIndexDic(147).Add(CShort(111))
        _ColorIndexDic(147).Add(CShort(127))
        _ColorIndexDic.Add(148, New List(Of Short))
        _ColorIndexDic(148).Add(CShort(0))
        _ColorIndexDic(148).Add(CShort(57))
        _ColorIndexDic(148).Add(CShort(76))
        _ColorIndexDic.Add(149, New List(Of Short))
        _ColorIndexDic(149).Add(CShort(38))
        _ColorIndexDic(149).Add(CShort(66))
        _ColorIndexDic(149).Add(CShort(76))
        _ColorIndexDic.Add(150, New List(Of Short))
        _ColorIndexDic(150).Add(CShort(0))
        _ColorIndexDic(150).Add(CShort(127))
        _ColorIndexDic(150).Add(CShort(255))
        _ColorIndexDic.Add(151, New List(Of Short))
        _ColorIndexDic(151).Add(CShort(127))
        _ColorIndexDic(151).Add(CShort(191))
        _ColorIndexDic(151).Add(CShort(255))
        _ColorIndexDic.Add(152, New List(Of Short))
        _ColorIndexDic(152).Add(CShort(0))
        _ColorIndexDic(152).Add(CShort(102))
        _ColorIndexDic(152).Add(CShort(204))
        _ColorIndexDic.Add(153, New List(Of Short))
        _ColorIndexDic(153).Add(CShort(102))
        _ColorIndexDic(153).Add(CShort(153))
        _ColorIndexDic(153).Add(CShort(204))
        _ColorIndexDic.Add(154, New List(Of Short))
        _ColorIndexDic(154).Add(CShort(0))
        _ColorIndexDic(154).Add(CShort(76))
        _ColorIndexDic(154).Add(CShort(153))
        _ColorIndexDic.Add(155, New List(Of Short))
        _ColorIndexDic(155).Add(CShort(76))
        _ColorIndexDic(155).Add(CShort(114))
        _ColorIndexDic(155).Add(CShort(153))
        _ColorIndexDic.Add(156, New List(Of Short))
        _ColorIndexDic(156).Add(CShort(0))
        _ColorIndexDic(156).Add(CShort(63))
        _ColorIndexDic(156).Add(CShort(127))
        _ColorIndexDic.Add(157, New List(Of Short))
        _ColorIndexDic(157).Add(CShort(63))
        _ColorIndexDic(157).Add(CShort(95))
        _ColorIndexDic(157).Add(CShort(127))
        _ColorIndexDic.Add(158, New List(Of Short))
        _ColorIndexDic(158).Add(CShort(0))
        _ColorIndexDic(158).Add(CShort(38))
        _ColorIndexDic(158).Add(CShort(76))
        _ColorIndexDic.Add(159, New List(Of Short))
        _ColorIndexDic(159).Add(CShort(38))
        _ColorIndexDic(159).Add(CShort(57))
        _ColorIndexDic(159).Add(CShort(76))
        _ColorIndexDic.Add(160, New List(Of Short))
        _ColorIndexDic(160).Add(CShort(0))
        _ColorIndexDic(160).Add(CShort(63))
        _ColorIndexDic(160).Add(CShort(255))
        _ColorIndexDic.Add(161, New List(Of Short))
        _ColorIndexDic(161).Add(CShort(127))
        _ColorIndexDic(161).Add(CShort(159))
        _ColorIndexDic(161).Add(CShort(255))
        _ColorIndexDic.Add(162, New List(Of Short))
        _ColorIndexDic(162).Add(CShort(0))
        _ColorIndexDic(162).Add(CShort(51))
        _ColorIndexDic(162).Add(CShort(204))
        _ColorIndexDic.Add(163, New List(Of Short))
        _ColorIndexDic(163).Add(CShort(102))
        _ColorIndexDic(163).Add(CShort(127))
        _ColorIndexDic(163).Add(CShort(204))
        _ColorIndexDic.Add(164, New List(Of Short))
        _ColorIndexDic(164).Add(CShort(0))
        _ColorIndexDic(164).Add(CShort(38))
        _ColorIndexDic(164).Add(CShort(153))
        _ColorIndexDic.Add(165, New List(Of Short))
        _ColorIndexDic(165).Add(CShort(76))
        _ColorIndexDic(165).Add(CShort(95))
        _ColorIndexDic(165).Add(CShort(153))
        _ColorIndexDic.Add(166, New List(Of Short))
        _ColorIndexDic(166).Add(CShort(0))
        _ColorIndexDic(166).Add(CShort(31))
        _ColorIndexDic(166).Add(CShort(127))
        _ColorIndexDic.Add(167, New List(Of Short))
        _ColorIndexDic(167).Add(CShort(63))
        _ColorIndexDic(167).Add(CShort(79))
        _ColorIndexDic(167).Add(CShort(127))
        _ColorIndexDic.Add(168, New List(Of Short))
        _ColorIndexDic(168).Add(CShort(0))
        _ColorIndexDic(168).Add(CShort(19))
        _ColorIndexDic(168).Add(CShort(76))
        _ColorIndexDic.Add(169, New List(Of Short))
        _ColorIndexDic(169).Add(CShort(38))
        _ColorIndexDic(169).Add(CShort(47))
        _ColorIndexDic(169).Add(CShort(76))
        _ColorIndexDic.Add(170, New List(Of Short))
        _ColorIndexDic(170).Add(CShort(0))
        _ColorIndexDic(170).Add(CShort(0))
        _ColorIndexDic(170).Add(CShort(255))
        _ColorIndexDic.Add(171, New List(Of Short))
        _ColorIndexDic(171).Add(CShort(127))
        _ColorIndexDic(171).Add(CShort(127))
        _ColorIndexDic(171).Add(CShort(255))
        _ColorIndexDic.Add(172, New List(Of Short))
        _ColorIndexDic(172).Add(CShort(0))
        _ColorIndexDic(172).Add(CShort(0))
        _ColorIndexDic(172).Add(CShort(204))
        _ColorIndexDic.Add(173, New List(Of Short))
        _ColorIndexDic(173).Add(CShort(102))
        _ColorIndexDic(173).Add(CShort(102))
        _ColorIndexDic(173).Add(CShort(204))
        _ColorIndexDic.Add(174, New List(Of Short))
        _ColorIndexDic(174).Add(CShort(0))
        _ColorIndexDic(174).Add(CShort(0))
        _ColorIndexDic(174).Add(CShort(153))
        _ColorIndexDic.Add(175, New List(Of Short))
        _ColorIndexDic(175).Add(CShort(76))
        _ColorIndexDic(175).Add(CShort(76))
        _ColorIndexDic(175).Add(CShort(153))
        _ColorIndexDic.Add(176, New List(Of Short))
        _ColorIndexDic(176).Add(CShort(0))
        _ColorIndexDic(176).Add(CShort(0))
        _ColorIndexDic(176).Add(CShort(127))
        _ColorIndexDic.Add(177, New List(Of Short))
        _ColorIndexDic(177).Add(CShort(63))
        _ColorIndexDic(177).Add(CShort(63))
        _ColorIndexDic(177).Add(CShort(127))
        _ColorIndexDic.Add(178, New List(Of Short))
        _ColorIndexDic(178).Add(CShort(0))
        _ColorIndexDic(178).Add(CShort(0))
        _ColorIndexDic(178).Add(CShort(76))
        _ColorIndexDic.Add(179, New List(Of Short))
        _ColorIndexDic(179).Add(CShort(38))
        _ColorIndexDic(179).Add(CShort(38))
        _ColorIndexDic(179).Add(CShort(76))
        _ColorIndexDic.Add(180, New List(Of Short))
        _ColorIndexDic(180).Add(CShort(63))
        _ColorIndexDic(180).Add(CShort(0))
        _ColorIndexDic(180).Add(CShort(255))
        _ColorIndexDic.Add(181, New List(Of Short))
        _ColorIndexDic(181).Add(CShort(159))
        _ColorIndexDic(181).Add(CShort(127))
        _ColorIndexDic(181).Add(CShort(255))
        _ColorIndexDic.Add(182, New List(Of Short))
        _ColorIndexDic(182).Add(CShort(51))
        _ColorIndexDic(182).Add(CShort(0))
        _ColorIndexDic(182).Add(CShort(204))
        _ColorIndexDic.Add(183, New List(Of Short))
        _ColorIndexDic(183).Add(CShort(127))
        _ColorIndexDic(183).Add(CShort(102))
        _ColorIndexDic(183).Add(CShort(204))
        _ColorIndexDic.Add(184, New List(Of Short))
        _ColorIndexDic(184).Add(CShort(38))
        _ColorIndexDic(184).Add(CShort(0))
        _ColorIndexDic(184).Add(CShort(153))
        _ColorIndexDic.Add(185, New List(Of Short))
        _ColorIndexDic(185).Add(CShort(95))
        _ColorIndexDic(185).Add(CShort(76))
        _ColorIndexDic(185).Add(CShort(153))
        _ColorIndexDic.Add(186, New List(Of Short))
        _ColorIndexDic(186).Add(CShort(31))
        _ColorIndexDic(186).Add(CShort(0))
        _ColorIndexDic(186).Add(CShort(127))
        _ColorIndexDic.Add(187, New List(Of Short))
        _ColorIndexDic(187).Add(CShort(79))
        _ColorIndexDic(187).Add(CShort(63))
        _ColorIndexDic(187).Add(CShort(127))
        _ColorIndexDic.Add(188, New List(Of Short))
        _ColorIndexDic(188).Add(CShort(19))
        _ColorIndexDic(188).Add(CShort(0))
        _ColorIndexDic(188).Add(CShort(76))
        _ColorIndexDic.Add(189, New List(Of Short))
        _ColorIndexDic(189).Add(CShort(47))
        _ColorIndexDic(189).Add(CShort(38))
        _ColorIndexDic(189).Add(CShort(76))
        _ColorIndexDic.Add(190, New List(Of Short))
        _ColorIndexDic(190).Add(CShort(127))
        _ColorIndexDic(190).Add(CShort(0))
        _ColorIndexDic(190).Add(CShort(255))
        _ColorIndexDic.Add(191, New List(Of Short))
        _ColorIndexDic(191).Add(CShort(191))
        _ColorIndexDic(191).Add(CShort(127))
        _ColorIndexDic(191).Add(CShort(255))
        _ColorIndexDic.Add(192, New List(Of Short))
        _ColorIndexDic(192).Add(CShort(102))
        _ColorIndexDic(192).Add(CShort(0))
        _ColorIndexDic(192).Add(CShort(204))
        _ColorIndexDic.Add(193, New List(Of Short))
        _ColorIndexDic(193).Add(CShort(153))
        _ColorIndexDic(193).Add(CShort(102))
        _ColorIndexDic(193).Add(CShort(204))
        _ColorIndexDic.Add(194, New List(Of Short))
        _ColorIndexDic(194).Add(CShort(76))
        _ColorIndexDic(194).Add(CShort(0))
        _ColorIndexDic(194).Add(CShort(153))
        _ColorIndexDic.Add(195, New List(Of Short))
        _ColorIndexDic(195).Add(CShort(114))
        _ColorIndexDic(195).Add(CShort(76))
        _ColorIndexDic(195).Add(CShort(153))
        _ColorIndexDic.Add(196, New List(Of Short))
        _ColorIndexDic(196).Add(CShort(63))
        _ColorIndexDic(196).Add(CShort(0))
        _ColorIndexDic(196).Add(CShort(127))
        _ColorIndexDic.Add(197, New List(Of Short))
        _ColorIndexDic(197).Add(CShort(95))
        _ColorIndexDic(197).Add(CShort(63))
        _ColorIndexDic(197).Add(CShort(127))
        _ColorIndexDic.Add(198, New List(Of Short))
        _ColorIndexDic(198).Add(CShort(38))
        _ColorIndexDic(198).Add(CShort(0))
        _ColorIndexDic(198).Add(CShort(76))
        _ColorIndexDic.Add(199, New List(Of Short))
        _ColorIndexDic(199).Add(CShort(57))
        _ColorIndexDic(199).Add(CShort(38))
        _ColorIndexDic(199).Add(CShort(76))
        _ColorIndexDic.Add(200, New List(Of Short))
        _ColorIndexDic(200).Add(CShort(191))
        _ColorIndexDic(200).Add(CShort(0))
        _ColorIndexDic(200).Add(CShort(255))
        _ColorIndexDic.Add(201, New List(Of Short))
        _ColorIndexDic(201).Add(CShort(223))
        _ColorIndexDic(201).Add(CShort(127))
        _ColorIndexDic(201).Add(CShort(255))
        _ColorIndexDic.Add(202, New List(Of Short))
        _ColorIndexDic(202).Add(CShort(153))
        _ColorIndexDic(202).Add(CShort(0))
        _ColorIndexDic(202).Add(CShort(204))
        _ColorIndexDic.Add(203, New List(Of Short))
        _ColorIndexDic(203).Add(CShort(178))
        _ColorIndexDic(203).Add(CShort(102))
        _ColorIndexDic(203).Add(CShort(204))
        _ColorIndexDic.Add(204, New List(Of Short))
        _ColorIndexDic(204).Add(CShort(114))
        _ColorIndexDic(204).Add(CShort(0))
        _ColorIndexDic(204).Add(CShort(153))
        _ColorIndexDic.Add(205, New List(Of Short))
        _ColorIndexDic(205).Add(CShort(133))
        _ColorIndexDic(205).Add(CShort(76))
        _ColorIndexDic(205).Add(CShort(153))
        _ColorIndexDic.Add(206, New List(Of Short))
        _ColorIndexDic(206).Add(CShort(95))
        _ColorIndexDic(206).Add(CShort(0))
        _ColorIndexDic(206).Add(CShort(127))
        _ColorIndexDic.Add(207, New List(Of Short))
        _ColorIndexDic(207).Add(CShort(111))
        _ColorIndexDic(207).Add(CShort(63))
        _ColorIndexDic(207).Add(CShort(127))
        _ColorIndexDic.Add(208, New List(Of Short))
        _ColorIndexDic(208).Add(CShort(57))
        _ColorIndexDic(208).Add(CShort(0))
        _ColorIndexDic(208).Add(CShort(76))
        _ColorIndexDic.Add(209, New List(Of Short))
        _ColorIndexDic(209).Add(CShort(66))
        _ColorIndexDic(209).Add(CShort(38))
        _ColorIndexDic(209).Add(CShort(76))
        _ColorIndexDic.Add(210, New List(Of Short))
        _ColorIndexDic(210).Add(CShort(255))
        _ColorIndexDic(210).Add(CShort(0))
        _ColorIndexDic(210).Add(CShort(255))
        _ColorIndexDic.Add(211, New List(Of Short))
        _ColorIndexDic(211).Add(CShort(255))
        _ColorIndexDic(211).Add(CShort(127))
        _ColorIndexDic(211).Add(CShort(255))
        _ColorIndexDic.Add(212, New List(Of Short))
        _ColorIndexDic(212).Add(CShort(204))
        _ColorIndexDic(212).Add(CShort(0))
        _ColorIndexDic(212).Add(CShort(204))
        _ColorIndexDic.Add(213, New List(Of Short))
        _ColorIndexDic(213).Add(CShort(204))
        _ColorIndexDic(213).Add(CShort(102))
        _ColorIndexDic(213).Add(CShort(204))
        _ColorIndexDic.Add(214, New List(Of Short))
        _ColorIndexDic(214).Add(CShort(153))
        _ColorIndexDic(214).Add(CShort(0))
        _ColorIndexDic(214).Add(CShort(153))
        _ColorIndexDic.Add(215, New List(Of Short))
        _ColorIndexDic(215).Add(CShort(153))
        _ColorIndexDic(215).Add(CShort(76))
        _ColorIndexDic(215).Add(CShort(153))
        _ColorIndexDic.Add(216, New List(Of Short))
        _ColorIndexDic(216).Add(CShort(127))
        _ColorIndexDic(216).Add(CShort(0))
        _ColorIndexDic(216).Add(CShort(127))
        _ColorIndexDic.Add(217, New List(Of Short))
        _ColorIndexDic(217).Add(CShort(127))
        _ColorIndexDic(217).Add(CShort(63))
        _ColorIndexDic(217).Add(CShort(127))
        _ColorIndexDic.Add(218, New List(Of Short))
        _ColorIndexDic(218).Add(CShort(76))
        _ColorIndexDic(218).Add(CShort(0))
        _ColorIndexDic(218).Add(CShort(76))
        _ColorIndexDic.Add(219, New List(Of Short))
        _ColorIndexDic(219).Add(CShort(76))
        _ColorIndexDic(219).Add(CShort(38))
        _ColorIndexDic(219).Add(CShort(76))
        _ColorIndexDic.Add(220, New List(Of Short))
        _ColorIndexDic(220).Add(CShort(255))
        _ColorIndexDic(220).Add(CShort(0))
        _ColorIndexDic(220).Add(CShort(191))
        _ColorIndexDic.Add(221, New List(Of Short))
        _ColorIndexDic(221).Add(CShort(255))
        _ColorIndexDic(221).Add(CShort(127))
        _ColorIndexDic(221).Add(CShort(223))
        _ColorIndexDic.Add(222, New List(Of Short))
        _ColorIndexDic(222).Add(CShort(204))
        _ColorIndexDic(222).Add(CShort(0))
        _ColorIndexDic(222).Add(CShort(153))
        _ColorIndexDic.Add(223, New List(Of Short))
        _ColorIndexDic(223).Add(CShort(204))
        _ColorIndexDic(223).Add(CShort(102))
        _ColorIndexDic(223).Add(CShort(178))
        _ColorIndexDic.Add(224, New List(Of Short))
        _ColorIndexDic(224).Add(CShort(153))
        _ColorIndexDic(224).Add(CShort(0))
        _ColorIndexDic(224).Add(CShort(114))
        _ColorIndexDic.Add(225, New List(Of Short))
        _ColorIndexDic(225).Add(CShort(153))
        _ColorIndexDic(225).Add(CShort(76))
        _ColorIndexDic(225).Add(CShort(133))
        _ColorIndexDic.Add(226, New List(Of Short))
        _ColorIndexDic(226).Add(CShort(127))
        _ColorIndexDic(226).Add(CShort(0))
        _ColorIndexDic(226).Add(CShort(95))
        _ColorIndexDic.Add(227, New List(Of Short))
        _ColorIndexDic(227).Add(CShort(127))
        _ColorIndexDic(227).Add(CShort(63))
        _ColorIndexDic(227).Add(CShort(111))
        _ColorIndexDic.Add(228, New List(Of Short))
        _ColorIndexDic(228).Add(CShort(76))
        _ColorIndexDic(228).Add(CShort(0))
        _ColorIndexDic(228).Add(CShort(57))
        _ColorIndexDic.Add(229, New List(Of Short))
        _ColorIndexDic(229).Add(CShort(76))
        _ColorIndexDic(229).Add(CShort(38))
        _ColorIndexDic(229).Add(CShort(66))
        _ColorIndexDic.Add(230, New List(Of Short))
        _ColorIndexDic(230).Add(CShort(255))
        _ColorIndexDic(230).Add(CShort(0))
        _ColorIndexDic(230).Add(CShort(127))
        _ColorIndexDic.Add(231, New List(Of Short))
        _ColorIndexDic(231).Add(CShort(255))
        _ColorIndexDic(231).Add(CShort(127))
        _ColorIndexDic(231).Add(CShort(191))
        _ColorIndexDic.Add(232, New List(Of Short))
        _ColorIndexDic(232).Add(CShort(204))
        _ColorIndexDic(232).Add(CShort(0))
        _ColorIndexDic(232).Add(CShort(102))
        _ColorIndexDic.Add(233, New List(Of Short))
        _ColorIndexDic(233).Add(CShort(204))
        _ColorIndexDic(233).Add(CShort(102))
        _ColorIndexDic(233).Add(CShort(153))
        _ColorIndexDic.Add(234, New List(Of Short))
        _ColorIndexDic(234).Add(CShort(153))
        _ColorIndexDic(234).Add(CShort(0))
        _ColorIndexDic(234).Add(CShort(76))
        _ColorIndexDic.Add(235, New List(Of Short))
        _ColorIndexDic(235).Add(CShort(153))
        _ColorIndexDic(235).Add(CShort(76))
        _ColorIndexDic(235).Add(CShort(114))
        _ColorIndexDic.Add(236, New List(Of Short))
        _ColorIndexDic(236).Add(CShort(127))
        _ColorIndexDic(236).Add(CShort(0))
        _ColorIndexDic(236).Add(CShort(63))
        _ColorIndexDic.Add(237, New List(Of Short))
        _ColorIndexDic(237).Add(CShort(127))
        _ColorIndexDic(237).Add(CShort(63))
        _ColorIndexDic(237).Add(CShort(95))
        _ColorIndexDic.Add(238, New List(Of Short))
        _ColorIndexDic(238).Add(CShort(76))
        _ColorIndexDic(238).Add(CShort(0))
        _ColorIndexDic(238).Add(CShort(38))
        _ColorIndexDic.Add(239, New List(Of Short))
        _ColorIndexDic(239).Add(CShort(76))
        _ColorIndexDic(239).Add(CShort(38))
        _ColorIndexDic(239).Add(CShort(57))
        _ColorIndexDic.Add(240, New List(Of Short))
        _ColorIndexDic(240).Add(CShort(255))
        _ColorIndexDic(240).Add(CShort(0))
        _ColorIndexDic(240).Add(CShort(63))
        _ColorIndexDic.Add(241, New List(Of Short))
        _ColorIndexDic(241).Add(CShort(255))
        _ColorIndexDic(241).Add(CShort(127))
        _ColorIndexDic(241).Add(CShort(159))
        _ColorIndexDic.Add(242, New List(Of Short))
        _ColorIndexDic(242).Add(CShort(204))
        _ColorIndexDic(242).Add(CShort(0))
        _ColorIndexDic(242).Add(CShort(51))
        _ColorIndexDic.Add(243, New List(Of Short))
        _ColorIndexDic(243).Add(CShort(204))
        _ColorIndexDic(243).Add(CShort(102))
        _ColorIndexDic(243).Add(CShort(127))
        _ColorIndexDic.Add(244, New List(Of Short))
        _ColorIndexDic(244).Add(CShort(153))
        _ColorIndexDic(244).Add(CShort(0))
        _ColorIndexDic(244).Add(CShort(38))
        _ColorIndexDic.Add(245, New List(Of Short))
        _ColorIndexDic(245).Add(CShort(153))
        _ColorIndexDic(245).Add(CShort(76))
        _ColorIndexDic(245).Add(CShort(95))
        _ColorIndexDic.Add(246, New List(Of Short))
        _ColorIndexDic(246).Add(CShort(127))
        _ColorIndexDic(246).Add(CShort(0))
        _ColorIndexDic(246).Add(CShort(31))
        _ColorIndexDic.Add(247, New List(Of Short))
        _ColorIndexDic(247).Add(CShort(127))
        _ColorIndexDic(247).Add(CShort(63))
        _ColorIndexDic(247).Add(CShort(79))
        _ColorIndexDic.Add(248, New List(Of Short))
        _ColorIndexDic(248).Add(CShort(76))
        _ColorIndexDic(248).Add(CShort(0))
        _ColorIndexDic(248).Add(CShort(19))
        _ColorIndexDic.Add(249, New List(Of Short))
        _ColorIndexDic(249).Add(CShort(76))
        _ColorIndexDic(249).Add(CShort(38))
        _ColorIndexDic(249).Add(CShort(47))
        _ColorIndexDic.Add(250, New List(Of Short))
        _ColorIndexDic(250).Add(CShort(51))
        _ColorIndexDic(250).Add(CShort(51))
        _ColorIndexDic(250).Add(CShort(51))
        _ColorIndexDic.Add(251, New List(Of Short))
        _ColorIndexDic(251).Add(CShort(91))
        _ColorIndexDic(251).Add(CShort(91))
        _ColorIndexDic(251).Add(CShort(91))
        _ColorIndexDic.Add(252, New List(Of Short))
        _ColorIndexDic(252).Add(CShort(132))
        _ColorIndexDic(252).Add(CShort(132))
        _ColorIndexDic(252).Add(CShort(132))
        _ColorIndexDic.Add(253, New List(Of Short))
        _ColorIndexDic(253).Add(CShort(173))
        _ColorIndexDic(253).Add(CShort(173))
        _ColorIndexDic(253).Add(CShort(173))
        _ColorIndexDic.Add(254, New List(Of Short))
        _ColorIndexDic(254).Add(CShort(214))
        _ColorIndexDic(254).Add(CShort(214))
        _ColorIndexDic(254).Add(CShort(214))
        ' Key 255 is the last entry; the lookup loop stops at 255, so any entry added with a
        ' higher key would never be considered.
        _ColorIndexDic.Add(255, New List(Of Short))
        _ColorIndexDic(255).Add(CShort(255))
        _ColorIndexDic(255).Add(CShort(255))
        _ColorIndexDic(255).Add(CShort(255))
    End Sub

    ''' <summary>
    ''' Converts a RGB color into the nearest ACI (AutoCAD color index) value
    ''' </summary>
    ''' <param name="c"></param>
    ''' <returns></returns>
    Public Function GetACIfromRGB(c As Color) As Integer
        ' The color's Byte components are widened to Short and passed to the RGB overload; the
        ' alpha channel is ignored.
        Return GetACIfromRGB(CShort(c.R), CShort(c.G), CShort(c.B))
    End Function

    ''' <summary>
    ''' Converts a RGB color into the nearest ACI (AutoCAD color index) value
    ''' </summary>
    ''' <param name="r"></param>
    ''' <param name="g"></param>
    ''' <param name="b"></param>
    ''' <returns></returns>
    Public Function GetACIfromRGB(r As Short, g As Short, b As Short) As Integer
        'Dictionary version will be much faster than recreating the same list every time
        'Find closest ACI for the RGB given.
        Dim i As Short
        ' Holds the RGB triple of the entry currently being compared.
        Dim c As List(Of Short)
        Dim minDistance As Double = Double.MaxValue
        Dim distance As Double
        Dim minACI As Integer = 0

        ' Compares the input against every table entry from 1 to 255 and keeps the closest, so
        ' each call costs 255 distance computations.
        For i = 1 To 255
            c = _ColorIndexDic(i)
            ' Squared Euclidean distance in RGB space; the square root is skipped because it does
            ' not change which entry is nearest. For input (100,100,100) against an entry
            ' (120,90,100): (−20)² + 10² + 0² = 500.
            distance = (r - c(0)) ^ 2 + (g - c(1)) ^ 2 + (b - c(2)) ^ 2
            ' Strict less-than keeps the first entry found on a tie, so when two entries are
            ' equally close the smaller index wins.
            If (distance < minDistance) Then
                minDistance = distance
                minACI = i
            End If
        Next

        ' Any finite distance beats Double.MaxValue on the first iteration, so the result is
        ' always an index from 1 to 255 and the initial 0 is never returned.
        Return minACI

    End Function


#End Region


End Class
End Namespace
