Imports System.IO
Imports System.Windows.Forms
Imports SYMENIA
Imports SYMENIA.SYMENIAUtilities
Imports Xunit

' The program's settings, project database and converters are Shared: no tests side by side.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class UtilitiesTests

    ''' <summary>
    ''' Each call creates a fresh folder named by a new GUID and returns a path inside it, so tests
    ''' never share files and sibling paths taken with Path.GetDirectoryName stay private to one
    ''' test.
    ''' </summary>
    Private Shared Function TempPath(name As String) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "UtilitiesTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return Path.Combine(dir, name)
    End Function

    <Fact>
    Public Sub ProjectDatabase_ManagerBuildsTheSchemaAndAProjectReadsBack()
        ' Opened for the manager program, the database is expected to build its project schema,
        ' which the insert below needs.
        Dim db As New SQLiteDBFunctions(TempPath("pm.db3"), GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER)
        Dim p As New SVSFEModels.SYMENIAProjectAndModel.OneProject
        ' The single quotes in the ID make the insert handle quoting; the read-back must return
        ' them unchanged.
        p.ProjectID = "Dam 'A'"
        p.ProjectProperties = New SVSFEModels.GeneralDEF.PROJECT_PROPERTIES
        p.ProjectProperties.Project_Folder = "C:\Projects\DamA\"

        Assert.True(SVManagerDBFunctions.InsertOneProject(db, p))
        ' Closing only after the rows are read keeps the connection open for the query; the
        ' DataTable stays usable afterwards.
        Dim rows As DataTable = SVManagerDBFunctions.GetEmptyProjects(db)
        db.Close()

        Assert.Equal(1, rows.Rows.Count)
        Assert.Equal("Dam 'A'", rows.Rows(0)("Project_ID"))
        ' The trailing separator of the folder is dropped on insert.
        Assert.Equal("C:\Projects\DamA", rows.Rows(0)("Project_Folder"))
    End Sub

    <Fact>
    Public Sub ProjectDatabase_OtherProgramsOpenTheFileWithoutCreatingTables()
        ' Opened for a program other than the manager, the same class must leave a new file
        ' without any tables.
        Dim db As New SQLiteDBFunctions(TempPath("other.db3"), GlobalSettings.SYMENIA_SOFTWARE.LANROREN)
        Dim tables = db.DBSelect("SELECT name FROM sqlite_master WHERE type='table'")
        db.Close()
        Assert.Empty(tables)
    End Sub

    <Fact>
    Public Sub Translate_ReadsTheStringTableAndFallsBackToTheKey()
        ' Each key maps to a text in the string table; the markers in the key decide what is
        ' appended or substituted.
        Dim lang As New Language
        ' "_" adds a colon, {param1} is filled in.
        Assert.Equal("The file specification is invalid, reference must be an existing GEO file:", lang.Translate("TR_InvalidTBLFileSpecification_"))
        ' The second argument replaces {param1} in the looked-up text.
        Assert.Equal("Language has changed to fr-FR", lang.Translate("TR_LanguageChange{param1}", "fr-FR"))
        ' A key without a value comes back as given, markers included.
        Assert.Equal("TR_NoSuchKey__", lang.Translate("TR_NoSuchKey__"))
    End Sub

    <Fact>
    Public Sub ZipFiles_ArchiveHoldsTheListedFilesOnly()
        Dim model As String = TempPath("model.svm")
        File.WriteAllText(model, "<SVSXMLModel/>")
        Dim zipName As String = Path.Combine(Path.GetDirectoryName(model), "model.zip")

        ' The second path does not exist, so the archive must skip it instead of failing or adding
        ' an empty entry.
        Miscelllaneous.ZipFiles(zipName, New List(Of String) From {model, model & ".missing"})

        Using zip = Ionic.Zip.ZipFile.Read(zipName)
            Assert.Equal(1, zip.Count)
            Using ms As New MemoryStream()
                ' The entry is extracted into memory so its bytes can be compared with what was
                ' written, without touching the disk again.
                zip(0).Extract(ms)
                Assert.Equal("<SVSXMLModel/>", Text.Encoding.UTF8.GetString(ms.ToArray()))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Settings_ApplicationFilterIsStoredAndReadBack()
        ' Setting displayApplicationOptionsV3 and reading it back goes through the config's own
        ' storage, not a plain field, so the read is a real round trip.
        Dim config As New SYMENIABaseClass.SYMENIAGlobalConfig
        Dim suite As New SVSFEModels.ApplicationSuite With {.solver = GlobalSettings.SOLVER.FEHM}
        suite.applications.Add(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX)
        suite.applications.Add(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID)

        ' The second suite is empty, with no solver or modules, so only the first should survive
        ' the round trip.
        config.displayApplicationOptionsV3 = New List(Of SVSFEModels.ApplicationSuite) From {suite, New SVSFEModels.ApplicationSuite}
        Dim back = config.displayApplicationOptionsV3

        ' An entry without modules cannot be packed and is left out.
        Assert.Single(back)
        Assert.Equal(GlobalSettings.SOLVER.FEHM, back(0).solver)
        ' The module list must come back in the same order it was added: the modules first, then
        ' the second one.
        Assert.Equal(suite.applications, back(0).applications)
    End Sub

    <Fact>
    Public Sub Settings_ProjectOrderAndCountColumnWidthsAreReadFromTheirOwnKeys()
        ' Distinct values for the two widths show whether each property has its own key: with a
        ' shared key the first read would return 40.
        Dim config As New SYMENIABaseClass.SYMENIAGlobalConfig
        config.projectOrderColumnWidth = 120
        config.projectCountColumnWidth = 40
        Assert.Equal(120, config.projectOrderColumnWidth)
        Assert.Equal(40, config.projectCountColumnWidth)
    End Sub

    <Fact>
    Public Sub SlopeSolver_RunsThroughItsStandInAndReportsSuccess()
        ' The program looks for its solver beside Application.ExecutablePath, here the test host: the stand-in goes there.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PLAXISLESlopeStability.exe"),
                  Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "PLAXISLESlopeStability.exe"), True)
        ' The host sets the configuration first; the running check looks for solver windows through it.
        If GlobalSettings.SYMENIA_Config Is Nothing Then GlobalSettings.SYMENIA_Config = New SYMENIABaseClass.SYMENIAGlobalConfig
        Dim input As String = TempPath("slope.svm")
        File.WriteAllText(input, "<SVSXMLModel><ModelID>slope</ModelID></SVSXMLModel>")
        Dim output As String = Path.Combine(Path.GetDirectoryName(input), "slope.sva")
        ' Starting at -1 proves the solver call wrote the run time, since a successful run must
        ' leave 0.
        Dim runTime As Double = -1

        ' AUTO_EXIT lets the solver finish and exit without waiting for input, so the call returns
        ' once the run ends.
        Dim code = EvneRaSolver.ExecuteEvneRaSolver(input, output, EvneRaSolver.ENTER_CODE.AUTO_EXIT, Nothing, runTime)

        Assert.Equal(EvneRaSolver.EXIT_CODE.SUCCESS, code)
        Assert.Equal(0.0, runTime)
        Assert.Contains("<ModelID>slope</ModelID>", File.ReadAllText(output))
        ' The run-time file is written beside the output file and holds the same 0 that came back
        ' through runTime.
        Assert.Equal("0", File.ReadAllText(Path.Combine(Path.GetDirectoryName(output), EvneRaSolver.RUNTIME_FILE)).Trim())
        ' Once ExecuteEvneRaSolver has returned, no solver window may still be found through the
        ' configuration.
        Assert.False(EvneRaSolver.IsEvneRaSolverRunning())
    End Sub

    ''' <summary>
    ''' The server is handed the type rather than an instance, so messages are collected in a Shared
    ''' list the test can read afterwards.
    ''' </summary>
    Public Class RecordingService
        Inherits MarshalByRefObject
        Implements ICommunicationService
        ''' <summary>
        ''' Shared and never cleared, so only this one test may send messages through the service.
        ''' </summary>
        Public Shared Received As New List(Of String)
        Public Sub Message(text As String) Implements ICommunicationService.Message
            Received.Add(text)
        End Sub
    End Class

    <Fact>
    Public Sub Ipc_MessageReachesTheListeningService()
        ' The Finally block releases the listener even if sending throws, so a later run can
        ' listen again.
        SYMENIACommunicationServer.StartListening(GetType(RecordingService))
        Try
            SYMENIACommunicationClient.SendMessage("open model.svm")
        Finally
            SYMENIACommunicationServer.StopListening()
        End Try
        Assert.Equal({"open model.svm"}, RecordingService.Received)
    End Sub

    <Fact>
    Public Sub SolverLog_FlexPDERunTimeIsReadInMinutes()
        ' 12:34 is read as minutes and seconds: 12 + 34/60 = 12.567, rounded to 12.57 minutes.
        Assert.Equal(12.57, Miscelllaneous.Parse_FlexPDERuntimeLine("(12:34) --DONE--"), 2)
        ' Three fields are hours, minutes and seconds: 60 + 2 + 3/60 = 62.05 minutes.
        Assert.Equal(62.05, Miscelllaneous.Parse_FlexPDERuntime("01:02:03"), 2)
        ' Without a time before the marker there is no run time.
        Assert.Equal(-1.0, Miscelllaneous.Parse_FlexPDERuntimeLine("--DONE--"))
        Assert.Equal(New DateTime(2024, 3, 5, 14, 7, 9), Miscelllaneous.Parse_FlexPDELogDate("START C:\m\slope.pde 14:07:09 3/5/24"))
    End Sub

    <Fact>
    Public Sub Grid_DeleteSelectedRowsAndPasteFromTheClipboard()
        Using grid As New DataGridView()
            grid.Columns.Add("x", "X")
            grid.Columns.Add("y", "Y")
            ' Formatting must set column 0's header to "X (m)", its value type to Double and its
            ' display format to "0.00".
            SYMENIADataGridView.Format_DataGridView1(grid, True, False, "X (m)", DataGridViewColumnSortMode.NotSortable, GetType(Double), "0.00")
            For i As Integer = 1 To 4
                grid.Rows.Add(i, i * 10)
            Next
            Dim firstColumn = Function() grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) CDbl(r.Cells(0).Value)).ToList()

            ' Indices 1 and 2 are the rows holding 2 and 3, leaving 1 and 4.
            Assert.True(SYMENIADataGridView.HandleDeleteRowsWithSelected(grid, New List(Of Integer) From {1, 2}))
            Assert.Equal({1.0, 4.0}, firstColumn())
            ' Deleting rows must keep the header that the formatting set.
            Assert.Equal("X (m)", grid.Columns(0).HeaderText)

            ' Two tab-separated lines are pasted onto the two rows left after the deletion.
            Clipboard.SetText("5" & vbTab & "50" & vbCrLf & "6" & vbTab & "60" & vbCrLf)
            Assert.True(SYMENIADataGridView.HandlePaste(grid))
            ' 2 remaining rows plus 2 pasted ones give 4, so the paste appends rather than
            ' overwrites; the new row is excluded.
            Assert.Equal(4, firstColumn().Count)
            Assert.Contains(6.0, firstColumn())
        End Using
    End Sub

    <Fact>
    Public Sub StyleTemplate_IsWrittenBesideTheModelAndReadBack()
        Dim modelFile As String = TempPath("styled.svm")
        Dim model As New Model.LanroRenModel
        model.viewTemplate = New View.LanroRenTemplate
        model.svFEModelDataSource = New SVSFEModels.SYMENIAFrontEndModelSource With {.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION}
        ' A non-default river line weight is set so the read-back shows the template really came
        ' from the file.
        model.viewTemplate.AllLineViewTemplates.ItemByKey(View.LanroRenTemplate.RIVER_KEY).LineStroke.LineWeight = 5

        ' The template is written as a separate file with the template extension beside the model
        ' file.
        model.WriteWithTemplate(modelFile)
        Assert.True(File.Exists(Path.ChangeExtension(modelFile, GlobalSettings.FILEEXT_SVT)))

        ' A fresh model with no template of its own is used, so the weight can only come from the
        ' file.
        Dim back As New Model.LanroRenModel
        back.ReadWithTemplate(modelFile)
        Assert.Equal(5, back.viewTemplate.AllLineViewTemplates.ItemByKey(View.LanroRenTemplate.RIVER_KEY).LineStroke.LineWeight)
    End Sub

    <Fact>
    Public Sub Grid_PastedTabTextRoundsEveryColumnUnlessTheLastIsSpared()
        ' Both settings of the spare-last flag run against a fresh grid, with no extra new row to
        ' absorb pasted lines.
        For Each spareLast In {False, True}
            Using grid As New DataGridView()
                grid.Columns.Add("x", "X")
                grid.Columns.Add("y", "Y")
                grid.AllowUserToAddRows = False
                Clipboard.SetText("1.23456" & vbTab & "2.34567" & vbCrLf)
                ' Arguments after the grid: 2 decimals, whether the last column is spared, and
                ' rounding switched on.
                Assert.True(SYMENIADataGridView.HandlePaste(grid, 2, spareLast, True))
                ' 1.23456 rounds to 1.23 either way; 2.34567 becomes 2.35 only when the last
                ' column is not spared.
                Assert.Equal({1.23, If(spareLast, 2.34567, 2.35)}, {CDbl(grid.Rows(0).Cells(0).Value), CDbl(grid.Rows(0).Cells(1).Value)})
            End Using
        Next
    End Sub

    <Fact>
    Public Sub UnitsWithTime_TsbAndFluxPerSecondBecomePerDay()
        ' Both overloads divide by the time factor, as "radiation" does: 1 per second is 86400 per day.
        For Each parameter As String In {"tsb", "flux", "radiation"}
            ' A per-second rate becomes a per-day rate by the number of seconds in a day: 1 ×
            ' 86400 = 86400.
            Assert.Equal(86400.0, SVSFEModels.GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, parameter, 1, 1, "s", "day", 1.0), 3)
            ' The Single overload is checked to whole units only, since a Single carries about
            ' seven significant digits.
            Assert.Equal(86400.0, CDbl(SVSFEModels.GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, parameter, 1, 1, "s", "day", 1.0F)), 0)
        Next
    End Sub

    <Fact>
    Public Sub UnitsWithTime_ResistancePerAreaIsTheReciprocalOfConvection()
        ' Unit systems: 1 metric, 2 imperial. Area is in the numerator of m2-C/W, so both overloads give the reciprocal of convection.
        For Each units In {(1, 2), (2, 1)}
            ' Each unit pair runs both ways, metric to imperial and back, with seconds changed to
            ' hours.
            Dim h As Double = SVSFEModels.GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "convection", units.Item1, units.Item2, "s", "hr", 1.0)
            ' If resistance per area converts as the reciprocal of convection, the product of the
            ' two factors is 1 to four decimals.
            Assert.Equal(1.0, h * SVSFEModels.GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "resistanceperarea", units.Item1, units.Item2, "s", "hr", 1.0), 4)
            ' The Single overload must give the same reciprocal.
            Assert.Equal(1.0, h * SVSFEModels.GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "resistanceperarea", units.Item1, units.Item2, "s", "hr", 1.0F), 4)
        Next
    End Sub

    <Fact>
    Public Sub ContourLabelAndHeaderElement_ReadAsWritten()
        ' A contour step of exactly 10 shows one decimal, as any step above it.
        Assert.Equal("12345.6", Miscelllaneous.FormatContourData(12345.6, 10.0))
        ' The last element of a header has no terminating ";".
        Dim header As String = "id=144ac;path=xml/utility/test2.xml;type=""text/xml"""
        ' Each element is found by name before "=", and the value runs to the next ";" or to the
        ' end of the header.
        Assert.Equal("xml/utility/test2.xml", SVSRESTClient.GetElementFromHeader(header, "path"))
        ' Quotes around a value are part of the value and are not stripped.
        Assert.Equal("""text/xml""", SVSRESTClient.GetElementFromHeader(header, "type"))
    End Sub

    <Fact>
    Public Sub SecondaryVariable_DirectionCosinesOfThe3DPrincipalStresses()
        ' sx 30, sy 20, sz 10 without shear: s1 lies along x and s3 along z.
        Dim lookup = SVSBEMesh.SecondaryVariableCalculations.BuildVariableIndexLookupTable(New List(Of String) From {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        For Each name As String In {"thetx1", "thetz3"}
            ' With no shear the principal stresses are 30, 20 and 10 along x, y and z, so both
            ' direction cosines are exactly 1.
            Assert.Equal(1.0, SVSBEMesh.SecondaryVariableCalculations.CalculateSecondaryVarValue(name, lookup, {30.0, 20.0, 10.0, 0.0, 0.0, 0.0},
                         SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, SVSFEModels.GeneralDEF.UNIT_TYPE.METRIC, False, 9.807F, True, False), 6)
        Next
    End Sub

    <Fact>
    Public Sub ValueBlanking_ComparesWithTheReferenceVariableAtTheSameNode()
        Dim dat As String = TempPath("h.dat")
        ' One triangle of three nodes; the last line lists its nodes as 1, 2 and 3, one-based.
        File.WriteAllLines(dat, {"TITLE = ""h""", "VARIABLES = ""x"" ""y"" ""h"" ""href""", "ZONE T=""Region 1"", N=3, E=1, ZONETYPE=FETRIANGLE, DATAPACKING=POINT",
                                 "0 0 1 0", "1 0 5 6", "0 1 10 20", "1 2 3"})
        Dim model As New Model.LanroRenModel
        model.svFEModelDataSource = New SVSFEModels.SYMENIAFrontEndModelSource With {.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION}
        model.svFEModelDataSource.ExternalUserEntities1 = New SYMENIAEntities.EntityCollection
        ' Reading the data file creates the model's mesh data source, which the blanking settings
        ' below belong to.
        Assert.True(New SVSBEMesh.BEMeshDataFileLoader(model).ReadDataFile(model.svFEModelDataSource, dat, New List(Of String), False))
        Dim be As SVSBEMesh.SVSBEMeshDataSource = model.svBEModelDataSource.svBEMeshDataSource

        ' The rule h >= href.
        be.ValueBlankingSettings.ShowValueBlanking = True
        ' The compared variable and the reference are both given as indices looked up by name, so
        ' the node order of the file decides which values meet.
        be.ValueBlankingSettings.LayerInfoList.Add(New SVSBEMesh.LayerSettingStructures.VALUE_BLANKING With {
            .active = True, .variable = be.GetVariableIndex("h"), .compareCondition = 1, .variableIndex = be.GetVariableIndex("href")})
        ' Blanking is applied when the states are recalculated, so the rule must be added before
        ' this call.
        be.RecalculateAllStates(model.svFEModelDataSource.FEAStates)
        Dim zone = DirectCast(model.svFEModelDataSource.FEAState(0)(0), SYMENIAEntities.ZoneNode).Zone
        ' Node by node: 1 ≥ 0 holds and is blanked; 5 ≥ 6 and 10 ≥ 20 fail and stay shown.
        Assert.Equal({True, False, False}, Enumerable.Range(0, 3).Select(Function(k) zone.IsDatumBlanked(k)))
    End Sub

    <Fact>
    Public Sub ParticleTracking_DefaultMaxSpacingIsHalfTheMeanExtent()
        Dim settings As New SVSBEMesh.LayerParticleTrackingSettings
        ' The extents 10 and 6 average 8, and half of that gives the expected spacing of 4.
        settings.Initialize(True, New List(Of String), {0.0, 10.0, 0.0, 6.0}, Nothing, 0, 1, -1)
        Assert.Equal(4.0, settings.max_spacing, 9)
    End Sub

    <Fact>
    Public Sub CadAxis_FromCornersKeepsItsTypeAndTitlesAYAxisHalfwayUp()
        ' The corners (0, -20) and (100, 40) with axis type 1 must keep type 1.
        Dim axis As New SVSCAD.CADAxisSettings(0, -20, 100, 40, 1)
        Assert.Equal(1, axis.axisType)
        ' The Y-axis title sits at the left edge, x 0, and halfway up: (-20 + 40) / 2 = 10.
        Assert.Equal({0.0F, 10.0F}, {axis.TitleX0, axis.TitleY0})
    End Sub

    <Fact>
    Public Sub DataSummary_SplitsAYearModelIntoYears()
        Dim csv As String = TempPath("data_summary.csv")
        ' The totals are cumulative, so the yearly amounts are the differences: 10, 25 − 10 = 15,
        ' 45 − 25 = 20.
        File.WriteAllLines(csv, {"<Time>,<TPRF>", "(yr),(m^3)", "1,10", "2,25", "3,45"})
        Dim plots As New SVSBEMesh.AcuMeshPlotManager("yr", "m^3", "m^3/yr", csv, New SVSFEModels.GeneralDEF.PLOT_SETTINGS, Nothing) With {
            .SelectedDatePeriod = ReportUtils.DatePeriodType.yearly}
        ' Sorting by period keeps the check independent of the order the summary returns.
        Assert.Equal({10.0, 15.0, 20.0}, plots.GetPeriodicalDataSummary(Nothing).OrderBy(Function(m) m.DatePeriod).Select(Function(m) m.Precipitation))
    End Sub

    <Fact>
    Public Sub ModelResult_FlexPDEResultsAreTheFilesOfTheOutputFolder()
        Dim model As String = TempPath("model.svm")
        File.WriteAllText(model, "<SVSXMLModel/>")
        Dim output As String = Path.Combine(Path.GetDirectoryName(model), "output")
        Directory.CreateDirectory(output)
        ' An existing but empty output folder does not count as a result.
        Assert.False(Miscelllaneous.CheckModelResultFile(model, Path.GetDirectoryName(model), GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SOLVER.FlexPDE))
        File.WriteAllText(Path.Combine(output, "model.dat"), "")
        ' Any file in the output folder counts, even an empty one.
        Assert.True(Miscelllaneous.CheckModelResultFile(model, Path.GetDirectoryName(model), GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SOLVER.FlexPDE))
    End Sub

    <Fact>
    Public Sub EscapeSequences_CloudQuotesAreBackslashed()
        ' With the first argument True, double and single quotes each get a backslash in front.
        Assert.Equal("Till \""A\"" \'B\'", Miscelllaneous.ConvertEscapeSequences(True, "Till ""A"" 'B'"))
    End Sub

    <Fact>
    Public Sub SoilFillColor_SoilsOfOnePairGetTheirOwnBlend()
        ' 9 and 15 (21 and 27) share the pair 3 and 4 but lie at different steps of the blend.
        For Each soils In {(9, 15), (21, 27)}
            ' Each tuple pairs two soils that share one pair in the blend, so their colours must
            ' still differ.
            Assert.NotEqual(Miscelllaneous.GetSoilFillColor(soils.Item1, SVSFEModels.GeneralDEF.COLOR_SCHEME.GREY),
                            Miscelllaneous.GetSoilFillColor(soils.Item2, SVSFEModels.GeneralDEF.COLOR_SCHEME.GREY))
        Next
    End Sub

    <Fact>
    Public Sub Grid_PastedChmTableSparesOnlyTheLastOfSevenColumns()
        Using grid As New DataGridView()
            For i As Integer = 1 To 7
                grid.Columns.Add("c" & i, "C" & i)
            Next
            grid.AllowUserToAddRows = False
            ' Seven values one per line, followed by a blank line and an empty one, are expected
            ' to fill row 0 across the seven columns.
            Clipboard.SetText(String.Join(vbCrLf, {"1.11111", "2.22222", "3.33333", "4.44444", "5.55555", "6.78912", "7.12345", " ", ""}))
            Assert.True(SYMENIADataGridView.HandlePaste(grid, 2, True, True))
            ' 6.78912 is rounded to 6.79 while the last column keeps 7.12345.
            Assert.Equal({6.79, 7.12345}, {CDbl(grid.Rows(0).Cells(5).Value), CDbl(grid.Rows(0).Cells(6).Value)})
        End Using
    End Sub

    <Fact>
    Public Sub MinMaxProfile_AVariableSelectedAgainKeepsItsRange()
        Dim dat As String = TempPath("profile.dat")
        File.WriteAllLines(dat, {"TITLE = ""h""", "VARIABLES = ""x"" ""y"" ""h""", "ZONE T=""Region 1"", N=3, E=1, ZONETYPE=FETRIANGLE, DATAPACKING=POINT",
                                 "0 0 1", "1 0 5", "0 1 10", "1 2 3"})
        Dim model As New Model.LanroRenModel
        model.svFEModelDataSource = New SVSFEModels.SYMENIAFrontEndModelSource With {.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION}
        model.svFEModelDataSource.ExternalUserEntities1 = New SYMENIAEntities.EntityCollection
        Assert.True(New SVSBEMesh.BEMeshDataFileLoader(model).ReadDataFile(model.svFEModelDataSource, dat, New List(Of String), False))
        ' The profile reads the values of its variable from the file named here, so it must point
        ' at the data file just loaded.
        model.svBEModelDataSource.svBEMeshDataSource.FileFullName = dat
        model.svFEModelDataSource.OutputSettings = New SVSFEModels.SYMENIAOutputSettings With {.PlotSettingList = New ArrayList}
        Dim profile As New SVSBEMesh.MinMax1DMcuMeshConcour(model)

        ' h is read, then x is shown again.
        For Each name As String In {"h", "x"}
            profile.SelectedVarName = name
            profile.CalculateProfiles(New List(Of Double), New List(Of Double))
        Next
        ' x is 0, 1 and 0 at the three nodes, so its range is 0 to 1, not h's 1 to 10.
        Assert.Equal({0.0, 1.0}, profile.GetGlobalMinMaxVarValue())
    End Sub

    <Fact>
    Public Sub IntegerBubbleSort_OrdersKeysGivenInDescendingOrder()
        Dim keys As Integer() = {3, 2, 1}
        ' Keys in fully reversed order make every pair start out of place; the length argument
        ' limits the sort to that many keys.
        Algorithms.QuickSort(keys, keys.Length)
        Assert.Equal(New Integer() {1, 2, 3}, keys)
    End Sub

    <Fact>
    Public Sub RegionCut_ACircleBeyondTheOutsideEndOfTheSegmentIsNoHit()
        Dim fe As New SVSFEModels.SYMENIAFrontEndModelSource With {.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION}
        Dim rgn As New SVSFEModels.OneRegion With {.RegionID = 1, .RegionName = "Clay"}
        ' The circle around (20, 0) with radius 2 covers x from 18 to 22, past the segment's end
        ' at x 10.
        rgn.CircleList.Add(New SVSFEModels.OneRegionCircle With {.point0 = New SVSFEModels.OneRegionPoint With {.X = 20, .Y = 0}, .radius = 2})
        fe.RegionInfoList.Add(rgn)

        ' The circle lies on the extension of (0,0)-(10,0) past its outside end, which must stay put.
        Dim x0 As Double = 0, y0 As Double = 0, x1 As Double = 10, y1 As Double = 0
        ' The end coordinates are passed ByRef; with no hit, x1 must keep its 10.
        Assert.False(SYMENIA.SYMENIAUtilities.Geometry.LineWithRegionGeometryIntersection(fe, x0, y0, x1, y1, True, False))
        Assert.Equal(10.0, x1)
        ' The point overload returns the cut point, which with no hit stays at the segment's end.
        Dim cut = SYMENIA.SYMENIAUtilities.Geometry.LineWithRegionGeometryIntersection(fe, New SVSFEModels.OneRegionPoint With {.X = 0, .Y = 0},
                                                                                    New SVSFEModels.OneRegionPoint With {.X = 10, .Y = 0}, True, False, False)
        Assert.Equal(10.0, cut.X)
    End Sub

    <Fact>
    Public Sub GroundSurfaceTop_AVerticalEdgeAtXGivesItsUpperEnd()
        ' The vertical edge from (5, 2) to (5, 10) meets the sloping edge at x 5; the top there
        ' must be its upper end, 10.
        Dim edges As New List(Of SVSFEModels.GeneralDEF.Edge) From {
            New SVSFEModels.GeneralDEF.Edge With {.Point1 = New CalroTec.Geometry.SIMPLE_2D_POINT_D(0, 0), .Point2 = New CalroTec.Geometry.SIMPLE_2D_POINT_D(5, 2)},
            New SVSFEModels.GeneralDEF.Edge With {.Point1 = New CalroTec.Geometry.SIMPLE_2D_POINT_D(5, 2), .Point2 = New CalroTec.Geometry.SIMPLE_2D_POINT_D(5, 10)}}
        Assert.Equal(10.0, SYMENIA.SYMENIAUtilities.Geometry.TopYFromGroundSurfaceXOriginal(5, New List(Of Integer) From {1, 2}, edges))
    End Sub

    <Fact>
    Public Sub Options_AreListedWholeEachTimeTheyAreLooped()
        Dim options As New SVOptions(Of Integer)
        options.Add(1, "Linear")
        options.Add(2, "Spline")
        ' A second pass shows each loop starts from the first option again instead of resuming an
        ' used enumeration.
        For pass As Integer = 1 To 2
            Dim keys As New List(Of Integer)
            For Each item As SVOptionItem(Of Integer) In options
                keys.Add(item.Key)
            Next
            Assert.Equal({1, 2}, keys)
        Next
    End Sub

    <Fact>
    Public Sub KeyValue_ChangingOnlyTheTimeUnitLeavesValuesWithoutTimeAsTheyAre()
        Dim point As New SVKeyValue(10.0, 5.0)
        ' Only the time unit changes; temperature and area have no time in them, so 10 and 5 must
        ' stay.
        point.ConvertUnit(SVSFEModels.GeneralDEF.UNIT_TYPE.METRIC, "day", SVSFEModels.GeneralDEF.UNIT_TYPE.METRIC, "hour", False, "temperature", False, "area")
        Assert.Equal({10.0, 5.0}, {point.KeyValue, point.VarValue})
    End Sub

    <Fact>
    Public Sub TimeSeriesFile_ReadsBackAllDigitsOfItsNumbers()
        Dim file As String = TempPath("series.txt")
        ' Neither number fits a Single exactly: 31536001 needs eight digits and 12.3456789 nine.
        IO.File.WriteAllLines(file, {"time(sec) head(m)", "31536001 12.3456789"})
        Dim data As New List(Of TimeSerialData)
        Assert.True(TimeSerialDataUtils.ReadData(file, data))
        Assert.Equal({31536001.0, 12.3456789}, {data(0).KeyValue, data(0).VarValue})
    End Sub

    <Fact>
    Public Sub Poisson_AMeanBelowOneGivesCountsAroundIt()
        ' A fixed seed makes the thousand draws the same on every run, so the range check is
        ' repeatable.
        MonteCarlo.iSeed(7)
        Dim sum As Double = 0, last As Double
        For k As Integer = 1 To 1000
            Dim count As Double = MonteCarlo.RandomValue_Poisson(-1, 0.5, 0, last, False, 0)
            Assert.True(count >= 0)
            sum += count
        Next
        ' The mean of the draws must lie within 0.1 of the requested mean 0.5.
        Assert.InRange(sum / 1000, 0.4, 0.6)
    End Sub

    <Fact>
    Public Sub ProjectDatabase_AFailedChangeIsRolledBackAndAWaitedRetryReportsItsSuccess()
        Dim db As New SQLiteDBFunctions(TempPath("tx.db3"), GlobalSettings.SYMENIA_SOFTWARE.LANROREN)
        Assert.True(db.DBModify("CREATE TABLE t (id INTEGER PRIMARY KEY)"))
        Assert.True(db.DBModify("INSERT INTO t VALUES (1)"))
        ' The duplicate primary key makes this insert fail, and the failure must be reported as
        ' False.
        Assert.False(db.DBModify("INSERT INTO t VALUES (1)"))
        ' Run on another task with a 10-second wait, so a change left blocked by the failure fails
        ' the test instead of hanging it.
        Dim nextChange = Threading.Tasks.Task.Run(Function() db.DBModify("INSERT INTO t VALUES (2)"))
        Assert.True(nextChange.Wait(10000), "the change after a failed one never ends")
        Assert.True(nextChange.Result)

        ' A change sent while the caller's own transaction is open waits, then goes through once it is committed.
        db.DBModify("BEGIN;", False)
        Dim waiting = Threading.Tasks.Task.Run(Function() db.DBModify("INSERT INTO t VALUES (3)"))
        ' The pause gives the insert time to reach the open transaction and wait before the
        ' commit.
        Threading.Thread.Sleep(1000)
        db.DBModify("COMMIT;", False)
        Assert.True(waiting.Wait(10000))
        Assert.True(waiting.Result)
        ' Rows 1, 2 and 3 each went in once; the failed duplicate added nothing.
        Assert.Equal(3, db.DBSelect("SELECT id FROM t").Count)
        db.Close()
    End Sub

End Class
