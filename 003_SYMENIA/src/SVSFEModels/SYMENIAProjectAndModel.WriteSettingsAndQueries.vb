' Persists user settings and reorders projects and models through SVManagerDBFunctions, and
' answers lookups and display filters over the in-memory ProjectDic, ModelDic, ProjectLists and
' ModelGroupList. Several lookups walk a project's GUID list in ProjectDic and then index
' ModelDic, so the two dictionaries must be changed together, as RemoveAllFileReferences does. The
' Write methods turn any database exception into an error dialog and a False result. The
' ModelMatches filters read the display options held in GlobalSettings.SYMENIA_Config, and each
' one accepts every model when its selection is empty.
Option Infer On

Imports System.IO
Imports System.Xml
Imports DotSpatial.Projections
Imports LZ4
Imports Newtonsoft.Json
Imports SV.SVCommon
Imports SV.SVCommon.ProgressBarWithTextFormat
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SYMENIABaseClass
Imports SYMENIA.SYMENIAUtilities
Imports System.Data.SQLite
Imports SQLite_Connection_Pooling
Imports System.Text.RegularExpressions
Imports SYMENIA.SVSFEModels.SYMENIAProjectAndModel
Imports SYMENIA.SYMENIAOnlineDB.OneDBSync
Imports System.Data.Common
Imports SYMENIA.SYMENIAOnlineDB
Imports Ionic.Zip
Imports System.Management

Namespace SVSFEModels

    Partial Public Class SYMENIAProjectAndModel
        Implements ICloneable

        ' <Xml.Serialization.XmlArray("Project_Lists")>
        ' <Xml.Serialization.XmlArrayItem(GetType(OneProject), ElementName:="Project")>
        ' Public ProjectLists As ArrayList

        ''' <summary>
        ''' Maps a project ID to the GUIDs of its models. Every GUID listed here is expected to be a
        ''' key in ModelDic.
        ''' </summary>
        ' <Xml.Serialization.XmlIgnore> Public ProjectDic As Dictionary(Of String, List(Of Guid))

        ' <Xml.Serialization.XmlIgnore> Public WatchFolders As List(Of String)
        ' <Xml.Serialization.XmlIgnore> Public SearchFolders As List(Of String)

        ' <Xml.Serialization.XmlIgnore> Public ProjectMappingDic As Dictionary(Of String, OneProjectPathMapping)

        ' <Xml.Serialization.XmlArray("ModelGroup_List")>
        ' <Xml.Serialization.XmlArrayItem(GetType(OneModelGroup), ElementName:="ModelGroup")>
        ' Public ModelGroupList As ArrayList


        Public Function WriteWatchingFolderInDB() As Boolean
            ' Any exception from the insert is shown in an error dialog titled with the translated
            ' software name and becomes False, so callers only ever see the Boolean.
            Try
                Return SVManagerDBFunctions.InsertWatchFolders(Me.WatchFolders)
            Catch ex As Exception
                Windows.Forms.MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(GlobalSettings.SoftwareName), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Same pattern as WriteWatchingFolderInDB, passing the whole SearchFolders list in one
        ''' call.
        ''' </summary>
        Public Function WriteSearchFolderInDB() As Boolean
            Try
                Return SVManagerDBFunctions.InsertSearchFolders(Me.SearchFolders)
            Catch ex As Exception
                Windows.Forms.MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(GlobalSettings.SoftwareName), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes a single favorite by model GUID, with the same dialog-and-False handling on
        ''' error.
        ''' </summary>
        Public Function WriteOneFavoriteInDB(ModelGUID As Guid) As Boolean
            Try
                Return SVManagerDBFunctions.InsertOneFavoriteModel(ModelGUID)
            Catch ex As Exception
                Windows.Forms.MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(GlobalSettings.SoftwareName), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Sends the whole ProjectMappingDic to the database in one call.
        ''' </summary>
        Public Function WriteProjectMappingInDB() As Boolean
            Try
                Return SVManagerDBFunctions.InsertProjectMapping(Me.ProjectMappingDic)
            Catch ex As Exception
                Windows.Forms.MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(GlobalSettings.SoftwareName), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' An empty GUID is rejected before touching the database; exceptions from the update are
        ''' caught without a dialog, unlike the Write methods.
        ''' </summary>
        Public Function UpdateProjectSequence(sqlite As SQLiteDBFunctions, aProjectGuid As Guid, newSequence As Integer) As Boolean
            If aProjectGuid = Guid.Empty Then
                Return False
            End If
            Try
                SVManagerDBFunctions.UpdateProjectSequence(aProjectGuid, newSequence, sqlite)
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Same guard and exception handling as UpdateProjectSequence, applied to the model's
        ''' sequence number.
        ''' </summary>
        Public Function UpdateModelProjectSequence(sqlite As SQLiteDBFunctions, aModelGuid As Guid, newSequence As Integer) As Boolean
            If aModelGuid = Guid.Empty Then
                Return False
            End If
            Try
                SVManagerDBFunctions.UpdateModelProjectSequence(aModelGuid, newSequence, sqlite)
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Same guard as the other sequence updates; the model GUID and number go to
        ''' UpdateModelsModelGroupOrder.
        ''' </summary>
        Public Function UpdateModelGroupSequence(sqlite As SQLiteDBFunctions, aModelGuid As Guid, newSequence As Integer) As Boolean
            If aModelGuid = Guid.Empty Then
                Return False
            End If
            Try
                SVManagerDBFunctions.UpdateModelsModelGroupOrder(aModelGuid, newSequence, sqlite)
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' A dictionary cannot be changed while For Each is enumerating it, so each removal jumps
        ''' to removeKey and restarts the While loop with a fresh enumeration. removed only becomes
        ''' True after a full pass finds no match; three models sharing one file take four passes.
        ''' </summary>
        Public Sub RemoveAllFileReferences(ByVal filePathAndName As String)
            Dim removed As Boolean = False
            While Not removed
                For Each kvp In ModelDic
                    If kvp.Value.FilePathAndName = filePathAndName Then
                        If ProjectDic.ContainsKey(kvp.Value.ProjectID) Then
                            ' The GUID is dropped from its project's list before ModelDic loses
                            ' it, which keeps every listed GUID resolvable in ModelDic.
                            ProjectDic(kvp.Value.ProjectID).Remove(kvp.Key)
                        End If
                        ModelDic.Remove(kvp.Key)
                        ' kvp still holds the key after the ModelDic removal, so the database row
                        ' is deleted for the same model.
                        DeleteOneModelFromDB(kvp.Key, filePathAndName)
                        GoTo removeKey
                    End If
                Next
                removed = True
