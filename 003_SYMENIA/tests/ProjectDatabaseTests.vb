Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports SYMENIA
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities

''' <summary>
''' xUnit makes a new instance of this class for each test, so each test gets its own folder_ and
''' runs the constructor before its body.
''' </summary>
Public Class ProjectDatabaseTests

    ''' <summary>
    ''' The GUID in "N" form (32 hex digits, no dashes) gives each instance a distinct folder under
    ''' the temp path, so tests do not share files or databases.
    ''' </summary>
    Private ReadOnly folder_ As String = Path.Combine(Path.GetTempPath(), "ProjectDatabaseTests_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' The host program sets its configuration before any model is made.
        If GlobalSettings.SYMENIA_Config Is Nothing Then GlobalSettings.SYMENIA_Config = New SYMENIABaseClass.SYMENIAGlobalConfig
        ' CreateDirectory does nothing if the folder already exists.
        Directory.CreateDirectory(folder_)
    End Sub

    ' A new 2D slope model of the project, saved at folder\<id>\<id>.svm.
    Private Function SavedModel(id As String, projectID As String, folder As String, ByRef file As String) As LanroRenModel
        ' Example: id "Spillway" in folder "DamA" gives folder_\DamA\Spillway\Spillway plus the
        ' model extension, the same path WithProjectDatabase hands to check.
        file = Path.Combine(folder_, folder, id, id & "." & GlobalSettings.FILEEXT_SVM)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Dim model As LanroRenModel = CalroTec.Importers.ImportGSIFile.CreateBlankEVNERA2DModel(id, GeneralDEF.UNIT_TYPE.METRIC)
        ' The project ID is set before Write, so the file on disk carries it; the first test reads
        ' it back from there.
        model.svFEModelDataSource.ProjectID = projectID
        model.Write(file)
        Return model
    End Function

    ' Runs check against a project database of two projects and three models ("Dam 'A'" in folder DamA: Spillway and
    ' Crest; "Levee": Toe); it gets the file of Spillway.
    Private Sub WithProjectDatabase(check As Action(Of String))
        ' The shared connection is kept so the Finally block can put it back; while check runs,
        ' SVManagerDBFunctions.SQLite is this test database.
        Dim previous As SQLiteDBFunctions = SVManagerDBFunctions.SQLite
        Dim db As New SQLiteDBFunctions(Path.Combine(folder_, "pm.db3"), GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER)
        SVManagerDBFunctions.SQLite = db
        Try
            ' Each tuple holds a project ID, its folder name and its model IDs; "Dam 'A'" differs
            ' from its folder and holds apostrophes, so lookups by ID, by folder and by quoted
            ' text can be told apart.
            For Each p In {("Dam 'A'", "DamA", {"Spillway", "Crest"}), ("Levee", "Levee", {"Toe"})}
                Dim project As New SYMENIAProjectAndModel.OneProject With {.ProjectID = p.Item1, .ProjectProperties = New GeneralDEF.PROJECT_PROPERTIES}
                project.ProjectProperties.Project_Folder = Path.Combine(folder_, p.Item2)
                ' The project is saved first, and InsertOneModel then links each model to
                ' project.ProjectGUID.
                Assert.True(project.SaveInDB(db))
                For Each id In p.Item3
                    Dim file As String = Nothing
                    Dim model As LanroRenModel = SavedModel(id, p.Item1, p.Item2, file)
                    Assert.True(SVManagerDBFunctions.InsertOneModel(db, New SYMENIAProjectAndModel.OneModel(model, file), project.ProjectGUID))
                Next
            Next
            ' The path is built exactly as SavedModel builds it for Spillway, so it matches the
            ' path stored in the database.
            check(Path.Combine(folder_, "DamA", "Spillway", "Spillway.svm"))
        Finally
            ' Finally closes the database and restores the shared connection even when an
            ' assertion inside check throws.
            db.Close()
            SVManagerDBFunctions.SQLite = previous
        End Try
    End Sub

    <Fact>
    Public Sub ModelOfTheProjectDatabase_IsFoundByItsPathAndKeepsItsProjectWhenRead()
        WithProjectDatabase(
            Sub(file)
                ' Single makes the test fail unless the path matches exactly one row.
                Assert.Equal("Spillway", SVManagerDBFunctions.GetOneModelInfo(file).Rows.Cast(Of DataRow)().Single()("Model_ID"))
                Dim pathDB As String = Nothing, guidDB As Guid
                ' A fresh GUID unknown to the database is passed, so the model can only be found
                ' by its file; the stored path and GUID come back by reference.
                Assert.True(SVManagerDBFunctions.GetOneModelID(Guid.NewGuid(), file, pathDB, guidDB, SVManagerDBFunctions.SQLite))
                Assert.Equal(file, pathDB)
                ' The model GUID returned above leads to the project, whose first column is the
                ' project ID.
                Assert.Equal("Dam 'A'", SVManagerDBFunctions.GetOneProjectInfo(guidDB, file, SVManagerDBFunctions.SQLite).Single()(0))

                ' Read from its file, the model keeps its project's ID, not its folder's name.
                Dim model As New LanroRenModel
                model.Read(file)
                Assert.Equal("Dam 'A'", model.svFEModelDataSource.ProjectID)
            End Sub)
    End Sub

    <Fact>
    Public Sub LatestProjectPath_IsTheProjectsFolder()
        WithProjectDatabase(
            Sub(file)
                Dim pm As New SYMENIAProjectAndModel
                ' ReadProjectModelFromDB loads from the shared SQLite connection swapped in by
                ' WithProjectDatabase.
                Assert.True(pm.ReadProjectModelFromDB())
                ' The expected paths are the Project_Folder values set when the projects were
                ' saved, not paths built from the project IDs.
                Assert.Equal(Path.Combine(folder_, "DamA"), pm.GetLatestProjectPath("Dam 'A'"))
                Assert.Equal(Path.Combine(folder_, "Levee"), pm.GetLatestProjectPath("Levee"))
            End Sub)
    End Sub

    <Fact>
    Public Sub NewModelWithASeismicCoefficient_SavedWithAdvancedSeismicOff_ReadsBackOff()
        Dim file As String = Path.Combine(folder_, "Bank.svm")
        Dim model As LanroRenModel = CalroTec.Importers.ImportGSIFile.CreateBlankEVNERA2DModel("Bank", GeneralDEF.UNIT_TYPE.METRIC)
        ' A plain pseudo-static load: a horizontal seismic coefficient, advanced seismic off.
        model.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.SeismicLoad.SeismicCoefficient_H = 0.1
        Assert.False(model.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.EnableAdvancedSeismic)
        model.Write(file)

        Dim back As New LanroRenModel
        back.Read(file)
        ' A write and read round trip must not switch advanced seismic on just because a
        ' coefficient is set.
        Assert.False(back.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.EnableAdvancedSeismic)
    End Sub

    <Fact>
    Public Sub ModelStampedWithAVersionOfTheV2kRange_Reads()
        Dim file As String = Nothing
        ' An empty project ID and folder "V20" put the file at folder_\V20\Older\Older plus the
        ' model extension.
        SavedModel("Older", "", "V20", file)
        ' The match includes the closing "<", so only the whole version inside the tag is
        ' replaced.
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("<LanroRenVersion>" & GlobalSettings.SoftwareVersion & "<", "<LanroRenVersion>20.1.0.0<"))
        ' This confirms the stamp was replaced; otherwise the read below would only test a file of
        ' the current version.
        Assert.Contains("<LanroRenVersion>20.1.0.0<", IO.File.ReadAllText(file))

        Dim back As New LanroRenModel
        back.Read(file)
        Assert.Equal("Older", back.svFEModelDataSource.ModelID)
    End Sub

    <Fact>
    Public Sub Grid_CommaSeparatedPasteInsertsItsRowsWithNoMessage()
        Dim messages As New List(Of String)
        ' A message box runs its own message loop, so this timer sees it, notes its title and closes it.
        Using grid As New DataGridView(), watch As New Timer With {.Interval = 200}
            AddHandler watch.Tick, Sub()
                                       ' ToList copies OpenForms first, since closing a form
                                       ' changes that collection.
                                       For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                                           messages.Add(f.Text)
                                           f.Close()
                                       Next
                                   End Sub
            grid.Columns.Add("x", "X")
            grid.Columns.Add("y", "Y")
            grid.Rows.Add(1, 10)
            ' The text ends with a CRLF, and only two rows are expected, so the trailing empty
            ' line must add no row.
            Clipboard.SetText("5,50" & vbCrLf & "6,60" & vbCrLf)
            watch.Start()
            Assert.True(SYMENIADataGridView.HandlePaste(grid))
            watch.Stop()

            Assert.Empty(messages)
            ' The placeholder row a DataGridView keeps for new entries is left out.
            Dim rows = grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) (CDbl(r.Cells(0).Value), CDbl(r.Cells(1).Value)))
            ' The existing row stays first and the pasted rows follow it in clipboard order.
            Assert.Equal({(1.0, 10.0), (5.0, 50.0), (6.0, 60.0)}, rows)
        End Using
    End Sub

    <Fact>
    Public Sub TailingsPlannerDocument_IsWrittenAndReadBack()
        Dim file As String = Path.Combine(folder_, "Pond." & GlobalSettings.FILEEXT_SVTP)
        Dim project As New TailingsPlannerProject(GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER) With {
            .svProjectDataSource = New SYMENIATailingsPlannerSource(),
            .viewTemplate = New View.LanroRenTemplate()}
        project.svProjectDataSource.ConsolidationApproach = SYMENIATailingsPlannerSource.ConsolidationApproachType.UPDATED_FILLING
        project.Write(file)

        ' Read into an open project, as the file name also passes Read's test for a view file (".svt").
        Dim back As New TailingsPlannerProject With {.svProjectDataSource = New SYMENIATailingsPlannerSource(), .viewTemplate = New View.LanroRenTemplate()}
        back.Read(file)
        Assert.Equal(SYMENIATailingsPlannerSource.ConsolidationApproachType.UPDATED_FILLING, back.svProjectDataSource.ConsolidationApproach)
    End Sub

    <Fact>
    Public Sub TailingsPrecipitationVolume_HoldsEachFluxUntilTheNextRecord()
        Dim source As New SYMENIATailingsPlannerSource() With {.IncludePrecipitation = True}
        ' Each record sets the flux from its time until the next record's time.
        source.PrecipitationDataList.Add(New SYMENIATailingsPlannerSource.PRECIPITATION_DATA With {.time = 0, .flux = 2})
        source.PrecipitationDataList.Add(New SYMENIATailingsPlannerSource.PRECIPITATION_DATA With {.time = 10, .flux = 3})
        ' Flux 2 from 0 to 10, then 3: vol(0, 5) + vol(5, 15) = vol(0, 15).
        Assert.Equal((25.0, 10.0, 10.0, 35.0), (source.GetPrecipitationVolume(5, 15), source.GetPrecipitationVolume(5, 10),
                                              source.GetPrecipitationVolume(0, 5), source.GetPrecipitationVolume(0, 15)))
    End Sub

    <Fact>
    Public Sub TailingsConsolidation_TakesThePlannersLargeStrainSetting()
        Dim source As New SYMENIATailingsPlannerSource() With {.LargeStrainConsolidation = False, .IncludeConsolidation = True}
        ' With consolidation included, the global model's LargeStrain must follow the planner's
        ' False rather than keep a value of its own.
        Assert.False(source.LanroRenGlobalModelData.svFEModelDataSource.GlobalModelSettings.SolidModelSettings.LargeStrain)
    End Sub

    <Fact>
    Public Sub ModelOfAProject_IsHandedBackByItsGuid()
        WithProjectDatabase(
            Sub(file)
                Dim pm As New SYMENIAProjectAndModel
                Assert.True(pm.ReadProjectModelFromDB())
                ' Single takes Crest's GUID key from the loaded models and fails the test unless
                ' exactly one model is named Crest.
                Dim crest As Guid = pm.ModelDic.Single(Function(kvp) kvp.Value.ModelID = "Crest").Key
                Dim found As SYMENIAProjectAndModel.OneModel = Nothing
                Assert.True(pm.GetOneModel("Dam 'A'", crest, found))
                ' The ?. makes a Nothing result fail the comparison instead of throwing.
                Assert.Equal("Crest", found?.ModelID)
            End Sub)
    End Sub

    <Fact>
    Public Sub ModelDescriptionWithAnApostrophe_SavedTwice_ReadsBackAsGiven()
        WithProjectDatabase(
            Sub(file)
                Dim model As New LanroRenModel
                model.Read(file)
                Dim oneModel As New SYMENIAProjectAndModel.OneModel(model, file) With {.Description = "Crest's seepage"}
                ' Spillway's model is already in the database from setup, so both inserts write
                ' over an existing model, and each must handle the apostrophe in the description.
                Assert.True(SVManagerDBFunctions.InsertOneModel(oneModel))
                Assert.True(SVManagerDBFunctions.InsertOneModel(oneModel))
                ' Looked up by GUID, the first row must hold the description exactly as given,
                ' with its apostrophe not doubled or dropped.
                Assert.Equal("Crest's seepage", SVManagerDBFunctions.GetOneModelInfo(oneModel.ModelGUID).Rows(0)("Model_Description"))
            End Sub)
    End Sub

End Class
