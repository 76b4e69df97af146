Imports System.IO
Imports SYMENIA
Imports SYMENIA.Model
Imports SYMENIA.SvoInterface
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIABaseClass
Imports SYMENIA.SYMENIAUtilities
Imports Xunit

''' <summary>
''' This class has no server fixture; it only checks how the save dialog builds its path.
''' </summary>
Public Class SaveDialogTests

    Private ReadOnly folder_ As String = Path.Combine(Path.GetTempPath(), "h001save-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder_)
        GlobalSettings.SYMENIA_Config = New SYMENIAGlobalConfig()
    End Sub

    <Fact>
    Public Sub WithAProjectPicked_TheModelIsProposedInsideTheProjectsFolder()
        ' The shared database is saved here and put back in Finally, so tests that run later still
        ' see the one they expect.
        Dim previous As SQLiteDBFunctions = SVManagerDBFunctions.SQLite
        Dim db As New SQLiteDBFunctions(Path.Combine(folder_, "projects.db3"), GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER)
        SVManagerDBFunctions.SQLite = db
        Try
            ' Project "Dam 'A'" in folder DamA, with its model Spillway saved at DamA\Spillway\Spillway.svm.
            Dim project As New SYMENIAProjectAndModel.OneProject With {.ProjectID = "Dam 'A'", .ProjectProperties = New GeneralDEF.PROJECT_PROPERTIES}
            project.ProjectProperties.Project_Folder = Path.Combine(folder_, "DamA")
            Assert.True(project.SaveInDB(db))
            Dim file As String = Path.Combine(folder_, "DamA", "Spillway", "Spillway.svm")
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            Dim model As LanroRenModel = CalroTec.Importers.ImportGSIFile.CreateBlankEVNERA2DModel("Spillway", GeneralDEF.UNIT_TYPE.METRIC)
            model.svFEModelDataSource.ProjectID = project.ProjectID
            model.Write(file)
            ' The model is recorded under the project's GUID; the dialog uses this link when it
            ' lists projects.
            Assert.True(SVManagerDBFunctions.InsertOneModel(db, New SYMENIAProjectAndModel.OneModel(model, file), project.ProjectGUID))
            ' A control made on a thread without a message loop would install a WinForms context there,
            ' and the runner's later awaits on that pool thread would post into it and wait forever.
            System.Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = False

            Using save As New frmSaveToRenleLorProject
                save.Show()
                ' Picking the project makes the dialog base the proposed path on that project's
                ' folder.
                save.cboProject.SelectedItem = "Dam 'A'"
                save.txtFileName.Text = "Crest"
                ' The proposed path is the project folder, then a folder named after the model,
                ' then name.svm, the same layout as the stored Spillway model.
                Assert.Equal(Path.Combine(folder_, "DamA", "Crest", "Crest.svm"), save.GetSelectedFileName())
                Assert.Equal("Dam 'A'", save.GetSelectedProject())
            End Using
        Finally
            ' The database is closed before the earlier one is put back.
            db.Close()
            SVManagerDBFunctions.SQLite = previous
        End Try
    End Sub
End Class
