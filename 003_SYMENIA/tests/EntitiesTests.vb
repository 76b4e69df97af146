Imports System.Drawing
Imports System.IO
Imports BitMiracle.LibTiff.Classic
Imports SYMENIA
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Importers
Imports SYMENIA.SYMENIAEntities
Imports Xunit

''' <summary>
''' xUnit tests that build entities from in-memory points or small temporary files and check their
''' bounds, interpolation, slicing, volumes, imports, summaries and XML round trips against
''' hand-worked numbers.
''' </summary>
Public Class EntitiesTests

    ''' <summary>
    ''' Writes the lines into a new file of the given name inside a fresh directory under the system
    ''' temp path, so files from different tests never share a folder, and returns the file's full
    ''' path. Called with no lines, it leaves an empty file.
    ''' </summary>
    Private Shared Function TempFile(name As String, ParamArray lines As String()) As String
        ' Format "N" gives the GUID as 32 hex digits with no hyphens, which keeps the folder name
        ' plain.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "EntitiesTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim f As String = Path.Combine(dir, name)
        File.WriteAllLines(f, lines)
        Return f
    End Function

    ''' <summary>Two triangles over 0..10 x 0..10 on the plane z = x.</summary>
    Private Shared Function TiltedSquare() As Polygon3d
        ' Points come as consecutive triplets: the first triangle is (0,0)-(10,0)-(10,10) and the
        ' second is (0,0)-(10,10)-(0,10). The two share the diagonal, and every vertex has z equal
        ' to its x.
        Return New Polygon3d From {New Vector3d(0, 0, 0), New Vector3d(10, 0, 10), New Vector3d(10, 10, 10),
                                   New Vector3d(0, 0, 0), New Vector3d(10, 10, 10), New Vector3d(0, 10, 0)}
    End Function

    ''' <summary>
    ''' Two importers, STL and ESRI ASCII grid, each feed a GeometryNode, and the test checks the
    ''' node's bounds and interpolated elevation.
    ''' </summary>
    <Fact>
    Public Sub GeometryNode_FromStlAndAsciiGridFiles_GivesBoundsAndElevation()
        ' The ASCII STL holds the same two triangles as TiltedSquare, so the surface is z = x over
        ' 0..10 x 0..10.
        Dim stl As String = TempFile("surface.stl", "solid s",
            "facet normal 0 0 1", "outer loop", "vertex 0 0 0", "vertex 10 0 10", "vertex 10 10 10", "endloop", "endfacet",
            "facet normal 0 0 1", "outer loop", "vertex 0 0 0", "vertex 10 10 10", "vertex 0 10 0", "endloop", "endfacet",
            "endsolid s")
        ' TestFileType fills fmt with its format verdict. This test checks only the returned file
        ' type.
        Dim fmt As FILE_FORMAT
        Assert.Equal(GeometryNode.GEOMETRY_FILE_TYPE.STL, GeometryNode.TestFileType(stl, GeometryNode.GEOMETRY_FILE_TYPE.AUTO_DETECT, fmt))
        Dim stlFile As New ImportSTLFile
        stlFile.Read(stl)
        ' The mesh node takes the importer's vertex list directly. Each test calls
        ' RebuildGeometryCache after setting geometry and before it queries bounds or elevations.
        Dim stlNode As New GeometryNode(1, "stl", GeometryNode.GEOMETRY_DATA_TYPE.MESH, stlFile.Vertices) With {.EnableRtc = True}
        stlNode.RebuildGeometryCache()
        Dim bb As BoundingBox3d = stlNode.GetBoundingBox()
        Assert.Equal(10.0, bb.MaxX, 6)
        Assert.Equal(10.0, bb.MaxZ, 6)
        ' Point (4, 7) has y > x, so it falls in the second triangle. That triangle lies on z = x,
        ' so the elevation is 4.
        Assert.Equal(4.0, stlNode.GetInterpolatedElevation(4, 7), 3)

        ' 3 x 6 nodes, cell size 5, lower-left corner (100, 200); the first row is the north one and
        ' z = 10 * (rows from the south) + column.
        Dim asc As String = TempFile("dem.asc", "ncols 3", "nrows 6", "xllcorner 100", "yllcorner 200", "cellsize 5", "NODATA_value -9999",
                                     "50 51 52", "40 41 42", "30 31 32", "20 21 22", "10 11 12", "0 1 2")
        ' The header keywords (ncols, nrows, xllcorner, yllcorner, cellsize, NODATA_value) mark
        ' the file as an ESRI ASCII grid.
        Assert.Equal(GeometryNode.GEOMETRY_FILE_TYPE.ESRI_GRID, GeometryNode.TestFileType(asc, GeometryNode.GEOMETRY_FILE_TYPE.AUTO_DETECT, fmt))
        Dim grid As New ImportESRIGridFile
        grid.Read(asc)
        ' This constructor takes the node x, y and z lists from the grid importer instead of a
        ' triangle list.
        Dim gn As New GeometryNode(2, "dem", grid.GridX, grid.GridY, grid.GridZ)
        gn.RebuildGeometryCache()
        bb = gn.GetBoundingBox()
        ' The lowest value, 0, is the south-west node, and the highest, 52, is the north-east
        ' node: 10 * 5 + 2.
        Assert.Equal(0.0, bb.MinZ, 6)
        Assert.Equal(52.0, bb.MaxZ, 6)
        ' Three columns at cell size 5 span two cells, so the width is 10.
        Assert.Equal(10.0, bb.MaxX - bb.MinX, 6)
        ' Halfway between the two southern rows at the middle column: (1 + 11) / 2.
        Assert.Equal(6.0, gn.GetInterpolatedElevation(gn.GridXCurrent(1), (gn.GridYCurrent(0) + gn.GridYCurrent(1)) / 2), 3)
    End Sub

    ''' <summary>
    ''' Queries just beyond the first or last grid node on either axis are expected to return the
    ''' edge value, not to fail or extrapolate.
    ''' </summary>
    <Fact>
    Public Sub GridElevation_JustOutsideEitherEdgeSnapsToTheEdgeCell()
        ' nodes 0, 10, 20, 30 on both axes, z = 100 + x
        Dim nodes As New List(Of Double) From {0, 10, 20, 30}
        ' The query runs y in the outer loop and x in the inner one, so z is stored row by row:
        ' index = 4 * yIndex + xIndex. Every row repeats 100, 110, 120, 130.
        Dim gn As New GeometryNode(3, "grid", nodes, New List(Of Double)(nodes), (From y In nodes From x In nodes Select 100 + x).ToList())
        gn.RebuildGeometryCache()
        ' x = -0.5 lies half a unit left of the first node and snaps to column x = 0, giving 100.
        ' The y value has no effect because z depends only on x.
        Assert.Equal(100.0, gn.GetInterpolatedElevation(-0.5, 15), 6)
        ' x = 30.5 lies past the last node and snaps to column 30, giving 130.
        Assert.Equal(130.0, gn.GetInterpolatedElevation(30.5, 15), 6)
        ' y = 30.5 lies past the last row. At x = 15 the value is halfway between 110 and 120,
        ' giving 115.
        Assert.Equal(115.0, gn.GetInterpolatedElevation(15, 30.5), 6)
    End Sub

    ''' <summary>
    ''' The visibility box must cover a hidden entity when some visible slice shows it, however the
    ''' slices are ordered.
    ''' </summary>
    <Fact>
    Public Sub VisibilityBox_HiddenEntityShownByAnySliceWhateverTheSlicesOrder()
        ' The body runs twice with the two slices added in opposite orders, so the result cannot
        ' depend on which slice is met first.
        For Each specifiedFirst In {False, True}
            Dim c As New EntityCollection
            ' Each tuple holds (key, x offset, visible). Node 3 sits at x 0 and is hidden; node 7
            ' sits at x 100 and is visible.
            For Each e In {(3, 0.0, False), (7, 100.0, True)}
                ' Each triangle spans one unit in x from its offset, so together the two nodes
                ' cover x 0..101.
                Dim gn As New GeometryNode(e.Item1, "n", GeometryNode.GEOMETRY_DATA_TYPE.MESH,
                                           New Polygon3d From {New Vector3d(e.Item2, 0, 0), New Vector3d(e.Item2 + 1, 0, 0), New Vector3d(e.Item2, 1, 0)}) With {.Visible = e.Item3}
                gn.RebuildGeometryCache()
                c.Add(gn)
            Next
            ' The "all" slice sets no slice instruction and no layer keys, unlike the slice below.
            Dim everything As New ModelSlice(8, "all", ModelSlice.SliceType.YZPlane) With {.Visible = True}
            ' This slice uses the Specified instruction and lists only key 7, the node that is
            ' already visible.
            Dim specified As New ModelSlice(9, "7", ModelSlice.SliceType.YZPlane) With {.Visible = True,
                .SliceInstruction = ModelSlice.SliceInstructionType.Specified, .LayerKeys = New List(Of Integer) From {7}}
            c.AddRange(If(specifiedFirst, {specified, everything}, {everything, specified}))
            c.RecalculateBoundingBox()
            ' MinX 0 can only come from hidden node 3, and MaxX 101 comes from node 7. The box is
            ' therefore expected to include both.
            Assert.Equal({0.0, 101.0}, {c.VisibilityBoundingBox.MinX, c.VisibilityBoundingBox.MaxX})
        Next
    End Sub

    ''' <summary>
    ''' A YZ-plane slice through the tilted surface must return points that lie both on the plane
    ''' and on the surface.
    ''' </summary>
    <Fact>
    Public Sub ModelSlice_CutsASurfaceAlongItsPlane()
        Dim gn As New GeometryNode(1, "tilted", GeometryNode.GEOMETRY_DATA_TYPE.MESH, TiltedSquare())
        gn.RebuildGeometryCache()
        ' The plane x = 4 meets the surface z = x along z = 4.
        Dim slice As New ModelSlice(2, "x=4", ModelSlice.SliceType.YZPlane, 4)
        ' The four-argument constructor keeps the requested type. As the cut shows, its last
        ' argument is the plane's x position.
        Assert.Equal(ModelSlice.SliceType.YZPlane, slice.Type)
        ' The cut crosses both triangles along y. Every point it returns must have x = 4 and,
        ' because the surface is z = x, also z = 4.
        Dim cut As Polygon3d = slice.SliceGeometryNode(gn)
        Assert.NotEmpty(cut)
        For Each p In cut
            Assert.Equal(4.0, p.X, 6)
            Assert.Equal(4.0, p.Z, 6)
        Next
    End Sub

    ''' <summary>
    ''' A two-surface volume over one region must hold the volume between the surfaces inside the
    ''' region.
    ''' </summary>
    <Fact>
    Public Sub ModelVolume_BetweenTwoSurfacesOverARegionHoldsTheVolumeBetweenThem()
        ' Bottom z = x, top z = 20, region 2..6 x 1..9: 32 * (20 - 4) = 512.
        Dim bottom As New GeometryNode(1, "bottom", GeometryNode.GEOMETRY_DATA_TYPE.MESH, TiltedSquare())
        ' The top surface is flat at z = 20 over the same 0..10 square as the bottom.
        Dim top As New GeometryNode(2, "top", GeometryNode.GEOMETRY_DATA_TYPE.MESH, New Polygon3d From {
            New Vector3d(0, 0, 20), New Vector3d(10, 0, 20), New Vector3d(10, 10, 20), New Vector3d(0, 0, 20), New Vector3d(10, 10, 20), New Vector3d(0, 10, 20)})
        ' The region rectangle spans 2..6 in x and 1..9 in y, so its plan area is 4 * 8 = 32.
        Dim region As New GeometryNode(3, "region", GeometryNode.GEOMETRY_DATA_TYPE.REGION, New Polygon3d From {
            New Vector3d(2, 1, 0), New Vector3d(6, 1, 0), New Vector3d(6, 9, 0), New Vector3d(2, 9, 0)})
        Dim vol As New ModelVolume(4, "volume")
        ' The surfaces are added bottom first, then top, matching the lowest-first order used in
        ' the layered volume test below.
        For Each n In {bottom, top}
            n.RebuildGeometryCache()
            ' Each key data carries both the node's key and the node itself, so the calculation
            ' does not have to look the node up.
            vol.Surfaces.Add(New GeometryNodeKeyData(n.Key) With {.GeometryNode = n})
        Next
        region.RebuildGeometryCache()
        vol.Regions.Add(New GeometryNodeKeyData(region.Key) With {.GeometryNode = region})
        ' With two surfaces and one region in place, the volume is expected to report that it can
        ' be recalculated.
        Assert.True(vol.CanRecalculate)

        ' What a recalculation of the volume does: clip the regions, then one block per layer and region.
        SYMENIAUtilities.ModelGeometry.BuildClippedRegions(vol, Nothing)
        ' The list collects whatever integers the calculation reports through the progress
        ' callback. The assertions never read it.
        Dim progress As New List(Of Integer)
        ' Two surfaces make a single layer, so the clipped regions go in as a single inner list.
        ' The Boolean list is passed empty.
        vol.Data = CalroTec.Algorithms.VolumeCalculation.CalculateVolumeData(vol.Surfaces, New List(Of List(Of ModelVolumeClippedRegion)) From {vol.ClippedRegions}, vol.Regions,
                                                         New List(Of Boolean), New SYMENIAUtilities.Miscelllaneous.CalculationProgressCallback(AddressOf progress.Add))
        ' The volume's cache is rebuilt only after Data is assigned, so the bounds below come from
        ' the computed block.
        vol.RebuildGeometryCache()

        ' There is one block. The bottom averages z = 4 over x 2..6, so the volume is 32 * (20 -
        ' 4) = 512.
        Assert.Equal(512.0, vol.Data.Single().Volume, 3)
        Dim bb As BoundingBox3d = vol.GetBoundingBox()
        ' Bounds follow the region in plan. The lowest z is 2, where the bottom meets the region's
        ' edge at x = 2, and the top is 20. Rounding to 6 places absorbs floating-point noise.
        Assert.Equal({2.0, 6.0, 1.0, 9.0, 2.0, 20.0}, {bb.MinX, bb.MaxX, bb.MinY, bb.MaxY, bb.MinZ, bb.MaxZ}.Select(Function(v) Math.Round(v, 6)))
    End Sub

    ''' <summary>
    ''' An isosurface of a linear field inside one tetrahedron must be the flat level set of that
    ''' field.
    ''' </summary>
    <Fact>
    Public Sub Isosurfaces_OfAValueFieldLieOnTheLevel()
        ' One tetrahedron with h = x.
        Dim dat As String = TempFile("h.dat", "TITLE = ""h""", "VARIABLES = ""x"" ""y"" ""z"" ""h""",
                                     "ZONE T=""Region 1"", N=4, E=1, ZONETYPE=FETETRAHEDRON, DATAPACKING=POINT",
                                     "0 0 0 0", "10 0 0 10", "0 10 0 0", "0 0 10 0", "1 2 3 4")
        ' The importer reads the point-packed FE tetrahedron zone into Zones, and the test wraps
        ' zone 0 in a ZoneNode.
        Dim importer As New ImportAcuMeshDATFile(0)
        importer.Read(dat)
        ' Variable index 3 is the fourth column, h. A single level of 4 is requested, and one
        ' level is drawn.
        Dim iso As New Isosurfaces(1, "iso") With {.TargetZoneEntity = New ZoneNode(2, "zone", importer.Zones(0)),
            .ContourVariableIndex = 3, .SpecificLevels = New List(Of Double) From {4.0}, .LevelsToDraw = 1,
            .PerVariableGlobalContourData = Enumerable.Range(0, 4).Select(Function(i) New ZoneNode.ContourVariableInformation With {.values = New List(Of Double) From {0, 4, 10}}).ToList()}
        ' The nodes are (0,0,0,h 0), (10,0,0,h 10), (0,10,0,h 0) and (0,0,10,h 0), so h equals x
        ' throughout the element. The level-4 surface is therefore the plane x = 4.
        iso.RecalculateIsosurfaces()

        ' At least one triangle must come out, and each of its three vertex X values must be 4.
        Assert.True(iso.ContourFill.Count > 0)
        For Each t As ContourFillTriangled In iso.ContourFill
            Assert.Equal(4.0, t.X0, 6)
            Assert.Equal(4.0, t.X1, 6)
            Assert.Equal(4.0, t.X2, 6)
        Next
    End Sub

    ''' <summary>
    ''' IsClosedInXY must tell a closed solid from an open sheet.
    ''' </summary>
    <Fact>
    Public Sub MaterialMesh_ClosedVolumeIsClosedAndAFlatSheetIsNot()
        ' A tetrahedron: every edge is shared by two faces.
        Dim pts As New Polygon3d From {New Vector3d(0, 0, 0), New Vector3d(10, 0, 0), New Vector3d(0, 10, 0), New Vector3d(0, 0, 10)}
        ' The index triplets give four faces. Each of the six edges appears in exactly two faces,
        ' traversed in opposite directions (edge 0-1 appears as 1->0 in face 0,2,1 and as 0->1 in
        ' face 0,1,3), so the tetrahedron has no open boundary.
        Dim tet As New GeometryNode(1, "tet", pts, New List(Of Integer) From {0, 2, 1, 0, 1, 3, 1, 2, 3, 0, 3, 2})
        Dim closed As New MaterialMesh(3)
        closed.GetMeshFromGeometryNode(tet)
        Assert.True(closed.IsClosedInXY())

        ' A horizontal sheet has its open boundary in a horizontal plane.
        Dim sheet As New MaterialMesh(4)
        ' The sheet is a single triangle at z = 5, so all three of its edges are open and all of
        ' them lie in a horizontal plane.
        sheet.GetMeshFromGeometryNode(New GeometryNode(2, "sheet", GeometryNode.GEOMETRY_DATA_TYPE.MESH,
                                                       New Polygon3d From {New Vector3d(0, 0, 5), New Vector3d(10, 0, 5), New Vector3d(0, 10, 5)}))
        Assert.False(sheet.IsClosedInXY())
    End Sub

    ''' <summary>
    ''' Legacy region polygons must come back as REGION GeometryNodes that map to their source
    ''' region.
    ''' </summary>
    <Fact>
    Public Sub LegacyRegions_AreRebuiltAsRegionEntities()
        ' A two-dimensional front-end model holds one region made of one rectangle polygon.
        Dim fe As New SVSFEModels.SYMENIAFrontEndModelSource With {.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION}
        Dim poly As New SVSFEModels.OneRegionPolygon(fe)
        ' The rectangle is 20 by 10, wound counter-clockwise from the origin.
        For Each p In {(0.0, 0.0), (20.0, 0.0), (20.0, 10.0), (0.0, 10.0)}
            poly.AppendPoint(fe, p.Item1, p.Item2)
        Next
        Dim rgn As New SVSFEModels.OneRegion With {.RegionID = 1, .RegionName = "Clay"}
        rgn.PolygonList.Add(poly)
        fe.RegionInfoList.Add(rgn)

        ' This call builds the region entities from RegionInfoList into OriginalRegionEntities.
        SYMENIAUtilities.ModelGeometry.BuildMinimumModelGeomEntities(fe)

        Assert.Equal(1, fe.OriginalRegionEntities.Count)
        Dim gn As GeometryNode = DirectCast(fe.OriginalRegionEntities(0), GeometryNode)
        Assert.Equal(GeometryNode.GEOMETRY_DATA_TYPE.REGION, gn.DataType)
        ' The entity's key is the polygon's shapeIndex, which lets RegionFromOriginalRegionKey
        ' lead back to the very same OneRegion object.
        Assert.Equal(poly.shapeIndex, gn.Key)
        ' The points must keep the polygon's order and coordinates exactly.
        Assert.Equal({0.0, 20.0, 20.0, 0.0}, gn.Points.Select(Function(p) p.X).ToArray())
        Assert.Equal({0.0, 0.0, 10.0, 10.0}, gn.Points.Select(Function(p) p.Y).ToArray())
        Assert.Same(rgn, fe.RegionFromOriginalRegionKey(gn.Key))
    End Sub

    ''' <summary>
    ''' A Tecplot-style results file must load into one FEA state, and a secondary variable must be
    ''' computable from its node values.
    ''' </summary>
    <Fact>
    Public Sub ResultsDatFile_LoadsIntoAStateAndGivesASecondaryVariable()
        ' The file has three 2D nodes with variables x, y and vr, and one triangle on nodes 1 2 3.
        ' The third node has vr = 3.
        Dim dat As String = TempFile("results.dat", "TITLE = ""pit""", "VARIABLES = ""x"" ""y"" ""vr""",
                                     "ZONE T=""Region 1"", N=3, E=1, ZONETYPE=FETRIANGLE, DATAPACKING=POINT",
                                     "0 0 0.5", "1 0 1", "0 1 3", "1 2 3")
        ' The loader works on a whole model, so a two-dimensional front-end source is attached to
        ' it first.
        Dim model As New Model.LanroRenModel
        model.svFEModelDataSource = New SVSFEModels.SYMENIAFrontEndModelSource With {.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION}
        ' The results entities live in the first external collection, as after reading an .sva.
        model.svFEModelDataSource.ExternalUserEntities1 = New EntityCollection
        Dim loader As New SVSBEMesh.BEMeshDataFileLoader(model)
        ' ReadDataFile is expected to return True for this file.
        Assert.True(loader.ReadDataFile(model.svFEModelDataSource, dat, New List(Of String), False))

        ' After loading, the BE mesh source holds the variable names. The lookup table below is
        ' built from them.
        Dim be As SVSBEMesh.SVSBEMeshDataSource = model.svBEModelDataSource.svBEMeshDataSource
        Assert.Equal(1, model.svFEModelDataSource.FEAStates.Count)
        ' The first entity of state 0 is a ZoneNode that wraps the loaded zone.
        Dim zone As Zoned = DirectCast(model.svFEModelDataSource.FEAState(0)(0), ZoneNode).Zone
        Assert.Equal(3, zone.NodeCount)
        ' Porosity n = e / (1 + e) from the void ratio of node 3 (e = 3).
        Dim lookup = SVSBEMesh.SecondaryVariableCalculations.BuildVariableIndexLookupTable(be.VariableNames)
        ' Datum(2, k) reads variable k of node index 2, the third node, giving x 0, y 1 and vr 3
        ' in column order, the order the lookup table maps by name.
        Dim values As Double() = {zone.Datum(2, 0), zone.Datum(2, 1), zone.Datum(2, 2)}
        ' With e = 3, n = 3 / 4 = 0.75.
        Assert.Equal(0.75, SVSBEMesh.SecondaryVariableCalculations.CalculateSecondaryVarValue("n", lookup, values,
                     SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION, SVSFEModels.GeneralDEF.UNIT_TYPE.METRIC, False, 9.807F, False, False), 6)
    End Sub

    ''' <summary>
    ''' Cumulative CSV totals must be turned into per-month amounts.
    ''' </summary>
    <Fact>
    Public Sub DataSummary_SplitsCumulativeTotalsIntoMonths()
        ' Cumulative precipitation and runoff (days): January ends at 20 / 4, February at 30 / 5.
        Dim csv As String = TempFile("data_summary.csv", "<Time>,<TPRF>,<TRO>", "15,10,1", "31,20,4", "45,26,4", "59,30,5")
        ' The settings object goes fifth and Nothing goes sixth here. The balance-summary tests
        ' below swap the two.
        Dim plots As New SVSBEMesh.AcuMeshPlotManager("day", "m^3", "m^3/day", csv, New SVSFEModels.GeneralDEF.PLOT_SETTINGS, Nothing)
        Assert.True(plots.HasValidSummaryData())
        ' Months are sorted by DatePeriod, so index 0 is the earlier month.
        Dim months = plots.GetPeriodicalDataSummary(Nothing).OrderBy(Function(m) m.DatePeriod).ToList()
        Assert.Equal(2, months.Count)
        ' January's precipitation is its cumulative value at day 31, 20. February's is 30 - 20 =
        ' 10, and its runoff is 5 - 4 = 1. The day-15 and day-45 rows fall inside those months, so
        ' only two months are expected.
        Assert.Equal(20.0, months(0).Precipitation, 6)
        Assert.Equal(10.0, months(1).Precipitation, 6)
        Assert.Equal(1.0, months(1).Runoff, 6)
    End Sub

    ''' <summary>
    ''' Rendering text must fill a white RGBA buffer with some dark glyph pixels.
    ''' </summary>
    <Fact>
    Public Sub CadTextImage_DrawsTheTextIntoTheRgbaBuffer()
        ' The Using block disposes the font after the image has been built.
        Using f As New Font(FontFamily.GenericSansSerif, 16)
            Dim img As New SYMENIAArtWork.CADTextImage("Hi", f, Color.Black, Color.White, False, False)
            Assert.True(img.ImageWidth > 10)
            ' The expected length is four bytes per pixel over height + 1 rows, plus one byte. For
            ' example, width 20 and height 10 give 20 * 11 * 4 + 1 = 881.
            Assert.Equal(img.ImageWidth * (img.ImageHeight + 1) * 4 + 1, img.PixelsInfo.Length)
            ' White background with some dark text pixels.
            Dim dark As Integer = 0
            ' The loop visits the first byte of each four-byte pixel. It stops at Length - 4, so
            ' the trailing extra byte is never read.
            For i As Integer = 0 To img.PixelsInfo.Length - 4 Step 4
                ' A first channel below 100 counts as dark. With black text on white, those pixels
                ' come from the glyphs.
                If img.PixelsInfo(i) < 100 Then dark += 1
            Next
            ' At least 5 dark pixels and at most half the image means the text was drawn without
            ' flooding the buffer.
            Assert.InRange(dark, 5, img.ImageWidth * img.ImageHeight \ 2)
        End Using
    End Sub

    ''' <summary>
    ''' A plan-canvas measurement must be lifted onto the draped surface, and a flyby hit must
    ''' report the same t in both selection modes.
    ''' </summary>
    <Fact>
    Public Sub Measurement_Length3DAndFlybyPickUseTheModelGeometry()
        ' A plan canvas draped on z = 3y: local (0,0,0)-(3,4,0) lies on the model at (0,0,0)-(3,4,12).
        Dim drape As New GeometryNode(1, "drape", GeometryNode.GEOMETRY_DATA_TYPE.MESH, New Polygon3d From {
            New Vector3d(0, 0, 0), New Vector3d(10, 0, 0), New Vector3d(10, 10, 30), New Vector3d(0, 0, 0), New Vector3d(10, 10, 30), New Vector3d(0, 10, 30)})
        ' Both triangles of the drape lie on z = 3y. For example, (10,10) has z 30 and (10,0) has
        ' z 0.
        drape.RebuildGeometryCache()
        ' The drape is assigned as the canvas's cached geometry node, and that is what the
        ' measurement reads heights from.
        Dim canvas As New ArtCanvas(2, "plan", New ArtCanvasPlanView(), GlobalSettings.SYMENIA_SOFTWARE.NULL) With {.CachedGeometryNode = drape}
        ' Setting CanvasCache directly gives the measurement its canvas without any collection
        ' lookup.
        Dim m As New Measurement(3, "m", canvas.Key) With {.CanvasCache = canvas, .LocalPoints = New Polygon3d From {New Vector3d(0, 0, 0), New Vector3d(3, 4, 0)}}
        m.RebuildGeometryCache()
        ' The end points (0,0) and (3,4) sit at z 0 and 3 * 4 = 12, so the height difference is
        ' 12.
        Assert.Equal(12.0, m.ZDelta_3D, 6)
        ' The plan length is 5, from the 3-4-5 triangle, so the 3D length is sqrt(25 + 144) = 13.
        Assert.Equal(13.0, m.Length_3D, 6)

        ' A flyby picked on its path line midway between its two points gives the segment's t.
        Dim fly As New CameraFlyby(4, "fly")
        ' The two positions lie on the x axis at 0 and 10, with zero Euler angles.
        For Each x In {0.0, 10.0}
            fly.Positions.Add(New CameraFlyby.CameraPosition With {.position = New Vector3d(x, 0, 0), .eulerAngles = New Vector3d(0, 0, 0)})
        Next
        ' One path joins the two handles along the x axis.
        fly.Paths.Add(New CameraFlyby.CameraPath With {.startHandle = New Vector3d(0, 0, 0), .endHandle = New Vector3d(10, 0, 0), .numSubdividions = 1})
        fly.RebuildGeometryCache()
        ' A box frustum x 4.5..5.5, y and z -0.5..0.5, seen from above.
        Dim frustum As New Mat4(2, 0, 0, -10, 0, 2, 0, 0, 0, 0, 2, 0, 0, 0, 0, 1)
        ' The ray starts 10 units above the midpoint of the path and points straight down, so it
        ' meets the path line at x = 5.
        Dim origin As New Vec3(5, 0, 10)
        Dim config As New EntityBase.RayTraceQueryConfig With {.selectionMode = SVSFEModels.GeneralDEF.SelectionMode.LineSegments}
        ' Item1 of the query result is the hit parameter t. The test expects a non-negative value
        ' for this hit.
        Dim segT As Double = fly.QueryRayTraceCache(config, origin, New Vec3(0, 0, -1), frustum).Item1
        Assert.True(segT >= 0)
        config.selectionMode = SVSFEModels.GeneralDEF.SelectionMode.EntireObject
        ' Switching to whole-object selection must return the identical t.
        Assert.Equal(segT, fly.QueryRayTraceCache(config, origin, New Vec3(0, 0, -1), frustum).Item1)
    End Sub

    ''' <summary>
    ''' The 2D deviatoric strain must match the 3D formula when the out-of-plane terms are zero.
    ''' </summary>
    <Fact>
    Public Sub DeviatoricStrain_2DEquals3DWithNoZStrain()
        ' For a single normal strain of 0.002, the deviatoric measure is 2/3 of it, about
        ' 0.001333.
        Assert.Equal(0.001333, SVSBEMesh.SecondaryVariableCalculations.edev_2D(0.002, 0, 0), 6)
        ' The 3D call takes the same first two strains, zero third, the shear 0.0005 fourth, and
        ' zeros for the rest. Agreement to 12 places means the two formulas must match practically
        ' exactly.
        Assert.Equal(SVSBEMesh.SecondaryVariableCalculations.edev_3D(0.002, -0.001, 0, 0.0005, 0, 0),
                     SVSBEMesh.SecondaryVariableCalculations.edev_2D(0.002, -0.001, 0.0005), 12)
    End Sub


    ''' <summary>
    ''' A GeoTIFF's pixel scale and tie point must place a photo exactly where an equivalent world
    ''' file places a PNG.
    ''' </summary>
    <Fact>
    Public Sub SitePhoto_GeoTiffTiePointPlacesThePhotoAsItsWorldFile()
        ' 100 x 50 photo, 2 units a pixel, top-left pixel centre at (500, 1000): the world file gives
        ' the upright rectangle (500, 902)-(700, 1002), and the GeoTIFF tags must give the same.
        Dim tif As String = TempFile("b.tif")
        ' a.png itself is never written. Only its world file, a.pgw, exists next to it.
        Dim dir As String = Path.GetDirectoryName(tif)
        ' A world file holds six lines: x pixel size 2, two rotation terms 0, y pixel size -2
        ' (rows run downward), and the top-left pixel centre 500, 1000.
        File.WriteAllLines(dir & "\a.pgw", {"2", "0", "0", "-2", "500", "1000"})
        ' LibTiff writes the GeoTIFF tags only once they are registered.
        Dim parent As Tiff.TiffExtendProc = Nothing
        ' SetTagExtender returns the previous extender, which is kept in parent. The new extender
        ' merges the two GeoTIFF tag definitions and then calls parent, so existing registrations
        ' still run.
        parent = Tiff.SetTagExtender(Sub(t As Tiff)
                                         ' A read/write count of -1 marks a variable-length array,
                                         ' and passCount True means SetField takes a count before
                                         ' the array, as the calls below do.
                                         t.MergeFieldInfo({New TiffFieldInfo(TiffTag.GEOTIFF_MODELPIXELSCALETAG, -1, -1, TiffType.DOUBLE, FieldBit.Custom, False, True, "ModelPixelScale"),
                                                           New TiffFieldInfo(TiffTag.GEOTIFF_MODELTIEPOINTTAG, -1, -1, TiffType.DOUBLE, FieldBit.Custom, False, True, "ModelTiepoint")}, 2)
                                         parent?.Invoke(t)
                                     End Sub)
        ' The smallest valid image is written: 1 by 1 pixel, 8 bits, one scanline.
        Using t As Tiff = Tiff.Open(tif, "w")
            t.SetField(TiffTag.IMAGEWIDTH, 1)
            t.SetField(TiffTag.IMAGELENGTH, 1)
            t.SetField(TiffTag.BITSPERSAMPLE, 8)
            ' The scale is 2 units per pixel in x and y, and 0 in z.
            t.SetField(TiffTag.GEOTIFF_MODELPIXELSCALETAG, 3, New Double() {2, 2, 0})
            ' The tie point pairs raster (0, 0, 0) with model (500, 1000, 0), the same numbers the
            ' world file gives.
            t.SetField(TiffTag.GEOTIFF_MODELTIEPOINTTAG, 6, New Double() {0, 0, 0, 500, 1000, 0})
            t.WriteScanline(New Byte() {0}, 0)
        End Using
        ' Putting back the previous extender keeps this registration from leaking into later TIFF
        ' use.
        Tiff.SetTagExtender(parent)

        ' The PNG with its world file and the TIFF with embedded tags must yield identical
        ' corners.
        For Each file As String In {Path.Combine(dir, "a.png"), tif}
            Dim photo As New SitePhoto With {.FileName = file, .ImageWidth = 100, .ImageHeight = 50}
            photo.TryLoadWorldFile()
            ' Each tuple holds (corner, expected x, expected y). Width 100 * 2 gives x 500..700,
            ' and height 50 * 2 gives y 902..1002.
            For Each c In {(photo.BottomLeft, 500.0, 902.0), (photo.TopRight, 700.0, 1002.0), (photo.TopLeft, 500.0, 1002.0)}
                Assert.Equal(c.Item2, c.Item1.X, 6)
                Assert.Equal(c.Item3, c.Item1.Y, 6)
            Next
        Next
    End Sub


    ''' <summary>
    ''' XML auto-detection must tell the two schemas apart by their root element and namespace.
    ''' </summary>
    <Fact>
    Public Sub XmlAutoDetect_TellsLandXmlFromJpgis()
        Dim fmt As FILE_FORMAT
        ' A LandXML root with the LandXML 1.2 namespace must be detected as LAND_XML, with fmt set
        ' to VALID_SUPPORTED.
        Dim land As String = TempFile("land.xml", "<?xml version=""1.0""?><LandXML xmlns=""http://www.landxml.org/schema/LandXML-1.2""></LandXML>")
        Assert.Equal(GeometryNode.GEOMETRY_FILE_TYPE.LAND_XML, GeometryNode.TestFileType(land, GeometryNode.GEOMETRY_FILE_TYPE.AUTO_DETECT, fmt))
        Assert.Equal(FILE_FORMAT.VALID_SUPPORTED, fmt)
        ' A Dataset root with the GML 3.2 namespace must be detected as KSJ, also with fmt set to
        ' VALID_SUPPORTED.
        Dim jpgis As String = TempFile("ksj.xml", "<?xml version=""1.0""?><Dataset xmlns:gml=""http://www.opengis.net/gml/3.2""></Dataset>")
        Assert.Equal(GeometryNode.GEOMETRY_FILE_TYPE.KSJ, GeometryNode.TestFileType(jpgis, GeometryNode.GEOMETRY_FILE_TYPE.AUTO_DETECT, fmt))
        Assert.Equal(FILE_FORMAT.VALID_SUPPORTED, fmt)
    End Sub

    ''' <summary>
    ''' Legacy surface conversion must resolve a relative surface, and a region excavated in all its
    ''' layers must come out hidden.
    ''' </summary>
    <Fact>
    Public Sub LegacySurfaces_RelativeToTheTopIsBuiltAndARegionExcavatedInEveryLayerIsHidden()
        Dim fe As New SVSFEModels.SYMENIAFrontEndModelSource With {.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION}
        ' Surface 1 is relative to surface 2, which is constant at 100.
        fe.SurfaceInfoList.Add(New SVSFEModels.OneSurface(fe) With {.SurfaceID = 1, .SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.RELATIVE, .RelativeSurfaceID = 2})
        fe.SurfaceInfoList.Add(New SVSFEModels.OneSurface(fe) With {.SurfaceID = 2, .SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT, .SurfaceConstant = 100})
        ' Converting surface 1 must resolve the reference, so the node's first point is expected
        ' at z = 100.
        Dim node As GeometryNode = ConvertFromLegacy.GeometryNodeFromSurface(fe, New BoundingBox3d(0, 10, 0, 10, 0, 100), fe.SurfaceInfoList(0), "Geometry", True)
        Assert.Equal(100.0, node.Points(0).Z)

        ' Three surfaces hold layers 0 and 1; the region is excavated in both at the first stage.
        fe.SurfaceInfoList.Add(New SVSFEModels.OneSurface(fe) With {.SurfaceID = 3, .SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT, .SurfaceConstant = 200})
        ' LimitedLayers is True for both layers, the two layers held between the three surfaces.
        Dim rgn As New SVSFEModels.OneRegion With {.RegionID = 1, .LimitedLayers = New List(Of Boolean) From {True, True}}
        ' Each layer has one stage setting, and that setting marks the region as excavated.
        rgn.LayerStageSettings = New List(Of List(Of SVSFEModels.GeneralDEF.REGION_STAGE_SETTINGS)) From {
            New List(Of SVSFEModels.GeneralDEF.REGION_STAGE_SETTINGS) From {New SVSFEModels.GeneralDEF.REGION_STAGE_SETTINGS With {.blnExcavated = True}},
            New List(Of SVSFEModels.GeneralDEF.REGION_STAGE_SETTINGS) From {New SVSFEModels.GeneralDEF.REGION_STAGE_SETTINGS With {.blnExcavated = True}}}
        fe.RegionInfoList.Add(rgn)
        ' With the region excavated in every layer it is limited to, the built region entity is
        ' expected not to be visible.
        Assert.False(ConvertFromLegacy.BuildRegionEntity(fe, New Polygon3d From {New Vector3d(0, 0, 0), New Vector3d(1, 0, 0), New Vector3d(0, 1, 0)}, rgn, True).Visible)
    End Sub

    <Fact>
    Public Sub Borehole_BoundsHoldTheWholeSurveyedPath()
        ' 50 m heading north at 45 degrees down, then 50 m back south: the path reaches Y 35.36.
        Dim survey As New List(Of Borehole.PolarSegment) From {New Borehole.PolarSegment With {.distance = 0, .azimuth = 0, .dip = -45},
                                                               New Borehole.PolarSegment With {.distance = 50, .azimuth = 180, .dip = -45}}
        ' One lithology segment covers the hole's whole length, 0..100.
        Dim litho As New List(Of Borehole.LithoSegment) From {New Borehole.LithoSegment With {.fromDistance = 0, .toDistance = 100, .layerName = "Till"}}
        ' The collar is at the origin. The survey heads north (azimuth 0) at dip -45 from distance
        ' 0, then south from distance 50. The first leg reaches y = 50 * cos 45 ≈ 35.36, and the
        ' turn only brings y back, so MaxY ≈ 38.36 with the margin.
        Dim hole As New Borehole(1, "BH1", New Vector3d(0, 0, 0), survey, litho, 100)
        hole.RebuildGeometryCache()
        ' Bounds take a 3 m margin.
        Assert.Equal(50 * Math.Sqrt(0.5) + 3, hole.BoundingBox.MaxY, 3)
    End Sub

    ''' <summary>
    ''' Key data built from constant values must compare by value through the = operator.
    ''' </summary>
    <Fact>
    Public Sub KeyDataEquality_ComparesConstantsByValue()
        ' Different constants, 10 and 20, are unequal, while two separate instances of 10 are
        ' equal.
        Assert.False(New GeometryNodeKeyData(10.0) = New GeometryNodeKeyData(20.0))
        Assert.True(New GeometryNodeKeyData(10.0) = New GeometryNodeKeyData(10.0))
    End Sub

    ''' <summary>
    ''' Detaching children from a group must clear their parent and keep their unsaved state.
    ''' </summary>
    <Fact>
    Public Sub Group_RemoveParentInformationClearsTheChildrensParentAndKeepsTheirEdits()
        Dim group As New GroupingEntity(1, "Group")
        ' A POLYGON node with an empty point list is enough to act as a child.
        Dim child As New GeometryNode(2, "child", GeometryNode.GEOMETRY_DATA_TYPE.POLYGON, New Polygon3d)
        group.Collection.Add(child)
        ' Marking the child as saved first leaves the rename as its only pending change.
        child.MarkAsSaved()
        child.Name = "edited"
        ' After this call the child's Parent must be Nothing, and NeedsSaving must still report
        ' the rename.
        group.RemoveParentInformation()
        Assert.Null(child.Parent)
        Assert.True(child.NeedsSaving())
    End Sub

    ''' <summary>
    ''' Containment must hold only between the box's bottom and top faces.
    ''' </summary>
    <Fact>
    Public Sub MaterialMesh_PointInsideAClosedBoxIsInside()
        ' box 0..1 x 0..1 x 2..5, twelve triangles
        Dim pts As New Polygon3d
        ' The bottom ring, z = 2, takes indices 0-3, and the top ring, z = 5, takes indices 4-7.
        For Each z In {2.0, 5.0}
            pts.AddRange({New Vector3d(0, 0, z), New Vector3d(1, 0, z), New Vector3d(1, 1, z), New Vector3d(0, 1, z)})
        Next
        Dim box As New MaterialMesh(5)
        ' Twelve triangles make two per face. The bottom winds 0,2,1 and the top winds 4,5,6, so
        ' opposite faces have opposite winding.
        box.GetMeshFromGeometryNode(New GeometryNode(1, "box", pts, New List(Of Integer) From {
            0, 2, 1, 0, 3, 2, 4, 5, 6, 4, 6, 7, 0, 1, 5, 0, 5, 4, 1, 2, 6, 1, 6, 5, 2, 3, 7, 2, 7, 6, 3, 0, 4, 3, 4, 7}))
        ' Point (0.3, 0.4) lies inside the 0..1 footprint, so z = 3 is inside, while z = 1 below
        ' and z = 6 above are outside.
        Assert.True(box.PointInside(0.3, 0.4, 3))
        Assert.False(box.PointInside(0.3, 0.4, 1))
        Assert.False(box.PointInside(0.3, 0.4, 6))
    End Sub

    ''' <summary>
    ''' A layer split into several clipped pieces must count each piece once, so that every layer's
    ''' volume equals the full region times its thickness.
    ''' </summary>
    <Fact>
    Public Sub ModelVolume_LayersSplitIntoPiecesHoldTheVolumeBetweenTheirSurfacesAndEachPieceOnce()
        ' Flat surfaces z = 0, 10, 20, 30 over region 2..6 x 1..9; the lowest layer is one piece,
        ' the two above are split at x = 4. Every layer holds 32 * 10 = 320.
        Dim surfaces As New List(Of GeometryNodeKeyData)
        ' Keys come from CInt(z) + 1, giving 1, 11, 21 and 31, so no two surfaces share a key.
        For Each z In {0.0, 10.0, 20.0, 30.0}
            Dim n As New GeometryNode(CInt(z) + 1, "z" & z, GeometryNode.GEOMETRY_DATA_TYPE.MESH, New Polygon3d From {
                New Vector3d(0, 0, z), New Vector3d(10, 0, z), New Vector3d(10, 10, z), New Vector3d(0, 0, z), New Vector3d(10, 10, z), New Vector3d(0, 10, z)})
            n.RebuildGeometryCache()
            surfaces.Add(New GeometryNodeKeyData(n.Key) With {.GeometryNode = n})
        Next
        ' Each piece is a rectangle from x0 to x1 by y 1..9 with region index 0.
        Dim piece As Func(Of Double, Double, ModelVolumeClippedRegion) =
            Function(x0, x1) New ModelVolumeClippedRegion With {.VolumeRegionIndex = 0,
                .Data = New Polygon2d From {New Vector2d(x0, 1), New Vector2d(x1, 1), New Vector2d(x1, 9), New Vector2d(x0, 9)}}
        ' There is one inner list per layer, lowest first. The first layer has the whole 2..6
        ' piece. Each upper layer has the two 16-unit halves 2..4 and 4..6, which sum to the full
        ' 32.
        Dim clipped As New List(Of List(Of ModelVolumeClippedRegion)) From {
            New List(Of ModelVolumeClippedRegion) From {piece(2, 6)},
            New List(Of ModelVolumeClippedRegion) From {piece(2, 4), piece(4, 6)},
            New List(Of ModelVolumeClippedRegion) From {piece(2, 4), piece(4, 6)}}
        Dim progress As New List(Of Integer)

        ' The single region entry has key 100 and no node, matching the single index 0 used by the
        ' pieces.
        Dim data = CalroTec.Algorithms.VolumeCalculation.CalculateVolumeData(surfaces, clipped, New List(Of GeometryNodeKeyData) From {New GeometryNodeKeyData(100)},
                                                                            New List(Of Boolean), New SYMENIAUtilities.Miscelllaneous.CalculationProgressCallback(AddressOf progress.Add))

        ' There is one block per layer, each holding 16 * 10 + 16 * 10 = 320. Counting the halves
        ' twice would give 640 for the upper layers.
        Assert.Equal({320.0, 320.0, 320.0}, data.Select(Function(b) Math.Round(b.Volume, 3)))
        ' The top layer's bottom is the middle layer's top, 32 in plan.
        Dim bottom As ModelVolumeDataBlock = data(2)
        Dim area As Double = 0
        ' Each index triplet is one triangle. Half the absolute z of the cross product of two of
        ' its edges gives its plan area, and the loop sums those areas.
        For i = 0 To bottom.BottomFillIndices.Count - 3 Step 3
            Dim a As Vector3d = bottom.BottomFillPoints(bottom.BottomFillIndices(i))
            area += Math.Abs((bottom.BottomFillPoints(bottom.BottomFillIndices(i + 1)) - a).Cross(bottom.BottomFillPoints(bottom.BottomFillIndices(i + 2)) - a).Z) / 2
        Next
        ' The fill covers both halves, 16 + 16 = 32, with no overlap and no gap.
        Assert.Equal(32.0, area, 6)
    End Sub

    ''' <summary>
    ''' A balance file without a Balance column must still load, including its user boundary column.
    ''' </summary>
    <Fact>
    Public Sub BalanceSummary_WithoutABalanceColumnLoadsItsBoundaryFlows()
        ' Cumulative inflow and outflow (days) and one user boundary, Well; the file has no Balance column.
        Dim csv As String = TempFile("balance_summary.csv", "<Time>,<Inflow>,<Outflow>,<Well>", "(day),(m^3),(m^3),(m^3)", "10,5,2,1", "20,9,4,3")
        ' Here the settings object goes in the sixth position, the balance-summary slot in these
        ' tests.
        Dim plots As New SVSBEMesh.AcuMeshPlotManager("day", "m^3", "m^3/day", csv, Nothing, New SVSFEModels.GeneralDEF.PLOT_SETTINGS)
        Assert.True(plots.HasValidBalanceSummaryData())
        ' The last entry is day 20, and its cumulative values are expected unchanged: 9, 4, and 3
        ' for Well.
        Dim last = plots.GetTimeSerialBalanceSummary(Nothing, False).Last().Value
        ' Boundary(0) is the first column after Inflow and Outflow, here Well.
        Assert.Equal({9.0, 4.0, 3.0}, {last.Inflow, last.Outflow, last.Boundary(0)})
    End Sub

    ''' <summary>
    ''' Monthly percentages must be each month's share of the total.
    ''' </summary>
    <Fact>
    Public Sub BalanceSummary_PercentColumnsGiveEachMonthsShareOfTheTotal()
        ' Cumulative flows at day 20 (first month) and day 50 (second month).
        Dim csv As String = TempFile("balance_summary.csv", "<Time>,<Inflow>,<Outflow>,<Balance>", "(day),(m^3),(m^3),(m^3)", "20,10,2,8", "50,40,10,30")
        ' The settings object again goes sixth for a balance file.
        Dim plots As New SVSBEMesh.AcuMeshPlotManager("day", "m^3", "m^3/day", csv, Nothing, New SVSFEModels.GeneralDEF.PLOT_SETTINGS)
        Dim months = plots.GetPeriodicalBalanceSummary(Nothing)
        ' Inflow is 10 in the first month and 40 - 10 = 30 in the second, of a total of 40, giving
        ' 25% and 75%.
        Assert.Equal({25.0, 75.0}, months.Select(Function(m) Math.Round(m.PercentInflow, 6)))
        ' Outflow is 2 and 10 - 2 = 8, of a total of 10, giving 20% and 80%.
        Assert.Equal({20.0, 80.0}, months.Select(Function(m) Math.Round(m.PercentOutflow, 6)))
        ' Balance is 8 and 30 - 8 = 22, of a total of 30, giving about 26.67% and 73.33%.
        Assert.Equal({Math.Round(800 / 30.0, 6), Math.Round(2200 / 30.0, 6)}, months.Select(Function(m) Math.Round(m.PercentBalance, 6)))
    End Sub

    ''' <summary>
    ''' The project's bounding box must span entities in both the user collection and the first
    ''' external collection.
    ''' </summary>
    <Fact>
    Public Sub ProjectBoundingBox_SpansUserAndExternalEntities()
        ' Invisible entities are included in the bounds.
        Dim project As New SVSFEModels.SYMENIAConceptualModelSource With {.BoundingBoxIncludeInvisible = True}
        ' Each tuple holds (collection, key, x offset). The user entity sits at x 0 and the
        ' external one at x 100.
        For Each e In {(project.UserEntities, 3, 0.0), (project.ExternalUserEntities1, 4, 100.0)}
            Dim gn As New GeometryNode(e.Item2, "n", GeometryNode.GEOMETRY_DATA_TYPE.MESH,
                                       New Polygon3d From {New Vector3d(e.Item3, 0, 0), New Vector3d(e.Item3 + 1, 0, 0), New Vector3d(e.Item3, 1, 0)})
            gn.RebuildGeometryCache()
            e.Item1.Add(gn)
        Next
        project.RecalculateBoundingBox()
        ' Only coverage is required: MinX at most 0 and MaxX at least 101.
        Assert.True(project.BoundingBox.MinX <= 0.0 AndAlso project.BoundingBox.MaxX >= 101.0)
    End Sub

    ''' <summary>
    ''' Selection-mode flags must survive XML serialization of an entity collection.
    ''' </summary>
    <Fact>
    Public Sub Entity_SelectionEnabledFlagsSurviveAnXmlRoundTrip()
        Dim c As New EntityCollection
        Dim cpt As New CPT(5)
        ' Only the EntireObject mode is disabled through the indexed property. Every other mode is
        ' left alone.
        cpt.SelectionModeEnabled(SVSFEModels.GeneralDEF.SelectionMode.EntireObject) = False
        c.Add(cpt)
        Dim w As New StringWriter
        Dim xs As New Xml.Serialization.XmlSerializer(GetType(EntityCollection))
        xs.Serialize(w, c)
        ' The collection is serialized to a string and read back, and its first element is cast
        ' back to CPT.
        Dim back = DirectCast(DirectCast(xs.Deserialize(New StringReader(w.ToString())), EntityCollection)(0), CPT)
        Assert.False(back.SelectionModeEnabled(SVSFEModels.GeneralDEF.SelectionMode.EntireObject))
        ' The Points mode was never changed and must still read as enabled.
        Assert.True(back.SelectionModeEnabled(SVSFEModels.GeneralDEF.SelectionMode.Points))
    End Sub

    ''' <summary>
    ''' A cloned point load must rebuild without piling up arrows, and it must keep the source's
    ''' stage factors.
    ''' </summary>
    <Fact>
    Public Sub ExternalLoad3D_ClonedPointLoadRebuildsOneArrowWithTheSourcesStageFactors()
        Dim ds As New SVSFEModels.SYMENIAFrontEndModelSource() With {.BoundingBox = New BoundingBox3d(0, 10, 0, 10, 0, 20)}
        ' The point load sits at (5,5,20) with force (0,0,-100) and stage factors 1.0 and 0.5.
        Dim load As New ExternalLoad3D(1, -1, New Vector3d(5, 5, 20), New Vector3d(0, 0, -100), New List(Of Double) From {1.0, 0.5}, Nothing, 0.25, ds, False, 0)
        Dim copy = DirectCast(load.Clone(), ExternalLoad3D)
        copy.RebuildGeometryCache()
        ' A second rebuild must still leave one start point, so rebuilding replaces the arrows
        ' instead of adding to them.
        copy.RebuildGeometryCache()
        Assert.Equal(1, copy.startPts.Count)
        ' Stage index 1 reads the second factor, 0.5, carried over from the source.
        Assert.Equal(0.5, copy.GetStageFactor(1))
    End Sub

    ''' <summary>
    ''' A custom range with a single level must report that level as its maximum.
    ''' </summary>
    <Fact>
    Public Sub GeometryNodeContourSettings_OneLevelIsAlsoTheMaximum()
        Dim gncs As New GeometryNodeContourSettings()
        gncs.SetRangeAndContourLevels(GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM, New List(Of Double) From {7.0})
        Assert.Equal(7.0, gncs.GetMaximum(GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM))
    End Sub

    ''' <summary>
    ''' A square polygon with local points must produce a cached mesh when rebuilt.
    ''' </summary>
    <Fact>
    Public Sub ArtPolygon_AbsolutePolygonIsMeshed()
        Dim poly As New ArtPolygon(1, "square", -1) With {
            .LocalPoints = New Polygon3d From {New Vector3d(0, 0, 0), New Vector3d(4, 0, 0), New Vector3d(4, 4, 0), New Vector3d(0, 4, 0)}}
        ' After the rebuild, CachedMesh must be set for the 4 by 4 square.
        poly.RebuildGeometryCache()
        Assert.NotNull(poly.CachedMesh)
    End Sub

    ''' <summary>
    ''' A cloned mesh must keep working after its source is disposed.
    ''' </summary>
    <Fact>
    Public Sub MaterialMesh_CloneKeepsItsOwnMeshAndAnswersAfterTheSourceIsDisposed()
        Dim pts As New Polygon3d
        For Each z In {2.0, 5.0}
            pts.AddRange({New Vector3d(0, 0, z), New Vector3d(1, 0, z), New Vector3d(1, 1, z), New Vector3d(0, 1, z)})
        Next
        ' This is the same 0..1 x 0..1 x 2..5 box as in the containment test above.
        Dim box As New MaterialMesh(5)
        box.GetMeshFromGeometryNode(New GeometryNode(1, "box", pts, New List(Of Integer) From {
            0, 2, 1, 0, 3, 2, 4, 5, 6, 4, 6, 7, 0, 1, 5, 0, 5, 4, 1, 2, 6, 1, 6, 5, 2, 3, 7, 2, 7, 6, 3, 0, 4, 3, 4, 7}))
        Assert.True(box.PointInside(0.3, 0.4, 3))
        Dim copy = DirectCast(box.Clone(), MaterialMesh)
        ' The clone must hold its own Mesh object, not the source's.
        Assert.NotSame(box.Mesh, copy.Mesh)
        ' Disposing the source must not affect the copy's containment query.
        box.Dispose()
        Assert.True(copy.PointInside(0.3, 0.4, 3))
    End Sub

    ''' <summary>
    ''' Converting to imperial units must scale both the length and the top elevation.
    ''' </summary>
    <Fact>
    Public Sub Piezometer_ToImperialScalesAnUnreferencedTopElevation()
        Dim pz As New Piezometer(1) With {.Position = New Vector2d(10, 20), .TopElevation = 100, .Length = 10}
        ' The expected values follow a factor of 3.28084 feet per metre: 10 gives 32.8084 and 100
        ' gives 328.084.
        pz.ConvertToUnits(SVSFEModels.GeneralDEF.UNIT_TYPE.IMPERIAL)
        Assert.Equal(32.8084, pz.Length, 6)
        Assert.Equal(328.084, pz.TopElevation, 6)
    End Sub

    ''' <summary>
    ''' A volume with regions but no surfaces must allocate no visibility entries.
    ''' </summary>
    <Fact>
    Public Sub ModelVolume_RegionsWithoutSurfacesAllocateNoBlocks()
        Dim vol As New ModelVolume(1, "v")
        vol.Regions.Add(New GeometryNodeKeyData(2))
        ' With no surfaces there are no layers, so Visibility must stay empty.
        vol.AllocateVisibilbityData()
        Assert.Empty(vol.Visibility)
    End Sub

    ''' <summary>
    ''' Holes in a clipped region must survive an XML round trip and still exclude their area.
    ''' </summary>
    <Fact>
    Public Sub ModelVolumeClippedRegion_HolesSurviveAnXmlRoundTrip()
        ' The outer square spans 0..10 in both axes.
        Dim region As New ModelVolumeClippedRegion(0, 0, 0, New Polygon2d From {New Vector2d(0, 0), New Vector2d(10, 0), New Vector2d(10, 10), New Vector2d(0, 10)})
        ' The single hole spans 4..6 in both axes.
        region.Holes = New List(Of Polygon2d) From {New Polygon2d From {New Vector2d(4, 4), New Vector2d(6, 4), New Vector2d(6, 6), New Vector2d(4, 6)}}
        Dim ser As New Xml.Serialization.XmlSerializer(GetType(ModelVolumeClippedRegion))
        Dim sw As New StringWriter()
        ser.Serialize(sw, region)
        Dim back = DirectCast(ser.Deserialize(New StringReader(sw.ToString())), ModelVolumeClippedRegion)
        Assert.Single(back.Holes)
        ' Point (5, 5) lies in the hole, so it is excluded. Point (2, 2) lies inside the outer
        ' square and outside the hole, so it is included.
        Assert.False(back.ContainsNotInHole(5, 5))
        Assert.True(back.ContainsNotInHole(2, 2))
    End Sub

    ''' <summary>
    ''' Tunnel mesh points must stay finite when segments are shorter than the spacing or have zero
    ''' length.
    ''' </summary>
    <Fact>
    Public Sub Tunnel_ShortOrRepeatedSegmentsGiveOnlyFiniteMeshPoints()
        ' The four vertices give a 0.3 segment shorter than the spacing of 1.0, a zero-length
        ' repeat at (0.3, 0), and a 2.0 segment.
        Dim tunnel As New SVSFEModels.OneTunnel With {.LineMeshSpacing = 1.0, .nVertex = 4, .Positions = {
            New SVSFEModels.OneTunnel.Location With {.X = 0, .Y = 0}, New SVSFEModels.OneTunnel.Location With {.X = 0.3, .Y = 0},
            New SVSFEModels.OneTunnel.Location With {.X = 0.3, .Y = 0}, New SVSFEModels.OneTunnel.Location With {.X = 2.3, .Y = 0}}}
        Dim pts = tunnel.GeneratePointsForMesh(New SVSFEModels.SYMENIAFrontEndModelSource())
        ' No generated point may have a NaN coordinate.
        Assert.All(pts, Sub(p) Assert.False(Double.IsNaN(p.X) OrElse Double.IsNaN(p.Y)))
        ' The vertex at x 0.3 must still appear among the points.
        Assert.Contains(pts, Function(p) p.X = 0.3)
    End Sub

    ''' <summary>
    ''' View titles must match exactly, so a title that is a prefix of another never collides with
    ''' it.
    ''' </summary>
    <Fact>
    Public Sub DisplayViewList_ATitleThatIsAPrefixOfAnotherIsADistinctView()
        Dim views As New SVSFEModels.SYMENIADisplayViewList
        views.Add(New SVSFEModels.SYMENIADisplayView("Top view") With {.Orthographic = True})
        ' "Top" is a prefix of "Top view", yet both are expected to be kept.
        views.Add(New SVSFEModels.SYMENIADisplayView("Top"))
        Assert.Equal(2, views.Count)
        Assert.True(views.ItemByTitle("Top view").Orthographic)
        ' Removing "Top" must return True and leave only "Top view".
        Assert.True(views.RemoveByTitle("Top"))
        Assert.Equal("Top view", views.Single().Title)
    End Sub

    ''' <summary>
    ''' The four-number constructor must make a PLANE3D node that keeps its coefficients.
    ''' </summary>
    <Fact>
    Public Sub GeometryNode_PlaneConstructorKeepsItsCoefficients()
        ' The arguments 1, 2, 3 and 4 are expected back as the plane's coefficients, with PlaneC 3
        ' and PlaneD 4.
        Dim gn As New GeometryNode(1, "plane", 1.0, 2.0, 3.0, 4.0)
        Assert.Equal(GeometryNode.GEOMETRY_DATA_TYPE.PLANE3D, gn.DataType)
        Assert.Equal(3.0, gn.PlaneC)
        Assert.Equal(4.0, gn.PlaneD)
    End Sub

    ''' <summary>
    ''' A layer name is split at a hyphen into name and tag, and a name without a hyphen has no tag.
    ''' </summary>
    <Fact>
    Public Sub LoadableEntity_LayerNameWithoutHyphenValidatesWithNoTag()
        ' "Walls" has no hyphen, so LayerName stays "Walls" and LayerTag is Nothing.
        Dim gn As New GeometryNode(1, "n", GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE, "", GeometryNode.GEOMETRY_FILE_TYPE.AUTO_DETECT, "Walls", Nothing, 0)
        Assert.Equal("Walls", gn.LayerName)
        Assert.Null(gn.LayerTag)
        ' "Walls-3" must give tag "3".
        Dim tagged As New GeometryNode(2, "n", GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE, "", GeometryNode.GEOMETRY_FILE_TYPE.AUTO_DETECT, "Walls-3", Nothing, 0)
        Assert.Equal("3", tagged.LayerTag)
    End Sub
End Class
