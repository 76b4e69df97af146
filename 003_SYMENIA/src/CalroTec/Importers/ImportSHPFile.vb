' Loads a shapefile through the Catfood.Shapefile library into a list of named layers of 3D
' points, and tracks whether that data has unsaved changes. Read clears the prior state and walks
' every shape. Each multipoint, polyline part or polygon part becomes its own layer, lone points
' gather in one shared layer and three-point parts in one mesh layer. Read then calls Validate,
' which rebuilds the name-to-index cache that FindLayer reads. Shapes without a Z value take their
' height from a metadata field, and ContourLevelRequired reports when such heights were needed but
' none parsed.
Imports System.IO
Imports System.Threading

Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Importers

Namespace CalroTec.Importers
    <Serializable>
    Public Class ImportSHPFile
        ''' <summary>
        ''' Kind of geometry a layer holds; Read assigns only POINT, POLYLINE, POLYGON and MESH.
        ''' </summary>
        <Serializable>
        Public Enum SHP_OBJECT_TYPE
            POINT = 0
            POLYLINE = 1
            POLYGON = 2
            POLYGON_HOLE = 3
            MESH = 4
        End Enum

        ''' <summary>
        ''' One named group of vertices; Data starts empty so Read can append points straight away,
        ''' and Name is the key used by the lookup cache.
        ''' </summary>
        <Serializable>
        Public Class Layer
            Public Type As SHP_OBJECT_TYPE = SHP_OBJECT_TYPE.POINT
            Public Data As Polygon3d = New Polygon3d()
            Public Name As String = ""
        End Class

        ''' <summary>
        ''' Number of characters IsSupportedFormat reads from the start of a file; only the first
        ''' four are tested.
        ''' </summary>
        Private Const FORMAT_LENGTH As Integer = 100

        ''' <summary>
        ''' Starts True, so a new instance needs saving until MarkAsSaved runs.
        ''' </summary>
        Private _notSaved As Boolean = True
        ''' <summary>
        ''' Shared across threads through Abort, which puts a memory barrier around each access.
        ''' </summary>
        Private _abort As Boolean = False
        ''' <summary>
        ''' Read sets this to the file's last write time.
        ''' </summary>
        Private _fileDate As Date = DateTime.Now
        Private _layers As New List(Of Layer)

        ''' <summary>
        ''' Maps each layer name to its index in _layers. Only RebuildLayerLookupCache fills it, so
        ''' it goes stale whenever the list changes without a rebuild.
        ''' </summary>
        Private _layerLookupCache As New Dictionary(Of String, Integer)

        ''' <summary>
        ''' Distinct metadata field names seen across all shapes in the last Read.
        ''' </summary>
        Private _metaNames As New List(Of String)

        ''' <summary>
        ''' Holds whether the most recent non-empty contour value parsed as a number; shapes with no
        ''' such value leave it unchanged.
        ''' </summary>
        Private _contourLevelDetected As Boolean = False
        ''' <summary>
        ''' Set when any shape of a type without Z took its height from the contour level.
        ''' </summary>
        Private _contourLevelUsed As Boolean = False
        ''' <summary>
        ''' Name of a metadata field that Read tries first when looking for a shape's height.
        ''' </summary>
        Private _contourMetaData As String = ""

        ''' <summary>
        ''' Extent from the shapefile header, set in Read.
        ''' </summary>
        Private _bb As New BoundingBox2d()

        ''' <summary>
        ''' Read raises ImportProgress once, with 0, before any work, and raises ImportComplete once
        ''' when it ends.
        ''' </summary>
        Public Event ImportProgress(ByVal percent As Integer)
        Public Event ImportComplete(ByVal success As Boolean)

        ''' <summary>
        ''' The barriers make a value set on one thread visible to another. Read resets it to False
        ''' on entry and reads it only when reporting completion.
        ''' </summary>
        Property Abort As Boolean
            Get
                Dim result As Boolean = _abort
                Thread.MemoryBarrier()
                Return result
            End Get
            Set(ByVal value As Boolean)
                Thread.MemoryBarrier()
                _abort = value
            End Set
        End Property

        ''' <summary>
        ''' The FileDate, Layers, MetaNames and ContourMetaData setters all mark the object unsaved,
        ''' even if the value is unchanged.
        ''' </summary>
        Property FileDate As Date
            Get
                Return _fileDate
            End Get
            Set(ByVal value As Date)
                _fileDate = value
                _notSaved = True
            End Set
        End Property

        Property Layers As List(Of Layer)
            Get
                Return _layers
            End Get
            Set(ByVal value As List(Of Layer))
                _layers = value
                _notSaved = True
            End Set
        End Property

        Property MetaNames As List(Of String)
            Get
                Return _metaNames
            End Get
            Set(ByVal value As List(Of String))
                _metaNames = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' True when some shape needed its height from a contour value and the last contour value
        ''' found did not parse, or none was found. Example: a PolyLine file with no height field
        ''' gives used True and detected False, so this returns True; a file of only PolyLineZ
        ''' shapes returns False.
        ''' </summary>
        ReadOnly Property ContourLevelRequired As Boolean
            Get
                Return _contourLevelDetected = False AndAlso _contourLevelUsed
            End Get
        End Property

        Property ContourMetaData As String
            Get
                Return _contourMetaData
            End Get
            Set(ByVal value As String)
                _contourMetaData = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        '''  Determine if this item needs saving
        ''' </summary>
        ''' <returns>true is it needs saving</returns>
        Public Function NeedsSaving() As Boolean
            ' One layer with unsaved data is enough, whatever _notSaved holds.
            If Not _layers Is Nothing Then
                For Each shpLayer In _layers
                    If shpLayer.Data.NeedsSaving Then Return True
                Next
            End If

            Return _notSaved
        End Function

        ''' <summary>
        ''' Mark this item as saved, even though some property may have 
        ''' been changed which would normaly change the notSaved flag back 
        ''' to true.
        ''' </summary>
        Protected Sub MarkAsSaved()

            ' Each layer's own flag is cleared too, so NeedsSaving returns False afterwards.
            If Not _layers Is Nothing Then
                For Each shpLayer In _layers
                    shpLayer.Data.MarkAsSaved()
                Next
            End If

            _notSaved = False
        End Sub


        ''' <summary>
        ''' Copies state from another ImportSHPFile into this one. It builds fresh Layer objects,
        ''' each with a Polygon3d constructed from the source layer's data, and a new metadata list,
        ''' so the two instances do not share those lists; _notSaved and _bb are not touched.
        ''' </summary>
        Protected Sub MemberCopy(ByVal obj As Object)
            Dim that As ImportSHPFile = obj

            _abort = that._abort
            _fileDate = that._fileDate

            _layers = New List(Of Layer)
            If Not that._layers Is Nothing Then
                For Each shpLayer In that._layers
                    Dim newLayer = New Importers.ImportSHPFile.Layer With {
                               .Data = New Polygon3d(shpLayer.Data),
                               .Name = shpLayer.Name,
                               .Type = shpLayer.Type
                           }
                    _layers.Add(newLayer)
                Next
            End If
            ' Cached indices must match the new list, so the cache is rebuilt after the copy.
            RebuildLayerLookupCache()

            _metaNames = New List(Of String)(that._metaNames)

            _contourLevelDetected = that._contourLevelDetected
            _contourLevelUsed = that._contourLevelUsed
            _contourMetaData = that._contourMetaData
        End Sub

        ''' <summary>
        ''' Runs each layer's own validation, then rebuilds the name cache; a duplicate layer name
        ''' makes the rebuild throw.
        ''' </summary>
        Public Sub Validate()
            If Not _layers Is Nothing Then
                For Each shpLayer In _layers
                    shpLayer.Data.Validate()
                Next
            End If
            RebuildLayerLookupCache()
        End Sub

        ''' <summary>
        ''' Return true is the format of the file is the correct shape file format, false 
        ''' otherwise
        ''' </summary>
        ''' <param name="filename">An existing file</param>
        ''' <returns>true if a shp file, flase otherwise</returns>
        Public Shared Function IsSupportedFormat(ByVal filename As String) As FILE_FORMAT
            ' The upper bound is FORMAT_LENGTH, so the array has one more slot than is ever
            ' filled; unread slots hold character code 0.
            Dim header(FORMAT_LENGTH) As Char
            Dim headerStr = ""

            Dim fs As FileStream = Nothing
            Dim sr As StreamReader = Nothing

            Try
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
                ' A missing file is INVALID; an existing file gets VALID_SUPPORTED or
                ' VALID_NOT_SUPPORTED unless reading fails.
                If Not IO.File.Exists(filename) Then Return FILE_FORMAT.INVALID

                ' Opened read-only with FileShare.Read, so the check can run while other readers
                ' hold the file.
                fs = New IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                sr = New IO.StreamReader(fs)

                ' Read returns the count of characters actually read, so a short file copies only
                ' what exists.
                For x = 0 To sr.Read(header, 0, FORMAT_LENGTH) - 1
                    headerStr = headerStr & header(x)
                Next

                ' The first four characters must have codes 0, 0, 39 and 10. A file shorter than
                ' four characters fails, because its unread slots hold code 0.
                If Not (Asc(header(0)) = 0 AndAlso Asc(header(1)) = 0 AndAlso Asc(header(2)) = 39 AndAlso Asc(header(3)) = 10) Then
                    Return FILE_FORMAT.VALID_NOT_SUPPORTED
                End If
                Return FILE_FORMAT.VALID_SUPPORTED
            Catch e As IOException
                Throw
            Catch e As Exception
                Return FILE_FORMAT.CANNOT_DETERMINE
            Finally
                If (Not sr Is Nothing) Then
                    sr.Close()
                End If
                sr = Nothing

                If (Not fs Is Nothing) Then
                    fs.Close()
                End If
                fs = Nothing

            End Try
            Return FILE_FORMAT.INVALID

        End Function

        ''' <summary>
        ''' Replaces the previous layers and metadata names. ImportComplete is raised from Finally,
        ''' so it fires even when an exception propagates, and its argument is then False, as after
        ''' an abort.
        ''' </summary>
        Public Sub Read(ByVal filename As String)
            ' Set only after Validate returns, so an exception leaves it False for the completion
            ' event.
            Dim succeeded As Boolean = False
            Try
                Abort = False
                RaiseEvent ImportProgress(0)
                ' Clear empties these lists in place, so a caller holding one of them sees the new
                ' contents.
                _layers.Clear()
                _metaNames.Clear()
                _contourLevelDetected = False
                _contourLevelUsed = False
                ' Using disposes the shapefile reader even when a shape throws.
                Using shpFile As New Catfood.Shapefile.Shapefile()
                    shpFile.Open(filename)
                    _fileDate = IO.File.GetLastWriteTime(filename)

                    Dim totalRecords As Integer = shpFile.Count

                    ' The box is reset and then grown by the header's two opposite corners, so it
                    ' holds the declared extent rather than one computed from the shapes.
                    _bb.Reset()
                    _bb.Combine(shpFile.BoundingBox.Left, shpFile.BoundingBox.Bottom)
                    _bb.Combine(shpFile.BoundingBox.Right, shpFile.BoundingBox.Top)

                    ' These two layers collect data from all shapes and are added only at the end,
                    ' and only if not empty.
                    Dim pointsLayer As New Layer With {.Type = SHP_OBJECT_TYPE.POINT, .Name = "Point Cloud"}
                    Dim meshLayer As New Layer With {.Type = SHP_OBJECT_TYPE.MESH, .Name = "Merged Mesh"}

                    ' Collects each metadata field name once, whichever shapes list it.
                    Dim metaNameSet As New HashSet(Of String)
                    Dim flatBottom As Boolean = True

                    For Each shape In shpFile
                        ' Reset for each shape, so a shape without a readable height gets a Z of
                        ' 0.
                        Dim contourLevel As Double = 0
                        Dim metaData = shape.GetMetadataNames()

                        If Not metaData Is Nothing Then
                            For Each metaName In metaData
                                If Not metaNameSet.Contains(metaName) Then metaNameSet.Add(metaName)
                            Next

                            Dim contour As String = ""

                            ' Search order for the height field: the ContourMetaData name, then
                            ' ContourEle, Contour and elevation, then the only field when a shape
                            ' has exactly one, then elev_ft and elev_m. The first non-empty value
                            ' wins; fields Contour=12.5 and elev_m=3 give 12.5.
                            If Not String.IsNullOrEmpty(_contourMetaData) Then
                                contour = shape.GetMetadata(_contourMetaData)
                            End If

                            If String.IsNullOrEmpty(contour) Then contour = shape.GetMetadata("ContourEle")
                            If String.IsNullOrEmpty(contour) Then contour = shape.GetMetadata("Contour")
                            If String.IsNullOrEmpty(contour) Then contour = shape.GetMetadata("elevation")
                            If String.IsNullOrEmpty(contour) AndAlso metaData.Length = 1 Then
                                contour = shape.GetMetadata(metaData(0))
                            End If
                            If String.IsNullOrEmpty(contour) Then contour = shape.GetMetadata("elev_ft")
                            If String.IsNullOrEmpty(contour) Then contour = shape.GetMetadata("elev_m")

                            If Not String.IsNullOrEmpty(contour) Then
                                ' TryParse uses the current culture and sets contourLevel to 0 on
                                ' failure. Its result overwrites the detected flag for every shape
                                ' with a non-empty value.
                                _contourLevelDetected = Double.TryParse(contour, contourLevel)
                            End If
                        End If

                        ' Types without Z take their Z from contourLevel and set
                        ' _contourLevelUsed; Z types use each point's own Z. M values are not
                        ' read.
                        Select Case shape.Type
                            ' Single points from every record go into the one shared Point Cloud
                            ' layer instead of a layer each.
                            Case Catfood.Shapefile.ShapeType.Point
                                Dim pointShape = CType(shape, Catfood.Shapefile.ShapePoint)
                                pointsLayer.Data.Add(New Vector3d(pointShape.Point.X, pointShape.Point.Y, contourLevel))
                                _contourLevelUsed = True
                            Case Catfood.Shapefile.ShapeType.PointM
                                Dim pointShape = CType(shape, Catfood.Shapefile.ShapePointM)
                                pointsLayer.Data.Add(New Vector3d(pointShape.Point.X, pointShape.Point.Y, contourLevel))
                                _contourLevelUsed = True
                            Case Catfood.Shapefile.ShapeType.PointZ
                                Dim pointShape = CType(shape, Catfood.Shapefile.ShapePointZ)
                                pointsLayer.Data.Add(New Vector3d(pointShape.Point.X, pointShape.Point.Y, pointShape.Point.Z))
                            ' Each multipoint record becomes its own layer named after its record
                            ' number, so record 5 gives Shape 5.
                            Case Catfood.Shapefile.ShapeType.MultiPoint
                                Dim multiPoint = CType(shape, Catfood.Shapefile.ShapeMultiPoint)
                                Dim shpLayer As New Layer With {.Type = SHP_OBJECT_TYPE.POINT, .Name = "Shape " & shape.RecordNumber}
                                For Each point In multiPoint.Points
                                    Dim p1 = New Vector3d(point.X, point.Y, contourLevel)
                                    shpLayer.Data.Add(p1)
                                Next
                                _layers.Add(shpLayer)
                                _contourLevelUsed = True
                            Case Catfood.Shapefile.ShapeType.MultiPointM
                                Dim multiPoint = CType(shape, Catfood.Shapefile.ShapeMultiPointM)
                                Dim shpLayer As New Layer With {.Type = SHP_OBJECT_TYPE.POINT, .Name = "Shape " & shape.RecordNumber}
                                For Each point In multiPoint.Points
                                    Dim p1 = New Vector3d(point.X, point.Y, contourLevel)
                                    shpLayer.Data.Add(p1)
                                Next
                                _layers.Add(shpLayer)
                                _contourLevelUsed = True
                            Case Catfood.Shapefile.ShapeType.MultiPointZ
                                Dim multiPoint = CType(shape, Catfood.Shapefile.ShapeMultiPointZ)
                                Dim shpLayer As New Layer With {.Type = SHP_OBJECT_TYPE.POINT, .Name = "Shape " & shape.RecordNumber}
                                For Each point In multiPoint.Points
                                    Dim p1 = New Vector3d(point.X, point.Y, point.Z)
                                    shpLayer.Data.Add(p1)
                                Next
                                _layers.Add(shpLayer)
                            Case Catfood.Shapefile.ShapeType.Polygon
                                Dim polygon = CType(shape, Catfood.Shapefile.ShapePolygon)
                                ' Each part becomes its own layer. The suffix is added only when
                                ' there are several parts, so record 7 with two parts gives Shape
                                ' 7 Part 0 and Shape 7 Part 1.
                                Dim partNum = -1
                                For Each part In polygon.Parts
                                    partNum += 1
                                    Dim shpLayer As New Layer With {.Type = SHP_OBJECT_TYPE.POLYGON, .Name = "Shape " & shape.RecordNumber}
                                    If polygon.Parts.Count > 1 Then
                                        shpLayer.Name &= " Part " & partNum
                                    End If

                                    For Each point In part
                                        Dim p1 = New Vector3d(point.X, point.Y, contourLevel)
                                        shpLayer.Data.Add(p1)
                                        ' Parts of exactly three points are also copied, in order,
                                        ' into the shared mesh layer, which grows by three
                                        ' vertices for each such part.
                                        If part.Length = 3 Then meshLayer.Data.Add(New Vector3d(point.X, point.Y, contourLevel))
                                    Next
                                    _layers.Add(shpLayer)
                                Next
                                _contourLevelUsed = True
                            Case Catfood.Shapefile.ShapeType.PolygonM
                                Dim polygon = CType(shape, Catfood.Shapefile.ShapePolygonM)
                                Dim partNum = -1
                                For Each part In polygon.Parts
                                    partNum += 1
                                    Dim shpLayer As New Layer With {.Type = SHP_OBJECT_TYPE.POLYGON, .Name = "Shape " & shape.RecordNumber}
                                    If polygon.Parts.Count > 1 Then
                                        shpLayer.Name &= " Part " & partNum
                                    End If

                                    For Each point In part
                                        Dim p1 = New Vector3d(point.X, point.Y, contourLevel)
                                        shpLayer.Data.Add(p1)
                                        If part.Length = 3 Then meshLayer.Data.Add(New Vector3d(point.X, point.Y, contourLevel))
                                    Next
                                    _layers.Add(shpLayer)
                                Next
                                _contourLevelUsed = True
                            ' Same layout as Polygon, but heights come from each point's Z and
                            ' _contourLevelUsed is left unchanged.
                            Case Catfood.Shapefile.ShapeType.PolygonZ
                                Dim polygon = CType(shape, Catfood.Shapefile.ShapePolygonZ)
                                Dim partNum = -1
                                For Each part In polygon.Parts
                                    partNum += 1
                                    Dim shpLayer As New Layer With {.Type = SHP_OBJECT_TYPE.POLYGON, .Name = "Shape " & shape.RecordNumber}
                                    If polygon.Parts.Count > 1 Then
                                        shpLayer.Name &= " Part " & partNum
                                    End If

                                    For Each point In part
                                        Dim p1 = New Vector3d(point.X, point.Y, point.Z)
                                        shpLayer.Data.Add(p1)
                                        flatBottom = flatBottom AndAlso (contourLevel = Math.Round(point.Z, 9) OrElse contourLevel = 0)
                                        If part.Length = 3 Then meshLayer.Data.Add(New Vector3d(point.X, point.Y, point.Z))
                                    Next
                                    _layers.Add(shpLayer)
                                Next
                            Case Catfood.Shapefile.ShapeType.PolyLine
                                ' Shapefile does not contain height information
                                Dim polyLine = CType(shape, Catfood.Shapefile.ShapePolyLine)
                                ' Polylines follow the same part-to-layer naming and three-point
                                ' mesh rule as polygons.
                                Dim partNum = -1
                                For Each part In polyLine.Parts
                                    partNum += 1
                                    Dim shpLayer As New Layer With {.Type = SHP_OBJECT_TYPE.POLYLINE, .Name = "Shape " & shape.RecordNumber}
                                    If polyLine.Parts.Count > 1 Then
                                        shpLayer.Name &= " Part " & partNum
                                    End If

                                    For Each point In part
                                        Dim p1 = New Vector3d(point.X, point.Y, contourLevel)
                                        shpLayer.Data.Add(p1)
                                        If part.Length = 3 Then meshLayer.Data.Add(New Vector3d(point.X, point.Y, contourLevel))
                                    Next
                                    _layers.Add(shpLayer)
                                Next
                                _contourLevelUsed = True
                            Case Catfood.Shapefile.ShapeType.PolyLineM
                                ' Shapefile does not contain height information
                                Dim polyLine = CType(shape, Catfood.Shapefile.ShapePolyLineM)
                                Dim partNum = -1
                                For Each part In polyLine.Parts
                                    partNum += 1
                                    Dim shpLayer As New Layer With {.Type = SHP_OBJECT_TYPE.POLYLINE, .Name = "Shape " & shape.RecordNumber}
                                    If polyLine.Parts.Count > 1 Then
                                        shpLayer.Name &= " Part " & partNum
                                    End If

                                    For Each point In part
                                        Dim p1 = New Vector3d(point.X, point.Y, contourLevel)
                                        shpLayer.Data.Add(p1)
                                        If part.Length = 3 Then meshLayer.Data.Add(New Vector3d(point.X, point.Y, contourLevel))
                                    Next
                                    _layers.Add(shpLayer)
                                Next
                                _contourLevelUsed = True
                            ' Heights come from each point's Z, as with PolygonZ.
                            Case Catfood.Shapefile.ShapeType.PolyLineZ
                                Dim polyLine = CType(shape, Catfood.Shapefile.ShapePolyLineZ)
                                Dim partNum = -1
                                For Each partZ In polyLine.Parts
                                    partNum += 1
                                    Dim shpLayer As New Layer With {.Type = SHP_OBJECT_TYPE.POLYLINE, .Name = "Shape " & shape.RecordNumber}
                                    If polyLine.Parts.Count > 1 Then
                                        shpLayer.Name &= " Part " & partNum
                                    End If

                                    For Each point In partZ
                                        Dim p1 = New Vector3d(point.X, point.Y, point.Z)
                                        shpLayer.Data.Add(p1)
                                        flatBottom = flatBottom AndAlso (contourLevel = Math.Round(point.Z, 9) OrElse contourLevel = 0)

                                        If partZ.Length = 3 Then meshLayer.Data.Add(New Vector3d(point.X, point.Y, point.Z))
                                    Next
                                    _layers.Add(shpLayer)
                                Next
                        End Select

                    Next

                    ' Both inserts go to index 0, so when both exist the mesh layer comes first
                    ' and the point cloud second, ahead of all shape layers.
                    If pointsLayer.Data.Count > 0 Then _layers.Insert(0, pointsLayer)
                    If meshLayer.Data.Count > 0 Then _layers.Insert(0, meshLayer)
                    _metaNames.AddRange(metaNameSet.ToList)
                End Using
                ' Validate builds the lookup cache after the reader is disposed; a duplicate layer
                ' name throws here and the import reports failure.
                Validate()
                succeeded = True
            Finally
                RaiseEvent ImportComplete(succeeded AndAlso Not Abort)
            End Try
        End Sub

        ''' <summary>
        ''' Looks a layer up by name through the cache. The index argument only receives the
        ''' TryGetValue result, so any value passed in is ignored, and an unknown name gives
        ''' Nothing. The cache must have been rebuilt since Layers last changed, or the index can
        ''' point at another layer or past the end.
        ''' </summary>
        Public Function FindLayer(name As String, Optional index As Integer = -1) As Layer
            If _layerLookupCache.TryGetValue(name, index) Then
                Return _layers(index)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Records each layer's list position under its name. Dictionary.Add throws
        ''' ArgumentException on a repeated name and leaves the entries added before it in the
        ''' cache.
        ''' </summary>
        Public Sub RebuildLayerLookupCache()
            _layerLookupCache.Clear()

            If Not _layers Is Nothing Then
                Dim index = -1
                For Each shpLayer In _layers
                    index += 1
                    _layerLookupCache.Add(shpLayer.Name, index)
                Next
            End If
        End Sub
    End Class
End Namespace
