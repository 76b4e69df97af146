Imports System.Data.SQLite
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Prinotec
Imports SYMENIA
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.Model
Imports SYMENIA.SvoInterface
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SYMENIABaseClass
Imports SYMENIA.SYMENIAUtilities
Imports Xunit

' The importer's API object and the project database connection are shared: no tests side by side.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the stand-in PRINOTEC server (stubs/PrinotecServer, copied beside the tests) on a free
''' localhost port and points the importer at it.
''' </summary>
Public Class StandIn
    Implements IDisposable

    ''' <summary>
    ''' Free loopback port, found in the constructor and used both for the server's --port argument
    ''' and for Plax.Port, so the importer and the tests reach the same process.
    ''' </summary>
    Public ReadOnly Port As Integer
    ''' <summary>
    ''' The server process, started once per fixture and killed in Dispose.
    ''' </summary>
    Private ReadOnly process_ As Process

    ''' <summary>
    ''' The fixture is built once for ImporterTests, before its first test, so every test talks to
    ''' the same server process and only the project inside it changes.
    ''' </summary>
    Public Sub New()
        ' Binding to port 0 makes the system choose a free port; the listener is stopped at once
        ' so the server can bind that number itself.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PrinotecServer.exe")
        ' When the Mono.Runtime type exists, the tests run on Mono and the exe is started through
        ' the mono launcher; otherwise it is started directly. The quotes keep a path with spaces
        ' as one argument.
        Dim info = If(Type.GetType("Mono.Runtime") IsNot Nothing, New ProcessStartInfo("mono", """" & exe & """ --port " & Port), New ProcessStartInfo(exe, "--port " & Port))
        info.UseShellExecute = False
        ' Standard output is redirected so the constructor can read the server's first line.
        info.RedirectStandardOutput = True
        process_ = Process.Start(info)
        ' ReadLine blocks until the server writes its first line, so no test tries to connect
        ' before the server has printed it.
        process_.StandardOutput.ReadLine()
        ' Plax is the API object that ExportToPrinotec, ImportFromPrinotec and Main use;
        ' SessionNew connects to the Host and Port set here. Main sets them again only when it is
        ' given a host:port argument.
        RenleLor.Plax.Host = "localhost"
        RenleLor.Plax.Port = Port
    End Sub

    ''' <summary>
    ''' The global object of the project open in the stand-in; a new, empty project when asked.
    ''' </summary>
    Public Function Project(Optional empty As Boolean = False) As Object
        ' Each call opens its own proxy connection to the server, which the tests use to build and
        ' inspect projects directly.
        Dim server As New PlxProxyServer("localhost", Port, "")
        ' New replaces the open project with an empty one, and the server must answer "OK" or the
        ' test fails at this point.
        If empty Then Assert.Equal("OK", server.[New]())
        Return server.GlobalObject
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server is never asked to stop, so it is killed when xUnit disposes the fixture after
        ' the class's last test.
        process_.Kill()
        process_.Dispose()
    End Sub
End Class