removeKey:
            End While
        End Sub

        ''' <summary>
        ''' Walks the model's folders from the deepest upward, skipping any folder whose name
        ''' matches a system-type string, either model-type string or the model's own ID, ignoring
        ''' case. The first other folder name is the project ID; "" is returned when every folder is
        ''' skipped.
        ''' </summary>
        Public Function GetProjectIDFromModelFilePath(strModelFilePath As String, modelID As String) As String
            Dim strResults As String = ""

            Dim ModuleIDs As New List(Of String)
            Dim systypes As Array = System.Enum.GetValues(GetType(GeneralDEF.SYSTEM_TYPE))
            For Each aSysTyp As GeneralDEF.SYSTEM_TYPE In systypes
                ModuleIDs.Add(GeneralCode.GetSytemTypeStr(aSysTyp).ToUpper)
            Next
            ModuleIDs.Add(GeneralCode.GetModelType(True, True).ToUpper)
            ModuleIDs.Add(GeneralCode.GetModelType(False, True).ToUpper)
            ModuleIDs.Add(modelID.ToUpper)

            ' The root is cut off first, so a drive such as "C:\" never becomes a segment;
            ' splitting on both separators handles mixed slashes. For C:\Work\Bridge\M1\m.xml with
            ' modelID "M1", the walk skips "M1" and returns "Bridge".
            Dim root As String = Path.GetPathRoot(Path.GetDirectoryName(strModelFilePath))
            Dim split As String() = Path.GetDirectoryName(strModelFilePath).Substring(root.Count).Split(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            For d = split.Length - 1 To 0 Step -1
                Dim subF = split(d)
                If Not ModuleIDs.Contains(subF.ToUpper) Then
                    strResults = subF
                    Exit For
                End If
            Next
            Return strResults
        End Function

        Public Function GetSelectedProjectID() As String
            ' Priority is the first selected model's projectID, then the first selected project
            ' entry, then MY_PROJECT_FOLDER as the default.
            Dim aProjectID As String = SYMENIAGlobalConfig.MY_PROJECT_FOLDER
            If GlobalSettings.SYMENIA_Config.SelectedModelIDs.Count > 0 AndAlso
                    Not String.IsNullOrEmpty(GlobalSettings.SYMENIA_Config.SelectedModelIDs.Item(0).projectID) Then
                aProjectID = GlobalSettings.SYMENIA_Config.SelectedModelIDs.Item(0).projectID
            ElseIf GlobalSettings.SYMENIA_Config.SelectedProjectIDs.Length > 0 Then
                ' Project entries carry extra text after "|"; only the part before it is the ID,
                ' so "P1|x" gives "P1".
                aProjectID = GlobalSettings.SYMENIA_Config.SelectedProjectIDs(0).Split("|")(0)
            End If
            Return aProjectID
        End Function

        ''' <summary>
        ''' Get Selected project id if writeable, otherwise the latest user project id if user has writeable projects, otherwise default project id 
        ''' </summary>
        Public Function GetWriteableProjectID() As String
            ' A project absent from ProjectDic is returned unchanged.
            Dim aProjectID As String = GetSelectedProjectID()
            If ProjectDic?.ContainsKey(aProjectID) = True Then
                'Selected project and model
                Dim userModels = ProjectDic(aProjectID).
                        Select(Function(id) ModelDic.Item(id)).
                        Where(Function(m) Not IsInPublicFolder(m.FilePathAndName))
                Dim writeableModels = userModels.
                        Where(Function(m) Not m.DistributionModel)
                ' writeableModels is a subset of userModels, so this count is zero exactly when
                ' userModels is empty: the project has models, but all of them are under the
                ' public documents folder. Only then does the code fall back to the latest user
                ' project, or to MY_PROJECT_FOLDER if there is none.
                If If(writeableModels.Count > 0, writeableModels, userModels).Count() = 0 AndAlso ProjectDic(aProjectID).Count > 0 Then
                    aProjectID = GetLatestUserProject()
                    If String.IsNullOrEmpty(aProjectID) Then _
                        aProjectID = SYMENIAGlobalConfig.MY_PROJECT_FOLDER
                End If
            End If
            Return aProjectID
        End Function

        Public Function GetLatestUserProject() As String
            ' Returns "" when either dictionary is Nothing or holds no models.
            If ModelDic IsNot Nothing AndAlso ProjectDic IsNot Nothing Then
                'All user project and models
                Dim userModels = ModelDic.
                        Where(Function(m) Not IsInPublicFolder(m.Value.FilePathAndName))

                'Writable models available?
                Dim writeableModels = ModelDic.
                        Where(Function(m) Not m.Value.DistributionModel)

                'User model(s) available?
                Dim selectableModels = If(writeableModels.Count > 0, writeableModels, userModels)
                If selectableModels.Count > 0 Then
                    ' The key negates ModifyDate as an OLE Automation date, so the smallest key
                    ' belongs to the most recently modified model, and its ProjectID is returned.
                    Return selectableModels.WhereMinimized(Function(id) -id.Value.ModifyDate.ToOADate, Double.MaxValue).Value.ProjectID
                End If
            End If
            Return ""    'Found none
        End Function

        ''' <summary>
        ''' A model under the public documents folder is a public one. Where that folder is unknown
        ''' (Mono gives ""), no model is.
        ''' </summary>
        Private Shared Function IsInPublicFolder(filePath As String) As Boolean
            ' StartsWith here is case-sensitive, so a path differing from the folder only in
            ' letter case is not counted as public.
            Dim publicFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
            Return publicFolder <> "" AndAlso filePath.StartsWith(publicFolder)
        End Function

        ''' <summary>
        ''' Returns "" for an unknown project and for a project whose models are all public.
        ''' </summary>
        Public Function GetLatestProjectPath(strProjectID As String) As String
            If ProjectDic?.ContainsKey(strProjectID) = True Then
                ' project and models
                Dim userModels = ProjectDic.Item(strProjectID).Select(Function(id) ModelDic.Item(id))
                ' Models that are both non-public and not distribution models are preferred;
                ' otherwise any non-public model is used.
                Dim userModelWritables = userModels.
                        Where(Function(m) Not IsInPublicFolder(m.FilePathAndName)).
                        Where(Function(m) Not m.DistributionModel)
                Dim selectableModels = If(userModelWritables.Count > 0, userModelWritables, userModels.Where(Function(m) Not IsInPublicFolder(m.FilePathAndName)))
                ' Of the chosen set, the most recently modified model wins, through the same
                ' negated-date key as GetLatestUserProject.
                Dim aModel = If(selectableModels.Count <> 0, selectableModels.WhereMinimized(Function(id) -id.ModifyDate.ToOADate, Double.MaxValue), Nothing)
                If aModel IsNot Nothing Then
                    Dim modelParentFolder = OneModel.GetModelParentFolder(aModel.FilePathAndName)
                    Dim root As String = Path.GetPathRoot(modelParentFolder)
                    ' Segments are searched from the deepest up for one equal to the project ID,
                    ' compared case-sensitively. For parent C:\Work\Bridge\M1 and project
                    ' "Bridge", this returns "C:\" & "Work\Bridge" = C:\Work\Bridge.
                    Dim split As String() = modelParentFolder.Substring(root.Count).Split(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
                    For i = split.Length - 1 To 0 Step -1
                        Dim subF = split(i)
                        If subF = strProjectID Then
                            Return root & Path.Combine(split.Take(i + 1).ToArray)
                        End If

                    Next
                    ' When no folder carries the project ID, the model's own parent folder is
                    ' returned.
                    Return modelParentFolder
                End If
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Matches the project ID ignoring case; each item is cast to OneProject, and theProject is
        ''' left untouched when nothing matches.
        ''' </summary>
        Public Function GetOneProjectSetting(strProjectID As String, ByRef theProject As OneProject) As Boolean
            For i As Integer = 0 To ProjectLists.Count - 1
                Dim tmpProject = CType(ProjectLists.Item(i), OneProject)
                If tmpProject.ProjectID.ToLower = strProjectID.ToLower Then
                    theProject = tmpProject
                    Return True
                End If
            Next
            Return False

        End Function
        ''' <summary>
        ''' GUID lookup; a Nothing or empty ProjectLists gives False without scanning.
        ''' </summary>
        <Obsolete>
        Public Function GetOneProjectSetting(projectGUID As Guid, ByRef theProject As OneProject) As Boolean
            If ProjectLists Is Nothing OrElse ProjectLists.Count = 0 Then
                Return False
            End If

            For projID = 0 To ProjectLists.Count - 1
                Dim tmpProject = CType(ProjectLists.Item(projID), OneProject)
                If tmpProject.ProjectGUID = projectGUID Then
                    theProject = tmpProject
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' The query yields one row per model process. The first row builds the model through
        ''' AddOneModel, and each later row only adds its ModelProcessID to ModelProcessDetailsList.
        ''' No rows gives Nothing, and an error gives a dialog plus Nothing.
        ''' </summary>
        Public Function GetOneModel(mguid As Guid) As OneModel
            Dim theModel As OneModel = Nothing
            Try
                Dim result As DataTable = SVManagerDBFunctions.GetOneModelInfo(mguid)
                If result IsNot Nothing AndAlso result.Rows.Count > 0 Then
                    For i = 0 To result.Rows.Count - 1
                        If i = 0 Then
                            theModel = AddOneModel(result.Rows(i))
                        Else
                            Dim processDetailsID As Integer = CInt(result.Rows(i).Item("ModelProcessID"))
                            theModel.ModelProcessDetailsList.Add(CType(processDetailsID, GlobalSettings.SYMENIA_SOFTWARE))
                        End If
                    Next
                End If

                Return theModel
            Catch ex As Exception
                Windows.Forms.MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("Model"), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Same row handling as the GUID overload, with the model selected by its file path.
        ''' </summary>
        Public Function GetOneModel(modelPath As String) As OneModel
            Dim theModel As OneModel = Nothing
            Try
                Dim result As DataTable = SVManagerDBFunctions.GetOneModelInfo(modelPath)
                If result IsNot Nothing AndAlso result.Rows.Count > 0 Then
                    For i = 0 To result.Rows.Count - 1
                        If i = 0 Then
                            theModel = AddOneModel(result.Rows(i))
                        Else
                            Dim processDetailsID As Integer = CInt(result.Rows(i).Item("ModelProcessID"))
                            theModel.ModelProcessDetailsList.Add(CType(processDetailsID, GlobalSettings.SYMENIA_SOFTWARE))
                        End If
                    Next
                End If

                Return theModel
            Catch ex As Exception
                Windows.Forms.MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("Model"), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Return Nothing
            End Try

        End Function

        Public Function GetOneModel(strProjectID As String, ModelGUID As Guid, ByRef theModel As OneModel) As Boolean
            ' Both the key and the project ID must match, and the project ID is compared
            ' case-sensitively; keys are unique, so there is at most one hit.
            Dim models = ModelDic.Where(Function(kvp) kvp.Value.ProjectID = strProjectID AndAlso kvp.Key = ModelGUID)?.Select(Function(kvp) kvp.Value)
            If models IsNot Nothing AndAlso models.Count > 0 Then
                theModel = models(0)
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Linear scan; Nothing when no group has the GUID.
        ''' </summary>
        Public Function GetOneModelGroup(modelGroupGUID As Guid) As OneModelGroup
            Dim theModelGroup As OneModelGroup = Nothing
            For modelGroupID = 0 To ModelGroupList.Count - 1
                theModelGroup = CType(ModelGroupList.Item(modelGroupID), OneModelGroup)
                If theModelGroup.ModelGroupGUID = modelGroupGUID Then
                    Return theModelGroup
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Model IDs are compared ignoring case, and GUIDs missing from ModelDic are skipped. Any
        ''' exception is shown in a dialog and yields False.
        ''' </summary>
        Public Function ExistingModelinProject(ByVal aProjectID As String, ByVal strModelID As String) As Boolean
            Try
                If ProjectDic.ContainsKey(aProjectID) Then
                    For Each ModelGuid As Guid In ProjectDic.Item(aProjectID)
                        If ModelDic.ContainsKey(ModelGuid) AndAlso
                        ModelDic.Item(ModelGuid).ModelID.ToLower = strModelID.ToLower Then
                            Return True
                        End If
                    Next
                End If
            Catch ex As Exception
                Windows.Forms.MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("Model"), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End Try

            Return False
        End Function


        ''' <summary>
        ''' Each ApplicationSuite is tried in order, and a solver of NONE matches any model's
        ''' solver. The first matching multi-application suite settles the result outright. A
        ''' single-application suite returns as soon as one of the model's processes is in it;
        ''' otherwise the search moves on to the next suite.
        ''' </summary>
        Public Function ModelMatchesAppAndSolverCriteria(aModel As OneModel) As Boolean
            Dim selectedApps As List(Of ApplicationSuite) = GlobalSettings.SYMENIA_Config.displayApplicationOptionsV3

            If selectedApps.Count = 0 Then Return True

            For Each app In selectedApps
                Dim isThisSolver As Boolean = False

                'Check solver
                If app.solver = GlobalSettings.SOLVER.NONE Then
                    isThisSolver = True
                ElseIf app.solver = aModel.Solver Then
                    isThisSolver = True
                End If

                'Check applications
                If isThisSolver Then
                    'Multiple applications?
                    If app.applications.Count > 1 Then
                        ' A multi-application suite needs equal counts, and every model process
                        ' must be in the suite. For suite {A,B}, [B,A] and [A,A] both pass, while
                        ' [A] fails at once.
                        If aModel.ModelProcessDetailsList.Count <> app.applications.Count Then Return False  'Must be equal
                        For Each mpd As GlobalSettings.SYMENIA_SOFTWARE In aModel.ModelProcessDetailsList
                            'Every model process detail must be contained in array of app processes
                            If Not app.applications.Contains(mpd) Then
                                Return False
                            End If
                        Next
                        Return True
                    Else
                        'Single application
                        For Each mpd As GlobalSettings.SYMENIA_SOFTWARE In aModel.ModelProcessDetailsList
                            If app.applications.Contains(mpd) Then
                                ' With multiple-module display off, a model that has the matching
                                ' process plus others fails immediately, without trying later
                                ' suites.
                                If GlobalSettings.SYMENIA_Config.displayMultipleModules Then
                                    Return True
                                Else
                                    If aModel.ModelProcessDetailsList.Count > 1 Then
                                        Return False
                                    Else
                                        Return True
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

            Next

            'Did not find a match
            Return False
        End Function

        ''' <summary>
        ''' The origin enum is compared by its integer value against the selected option numbers.
        ''' </summary>
        Public Function ModelMatchesOriginCriteria(aModel As OneModel) As Boolean
            Dim selectedOrigins As List(Of Integer) = GlobalSettings.SYMENIA_Config.displayModelOriginOptionsV2
            ' An origin of ALL always passes, as does an empty selection.
            Return selectedOrigins.Count = 0 OrElse aModel.ModelOrigin = MODEL_ORIGIN.ALL OrElse selectedOrigins.Contains(CInt(aModel.ModelOrigin))
        End Function

        ''' <summary>
        ''' Option 4 admits distribution models, 1 tutorial-manual models, 2 verification-manual
        ''' models, and 5 non-distribution models whose Sync is not CLOUD. Any one satisfied option
        ''' is enough, and a selection holding only other numbers matches nothing.
        ''' </summary>
        Public Function ModelMatchesCategoryCriteria(aModel As OneModel) As Boolean
            Dim selectedCategories As List(Of Integer) = GlobalSettings.SYMENIA_Config.displayModelCategoryOptionsV2
            If selectedCategories.Count = 0 Then
                Return True
            ElseIf aModel.DistributionModel AndAlso selectedCategories.Contains(4) Then
                Return True
            ElseIf aModel.TutorialManual AndAlso selectedCategories.Contains(1) Then
                Return True
            ElseIf aModel.VerificationManual AndAlso selectedCategories.Contains(2) Then
                Return True
            ElseIf Not aModel.DistributionModel AndAlso aModel.Sync <> SYNC_TYPE.CLOUD AndAlso selectedCategories.Contains(5) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Option numbers map to system types: 1 to ONE_DIMENSION_V, 2 to ONE_DIMENSION_H, 3 to
        ''' TWO_DIMMENSION, 4 to THREE_DIMMENSION, 5 to AXISMMETRIC and 6 to PLAN_2D. Other system
        ''' types never match a non-empty selection.
        ''' </summary>
        Public Function ModelMatchesSystemCritieria(aModel As OneModel) As Boolean
            Dim selectedSystems As List(Of Integer) = GlobalSettings.SYMENIA_Config.displayModelSystemOptionsV2
            If selectedSystems.Count = 0 Then
                Return True
            ElseIf aModel.ModelSystem = SYSTEM_TYPE.ONE_DIMENSION_H AndAlso selectedSystems.Contains(2) Then
                Return True
            ElseIf aModel.ModelSystem = SYSTEM_TYPE.ONE_DIMENSION_V AndAlso selectedSystems.Contains(1) Then
                Return True
            ElseIf aModel.ModelSystem = SYSTEM_TYPE.TWO_DIMMENSION AndAlso selectedSystems.Contains(3) Then
                Return True
            ElseIf aModel.ModelSystem = SYSTEM_TYPE.THREE_DIMMENSION AndAlso selectedSystems.Contains(4) Then
                Return True
            ElseIf aModel.ModelSystem = SYSTEM_TYPE.AXISMMETRIC AndAlso selectedSystems.Contains(5) Then
                Return True
            ElseIf aModel.ModelSystem = SYSTEM_TYPE.PLAN_2D AndAlso selectedSystems.Contains(6) Then
                Return True
            Else
                Return False
            End If
        End Function

    End Class
End Namespace
