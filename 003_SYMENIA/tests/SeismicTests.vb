Imports System.IO
Imports Xunit
Imports SYMENIA.ObsaLor
Imports SYMENIA.SVSFEModels

''' <summary>
''' Each test that touches files works in its own folder under the temp path, named with a fresh
''' GUID, so tests can run side by side without reading each other's output.
''' </summary>
Public Class SeismicTests

    ' A 10 x 5 seismic model of one region (outline corners keyed) on one soil, meshed into 7 nodes: the four corners and
    ' the two bottom and top midpoints on the outline, the centre inside; six triangles around the centre. A dynamic
    ' force Fx = 7 acts on the corner (10,5), node 4.
    Private Shared Function NewModel(dir As String) As Model.LanroRenModel
        Dim fe As New SYMENIAFrontEndModelSource With {.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION}
        fe.ModelProcessDetailsList.Add(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC)
        fe.GlobalModelSettings = New SVSFEModelSettings(fe.ModelProcessDetailsList)
        fe.GlobalModelSettings.Result_Files_Path = dir & "\"
        fe.GlobalModelSettings.ModelSettings.G0 = 10
        ' SoilIndex 7 is the link to the region: the region's RegionSoilIndex must carry the same
        ' number for the region to find this soil.
        fe.SoilInfoList.Add(New Materials.OneSoil(Guid.NewGuid()) With {.SoilIndex = 7})
        Dim region As New OneRegion With {.RegionID = 1, .RegionName = "Clay", .RegionSoilIndex = 7}
        Dim outline As New OneRegionPolygon(fe)
        ' The corners go counter-clockwise, so pVertex(2), which the force below is pinned to, is
        ' the corner (10, 5).
        For Each xy In {(0.0, 0.0), (10.0, 0.0), (10.0, 5.0), (0.0, 5.0)}
            outline.AppendPoint(fe, xy.Item1, xy.Item2)
        Next
        region.PolygonList.Add(outline)
        fe.RegionInfoList.Add(region)
        Dim force As New GeneralDEF.BC_SEISMIC With {.BC_X_P = SVSBCSettings.BC_TYPE_SVSeismic.DYNAMIC_FORCE, .BCForce_X_P = 7}
        force.AppliedPointSurfaceIDs.Add(0)
        ' The force finds its point by the outline vertex's key. In the node list below, (10, 5)
        ' sits at zero-based index 3, and the mesh file writes it one-based as node 4.
        force.AppliedPointPointIDs.Add(outline.pVertex(2).Key)
        fe.SVSEISMIC_BCs = New List(Of GeneralDEF.BC_SEISMIC) From {force}
        fe.obsaLorSource = New MeshingSource
        fe.obsaLorSource.nodesList = {(0.0, 0.0), (5.0, 0.0), (10.0, 0.0), (10.0, 5.0), (5.0, 5.0), (0.0, 5.0), (5.0, 2.5)}.Select(
            Function(p) New MeshDEF.NODE_INFO With {.x = p.Item1, .y = p.Item2, .boundMark = If(p.Item2 = 2.5, 0, 1)}).ToList()
        ' Triangle i joins outline nodes i and (i + 1) Mod 6 with the centre node 6, so i = 5
        ' gives (5, 0, 6) and closes the fan.
        fe.obsaLorSource.eleList = Enumerable.Range(0, 6).Select(Function(i) New MeshDEF.ELE_INFO With {.IDs = {i, (i + 1) Mod 6, 6}}).ToList()
        Dim ids(0, 1) As List(Of Integer)
        ' Only slot (0, 1) of the 1 x 2 array is filled, with all six element IDs; slot (0, 0)
        ' stays Nothing.
        ids(0, 1) = Enumerable.Range(0, 6).ToList()
        fe.obsaLorSource.regionEleIDs = ids
        fe.SVSeismicSettings = New SVSeismic.Model.TalbeNoettings
        ' The motion holds three samples. The first, 0.5 at time 0, is the one the second test
        ' finds scaled by UnitCoefficient in the motions file.
        fe.SVSeismicSettings.SeismicForceList.Add(New SVSeismic.Model.SVSeismicForce With {.Index = 0, .Duration = 1, .UnitCoefficient = 9.81,
            .Times = New List(Of Double) From {0, 0.5, 1}, .Values = New List(Of Double) From {0.5, -0.5, 0}})
        Return New Model.LanroRenModel With {.svFEModelDataSource = fe}
    End Function

    ' The mesh file as the solver reads it, written encrypted into the input folder and read back through the same manager.
    Private Shared Function WriteMesh(model As Model.LanroRenModel, dir As String) As List(Of String)
        Directory.CreateDirectory(Path.Combine(dir, "input"))
        Dim efm As New CytaDex.EncryptedFilesManager("seismic", Nothing, Nothing, Path.Combine(dir, "input"))
        ' The writer reports success as a Boolean, so a False stops the test before the read-back.
        Assert.True(New SVSeismicUtilities(model).Write_FEM3D_Mesh(model, efm, dir))
        Return efm.GetTextFileReader("FEM3D_Mesh").ReadAllLines()
    End Function

    <Fact>
    Public Sub WritesAPointLoadOnItsOwnNodeOnly()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "SeismicTests_" & Guid.NewGuid().ToString("N"))
        Dim mesh As List(Of String) = WriteMesh(NewModel(dir), dir)
        ' IndexOf needs the exact tab-separated header of the load block. The lines after it are
        ' the load count, one row per loaded node (node, Fx, Fy, Fz), and then the next section's
        ' header.
        Dim loads As Integer = mesh.IndexOf("#nLoad;" & vbTab & "Node," & vbTab & "Fx," & vbTab & "Fy," & vbTab & "Fz")
        ' The count 1, with the #nSLAVE header directly after the single row, shows that node 4
        ' alone carries Fx = 7.
        Assert.Equal({"1", "4" & vbTab & "7" & vbTab & "0" & vbTab & "0", "#nSLAVE;" & vbTab & "nodSLAVE," & vbTab & "nodMaster"}, mesh.Skip(loads + 1).Take(3))
    End Sub

    <Fact>
    Public Sub WritesTheSolverInputOfASmallModelRunsTheSolverStandInAndRendersItsResult()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "SeismicTests_" & Guid.NewGuid().ToString("N"))
        Dim model As Model.LanroRenModel = NewModel(dir)
        ' Add_AcuMeshDAT runs on the same front end before the mesh is written and before the
        ' render at the end, whose .dat file name comes from GetAcumeshDATPlotTitle of that front
        ' end.
        Assert.True(SYMENIAOutputSettings.Add_AcuMeshDAT(model.svFEModelDataSource))
        Dim mesh As List(Of String) = WriteMesh(model, dir)
        ' The line under the size header gives 7 nodes and 6 elements, matching the lists built in
        ' NewModel, with nDIM 2 for the two-dimensional system.
        Assert.Equal("7" & vbTab & "6" & vbTab & "0" & vbTab & "2" & vbTab & "3", mesh(mesh.IndexOf("#NP," & vbTab & "NE08," & vbTab & "Ne04," & vbTab & "nDIM(2/4)," & vbTab & "ifTextOut  (nDIM=4:Soil-Water Coupled)") + 1))
        ' Node rows are one-based: row 4 is the corner (10, 5), written with z 0.
        Assert.Contains("4" & vbTab & "10" & vbTab & "5" & vbTab & "0", mesh)
        ' Element row 2 is triangle i = 1. Its zero-based nodes 1, 2 and 6 appear one-based as 2,
        ' 3 and 7 at the end of the row.
        Assert.Contains("2" & vbTab & "1" & vbTab & "1" & vbTab & "2" & vbTab & "3" & vbTab & "7", mesh)
        ' The region name sits one line before the end of the file.
        Assert.Equal("Clay", mesh(mesh.Count - 2))

        ' The solver's text inputs, the mesh handed to it where the general controls name it, then the solver (its
        ' stand-in beside the tests) on them, and the render of its result.
        Dim seismic As New TalbeNo.SeismicAnalysisModel
        ' The project path and the execute path both point at the test folder. The input files
        ' land in its input subfolder, the result model in the folder itself, and the log in its
        ' output subfolder.
        With seismic.DynamicProjectControls
            .ProjectName = "quake" : .ProjectPath = dir : .ProjectExecutePath = dir
            .SeismicExecutablePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) : .SeismicExecutableSolver = "SeismicAnalysisApp.exe"
        End With
        ' The soil's ModelName matches the region name Clay written at the end of the mesh.
        seismic.AddSoil(New TalbeNo.SeismicOneSoil With {.ModelName = "Clay", .ModelType = "LE", .YoungsModulus = 20000, .PoissonsRatio = 0.3, .TotalUnitWeight = 20})
        ' General controls, soil models and motions are written in this order, and the mesh is
        ' placed beside them, before the solver is started.
        Assert.True(seismic.WriteSeismicGeneralControls(model))
        Assert.True(seismic.WriteSeismicSoilModels(model))
        Assert.True(seismic.WriteSeismicMotionsAndMultipliers(model))
        ' The soil line lists the name, model type, Young's modulus, Poisson's ratio and unit
        ' weight as set on the soil above.
        Assert.Contains("Clay, LE, 20000, 0.3, 20, 2", File.ReadAllLines(Path.Combine(dir, "input", "quake.dsm")))
        ' The first motion sample, 0.5 at time 0, comes out multiplied by UnitCoefficient: 0.5 ×
        ' 9.81 = 4.905.
        Assert.Contains("1, 0, 4.905", File.ReadAllLines(Path.Combine(dir, "input", "quake.dbf")))
        ' The decrypted mesh lines are written as plain text under the project name.
        File.WriteAllLines(Path.Combine(dir, "input", "quake.msh2d"), mesh)

        ' The executable is looked for at SeismicExecutablePath joined to the solver name with a
        ' backslash, so it has to sit in the test output folder.
        Assert.True(File.Exists(seismic.DynamicProjectControls.SeismicExecutablePath & "\SeismicAnalysisApp.exe"))
        ' The run goes on a worker task so that a solver that never exits fails the test after 60
        ' s instead of hanging it. AndAlso reads Result only once Wait has seen the task finish.
        Dim run As Task(Of Boolean) = Task.Run(Function() seismic.RunSeismicAnalysisWithTrace())
        Assert.True(run.Wait(60000) AndAlso run.Result)
        ' The result model quake.svm is written to the project folder itself, not to output.
        Assert.True(SYMENIAUtilities.Miscelllaneous.CheckModelResultFile(Path.Combine(dir, "quake.svm"), dir, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, GlobalSettings.SOLVER.SEISMIC))
        Assert.Contains("Input files: 3", File.ReadAllLines(Path.Combine(dir, "output", "quake.log")))

        ' The render writes the .dat into output, and the importer then parses it back.
        Assert.True(New SVSeismicFrontEndModel().SeismicAcuMeshRender(model, dir))
        Dim dat As New CalroTec.Importers.ImportAcuMeshDATFile(0)
        dat.Read(Path.Combine(dir, "output", SYMENIAOutputSettings.GetAcumeshDATPlotTitle(model.svFEModelDataSource) & ".dat"), Nothing, Nothing)
        Dim zone = dat.Zones.Single()
        Assert.Equal({7, 6}, {zone.NodeCount, zone.ElementCount})
        ' Zero-based node 3 is the corner (10, 5). Its X and Y columns read 10 and 5 and its totd
        ' reads 0, with each column looked up by its variable name.
        Assert.Equal("10 5 0", String.Join(" ", {"X", "Y", "totd"}.Select(Function(v) zone.Datum(3, zone.Variables.IndexOf(v)))))
    End Sub

    <Fact>
    Public Sub HarmonicDynamicLoadHasTheAngleTwoPiFrequencyTime()
        ' With Time_increment 0.125 over Function_Duration 1, the times are k × 0.125, so indices
        ' 2, 4 and 6 hold 0.25, 0.5 and 0.75.
        Dim load As New SVSeismic.Model.SVSeismicDynamicLoad With {.Amplitude = 1, .Frequency = 1, .Function_Duration = 1, .Time_increment = 0.125}
        Assert.True(SVSeismic.Model.SVSeismicDynamicLoadHelper.CalcLoadValues(load))
        Assert.Equal({0.25, 0.5, 0.75}, {load.TimeList(2), load.TimeList(4), load.TimeList(6)})
        ' The values follow sin(2π f t): sin(π/2) = 1, sin(π) = 0 and sin(3π/2) = −1. Rounding to
        ' nine places removes the tiny residue that sin(π) leaves in doubles.
        Assert.Equal({1.0, 0.0, -1.0}, {load.LoadList(2), load.LoadList(4), load.LoadList(6)}.Select(Function(v) Math.Round(v, 9)))
        load.Trigonometric_Function = SVSeismic.Model.SVSeismicDynamicLoad.SEISMIC_DYNAMIC_LOAD_FUNCTION.COS
        ' CalcLoadValues is run again after the function changes, because LoadList holds the
        ' values from the last calculation.
        Assert.True(SVSeismic.Model.SVSeismicDynamicLoadHelper.CalcLoadValues(load))
        ' cos(0) = 1 at index 0, and cos(π) = −1 at index 4, where t = 0.5.
        Assert.Equal({1.0, -1.0}, {load.LoadList(0), load.LoadList(4)}.Select(Function(v) Math.Round(v, 9)))
    End Sub

    <Fact>
    Public Sub Mesh3D_HexahedraHaveEightNodesAndNodesThreeFreedoms()
        Assert.Equal(8, New TalbeNo.SeismicElemIndex(TalbeNo.BaseElemType.Hex_N8).GlobalNodalIndexes.Length)
        Dim mesh As New TalbeNo.SeismicMeshDataManager3D
        mesh.ElemNodes.AddRange(Enumerable.Range(0, 100).Select(Function(i) New TalbeNo.SeismicNode3d(i, 0, 0)))
        ' The counts are read after ObjectUpdate: 100 nodes with 3 freedoms each give 300.
        mesh.ObjectUpdate()
        Assert.Equal({3, 300}, {mesh.NumSingleNodalFreedoms, mesh.NumGlobalNodalFreedoms})
    End Sub

    <Fact>
    Public Sub RenderedResultTitleWithoutUnitTagsKeepsItsLastCharacter()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "SeismicTests_" & Guid.NewGuid().ToString("N"))
        Dim model As Model.LanroRenModel = NewModel(dir)
        Assert.True(SYMENIAOutputSettings.Add_AcuMeshDAT(model.svFEModelDataSource))
        Dim dat As String = Path.Combine(dir, "output", SYMENIAOutputSettings.GetAcumeshDATPlotTitle(model.svFEModelDataSource) & ".dat")
        Directory.CreateDirectory(Path.GetDirectoryName(dat))
        ' Point 3 is (10, 5) with Ux 3 and Uy 4. The element row refers to the three points
        ' one-based.
        File.WriteAllLines(dat, {"TITLE=""Quake""", "VARIABLES=""Xm"",""Ym"",""Ux"",""Uy""", "ZONE T=""Clay"", N=3, E=1, ZONETYPE=FETRIANGLE, DATAPACKING=POINT, SOLUTIONTIME=0",
                                 "0 0 0 0", "10 0 0 0", "10 5 3 4", "1 2 3"})
        ' The file sits at the exact path the render uses, so the render works on this content.
        Assert.True(New SVSeismicFrontEndModel().SeismicAcuMeshRender(model, dir))
        Dim back As New CalroTec.Importers.ImportAcuMeshDATFile(0)
        back.Read(dat, Nothing, Nothing)
        ' The title gains a length-unit tag and a time-unit tag taken from the model settings, and
        ' the final e of Quake stays in place.
        Assert.Equal("Quake lengthunit:m timeunit:" & model.svFEModelDataSource.GlobalModelSettings.UnitS.time, back.Title)
    End Sub

    <Fact>
    Public Sub WritesTheForceOfANonReflectingPointFromItsOwnRecord()
        ' The corner keeps its point record while the segment lookups that follow a non-reflecting point find none.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "SeismicTests_" & Guid.NewGuid().ToString("N"))
        Dim model As Model.LanroRenModel = NewModel(dir)
        ' Only the X condition changes; BCForce_X_P keeps its value 7.
        model.svFEModelDataSource.SVSEISMIC_BCs(0).BC_X_P = SVSBCSettings.BC_TYPE_SVSeismic.NONREFLECTING
        Dim mesh As List(Of String) = WriteMesh(model, dir)
        Dim loads As Integer = mesh.IndexOf("#nLoad;" & vbTab & "Node," & vbTab & "Fx," & vbTab & "Fy," & vbTab & "Fz")
        ' Only the count and the single row are compared here.
        Assert.Equal({"1", "4" & vbTab & "7" & vbTab & "0" & vbTab & "0"}, mesh.Skip(loads + 1).Take(2))
    End Sub

    <Fact>
    Public Sub SeismicDisplacementsAreInitialVariablesOfTheSeismicModule()
        Assert.True(Variables.GetVariableIsInitial(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, "Ux"))
    End Sub

    <Fact>
    Public Sub TraceRunOfASolverThatLeavesNoFinishedResultReturnsFalse()
        ' No general controls are written, so the solver stand-in stops without a result.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "SeismicTests_" & Guid.NewGuid().ToString("N"))
        ' The folder is created here because nothing else in this test creates it.
        Directory.CreateDirectory(dir)
        Dim seismic As New TalbeNo.SeismicAnalysisModel
        With seismic.DynamicProjectControls
            .ProjectName = "quake" : .ProjectPath = dir : .ProjectExecutePath = dir
            .SeismicExecutablePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) : .SeismicExecutableSolver = "SeismicAnalysisApp.exe"
        End With
        Dim run As Task(Of Boolean) = Task.Run(Function() seismic.RunSeismicAnalysisWithTrace())
        ' Wait returning True shows the run ended within 60 s, so the False Result comes from the
        ' run itself rather than from a timeout.
        Assert.True(run.Wait(60000))
        Assert.False(run.Result)
        ' The log still appears in the output subfolder, even though no input was written.
        Assert.Contains("Run failed.", File.ReadAllLines(Path.Combine(dir, "output", "quake.log")))
    End Sub

    <Fact>
    Public Sub LoadFileThatCannotBeWrittenFailsTheSaveAndKeepsTheOldFile()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "SeismicTests_" & Guid.NewGuid().ToString("N"))
        Dim target As String = Path.Combine(dir, "loads.xml")
        ' A folder holds the name of the save's temporary file, so that file cannot be created.
        Directory.CreateDirectory(target & "c")
        File.WriteAllText(target, "old loads")
        ' Call lets the New expression stand as a statement, so Write runs on a fresh instance.
        ' Any exception type passes the assertion.
        Assert.ThrowsAny(Of Exception)(Sub() Call New SVSeismic.Model.SVSeismicLoadOutput().Write(target))
        ' The failed save leaves the existing file's contents untouched.
        Assert.Equal("old loads", File.ReadAllText(target))
    End Sub

End Class