''' <summary>
''' IClassFixture gives each test of this class the same StandIn. Because one project is shared,
''' each test first resets or rebuilds the project it reads.
''' </summary>
Public Class ImporterTests
    Implements IClassFixture(Of StandIn)

    Private ReadOnly standIn_ As StandIn
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test writes its model files into its own
    ''' GUID-named temporary folder.
    ''' </summary>
    Private ReadOnly folder_ As String = Path.Combine(Path.GetTempPath(), "h001-" & Guid.NewGuid().ToString("N"))

    Public Sub New(standIn As StandIn)
        standIn_ = standIn
        Directory.CreateDirectory(folder_)
        ' Each test starts from a newly built global configuration, whatever earlier tests changed
        ' in it.
        GlobalSettings.SYMENIA_Config = New SYMENIAGlobalConfig()
    End Sub

    Private Shared Function P(x As Double, y As Double) As Vector2d
        Return New Vector2d(x, y)
    End Function

    <Fact>
    Public Sub LeModelGoesIntoPrinotec()
        ' An empty project means the polygon count asserted below comes only from this export.
        standIn_.Project(empty:=True)
        ' A small model: one Mohr-Coulomb soil on one region, and a water table.
        Dim model As LanroRenModel = Nothing
        Dim file = Path.Combine(folder_, "Bank.svm")
        ' The model reference starts as Nothing and is filled in by CreateNew2DEvneRaModel. An
        ' empty project name with False gives a standalone file, the same way ImportFromPrinotec
        ' handles an empty projectName.
        RenleLor.CreateNew2DEvneRaModel(model, Constant.SLOPE_DIRECTION.Left_To_Right, GeneralDEF.UNIT_TYPE.METRIC, file, "", False)
        Dim ds = model.svFEModelDataSource
        Dim soil As New OneSoil(ds) With {.SoilIndex = ds.GetUniqueIndexID(), .SoilName = "Sand", .aSlopeSoil = New Slope_Soil}
        soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
        soil.SoilSettings_General.UnitWeight = 19.0
        soil.aSlopeSoil.MaterialStrength.MorhCoulomb.c = 4.0
        soil.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai = 32.0
        ds.SoilInfoList.Add(soil)
        ' RegionSoilIndex ties the region to the soil. ExportToPrinotec looks the soil up by this
        ' key and assigns it to the polygon at the same position.
        Dim region As New OneRegion With {.RegionName = "Bank", .RegionSoilIndex = soil.SoilIndex}
        Dim outline As New OneRegionPolygon(ds)
        ' ExportToPrinotec sends a region only if its first polygon has at least one vertex. These
        ' four vertices make it the one polygon asserted at the end.
        For Each xy In {(0.0, 0.0), (20.0, 0.0), (20.0, 5.0), (0.0, 10.0)}
            outline.AppendPoint(ds, xy.Item1, xy.Item2)
        Next
        region.PolygonList.Add(outline)
        ds.RegionInfoList.Add(region)
        Dim water As New OneFeature(ds, GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE)
        water.AddOnePolyline(model, 2, New Double(,) {{0.0, 20.0}, {6.0, 3.0}})
        ' ExportToPrinotec sends entries of WaterTable2DInfoList with the flag False and entries
        ' of WaterTable2DInfoList_Final with True. This water table is expected back under the
        ' name Initial_WaterTable.
        ds.WaterTable2DInfoList = New ArrayList From {water}
        ' The model must be on disk, because ExportToPrinotec reads it back with LoadModel from
        ' the file name.
        RenleLor.Generate2DModel(model, file)

        ' An empty result list means the run gave no message at all, not even a warning or an info
        ' line.
        Assert.Empty(RenleLor.ExportToPrinotec(file))

        Dim g = standIn_.Project()
        Assert.Equal(1, CInt(g.Polygons.Count))
        ' The export names the soil material after SoilName and fills phi from Phai and cref from
        ' c.
        Assert.Equal("Sand", CStr(g.Soils(0).Material.Identification.Value))
        Assert.Equal(32.0, CDbl(g.Materials(0).phi.Value))
        Assert.Equal(4.0, CDbl(g.Materials(0).cref.Value))
        Assert.Equal("Initial_WaterTable", CStr(g.UserWaterLevels(0).Name.Value))
        ' ExportToPrinotec calls Calculate once, which is expected to show up as one calculation
        ' request.
        Assert.Equal(1, CInt(g.Project.CalculationRequests.Value))
        ' SaveProject receives the model file's folder with a trailing separator and the file name
        ' without its extension, so Bank.svm is saved as folder_\Bank.
        Assert.True(IO.File.Exists(Path.Combine(folder_, "Bank")))
    End Sub

    <Fact>
    Public Sub PrinotecProjectComesOutAsLeModel()
        Dim g = standIn_.Project(empty:=True)
        ' soilmat takes name and value pairs: the name Clay, a unit weight of 18, a friction angle
        ' of 25 and a cohesion of 10.
        Dim clay = g.soilmat("Identification", "Clay", "gammaUnsat", 18.0, "phi", 25.0, "cref", 10.0)
        g.polygon(New Polygon2d From {P(0, 0), P(30, 0), P(30, 8), P(0, 12)})
        ' The server makes one soil per polygon, in the order the polygons were made, so Soils(0)
        ' belongs to the polygon just drawn.
        g.Soils(0).Material = clay
        g.waterlevel(New Polygon2d From {P(0, 7), P(30, 4)})
        Dim file = Path.Combine(folder_, "FromPrinotec.svm")

        ' An empty projectName makes ImportFromPrinotec save a standalone file rather than a model
        ' of a project.
        Assert.Empty(RenleLor.ImportFromPrinotec(file, ""))

        Dim model As New LanroRenModel
        RenleLor.LoadModel(file, model)
        Dim ds = model.svFEModelDataSource
        ' Single fails if the import made more than one soil or none.
        Dim soil = ds.SoilInfoList.Cast(Of OneSoil)().Single()
        Assert.Equal("Clay", soil.SoilName)
        Assert.Equal(25.0, soil.SoilSettings_General.FrictionAngle)
        Dim region = ds.RegionInfoList.Cast(Of OneRegion)().Single()
        Assert.Equal(soil.SoilIndex, region.RegionSoilIndex)
        ' The four polygon corners must come through as four vertices, none added and none merged.
        Assert.Equal(4, region.GetOnePolygon(0).nVertex)
        Dim water = DirectCast(ds.WaterTable2DInfoList(0), OneFeature)
        ' The second water level point is (30, 4), so the second vertex of the imported polyline
        ' must have Y = 4.
        Assert.Equal(4.0, water.Polyline.pVertex(1).Y)
    End Sub

    ''' <summary>
    ''' A new stand-in project: Clay under Sand on two polygons, a water level, a geogrid, a
    ''' node-to-node anchor and a fixed-end anchor.
    ''' </summary>
    Private Sub TwoSoilProject()
        ' Soils(0) and Soils(1) below follow the polygon order, which makes Clay the lower block
        ' from y 0 to 6 and Sand the upper body from y 6 to 16.
        Dim g = standIn_.Project(empty:=True)
        Dim clay = g.soilmat("Identification", "Clay", "gammaUnsat", 17.5, "phi", 22.0, "cref", 12.0)
        Dim sand = g.soilmat("Identification", "Sand", "gammaUnsat", 19.0, "phi", 34.0, "cref", 1.0)
        g.polygon(New Polygon2d From {P(0, 0), P(40, 0), P(40, 6), P(0, 6)})
        g.polygon(New Polygon2d From {P(0, 6), P(40, 6), P(40, 10), P(15, 10), P(0, 16)})
        g.Soils(0).Material = clay
        g.Soils(1).Material = sand
        g.waterlevel(New Polygon2d From {P(0, 12), P(20, 8), P(40, 7)})
        ' The geogrid's material is set on element 3 of the objects the geogrid command returns.
        g.geogrid(P(0, 6), P(30, 6))(3).Material = g.geogridmat("Identification", "Grid", "EA1", 40.0)
        Dim anchor = g.anchormat("Identification", "Anchor", "FMaxTens", 150.0, "Lspacing", 2.0)
        g.n2nanchor(P(20, 10), P(10, 8))(3).Material = anchor
        ' The fixed-end anchor sits at (40, 8) and points along (-3, -1).
        Dim fixedEnd = g.fixedendanchor(P(40, 8))(1)
        fixedEnd.Direction_x = -3.0
        fixedEnd.Direction_y = -1.0
        fixedEnd.Material = anchor
    End Sub

    ''' <summary>
    ''' Reads the x and y values of a server point object as a pair, so endpoints can be compared as
    ''' tuples.
    ''' </summary>
    Private Shared Function PointAt(point As Object) As (Double, Double)
        Return (CDbl(point.x.Value), CDbl(point.y.Value))
    End Function

    <Fact>
    Public Sub ProjectGoesThroughLeModelIntoNewProjectWithSoilsAndSupports()
        ' This is a round trip: PRINOTEC to an LE file, then into a new empty project. Both steps
        ' must produce no messages.
        TwoSoilProject()
        Dim file = Path.Combine(folder_, "TwoSoils.svm")
        Assert.Empty(RenleLor.ImportFromPrinotec(file, ""))
        standIn_.Project(empty:=True)

        Assert.Empty(RenleLor.ExportToPrinotec(file))

        Dim g = standIn_.Project()
        Assert.Equal(2, CInt(g.Polygons.Count))
        For Each soil In {(Name:="Clay", Phi:=22.0, C:=12.0, Gamma:=17.5), (Name:="Sand", Phi:=34.0, C:=1.0, Gamma:=19.0)}
            ' Materials are found by their Identification instead of their index, so the check
            ' does not depend on the order in which the export created them.
            Dim material = Enumerable.Range(0, CInt(g.Materials.Count)).Select(Function(i) g.Materials(i)).Single(Function(m) CStr(m.Identification.Value) = soil.Name)
            Assert.Equal((soil.Phi, soil.C, soil.Gamma), (CDbl(material.phi.Value), CDbl(material.cref.Value), CDbl(material.gammaUnsat.Value)))
        Next
        Assert.Equal(1, CInt(g.UserWaterLevels.Count))
        ' The geogrid comes back as a GEOTEXTILE support and is sent through CreatePrinotecGeoGrid
        ' with the same two endpoints.
        Assert.Equal({(0.0, 6.0), (30.0, 6.0)}, {PointAt(g.Geogrids(0).Parent.First), PointAt(g.Geogrids(0).Parent.Second)})
        ' The node-to-node anchor comes back as a SOIL_NAIL support, with its first and second
        ' points kept in that order.
        Assert.Equal({(20.0, 10.0), (10.0, 8.0)}, {PointAt(g.NodeToNodeAnchors(0).Parent.First), PointAt(g.NodeToNodeAnchors(0).Parent.Second)})
        Dim fixedEnd = g.FixedEndAnchors(0)
        ' The export sends direction (PointEnd − PointStart). To get (-3, -1) from the start point
        ' (40, 8), the imported support has to end at (37, 7).
        Assert.Equal({(40.0, 8.0), (-3.0, -1.0)}, {PointAt(fixedEnd.Parent), (CDbl(fixedEnd.Direction_x.Value), CDbl(fixedEnd.Direction_y.Value))})
    End Sub

    <Fact>
    Public Sub DistributedLoadComesOutWithMagnitudeAndAngle()
        Dim g = standIn_.Project(empty:=True)
        g.polygon(New Polygon2d From {P(0, 0), P(20, 0), P(20, 10), P(0, 10)})
        g.Soils(0).Material = g.soilmat("Identification", "Fill", "gammaUnsat", 20.0, "phi", 30.0, "cref", 5.0)
        ' A uniform line load of qx = 3 and qy = -4 at both ends, along the top edge from x = 5 to
        ' x = 15.
        g.lineload(P(5, 10), P(15, 10), "qx_start", 3.0, "qy_start", -4.0, "qx_end", 3.0, "qy_end", -4.0)
        Dim file = Path.Combine(folder_, "Load.svm")

        Assert.Empty(RenleLor.ImportFromPrinotec(file, ""))

        Dim model As New LanroRenModel
        RenleLor.LoadModel(file, model)
        Dim load = model.svFEModelDataSource.slpSlope2D.DistributedLoadList.Single()
        ' The expected values follow from the components: the magnitude is √(3² + 4²) = 5 at both
        ' ends, and the angle is atan2(-4, 3) ≈ -53.13 degrees.
        Assert.Equal((5.0, 5.0, -53.13), (load.MagnitudeOfSP, load.MagnitudeOfEP, Math.Round(load.Anglefrom, 2)))
    End Sub

    <Fact>
    Public Sub LoadsKeepTheirDirectionBothWays()
        Dim g = standIn_.Project(empty:=True)
        g.polygon(New Polygon2d From {P(0, 0), P(20, 0), P(20, 10), P(0, 10)})
        g.Soils(0).Material = g.soilmat("Identification", "Fill", "gammaUnsat", 20.0, "phi", 30.0, "cref", 5.0)
        g.pointload(P(5, 10), "Fx", -3.0, "Fy", -4.0)
        g.pointload(P(10, 10), "Fx", -3.0, "Fy", 4.0)
        g.lineload(P(12, 10), P(18, 10), "qx_start", -4.0, "qy_start", 3.0, "qx_end", -4.0, "qy_end", 3.0)
        Dim file = Path.Combine(folder_, "Loads.svm")
        Assert.Empty(RenleLor.ImportFromPrinotec(file, ""))

        Dim model As New LanroRenModel
        RenleLor.LoadModel(file, model)
        Dim slope = model.svFEModelDataSource.slpSlope2D
        ' The expected angles match atan2(y, x) in degrees: (-3, -4) gives -126.87, (-3, 4) gives
        ' 126.87, and the line load (-4, 3) gives 143.13.
        Assert.Equal({-126.87, 126.87, 143.13}, slope.LineLoadList.Select(Function(l) Math.Round(l.Anglefrom, 2)).Append(Math.Round(slope.DistributedLoadList.Single().Anglefrom, 2)))
        ' The project is emptied first, so the export back only adds the three loads read here.
        standIn_.Project(empty:=True)
        Assert.Empty(RenleLor.ExportToPrinotec(file))

        g = standIn_.Project()
        ' Values are rounded to 6 decimals because components rebuilt with sine and cosine from a
        ' rounded angle are not exact.
        Assert.Equal({(-3.0, -4.0), (-3.0, 4.0)}, {0, 1}.Select(Function(i) (Math.Round(CDbl(g.PointLoads(i).Fx.Value), 6), Math.Round(CDbl(g.PointLoads(i).Fy.Value), 6))))
        ' For the line load the export uses x = magnitude · cos and y = magnitude · sin: 5 ·
        ' cos(143.13°) ≈ -4 and 5 · sin(143.13°) ≈ 3.
        Assert.Equal((-4.0, 3.0), (Math.Round(CDbl(g.LineLoads(0).qx_start.Value), 6), Math.Round(CDbl(g.LineLoads(0).qy_start.Value), 6)))
    End Sub

    <Fact>
    Public Sub ProgramStartWordsItsMessagesAndEndsWithOneOnAnError()
        ' A model in a time unit PRINOTEC has not, with a soil of no strength model, sent into a
        ' project that is not empty.
        Dim model As LanroRenModel = Nothing
        Dim file = Path.Combine(folder_, "Peat.svm")
        RenleLor.CreateNew2DEvneRaModel(model, Constant.SLOPE_DIRECTION.Left_To_Right, GeneralDEF.UNIT_TYPE.METRIC, file, "", False)
        Dim ds = model.svFEModelDataSource
        ' The time unit is expected to be refused with the TimeUnitNotSupported error asserted
        ' below.
        ds.GlobalModelSettings.UnitS.time = "yr"
        ' The soil is given no aSlopeSoil, which is expected to produce the INFO line about
        ' falling back to Mohr-Coulomb.
        Dim soil As New OneSoil(ds) With {.SoilIndex = ds.GetUniqueIndexID(), .SoilName = "Peat"}
        ds.SoilInfoList.Add(soil)
        Dim region As New OneRegion With {.RegionName = "Bog", .RegionSoilIndex = soil.SoilIndex}
        Dim outline As New OneRegionPolygon(ds)
        For Each xy In {(0.0, 0.0), (10.0, 0.0), (10.0, 2.0), (0.0, 2.0)}
            outline.AppendPoint(ds, xy.Item1, xy.Item2)
        Next
        region.PolygonList.Add(outline)
        ds.RegionInfoList.Add(region)
        RenleLor.Generate2DModel(model, file)
        ' One triangle is left in the project, so it is not empty and Main's run meets the
        ' question set from PRINOTECProjectNotEmpty.
        standIn_.Project(empty:=True).polygon(New Polygon2d From {P(0, 0), P(5, 0), P(0, 5)})

        ' The dialog gets the file as Browse would give it; the question is answered Yes.
        Dim question As String = Nothing
        ' The handler runs each time the message loop of a modal dialog inside Main goes idle, so
        ' it can answer the dialogs that Main opens on the test thread.
        Dim answer As EventHandler =
            Sub()
                ' The loop works on a copy, because setting DialogResult closes the form and
                ' changes OpenForms.
                For Each form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().ToList()
                    If TypeOf form Is frmLoadFromRenleLorProject Then
                        ' The private _fileName field is written the way Browse would fill it, so
                        ' GetSelectedFileName returns the model file.
                        form.GetType().GetField("_fileName", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, file)
                        form.DialogResult = System.Windows.Forms.DialogResult.OK
                    ElseIf form.Text = "Warning" Then
                        ' The question text is taken from the message form's private msgbox_text
                        ' field, so it can be compared word for word.
                        question = CStr(form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form))
                        form.DialogResult = System.Windows.Forms.DialogResult.Yes
                    End If
                Next
            End Sub
        ' Main writes its result lines to Console.Out, so the output is captured here while the
        ' original writer is kept for restoring.
        Dim output As New StringWriter, standardOutput = Console.Out
        AddHandler System.Windows.Forms.Application.Idle, answer
        Console.SetOut(output)
        Dim exitCode As Integer
        Try
            ' The host:port argument sets Plax to the same server again, going through Main's
            ' argument parsing.
            exitCode = RenleLor.Main({"toprinotec", "localhost:" & standIn_.Port})
        Finally
            ' Restoring the console and removing the handler in Finally keeps later tests
            ' unaffected even when Main throws.
            Console.SetOut(standardOutput)
            RemoveHandler System.Windows.Forms.Application.Idle, answer
        End Try

        ' Main returns 1 because one of its lines starts with "ERROR"; it compares that prefix
        ' without regard to case.
        Assert.Equal(1, exitCode)
        Assert.Equal("The open PRINOTEC project is not empty. Replace it with a new project?", question)
        Assert.Contains("ERROR: The time unit yr is not supported by PRINOTEC", output.ToString())
        Assert.Contains("INFO: the strength model has no PRINOTEC counterpart; Mohr-Coulomb with the soil's cohesion and friction angle is used - Peat", output.ToString())
    End Sub

    <Fact>
    Public Sub RefusedWaterLineGivesFalse()
        standIn_.Project(empty:=True)
        ' The argumentless SessionNew is the one ImportFromPrinotec uses to attach to the open
        ' project.
        Assert.Equal("OK", RenleLor.Plax.SessionNew())

        ' The server wants two points at least.
        Assert.False(RenleLor.Plax.SetPrinotecWaterTable(New Polygon2d From {P(0, 5)}, False))
    End Sub

    <Fact>
    Public Sub DialogsListTheProjectsOfTheProjectDatabase()
        ' A new database file in the test folder; opening it with SVMANAGER makes the manager's
        ' tables, so PM_Models exists.
        Dim db As New SQLiteDBFunctions(Path.Combine(folder_, "projects.db"), GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER)
        ' One LE model of project "Dams": a value for every column ("0" for text, so numbers and enums
        ' read from text parse), then the ones the dialogs read.
        Dim guid = System.Guid.NewGuid()
        Dim columns = db.DBSelect("PRAGMA table_info(PM_Models)").Select(Function(c) (Name:=c(1), Kind:=c(2).ToUpperInvariant())).ToList()
        ' One named parameter per column, in table order. Brackets keep unusual column names valid
        ' SQL.
        Using cmd As New SQLiteCommand("INSERT INTO PM_Models (" & String.Join(",", columns.Select(Function(c) "[" & c.Name & "]")) & ") VALUES (" &
                                       String.Join(",", columns.Select(Function(c) "@" & c.Name)) & ")", db.SQLconnect)
            For Each c In columns
                ' Each column gets a default by its declared type: a GUID column gets the model
                ' GUID as text, a DATE column gets the current time, a text column gets "0" and
                ' any other column gets 0.
                cmd.Parameters.AddWithValue("@" & c.Name, If(c.Kind.Contains("GUID"), CObj(guid.ToString()), If(c.Kind.Contains("DATE"), CObj(Date.Now),
                                                           If(c.Kind.Contains("CHAR") OrElse c.Kind.Contains("TEXT"), CObj("0"), CObj(0)))))
            Next
            ' These values replace the defaults on the fields the dialogs filter by: project, 2D
            ' system, EvneRa application and geotechnical solver.
            cmd.Parameters("@Model_ID").Value = "Spillway"
            cmd.Parameters("@Model_ProjectID").Value = "Dams"
            cmd.Parameters("@Model_System").Value = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION.ToString()
            cmd.Parameters("@Model_ApplicationID").Value = CInt(GlobalSettings.SYMENIA_SOFTWARE.EVNERA)
            cmd.Parameters("@Model_Solver").Value = CInt(GlobalSettings.SOLVER.GEOTECHNICAL)
            cmd.ExecuteNonQuery()
        End Using
        ' The row ties the model GUID to the EvneRa application. The statement has no column list,
        ' so it relies on the table having exactly these two columns in this order.
        Using cmd As New SQLiteCommand("INSERT INTO PM_ModelProcess VALUES (@guid, @app)", db.SQLconnect)
            cmd.Parameters.AddWithValue("@guid", guid.ToString())
            cmd.Parameters.AddWithValue("@app", CInt(GlobalSettings.SYMENIA_SOFTWARE.EVNERA))
            cmd.ExecuteNonQuery()
        End Using
        ' The dialogs read the project database from SVManagerDBFunctions.SQLite.
        SVManagerDBFunctions.SQLite = db
        ' A control made on a thread without a message loop would install a WinForms context there,
        ' and the runner's later awaits on that pool thread would post into it and wait forever.
        System.Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = False

        Using load As New frmLoadFromRenleLorProject, save As New frmSaveToRenleLorProject
            ' Show runs the forms' load step, which fills cboProject. "(no project)" comes first,
            ' then each project that has a matching model.
            load.Show()
            save.Show()
            Assert.Equal({"(no project)", "Dams"}, load.cboProject.Items.Cast(Of String)())
            Assert.Equal({"(no project)", "Dams"}, save.cboProject.Items.Cast(Of String)())
        End Using
    End Sub
End Class
