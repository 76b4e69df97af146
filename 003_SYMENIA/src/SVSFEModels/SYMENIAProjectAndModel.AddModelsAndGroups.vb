' Builds model and model-group objects from database rows, loads projects that have no models,
' merges another instance's models into this one, writes pending group and ordering changes to
' SQLite, and saves the whole instance as XML. Rows come from SVManagerDBFunctions queries and are
' mapped by AddOneModel, AddOneModelGroup and AddEmptyProjects. ModelDic is keyed by model GUID,
' and ProjectDic maps a project ID to the GUIDs of its models. TempGroupUpdateList and
' TempModelGroupUpdateList hold pending changes until UpdateLocalGroupInfoAndModelGroupInfo writes
' them out; the obsolete merge code also adds to the second list. Every method except
' AddOneModelIntoProject catches its own exceptions, shows them in a message box with a translated
' caption, and returns Nothing or False.
Imports SYMENIA.AnalysisGeneric
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.GlobalSettings
Imports SYMENIA.RenleLor5
Imports SYMENIA.SYMENIAOnlineDB
Imports SYMENIA.SYMENIAUtilities
Imports System.IO
Imports System.Xml.Serialization
Namespace SVSFEModels
Partial Class SYMENIAProjectAndModel
    Implements ICloneable

    ''' <summary>
    ''' Only this list goes into the XML file. Dictionary fields cannot be handled by XmlSerializer,
    ''' so they carry XmlIgnore and must be rebuilt after loading.
    ''' </summary>
    ' <XmlArray("Project_Lists"), XmlArrayItem("Project", GetType(OneProject))>
    ' Public ProjectLists As ArrayList

    ' <XmlIgnore()>
    ' Public ModelDic As Dictionary(Of Guid, OneModel)

    'For gathering the model when it's drag and drop into the group


    Private Function AddOneModel(ByVal oneRow As DataRow) As OneModel
        ' Maps one model row to a new OneModel, one column at a time. A missing column, an
        ' unparsable GUID or enum name, or a DBNull in a column that is assigned without ToString
        ' or a null check raises an exception. The message box then appears and Nothing is
        ' returned, so callers must check for Nothing.
        Dim oneModel As OneModel

        oneModel = New OneModel
        Try
            ' The list is created before any field is read so that the process ID near the end has
            ' a list to go into.
            oneModel.ModelProcessDetailsList = New ArrayList
            oneModel.ModelID = oneRow("Model_ID").ToString()
            oneModel.ModelGUID = New Guid(oneRow("Model_GUID").ToString())
            oneModel.Title = oneRow("Model_Title").ToString()
            oneModel.ApplicationID = oneRow("Model_ApplicationID")
            oneModel.ModelOrigin = oneRow("Model_Origin")
            ' Enum.Parse accepts either a member name or a numeric string. An unknown name throws
            ' and falls through to the Catch block.
            oneModel.ModelSystem = [Enum].Parse(GetType(SYSTEM_TYPE), oneRow("Model_System"))
            oneModel.IsTransient = oneRow("Model_isTransient")
            oneModel.FilePathAndName = oneRow("Model_FilePathAndName").ToString()
            ' Only the unit type and time unit are checked for DBNull here. When they are null,
            ' the properties keep the values OneModel gave them.
            If Not IsDBNull(oneRow("Model_UnitType")) Then
                oneModel.ModelUnitType = [Enum].Parse(GetType(UNIT_TYPE), oneRow("Model_UnitType"))
            End If
            If Not IsDBNull(oneRow("Model_TimeUnit")) Then
                oneModel.ModelTimeUnit = oneRow("Model_TimeUnit").ToString()
            End If
            oneModel.ForVerification = oneRow("Model_ForVerification")
            oneModel.NumVerificationGraphs = oneRow("Model_NumVerificationGraphs")
            oneModel.NumVerResults_ExternalData = oneRow("Model_NumVerResults_ExternalData")
            oneModel.NumVerResults_Flux = oneRow("Model_NumVerResults_Flux")
            oneModel.NumVerResults_BoundaryFlux = oneRow("Model_NumVerResults_BoundaryFlux")
            oneModel.NumVerResults_SurfaceFlux = oneRow("Model_NumVerResults_SurfaceFlux")
            oneModel.NumVerResults_Well = oneRow("Model_NumVerResults_Well")
            oneModel.NumVerResults_Tunnel = oneRow("Model_NumVerResults_Tunnel")
            oneModel.NumVerResults_PointHistory = oneRow("Model_NumVerResults_PointHistory")
            oneModel.NumVerResults_Range = oneRow("Model_NumVerResults_Range")
            oneModel.NumVerResults_PointHistory_Primary = oneRow("Model_NumVerResults_PointHistory_Primary")
            oneModel.NumVerResults_Range_Primary = oneRow("Model_NumVerResults_Range_Primary")
            oneModel.NumVerResults_PZHistory = oneRow("Model_NumVerResults_PZHistory")
            oneModel.NumVerResults_ClimateHistory = oneRow("Model_NumVerResults_ClimateHistory")
            oneModel.NumVerResults_Review = oneRow("Model_NumVerResults_Review")

            oneModel.MaterialPropertyVerificationApplicable = DBController.convertDBBoolean(oneRow("Model_MaterialPropertyVerificationApplicable"))

            oneModel.TutorialManual = oneRow("Model_TutorialManual")
            oneModel.VerificationManual = oneRow("Model_VerificationManual")
            oneModel.ExampleManual = oneRow("Model_ExampleManual")
            oneModel.SLOPEVerificationReference = oneRow("Model_SLOPEVerificationReference")
            oneModel.FEMVerificationReference = oneRow("Model_FEMVerificationReference")
            oneModel.NotValidFlexPDEStudent = oneRow("Model_NotValidFlexPDEStudent")
            oneModel.DistributionModel = oneRow("Model_DistributionModel")
            oneModel.Description = oneRow("Model_Description").ToString()
            oneModel.Keywords = oneRow("Model_Keywords").ToString()
            oneModel.Features = oneRow("Model_Features").ToString()
            oneModel.Solver = oneRow("Model_Solver")
            oneModel.CreateDate = oneRow("Model_CreateDate")
            oneModel.Runtime = oneRow("Model_Runtime")
            oneModel.SlopeRuntime = oneRow("Model_SlopeRuntime")
            oneModel.SlopeMinFOS = oneRow("Model_SlopeMinFOS").ToString()
            oneModel.SlopeMinFOSType = oneRow("Model_SlopeMinFOSType").ToString()
            oneModel.ICReference = oneRow("Model_ICReference").ToString()
            oneModel.GSELicense = oneRow("Model_GSE").ToString()
            oneModel.AdvancedLicense = oneRow("Model_Advanced").ToString()
            oneModel.AppVersion = oneRow("Model_AppVersion").ToString()
            oneModel.DateExecuted = oneRow("Model_DateExecuated")
            oneModel.ModifyDate = oneRow("Model_ModifyDate")
            oneModel.SVOnlineModelID = oneRow("Model_SVOnlineModelID").ToString()
            oneModel.SVUserID = oneRow("Model_SVUserID").ToString()
            ' A freshly loaded model always starts as NO. Sync state is never read from the row.
            oneModel.Sync = OneDBSync.SYNC_TYPE.NO
            oneModel.ModelMinAuthorLevel = oneRow("Model_MinAuthorLevel").ToString()
            ' The row supplies exactly one ModelProcessID, so the process list holds one entry
            ' after loading. The integer is cast straight to SYMENIA_SOFTWARE.
            Dim processID As Integer
            processID = oneRow("ModelProcessID")
            oneModel.ModelProcessDetailsList.Add(CType(processID, SYMENIA_SOFTWARE))

            ' A null group GUID leaves ModelGroupGUID unset. The merge code treats Guid.Empty as
            ' having no group.
            If Not IsDBNull(oneRow("Model_Group_GUID")) Then
                oneModel.ModelGroupGUID = New Guid(oneRow("Model_Group_GUID").ToString())
            End If

            Dim sequenceInt As Integer
            ' TryParse keeps bad values out. For example, "7" sets the sequence to 7, while "abc"
            ' leaves ModelProjectSequence unchanged without raising an error.
            If Not IsDBNull(oneRow("Model_Project_Sequence")) Then
                If Integer.TryParse(oneRow("Model_Project_Sequence"), sequenceInt) Then oneModel.ModelProjectSequence = sequenceInt
            End If

            ' The column's existence is checked first, so rows from tables without Model_ProjectID
            ' still load, with ProjectID left unset.
            If oneRow.Table.Columns.Contains("Model_ProjectID") AndAlso Not IsDBNull(oneRow("Model_ProjectID")) Then
                oneModel.ProjectID = oneRow("Model_ProjectID").ToString()
            End If
            ' Assigning to the function name sets the return value. Execution then leaves the Try
            ' normally.
            AddOneModel = oneModel
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("LoadingProjectConfigurationFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            AddOneModel = Nothing
        End Try
    End Function


    Private Function AddOneModelGroup(ByVal oneRow As DataRow) As OneModelGroup
        ' Returns Nothing in two cases: when Group_GUID is null, with no message, and when reading
        ' any group column fails, with a message box. The caller cannot tell these cases apart
        ' from the result.
        Dim oneModelGroup As OneModelGroup

        oneModelGroup = New OneModelGroup
        Try
            If IsDBNull(oneRow("Group_GUID")) Then
                Return Nothing
            Else
                oneModelGroup.ModelGroupGUID = New Guid(oneRow("Group_GUID").ToString())

                oneModelGroup.ModelGroupName = oneRow("Group_Name").ToString()

                ' Group_Order is assigned without a null check, so a DBNull here throws and ends
                ' up in the Catch block.
                oneModelGroup.ModelGroupOrder = oneRow("Group_Order")

                oneModelGroup.ModelGroupProjectID = oneRow("Group_ProjectID").ToString()
            End If

            AddOneModelGroup = oneModelGroup
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("LoadingProjectConfigurationFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            AddOneModelGroup = Nothing
        End Try
    End Function


    Private Sub AddEmptyProjects(ByVal SQLite As SQLiteDBFunctions)
        ' Appends one OneProject with an empty ModelList to ProjectLists for each row returned by
        ' GetEmptyProjects. A null connection or a null table exits quietly without adding
        ' anything.
        Try
            If SQLite Is Nothing Then Exit Sub
            Dim oneProject As OneProject
            Dim ProjectDataTable As DataTable
            ProjectDataTable = SVManagerDBFunctions.GetEmptyProjects(SQLite)
            If ProjectDataTable Is Nothing Then Exit Sub

            For Each projectRow As DataRow In ProjectDataTable.Rows
                oneProject = New OneProject
                oneProject.ProjectProperties = New PROJECT_PROPERTIES
                oneProject.ModelList = New ArrayList
                oneProject.ProjectGUID = New Guid(projectRow("Project_GUID").ToString())
                oneProject.ProjectID = projectRow("Project_ID").ToString()
                oneProject.ProjectProperties.ProjectName = projectRow("Project_Name").ToString()
                ' Removes one trailing backslash and writes the trimmed value back into the
                ' DataRow. For example, "C:\Work\" becomes "C:\Work", while "C:\Work\\" only
                ' becomes "C:\Work\".
                If projectRow("Project_Folder").ToString().Substring(projectRow("Project_Folder").ToString().Length - 1, 1) = "\" Then
                    projectRow("Project_Folder") = projectRow("Project_Folder").ToString().Substring(0, projectRow("Project_Folder").ToString().Length - 1)
                End If
                oneProject.ProjectProperties.Project_Folder = projectRow("Project_Folder").ToString()
                oneProject.ProjectProperties.Project_Notes = projectRow("Project_Description").ToString()
                '//===== 2016.03.29 New Project Features //=====
                oneProject.NeedScan = projectRow("Project_NeedScan").ToString()
                '//===== 2016.03.29 New Project Features //=====
                '//===== 2017.06.26 SV Online changes //=====
                oneProject.ProjectSync = OneDBSync.SYNC_TYPE.NO
                ' Stores Project_Sync as the string "True" or "False", which the obsolete merge
                ' reads back with CBool. If a value cannot be converted, the loop stops there, and
                ' projects added before that row stay in ProjectLists.
                oneProject.ProjectSyncInfo(0) = CBool(projectRow("Project_Sync")).ToString()
                '//===== 2017.06.26 SV Online changes //=====
                ProjectLists.Add(oneProject)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("LoadingProjectConfigurationFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Appends a model GUID to the list for a project ID, creating the list on first use.
    ''' Duplicates are not checked, so adding the same GUID twice lists it twice.
    ''' </summary>
    Public Sub AddOneModelIntoProject(ByVal ModelGUID As Guid, ByVal ProjectID As String)
        If ProjectDic.ContainsKey(ProjectID) Then 'ProjectID is already in the dic
            'add model GUID into the list
            ProjectDic(ProjectID).Add(ModelGUID)
        Else 'ProjectID is not in the dic
            'add ProjectID into the dic first. Then, add model GUID into the list
            ProjectDic.Add(ProjectID, New List(Of Guid))
            ProjectDic(ProjectID).Add(ModelGUID)
        End If
    End Sub

    ''' <summary>
    ''' Copies every entry of the other instance's ModelDic into this one. On a matching key the
    ''' incoming model replaces the existing one; for example, A,B merged with B',C gives A,B',C.
    ''' The OneModel references are stored as they are, so both instances share those objects. If
    ''' the other ModelDic is Nothing, nothing changes and True is still returned.
    ''' </summary>
    Public Function MergeProjectAndModels(ByVal tempProjectAndModel As SYMENIAProjectAndModel) As Boolean
        Try
            If tempProjectAndModel.ModelDic IsNot Nothing Then
                ' ModelDic is created on first need, so merging into an empty instance works.
                If Me.ModelDic Is Nothing Then Me.ModelDic = New Dictionary(Of Guid, OneModel)
                For Each pair As KeyValuePair(Of Guid, OneModel) In tempProjectAndModel.ModelDic
                    If Me.ModelDic.ContainsKey(pair.Key) Then
                        Me.ModelDic(pair.Key) = pair.Value
                    Else
                        Me.ModelDic.Add(pair.Key, pair.Value)
                    End If
                Next
                ' ProjectDic is rebuilt once, after all entries are merged, rather than once per
                ' entry.
                ReGenerateProjectDic()
            End If
            MergeProjectAndModels = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(GlobalSettings.SoftwareName), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes the pending changes. All queued groups are inserted first, then each queued model
    ''' gets its project sequence and group GUID written. Nothing entries are skipped. Neither list
    ''' is cleared here, so a second call repeats the same writes. An exception partway through
    ''' keeps the writes already made and returns False.
    ''' </summary>
    Public Function UpdateLocalGroupInfoAndModelGroupInfo(ByVal SQLite As SQLiteDBFunctions) As Boolean
        Try
            Dim tempOneModelGroup As OneModelGroup = Nothing
            Dim tempOneModel As OneModel = Nothing

            If TempGroupUpdateList IsNot Nothing Then
                For gix = 0 To TempGroupUpdateList.Count - 1
                    tempOneModelGroup = TempGroupUpdateList.Item(gix)
                    If tempOneModelGroup IsNot Nothing Then
                        SVManagerDBFunctions.InsertOneModelGroup(SQLite, tempOneModelGroup)
                    End If
                Next
            End If

            If TempModelGroupUpdateList IsNot Nothing Then
                For dix = 0 To TempModelGroupUpdateList.Count - 1
                    tempOneModel = TempModelGroupUpdateList.Item(dix)
                    If tempOneModel IsNot Nothing Then
                        SVManagerDBFunctions.UpdateModelProjectSequence(tempOneModel.ModelGUID, tempOneModel.ModelProjectSequence, SQLite)
                        SVManagerDBFunctions.UpdateModelsModelGroupGUID(tempOneModel.ModelGUID, tempOneModel.ModelGroupGUID, SQLite)
                    End If
                Next
            End If

            UpdateLocalGroupInfoAndModelGroupInfo = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(GlobalSettings.SoftwareName), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
        Return True
    End Function
#Region "Obsolete"
    ''' <summary>
    ''' Pairs a local project with a cloud project that has the same ProjectID, ignoring case, but
    ''' only when the local project's stored sync flag is true. Models with equal IDs are
    ''' classified, and group ordering may be copied from the cloud. ModelList is then rebuilt from
    ''' the matched clones, the unmatched local models and the cloud-only models, and finally
    ''' sorted.
    ''' </summary>
    <Obsolete> Private Sub MergeTwoLocalAndCloudProject(ByVal oneLocalProject As OneProject, ByVal oneCloudProject As OneProject)
        Dim oneLocalModel As OneModel = Nothing
        Dim oneCloudModel As OneModel = Nothing
        Dim tempModelList As ArrayList = New ArrayList
        Dim bModelExist As Boolean

        Try
            If oneLocalProject Is Nothing OrElse oneCloudProject Is Nothing Then Exit Sub
            If Not CBool(oneLocalProject.ProjectSyncInfo(0)) Then Exit Sub 'indicate that this project does not need to sync
            If oneLocalProject.ProjectID.ToLower() = oneCloudProject.ProjectID.ToLower() Then
                oneLocalProject.ProjectGUID_CLOUD = oneCloudProject.ProjectGUID
                ' A local project already marked CLOUD skips the model pairing. The rebuild below
                ' still runs, whether or not the project IDs matched.
                If oneLocalProject.ProjectSync <> OneDBSync.SYNC_TYPE.CLOUD Then
                    oneLocalProject.ProjectSync = OneDBSync.SYNC_TYPE.LOCAL
                    For i = 0 To oneCloudProject.ModelList.Count - 1 'Compare cloud model to the local model
                        oneCloudModel = CType(oneCloudProject.ModelList.Item(i), OneModel)
                        For j = 0 To oneLocalProject.ModelList.Count - 1
                            oneLocalModel = CType(oneLocalProject.ModelList.Item(j), OneModel)
                            ' Model IDs are compared ignoring case, so "M01" and "m01" pair up.
                            If oneLocalModel.ModelID.ToLower() = oneCloudModel.ModelID.ToLower() Then 'Same Model ID
                                ClassifyModelSync(oneLocalProject, oneLocalModel, oneCloudModel)
                                If oneLocalModel.ModelGUID = Guid.Empty Then oneLocalModel.ModelGUID = oneCloudModel.ModelGUID

                                If oneLocalModel.Sync <> OneDBSync.SYNC_TYPE.CLOUD Then
                                    ' Group and sequence values are copied only when ordering is
                                    ' enabled in SYMENIA_Config and the cloud model actually
                                    ' belongs to a group.
                                    If SYMENIA_Config.ProjectOrdering OrElse SYMENIA_Config.ModelOrdering Then
                                        If Not oneCloudModel.ModelGroupGUID = Guid.Empty Then
                                            oneLocalModel.ModelGroupGUID = oneCloudModel.ModelGroupGUID
                                            oneLocalModel.ModelProjectSequence = oneCloudModel.ModelProjectSequence
                                            oneLocalModel.ModelGroupSequence = oneCloudModel.ModelGroupSequence
                                            ' The queue receives the original local object, while
                                            ' tempModelList below receives a clone. Later edits to
                                            ' one therefore do not show in the other.
                                            TempModelGroupUpdateList.Add(CType(oneLocalModel, OneModel))
                                        End If
                                    End If
                                    tempModelList.Add(CType(oneLocalModel.Clone, OneModel))
                                End If
                            End If
                        Next
                    Next
                End If
            End If

            'Make Sure local model exists
            bModelExist = False
            ' Matching is by GUID. Paired models already carry the cloud GUID after
            ' classification, so they are found here. Any other local model is added as a clone
            ' and marked NEWMODEL, unless it is CLOUD.
            For Each oneLocalModel In oneLocalProject.ModelList
                bModelExist = False
                For Each tempOneModel As OneModel In tempModelList
                    If tempOneModel.ModelGUID = oneLocalModel.ModelGUID Then
                        bModelExist = True
                        Exit For
                    End If
                Next

                If Not bModelExist Then
                    If oneLocalModel.Sync <> OneDBSync.SYNC_TYPE.CLOUD Then
                        oneLocalModel.Sync = OneDBSync.SYNC_TYPE.NEWMODEL
                    End If
                    tempModelList.Add(CType(oneLocalModel.Clone, OneModel))
                End If
            Next

            oneLocalProject.ModelList.Clear()
            oneLocalProject.ModelList.AddRange(tempModelList)

            For i = 0 To oneCloudProject.ModelList.Count - 1 'Compare cloud model to the local model
                oneCloudModel = CType(oneCloudProject.ModelList.Item(i), OneModel)
                ' Cloud models that ExistingModelinProject does not report for this project ID are
                ' appended as the cloud objects themselves, not as clones.
                If Not ExistingModelinProject(oneLocalProject.ProjectID, oneCloudModel.ModelID) Then
                    oneLocalProject.ModelList.Add(oneCloudModel)
                End If
            Next

            oneLocalProject.ModelList.Sort(New OneModelComparer)
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(GlobalSettings.SoftwareName), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses a sync action by comparing the cloud ModifyDate with a local time. The local time is
    ''' ModifyDate unless that is earlier than CreateDate, in which case the file's last write time
    ''' is used. A gap of more than five minutes in either direction decides the action; for
    ''' example, cloud 10:20 against local 10:10 gives +10 and DOWNLOAD, local 10:30 gives -10 and
    ''' an upload, and local 10:17 gives +3 and NO.
    ''' </summary>
    <Obsolete> Private Sub ClassifyModelSync(ByVal oneLocalProject As OneProject, ByVal oneLocalModel As OneModel, ByVal oneCloudModel As OneModel)
        Dim tempFileTime As Date
        Dim timeDiff As TimeSpan = Nothing
        Try
            If oneLocalModel Is Nothing Then Exit Sub
            If oneCloudModel Is Nothing Then Exit Sub
            If oneLocalModel.Sync = OneDBSync.SYNC_TYPE.CLOUD Then Exit Sub
            If oneLocalModel.ModifyDate < oneLocalModel.CreateDate Then
                tempFileTime = File.GetLastWriteTime(oneLocalModel.FilePathAndName)
            Else
                tempFileTime = oneLocalModel.ModifyDate
            End If
            ' NEWMODEL is only an interim value. Every branch below overwrites it, so it remains
            ' only if an exception is raised in between.
            oneLocalModel.Sync = OneDBSync.SYNC_TYPE.NEWMODEL
            ' Records whether the GUIDs matched before the local GUID is overwritten with the
            ' cloud GUID.
            oneLocalModel.LocalGUIDSameAsCloudGUID = oneLocalModel.ModelGUID = oneCloudModel.ModelGUID
            oneLocalModel.ModelGUID = oneCloudModel.ModelGUID
            timeDiff = CType(oneCloudModel.ModifyDate - tempFileTime, TimeSpan)
            If timeDiff.TotalMinutes > 5 Then 'Local's model is older
                oneLocalModel.SyncUrl = oneCloudModel.SyncUrl
                oneLocalModel.Sync = OneDBSync.SYNC_TYPE.DOWNLOAD
            ElseIf timeDiff.TotalMinutes < -5 Then 'Local's model is newer
                ' A shared model is uploaded only when element 1 of its ShareModelList entry
                ' equals "PRORW", ignoring case. Otherwise the newer local copy is left as NO. A
                ' model that is not shared is always marked for upload.
                If ShareModelList IsNot Nothing AndAlso ShareModelList.Count > 0 AndAlso ShareModelList.ContainsKey(oneLocalModel.ModelGUID) Then 'Shared model
                    If ShareModelList(oneLocalModel.ModelGUID)(1).ToUpper = "PRORW" Then
                        oneLocalModel.SyncUrl = "Upload"
                        oneLocalModel.Sync = OneDBSync.SYNC_TYPE.SYNC
                    Else
                        oneLocalModel.SyncUrl = oneCloudModel.SyncUrl
                        oneLocalModel.Sync = OneDBSync.SYNC_TYPE.NO
                    End If
                Else 'Own model
                    oneLocalModel.SyncUrl = "Upload"
                    oneLocalModel.Sync = OneDBSync.SYNC_TYPE.SYNC
                End If
            Else
                oneLocalModel.SyncUrl = oneCloudModel.SyncUrl
                oneLocalModel.Sync = OneDBSync.SYNC_TYPE.NO
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(GlobalSettings.SoftwareName), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Serializes the whole instance to the given path, creating the folder if it does not exist.
    ''' FileMode.Create truncates an existing file, so a failure during Serialize can leave a partly
    ''' written file behind. The stream is closed in Finally on both success and failure.
    ''' </summary>
    Public Function WriteProjectModelIniFile(ByVal strProjectIniFile As String) As Boolean
        Dim aFile As FileStream = Nothing
        Dim bSuccess As Boolean = False

        Try
            ' Constructing the serializer can itself throw for a type it cannot handle. That
            ' failure is caught below and returns False.
            Dim writer As XmlSerializer = New XmlSerializer(GetType(SYMENIAProjectAndModel))
            If Not Directory.Exists(Path.GetDirectoryName(strProjectIniFile)) Then Directory.CreateDirectory(Path.GetDirectoryName(strProjectIniFile))
            aFile = New FileStream(strProjectIniFile, FileMode.Create, FileAccess.Write)
            writer.Serialize(aFile, Me)
            bSuccess = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(GlobalSettings.SoftwareName), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If aFile IsNot Nothing Then aFile.Close()
        End Try
        Return bSuccess
    End Function
#Region "Obsolete"
    ''' <summary>
    ''' Replaces a project's rows by deleting them first and then inserting them again. A project
    ''' marked CLOUD is deleted and not reinserted, and models marked CLOUD are skipped. A failed
    ''' delete returns False. Otherwise success only means that no exception was raised, because the
    ''' insert results are not checked.
    ''' </summary>
    <Obsolete> Public Function WriteOneProjectToDB(ByVal SQLite As SQLiteDBFunctions, ByVal aProject As OneProject) As Boolean
        Dim bWriteSuccess As Boolean = False 'Track if project info is wrte in the db

        If aProject Is Nothing Then Return False

        Try
            If Not SVManagerDBFunctions.DeleteOneProject(aProject.ProjectGUID, SQLite) Then Return False

            If aProject.ProjectSync = OneDBSync.SYNC_TYPE.CLOUD Then
                Return True
            End If

            SVManagerDBFunctions.InsertOneProject(SQLite, aProject)

            For Each oneModel As OneModel In aProject.ModelList
                'for the model in the db
                If oneModel.Sync = OneDBSync.SYNC_TYPE.CLOUD Then Continue For
                SVManagerDBFunctions.InsertOneModel(SQLite, oneModel, aProject.ProjectGUID)
            Next

            bWriteSuccess = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(GlobalSettings.SoftwareName), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return bWriteSuccess
    End Function

#End Region
    ''' <summary>
    ''' An empty GUID, a missing dictionary or an unknown group returns False without a message.
    ''' Otherwise the group's GUID list is passed on in its current order.
    ''' </summary>
    Public Function WriteOneModelGroupSequenceToDB(ByVal gGUID As Guid) As Boolean
        If gGUID = Guid.Empty Then Return False
        If ModelGroupDic Is Nothing Then Return False
        If Not ModelGroupDic.ContainsKey(gGUID) Then Return False

        Try
            Dim ModelGUIDList As List(Of Guid)
            ModelGUIDList = ModelGroupDic(gGUID)

            SVManagerDBFunctions.UpdateOneModelGroupSequence(gGUID, ModelGUIDList)
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(GlobalSettings.SoftwareName), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Replaces one group by deleting it and then inserting it. If the delete fails, False is
    ''' returned and nothing is inserted. After the insert, True only means that no exception was
    ''' raised.
    ''' </summary>
    Public Function WriteOneModelGroupToDB(ByVal SQLite As SQLiteDBFunctions, ByVal aModelGroup As OneModelGroup) As Boolean
        Dim bWriteSuccess As Boolean = False 'Track if project info is wrte in the db

        If aModelGroup Is Nothing Then Return False

        Try
            If Not SVManagerDBFunctions.DeleteOneModelGroup(aModelGroup.ModelGroupGUID, SQLite) Then Return False
            SVManagerDBFunctions.InsertOneModelGroup(SQLite, aModelGroup)

            bWriteSuccess = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(GlobalSettings.SoftwareName), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return bWriteSuccess
    End Function
End Class
End Namespace
