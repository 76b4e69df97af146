Imports System.IO
Imports Xunit
Imports SYMENIA.ObsaLor
Imports SYMENIA.SVSFEModels

Public Class SeismicTests

    <Fact>
    Public Sub WritesTheSolverInputOfASmallModelAndRunsTheSolverStandIn()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "SeismicTests_" & Guid.NewGuid().ToString("N"))
        ' A 2D square of two triangles in one region of one soil.
        Dim fe As New SYMENIAFrontEndModelSource With {.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION}
        fe.GlobalModelSettings.Result_Files_Path = dir & "\"
        fe.GlobalModelSettings.ModelSettings.G0 = 10
        Dim soil As New Materials.OneSoil(Guid.NewGuid()) With {.SoilIndex = 7}
        fe.SoilInfoList.Add(soil)
        fe.RegionInfoList.Add(New OneRegion With {.RegionID = 1, .RegionName = "Clay", .RegionSoilIndex = 7})
        fe.obsaLorSource = New MeshingSource
        fe.obsaLorSource.nodesList = {(0.0, 0.0), (10.0, 0.0), (10.0, 5.0), (0.0, 5.0)}.Select(Function(p) New MeshDEF.NODE_INFO With {.x = p.Item1, .y = p.Item2}).ToList()
        fe.obsaLorSource.eleList = New List(Of MeshDEF.ELE_INFO) From {New MeshDEF.ELE_INFO With {.IDs = {0, 1, 2}}, New MeshDEF.ELE_INFO With {.IDs = {0, 2, 3}}}
        Dim ids(0, 1) As List(Of Integer)
        ids(0, 1) = New List(Of Integer) From {0, 1}
        fe.obsaLorSource.regionEleIDs = ids
        fe.SVSeismicSettings = New SVSeismic.Model.TalbeNoettings
        fe.SVSeismicSettings.SeismicForceList.Add(New SVSeismic.Model.SVSeismicForce With {.Index = 0, .Duration = 1, .UnitCoefficient = 9.81,
            .Times = New List(Of Double) From {0, 0.5, 1}, .Values = New List(Of Double) From {0.5, -0.5, 0}})
        Dim model As New Model.LanroRenModel With {.svFEModelDataSource = fe}

        ' The mesh file, written encrypted into the input folder and read back through the same manager.
        Directory.CreateDirectory(Path.Combine(dir, "input"))
        Dim efm As New CytaDex.EncryptedFilesManager("seismic", Nothing, Nothing, Path.Combine(dir, "input"))
        Assert.True(New SVSeismicUtilities(model).Write_FEM3D_Mesh(model, efm, dir))
        Dim mesh As List(Of String) = efm.GetTextFileReader("FEM3D_Mesh").ReadAllLines()
        Assert.Equal("4" & vbTab & "2" & vbTab & "0" & vbTab & "2" & vbTab & "3", mesh(mesh.IndexOf("#NP," & vbTab & "NE08," & vbTab & "Ne04," & vbTab & "nDIM(2/4)," & vbTab & "ifTextOut  (nDIM=4:Soil-Water Coupled)") + 1))
        Assert.Contains("3" & vbTab & "10" & vbTab & "5" & vbTab & "0", mesh)
        Assert.Contains("2" & vbTab & "1" & vbTab & "1" & vbTab & "1" & vbTab & "3" & vbTab & "4", mesh)
        Assert.Equal("Clay", mesh(mesh.Count - 2))

        ' The solver's text inputs, then the solver (its stand-in beside the tests) on them.
        Dim seismic As New TalbeNo.SeismicAnalysisModel
        With seismic.DynamicProjectControls
            .ProjectName = "quake" : .ProjectPath = dir : .ProjectExecutePath = dir
            .SeismicExecutablePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) : .SeismicExecutableSolver = "SeismicAnalysisApp.exe"
        End With
        seismic.AddSoil(New TalbeNo.SeismicOneSoil With {.ModelName = "Clay", .ModelType = "LE", .YoungsModulus = 20000, .PoissonsRatio = 0.3, .TotalUnitWeight = 20})
        Assert.True(seismic.WriteSeismicGeneralControls(model))
        Assert.True(seismic.WriteSeismicSoilModels(model))
        Assert.True(seismic.WriteSeismicMotionsAndMultipliers(model))
        Assert.Contains("Clay, LE, 20000, 0.3, 20, 2", File.ReadAllLines(Path.Combine(dir, "input", "quake.dsm")))
        Assert.Contains("1, 0, 4.905", File.ReadAllLines(Path.Combine(dir, "input", "quake.dbf")))

        Assert.True(File.Exists(seismic.DynamicProjectControls.SeismicExecutablePath & "\SeismicAnalysisApp.exe"))
        Dim run As Task(Of Boolean) = Task.Run(Function() seismic.RunSeismicAnalysisWithTrace())
        Assert.True(run.Wait(60000) AndAlso run.Result)
        Assert.True(SYMENIAUtilities.Miscelllaneous.CheckModelResultFile(Path.Combine(dir, "quake.svm"), dir, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, GlobalSettings.SOLVER.SEISMIC))
        Assert.Contains("Input files: 4", File.ReadAllLines(Path.Combine(dir, "output", "quake.log")))
    End Sub

End Class
