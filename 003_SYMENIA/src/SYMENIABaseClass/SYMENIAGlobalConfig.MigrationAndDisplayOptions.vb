' Moves user data from earlier editions into the current one, and exposes display and solver
' settings that live in the registry instead of the Xml-saved configuration. The three public
' Migrate...DataToCONNECTCurrent entry points each check for a legacy projects folder under
' Documents and ask the user. A Yes goes to a private helper that copies the legacy soils database
' and prepares the new projects folder, and the prompt flag is cleared unless the user cancels.
' The two ...DBToCONNECTCurrent functions close the shared SVManagerDBFunctions.SQLite connection,
' copy a legacy manager database over the current one, reopen the connection on it and then
' rewrite or delete PM_Models rows. The remaining properties are marked XmlIgnore and read or
' write a registry key on each access; list settings are packed into single strings and parsed
' back by private helpers.
Option Strict On

Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities
Imports System.Windows.Forms

Namespace SYMENIABaseClass
'This class contains configuration elements that are saved and restored using Xml
    Partial Public Class SYMENIAGlobalConfig


#Region "Tiled Settings - move from troubleshooting to prevent corruption of System.Config"
#Region "Properties and methods"

        ''' <summary>
        ''' Migrate PLAXISLE21 Data To CONNECTCurrent 
        ''' </summary>
        ''' <param name="owner"></param>
        ''' <param name="forceDialog">If true, dialog will be shown regardless of PromptToMigratePLAXISLE21</param>
        ''' <returns></returns>
        Public Function MigratePLAXISLE21DataToCONNECTCurrent(owner As IWin32Window, forceDialog As Boolean) As Boolean

            ' The legacy projects folder is looked up under the current user's Documents folder.
            ' Only its existence is tested here; the copying is left to
            ' MigrateSVSOILS21DataToCONNECTCurrent.
            Dim LE21ProjectPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\PRINOTEC LE 21\" & ALL_PROJECTS_FOLDER

            ' Stays False unless the user answers Yes and the helper reports that the legacy
            ' projects folder exists. No, Cancel, a missing folder and a cleared prompt flag all
            ' return False.
            Dim MigrationSuccess As Boolean = False
            ' With forceDialog False and PromptToMigratePLAXISLE21 already cleared, the method
            ' does nothing, so it can run on every start without repeating the question.
            If forceDialog OrElse PromptToMigratePLAXISLE21 Then
                ' When the folder is missing on an unforced call, nothing is shown and the flag is
                ' left as it was.
                If IO.Directory.Exists(LE21ProjectPath) Then
                    ' Yes is the default button. The answers are handled by independent If blocks
                    ' rather than a Select, so a Yes runs the copy and then also clears the flag
                    ' below.
                    Dim dr As DialogResult = MessageBox.Show(owner, "A projects folder for PRINOTEC LE 21 was discovered on your computer." & Environment.NewLine & Environment.NewLine & "Do you wish to duplicate this folder for use with PRINOTEC LE CONNECT Edition V21? This action can be done later. Your PRINOTEC LE 21 models will not be affected by this process, and no action will be taken if the data has already been copied.", MIGRATE_FROM_PLAXISLE21, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    If dr = DialogResult.Yes Then
                        ' Any exception from the helper propagates from here, such as its
                        ' InvalidDataException when the project-folder update fails. The
                        ' flag-clearing step below is then never reached, so the user is asked
                        ' again next time.
                        MigrationSuccess = MigrateSVSOILS21DataToCONNECTCurrent(owner)
                    End If
                    If dr = DialogResult.No Then
                        MessageBox.Show(owner, "No files have been copied, and your existing files have been left intact." & Environment.NewLine & Environment.NewLine & "You can use the Migrate option later, or use the Import functions to import specific models instead.", MIGRATE_FROM_PLAXISLE21)
                    End If
                    ' Yes and No both count as an answer and stop later automatic prompts. Cancel
                    ' leaves the flag set so the question comes back; closing the box without
                    ' choosing also returns Cancel for a YesNoCancel box.
                    If dr <> DialogResult.Cancel Then
                        PromptToMigratePLAXISLE21 = False
                    End If

                ElseIf forceDialog Then
                    ' Reached only when the call is forced and the legacy folder is absent; the
                    ' flag is not touched on this path.
                    MessageBox.Show(owner, "PRINOTEC LE 21 projects folder not detected, or new folder is already in use. No action can be taken.", MIGRATE_FROM_PLAXISLE21)
                End If
            End If

            Return MigrationSuccess
        End Function

        ''' <summary>
        ''' Migrate SV10 Data To CONNECTCurrent 
        ''' </summary>
        ''' <param name="owner"></param>
        ''' <param name="forceDialog">If true, dialog will be shown regardless of PromptToMigrateRENLELOR10</param>
        ''' <returns></returns>
        Public Function MigrateRENLELORDataToCONNECTCurrent(owner As IWin32Window, forceDialog As Boolean) As Boolean

            ' Same flow as MigratePLAXISLE21DataToCONNECTCurrent, with its own Documents
            ' subfolder, its own dialog caption and the PromptToMigrateRENLELOR10 flag.
            Dim SV10ProjectPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\RENLELOR 10\" & ALL_PROJECTS_FOLDER

            ' False unless Yes was chosen and MigrateSVSOILS10DataToCONNECTCurrent found the
            ' legacy projects folder.
            Dim MigrationSuccess As Boolean = False
            If forceDialog OrElse PromptToMigrateRENLELOR10 Then
                If IO.Directory.Exists(SV10ProjectPath) Then
                    Dim dr As DialogResult = MessageBox.Show(owner, "A projects folder for RENLELOR 10 was discovered on your computer." & Environment.NewLine & Environment.NewLine & "Do you wish to duplicate this folder for use with PRINOTEC LE CONNECT Edition V21? This action can be done later. Your RENLELOR 10 models will not be affected by this process, and no action will be taken if the data has already been copied.", MIGRATE_FROM_RENLELOR10, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    If dr = DialogResult.Yes Then
                        ' Same flag and result rules as the PRINOTEC LE 21 prompt above.
                        MigrationSuccess = MigrateSVSOILS10DataToCONNECTCurrent(owner)
                    End If
                    If dr = DialogResult.No Then
                        MessageBox.Show(owner, "No files have been copied, and your existing files have been left intact." & Environment.NewLine & Environment.NewLine & "You can use the Migrate option later, or use the Import functions to import specific models instead.", MIGRATE_FROM_RENLELOR10)
                    End If
                    ' Cancel keeps PromptToMigrateRENLELOR10 set, so the next unforced call asks
                    ' again.
                    If dr <> DialogResult.Cancel Then
                        PromptToMigrateRENLELOR10 = False
                    End If

                ElseIf forceDialog Then
                    ' Reached only when the call is forced and the legacy folder is missing.
                    MessageBox.Show(owner, "RENLELOR 10 projects folder not detected, or new folder is already in use. No action can be taken.", MIGRATE_FROM_RENLELOR10)
                End If

            End If

            Return MigrationSuccess
        End Function

        ''' <summary>
        ''' Migrate LANROREN5 Data To CONNECTCurrent 
        ''' </summary>
        ''' <param name="owner"></param>
        ''' <param name="forceDialog">If true, dialog will be shown regardless of PromptToMigrateLANROREN5</param>
        ''' <returns></returns>
        Public Function MigrateLANROREN5DataToCONNECTCurrent(owner As IWin32Window, forceDialog As Boolean) As Boolean

            ' Third copy of the same prompt flow, here driven by PromptToMigrateLANROREN5 and
            ' handing a Yes to MigrateSVSOILS5DataToCONNECTCurrent. Its dialog text names the
            ' target edition without a version number.
            Dim SYMENIA5ProjectPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\LANROREN 5\" & ALL_PROJECTS_FOLDER

            Dim MigrationSuccess As Boolean = False

            If forceDialog OrElse PromptToMigrateLANROREN5 Then
                If IO.Directory.Exists(SYMENIA5ProjectPath) Then
                    Dim dr As DialogResult = MessageBox.Show(owner, "A projects folder for LANROREN 5 was discovered on your computer." & Environment.NewLine & Environment.NewLine & "Do you wish to duplicate this folder for use with PRINOTEC LE CONNECT Edition? This action can be done later. Your LANROREN 5 models will not be affected by this process, and no action will be taken if the data has already been copied.", MIGRATE_FROM_LANROREN5, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    If dr = DialogResult.Yes Then
                        MigrationSuccess = MigrateSVSOILS5DataToCONNECTCurrent(owner)
                    End If
                    If dr = DialogResult.No Then
                        MessageBox.Show(owner, "No files have been copied, and your existing files have been left intact." & Environment.NewLine & Environment.NewLine & "You can use the Migrate option later, or use the Import functions to import specific models instead.", MIGRATE_FROM_LANROREN5)
                    End If
                    ' Cancel keeps PromptToMigrateLANROREN5 set, so the next unforced call asks
                    ' again.
                    If dr <> DialogResult.Cancel Then
                        PromptToMigrateLANROREN5 = False
                    End If

                ElseIf forceDialog Then
                    MessageBox.Show(owner, "LANROREN 5 projects folder not detected, or new folder is already in use. No action can be taken.", MIGRATE_FROM_LANROREN5)
                End If
            End If

            Return MigrationSuccess
        End Function

        ''' <summary>
        ''' Replaces the manager database with a legacy copy found anywhere under the
        ''' application-data company folder, reopens SVManagerDBFunctions.SQLite on it, then
        ''' rewrites and prunes PM_Models. Returns True when the SQL has been issued and False if
        ''' anything inside the Try throws. When no legacy file matches, nothing is copied and the
        ''' updates run against whatever database already sits at the new path.
        ''' </summary>
        Public Function MigratePLAXISLE21DBToCONNECTCurrent() As Boolean
            ' Application.UserAppDataPath has the form
            ' base\CompanyName\ProductName\ProductVersion. The two cuts below drop the version and
            ' product segments, so ...\Roaming\Co\App\1.0 becomes ...\Roaming\Co.
            Dim currentVersion As String = Application.UserAppDataPath
            ' These cuts run before the Try, so a path with fewer than two backslashes makes
            ' Substring(0, -1) throw to the caller.
            currentVersion = currentVersion.Substring(0, currentVersion.LastIndexOf("\"))
            currentVersion = currentVersion.Substring(0, currentVersion.LastIndexOf("\"))
            ' PLE21 ends up equal to the target folder. It is used only through GetDirectoryName,
            ' which yields the company folder searched below.
            Dim PLE21 As String = currentVersion & "\PRINOTEC LE CONNECT Edition"
            currentVersion += "\PRINOTEC LE CONNECT Edition"
            ' CreateDirectory also creates any missing parent folders.
            If Not IO.Directory.Exists(currentVersion) Then
                IO.Directory.CreateDirectory(currentVersion)
            End If

            ' Repointed before the copy loop. If the loop throws, the setting keeps the new path
            ' while the closed connection is not reopened; MigrateRENLELOR10DBToCONNECTCurrent
            ' repoints only after copying.
            GlobalSettings.SYMENIA_Config.ProjectDatabaseName = currentVersion & "\" & DB_FILENAME
            ' The connection is closed and finalizers are forced to run, so file handles held by
            ' unreachable objects are released before the database file is overwritten below.
            SVManagerDBFunctions.SQLite.Close()
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Try
                'Move PLE database from "PRINOTEC LE 21" to "PRINOTEC LE CONNECT Edition"
                'Search all versions of RENLELOR or PRINOTEC in case user has non-standard version
                For Each folder As String In IO.Directory.EnumerateFiles(IO.Path.GetDirectoryName(PLE21), "PLAXISLE21.db3", IO.SearchOption.AllDirectories)
                    ' The search walks every subfolder of the company folder, so several files can
                    ' match. For each match the current target is first copied to DB_FILENAME_BK
                    ' and then overwritten. With matches A then B, the target ends as B and the
                    ' _BK file holds A, not the database that was there before the call.
                    If (IO.File.Exists(currentVersion & "\" & DB_FILENAME)) Then
                        IO.File.Copy(currentVersion & "\" & DB_FILENAME,
                                             currentVersion & "\" & DB_FILENAME & "_BK", True)
                    End If
                    ' Overwrite is allowed. Despite its name, folder holds a full file path
                    ' returned by EnumerateFiles.
                    IO.File.Copy(folder, currentVersion & "\" & DB_FILENAME, True)
                Next

                ' The shared instance is replaced by a new connection opened on
                ' ProjectDatabaseName, which now names the copied file.
                SVManagerDBFunctions.SQLite = New SQLiteDBFunctions(GlobalSettings.SYMENIA_Config.ProjectDatabaseName, GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER)
                With SVManagerDBFunctions.SQLite
                    Dim filePath As String
                    ''update the DB with this new path
                    Dim OLEPath() As String = {Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\Bentley\Geotechnical\PRINOTEC LE CONNECT Edition V21", Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\RENLELOR CONNECT Edition V10"}
                    ' The local shadows the property of the same name; Me. makes the right-hand
                    ' side read the property.
                    Dim PublicFolderPath As String = Me.PublicFolderPath
                    Dim newPath As String
                    For Each filePath In OLEPath
                        ' Rewrites the old public-folder prefix to PublicFolderPath. Single quotes
                        ' are doubled so paths containing ' stay valid SQL literals, and a Nothing
                        ' PublicFolderPath just strips the prefix. Example: with CommonDocuments
                        ' "C:\Users\Public\Documents" and PublicFolderPath "P:\Models",
                        ' "C:\Users\Public\Documents\RENLELOR CONNECT Edition V10\A\m1" becomes
                        ' "P:\Models\A\m1". The WHERE matches without regard to case through
                        ' UPPER. REPLACE matches case exactly and replaces every occurrence in the
                        ' value.
                        newPath = "UPDATE PM_Models SET Model_FilePathAndName = REPLACE(Model_FilePathAndName, '" & filePath.Replace("'", "''") & "','" & If(PublicFolderPath, "").Replace("'", "''") & "' ) WHERE Model_GUID IN (SELECT m.model_guid FROM PM_Models m WHERE UPPER(m.Model_FilePathAndName) LIKE '" & filePath.ToUpper.Replace("'", "''") & "%');"
                        ' Both prefixes are applied in turn to the same table; a path that matches
                        ' neither prefix is left unchanged.
                        .DBModify(newPath, True)
                    Next

                    'Delete all static, LE and hydrologic models and the consolidation analyses from the PM_MODELS table
                    Dim deleteStaticModels As String = "DELETE FROM PM_Models WHERE model_GUID IN (SELECT m.Model_GUID FROM PM_Models m WHERE m.Model_DistributionModel = -1 AND  (m.Model_Solver = 0 OR m.Model_Solver = 2) UNION Select Model_GUID FROM (SELECT m.Model_GUID, count(p.Model_GUID) as 'consolidation' FROM PM_Models m, PM_ModelProcess p WHERE m.Model_GUID = p.Model_GUID AND m.Model_Solver = 1 AND m.Model_DistributionModel = -1 AND m.Model_ApplicationID = 3 GROUP BY p.Model_GUID) a WHERE a.consolidation = 1);"

                    ' Removes two kinds of rows. The first is any model with
                    ' Model_DistributionModel -1 and Model_Solver 0 or 2. The second is any
                    ' Model_Solver 1 model with Model_DistributionModel -1 and Model_ApplicationID
                    ' 3 that has exactly one PM_ModelProcess row. Solver 1 models with two or more
                    ' process rows are kept, and so are those with none, since the inner join
                    ' never counts them.
                    .DBModify(deleteStaticModels, True)
                End With

                ' True means both statements were issued without an exception; the return value of
                ' DBModify is not checked.
                Return True

            Catch ex As Exception
                ' Any failure while copying, reopening or running the SQL ends here, and the
                ' exception itself is discarded.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Works like MigratePLAXISLE21DBToCONNECTCurrent with three differences: it searches for
        ''' RenleLor10.db3 and also copies a matching ini file, it repoints ProjectDatabaseName only
        ''' after the copies, and it rewrites a single public-folder prefix.
        ''' </summary>
        Public Function MigrateRENLELOR10DBToCONNECTCurrent() As Boolean

            ' Same two cuts as in MigratePLAXISLE21DBToCONNECTCurrent, giving the company folder
            ' above the product folder. A path with too few backslashes throws here, outside the
            ' Try.
            Dim currentVersion As String = Application.UserAppDataPath
            currentVersion = currentVersion.Substring(0, currentVersion.LastIndexOf("\"))
            currentVersion = currentVersion.Substring(0, currentVersion.LastIndexOf("\"))
            ' SV10 is used only through GetDirectoryName, so the search root is the same company
            ' folder that holds the target.
            Dim SV10 As String = currentVersion & "\RENLELOR CONNECT Edition"
            currentVersion += "\PRINOTEC LE CONNECT Edition"
            If Not IO.Directory.Exists(currentVersion) Then
                IO.Directory.CreateDirectory(currentVersion)
            End If

            ' Closed, with finalizers forced to run, so file handles on the target are released
            ' before it is overwritten.
            SVManagerDBFunctions.SQLite.Close()
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Try

                'Move SV10 database from "RENLELOR 10" to "RENLELOR CONNECT Edition"
                'Search all versions of RENLELOR or PRINOTEC in case user has non-standard version
                For Each folder As String In IO.Directory.EnumerateFiles(IO.Path.GetDirectoryName(SV10), "RenleLor10.db3", IO.SearchOption.AllDirectories)
                    ' Same backup-then-overwrite for each match as in
                    ' MigratePLAXISLE21DBToCONNECTCurrent, so the last match enumerated wins and
                    ' _BK holds the one before it.
                    If (IO.File.Exists(currentVersion & "\" & DB_FILENAME)) Then
                        IO.File.Copy(currentVersion & "\" & DB_FILENAME, currentVersion & "\" & DB_FILENAME & "_BK", True)
                    End If
                    ' The target always takes the name DB_FILENAME, whatever the source file was
                    ' called.
                    IO.File.Copy(folder, currentVersion & "\" & DB_FILENAME, True)
                    'Save a copy of the 10 ini file in the 21 folder
                    If (IO.File.Exists(folder.Replace("10.db3", "10.ini"))) Then
                        ' folder.Replace swaps every "10.db3" in the full path, so
                        ' "...\RenleLor10.db3" gives "...\RenleLor10.ini". The target name is
                        ' derived from DB_FILENAME the same way.
                        IO.File.Copy(folder.Replace("10.db3", "10.ini"), currentVersion & "\" & DB_FILENAME.Replace("21.db3", "21.ini"), True)
                    End If

                Next

                ' Repoint and reopen only after the copies. The old connection was closed before
                ' them, so its file handle is released before a new one opens.
                GlobalSettings.SYMENIA_Config.ProjectDatabaseName = currentVersion & "\" & DB_FILENAME

                ' Runs only after the whole loop completes without throwing, so the new connection
                ' opens on the target path once all copies have finished.
                SVManagerDBFunctions.SQLite = New SQLiteDBFunctions(GlobalSettings.SYMENIA_Config.ProjectDatabaseName, GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER)

                With SVManagerDBFunctions.SQLite
                    ' Only this one prefix is rewritten here, where
                    ' MigratePLAXISLE21DBToCONNECTCurrent rewrites two; quoting and case rules are
                    ' the same as there.
                    Dim filePath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\RENLELOR CONNECT Edition V10"
                    ' The local shadows the property; Me. reads the property itself.
                    Dim PublicFolderPath As String = Me.PublicFolderPath
                    ''update the DB with this new path
                    Dim newPath As String = "UPDATE PM_Models SET Model_FilePathAndName = REPLACE(Model_FilePathAndName, '" & filePath.Replace("'", "''") & "','" & If(PublicFolderPath, "").Replace("'", "''") & "' ) WHERE Model_GUID IN (SELECT m.model_guid FROM PM_Models m WHERE UPPER(m.Model_FilePathAndName) LIKE '" & filePath.ToUpper.Replace("'", "''") & "%');"
                    .DBModify(newPath, True)


                    'Delete all static, LE and hydrologic models and the consolidation analyses from the PM_MODELS table
                    Dim deleteStaticModels As String = "DELETE FROM PM_Models WHERE model_GUID IN (SELECT m.Model_GUID FROM PM_Models m WHERE m.Model_DistributionModel = -1 AND  (m.Model_Solver = 0 OR m.Model_Solver = 2) UNION Select Model_GUID FROM (SELECT m.Model_GUID, count(p.Model_GUID) as 'consolidation' FROM PM_Models m, PM_ModelProcess p WHERE m.Model_GUID = p.Model_GUID AND m.Model_Solver = 1 AND m.Model_DistributionModel = -1 AND m.Model_ApplicationID = 3 GROUP BY p.Model_GUID) a WHERE a.consolidation = 1);"

                    ' Same two-part delete as in MigratePLAXISLE21DBToCONNECTCurrent, run after
                    ' the path rewrite.
                    .DBModify(deleteStaticModels, True)

                End With

                ' Returned without checking the results of DBModify.
                Return True

            Catch ex As Exception
                ' If the loop throws, ProjectDatabaseName is still the old one and the connection
                ' has been closed.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Copies the legacy soils database into MODEL_BASE_FOLDER under Documents, then points
        ''' SV5DatabaseFileName and the soils database's project folder at the new location. It then
        ''' reports whether a legacy ALL_PROJECTS_FOLDER exists. Returns False on Cancel or when
        ''' there is no legacy projects folder, and throws InvalidDataException when the
        ''' project-folder update fails.
        ''' </summary>
        Private Function MigrateSVSOILS21DataToCONNECTCurrent(owner As IWin32Window) As Boolean
            'Add the database and if user wants, migrate the projects \ All Projects folder

            Dim NewSYMENIAProjectDataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\PRINOTEC LE 21\"
            Dim NewSYMENIAProjectsBaseFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\" & MODEL_BASE_FOLDER & "\"

            ' The base folder is created even when nothing is copied afterwards.
            If Not IO.Directory.Exists(NewSYMENIAProjectsBaseFolder) Then
                IO.Directory.CreateDirectory(NewSYMENIAProjectsBaseFolder)
            End If

            ' Without the legacy soils database the copy is skipped, but the projects-folder check
            ' below still decides the result.
            If IO.File.Exists(NewSYMENIAProjectDataFolder & SVSOILS_DB_FILENAME_SV21) Then
                ' Defaults to Yes, so a missing target is copied without asking; the overwrite
                ' question appears only when the target already exists.
                Dim sdr As DialogResult = Windows.Forms.DialogResult.Yes
                If IO.File.Exists(NewSYMENIAProjectsBaseFolder & SVSOILS_DB_FILENAME) Then
                    sdr = MessageBox.Show(owner, "RenleLor Soils database already exists, do you wish to overwrite?", MIGRATE_FROM_PLAXISLE21, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
                End If
                ' Cancel returns before the projects-folder step, so the caller gets False even if
                ' the legacy projects folder exists.
                If sdr = DialogResult.Cancel Then
                    Return False
                End If
                ' No falls through: the existing soils database and SV5DatabaseFileName are kept,
                ' and the projects-folder step still runs.
                If sdr = DialogResult.Yes Then
                    IO.File.Copy(NewSYMENIAProjectDataFolder & SVSOILS_DB_FILENAME_SV21, NewSYMENIAProjectsBaseFolder & SVSOILS_DB_FILENAME, True)
                    ' SV5DatabaseFileName is set by all three helpers, whichever legacy edition
                    ' the copy came from, and it is set before the project-folder update runs.
                    SV5DatabaseFileName = NewSYMENIAProjectsBaseFolder & SVSOILS_DB_FILENAME
                    'Check if the project folder doesn't exist or doesn't hold a valid value
                    If Not RenleLor5.DBController.Instance.DBModify(RenleLor5.SQLprovider.UpdateProjectFolder(NewSYMENIAProjectDataFolder, NewSYMENIAProjectsBaseFolder)) Then
                        'Not a valid connection
                        Throw New IO.InvalidDataException(System.Reflection.MethodBase.GetCurrentMethod.Name & " failure: cannot Update project folder!")
                    End If
                End If
            End If

            ' Only the empty target projects directory is created; no project files are copied
            ' here, and an existing target is left as it is.
            Dim modelBaseDirectory As String = NewSYMENIAProjectsBaseFolder & ALL_PROJECTS_FOLDER
            If IO.Directory.Exists(NewSYMENIAProjectDataFolder & ALL_PROJECTS_FOLDER) Then
                If Not IO.Directory.Exists(modelBaseDirectory) Then
                    IO.Directory.CreateDirectory(modelBaseDirectory)
                End If
                ' True only when the legacy projects folder exists, whether or not the soils
                ' database was copied.
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Same steps as MigrateSVSOILS21DataToCONNECTCurrent for the SVSOILS_DB_FILENAME_SV10
        ''' source, with one addition. After the project-folder update succeeds, a .cache file
        ''' beside the legacy database is copied beside the new one.
        ''' </summary>
        Private Function MigrateSVSOILS10DataToCONNECTCurrent(owner As IWin32Window) As Boolean
            'Add the database and if user wants, migrate the projects \ All Projects folder

            Dim NewSYMENIAProjectDataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\RENLELOR 10\"
            Dim NewSYMENIAProjectsBaseFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\" & MODEL_BASE_FOLDER & "\"

            If Not IO.Directory.Exists(NewSYMENIAProjectsBaseFolder) Then
                IO.Directory.CreateDirectory(NewSYMENIAProjectsBaseFolder)
            End If

            If IO.File.Exists(NewSYMENIAProjectDataFolder & SVSOILS_DB_FILENAME_SV10) Then
                ' Yes by default, so the copy proceeds silently when no soils database exists at
                ' the target yet.
                Dim sdr As DialogResult = Windows.Forms.DialogResult.Yes

                If IO.File.Exists(NewSYMENIAProjectsBaseFolder & SVSOILS_DB_FILENAME) Then
                    sdr = MessageBox.Show(owner, "RenleLor Soils database already exists, do you wish to overwrite?", MIGRATE_FROM_RENLELOR10, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
                End If

                ' Cancel makes the caller return False and skips the projects-folder step.
                If sdr = DialogResult.Cancel Then
                    Return False
                End If

                ' No keeps the existing target database and its cache untouched.
                If sdr = DialogResult.Yes Then

                    IO.File.Copy(NewSYMENIAProjectDataFolder & SVSOILS_DB_FILENAME_SV10, NewSYMENIAProjectsBaseFolder & SVSOILS_DB_FILENAME, True)

                    ' Assigned before the project-folder update, and again by the other two
                    ' helpers for their sources.
                    SV5DatabaseFileName = NewSYMENIAProjectsBaseFolder & SVSOILS_DB_FILENAME
                    'Check if the project folder doesn't exist or doesn't hold a valid value
                    If Not RenleLor5.DBController.Instance.DBModify(RenleLor5.SQLprovider.UpdateProjectFolder(NewSYMENIAProjectDataFolder, NewSYMENIAProjectsBaseFolder)) Then
                        'Not a valid connection
                        Throw New IO.InvalidDataException(System.Reflection.MethodBase.GetCurrentMethod.Name & " failure: cannot Update project folder!")
                    End If

                    'Copy the cache file
                    If IO.File.Exists((NewSYMENIAProjectDataFolder & SVSOILS_DB_FILENAME_SV10).Replace(".db3", ".cache")) Then
                        ' The cache names come from replacing every ".db3" in the full path, so
                        ' D:\Docs\Legacy\Soils.db3 gives D:\Docs\Legacy\Soils.cache. The target
                        ' name is derived from SVSOILS_DB_FILENAME the same way, and a missing
                        ' source cache is simply skipped.
                        IO.File.Copy((NewSYMENIAProjectDataFolder & SVSOILS_DB_FILENAME_SV10).Replace(".db3", ".cache"), (NewSYMENIAProjectsBaseFolder & SVSOILS_DB_FILENAME).Replace(".db3", ".cache"), True)
                    End If

                End If
            End If

            ' Only the target directory is created; its contents are not copied here.
            Dim modelBaseDirectory As String = NewSYMENIAProjectsBaseFolder & ALL_PROJECTS_FOLDER
            If IO.Directory.Exists(NewSYMENIAProjectDataFolder & ALL_PROJECTS_FOLDER) Then
                If Not IO.Directory.Exists(modelBaseDirectory) Then
                    IO.Directory.CreateDirectory(modelBaseDirectory)
                End If
                ' True only when the legacy projects folder exists, independent of whether the
                ' soils database was copied.
                Return True
            End If


            Return False
        End Function

        ''' <summary>
        ''' Same as MigrateSVSOILS10DataToCONNECTCurrent, including the .cache copy, but reading
        ''' SVSOILS_DB_FILENAME_SV5 from its own Documents subfolder and titling the overwrite
        ''' prompt with MIGRATE_FROM_LANROREN5.
        ''' </summary>
        Private Function MigrateSVSOILS5DataToCONNECTCurrent(owner As IWin32Window) As Boolean
            'Add the database and if user wants, migrate the projects \ All Projects folder

            Dim NewSYMENIAProjectDataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\LANROREN 5\"
            Dim NewSYMENIAProjectsBaseFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\" & MODEL_BASE_FOLDER & "\"

            If Not IO.Directory.Exists(NewSYMENIAProjectsBaseFolder) Then
                IO.Directory.CreateDirectory(NewSYMENIAProjectsBaseFolder)
            End If

            If IO.File.Exists(NewSYMENIAProjectDataFolder & SVSOILS_DB_FILENAME_SV5) Then
                ' Yes by default; the overwrite prompt appears only when the target database
                ' already exists.
                Dim sdr As DialogResult = Windows.Forms.DialogResult.Yes
                If IO.File.Exists(NewSYMENIAProjectsBaseFolder & SVSOILS_DB_FILENAME) Then
                    sdr = MessageBox.Show(owner, "RenleLor Soils database already exists, do you wish to overwrite?", MIGRATE_FROM_LANROREN5, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
                End If
                ' Cancel returns False before the projects-folder check.
                If sdr = DialogResult.Cancel Then
                    Return False
                End If
                If sdr = DialogResult.Yes Then
                    IO.File.Copy(NewSYMENIAProjectDataFolder & SVSOILS_DB_FILENAME_SV5, NewSYMENIAProjectsBaseFolder & SVSOILS_DB_FILENAME, True)
                    ' Set before the project-folder update, which must succeed or the method
                    ' throws InvalidDataException.
                    SV5DatabaseFileName = NewSYMENIAProjectsBaseFolder & SVSOILS_DB_FILENAME
                    'Check if the project folder doesn't exist or doesn't hold a valid value
                    If Not RenleLor5.DBController.Instance.DBModify(RenleLor5.SQLprovider.UpdateProjectFolder(NewSYMENIAProjectDataFolder, NewSYMENIAProjectsBaseFolder)) Then
                        'Not a valid connection
                        Throw New IO.InvalidDataException(System.Reflection.MethodBase.GetCurrentMethod.Name & " failure: cannot Update project folder!")
                    End If
                    'Copy the cache file
                    If IO.File.Exists((NewSYMENIAProjectDataFolder & SVSOILS_DB_FILENAME_SV5).Replace(".db3", ".cache")) Then
                        ' Both cache paths come from replacing ".db3" throughout the full source
                        ' and target paths; a missing source cache is skipped.
                        IO.File.Copy((NewSYMENIAProjectDataFolder & SVSOILS_DB_FILENAME_SV5).Replace(".db3", ".cache"), (NewSYMENIAProjectsBaseFolder & SVSOILS_DB_FILENAME).Replace(".db3", ".cache"), True)
                    End If

                End If
            End If

            Dim modelBaseDirectory As String = NewSYMENIAProjectsBaseFolder & ALL_PROJECTS_FOLDER
            If IO.Directory.Exists(NewSYMENIAProjectDataFolder & ALL_PROJECTS_FOLDER) Then
                If Not IO.Directory.Exists(modelBaseDirectory) Then
                    IO.Directory.CreateDirectory(modelBaseDirectory)
                End If
                ' True only when the legacy projects folder exists.
                Return True
            End If


            Return False
        End Function


#End Region

#Region "Used By Config"

        ''' <summary>
        ''' Maps a path under PublicFolderPath\PublicModels to the same relative path under
        ''' PublicModelResultPath and makes sure that directory exists. Other paths, Nothing and
        ''' empty strings are returned unchanged. Example: with PublicFolderPath P:\Shared and
        ''' PublicModelResultPath C:\Out, P:\Shared\PublicModels\Proj1 gives C:\Out\Proj1, which is
        ''' created if missing.
        ''' </summary>
        Public Function ReplacePublicModelFolderWithLocalOutputFolder(ByVal folderToUpdate As String) As String
            ' StartsWith here is case-sensitive and culture-aware, and it throws
            ' ArgumentNullException when PublicFolderPath is Nothing.
            If Not String.IsNullOrEmpty(folderToUpdate) AndAlso folderToUpdate.StartsWith(PublicFolderPath) Then
                'folderToUpdate is a model in the network publicModel location
                'We replace the public models folder with the public model result path

                folderToUpdate = folderToUpdate.Replace(System.IO.Path.Combine(PublicFolderPath, "PublicModels"), PublicModelResultPath)
                ' A path under PublicFolderPath but outside its PublicModels subfolder is not
                ' rewritten, yet it is still created if missing.
                If Not IO.Directory.Exists(folderToUpdate) Then
                    IO.Directory.CreateDirectory(folderToUpdate)
                End If
            End If

            Return folderToUpdate
        End Function

        'for "2 3 6 7" this will return {2,3,6,7}
        Private Function ExplodeIntegerListString(ByVal integerListString As String) As List(Of Integer)


            ' Nothing, empty and whitespace-only input all give an empty list.
            If String.IsNullOrWhiteSpace(integerListString) Then
                Return New List(Of Integer)
            End If

            ' Split() with no arguments splits on each whitespace character and keeps empty
            ' entries. So "2  3" with two spaces gives "2", "" and "3", and a leading or trailing
            ' space yields an empty first or last entry.
            Dim splitted As New List(Of String)(integerListString.Split())

            Try
                ' Conversion is all-or-nothing. One entry that Integer.Parse rejects, including an
                ' empty one from the split above, empties the whole result, so "2  3" reads back
                ' as an empty list.
                Return splitted.ConvertAll(Of Integer)(Function(ByVal str As String) Integer.Parse(str))
            Catch ex As Exception
                Return New List(Of Integer)  'empty list
            End Try

        End Function

#End Region

#End Region
#Region "XML Member Variable Wrappers and REGISTRY ACCESSORS"

        ''' <summary>
        ''' XmlIgnore keeps this out of the Xml-saved configuration. The value is read from the
        ''' registry on every access, and there is no setter.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property AllowUserLicenseOverride As Boolean
            Get
                Return ReadRegistryKeyAllowUserLicenseOverride()
            End Get
        End Property

        ''' <summary>
        ''' The empty setter discards assignments. The value read comes from the version key that
        ''' the FlexPDE_Solver_Path setter writes.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property FlexPDE_Version As Integer
            Get
                Return ReadRegistryKeyFlexPDEVersion()
            End Get
            Set(value As Integer)

            End Set
        End Property

        ''' <summary>
        ''' NOTE: setting this updates the registry key with this new value
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property FlexPDE_Solver_Path As String
            Get
                Return (ReadRegistryKeyFlexPDEPath())
            End Get
            Set(value As String)

                'Never trust input:
                Dim DoesOldFileExist As Boolean = IO.File.Exists(ReadRegistryKeyFlexPDEPath())
                ' Decides the write below. When both files exist, neither exists, or only the new
                ' one exists, the path is written. Only an existing old file with a missing new
                ' one skips the write, so a working path is not replaced by a broken one.
                Dim DoesNewFileExist As Boolean = IO.File.Exists(value)

                'Try updating it if the path changes, regardless of file existence or not
                If (DoesOldFileExist = DoesNewFileExist) OrElse DoesNewFileExist Then
                    'Except if file existence changes from true to false
                    WriteRegistryKey(REGKEY_FLEXPDE_PATH, value)
                End If

                'Figure out the version of FlexPDE and store in the registry
                Dim ft = value.LastIndexOf("FlexPDE")
                ' The version is the single character right after the last occurrence of the
                ' seven-character marker text, and LastIndexOf matches case exactly. Example: if
                ' the text after the last match begins with "8\", the key gets "8". A non-digit
                ' there makes CInt throw InvalidCastException after the path key has already been
                ' written.
                If ft <> -1 AndAlso value.Length > ft + 7 Then
                    WriteRegistryKey(REGKEY_FLEXPDE_VERSION, CInt(value.Substring(ft + 7, 1)).ToString)
                Else
                    ' When the marker is absent, or nothing follows it, "7" is stored as the
                    ' version.
                    WriteRegistryKey(REGKEY_FLEXPDE_VERSION, "7")
                End If

            End Set
        End Property

        ''' <summary>
        ''' NOTE: setting this updates the registry key with this new value
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>we shouldn't think of this as a runtime app variable but rather an app setting regarding how to save app settings persistently IF the user has checked NOT to SAVE on exit</remarks>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property Persistence As String
            Get
                ' Read with USER_WITH_ADMIN_DEFAULT behaviour and Nothing as the fallback
                ' argument. The setter writes whatever string it is given, without checks.
                Return ReadRegistryKey(REGKEY_PERSISTENCE, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Nothing)
            End Get
            Set(value As String)
                WriteRegistryKey(REGKEY_PERSISTENCE, value)
            End Set
        End Property

        ''' <summary>
        ''' Joins the PackForRegistry text of each suite with "|", skipping suites that pack to an
        ''' empty string; packs "a", "" and "b" give "a|b", and a Nothing list gives "".
        ''' ParseApplicationOptionsV3 splits on the same character, so a packed entry that itself
        ''' contains "|" comes back split in two.
        ''' </summary>
        Private Function PackApplicationOptionsV3(ByVal l As List(Of ApplicationSuite)) As String
            If l Is Nothing Then
                Return ""
            End If

            Dim sb As New System.Text.StringBuilder()
            ' The separator goes only between kept entries, so skipped suites leave no "||" gaps
            ' and there is no leading pipe.
            Dim append_pipe As Boolean = False  'true after first appendage
            For Each app As ApplicationSuite In l
                Dim str As String = app.PackForRegistry()
                If str.Length = 0 Then
                    'can't flatten this particular entry for some reason
                    Continue For
                End If

                If append_pipe Then
                    sb.Append("|")
                End If
                sb.Append(str)
                append_pipe = True

            Next

            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Inverse of PackApplicationOptionsV3. Each pipe-separated piece goes through
        ''' ApplicationSuite.ParseFromRegistry, and pieces that yield Nothing are dropped, so one
        ''' bad entry does not lose the others.
        ''' </summary>
        Private Function ParseApplicationOptionsV3(ByVal str As String) As List(Of ApplicationSuite)

            Dim l As New List(Of ApplicationSuite)
            If str Is Nothing OrElse str.Length = 0 Then
                Return l
            End If

            ' StringSplitOptions.None keeps empty pieces; they are still passed to
            ' ParseFromRegistry, which decides whether they yield a suite.
            Dim strings As String() = str.Split(New String() {"|"}, StringSplitOptions.None)
            For Each substring As String In strings
                Dim app_suite As ApplicationSuite = ApplicationSuite.ParseFromRegistry(substring)
                If app_suite IsNot Nothing Then
                    l.Add(app_suite)
                End If
            Next substring

            Return l

        End Function

        ''' <summary>
        ''' NOTE: setting this updates the registry key with this new value
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property displayApplicationOptionsV3() As List(Of ApplicationSuite)
            Get
                ' Parsed fresh from the registry on each read. Changes to the returned list have
                ' no lasting effect until the list is assigned back through the setter.
                Dim l As List(Of ApplicationSuite) = ParseApplicationOptionsV3(ReadRegistryKey(REGKEY_DISPLAY_APPLICATION_OPTIONS_V3, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, ""))
                Return l
            End Get
            Set(ByVal value As List(Of ApplicationSuite))
                ' The whole list is packed into one key value; assigning Nothing writes an empty
                ' string.
                WriteRegistryKey(REGKEY_DISPLAY_APPLICATION_OPTIONS_V3, PackApplicationOptionsV3(value))
                Return
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()>
        Public Property displayMultipleModules() As Boolean
            Get
                ' Stored as Boolean.ToString text, "True" or "False"; True is passed as the
                ' fallback argument of the read.
                Return ReadRegistryKeyAsBoolean(REGKEY_DISPLAY_MULTIPLE_MODULES, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)
            End Get
            Set(ByVal value As Boolean)
                WriteRegistryKey(REGKEY_DISPLAY_MULTIPLE_MODULES, value.ToString)
            End Set
        End Property


        ''' <summary>
        ''' Written as the enum member name, so SortOrder.Descending is stored as "Descending";
        ''' parsing it back is left to ReadRegistryKeyDisplaySortOrder.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property displaySortOder() As SortOrder
            Get
                Return ReadRegistryKeyDisplaySortOrder()
            End Get
            Set(ByVal value As SortOrder)
                WriteRegistryKey(REGKEY_DISPLAY_SORT_ORDER, value.ToString)
            End Set
        End Property

        ''' <summary>
        ''' Written as decimal text. The primary and secondary sort-column keys are independent, and
        ''' nothing here stops both from holding the same column.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property displaySortColumn() As Integer
            Get
                Return ReadRegistryKeyDisplaySortColumn()
            End Get
            Set(ByVal value As Integer)
                WriteRegistryKey(REGKEY_DISPLAY_SORT_COLUMN, value.ToString)
            End Set
        End Property

        ''' <summary>
        ''' Stored in its own key in the same decimal form as displaySortColumn and read back by
        ''' ReadRegistryKeyDisplaySortColumnSecondary.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property displaySortColumnSecondary() As Integer
            Get
                Return ReadRegistryKeyDisplaySortColumnSecondary()
            End Get
            Set(ByVal value As Integer)
                WriteRegistryKey(REGKEY_DISPLAY_SORT_COLUMN_SECONDARY, value.ToString)
            End Set
        End Property

        ''' <summary>
        ''' Stored as space-separated integers, so {2,3,6,7} becomes "2 3 6 7". A Nothing or empty
        ''' list writes "", which reads back as an empty list, and the getter returns a new list on
        ''' each read.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property displayModelOriginOptionsV2() As List(Of Integer)
            Get
                Dim l As List(Of Integer) = ExplodeIntegerListString(ReadRegistryKey(REGKEY_DISPLAY_MODEL_ORIGIN_OPTIONS_V2, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, ""))
                Return l
            End Get
            Set(ByVal value As List(Of Integer))
                Dim str As String = ""
                If value IsNot Nothing Then
                    ' Joining with exactly one space gives the single-separator form that
                    ' ExplodeIntegerListString can read back.
                    str = String.Join(" ", value)
                End If

                WriteRegistryKey(REGKEY_DISPLAY_MODEL_ORIGIN_OPTIONS_V2, str)
                Return
            End Set
        End Property

        ''' <summary>
        ''' Same space-separated integer format and round trip as displayModelOriginOptionsV2, kept
        ''' in its own registry key.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property displayModelCategoryOptionsV2() As List(Of Integer)
            Get
                Dim l As List(Of Integer) = ExplodeIntegerListString(ReadRegistryKey(REGKEY_DISPLAY_MODEL_CATEGORY_OPTIONS_V2, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, ""))
                Return l
            End Get
            Set(ByVal value As List(Of Integer))
                Dim str As String = ""
                If value IsNot Nothing Then
                    str = String.Join(" ", value)
                End If

                WriteRegistryKey(REGKEY_DISPLAY_MODEL_CATEGORY_OPTIONS_V2, str)
                Return
            End Set
        End Property

        ''' <summary>
        ''' Same space-separated integer format and round trip as displayModelOriginOptionsV2, kept
        ''' in its own registry key.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property displayModelSystemOptionsV2() As List(Of Integer)
            Get
                Dim l As List(Of Integer) = ExplodeIntegerListString(ReadRegistryKey(REGKEY_DISPLAY_MODEL_SYSTEM_OPTIONS_V2, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, ""))
                Return l
            End Get
            Set(ByVal value As List(Of Integer))
                Dim str As String = ""
                If value IsNot Nothing Then
                    str = String.Join(" ", value)
                End If

                WriteRegistryKey(REGKEY_DISPLAY_MODEL_SYSTEM_OPTIONS_V2, str)
                Return
            End Set
        End Property

        ''' <summary>
        ''' Same space-separated integer format and round trip as displayModelOriginOptionsV2, kept
        ''' in its own registry key.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property displayModelTypeOptionsV2() As List(Of Integer)
            Get
                Dim l As List(Of Integer) = ExplodeIntegerListString(ReadRegistryKey(REGKEY_DISPLAY_MODEL_TYPE_OPTIONs_V2, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, ""))
                Return l
            End Get
            Set(ByVal value As List(Of Integer))
                Dim str As String = ""
                If value IsNot Nothing Then
                    str = String.Join(" ", value)
                End If

                WriteRegistryKey(REGKEY_DISPLAY_MODEL_TYPE_OPTIONs_V2, str)
                Return
            End Set

        End Property

        ''' <summary>
        ''' Written as the MODEL_RECENT member name; converting it back is done by
        ''' ReadRegistryKeyDisplayModelRecentOption.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property displayModelRecentOption() As SYMENIAProjectAndModel.MODEL_RECENT
            Get
                Return ReadRegistryKeyDisplayModelRecentOption()
            End Get
            Set(ByVal value As SYMENIAProjectAndModel.MODEL_RECENT)
                WriteRegistryKey(REGKEY_DISPLAY_MODEL_RECENT_OPTION, value.ToString)
            End Set
        End Property

        ''' <summary>
        ''' Same space-separated integer format and round trip as displayModelOriginOptionsV2, kept
        ''' in its own registry key.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property displayModelSolverOptionsV2() As List(Of Integer)
            Get
                Dim l As List(Of Integer) = ExplodeIntegerListString(ReadRegistryKey(REGKEY_DISPLAY_MODEL_SOLVER_OPTIONS_V2, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, ""))
                Return l
            End Get
            Set(ByVal value As List(Of Integer))
                Dim str As String = ""
                If value IsNot Nothing Then
                    str = String.Join(" ", value)
                End If

                WriteRegistryKey(REGKEY_DISPLAY_MODEL_SOLVER_OPTIONS_V2, str)
                Return
            End Set
        End Property

#End Region

    End Class

End Namespace
