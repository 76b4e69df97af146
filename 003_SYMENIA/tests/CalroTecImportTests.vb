Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports BitMiracle.LibTiff.Classic
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Importers
Imports Xunit

''' <summary>
''' Each test writes small input files into a fresh temporary folder, runs one importer's Read on
''' them and checks the parsed coordinates, node indexes, layers, units or values against numbers
''' worked out by hand from those inputs.
''' </summary>
Public Class CalroTecImportTests

    ''' <summary>
    ''' Every call makes a new folder whose name ends in a GUID in "N" form (32 hex digits, no
    ''' hyphens), so tests never share files even when run in parallel; nothing here deletes the
    ''' folders.
    ''' </summary>
    Private Shared Function TempDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "CalroTecImportTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Private Shared Function TempFile(name As String, text As String) As String
        Dim file As String = Path.Combine(TempDir(), name)
        ' Each "|" becomes a line feed, so multi-line inputs can be written as one-line literals;
        ' a literal "|" can't be part of the file text this way.
        IO.File.WriteAllText(file, text.Replace("|", vbLf))
        Return file
    End Function

    ''' <summary>
    ''' Invariant culture keeps "." as the decimal sign, and the format always shows one to four
    ''' decimals, so Fmt(0.5, 12) is "0.5" right-aligned in 12 characters and Fmt(100, 24) is
    ''' "100.0" in 24.
    ''' </summary>
    Private Shared Function Fmt(value As Double, width As Integer) As String
        Return value.ToString("0.0###", CultureInfo.InvariantCulture).PadLeft(width)
    End Function

    ''' <summary>A 3 x 2 USGS DEM with Z resolution 0.5; elevationUnits is 1 (feet) or 2 (metres).</summary>
    Private Shared Function DemFile(elevationUnits As Integer) As String
        ' USGS DEM: an 864-byte header record, then one profile per column (variable-length layout).
        Dim header As Char() = New String(" "c, 864).ToCharArray()
        ' Copies text into the blank header at a fixed character offset; text running past 864
        ' characters throws, so every field must fit its slot.
        Dim put = Sub(offset As Integer, text As String) text.CopyTo(0, header, offset, text.Length)
        put(0, "test dem")
        put(156, "     1")
        ' Fifteen 24-wide zero reals from offset 168 fill exactly up to 528 (168 + 15 * 24), where
        ' the next field starts.
        For i = 0 To 14
            put(168 + i * 24, Fmt(0, 24))
        Next
        ' Three 6-wide integers; the middle one is the elevation units code passed in, 1 for feet
        ' or 2 for metres.
        put(528, "     2" & elevationUnits.ToString().PadLeft(6) & "     4")
        ' Four corner (X, Y) pairs spanning X 100 to 120 and Y 200 to 210, which the grid steps of
        ' 10 turn into three columns and two rows.
        Dim corners = {100, 200, 100, 210, 120, 210, 120, 200}
        For i = 0 To 7
            put(546 + i * 24, Fmt(corners(i), 24))
        Next
        ' The last header fields end at offset 864 (816 + 3 * 12 + 12), exactly filling the
        ' record; 0.5 is the Z resolution the elevation counts are multiplied by.
        put(816, Fmt(10, 12) & Fmt(10, 12) & Fmt(0.5, 12) & "     1     3")
        Dim data As New Text.StringBuilder("    ")
        For p = 0 To 2
            ' Profile p starts at X 100 + 10p, Y 200 and carries the counts 5 + 2p and 6 + 2p, so
            ' in metres profile 0 holds 2.5 and 3, profile 1 holds 3.5 and 4, and profile 2 holds
            ' 4.5 and 5.
            data.Append("     1" & (p + 1).ToString().PadLeft(6) & "     2     1" & Fmt(100 + 10 * p, 24) & Fmt(200, 24) & Fmt(0, 24) & Fmt(0, 24) & Fmt(0, 24))
            data.Append((5 + 2 * p).ToString().PadLeft(6) & (6 + 2 * p).ToString().PadLeft(6))
        Next
        Return TempFile("grid.dem", New String(header) & data.ToString())
    End Function

    <Fact>
    Public Sub Dem_ImportReadsProfilesIntoAGrid()
        ' Units code 2 is metres, so elevations are the counts times 0.5 with no further
        ' conversion.
        Dim file As String = DemFile(2)
        Assert.Equal(FILE_FORMAT.VALID_SUPPORTED, ImportDEMGridFile.IsSupportedFormat(file))

        Dim dem As New ImportDEMGridFile()
        dem.Read(file)

        Assert.Equal({100.0, 110.0, 120.0}, dem.GridX.ToArray())
        Assert.Equal({200.0, 210.0}, dem.GridY.ToArray())
        ' Elevations are counts of the Z resolution (0.5): profile 2 holds 7 and 8.
        Assert.Equal(4.0, dem(1, 1).Z)
        ' dem(2, 0) is the first count of the third profile, 9, times 0.5.
        Assert.Equal(4.5, dem(2, 0).Z)
        ' The smallest count anywhere is 5 in profile 0, giving 2.5.
        Assert.Equal(2.5, dem.BoundingBox.MinZ)
    End Sub

    <Fact>
    Public Sub Dtm_ImportJoinsTheTriangleFileWithItsStringFile()
        Dim dir As String = TempDir()
        ' String file: id, Y, X, Z records; "0, 0, 0, 0" ends a string and the END record ends the file.
        IO.File.WriteAllText(Path.Combine(dir, "pts.str"), "site, 01-Jan-2020, test,|0, 0, 0, 0, 0, 0, 0|1, 0, 0, 1|1, 0, 10, 2|1, 5, 10, 3|1, 5, 0, 4|0, 0, 0, 0|0, 0, 0, 0, END|".Replace("|", vbLf))
        Dim file As String = Path.Combine(dir, "surface.dtm")
        ' The first line names the string file to take points from; each TRISOLATION record is a
        ' triangle id followed by three 1-based point numbers.
        IO.File.WriteAllText(file, "pts.str,;algorithm=standard;fields=x,y,z|0, 0, 0, 0, END|OBJECT, 1,|TRISOLATION, 1, neighbours=no,validated=true,closed=no|1, 1, 2, 3|2, 1, 3, 4|3, 4, 4, 1|END|".Replace("|", vbLf))

        Dim dtm As New ImportDTMFile()
        dtm.Read(file)

        ' The end-of-string point (0, 0, 0) has no triangle and is dropped, as is triangle 3, which names node 4 twice.
        Assert.Equal(4, dtm.Vertices.Count)
        ' The record "1, 5, 10, 3" is Y 5, X 10, Z 3, and it is the third real point of the
        ' string, hence index 2.
        Assert.True(dtm.Vertices(2).EquivalentTo(10, 5, 3, 9))
        ' Triangles 1 (1, 2, 3) and 2 (1, 3, 4) become zero-based 0, 1, 2 and 0, 2, 3.
        Assert.Equal({0, 1, 2, 0, 2, 3}, dtm.TriangleNodes.ToArray())
        ' The four points up to the first "0, 0, 0, 0" form the only string.
        Assert.Single(dtm.Strings)
        ' The highest point is "5, 0, 4", so MaxZ is 4.
        Assert.Equal(4.0, dtm.BoundingBox.MaxZ)
    End Sub

    <Fact>
    Public Sub LandXml_ImportReadsEachSurfaceAsALayer()
        ' The second Surface has no Definition at all and the face lists four point ids; both
        ' cases are checked below.
        Dim file As String = TempFile("surf.xml",
            "<?xml version=""1.0""?><LandXML xmlns=""http://www.landxml.org/schema/LandXML-1.2"" date=""2020-01-02"" time=""03:04:05"">" &
            "<Units><Imperial linearUnit=""foot""/></Units><Surfaces>" &
            "<Surface name=""Ground""><Definition surfType=""TIN""><Pnts><P id=""10"">0 0 1</P><P id=""11"">0 10 2</P><P id=""12"">5 10 3</P><P id=""13"">5 0 4</P></Pnts>" &
            "<Faces><F>10 11 12 13</F></Faces></Definition></Surface><Surface name=""Empty""/></Surfaces></LandXML>")
        Assert.Equal(FILE_FORMAT.VALID_SUPPORTED, ImportLandXMLFile.IsSupportedFormat(file))

        Dim xml As New ImportLandXMLFile()
        xml.Read(file)

        ' The Imperial element with linearUnit "foot" sets the units to imperial.
        Assert.Equal(SYMENIA.SVSFEModels.GeneralDEF.UNIT_TYPE.IMPERIAL, xml.Units)
        ' FileDate combines the date and time attributes of the root element into one value.
        Assert.Equal(New Date(2020, 1, 2, 3, 4, 5), xml.FileDate)
        ' A surface without points still becomes a layer, and layers keep document order.
        Assert.Equal({"Ground", "Empty"}, xml.Layers.Select(Function(l) l.Name).ToArray())
        Dim ground = xml.Layers(0)
        ' Points are given northing first: "0 10 2" is X 10, Y 0.
        Assert.True(ground.Vertices(1).EquivalentTo(10, 0, 2, 9))
        ' The quadrilateral face is split along its first diagonal.
        Assert.Equal({0, 1, 2, 0, 2, 3}, ground.TriangleNodes.ToArray())
    End Sub

    <Fact>
    Public Sub TetgenAndTriangle_ImportNodesWithFacesAndPolySegments()
        Dim dir As String = TempDir()
        Dim node As String = Path.Combine(dir, "mesh.node")
        ' Header "4 3 0 0" then four nodes as id, x, y, z.
        IO.File.WriteAllText(node, "# tetgen|4 3 0 0|1 0 0 0|2 1 0 0|3 0 1 0|4 0 0 2|".Replace("|", vbLf))
        ' Header "3 1", then faces as id, three node ids and a boundary marker.
        IO.File.WriteAllText(Path.Combine(dir, "mesh.face"), "3 1|1 1 2 3 7|2 1 2 4 8|3 2 3 4 7|".Replace("|", vbLf))

        Dim tet As New ImportTetgenFile()
        ' Read is given only the .node path; the faces can only come from mesh.face, which shares
        ' its base name.
        tet.Read(node)

        Assert.True(tet.Is3D)
        ' Faces gather by their boundary marker (the last column), one layer per marker.
        Assert.Equal({"7", "8"}, tet.Layers.Select(Function(l) l.Name).ToArray())
        ' Marker 7 gathers faces 1 (1, 2, 3) and 3 (2, 3, 4), zero-based 0, 1, 2 and 1, 2, 3.
        Assert.Equal({0, 1, 2, 1, 2, 3}, tet.Layers(0).TriangleNodes.ToArray())
        ' The marker 8 layer has only face 1 2 4, yet index 3 is node 4 at Z 2, so each layer
        ' keeps the full node list rather than just the nodes its faces use.
        Assert.Equal(2.0, tet.Layers(1).Vertices(3).Z)

        Dim poly As String = Path.Combine(dir, "outline.poly")
        ' Three 2D vertices, then "2 0" opens two segments given as id and two vertex numbers.
        IO.File.WriteAllText(poly, "3 2 0 0|1 0 0|2 4 0|3 4 3|2 0|1 1 2|2 2 3|".Replace("|", vbLf))
        Dim tri As New ImportTriangleFile()
        tri.Read(poly)

        Dim layer = tri.Layers.Single()
        Assert.Equal(3, layer.Vertices.Count)
        ' Vertex 3 is (4, 3), and a 2D file gives Z 0.
        Assert.True(layer.Vertices(2).EquivalentTo(4, 3, 0, 9))
        ' Segments 1-2 and 2-3 become zero-based 0, 1 and 1, 2.
        Assert.Equal({0, 1, 1, 2}, layer.SegmentNodes.ToArray())
    End Sub

    <Fact>
    Public Sub BoreholeCsvs_ImportCollarsLithologyAndSurveys()
        Dim dir As String = TempDir()
        ' Writes the file into the shared folder and returns its path, so each Read below gets a
        ' real file.
        Dim write = Function(name As String, text As String) As String
                        IO.File.WriteAllText(Path.Combine(dir, name), text.Replace("|", vbLf))
                        Return Path.Combine(dir, name)
                    End Function
        Dim headers As New ImportBoreholeHeaderCSVFile()
        ' BH1 ends with an empty WaterDepth field, while BH2 gives 3.5.
        headers.Read(write("collars.csv", "HoleID,X,Y,Z,Length,WaterDepth|BH1,100,200,50.5,30,|BH2,110,205,49,25,3.5|"))
        Dim lith As New ImportBoreholeLithologyCSVFile()
        lith.Read(write("lith.csv", "HoleID,From,To,Lithology|BH1,0,4.5,Clay|BH1,4.5,30,Sand|"))
        Dim survey As New ImportBoreholeSurveyCSVFile()
        survey.Read(write("survey.csv", "HoleID,Distance,Azimuth,Dip|BH2,25,90,-60|"))

        Assert.Equal({"BH1", "BH2"}, headers.Headers.Select(Function(h) h.HoleID).ToArray())
        Assert.Equal(50.5, headers.Headers(0).Z)
        ' The empty field is read as NaN, not zero.
        Assert.True(Double.IsNaN(headers.Headers(0).WaterDepth))
        Assert.Equal(3.5, headers.Headers(1).WaterDepth)
        Assert.Equal({"Clay", "Sand"}, lith.Lithologies.Select(Function(l) l.Lithology).ToArray())
        ' PosFrom comes from the From column of the second BH1 interval.
        Assert.Equal(4.5, lith.Lithologies(1).PosFrom)
        Assert.Equal(-60.0, survey.Surveys.Single().Dip)
    End Sub

    <Fact>
    Public Sub ThreeDS_ImportReadsObjectVerticesAndFaces()
        Dim file As String = Path.Combine(TempDir(), "box.3ds")
        Using bw As New BinaryWriter(IO.File.Create(file))
            ' BinaryWriter writes the 2-byte chunk id and 4-byte length little-endian; container
            ' chunks here pass length 0.
            Dim chunk = Sub(id As UShort, length As UInteger)
                            bw.Write(id)
                            bw.Write(length)
                        End Sub
            chunk(&H4D4D, 0)
            ' Length 10 is the 6-byte chunk header plus the 4-byte UInteger written after it.
            chunk(&H2, 10) : bw.Write(3UI)   ' version chunk, skipped
            chunk(&H3D3D, 0)
            ' The object name is null-terminated ASCII text.
            chunk(&H4000, 0) : bw.Write(Text.Encoding.ASCII.GetBytes("Box" & vbNullChar))
            chunk(&H4100, 0)
            ' Length 44 is the 6-byte header, a 2-byte vertex count of 3 and nine 4-byte Singles.
            chunk(&H4110, 44) : bw.Write(CUShort(3))
            ' Three vertices: (0, 0, 1), (4, 0, 2) and (0, 3, 3).
            For Each v As Single In {0, 0, 1, 4, 0, 2, 0, 3, 3}
                bw.Write(v)
            Next
            ' Length 16 is the 6-byte header, a 2-byte face count of 1 and four 2-byte values:
            ' indexes 0, 1, 2 and a fourth value that is not among the expected nodes.
            chunk(&H4120, 16) : bw.Write(CUShort(1))
            For Each i As UShort In {0, 1, 2, 0}
                bw.Write(i)
            Next
        End Using

        Dim tds As New Import3DSFile()
        tds.Read(file)

        Dim layer = tds.Layers.Single()
        Assert.Equal("Box", layer.Name)
        Assert.Equal(3, layer.Vertices.Count)
        ' X of the second vertex, (4, 0, 2).
        Assert.Equal(4.0F, layer.Vertices(1).X)
        ' Z of the third vertex, (0, 3, 3).
        Assert.Equal(3.0F, layer.Vertices(2).Z)
        ' The face winding is reversed.
        Assert.Equal({2, 1, 0}, layer.TriangleNodes.ToArray())
    End Sub

    Private Shared Function F8(ParamArray vals As Object()) As String
        ' Right-aligns each value in 8 characters, the fixed field width of IGES directory
        ' entries.
        Return String.Concat(vals.Select(Function(v) v.ToString().PadLeft(8)))
    End Function

    Private Shared Function IgesLine(body As String, section As Char, sequence As Integer) As String
        ' Pads the data to 72 columns, then adds the section letter and a 7-wide sequence number,
        ' making the usual 80-column IGES line.
        Return body.PadRight(72) & section & sequence.ToString().PadLeft(7)
    End Function

    ''' <summary>An IGES file with one entity per parameter record, such as "110,0.,0.,0.,1.,1.,0.;".</summary>
    Private Shared Function IgesFile(ParamArray records As String()) As String
        ' The Global line declares "," and ";" as the parameter and record delimiters in Hollerith
        ' form.
        Dim lines As New List(Of String) From {IgesLine("made for the test", "S"c, 1), IgesLine("1H,,1H;,4Htest;", "G"c, 1)}
        For e = 0 To records.Length - 1
            ' The entity type is the text before the first comma of the parameter record, for
            ' example 110 for a line.
            Dim type As Integer = CInt(records(e).Split(","c)(0))
            ' Two directory lines per entity, numbered 2e + 1 and 2e + 2; the first points to
            ' parameter line e + 1.
            lines.Add(IgesLine(F8(type, e + 1, 0, 0, 0, 0, 0, 0, "00000000"), "D"c, 2 * e + 1))
            lines.Add(IgesLine(F8(type, 0, 0, 1, 0, "", "", "ENTITY", 0), "D"c, 2 * e + 2))
        Next
        ' Parameter lines carry their directory entry number (1, 3, ...) in columns 65-72.
        For e = 0 To records.Length - 1
            ' The record is padded to 64 columns, then its directory entry number fills columns 65
            ' to 72 before the "P" section letter.
            lines.Add(records(e).PadRight(64) & F8(2 * e + 1) & "P" & (e + 1).ToString().PadLeft(7))
        Next
        ' The Terminate line counts lines per section: 1 Start, 1 Global, 2 per entity in D and 1
        ' per entity in P.
        lines.Add(IgesLine("S      1G      1D" & (2 * records.Length).ToString().PadLeft(7) & "P" & records.Length.ToString().PadLeft(7), "T"c, 1))
        Dim file As String = Path.Combine(TempDir(), "model.igs")
        IO.File.WriteAllText(file, String.Join(vbLf, lines) & vbLf)
        Return file
    End Function

    <Fact>
    Public Sub Iges_ImportReadsLineEntities()
        ' The second line is written with exponent notation: 1D1 is 1 times 10 to the first, so it
        ' runs from (10, 0, 0) to (10, 10, 0).
        Dim file As String = IgesFile("110,0.,0.,0.,10.,5.,2.;", "110,1D1,0.,0.,1D1,1D1,0.;")

        Dim iges As New ImportIGESFile()
        iges.Read(file)

        Assert.Equal(2, iges.LineData.Count)
        ' End point of the first line.
        Assert.True(iges.LineData(0)(1).EquivalentTo(10, 5, 2, 9))
        Assert.True(iges.LineData(1)(0).EquivalentTo(10, 0, 0, 9))
        Assert.True(iges.LineData(1)(1).EquivalentTo(10, 10, 0, 9))
    End Sub

    ''' <summary>A 3 x 2 float raster (1..5 and one no-data cell), with or without the GeoTIFF scale and tie point tags.</summary>
    Private Shared Function TiffFile(file As String, geoTags As Boolean) As String
        ' LibTiff writes the GeoTIFF tags only once they are registered; the importer reads them without.
        Dim parent As Tiff.TiffExtendProc = Nothing
        ' SetTagExtender returns the extender it replaced; the new one registers both GeoTIFF
        ' double tags with variable counts and then chains to that previous extender.
        parent = Tiff.SetTagExtender(Sub(tif As Tiff)
                                         tif.MergeFieldInfo({New TiffFieldInfo(TiffTag.GEOTIFF_MODELPIXELSCALETAG, -1, -1, TiffType.DOUBLE, FieldBit.Custom, False, True, "ModelPixelScale"),
                                                             New TiffFieldInfo(TiffTag.GEOTIFF_MODELTIEPOINTTAG, -1, -1, TiffType.DOUBLE, FieldBit.Custom, False, True, "ModelTiepoint")}, 2)
                                         ' parent is assigned before Tiff.Open calls the extender,
                                         ' so the chained call sees the saved extender.
                                         parent?.Invoke(tif)
                                     End Sub)
        Using t As Tiff = Tiff.Open(file, "w")
            t.SetField(TiffTag.IMAGEWIDTH, 3)
            t.SetField(TiffTag.IMAGELENGTH, 2)
            t.SetField(TiffTag.BITSPERSAMPLE, 32)
            t.SetField(TiffTag.SAMPLESPERPIXEL, 1)
            t.SetField(TiffTag.SAMPLEFORMAT, SampleFormat.IEEEFP)
            t.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISBLACK)
            t.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG)
            ' One strip holds both rows.
            t.SetField(TiffTag.ROWSPERSTRIP, 2)
            If geoTags Then
                ' Pixel scale: 10 per column in X, 10 per row in Y.
                t.SetField(TiffTag.GEOTIFF_MODELPIXELSCALETAG, 3, New Double() {10, 10, 0})
                ' Tie point: raster (0, 0, 0) maps to model (5000, 8000, 0).
                t.SetField(TiffTag.GEOTIFF_MODELTIEPOINTTAG, 6, New Double() {0, 0, 0, 5000, 8000, 0})
            End If
            For row = 0 To 1
                ' Row 0 holds 1, 2, 3 and row 1 holds 4, 5 and Single.MinValue, the no-data cell.
                Dim values As Single() = {1 + 3 * row, 2 + 3 * row, If(row = 0, 3, Single.MinValue)}
                ' Three 4-byte floats make the 12-byte scanline.
                Dim buf(11) As Byte
                Buffer.BlockCopy(values, 0, buf, 0, 12)
                t.WriteScanline(buf, row)
            Next
        End Using
        ' Restores the earlier extender so later Tiff files do not get these tags registered.
        Tiff.SetTagExtender(parent)
        Return file
    End Function

    <Fact>
    Public Sub GeoTiff_ImportReadsElevationsAndPlacesThemByTheModelTransform()
        Dim file As String = TiffFile(Path.Combine(TempDir(), "dem.tif"), True)

        Dim geo As New ImportGeoTIFF()
        ' Read returns whether the raster loaded.
        Assert.True(geo.Read(file))
        Dim pts As Polygon3d = geo.CalculateTransformedPoints()

        Assert.False(geo.DataLikelyLatLong)
        ' One point per cell, the no-data cell included: 3 x 2 = 6.
        Assert.Equal(6, pts.Count)
        ' Points run row by row, so the first five are the values 1 to 5 in order.
        Assert.Equal({1.0, 2.0, 3.0, 4.0, 5.0}, pts.Take(5).Select(Function(p) p.Z).ToArray())
        ' Single.MinValue marks no data.
        Assert.True(Double.IsNaN(pts(5).Z))
        ' Columns step east and rows step south by the pixel scale, from near the tie point.
        Assert.Equal(10.0, pts(1).X - pts(0).X, 9)
        ' pts(3) is row 1, column 0, one pixel below pts(0).
        Assert.Equal(-10.0, pts(3).Y - pts(0).Y, 9)
        Assert.InRange(pts(0).X, 4990.0, 5010.0)
        Assert.InRange(pts(0).Y, 7990.0, 8010.0)

        ' Reset after a subsample puts the whole raster back at its own pixel scale.
        geo.Subsample(2)
        ' Reset follows Subsample(2), so the points computed next must match the full raster
        ' again.
        geo.Reset()
        Dim again As Polygon3d = geo.CalculateTransformedPoints()
        Assert.Equal(pts.Select(Function(p) p.X).ToArray(), again.Select(Function(p) p.X).ToArray())
        Assert.Equal(pts.Select(Function(p) p.Y).ToArray(), again.Select(Function(p) p.Y).ToArray())
    End Sub

    <Fact>
    Public Sub MidasFpn_ImportMakesATetraZonePerMeshSet()
        ' Four nodes make one tetra element; mesh set 1, "Soil", holds element 1 and lists its
        ' nodes as 4, 3, 2, 1. Node 9 belongs to no set.
        Dim file As String = TempFile("model.fpn",
            "$$ made for the test|VER, 2.0.0|UNIT, KN, M, SEC|PROJ, test|" &
            "NODE, 1, 0, 0, 0, 1|NODE, 2, 2, 0, 0, 1|NODE, 3, 0, 3, 0, 2|NODE, 4, 0, 0, 4, 2|NODE, 9, 9, 9, 9, 9|" &
            "TETRA, 1, 1, 1, 2, 3, 4|MSET, 1, Soil|MSETE, 1, 1|1|MSETN, 1, 4|4, 3, 2, 1|")
        Assert.Equal(FILE_FORMAT.VALID_SUPPORTED, ImportMidasFPNFile.IsSupportedFormat(file))

        Dim fpn As New ImportMidasFPNFile()
        fpn.Read(file)

        ' The second field of the UNIT line, "M", is the length unit.
        Assert.Equal("M", fpn.LengthUnit)
        Dim zone As Zoned = fpn.Zones.Single()
        Assert.Equal("Soil", zone.FullTitle)
        Assert.Equal(4, zone.NodeCount)
        Assert.Equal(1, zone.ElementCount)
        ' Zone nodes follow the mesh set's node list (4, 3, 2, 1).
        Assert.Equal({3, 2, 1, 0}, Enumerable.Range(0, 4).Select(Function(v) zone.Node(0, v)).ToArray())
        ' Zone node 0 is node 4 at (0, 0, 4).
        Assert.Equal(4.0, zone.CoordinateZ(0))
        ' Node 9 is in no mesh set and stays out of the bounds.
        Assert.Equal(4.0, fpn.BoundingBox.MaxZ)
        ' MaxY 3 comes from node 3; node 9 at Y 9 is excluded.
        Assert.Equal(3.0, fpn.BoundingBox.MaxY)
    End Sub

    <Fact>
    Public Sub Gsz_ReadAnalysisListsSlopeAnalysesAndUnits()
        ' The model import (Read) is tested in FEModelTests, where the program's settings stand.
        Dim file As String = Path.Combine(TempDir(), "model.gsz")
        ' A .gsz here is a zip archive holding model.xml, built with DotNetZip.
        Using zip As New Ionic.Zip.ZipFile()
            zip.AddEntry("model.xml", "<GSIData><FileInfo FileVersion=""8.2""/><Coordinates><EngCoords Units=""m"" TimeUnits=""Days""/></Coordinates>" &
                         "<Analyses><Analysis><ID>3</ID><Name>Stage A</Name><Kind>SLOPE/W</Kind></Analysis>" &
                         "<Analysis><ID>4</ID><Name>Stage B</Name><Kind>SLOPE/W</Kind></Analysis></Analyses></GSIData>")
            zip.Save(file)
        End Using

        ' units and timeUnit are passed by reference and filled by ReadAnalysis.
        Dim units As SYMENIA.SVSFEModels.GeneralDEF.UNIT_TYPE
        Dim timeUnit As String = Nothing
        ' The result is keyed by each Analysis ID with its Name as the value.
        Dim analyses = ImportGSIFile.ReadAnalysis(file, units, timeUnit)

        Assert.Equal({3, 4}, analyses.Keys.ToArray())
        Assert.Equal("Stage B", analyses(4))
        ' A version 8 file defaults to imperial; its EngCoords say metres and days.
        Assert.Equal(SYMENIA.SVSFEModels.GeneralDEF.UNIT_TYPE.METRIC, units)
        ' "Days" in EngCoords comes back as "day".
        Assert.Equal("day", timeUnit)
    End Sub

    ''' <summary>A one-sheet .xlsx; a String is a text cell, Nothing no cell, anything else a number.</summary>
    Private Shared Function XlsxFile(rows As Object()()) As String
        Dim file As String = Path.Combine(TempDir(), "sheet.xlsx")
        ' A String becomes an inline-string cell, a number is written with invariant culture, and
        ' Nothing writes no cell, leaving a gap in the row.
        Dim cell = Function(ref As String, v As Object) If(v Is Nothing, "", If(TypeOf v Is String,
            $"<c r=""{ref}"" t=""inlineStr""><is><t>{v}</t></is></c>", $"<c r=""{ref}""><v>{CDbl(v).ToString(CultureInfo.InvariantCulture)}</v></c>"))
        Dim sheet As New Text.StringBuilder("<worksheet xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""><sheetData>")
        For r = 0 To rows.Length - 1
            sheet.Append($"<row r=""{r + 1}"">")
            For c = 0 To rows(r).Length - 1
                ' Column letters are "A" plus the column index, so a row may have at most 26
                ' cells; row 0, column 2 is "C1".
                sheet.Append(cell(ChrW(AscW("A"c) + c) & (r + 1), rows(r)(c)))
            Next
            sheet.Append("</row>")
        Next
        sheet.Append("</sheetData></worksheet>")
        Const rel As String = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
        ' The smallest package an xlsx reader accepts: content types, root relationships, the
        ' workbook, its relationships and the one sheet.
        Using zip As New Ionic.Zip.ZipFile()
            zip.AddEntry("[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/>" &
                         "<Override PartName=""/xl/workbook.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml""/><Override PartName=""/xl/worksheets/sheet1.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/></Types>")
            zip.AddEntry("_rels/.rels", $"<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""{rel}/officeDocument"" Target=""xl/workbook.xml""/></Relationships>")
            zip.AddEntry("xl/workbook.xml", $"<workbook xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"" xmlns:r=""{rel}""><sheets><sheet name=""Sheet1"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>")
            zip.AddEntry("xl/_rels/workbook.xml.rels", $"<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""{rel}/worksheet"" Target=""worksheets/sheet1.xml""/></Relationships>")
            zip.AddEntry("xl/worksheets/sheet1.xml", sheet.ToString())
            zip.Save(file)
        End Using
        Return file
    End Function

    <Fact>
    Public Sub Excel_GenericCsvReadsAnXlsxSheet()
        Dim file As String = XlsxFile({New Object() {"X", "Y", "Z", "Value"}, New Object() {1.5, 2, 3, 10}, New Object() {4, 5, 6.25, 20}})
        ' SkipFirstRows 1 drops the header row, and Columns names the fields in cell order.
        Dim config As New CsvImportConfig With {.Columns = New List(Of String) From {"X", "Y", "Z", "Value"}, .SkipFirstRows = 1}

        Dim data = New GenericCsv(Of ImportArrayFile.Datum_3D_Point_With_Value)(file, config).Data

        Assert.Equal(2, data.Count)
        ' The Integer-looking cells 2 and 3 still come back as doubles.
        Assert.Equal({1.5, 2.0, 3.0, 10.0}, {data(0).X, data(0).Y, data(0).Z, data(0).Value})
        Assert.Equal(6.25, data(1).Z)
    End Sub

    <Fact>
    Public Sub ArrayImport_ReadsDelimitedRowsAndDetectsSeparators()
        Dim array As New ImportArrayFile()
        ' The fifth column holds text, which lands in Group.
        array.Read(TempFile("values.csv", "X,Y,Z,Value,Group|1,2,3,4.5,A|6,7,8,9,B|"))

        Assert.Equal({"A", "B"}, array.Data.Select(Function(d) d.Group).ToArray())
        Assert.Equal(4.5, array.Data(0).Value)
        Assert.Equal(8.0, array.Data(1).Z)

        ' count, isNumeric and separator are passed by reference and set by each ParseOneLine
        ' call.
        Dim count As Integer, isNumeric As Boolean, separator As String = Nothing
        ' Comma decimals with runs of spaces between the columns: the runs count once each.
        Dim values = ImportArrayFile.ParseOneLine("1,5  2,5  3", count, isNumeric, separator)
        ' The space runs are taken as the separator, so the commas are read as decimal signs.
        Assert.Equal(" ", separator)
        Assert.Equal({1.5, 2.5, 3.0}, values)
        ' The same under a locale that writes decimals with a comma.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            values = ImportArrayFile.ParseOneLine("1,5  2,5  3", count, isNumeric, separator)
        Finally
            ' The thread culture is restored in Finally, so a failing call does not leave later
            ' tests on the German locale.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Assert.Equal({1.5, 2.5, 3.0}, values)
        ' Semicolons separate the fields, "2,5" is quoted and "x" is text.
        values = ImportArrayFile.ParseOneLine("1.5;""2,5"";x", count, isNumeric, separator)
        Assert.Equal(";", separator)
        ' The "x" field makes the line non-numeric while all three fields are still counted.
        Assert.False(isNumeric)
        Assert.Equal(3, count)
    End Sub

    <Fact>
    Public Sub Ksj_ImportIsRefusedWithoutLicenceAndItsTupleParserReadsAMeshBlock()
        Const gml As String = "http://www.opengis.net/gml/3.2"
        Dim file As String = TempFile("mesh.xml",
            "<?xml version=""1.0""?><ksj:Dataset xmlns:ksj=""http://nlftp.mlit.go.jp/ksj/schemas/ksj-app"" xmlns:gml=""" & gml & """>" &
            "<gml:DataBlock><gml:tupleList>|Land,10.5|Land,unknown|Land,12|Land,13|</gml:tupleList></gml:DataBlock></ksj:Dataset>")

        ' The format is recognised but reported as not supported.
        Assert.Equal(FILE_FORMAT.VALID_NOT_SUPPORTED, ImportKSJFile.IsSupportedFormat(file))
        Dim ksj As New ImportKSJFile()
        ' Read throws instead of importing, and no vertices are left behind.
        Assert.Throws(Of InvalidDataException)(Sub() ksj.Read(file))
        Assert.Empty(ksj.Vertices)

        ' Behind the check: the tuple parser, on a 2 x 2 grid in mesh block (0, 0).
        Dim nav = New Xml.XPath.XPathDocument(file).CreateNavigator()
        ' Moves to the root Dataset element before looking for its DataBlock child.
        nav.MoveToFirstChild()
        ' The DataBlock element is in the gml namespace, so the namespace must be given.
        nav.MoveToChild("DataBlock", gml)
        ' The private parser is found by name and parameter count and called through reflection.
        Dim parse As MethodInfo = GetType(ImportKSJFile).GetMethods(BindingFlags.NonPublic Or BindingFlags.Instance).Single(Function(m) m.Name = "ProcessTupleList" AndAlso m.GetParameters().Length = 11)
        parse.Invoke(ksj, {nav, 1, "unknown", New Vector2d(35, 139), New Vector2d(35.1, 139.1), 0, 1, 0, 1, 0, 0})

        Assert.Equal(4, ksj.Vertices.Count)
        Assert.Equal(10.5, ksj.Vertices(0).Z)
        ' The second tuple, "Land,unknown", comes back with a NaN elevation.
        Assert.True(Double.IsNaN(ksj.Vertices(1).Z))
        Assert.Equal(13.0, ksj.Vertices(3).Z)
        ' Positions go through lat/long to UTM: the first tuple is the top row, so it lies north of the last.
        Assert.True(ksj.Vertices(0).Y > ksj.Vertices(3).Y + 100)
    End Sub

    <Fact>
    Public Sub Importers_ReadLayerColoursIgesPointsFeetWorldFilesAndExcelCells()
        ' DXF: an entity with no colour of its own (ByLayer) takes its layer's colour from the layer table.
        Dim dxf As New ImportDXFFile()
        ' The layer table gives Walls colour 3 through group 62, and the LINE on Walls carries no
        ' group 62 of its own.
        dxf.Read(TempFile("plan.dxf", "0|SECTION|2|TABLES|0|TABLE|2|LAYER|0|LAYER|2|Walls|62|3|0|ENDTAB|0|ENDSEC|" &
                          "0|SECTION|2|ENTITIES|0|LINE|8|Walls|10|0|20|0|30|0|11|5|21|0|31|0|0|ENDSEC|0|EOF|"))
        Assert.Equal({3}, dxf.Layers.Single(Function(l) l.BaseName = "Walls").ScatterColorIndexes.ToArray())
        ' With $CECOLOR ByLayer (256), the usual header value, an entity's own colour still wins over its layer's.
        dxf.Read(TempFile("own.dxf", "0|SECTION|2|HEADER|9|$CECOLOR|62|256|9|$CLAYER|8|0|0|ENDSEC|" &
                          "0|SECTION|2|TABLES|0|TABLE|2|LAYER|0|LAYER|2|Walls|62|3|0|ENDTAB|0|ENDSEC|" &
                          "0|SECTION|2|ENTITIES|0|LINE|8|Walls|62|1|10|0|20|0|30|0|11|5|21|0|31|0|" &
                          "0|LINE|8|Walls|10|0|20|1|30|0|11|5|21|1|31|0|0|ENDSEC|0|EOF|"))
        ' The first LINE has its own 62 of 1 and keeps it; the second has none and takes the
        ' layer's 3.
        Assert.Equal({1, 3}, dxf.Layers.Single(Function(l) l.BaseName = "Walls").ScatterColorIndexes.ToArray())

        ' IGES: POINT entities (116) come back beside the LINE.
        Dim iges As New ImportIGESFile()
        iges.Read(IgesFile("116,1.,2.,3.,0;", "110,0.,0.,0.,10.,5.,2.;", "116,4.,5.,6.,0;"))
        ' The single LINE entity sits among the two POINT entities.
        Assert.Single(iges.LineData)
        Assert.Equal(2, iges.PointData.Count)
        ' The third record, the second point, is (4, 5, 6).
        Assert.True(iges.PointData(1).Single().EquivalentTo(4, 5, 6, 9))

        ' DEM with elevations in feet: 5 counts of 0.5 ft are 0.762 m.
        Dim dem As New ImportDEMGridFile()
        ' Units code 1 means the counts times 0.5 are feet, then converted to metres.
        dem.Read(DemFile(1))
        Assert.Equal(2.5 * 0.3048, dem(0, 0).Z, 9)

        ' GeoTIFF placed by a north-up .tfw world file (E = -10): row 0 lies 10 north of row 1.
        Dim tif As String = TiffFile(Path.Combine(TempDir(), "photo.tif"), False)
        ' The six world-file lines: X pixel size 10, two zero rotations, Y pixel size -10 and the
        ' origin 5000, 8000.
        IO.File.WriteAllText(Path.ChangeExtension(tif, ".tfw"), "10|0|0|-10|5000|8000|".Replace("|", vbLf))
        Dim geo As New ImportGeoTIFF()
        Assert.True(geo.Read(tif))
        Dim pts As Polygon3d = geo.CalculateTransformedPoints()
        ' pts(0) is row 0, column 0 and pts(3) is row 1, column 0.
        Assert.Equal(10.0, pts(0).Y - pts(3).Y, 9)

        ' Excel: number cells go into Integer fields, a blank cell into a Double field is NaN, and a
        ' cell that does not convert is a FormatException.
        Dim config As New CsvImportConfig With {.Columns = New List(Of String) From {"ID", "PosX", "PosY", "NumFrom", "NumTo"}, .SkipFirstRows = 1}
        Dim header = New Object() {"ID", "X", "Y", "From", "To"}
        ' The PosY cell is Nothing, so that row has no cell there.
        Dim row = New GenericCsv(Of SYMENIAEntities.CTSampleGroup.CsvProxy)(XlsxFile({header, New Object() {"BH1", 100.5, Nothing, 3, 7}}), config).Data.Single()
        ' The number cells 3 and 7 fill the Integer fields.
        Assert.Equal({3, 7}, {row.NumFrom, row.NumTo})
        Assert.Equal(100.5, row.X)
        Assert.True(Double.IsNaN(row.Y))
        ' "three" sits in the NumFrom column, and the constructor itself throws while reading the
        ' rows.
        Assert.Throws(Of FormatException)(Function() New GenericCsv(Of SYMENIAEntities.CTSampleGroup.CsvProxy)(XlsxFile({header, New Object() {"BH1", 1, 2, "three", 7}}), config))
    End Sub

    <Fact>
    Public Sub EsriGrid_UpperCaseHeaderReadsTheSameGridAsLowerCase()
        ' Cells equal to NODATA_value, -9999 here, mark missing data.
        Dim text As String = "ncols 3|nrows 2|xllcorner 100|yllcorner 200|cellsize 10|NODATA_value -9999|1 2 3|4 -9999 6|"
        Dim lower As New ImportESRIGridFile()
        lower.Read(TempFile("lower.asc", text))
        ' Upper-casing changes only the keywords; the numbers stay the same.
        Dim upperFile As String = TempFile("upper.asc", text.ToUpperInvariant())
        Assert.Equal(FILE_FORMAT.VALID_SUPPORTED, ImportESRIGridFile.IsSupportedFormat(upperFile))

        Dim upper As New ImportESRIGridFile()
        upper.Read(upperFile)

        ' Each X is xllcorner 100 plus half the cellsize of 10, then steps of 10: 105, 115, 125.
        Assert.Equal({105.0, 115.0, 125.0}, upper.GridX.ToArray())
        ' The lower-case read is the reference the upper-case read must match.
        Assert.Equal(lower.GridY, upper.GridY)
        Assert.Equal(lower.GridZ, upper.GridZ)
    End Sub

    <Fact>
    Public Sub Dxf_PolyfaceFaceWithAnInvisibleEdgeKeepsItsVertexIndex()
        Dim vertex As String = "0|VERTEX|8|M|10|{0}|20|{1}|30|0|70|192|"
        ' A POLYLINE with four position vertices, then two face records whose groups 71 to 74 give
        ' 1-based vertex indexes: 1, 2, -3 and 1, 3, 4.
        Dim mesh As String = "0|POLYLINE|8|M|66|1|70|64|" &
                             String.Format(vertex, 0, 0) & String.Format(vertex, 1, 0) & String.Format(vertex, 1, 1) & String.Format(vertex, 0, 1) &
                             "0|VERTEX|8|M|10|0|20|0|30|0|70|128|71|1|72|2|73|-3|" &
                             "0|VERTEX|8|M|10|0|20|0|30|0|70|128|71|1|72|3|73|4|0|SEQEND|8|M|"
        Dim dxf As New ImportDXFFile()
        dxf.Read(TempFile("mesh.dxf", "0|SECTION|2|ENTITIES|" & mesh & "0|ENDSEC|0|EOF|"))
        ' The mesh indexes are checked after FindObjects has processed the entities that Read
        ' collected.
        dxf.FindObjects()

        ' Group 73 of -3 is vertex 3 with its edge hidden.
        Assert.Equal({0, 1, 2, 0, 2, 3}, dxf.MeshIndexes.Single(Function(m) m IsNot Nothing).ToArray())

        ' A LINE before the mesh on the same layer leaves the mesh its own face indexes.
        dxf = New ImportDXFFile()
        dxf.Read(TempFile("lineandmesh.dxf", "0|SECTION|2|ENTITIES|0|LINE|8|M|10|5|20|0|30|0|11|6|21|0|31|0|" & mesh & "0|ENDSEC|0|EOF|"))
        dxf.FindObjects()
        ' Only one entry of MeshIndexes is expected to be set, and the line's two points do not
        ' shift the face indexes.
        Assert.Equal({0, 1, 2, 0, 2, 3}, dxf.MeshIndexes.Single(Function(m) m IsNot Nothing).ToArray())
    End Sub

    <Fact>
    Public Sub Shapefile_MultiPointZKeepsTheZOfEachPoint()
        Dim file As String = Path.Combine(TempDir(), "multi.shp")
        Dim gf As New NetTopologySuite.Geometries.GeometryFactory()
        ' Two points carry Z 10 and 20, which a 2D shape would drop.
        Dim points = gf.CreateMultiPointFromCoords({New NetTopologySuite.Geometries.CoordinateZ(1, 2, 10), New NetTopologySuite.Geometries.CoordinateZ(3, 4, 20)})
        Dim attributes As New NetTopologySuite.Features.AttributesTable()
        attributes.Add("name", "m")
        ' NetTopologySuite writes the shapefile from the feature with its one attribute.
        NetTopologySuite.IO.Esri.Shapefile.WriteAllFeatures({New NetTopologySuite.Features.Feature(points, attributes)}, file)

        Dim shp As New ImportSHPFile()
        shp.Read(file)

        ' The layer is picked by its two data points, and each keeps its own Z.
        Assert.Equal({10.0, 20.0}, shp.Layers.Single(Function(l) l.Data.Count = 2).Data.Select(Function(v) v.Z).ToArray())
    End Sub

    <Fact>
    Public Sub Dxf_LinesJoinIntoChainsOfTheirOwnColour()
        ' Two touching LINEs of colour 1 and two of colour 2 make one chain per colour.
        Dim lines As String = ""
        ' Each tuple is start X, end X and colour.
        For Each l In {(0, 1, 1), (1, 2, 1), (10, 11, 2), (11, 12, 2)}
            lines &= $"0|LINE|8|L|62|{l.Item3}|10|{l.Item1}|20|0|30|0|11|{l.Item2}|21|0|31|0|"
        Next
        Dim dxf As New ImportDXFFile()
        dxf.Read(TempFile("lines.dxf", "0|SECTION|2|ENTITIES|" & lines & "0|ENDSEC|0|EOF|"))
        dxf.FindObjects()
        ' A single entry of LineData holds both chains.
        Dim chains = dxf.LineData.Single()
        Assert.Equal(2, chains.Count)
        Assert.Equal({0.0, 1.0, 2.0}, chains(0).Select(Function(p) p.X))
        Assert.Equal({10.0, 11.0, 12.0}, chains(1).Select(Function(p) p.X))
        ' Each chain keeps the colour of its lines, 1 then 2.
        Assert.Equal({1, 2}, dxf.LineColors.Single())
    End Sub

    <Fact>
    Public Sub Dxf_BinaryHeaderIsNotSupportedAndLwPolylineTakesItsOwnElevationAlongItsExtrusion()
        ' The file starts with the binary header text, then CR, LF and character 26.
        Assert.Equal(FILE_FORMAT.VALID_NOT_SUPPORTED, ImportDXFFile.IsSupportedFormat(TempFile("bin.dxf", "AutoCAD Binary DXF" & vbCr & "|" & ChrW(26))))

        ' A POINT at Z 50, an LWPOLYLINE without group 38, and one at elevation 5 along extrusion (0,0,2).
        Dim dxf As New ImportDXFFile()
        dxf.Read(TempFile("lw.dxf", "0|SECTION|2|ENTITIES|0|POINT|8|L|10|0|20|0|30|50|" &
                                   "0|LWPOLYLINE|8|L|90|2|10|0|20|0|10|1|20|0|" &
                                   "0|LWPOLYLINE|8|L|90|2|38|5|10|0|20|0|10|1|20|0|210|0|220|0|230|2|0|ENDSEC|0|EOF|"))
        ' Scatters 0, 1 and 2 are the POINT and the two LWPOLYLINEs, in file order.
        Dim scatters = dxf.Layers.Single().Scatters
        ' With no group 38 the elevation is 0.
        Assert.Equal({0.0, 0.0}, scatters(1).Select(Function(v) v.Z).ToArray())
        ' The extrusion (0, 0, 2) points along +Z, so elevation 5 gives Z 5; rounding to 9 places
        ' absorbs floating-point error.
        Assert.Equal({5.0, 5.0}, scatters(2).Select(Function(v) Math.Round(v.Z, 9)).ToArray())

        ' An LWPOLYLINE without vertices stops the read, and the completion event reports failure.
        Dim completed As Boolean? = Nothing
        ' The handler stores the success flag the event passes.
        AddHandler dxf.ImportComplete, Sub(success) completed = success
        ' Group 90 of 0 declares an LWPOLYLINE with no vertices.
        Assert.ThrowsAny(Of Exception)(Sub() dxf.Read(TempFile("empty.dxf", "0|SECTION|2|ENTITIES|0|LWPOLYLINE|8|L|90|0|70|0|0|ENDSEC|0|EOF|")))
        ' completed is False, not Nothing, so the event was raised with failure before the
        ' exception left Read.
        Assert.False(completed)
    End Sub

    <Fact>
    Public Sub ThreeDS_ChunkWithNoPayloadIsSkipped()
        Dim file As String = Path.Combine(TempDir(), "empty.3ds")
        Using bw As New BinaryWriter(IO.File.Create(file))
            Dim chunk = Sub(id As UShort, length As UInteger)
                            bw.Write(id)
                            bw.Write(length)
                        End Sub
            chunk(&H4D4D, 0)
            chunk(&H3D3D, 0)
            chunk(&H4000, 0) : bw.Write(Text.Encoding.ASCII.GetBytes("Box" & vbNullChar))
            chunk(&H4010, 6)   ' an empty chunk: the 6-byte header alone
            chunk(&H4100, 0)
            ' Same vertex chunk as the earlier 3DS test, with no face chunk after it.
            chunk(&H4110, 44) : bw.Write(CUShort(3))
            For Each v As Single In {0, 0, 1, 4, 0, 2, 0, 3, 3}
                bw.Write(v)
            Next
        End Using

        Dim tds As New Import3DSFile()
        tds.Read(file)

        ' The three vertices still arrive, so reading went on past the empty chunk.
        Assert.Equal(3, tds.Layers.Single().Vertices.Count)
    End Sub

    <Fact>
    Public Sub LandXml_FaceOnAPointWithoutItsThreeNumbersIsSkipped()
        ' Point 2, "0 10", has only two numbers.
        Dim file As String = TempFile("gaps.xml",
            "<?xml version=""1.0""?><LandXML xmlns=""http://www.landxml.org/schema/LandXML-1.2""><Surfaces>" &
            "<Surface name=""Ground""><Definition surfType=""TIN""><Pnts><P id=""1"">0 0 1</P><P id=""2"">0 10</P><P id=""3"">5 10 3</P><P id=""4"">5 0 4</P></Pnts>" &
            "<Faces><F>1 2 3</F><F>1 3 4</F></Faces></Definition></Surface></Surfaces></LandXML>")

        Dim xml As New ImportLandXMLFile()
        xml.Read(file)

        ' Point 2 has no elevation and is left out, so only the face 1 3 4 remains.
        Dim ground = xml.Layers.Single()
        Assert.Equal(3, ground.Vertices.Count)
        ' Point 2 is removed before numbering, so face 1 3 4 becomes 0, 1, 2.
        Assert.Equal({0, 1, 2}, ground.TriangleNodes.ToArray())
    End Sub

    <Fact>
    Public Sub Triangle_PolyFileWithoutSegmentsKeepsItsVertices()
        ' "0 0" declares zero segments after the three vertices.
        Dim poly As String = TempFile("points.poly", "3 2 0 0|1 0 0|2 4 0|3 4 3|0 0|")

        Dim tri As New ImportTriangleFile()
        tri.Read(poly)

        Dim layer = tri.Layers.Single()
        Assert.Equal(3, layer.Vertices.Count)
        ' Vertex 2 is (4, 0), and a 2D file gives Z 0.
        Assert.True(layer.Vertices(1).EquivalentTo(4, 0, 0, 9))
        Assert.Empty(layer.SegmentNodes)
    End Sub
End Class
