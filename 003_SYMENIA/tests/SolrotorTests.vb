Imports System.IO
Imports Xunit
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.Model
Imports SYMENIA.SOLROTOR
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SYMENIAEntities

''' <summary>
''' Builds a small 3D hill model in memory and drives the SOLROTOR round trip on it. SliceExporter
''' turns slip planes into child models. WriteSolution then leaves each child's solution (back end
''' plus trial-slip file) as the solver would, zipped where the parent expects it. Processor
''' restores these, reads each child with AfterOne and merges them in CollectResults before its own
''' solution and ResultExporter's CSV and outline exports are written, so AfterOne has to run for
''' every child before CollectResults. NewSlipPlane gives every plane 4 m left and 6 m right limits,
''' which set the crest, toe and search ranges the tests expect. Other tests cover the 2D section
''' transform, slope-direction detection, failed or non-child solutions, export edge cases and the
''' watcher's reread of a partly written child.
''' </summary>
Public Class SolrotorTests

    ' A 3D SOLROTOR model as the program makes one (see SlopeTests.NewSlopeModel): one soil over a 40 x 20 plan, between z = 0
    ' and a top falling along x (z = 20 - x / 4), with the slip-plane group the program adds to every model.
    Private Shared Function NewHillModel() As LanroRenModel
        ' The data source and the model settings are built from the same process list.
        Dim processes As New ArrayList From {GlobalSettings.SYMENIA_SOFTWARE.EVNERA}
        Dim model As New LanroRenModel With {.ApplicationID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA, .viewTemplate = New SYMENIA.View.LanroRenTemplate,
            .svFEModelDataSource = New SYMENIAFrontEndModelSource With {.ArtWorks = New SYMENIA.SYMENIAArtWork.SYMENIAArtWorkSource}}
        Dim ds = model.svFEModelDataSource
        ds.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
        ds.SolrotorMode = SOLROTORModes.ThreeDimensional
        ds.ModelID = "Hill"
        ds.ModelProcessDetailsList = processes
        ds.GlobalModelSettings = New SVSFEModelSettings(processes)
        ds.slpSlope3D = New SYMENIA.SVSFEModels.EvneRa.S3D.Model.Slope3D()
        ds.GlobalModelSettings.SlopeAnalysisSettings = New AnalysisSettings
        ds.GlobalModelSettings.SolrotorSettings = New Settings With {.PolylineInterval = 10}
        ' GetUniqueIndexID gives the soil an index that the region then refers to, both as its
        ' soil and in its layer list.
        Dim soil As New OneSoil(ds) With {.SoilIndex = ds.GetUniqueIndexID(), .SoilName = "Till", .aSlopeSoil = New Slope_Soil}
        ds.SoilInfoList.Add(soil)
        Dim region As New OneRegion With {.RegionID = 1, .RegionName = "Hill", .RegionSoilIndex = soil.SoilIndex}
        region.RegionLayerSoilIndex.Add(soil.SoilIndex)
        Dim outline As New OneRegionPolygon(ds)
        ' The outline runs counter-clockwise around the 40 x 20 plan: (0,0), (40,0), (40,20),
        ' (0,20).
        For Each xy In {(0.0, 0.0), (40.0, 0.0), (40.0, 20.0), (0.0, 20.0)}
            outline.AppendPoint(ds, xy.Item1, xy.Item2)
        Next
        region.PolygonList.Add(outline)
        ds.RegionInfoList.Add(region)
        ' The constant surface at z = 0 is added before the top, so the model lies between the
        ' two.
        ds.SurfaceInfoList.Add(New OneSurface(ds) With {.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT, .SurfaceConstant = 0})
        Dim top As New OneSurface(ds) With {.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA,
            .GridXs = New List(Of Double) From {0, 10, 20, 30, 40}, .GridYs = New List(Of Double) From {0, 10, 20}}
        ' GridZs is filled row by row, with y outer and x inner, so the entry for grid point (i,
        ' j) sits at j * 5 + i. z depends only on x: x = 0 gives 20, x = 20 gives 15 and x = 40
        ' gives 10.
        For Each y In top.GridYs
            For Each x In top.GridXs
                top.GridZs.Add(New GeneralDEF.GRID_Z With {.Z = 20 - x / 4, .isSet = 1})
            Next
        Next
        ds.SurfaceInfoList.Add(top)
        ds.UserEntities.Add(New GroupingEntity(SYMENIAFrontEndModelSource.SLIP_PLANES_COLLECTION_KEY, "Slip Planes"))
        ' Turns the regions and surfaces above into the model's geometry entities before the model
        ' is used or written.
        SYMENIA.SYMENIAUtilities.ModelGeometry.BuildMinimumModelGeomEntities(ds)
        Return model
    End Function

    ' What the outside solver leaves for a model: the .sva with the back end (factor of safety fos by Spencer, the child's
    ' SOLROTOR data) and beside it the .svas with the trial slips: fos, fos + 0.5 and one that did not converge.
    Private Shared Sub WriteSolution(model As LanroRenModel, svaPath As String, fos As Single)
        ' The back end has room for every method and is 3D, like the child models.
        Dim be As New SYMENIA.EvneRa.BackEnd.SYMENIASlopeBackEndDataSource(Constant.TotalMethodNumber, GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION)
        SYMENIA.EvneRa.BackEnd.GeneralCode.CopyFEDataIntoBE(model.svFEModelDataSource, be)
        ' Carrying the child info into the back end is what marks the solution as a child's. A
        ' solution without it reads back as NotSolrotor in
        ' AfterOne_TakesNoResultFromAMissingOrANonSolrotorSolution.
        be.SolrotorChildInfo = model.svFEModelDataSource.SolrotorChildInfo
        ' Only the first Spencer entry is set, with the given factor of safety marked valid.
        be.FOSAnalysisMethod(Constant.METHOD_INDEX.Spencer)(0) = New Slope_DEF.MF_FoS With {.mfos = fos, .ValidFoS = True}
        model.svBEModelDataSource = New SYMENIA.SVSBEMesh.SYMENIAAcuMeshDataSource With {.svBESlopeDataSource = be}
        model.Write(svaPath)
        Dim writer As New TrialSlipWriter(svaPath)
        ' Three trial slips form group 1: fos, fos + 0.5 and -1. ValidFOS follows from f > 0, so
        ' only the -1 slip is invalid.
        writer.Add(1, {fos, fos + 0.5F, -1.0F}.Select(Function(f) New Slope_DEF.OneSlipSurface_3D With {
            .FactorOfSafety = f, .ValidFOS = f > 0, .MethodIndex = Constant.METHOD_INDEX.Spencer}).ToList())
        writer.Write()
    End Sub

    Private Shared Function NewSlipPlane(ds As SYMENIAFrontEndModelSource, plane As Plane3d) As SlipPlane
        Dim ent As New SlipPlane(ds.GetUniqueIndexID(), plane)
        ' The 4 m and 6 m widths give the crest at x - 4 and the toe at x + 6 that the tests
        ' assert; for a plane at x = 20 these are 16 and 26.
        ent.ManualLimits.LeftWidth = 4
        ent.ManualLimits.RightWidth = 6
        ds.SlipPlanes.Add(ent)
        Return ent
    End Function

    <Fact>
    Public Sub SlipPlanesExportAsChildrenWhoseResultsAreWrittenBackToTheParent()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "solrotor-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim parentSvm As String = Path.Combine(dir, "hill.svm")
        Dim model = NewHillModel()
        Dim ds = model.svFEModelDataSource

        ' along the contour x = 20 (z = 15), every 5 m: the spacing carries over the bend at y = 9
        Dim planes = New PlaneBuilder(ds).FromPolyline(New Polyline3d From {New Vector3d(20, 2, 0), New Vector3d(20, 9, 0), New Vector3d(20, 18, 0)}, 5)
        Assert.Equal({2.0, 7.0, 12.0, 17.0}, planes.Select(Function(p) Math.Round(p.Point.Y, 6)).ToArray())
        Assert.All(planes, Sub(p) Assert.Equal(15.0, p.Point.Z, 6))
        ' Only the points at y = 7 and y = 12 become slip planes, so two children are exported.
        NewSlipPlane(ds, planes(1))
        NewSlipPlane(ds, planes(2))
        model.Write(parentSvm)

        ' Writes one child model per slip plane and returns the children's .svm paths.
        Dim children = SliceExporter.ExportChildren(parentSvm)
        Assert.Equal(2, children.Count)
        For Each childSvm In children
            ' the solver's results come back zipped beside the child's folder; the factor of safety is 1 + y / 10
            Dim child As New LanroRenModel()
            child.Read(childSvm)
            Assert.Equal(SOLROTORModes.Child, child.svFEModelDataSource.SolrotorMode)
            Dim y As Double = child.svFEModelDataSource.SolrotorChildInfo.Plane.Point.Y
            ' the slip runs downhill from the plane point to the toe 6 m along +x; the nests spread 10 m across it
            With child.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings
                ' Angle 0 means the slip runs along +x, from (20, y) to the toe at 20 + 6 = 26.
                Assert.Equal({20.0, y, 26.0, y, 0.0}, {.slopeDirectionStartPoint.X, .slopeDirectionStartPoint.Y, .slopeDirectionEndPoint.X, .slopeDirectionEndPoint.Y, .slopeDirectionAngle})
                ' The search box spans x from 20 - 4 = 16 to 20 + 6 = 26, and y ± 5 gives the 10 m
                ' spread across the slip.
                Assert.Equal({16.0, 26.0, y - 5, y + 5}, {.cuckooSearch.xMin, .cuckooSearch.xMax, .cuckooSearch.yMin, .cuckooSearch.yMax})
            End With
            Dim solved As String = Directory.CreateDirectory(Path.Combine(dir, "solved-" & Path.GetFileNameWithoutExtension(childSvm))).FullName
            ' fos = 1 + y / 10, so the child at y = 7 gets 1.7 and the child at y = 12 gets 2.2.
            WriteSolution(child, Path.Combine(solved, Path.GetFileNameWithoutExtension(childSvm) & ".sva"), CSng(1 + y / 10))
            ' The zip is named after the child and placed two folder levels above its .svm, beside
            ' the child's own folder, where RestoreCompressedSolutions looks.
            System.IO.Compression.ZipFile.CreateFromDirectory(solved, Path.GetDirectoryName(Path.GetDirectoryName(childSvm)) & "/" & Path.GetFileNameWithoutExtension(childSvm) & ".zip")
        Next

        Dim parentSva As String = Processor.GetSvaPathForModel(parentSvm)
        Dim proc As New Processor(parentSva, model, True)
        ' The solutions are unzipped before AfterOne reads each child's .sva.
        proc.RestoreCompressedSolutions(parentSvm)
        Dim results = children.Select(Function(c) proc.AfterOne(Path.ChangeExtension(c, ".sva"))).ToList()
        Assert.Equal({ChildResultStatus.Success, ChildResultStatus.Success}, results.Select(Function(r) r.Status).ToArray())
        ' Each child's minimum is its own fos, 1.7 and 2.2, in the same order as the children.
        Assert.Equal({1.7F, 2.2F}, results.Select(Function(r) r.MinFos).ToArray())
        Dim be = proc.CollectResults().svBEModelDataSource.svBESlopeDataSource
        Assert.Equal(2, be.UserEntities.OfType(Of SolrotorResult).Count())
        ' The merged Spencer factor of safety is the lowest child minimum, 1.7.
        Assert.Equal(1.7, be.FOSAnalysisMethod(Constant.METHOD_INDEX.Spencer)(0).mfos, 5)
        ' The contour range runs from 1.7 to 2.7, which is 2.2 + 0.5 from the second child's
        ' second trial. The -1 trial is left out as invalid.
        Assert.Equal({1.7F, 2.7F}, {CSng(be.FoSContourSetting.DataMinValue), CSng(be.FoSContourSetting.DataMaxValue)})
        ' the parent's solution keeps each child's valid slips
        proc.WriteSolution()
        Dim reader As New TrialSlipReader(parentSva)
        Assert.True(reader.Read())
        ' Each group's factors are joined at one decimal. The invalid -1 slip is gone, giving "1.7
        ' 2.2" and "2.2 2.7", and sorting makes the check independent of child order.
        Assert.Equal({"1.7 2.2", "2.2 2.7"}, reader.Groups3d.Select(Function(g) String.Join(" ", g.Item2.Select(Function(sl) sl.FactorOfSafety.ToString("0.0")))).OrderBy(Function(s) s).ToArray())

        ' and the CSV export lists every trial of a child
        Using exporter As New ResultExporter(parentSva, be.UserEntities.OfType(Of SolrotorResult)(), Constant.METHOD_INDEX.Spencer, ds)
            exporter.WriteAllTrials()
        End Using
        Using zip = System.IO.Compression.ZipFile.OpenRead(Path.Combine(dir, "exported_results.zip")),
              csv As New StreamReader(zip.GetEntry(Path.GetFileNameWithoutExtension(children(0)) & "-trials.csv").Open())
            ' The third CSV column holds the header "FOS" and then every trial, the invalid -1
            ' included. Trim first removes the trailing newline so splitting on LF leaves no empty
            ' last line.
            Assert.Equal({"FOS", "1.7", "2.2", "-1"}, csv.ReadToEnd().Trim().Split(CChar(vbLf)).Select(Function(l) l.Split(","c)(2)))
        End Using
    End Sub

    <Fact>
    Public Sub TwoDimensionalChild_IsTheVerticalSectionUnderItsPlane()
        Dim model = NewHillModel()
        Dim ds = model.svFEModelDataSource
        ' Switching to 2D before the transform makes the child a vertical section instead of a 3D
        ' slice.
        ds.SolrotorMode = SOLROTORModes.TwoDimensional
        ' A point at (20, 10, 15) with normal +y describes the vertical plane y = 10.
        Dim ent = NewSlipPlane(ds, New Plane3d(New Vector3d(20, 10, 15), New Vector3d(0, 1, 0)))
        ds.RebuildEntityLookupCache()

        Dim transformer As New TransformInPlace(model, ent.Key, 0, Path.Combine(Path.GetTempPath(), "solrotor2d-" & Guid.NewGuid().ToString("N")))
        ' The output folder has to exist before Transform runs.
        transformer.EnsureOutputPathExists()
        transformer.Transform()

        Assert.Equal(GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION, ds.SystemType)
        ' the hill cut at y = 10, in section coordinates (x, z)
        Dim outline As OneRegionPolygon = DirectCast(ds.RegionInfoList(0), OneRegion).PolygonList(0)
        ' Section x follows plan x and section y is elevation: the ground falls from 20 at x = 0
        ' to 10 at x = 40 above the base at 0.
        Assert.Equal("(0,20) (40,10) (40,0) (0,0)", String.Join(" ", Enumerable.Range(0, outline.nVertex).Select(Function(i) $"({outline.pVertex(i).X},{outline.pVertex(i).Y})")))
        ' the slope limits run from the crest 4 m uphill of the plane point to the toe 6 m downhill, on the ground at z = 15
        With ds.slpSlope2D.SlopeLimit
            ' Crest at 20 - 4 = 16 and toe at 20 + 6 = 26, both at the plane point's height of 15
            ' and not at the ground heights below them.
            Assert.Equal({16.0, 15.0, 26.0, 15.0}, {.PtLeftUpper.X, .PtLeftUpper.Y, .PtRightUpper.X, .PtRightUpper.Y})
        End With
        ' The higher ground (x = 0) is on the left of the section, so the slip runs left to right.
        Assert.Equal(Constant.SLOPE_DIRECTION.Left_To_Right, ds.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection)
    End Sub

    <Fact>
    Public Sub SlopeDirection_TheHigherSideOfThePlaneIsUpslope()
        ' The hill falls along +x; a plane facing +y has +x on its right, one facing -y on its left.
        Dim ds = NewHillModel().svFEModelDataSource
        Dim facingNorth = NewSlipPlane(ds, New Plane3d(New Vector3d(20, 10, 15), New Vector3d(0, 1, 0)))
        Dim facingSouth = NewSlipPlane(ds, New Plane3d(New Vector3d(20, 10, 15), New Vector3d(0, -1, 0)))
        ' The higher side decides the direction: on the left it gives Left_To_Right, on the right
        ' it gives Right_To_Left.
        Assert.Equal(Constant.SLOPE_DIRECTION.Left_To_Right, PlaneActions.DetectSlopeDirection(facingNorth, ds))
        Assert.Equal(Constant.SLOPE_DIRECTION.Right_To_Left, PlaneActions.DetectSlopeDirection(facingSouth, ds))
    End Sub

    <Fact>
    Public Sub AfterOne_TakesNoResultFromAMissingOrANonSolrotorSolution()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "solrotor-" & Guid.NewGuid().ToString("N"))).FullName
        Dim model = NewHillModel()
        Dim proc As New Processor(Path.Combine(dir, "hill.SVA"), model, True)
        ' No file exists at this path, so AfterOne reports Fail with a NaN minimum instead of
        ' throwing.
        Dim missing = proc.AfterOne(Path.Combine(dir, "1-0.sva"))
        Assert.Equal(ChildResultStatus.Fail, missing.Status)
        Assert.True(Single.IsNaN(missing.MinFos))

        ' a solved model that is no SOLROTOR child
        WriteSolution(NewHillModel(), Path.Combine(dir, "plain.sva"), 1.5F)
        Assert.Equal(ChildResultStatus.NotSolrotor, proc.AfterOne(Path.Combine(dir, "plain.sva")).Status)
        ' Neither the failed result nor the non-child result adds a SolrotorResult to the merged
        ' back end.
        Assert.Empty(proc.CollectResults().svBEModelDataSource.svBESlopeDataSource.UserEntities)
    End Sub

    <Fact>
    Public Sub ChildSolvedByTheSolverStandIn_ReadsBackAtOnce()
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "solrotor-" & Guid.NewGuid().ToString("N"))).FullName
        Dim parentSvm As String = Path.Combine(dir, "hill.svm")
        Dim model = NewHillModel()
        NewSlipPlane(model.svFEModelDataSource, New Plane3d(New Vector3d(20, 10, 15), New Vector3d(0, 1, 0)))
        model.Write(parentSvm)
        ' Single() requires exactly one exported child, one for the one plane; the call returns
        ' the path of that child's solution.
        Dim childSva As String = SlopeTests.RunSlopeSolver(SliceExporter.ExportChildren(parentSvm).Single())

        ' the child's solution keeps its SOLROTOR data in the back end; it found no slip, and is read on the first try
        Dim child As New LanroRenModel
        child.Read(childSva)
        Assert.NotNull(child.svBEModelDataSource.svBESlopeDataSource.SolrotorChildInfo)
        Assert.Equal(GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, child.svBEModelDataSource.svBESlopeDataSource.SystemType)
        ' The 10-second bound checks that a readable solution is taken on the first read without
        ' being retried or waited on.
        Dim watch = Stopwatch.StartNew()
        ' The child found no slip, so its status is Fail even though the file is read.
        Assert.Equal(ChildResultStatus.Fail, New Processor(Processor.GetSvaPathForModel(parentSvm), model, True).AfterOne(childSva).Status)
        Assert.InRange(watch.Elapsed.TotalSeconds, 0, 10)
    End Sub

    <Fact>
    Public Sub ResultExporter_TakesEachChildsOwnResultAndReadsItsSolution()
        ' children 11-0 (its plane 1000 m along x) and 1-0, solved by the solver stand-in; 11-0's solution is left out of its zip
        Dim parentSva As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "solrotor-" & Guid.NewGuid().ToString("N"))).FullName, "hill.SVA")
        Dim results As New List(Of SolrotorResult)
        For Each name In {"11-0", "1-0"}
            ' Each child folder sits under GetChildrenDir of the parent and is named after the
            ' child.
            Dim childSvm As String = Path.Combine(Directory.CreateDirectory(Path.Combine(SliceExporter.GetChildrenDir(parentSva).FullName, name)).FullName, name & ".svm")
            NewHillModel().Write(childSvm)
            Dim writer As New TrialSlipWriter(Path.ChangeExtension(childSvm, ".sva"))
            ' One 2D trial slip centred at x = 5; the exported CSV reports this x, shifted by the
            ' child's inverse transform.
            writer.Add(1, New List(Of Slope_DEF.OneSlipSurface) From {New Slope_DEF.OneSlipSurface With {.FactorOfSafety = 1.5F, .centerPoint = New SIMPLE_2D_POINT_D(5, 20)}})
            writer.Write()
            ' 1-0 is solved before zipping, so its zip holds the solution, while 11-0 is solved
            ' after zipping, so its solution exists only on disk. The exporter is expected to read
            ' each child's own solution either way.
            If name = "1-0" Then SlopeTests.RunSlopeSolver(childSvm)
            System.IO.Compression.ZipFile.CreateFromDirectory(Path.GetDirectoryName(childSvm), Path.GetDirectoryName(childSvm) & ".zip")
            If name = "11-0" Then SlopeTests.RunSlopeSolver(childSvm)
            results.Add(New SolrotorResult With {.SliceFileName = name, .InverseTransform = Matrix4d.Identity()})
        Next
        ' results(0) is 11-0, so its slip centre x of 5 is reported as 5 + 1000 = 1005, while 1-0
        ' keeps 5.
        results(0).InverseTransform.SetTranslation(New Vector3d(1000, 0, 0))

        Using exporter As New ResultExporter(parentSva, results, Constant.METHOD_INDEX.Spencer, NewHillModel().svFEModelDataSource)
            exporter.WriteAllTrials()
            exporter.ExportAllSolrotorCritMasses(0) ' both solutions are read; they found no slip, so no base is written
        End Using
        Using zip = System.IO.Compression.ZipFile.OpenRead(Path.Combine(Path.GetDirectoryName(parentSva), "exported_results.zip"))
            For Each name In {"11-0", "1-0"}
                Using csv As New StreamReader(zip.GetEntry(name & "-trials.csv").Open())
                    Assert.Equal(If(name = "1-0", "5", "1005"), csv.ReadToEnd().Split(CChar(vbLf))(1).Split(","c)(9))
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PolygonLimits2D_MainRotationIsTheUnrotatedPlane()
        ' 2D, three rotations (-6, 0, +6 degrees): the main one is the middle; the plane at the origin strikes along x
        Dim ent As New SlipPlane(1, New Plane3d(New Vector3d(0, 0, 0), New Vector3d(0, 1, 0))) With {.SlopeLimitMode = SlipPlane.SlopeLimitsModes.Polygon, .NumRotationAngles = 3}
        ' The first row holds the x values and the second the y values: a rectangle from x = -10
        ' to 30 and y = -1 to 1 around the plane point at the origin.
        ent.PolygonLimits = New Polygon2d(New Double(,) {{-10, 30, 30, -10}, {-1, -1, 1, 1}})
        ' Measured from the origin along the strike: 10 m to x = -10 on the left and 30 m to x =
        ' 30 on the right.
        Assert.Equal({10.0, 30.0}, {Math.Round(ent.LimitsForMainRotation.LeftWidth, 6), Math.Round(ent.LimitsForMainRotation.RightWidth, 6)})
        Assert.Equal(1.65, New EntryExit().EffectiveGap(ent, False), 6)
    End Sub

    <Fact>
    Public Sub CollectResults_AChildWithoutAValidSlipLeavesTheLowestValidFactorOfSafety()
        ' two children: the first solved with 1.7, the second found no valid slip and its back end keeps the default entry
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "solrotor-" & Guid.NewGuid().ToString("N"))).FullName
        Dim parentSvm As String = Path.Combine(dir, "hill.svm")
        Dim model = NewHillModel()
        ' Two planes along the contour x = 20, at y = 7 and y = 12, give two children.
        NewSlipPlane(model.svFEModelDataSource, New Plane3d(New Vector3d(20, 7, 15), New Vector3d(0, 1, 0)))
        NewSlipPlane(model.svFEModelDataSource, New Plane3d(New Vector3d(20, 12, 15), New Vector3d(0, 1, 0)))
        model.Write(parentSvm)
        Dim children = SliceExporter.ExportChildren(parentSvm)
        Dim proc As New Processor(Processor.GetSvaPathForModel(parentSvm), model, True)
        For Each childSvm In children
            Dim child As New LanroRenModel()
            child.Read(childSvm)
            Dim sva As String = Path.ChangeExtension(childSvm, ".sva")
            ' The first child is solved with 1.7. The second gets a back end with only its default
            ' Spencer entry and a single invalid trial.
            If childSvm = children(0) Then
                WriteSolution(child, sva, 1.7F)
            Else
                Dim be As New SYMENIA.EvneRa.BackEnd.SYMENIASlopeBackEndDataSource(Constant.TotalMethodNumber, GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION)
                SYMENIA.EvneRa.BackEnd.GeneralCode.CopyFEDataIntoBE(child.svFEModelDataSource, be)
                be.SolrotorChildInfo = child.svFEModelDataSource.SolrotorChildInfo
                child.svBEModelDataSource = New SYMENIA.SVSBEMesh.SYMENIAAcuMeshDataSource With {.svBESlopeDataSource = be}
                child.Write(sva)
                Dim writer As New TrialSlipWriter(sva)
                writer.Add(1, New List(Of Slope_DEF.OneSlipSurface_3D) From {New Slope_DEF.OneSlipSurface_3D With {
                    .FactorOfSafety = -1.0F, .ValidFOS = False, .MethodIndex = Constant.METHOD_INDEX.Spencer}})
                writer.Write()
            End If
            ' Every child is read before CollectResults merges them.
            proc.AfterOne(sva)
        Next
        Dim result = proc.CollectResults().svBEModelDataSource.svBESlopeDataSource.FOSAnalysisMethod(Constant.METHOD_INDEX.Spencer)(0)
        ' The default entry of the child without a valid slip does not replace the valid 1.7.
        Assert.Equal(1.7, result.mfos, 5)
    End Sub

    <Fact>
    Public Sub ExportCriticalOutlines_SkipsAResultWithNoValidSlipForTheMethod()
        ' the only valid slip of the critical result is by Bishop; the outlines are asked for by Spencer
        Dim parentSva As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "solrotor-" & Guid.NewGuid().ToString("N"))).FullName, "hill.SVA")
        Dim result As New SolrotorResult With {.SliceFileName = "1-0", .IsOverallCritical = True, .InverseTransform = Matrix4d.Identity()}
        ' The only valid slip is by Bishop, so nothing matches the Spencer request below.
        result.ValidSortedSlips.Add(New Slope_DEF.UnifiedSlipDescriptor With {.MethodIndex = Constant.METHOD_INDEX.Bishop, .Fos = 1.4F, .ValidFos = True, .Slip2d = New Slope_DEF.OneSlipSurface})
        Using exporter As New ResultExporter(parentSva, {result}, Constant.METHOD_INDEX.Spencer, NewHillModel().svFEModelDataSource)
            exporter.ExportCriticalOutlines(SYMENIA.EvneRa.BackEnd.SolrotorFilterModes.PerSlipPlane)
        End Using
        Using zip = System.IO.Compression.ZipFile.OpenRead(Path.Combine(Path.GetDirectoryName(parentSva), "exported_results.zip"))
            ' The archive is created but holds no entry, because the one critical result has no
            ' valid Spencer slip.
            Assert.Empty(zip.Entries)
        End Using
    End Sub

    <Fact>
    Public Sub ChangeWatcher_ReadsAChildFileAgainWhileItIsOnlyPartlyWritten()
        ' the child's model is half written when it is checked; the rest follows a moment later
        Dim parentSvm As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "solrotor-" & Guid.NewGuid().ToString("N"))).FullName, "hill.svm")
        Dim childSvm As String = Path.Combine(Directory.CreateDirectory(Path.Combine(SliceExporter.GetChildrenDir(parentSvm).FullName, "1-0")).FullName, "1-0.svm")
        Dim xml As String = "<SVSXMLModel><SYMENIA_Front_End_Model><SolrotorChildInfo><Dirty>true</Dirty></SolrotorChildInfo></SYMENIA_Front_End_Model></SVSXMLModel>"
        ' Only the first 50 characters are written, which is not yet well-formed XML.
        File.WriteAllText(childSvm, xml.Substring(0, 50))
        ' The full text replaces the partial file after 300 ms, while the watcher is still
        ' checking.
        Dim finish = Threading.Tasks.Task.Delay(300).ContinueWith(Sub(t) File.WriteAllText(childSvm, xml))
        Using watcher As New ExportedModelChangeWatcher(parentSvm)
            ' IsExportDirty is not public, so it is reached by reflection as a non-public instance
            ' method.
            Dim isExportDirty = GetType(ExportedModelChangeWatcher).GetMethod("IsExportDirty", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' True is expected only once the complete file with Dirty set to true is read, so the
            ' check must read the file again after the first partial attempt.
            Assert.True(CBool(isExportDirty.Invoke(watcher, New Object() {childSvm})))
        End Using
        ' Waiting lets the delayed write finish before the test ends.
        finish.Wait()
    End Sub
End Class
