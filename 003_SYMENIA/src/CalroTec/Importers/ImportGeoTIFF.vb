Imports BitMiracle.LibTiff.Classic
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SYMENIAUtilities

Namespace CalroTec.Importers
''' <summary>
''' Holds one GeoTIFF elevation grid. Read fills the original raster and transform, Crop and
''' Subsample replace the working raster and adjust the transform, and Reset restores both.
''' CalculateTransformedPoints must run before MakeGeometryNode, because the mesh triangles index
''' into the points it builds.
''' </summary>
Public Class ImportGeoTIFF
    Public Event ImportProgress(percent As Integer)
    Public Event ImportComplete(success As Boolean)

    ''' <summary>
    ''' Cell size and position of cell (0,0) in map units. ScaleY from the GeoTIFF headers is
    ''' negated, so it is negative and row indices run downward in map Y.
    ''' </summary>
    Structure Transform
        Dim ScaleX, ScaleY, OffsetX, OffsetY As Double
    End Structure

    Public Class ImportException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Size of the current working grid. Crop and Subsample change it and Reset restores the size
    ''' read from the file.
    ''' </summary>
    Public Width As Integer = 0
    Public Height As Integer = 0
    ''' <summary>
    ''' Set by Read from the grid's corner coordinates. When True, GridToUtm converts every point
    ''' from latitude/longitude to UTM.
    ''' </summary>
    Public DataLikelyLatLong As Boolean = False

    ''' <summary>
    ''' Rows indexed (row)(column), filled once by Read. Crop and Subsample only read from it and
    ''' never write to it.
    ''' </summary>
    Private _rasterOrig()() As Double = Nothing
    Private _widthOrig As Integer = 0
    Private _heightOrig As Integer = 0
    ''' <summary>
    ''' Working grid. Nothing means the working grid is the original, and every reader checks this
    ''' before choosing which array to use.
    ''' </summary>
    Private _raster()() As Double = Nothing
    ''' <summary>
    ''' Written by CalculateTransformedPoints and read by MakeGeometryNode.
    ''' </summary>
    Private _points As Polygon3d
    Private _filePath As String
    Private _fileDate As Date
    Private _scaleX, _scaleY As Double
    Private _offsetX, _offsetY As Double
    ''' <summary>
    ''' Snapshot of the transform taken by Read so that Reset can undo the offset and scale changes
    ''' made by Crop and Subsample.
    ''' </summary>
    Private _transformOrig As Transform

    ''' <summary>
    ''' Returns False only when the file does not exist. Unsupported or unreadable content throws
    ''' ImportException instead, and ImportComplete is raised only on success.
    ''' </summary>
    Public Function Read(ByVal filePath As String) As Boolean
        _filePath = filePath
        If (Not System.IO.File.Exists(_filePath)) Then Return False

        RaiseEvent ImportProgress(0)

        _fileDate = IO.File.GetLastWriteTime(_filePath)

        ' Opens the file separately to read the GeoTIFF georeferencing tags. The result is Nothing
        ' when they are absent, in which case a world file is tried.
        Dim headerTransform = ReadTransformHeaders(_filePath)

        Using tif As Tiff = Tiff.Open(_filePath, "r")
            If tif Is Nothing Then Throw New ImportException("Unable to read GeoTIFF file.")

            If tif.IsTiled Then Throw New ImportException("Tiled data not supported." & Environment.NewLine &
                                                          "Please resave your GeoTIFF with the tiled data option disabled.")

            Dim bitsPerSample As Integer
            Dim sampleFormat As SampleFormat
            Try
                ' A missing tag makes GetField return Nothing, so indexing it throws, and the
                ' Catch below turns that into the missing-tags message.
                Dim photometricInterpretation As Integer = tif.GetField(TiffTag.PHOTOMETRIC)(0).ToInt
                If Not photometricInterpretation = Photometric.MINISBLACK Then Throw New ImportException("Data must not be RGB.")

                bitsPerSample = tif.GetField(TiffTag.BITSPERSAMPLE)(0).ToInt
                sampleFormat = CType(tif.GetField(TiffTag.SAMPLEFORMAT)(0).ToInt, SampleFormat)
                ' An unspecified sample format is decoded as unsigned integers.
                If sampleFormat = SampleFormat.VOID Then sampleFormat = SampleFormat.UINT 'sampleformat = 4 for grids from SMS
                If sampleFormat = SampleFormat.COMPLEXIEEEFP OrElse sampleFormat = SampleFormat.COMPLEXINT Then Throw New ImportException("Elevation values are in an incompatible sample format")


                Width = tif.GetField(TiffTag.IMAGEWIDTH)(0).ToInt
                Height = tif.GetField(TiffTag.IMAGELENGTH)(0).ToInt
                _widthOrig = Width
                _heightOrig = Height


                If headerTransform.HasValue Then
                    'scaleX/Y are grid size in mapped units (probably utm meters)
                    'offsetX/Y are coordinate in the original units of horizontal
                    _scaleX = headerTransform.Value.ScaleX
                    _scaleY = headerTransform.Value.ScaleY

                    _offsetX = headerTransform.Value.OffsetX
                    _offsetY = headerTransform.Value.OffsetY

                    'subtract half cell size not necessary as readtransformheaders includes that
                Else
                    ' If there is no usable world file either, scale and offset keep whatever
                    ' values they already held, which are zero on a fresh instance.
                    Call LoadTransformFile()
                End If



            Catch ex As Exception
                ' ImportExceptions raised inside the Try keep their own message; any other error
                ' is reported as missing tags.
                If TypeOf ex Is ImportException Then Throw
                Throw New ImportException("Required tags are missing from the GeoTIFF file.")
            End Try

            _transformOrig = New Transform With {.ScaleX = _scaleX, .ScaleY = _scaleY, .OffsetX = _offsetX, .OffsetY = _offsetY}
            ' The two corners are the offset and offset plus size times scale. For example, offset
            ' (150.0, -33.0), scale (0.001, -0.001) and a 1000x1000 grid give the corners (150.0,
            ' -33.0) and (151.0, -34.0).
            DataLikelyLatLong = Miscelllaneous.AreCoordsLikelyLatLong({New Vec2(_offsetX, _offsetY), New Vec2(_offsetX + Width * _scaleX, _offsetY + Height * _scaleY)})

            ReDim _rasterOrig(Height - 1)
            For j = 0 To Height - 1
                ReDim _rasterOrig(j)(Width - 1)
            Next

            ' One scanline holds one row of samples, packed at bitsPerSample/8 bytes each.
            Dim buf((tif.ScanlineSize - 1)) As Byte

            Dim lastProgress = DateTime.Now
            For j = 0 To (Height - 1)
                If Not tif.ReadScanline(buf, j) Then Throw New System.Exception("Error reading GeoTIFF file")

                Dim nowProgress = DateTime.Now
                ' Progress is raised at most every 500 ms. For example, row 250 of 501 rows
                ' reports 100*250\500 = 50.
                If (nowProgress.Subtract(lastProgress).TotalMilliseconds > 500) Then
                    lastProgress = DateTime.Now
                    RaiseEvent ImportProgress(100 * j \ (Height - 1))
                End If

                Dim rasterRow = _rasterOrig(j)
                For i = 0 To Width - 1
                    Dim z As Double
                    ' Each format maps its own no-data value to NaN: MinValue for floats and
                    ' Int32, zero for unsigned types, 255 for bytes, and anything at or below
                    ' -32767 for Int16. The byte offset is the column times the sample size, and
                    ' 8-bit data ignores sampleFormat.
                    If bitsPerSample = 64 AndAlso sampleFormat = SampleFormat.IEEEFP Then
                        Dim val = BitConverter.ToDouble(buf, i * 8)
                        z = If(val <> Double.MinValue, val, Double.NaN)
                    ElseIf bitsPerSample = 32 AndAlso sampleFormat = SampleFormat.IEEEFP Then
                        Dim val = BitConverter.ToSingle(buf, i * 4)
                        z = If(val <> Single.MinValue, val, Double.NaN)
                    ElseIf bitsPerSample = 32 AndAlso sampleFormat = SampleFormat.INT Then
                        Dim val = BitConverter.ToInt32(buf, i * 4)
                        z = If(val <> Int32.MinValue, val, Double.NaN)
                    ElseIf bitsPerSample = 32 AndAlso sampleFormat = SampleFormat.UINT Then
                        Dim val = BitConverter.ToUInt32(buf, i * 4)
                        z = If(val <> 0, val, Double.NaN)
                    ElseIf bitsPerSample = 16 AndAlso sampleFormat = SampleFormat.INT Then
                        Dim val = BitConverter.ToInt16(buf, i * 2)
                        z = If(val > -32767, val, Double.NaN)
                    ElseIf bitsPerSample = 16 AndAlso sampleFormat = SampleFormat.UINT Then
                        Dim val = BitConverter.ToUInt16(buf, i * 2)
                        z = If(val <> 0, val, Double.NaN)
                    ElseIf bitsPerSample = 8 Then
                        Dim val = buf(i)
                        z = If(val <> 255, val, Double.NaN)
                    Else
                        ' Other combinations, such as 16-bit floats, throw here on the first
                        ' sample, after the raster has been allocated.
                        Throw New ImportException("Elevation values are in an incompatible sample format")
                    End If

                    rasterRow(i) = z
                Next
            Next

        End Using

        RaiseEvent ImportComplete(True)
        Return True
    End Function

    ''' <summary>
    ''' Bounds are fractions of the current grid, and only whole cells inside them are kept. For
    ''' example, Width 200, MinX 0.25 and MaxX 0.75 give minX = Floor(49.999)+1 = 50 and maxX = 150,
    ''' so columns 50..149 are kept; MinX 0 gives Floor(-0.001)+1 = 0.
    ''' </summary>
    Public Sub Crop(bounds As BoundingBox2d)
        Dim minX = CInt(Math.Floor((Width * bounds.MinX) - 0.001)) + 1
        Dim maxX = CInt(Fix(Width * bounds.MaxX))
        Dim minY = CInt(Math.Floor((Height * bounds.MinY) - 0.001)) + 1
        Dim maxY = CInt(Fix(Height * bounds.MaxY))

        Dim croppedWidth = maxX - minX
        Dim croppedHeight = maxY - minY

        Dim croppedRasterOrig(croppedHeight - 1)() As Double
        For j = 0 To croppedHeight - 1
            ReDim croppedRasterOrig(j)(croppedWidth - 1)
        Next

        ' Rows come from the working grid when one exists, so repeated crops or a crop after
        ' Subsample act on the current grid and not on the original.
        For j = minY To (maxY - 1)
            Dim croppedRasterOrigRow = croppedRasterOrig(j - minY)
            Dim rasterOrigRow = If(_raster Is Nothing,
                                _rasterOrig(j),
                                _raster(j))

            For i = minX To (maxX - 1)
                croppedRasterOrigRow(i - minX) = rasterOrigRow(i)
            Next
        Next

        ' The offset moves by the removed cells times the cell size. With a negative ScaleY,
        ' cropping rows from the top lowers offsetY.
        _offsetX += minX * _scaleX
        _offsetY += minY * _scaleY

        Width = croppedWidth
        Height = croppedHeight
        If _raster IsNot Nothing Then _raster = Nothing
        _raster = croppedRasterOrig
    End Sub

    ''' <summary>
    ''' Keeps every factor-th row and column starting at index 0. Sizes are integer-divided, so
    ''' Width 101 with factor 2 keeps columns 0,2,...,98 (50 columns). The offset is unchanged, so
    ''' cell 0 keeps its position while the scale grows. A factor of 0 throws DivideByZeroException.
    ''' </summary>
    Public Sub Subsample(factor As Integer)
        Dim subsampledWidth = Me.Width \ factor
        Dim subsampledHeight = Me.Height \ factor
        Dim subsampledRasterOrig(subsampledHeight - 1)() As Double
        For j = 0 To subsampledHeight - 1
            ReDim subsampledRasterOrig(j)(subsampledWidth - 1)
        Next

        For j = 0 To subsampledHeight - 1
            Dim subsampledRasterOrigRow = subsampledRasterOrig(j)
            Dim rasterOrigRow = If(_raster Is Nothing,
                                _rasterOrig(j * factor),
                                _raster(j * factor))

            For i = 0 To subsampledWidth - 1
                subsampledRasterOrigRow(i) = rasterOrigRow(i * factor)
            Next
        Next

        _scaleX *= factor
        _scaleY *= factor

        Me.Width = subsampledWidth
        Me.Height = subsampledHeight
        If _raster IsNot Nothing Then _raster = Nothing
        _raster = subsampledRasterOrig
    End Sub

    ''' <summary>
    ''' Returns to the grid and transform produced by Read; the original raster was never modified,
    ''' so nothing needs to be reread.
    ''' </summary>
    Public Sub Reset()
        If _raster IsNot Nothing Then _raster = Nothing
        _raster = Nothing
        Width = _widthOrig
        Height = _heightOrig
        _scaleX = _transformOrig.ScaleX
        _scaleY = _transformOrig.ScaleY
        _offsetX = _transformOrig.OffsetX
        _offsetY = _transformOrig.OffsetY
    End Sub

    ''' <summary>
    ''' Releases both rasters. Read must run again before any method that reads the grid.
    ''' </summary>
    Public Sub Clear()
        If _raster IsNot Nothing Then _raster = Nothing
        If _rasterOrig IsNot Nothing Then _rasterOrig = Nothing
    End Sub

    ''' <summary>
    ''' Points are added row-major, so cell (i, j) becomes point j*Width+i, matching getPointIndex
    ''' in MakeGeometryNode. NaN elevations are kept so that these indices stay aligned.
    ''' </summary>
    Public Function CalculateTransformedPoints() As Polygon3d
        _points = New Polygon3d(Width * Height)
        For j = 0 To Height - 1
            Dim rasterRow = If(_raster Is Nothing,
                            _rasterOrig(j),
                            _raster(j))

            For i = 0 To Width - 1
                Dim pt = GridToUtm(i, j)
                pt.Z = rasterRow(i)
                _points.Add(pt)
            Next
        Next
        Return _points
    End Function

    Public ReadOnly Property FilePath As String
        Get
            Return _filePath
        End Get
    End Property

    Public ReadOnly Property FileDate As Date
        Get
            Return _fileDate
        End Get
    End Property

    ''' <summary>
    ''' Uses the points from the last CalculateTransformedPoints call, so Width must not change in
    ''' between. Each square is split along its (i+1,j)-(i,j+1) diagonal and a triangle is dropped
    ''' if any corner is NaN. For example, with Width 3, cell (0,0) gives triangles (0,1,3) and
    ''' (3,1,4).
    ''' </summary>
    Public Function MakeGeometryNode(key As Integer, asMesh As Boolean) As GeometryNode
        If asMesh Then
            Dim islets As New Generic.List(Of Integer)(Width * Height * 2)
            Dim isLegit = Function(i0 As Integer, i1 As Integer, i2 As Integer) Not Double.IsNaN(_points(i0).Z) AndAlso
                                                                                Not Double.IsNaN(_points(i1).Z) AndAlso
                                                                                Not Double.IsNaN(_points(i2).Z)

            Dim getPointIndex = Function(x As Integer, y As Integer) y * Width + x
            Dim indices(3) As Integer
            For j = 0 To Height - 2
                For i = 0 To Width - 2
                    indices(0) = getPointIndex(i, j)
                    indices(1) = getPointIndex(i + 1, j)
                    indices(2) = getPointIndex(i, j + 1)
                    indices(3) = getPointIndex(i + 1, j + 1)
                    If isLegit(indices(0), indices(1), indices(2)) Then
                        islets.Add(indices(0))
                        islets.Add(indices(1))
                        islets.Add(indices(2))
                    End If
                    If isLegit(indices(2), indices(1), indices(3)) Then
                        islets.Add(indices(2))
                        islets.Add(indices(1))
                        islets.Add(indices(3))
                    End If
                Next
            Next

            Return New GeometryNode(key, "GeoTIFF imported mesh", _points, islets)
        Else
            ' The scatter node receives every point, including those with NaN elevation.
            Return New GeometryNode(key, "GeoTIFF imported scatter", GeometryNode.GEOMETRY_DATA_TYPE.SCATTER, _points)
        End If

    End Function

    ''' <summary>
    ''' Any failure, including a missing tag, returns Nothing. Element 1 holds the raw doubles:
    ''' pixel scale X and Y at bytes 0 and 8, and tiepoint model X and Y as the fourth and fifth
    ''' doubles at bytes 24 and 32. For example, ScaleX 10 and tiepoint X 500000 give OffsetX
    ''' 499995, while ScaleY -10 and tiepoint Y 4000000 give OffsetY 4000005.
    ''' </summary>
    Public Shared Function ReadTransformHeaders(filePath As String) As Transform?
        Try
            Using tif As Tiff = Tiff.Open(filePath, "r")
                Dim modelPixelScaleTag As Byte() = tif.GetField(TiffTag.GEOTIFF_MODELPIXELSCALETAG)(1).GetBytes
                Dim modelTiepointTag As Byte() = tif.GetField(TiffTag.GEOTIFF_MODELTIEPOINTTAG)(1).GetBytes

                Dim trans As New Transform
                trans.ScaleX = BitConverter.ToDouble(modelPixelScaleTag, 0)
                trans.ScaleY = -BitConverter.ToDouble(modelPixelScaleTag, 8)

                trans.OffsetX = BitConverter.ToDouble(modelTiepointTag, 24) - trans.ScaleX / 2.0
                trans.OffsetY = BitConverter.ToDouble(modelTiepointTag, 32) - trans.ScaleY / 2.0

                Return trans
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function LoadTransformFile() As Boolean
        ' The world file shares the raster's folder and base name, with a .tfw extension.
        Dim filePath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_filePath), System.IO.Path.GetFileNameWithoutExtension(_filePath)) & ".tfw"
        If Not System.IO.File.Exists(filePath) Then Return False

        Using sr As New IO.StreamReader(filePath)
            Dim vals(5) As Double

            ' Expects six numbers in order: X cell size, two rotation terms, Y cell size, then X
            ' and Y. Lines starting with "#" are skipped, and running out of lines makes ReadLine
            ' return Nothing, so Trim throws.
            For i = 0 To vals.Length - 1
                'skip any lines starting with "#"
                Dim s = sr.ReadLine.Trim
                While s.StartsWith("#")
                    s = sr.ReadLine.Trim
                End While

                If Not Double.TryParse(s, vals(i)) Then Return False
            Next

            ' Rotated grids are rejected before any field is assigned, as are unparsable numbers.
            If vals(1) <> 0 OrElse vals(2) <> 0 Then Return False

            _scaleX = vals(0)
            _scaleY = vals(3)

            'Note: offset is lower left corner of first cell, 
            'but this reads it as the center coords...
            _offsetX = vals(4) - _scaleX / 2.0
            ' For example, Y size -10 and Y 4000000 give an offset of 4000005.
            _offsetY = vals(5) - _scaleY / 2.0
        End Using

        ' True only when both cell sizes are nonzero; the fields are already assigned even when
        ' this returns False.
        Return Not (_scaleX = 0 OrElse _scaleY = 0)
    End Function

    ''' <summary>
    ''' Cell (x, y) maps to offset plus index times scale. For example, offset (500000, 4000005),
    ''' scale (10, -10) and cell (2, 3) give (500020, 3999975). When DataLikelyLatLong is set, that
    ''' result is treated as longitude/latitude and converted, with latitude passed first.
    ''' </summary>
    Private Function GridToUtm(x As Integer, y As Integer) As Vector3d
        Dim pt As New Vector3d(_offsetX + x * _scaleX, _offsetY + y * _scaleY, 0)
        Dim utmX, utmY As Double
        If DataLikelyLatLong Then
            Call Algorithms.Miscellaneous.LatLongToUTMXY(pt.Y, pt.X, utmX, utmY)
            pt.X = utmX
            pt.Y = utmY
        End If
        Return pt
    End Function

End Class
End Namespace
