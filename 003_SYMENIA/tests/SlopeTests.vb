Imports System.IO
Imports Xunit
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.S2D
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.SYMENIAInitialConditions
Imports SYMENIA.Model

''' <summary>
''' Tests of the slope program's file round trips, pre-run checks, result loading, conversions and
''' geometry helpers. Many start from the 20 x 10 bank of NewSlopeModel, and those that change the
''' global SoftwareID or the message hook put them back in Finally.
''' </summary>
Public Class SlopeTests

    <Fact>
    Public Sub TrialSlipFileWritesAndReadsBackTheSlips()
        Dim svaPath As String = Path.Combine(Path.GetTempPath(), "trials-" & Guid.NewGuid().ToString("N") & ".sva")
        Dim slips As New List(Of Slope_DEF.OneSlipSurface)
        For i As Integer = 0 To 2
            ' Slip i has factor 1.25 + i, radius 10.5 + i and centre x 3 + i, so slip 2 reads back
            ' as 3.25, 12.5 and 5.
            Dim s As New Slope_DEF.OneSlipSurface With {.ValidFOS = True, .blnCircle = True, .FactorOfSafety = 1.25F + i,
                .FOS_Lowest = 1.1F, .IterationIndex = i, .SlipRadius = 10.5 + i}
            s.centerPoint = New SIMPLE_2D_POINT_D(3.0 + i, 20.0)
            s.leftUp = New SIMPLE_2D_POINT_D(-1.0, 12.0)
            slips.Add(s)
        Next
        Dim writer As New TrialSlipWriter(svaPath)
        ' The three slips are stored as one group under the key 7, which comes back as the first
        ' item of the group's tuple.
        writer.Add(7, slips)
        writer.Write()

        Dim reader As New TrialSlipReader(svaPath)
        Assert.True(reader.Read())
        Assert.Single(reader.Groups2d)
        Assert.Equal(7, reader.Groups2d(0).Item1)
        Dim back As List(Of Slope_DEF.OneSlipSurface) = reader.Groups2d(0).Item2
        Assert.Equal(3, back.Count)
        Assert.Equal(3.25F, back(2).FactorOfSafety, 3)
        Assert.Equal(12.5, back(2).SlipRadius, 3)
        Assert.Equal(5.0, back(2).centerPoint.X, 3)
        Assert.Equal(2, back(2).IterationIndex)
    End Sub

    <Fact>
    Public Sub RandomFieldIsSeededAndKeepsTheMeanOfALogNormalProperty()
        ' the soil's probability arrays are sized for the slope program
        Dim software = SYMENIA.GlobalSettings.SoftwareID
        ' The program id is put back in Finally, so a failed assertion does not leave it changed
        ' for other tests.
        SYMENIA.GlobalSettings.SoftwareID = SYMENIA.GlobalSettings.SYMENIA_SOFTWARE.EVNERA
        Try
            Dim settings As New RFEM.RandomField_Settings With {.nGridX = 12, .nGridY = 12, .dx = 1, .dy = 1}
            Dim variability As New Slope_DEF.SPATIAL_VARIABILITY With {.Distance = 2.0}
            Dim soil As New SYMENIA.SVSFEModels.Materials.OneSoil(Guid.NewGuid()) With {.ProbStatData = New SYMENIA.SVSFEModels.GeneralDEF.PROB_STAT_DATA}
            ' Only property 0 is flagged, with a lognormal distribution of mean 30 and standard
            ' deviation 6.
            soil.ProbStatData.blnRandomFieldPropertyChecked(0) = True
            soil.ProbStatData.RandomFieldParameters(0) = New RFEM.RandomField_Parameters With {.method = RFEM.DISTRIBUTION_METHOD_RFEM.LogNormal, .mean = 30, .SDeviation = 6}
            Dim soils As New List(Of SYMENIA.SVSFEModels.Materials.OneSoil) From {soil}

            Assert.True(RFEM.HasValidFieldProperties(soils))
            ' The field covers 12 x 12 unit cells with correlation distance 2. The first argument,
            ' 500, is repeated unchanged in the second call.
            Assert.True(RFEM.Generate_Random_Fields(500, soils, variability, settings))
            Dim field1 = soil.ProbStatData.RandomFieldParameters(0).Parafld.Cast(Of Double).ToList()
            ' Lognormal values are positive, and the field's average must stay within 20 % of the
            ' mean 30.
            Assert.True(field1.All(Function(v) v > 0))
            Assert.InRange(field1.Average(), 24.0, 36.0)

            Assert.True(RFEM.Generate_Random_Fields(500, soils, variability, settings))
            ' The second call with the same arguments reproduces the first field value for value.
            Assert.Equal(field1, soil.ProbStatData.RandomFieldParameters(0).Parafld.Cast(Of Double).ToList())
        Finally
            SYMENIA.GlobalSettings.SoftwareID = software
        End Try
    End Sub

    ' A new 2D slope model as the program makes one (RenleLor.CreateNew2DEvneRaModel): one Mohr-Coulomb soil on a 20 x 10 bank.
    Private Shared Function NewSlopeModel() As LanroRenModel
        Dim processes As New ArrayList From {GlobalSettings.SYMENIA_SOFTWARE.EVNERA}
        Dim model As New LanroRenModel With {.ApplicationID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA, .viewTemplate = New SYMENIA.View.LanroRenTemplate,
            .svFEModelDataSource = New SYMENIAFrontEndModelSource With {.ArtWorks = New SYMENIA.SYMENIAArtWork.SYMENIAArtWorkSource}}
        Dim ds = model.svFEModelDataSource
        ds.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
        ds.ModelID = "Bank"
        ds.ModelProcessDetailsList = processes
        ' The same process list feeds both the model and its settings.
        ds.GlobalModelSettings = New SVSFEModelSettings(processes)
        ds.slpSlope2D = New SYMENIA.SVSFEModels.EvneRa.S2D.Model.Slope2D()
        ds.GlobalModelSettings.SlopeAnalysisSettings = New AnalysisSettings With {.SlipSurfaceDirection = Constant.SLOPE_DIRECTION.Left_To_Right}
        ' GetUniqueIndexID gives the soil an index, which the region then refers to.
        Dim soil As New OneSoil(ds) With {.SoilIndex = ds.GetUniqueIndexID(), .SoilName = "Sand", .aSlopeSoil = New Slope_Soil}
        soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
        soil.SoilSettings_General.UnitWeight = 19.0
        soil.aSlopeSoil.MaterialStrength.MorhCoulomb.c = 4.0
        soil.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai = 32.0
        ds.SoilInfoList.Add(soil)
        Dim region As New OneRegion With {.RegionName = "Bank", .RegionSoilIndex = soil.SoilIndex}
        Dim outline As New OneRegionPolygon(ds)
        For Each xy In {(0.0, 0.0), (20.0, 0.0), (20.0, 10.0), (0.0, 10.0)}
            outline.AppendPoint(ds, xy.Item1, xy.Item2)
        Next
        region.PolygonList.Add(outline)
        ds.RegionInfoList.Add(region)
        Dim water As New OneFeature(ds, GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE)
        ' The array's first row holds x and its second row y, giving a level line at y = 4 from x
        ' 0 to 20 across the bank.
        water.AddOnePolyline(model, 2, New Double(,) {{0.0, 20.0}, {4.0, 4.0}})
        ds.WaterTable2DInfoList = New ArrayList From {water}
        Return model
    End Function

    ' A results .dat over the bank (x 0..20, y 0..10, four triangles) with one value column computed from (x, y).
    Private Shared Function WriteDat(name As String, variable As String, value As Func(Of Double, Double, Double)) As String
        Dim file As String = Path.Combine(Path.GetTempPath(), "slope-" & Guid.NewGuid().ToString("N") & "-" & name)
        Dim lines As New List(Of String) From {"TITLE = ""bank""", "VARIABLES = ""x"" ""y"" """ & variable & """",
            "ZONE T=""Region 1"", N=6, E=4, ZONETYPE=FETRIANGLE, DATAPACKING=POINT"}
        ' Six nodes at the corners and midpoints of the bottom and top edges; the triangle rows
        ' after them are one-based.
        For Each xy In {(0.0, 0.0), (10.0, 0.0), (20.0, 0.0), (0.0, 10.0), (10.0, 10.0), (20.0, 10.0)}
            ' The invariant culture keeps the decimal point independent of the machine's locale.
            lines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1} {2}", xy.Item1, xy.Item2, value(xy.Item1, xy.Item2)))
        Next
        lines.AddRange({"1 2 5", "1 5 4", "2 3 6", "2 6 5"})
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    <Fact>
    Public Sub ChecksBeforeRunning_PassAGoodModelAndNameAMissingProbabilityInput()
        Dim messages As New List(Of String)
        ' The hook collects messages instead of showing them, and it is cleared in Finally.
        SlopeUtils.ShowErrorMessage = Sub(msg, title, buttons, icon) messages.Add(msg)
        Try
            Dim model = NewSlopeModel()
            ' The plain bank model passes the checks without a message.
            Assert.True(SlopeUtils.Checks_Before_Running(model))
            Assert.Empty(messages)

            With model.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings
                .ProbabilityAndSensitivitySettings = New Slope_DEF.ProbabilityANDSensitivitySettings
                ' Choosing probability with an empty parameter set makes the check fail with
                ' exactly one message.
                .StatisticAnalysisMethod = Constant.STATISTIC_METHOD.Probability
            End With
            Assert.False(SlopeUtils.Checks_Before_Running(model))
            Assert.Equal({"Probability has been selected, but no probability parameters are specified!"}, messages)
        Finally
            SlopeUtils.ShowErrorMessage = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub PorePressureDat_GivesTheWaterTableWherePressureIsZero()
        ' uw = 9.81 (4 - y): the water table lies at y = 4 across the bank.
        Dim model = NewSlopeModel()
        Dim ds = model.svFEModelDataSource
        Dim ic As INITIAL_CONDITIONS = ds.InitialCondition(IC_VARIABLE_TYPE.EvneRa_PWP)
        ic.ICType = INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE
        ' 9.81 (4 − y) is 39.24 at the base and −58.86 at the top, and crosses zero at y = 4.
        ic.ICAbsolutePath = WriteDat("pwp.dat", "uw", Function(x, y) 9.81 * (4 - y))
        Dim msgGiven As Boolean = False

        Assert.True(SlopeUtils.LoadPWPFile_DAT_ForEVNERA(ds, model.viewTemplate, ic, True, msgGiven))
        Dim line As List(Of Double) = ds.slpSlope2D.InterWTLineSegments
        Assert.NotEmpty(line)
        ' InterWTLineSegments holds x, y pairs: odd indices are y values, all 4, and even indices
        ' are x values, spanning 0 to 20.
        For i As Integer = 1 To line.Count - 1 Step 2
            Assert.Equal(4.0, line(i), 6)
        Next
        Assert.Equal(0.0, line.Where(Function(v, i) i Mod 2 = 0).Min(), 6)
        Assert.Equal(20.0, line.Where(Function(v, i) i Mod 2 = 0).Max(), 6)
    End Sub

    <Fact>
    Public Sub StressDat_LoadsALookupThatInterpolatesTheStress()
        ' sy = -19 (10 - y) + x: at (5, 5) that is -90.
        Dim model = NewSlopeModel()
        Dim ds = model.svFEModelDataSource
        Dim ic As INITIAL_CONDITIONS = ds.InitialCondition(IC_VARIABLE_TYPE.EvneRa_Stress)
        ic.ICType = INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE
        ' The stress is linear in x and y, so interpolation inside any triangle returns it
        ' exactly: at (5, 5), −19 × 5 + 5 = −90.
        ic.ICAbsolutePath = WriteDat("stress.dat", "sy", Function(x, y) -19 * (10 - y) + x)
        Dim msgGiven As Boolean = False

        Assert.True(SlopeUtils.LoadStressFile_DAT_ForEVNERA(ds, model.viewTemplate, ic, True, msgGiven))
        Dim stress As Slope_DEF.DATFILESTRUCTURE = ds.slpSlope2D.DATFileStructure_Stress
        Assert.Single(stress.AllStatesList)
        Dim sy As Double
        ' indexSy selects the lookup of the sy column in the only state.
        Assert.True(SlopeUtils.Get_NodeValueFromDAT_2D(ic, stress.AllStatesList(0).VariableLookupCache2D(stress.indexSy), 5, 5, sy))
        Assert.Equal(-90.0, sy, 6)
    End Sub

    <Fact>
    Public Sub FosMap_ExportsAPngWithTheLowestFactorInPurpleAndNoSolutionTransparent()
        ' A 4 x 4 map: row 0 (bottom) holds the lowest factor 1.2 at column 1, the cell beside it has no solution.
        Dim map As New SYMENIA.SVSFEModels.EvneRa.S3D.FosMapSurface With {.Width = 4, .Height = 4, .ContourSettings = New SYMENIA.SYMENIAEntities.GeometryNodeContourSettings}
        ' Values run row by row from the bottom: index 1 is row 0, column 1, and index 2 is the
        ' cell beside it, where 0 marks no solution.
        map.FosMapValues = Enumerable.Repeat(2.0F, 16).ToArray()
        map.FosMapValues(1) = 1.2F
        map.FosMapValues(2) = 0.0F
        Dim png As String = Path.Combine(Path.GetTempPath(), "fos-" & Guid.NewGuid().ToString("N") & ".png")

        ' PNG rows run top down, so map row 0 becomes pixel row 3.
        Assert.Equal(4, map.SaveColoredAsPngFile(png).Width)
        Using bm As New Drawing.Bitmap(png)
            ' The lowest factor is purple at (1, 3), the cell without a solution is transparent at
            ' (2, 3), and the top-left cell at (0, 0), with factor 2, is opaque and not purple.
            Assert.Equal(Drawing.Color.Purple.ToArgb(), bm.GetPixel(1, 3).ToArgb())
            Assert.Equal(0, bm.GetPixel(2, 3).A)
            Assert.Equal(255, bm.GetPixel(0, 0).A)
            Assert.NotEqual(Drawing.Color.Purple.ToArgb(), bm.GetPixel(0, 0).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub CopyFEData_PutsTheModelSettingsIntoTheBackEnd()
        Dim model = NewSlopeModel()
        Dim ds = model.svFEModelDataSource
        With ds.GlobalModelSettings.SlopeAnalysisSettings
            .blnAnalysisMethodSelected(Constant.METHOD_INDEX.Bishop) = True ' beside Spencer, selected by default
            .SlipSurfaceDirection = Constant.SLOPE_DIRECTION.Right_To_Left
        End With
        ' With pore pressure taken from water surfaces, the bank's water table is expected in the
        ' back end.
        ds.InitialCondition(IC_VARIABLE_TYPE.EvneRa_PWP).ICType = INITIAL_CONDITION_TYPES.WATER_SURFACES
        Dim be As New SYMENIA.EvneRa.BackEnd.SYMENIASlopeBackEndDataSource

        SYMENIA.EvneRa.BackEnd.GeneralCode.CopyFEDataIntoBE(ds, be)

        Assert.Equal("Bank", be.modelID)
        Assert.Equal(Constant.SLOPE_DIRECTION.Right_To_Left, be.SlopeDirection)
        ' The selected methods are listed with Bishop before Spencer.
        Assert.Equal("Bishop,Spencer", String.Join(",", be.methodIndexList.ToArray()))
        ' The back end keeps one entry per analysis method, selected or not.
        Assert.Equal(Constant.TotalMethodNumber, be.FOSAnalysisMethod.Count)
        ' The soil list is handed over by reference.
        Assert.Same(ds.SoilInfoList, be.SoilInfoList)
        Assert.Equal("m", be.unitLength)
        ' The water table is copied, not shared.
        Assert.Single(be.WaterTableLineList)
        Assert.NotSame(ds.WaterTable2DInfoList(0), be.WaterTableLineList(0))
    End Sub

    ' Runs the slope solver (its stand-in) on a saved model as the program does and returns the .sva it wrote beside it.
    ' The program looks for its solver beside Application.ExecutablePath, here the test host: the stand-in goes there.
    Friend Shared Function RunSlopeSolver(svm As String) As String
        ' The copy overwrites any copy left by an earlier run.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PLAXISLESlopeStability.exe"),
                  Path.Combine(Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), "PLAXISLESlopeStability.exe"), True)
        ' The config is created only when none exists, so an earlier one is reused.
        If GlobalSettings.SYMENIA_Config Is Nothing Then GlobalSettings.SYMENIA_Config = New SYMENIA.SYMENIABaseClass.SYMENIAGlobalConfig
        Dim sva As String = Path.ChangeExtension(svm, ".sva")
        Dim runTime As Double
        Assert.Equal(SYMENIA.SYMENIAUtilities.EvneRaSolver.EXIT_CODE.SUCCESS,
                     SYMENIA.SYMENIAUtilities.EvneRaSolver.ExecuteEvneRaSolver(svm, sva, SYMENIA.SYMENIAUtilities.EvneRaSolver.ENTER_CODE.AUTO_EXIT, Nothing, runTime))
        Return sva
    End Function

    <Fact>
    Public Sub SolverStandInRun_ReadsBackWithASlopeBackEndThatFoundNoSlip()
        Dim svm As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "SlopeTests_" & Guid.NewGuid().ToString("N"))).FullName, "bank.svm")
        NewSlopeModel().Write(svm)

        Dim result As New LanroRenModel
        ' The .sva is itself a model file, and reading it brings back both the front end and the
        ' slope back end.
        result.Read(RunSlopeSolver(svm))

        Assert.Equal("Bank", result.svFEModelDataSource.ModelID)
        Assert.True(result.svBEModelDataSource.SlopeBackEnd)
        Dim be = result.svBEModelDataSource.svBESlopeDataSource
        Assert.Equal(Constant.TotalMethodNumber, be.FOSAnalysisMethod.Count)
        ' Each method's list holds a single result, and none of them has a valid factor of safety.
        Assert.All(be.FOSAnalysisMethod, Sub(m) Assert.False(m.Single().ValidFoS))
    End Sub

    <Fact>
    Public Sub Grid3D_ForceMethodCentreGivesTheSmallestFactorLikeTheMomentTwin()
        Dim grid As New Slope_DEF.FoS_Grid_3D
        ' One grid centre with three tangent planes (DivNum 3). Plane i gets factor fs(i) from
        ' both force and moment, and slip surface i.
        grid.Initialize_FoS_Grid(New Slope_DEF.Grid_3D With {.PointNumX = 1, .PointNumY = 1, .PointNumZ = 1}, New Slope_DEF.TanPlane With {.DivNum = 3})
        Dim fs() As Double = {1.2, 1.5, 2.0}
        For i As Integer = 0 To 2
            grid.FoS_F(0, 0, 0, i) = fs(i)
            grid.FoS_M(0, 0, 0, i) = fs(i)
            grid.SlipSurfaceIndex(0, 0, 0, i) = i
        Next
        Dim be As New SYMENIA.EvneRa.BackEnd.SYMENIASlopeBackEndDataSource
        Dim r As Slope_DEF.FoS_Rmin
        For Each m In {Constant.METHOD_INDEX.Janbu, Constant.METHOD_INDEX.Bishop}
            ' With the fourth argument False, the smallest factor, 1.2, and its surface 0 come
            ' back, both for the force method Janbu and for the moment method Bishop.
            Assert.True(be.Get_CenterGridMinFoS_3D(grid, m, False, 0, 0, 0, r, False))
            Assert.Equal(1.2, r.bjs, 6)
            Assert.Equal(0, r.SlipSurfaceIndex)
            ' With True, the same call gives the largest factor, 2.0, at surface 2.
            be.Get_CenterGridMinFoS_3D(grid, m, True, 0, 0, 0, r, False)
            Assert.Equal(2.0, r.bjs, 6)
            Assert.Equal(2, r.SlipSurfaceIndex)
        Next
    End Sub

    <Fact>
    Public Sub Slip3D_ModeOneWithAWedgeEnablesTheGeneralSurfaceOfItsGroup()
        ' 1 wedge, 2 general surfaces, no beddings: group 1 is the wedge, groups 2 and 3 the surfaces 0 and 1.
        For Each g In {2, 3}
            Dim slip As New Slope_DEF.OneSlipSurface_3D With {.SubIndex = g}
            ' The counts passed are 0 beddings, 1 wedge and 2 general surfaces, in combinatorial
            ' mode One.
            slip.SetEnabledFlags(0, 1, 2, AnalysisSettings.CombinatorialSlipModes.One)
            Assert.Equal(g = 2, slip.EnabledWeakSurfs(0))
            Assert.Equal(g = 3, slip.EnabledWeakSurfs(1))
            ' The wedge itself stays off in both groups.
            Assert.False(slip.EnabledWedges(0))
        Next
    End Sub

    <Fact>
    Public Sub DiscretePointWaterTable_LeftToRightFindsBothEndsOnTheGround()
        ' Ground edge (0,10)-(20,0); two mesh triangles contour at level 0 to (2,1)-(6,6)-(12,4).
        Dim model = NewSlopeModel()
        Dim ds = model.svFEModelDataSource
        Dim ic As INITIAL_CONDITIONS = ds.InitialCondition(IC_VARIABLE_TYPE.EvneRa_PWP)
        ic.ICType = INITIAL_CONDITION_TYPES.DISCRETE_POINTS
        ic.ICVariable = IC_VARIABLE.PWP
        ' A single ground edge from (0, 10) to (20, 0), named as ground by the number 1 in
        ' GroundSurfaceEdgeList.
        ds.EdgeList = New List(Of GeneralDEF.Edge) From {New GeneralDEF.Edge With {.Point1 = New SIMPLE_2D_POINT_D(0, 10), .Point2 = New SIMPLE_2D_POINT_D(20, 0)}}
        ds.GroundSurfaceEdgeList = New List(Of Integer) From {1}
        ' MeshCoordinates rows are the x and y of two triangles, (2,1) (6,6) (2,6) and (6,6)
        ' (12,4) (12,6), each with values 0, 0, 1, so the zero level runs along
        ' (2,1)-(6,6)-(12,4).
        ds.slpSlope2D.DiscretePoints = New Slope_DEF.DiscretePoints With {.nVertex = 3,
            .pVertex = {New SIMPLE_3D_POINT_D(2, 1, 0), New SIMPLE_3D_POINT_D(6, 6, 0), New SIMPLE_3D_POINT_D(12, 4, 1)},
            .MeshCoordinates = New Polygon2d(New Double(,) {{2, 6, 2, 6, 12, 12}, {1, 6, 6, 6, 4, 6}}),
            .MeshPointValues = New List(Of Double) From {0, 0, 1, 0, 0, 1}}

        SlopeUtils.Check_PWP(ds, model.viewTemplate)
        ' Start (2,1) and end (12,4), each drawn out level to the model side.
        Dim line As List(Of Double) = ds.slpSlope2D.InterWTLineSegments
        ' The line begins at (0, 1) on the model's left side, level with the start (2, 1).
        Assert.Equal({0.0, 1.0, 2.0, 1.0}, line.Take(4))
        ' The line ends level with (12, 4) at the right side, x = 20.
        Assert.Equal({12.0, 4.0, 20.0, 4.0}, line.Skip(line.Count - 4))
    End Sub

    <Fact>
    Public Sub ResultSummary3D_TangentPlaneIsTheLowestPointAndProjectedAreaIsSquared()
        Dim ds = NewSlopeModel().svFEModelDataSource
        ds.slpSlope3D = New SYMENIA.SVSFEModels.EvneRa.S3D.Model.Slope3D()
        ' The ellipsoid's centre height z0 is 100 and its vertical semi-axis rz is 5, so its
        ' lowest point is 100 − 5 = 95.
        Dim mass As New SYMENIA.SVSFEModels.EvneRa.S3D.Model.SlidingMass3D With {.MFFoS = New Slope_DEF.MF_FoS With {.ValidFoS = True},
            .AxisPoint = New SIMPLE_3D_POINT_D(0, 0, 100), .Ellipzoid = New Slope_DEF.Ellipsoid With {.z0 = 100, .rx = 10, .ry = 15, .rz = 5}}
        Dim be As New SYMENIA.EvneRa.BackEnd.SYMENIASlopeBackEndDataSource With {.unitLength = "m"}
        Dim items, values, units As List(Of String)

        ' The three lists are filled in step, so an item's value and unit sit at the item's index.
        SYMENIA.EvneRa.BackEnd.GeneralCode.GetResultSummary(ds, be, Nothing, mass, items, values, units)

        ' The value is formatted to three decimals with a leading space.
        Assert.Equal(" 95.000", values(items.IndexOf("Tangent Plane Elevation")))
        ' The area unit is the length unit m squared.
        Assert.Equal("m^2", units(items.IndexOf("Projected Failure Surface Area")))
    End Sub

    <Fact>
    Public Sub SarmaNonVerticalSlice_LeftShearArrowSitsWhereTheLeftNormalArrowEnds()
        ' slice 0..6 with vertical sides 0..10: the arrows stand a fifteenth of the width off the side
        Dim slice As New SYMENIA.SVSFEModels.EvneRa.S2D.Model.Slice2D With {.topleftGroundY = 10,
            .Sarma_Slice = New SYMENIA.SVSFEModels.EvneRa.S2D.Model.NV_Slice With {.topRightXi_1 = 6, .bottomRightXi_1 = 6}}
        Dim normal, shear As Slope_DEF.LINE_2D
        ' 6 / 15 = 0.4, so with the left side at x = 0 both arrows end at x = −0.4.
        SYMENIA.EvneRa.BackEnd.GeneralCode.GetSliceLeftNormalLine(slice, Constant.SLOPE_DIRECTION.Left_To_Right, normal)
        SYMENIA.EvneRa.BackEnd.GeneralCode.GetSliceLeftShearLine(slice, Constant.SLOPE_DIRECTION.Left_To_Right, shear)
        Assert.Equal(-0.4, normal.pe.X, 6)
        Assert.Equal(-0.4, shear.pe.X, 6)
    End Sub

    <Fact>
    Public Sub TensionCrack_KeepsACrossingOfTheGroundOnAnAxis()
        ' the bank lies under the ground at y = 0; the crack line (5,2)-(5,-3) enters it at (5,0)
        Dim ds = NewSlopeModel().svFEModelDataSource
        Dim outline As New OneRegionPolygon(ds)
        For Each xy In {(0.0, -10.0), (20.0, -10.0), (20.0, 0.0), (0.0, 0.0)}
            outline.AppendPoint(ds, xy.Item1, xy.Item2)
        Next
        ' The bank's outline is replaced so that the region lies wholly below y = 0.
        DirectCast(ds.RegionInfoList(0), OneRegion).PolygonList(0) = outline
        ds.EdgeList = New List(Of GeneralDEF.Edge) From {New GeneralDEF.Edge With {.Point1 = New SIMPLE_2D_POINT_D(0, 0), .Point2 = New SIMPLE_2D_POINT_D(20, 0)}}
        ds.GroundSurfaceEdgeList = New List(Of Integer) From {1}
        Dim crack As New Slope_DEF.TensionCrack
        ' The crack line is (5, 2)-(5, −3). Its part above the ground is cut off where it crosses
        ' y = 0.
        crack.AddOneLine(ds, 2, New Double(,) {{5, 5}, {2, -3}}, 0)
        Assert.Equal("(5,0) (5,-3)", String.Join(" ", crack.pVertex.Select(Function(p) $"({p.X},{p.Y})")))
    End Sub

    <Fact>
    Public Sub TotalSelectedMethods_CountsSafeAndSarmaNonVertical()
        Dim settings As New AnalysisSettings ' Spencer is selected by default
        ' With Spencer on by default, SAFE brings the count to 2 and Sarma non-vertical to 3.
        settings.blnAnalysisMethodSelected(Constant.METHOD_INDEX.SAFE) = True
        Assert.Equal(2, settings.TotalSelectedMethods())
        settings.blnAnalysisMethodSelected(Constant.METHOD_INDEX.Sarma_NV) = True
        Assert.Equal(3, settings.TotalSelectedMethods())
    End Sub

    <Fact>
    Public Sub BartonBandisDefault_GivesTheSameStrengthInEitherUnitSystem()
        ' 100 kPa is 2088.54 psf; the default joint gives 100 tan(60) = 173.2 kPa
        For Each u In {(GeneralDEF.UNIT_TYPE.METRIC, 1.0), (GeneralDEF.UNIT_TYPE.IMPERIAL, 20.8854)}
            Dim soil As New OneSoil(Guid.NewGuid()) With {.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Barton_Bandis, .aSlopeSoil = New Slope_Soil}
            MaterialStrength.InitializeMaterial(soil, u.Item1)
            Assert.Equal(173.2, MaterialStrengthHelper.BartinBandisFormula(soil.aSlopeSoil.MaterialStrength.BartonBandis, 100 * u.Item2) / u.Item2, 1)
        Next
    End Sub

    <Fact>
    Public Sub PowerCurve1_TakesRuAsARandomVariableLikePowerCurve2()
        Dim software = SYMENIA.GlobalSettings.SoftwareID
        SYMENIA.GlobalSettings.SoftwareID = SYMENIA.GlobalSettings.SYMENIA_SOFTWARE.EVNERA
        Try
            Dim soil As New OneSoil(Guid.NewGuid()) With {.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_1, .ProbStatData = New GeneralDEF.PROB_STAT_DATA}
            ' Ru must be accepted as a random variable for Power Curve 1.
            Assert.True(Constant.Valid_Random_Variables(soil, Constant.PROBABILITY_INDEX.Ru, 1))
        Finally
            SYMENIA.GlobalSettings.SoftwareID = software
        End Try
    End Sub

    <Fact>
    Public Sub NodeValueFromDat3D_JustOutsideTheMeshRetriesAtTheWideTolerance()
        ' one tetrahedron with value x; the model box is 10 wide, so the wide tolerance is 0.1
        Dim ds = NewSlopeModel().svFEModelDataSource
        ' The wide tolerance is derived from this box. The query point at z −0.05 lies 0.05
        ' outside the mesh, inside 0.1.
        ds.BoundingBox = New BoundingBox3d(0, 10, 0, 10, 0, 10)
        Using cache As New CytaDex.TetrahedronLerpCache(0, 10, 0, 10, 0, 10)
            cache.AddTetrahedron(0, 0, 0, 0, 10, 0, 0, 10, 0, 10, 0, 0, 0, 0, 10, 0, 1)
            Dim value As Double
            Assert.True(SlopeUtils.Get_NodeValueFromDAT_3D(ds, ds.InitialCondition(IC_VARIABLE_TYPE.EvneRa_PWP), cache, 3, 3, -0.05, value))
            ' The retry finds the point and returns the value interpolated at x = 3.
            Assert.Equal(3.0, value, 6)
        End Using
    End Sub

    <Fact>
    Public Sub CircleAngleOfAPointStraightBelowTheCentreIsThreeQuartersOfATurn()
        Dim left, right As Double
        ' The centre is (0, 10): (0, 5) lies straight below it, and (5, 10) level to its right.
        Circle.CalculateCircleLineIntersectedAngles(0, 10, New SIMPLE_2D_POINT_D(0, 5), New SIMPLE_2D_POINT_D(5, 10), left, right)
        ' The angles come back in radians rounded to two decimals: 3π/2 ≈ 4.712 reads 4.71, and
        ' the point to the right reads 2π ≈ 6.283 as 6.28 rather than 0.
        Assert.Equal(4.71, left, 6)
        Assert.Equal(6.28, right, 6)
    End Sub

    <Fact>
    Public Sub DiscretePointGridLargerThanTheDefaultLoadsItsSavedValues()
        ' 40 × 2 × 2 = 160 values, with z running fastest, so cell (i, j, k) holds i × 4 + j × 2 +
        ' k.
        Dim dp As New Slope_DEF.DiscretePoints With {.gridX = 40, .gridY = 2, .gridZ = 2}
        Dim values(40 * 2 * 2 - 1) As Double
        For i As Integer = 0 To values.Length - 1
            values(i) = i
        Next
        dp.XMLGridPointValues3D = New Points1(values, True)
        ' Cell (35, 1, 1) holds 35 × 4 + 2 + 1 = 143.
        Assert.Equal(35 * 4 + 1 * 2 + 1, dp.gridPointValues_3D(35, 1, 1))
        dp.XMLOldGridPointValues3D = values
        ' Loaded through the old flat array, the same layout gives (39, 1, 1) = 159, the last
        ' value.
        Assert.Equal(39 * 4 + 3, dp.gridPointValues_3D(39, 1, 1))
    End Sub

    <Fact>
    Public Sub MohrCircle_StartsOnTheAxisWithoutANaNPoint()
        ' centre 0.8, radius 0.3: in doubles the first x, 0.5, lies a hair more than 0.3 from the centre
        Dim xs As New List(Of Double), ys As New List(Of Double)
        ShearHelper.Digi_Mohr(0.8, 0.3, 100, xs, ys)
        ' The first point lies on the axis at y = 0.
        Assert.Equal(0.0, ys(0), 6)
        Assert.DoesNotContain(ys, Function(y) Double.IsNaN(y))
    End Sub

    <Fact>
    Public Sub ShearStrengthTakenFromAnotherSoil_LeavesLaterCurvesOnTheDefaultStressRange()
        Dim imported As New OneSoil(Guid.NewGuid()) With {.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb, .aSlopeSoil = New Slope_Soil}
        MaterialStrength.InitializeMaterial(imported, GeneralDEF.UNIT_TYPE.METRIC)
        Dim current As New OneSoil(Guid.NewGuid()) With {.aSlopeSoil = New Slope_Soil}
        MaterialStrengthHelper.ConverShearStrengthFromOtherSoil(current, imported, MaterialStrengthHelper.ALM_TYPE.BEDDING2)
        ' 300 steps from 0.00001 to 10000 kPa: the last normal stress is about 9966.7
        Dim shear As New List(Of Double), normal As New List(Of Double)
        ' The imported soil is digitised after the conversion, which shows that the conversion
        ' left its stress range alone.
        MaterialStrengthHelper.Digi_MC_Shear(imported.aSlopeSoil.MaterialStrength.MorhCoulomb, shear, normal)
        Assert.Equal(9966.7, normal.Last(), 1)
    End Sub

    <Fact>
    Public Sub KulhawyContours_OneStateAndOneVariable_KeepTheirDefaultRangeThroughSaveAndLoad()
        Dim settings As New KulhawyContourSettings()
        ' One variable, sy, and one empty state.
        settings.Initialize(GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION, {"sy"}, New List(Of SYMENIA.SVSBEMesh.OneState) From {New SYMENIA.SVSBEMesh.OneState()}, DateTime.Now)
        Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(KulhawyContourSettings))
        Dim text As New StringWriter()
        serializer.Serialize(text, settings)
        ' The settings make a full XML round trip before the range is read.
        Dim loaded = DirectCast(serializer.Deserialize(New StringReader(text.ToString())), KulhawyContourSettings)
        loaded.VariableIndex = 0
        ' an empty state gives the default range 1 to 0
        Assert.Equal({1.0, 0.0}, loaded.GetDefaultMaxMin)
    End Sub

    <Fact>
    Public Sub SupportNormalToTheTopOfACircularRegion_EndsStraightBelowItsStart()
        ' a circle of radius 5 about (50,0): the support (50,3)-(50,8) leaves it at the top, where the boundary is level
        Dim ds = NewSlopeModel().svFEModelDataSource
        Dim lens As New OneRegion With {.RegionName = "Lens"}
        ' Circle of radius 5 about (50, 0), whose top is (50, 5).
        lens.CircleList.Add(New OneRegionCircle With {.radius = 5, .point0 = New OneRegionPoint With {.X = 50, .Y = 0}})
        ds.RegionInfoList.Add(lens)
        Dim xs, ys, xe, ye, bAngle As Double
        Dim regionIndex As Integer
        Reinforcement.GetReinforcementSingleLineEndPoints(ds, True, Constant.LOAD_ORIENTATION.Normal_to_Boundary, 0,
            New SIMPLE_2D_POINT_D(50, 3), New SIMPLE_2D_POINT_D(50, 8), xs, ys, xe, ye, bAngle, regionIndex)
        ' the part inside is 2 long, so the end lies 2 below the start
        Assert.Equal(50.0, xe, 6)
        Assert.Equal(1.0, ye, 6)
    End Sub

    <Fact>
    Public Sub ProbabilityCount_OfTheSlopeProgramIsItsOwnWhileAnotherProgramIsActive()
        ' A Slide import sizes the soil's slope arrays by this count, whichever program is active.
        Dim software = SYMENIA.GlobalSettings.SoftwareID
        SYMENIA.GlobalSettings.SoftwareID = SYMENIA.GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
        Try
            Dim data As New GeneralDEF.PROB_STAT_DATA
            ' The count equals the number of PROBABILITY_INDEX values.
            Assert.Equal([Enum].GetValues(GetType(Constant.PROBABILITY_INDEX)).Length, data.TotalNumberProbability(SYMENIA.GlobalSettings.SYMENIA_SOFTWARE.EVNERA))
        Finally
            SYMENIA.GlobalSettings.SoftwareID = software
        End Try
    End Sub

    <Fact>
    Public Sub WaterTableDrawnRightToLeftIsExtendedToBothSidesOfTheBank()
        Dim model = NewSlopeModel()
        Dim ds = model.svFEModelDataSource
        Dim water As New OneFeature(ds, GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE)
        ' A level line at y = 4 from x 15 to x 5, drawn right to left.
        water.AddOnePolyline(model, 2, New Double(,) {{15.0, 5.0}, {4.0, 4.0}})
        ' Rebuilding extends both ends to the bank sides at x 20 and x 0, and only the first
        ' nVertex entries are compared.
        water.RebuildWaterTablePolyline(ds)
        ' The bank runs from x 0 to 20; the line keeps its right-to-left order.
        Assert.Equal({20.0, 15.0, 5.0, 0.0}, water.Polyline.pVertex.Take(water.Polyline.nVertex).Select(Function(p) p.X))
    End Sub

    <Fact>
    Public Sub MovingWedgeCuts_LeaveTheFixedWedgeTracesOfTheSection()
        Dim ds = NewSlopeModel().svFEModelDataSource
        ds.slpSlope3D = New SYMENIA.SVSFEModels.EvneRa.S3D.Model.Slope3D With {.Moving_WedgeList = New List(Of Slope_DEF.Moving_Wedge) From {
            New Slope_DEF.Moving_Wedge With {.Dip = 30, .DipDir = 90, .minX = 0, .minY = 0, .minZ = 5, .maxX = 20, .maxY = 10, .maxZ = 8}}}
        ' Two fixed traces, the first marked as set and ending at x 12.
        Dim section As New SVDataSource3DTo2D With {.WedgesCutting_LineSegment_Fixed = New Slope_DEF.LINE_2D(1) {}}
        section.WedgesCutting_LineSegment_Fixed(0).blnSet = True
        section.WedgesCutting_LineSegment_Fixed(0).pe.X = 12.0
        Dim fixedTraces = section.WedgesCutting_LineSegment_Fixed

        SYMENIA.SVSFEModels.EvneRa.S3D.Geometry.CutWedges_Moving(ds, section)
        ' The fixed array stays the same instance and keeps its set trace, and the moving traces
        ' come out with two entries.
        Assert.Same(fixedTraces, section.WedgesCutting_LineSegment_Fixed)
        Assert.True(section.WedgesCutting_LineSegment_Fixed(0).blnSet)
        Assert.Equal(2, section.WedgesCutting_LineSegment_Moving.Length)
    End Sub

    ' The server's global object as CreateRenleLorRegions reads it, late bound: its structure polygons and soil polygons.
    Public Class PrinotecStructures
        Public Polygons As New List(Of Object)
        Public SoilPolygons As New List(Of Object)
        ''' <summary>
        ''' Left empty, so the late-bound call by this name succeeds and does nothing.
        ''' </summary>
        Public Sub GotoStructures()
        End Sub
    End Class

    <Fact>
    Public Sub PrinotecImport_ASoilPolygonOfFourEdgesCountsAsOneRegion()
        ' one soil polygon at (2, 0): a 10 x 5 rectangle of four lines, with point coordinates relative to the polygon
        Dim pt = Function(x As Double, y As Double) New With {.X = New With {.Value = x}, .Y = New With {.Value = y}}
        Dim corners = {pt(0, 0), pt(10, 0), pt(10, 5), pt(0, 5)}
        Dim input As New PrinotecStructures
        input.SoilPolygons.Add(New With {.Name = New With {.Value = "Clay"}, .X = New With {.Value = 2.0}, .Y = New With {.Value = 0.0},
            .Lines = Enumerable.Range(0, 4).Select(Function(i) CObj(New With {.First = corners(i), .Second = corners((i + 1) Mod 4)})).ToList()})
        Dim api As New SYMENIA.NetApi.PrinotecDotNet_API
        ' The API keeps its input object in the private field _gInput, and reflection puts the
        ' local object there.
        GetType(SYMENIA.NetApi.PrinotecDotNet_API).GetField("_gInput", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(api, input)
        Dim numRegions As Integer = 0
        ' The call returns an empty list and counts one region.
        Assert.Empty(api.CreateRenleLorRegions(NewSlopeModel().svFEModelDataSource, numRegions))
        Assert.Equal(1, numRegions)
    End Sub

End Class
