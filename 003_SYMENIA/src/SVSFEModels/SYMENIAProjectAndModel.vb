' Loads the project and model catalogue from the database into in-memory dictionaries and lists,
' and keeps derived indexes in step with it. ReadProjectModelFromDB fills ModelDic first, and most
' other readers depend on it: it then rebuilds ProjectDic from ModelDic and merges the folders
' found there into ProjectMappingDic. ReadModelLinkingFromDB and readFavoriteListFromDB drop any
' GUID that is not in ModelDic, so they must run after it. Most readers rely on the query
' returning rows sorted so that rows of one model, project or group are adjacent. Clone makes a
' new instance whose collections are new containers; many of the element objects are shared with
' the source.
Imports LZ4
Imports SYMENIA.SYMENIAOnlineDB
Imports SYMENIA.SYMENIAUtilities
Imports System.IO
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports System.Xml.Serialization

Namespace SVSFEModels
    <Serializable()>
    Partial Public Class SYMENIAProjectAndModel
        Implements ICloneable

        ''' <summary>
        ''' Creates an empty instance and lets MemberCopy fill it from Me. Collections that are
        ''' Nothing in the source stay at their initial values in the copy, except ModelGroupDic,
        ''' which always ends up as a dictionary.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim copy = New SYMENIAProjectAndModel()
            copy.MemberCopy(Me)
            Return copy
        End Function

        ''' <summary>
        ''' The argument must be a SYMENIAProjectAndModel, or the CType throws. The lists and
        ''' dictionaries are rebuilt, but only ModelGroupList items are cloned one by one. The
        ''' OneModel values in ModelDic and MaterialDic, the List(Of Guid) values in ModelGroupDic
        ''' and ProjectDic, and the mapping objects are the same references as in the source, so
        ''' changing one of them shows in both.
        ''' </summary>
        Private Sub MemberCopy(obj As Object)
            Dim mObj As SYMENIAProjectAndModel = CType(obj, SYMENIAProjectAndModel)

            ' Cleared first so that a source with no group list leaves Nothing here rather than
            ' any earlier list.
            ModelGroupList = Nothing
            If (mObj.ModelGroupList IsNot Nothing) Then
                ModelGroupList = New ArrayList
                For Each item In mObj.ModelGroupList
                    Me.ModelGroupList.Add(CType(item, OneModelGroup).Clone)
                Next
            End If

            ' Assigned before the null check, so the copy gets an empty dictionary even when the
            ' source has none.
            ModelGroupDic = New Dictionary(Of Guid, List(Of Guid))
            If mObj.ModelGroupDic IsNot Nothing Then
                ModelGroupDic = New Dictionary(Of Guid, List(Of Guid))
                For Each kvp In mObj.ModelGroupDic
                    ModelGroupDic.Add(kvp.Key, kvp.Value)
                Next
            End If

            If mObj.ModelDic IsNot Nothing Then
                ModelDic = New Dictionary(Of Guid, OneModel)
                For Each kvp In mObj.ModelDic
                    ModelDic.Add(kvp.Key, kvp.Value)
                Next
            End If

            If mObj.ProjectDic IsNot Nothing Then
                ProjectDic = New Dictionary(Of String, List(Of Guid))
                For Each kvp In mObj.ProjectDic
                    ProjectDic.Add(kvp.Key, kvp.Value)
                Next
            End If

            If mObj.ModelLinkLst IsNot Nothing Then
                ModelLinkLst = New List(Of KeyValuePair(Of Guid, OneModelLink))
                ' The pairs are copied into a new list, so adding or removing links on one
                ' instance does not change the other's list.
                Me.ModelLinkLst.AddRange(mObj.ModelLinkLst)
            End If

            If mObj.MaterialDic IsNot Nothing Then
                MaterialDic = New Dictionary(Of Guid, OneModel)
                For Each kvp In mObj.MaterialDic
                    MaterialDic.Add(kvp.Key, kvp.Value)
                Next
            End If

            If mObj.WatchFolders IsNot Nothing Then
                WatchFolders = New List(Of String)
                Me.WatchFolders.AddRange(mObj.WatchFolders)
            End If

            If mObj.FavoriteModelList IsNot Nothing Then
                FavoriteModelList = New List(Of Guid)
                Me.FavoriteModelList.AddRange(mObj.FavoriteModelList)
            End If

            If mObj.SearchFolders IsNot Nothing Then
                SearchFolders = New List(Of String)
                Me.SearchFolders.AddRange(mObj.SearchFolders)
            End If

            If (mObj.ProjectMappingDic IsNot Nothing) Then
                ProjectMappingDic = New Dictionary(Of String, OneProjectPathMapping)
                For Each kvp In mObj.ProjectMappingDic
                    ProjectMappingDic.Add(kvp.Key, kvp.Value)
                Next
            End If
        End Sub

#Region "Model Linking"
        ''' <summary>
        ''' Matches on the pair key, which ReadModelLinkingFromDB fills from the row's ModelGUID
        ''' column. It is True when that model has at least one stored link row, and False when the
        ''' list is Nothing or empty.
        ''' </summary>
        Public Function ModelHasParent(ByVal mGUID As Guid) As Boolean
            If Me.ModelLinkLst Is Nothing OrElse Me.ModelLinkLst.Count = 0 Then Return False
            For Each kvp In Me.ModelLinkLst
                If kvp.Key = mGUID Then Return True
            Next

            Return False
        End Function

        ''' <summary>
        ''' Unlike ModelHasParent, this compares against the link's parent side. Both the parent
        ''' model GUID and the parent object GUID must match in the same entry.
        ''' </summary>
        Public Function ModelObjectHasLinked(ByVal mGUID As Guid, ByVal objGUID As Guid) As Boolean
            If Me.ModelLinkLst Is Nothing OrElse Me.ModelLinkLst.Count = 0 Then Return False
            For Each kvp In Me.ModelLinkLst
                If kvp.Value.aLink.ParentObjectGUID = objGUID AndAlso kvp.Value.aLink.ParentModelGUID = mGUID Then Return True
            Next

            Return False
        End Function

        ''' <summary>
        ''' Replaces ModelLinkLst with a fresh list on every call. A row is kept only if
        ''' LoadOneModelLink accepts it and its model is in ModelDic. If ModelDic is still Nothing,
        ''' ContainsKey throws, the error box is shown and False is returned, leaving the partly
        ''' filled list.
        ''' </summary>
        Public Function ReadModelLinkingFromDB() As Boolean
            Dim bRet As Boolean = True

            Try
                ModelLinkLst = New List(Of KeyValuePair(Of Guid, OneModelLink))
                Dim ModelTables As DataTable = SYMENIAUtilities.SVManagerDBFunctions.SelectModelLinkList()
                If ModelTables IsNot Nothing AndAlso ModelTables.Rows.Count > 0 Then
                    For Each ModelLinkTable As DataRow In ModelTables.Rows
                        Dim aModelLink As OneModelLink = New OneModelLink()
                        aModelLink.aLink = New SYMENIAModelLink()
                        Dim mGUID As Guid = New Guid(ModelLinkTable("ModelGUID").ToString)
                        aModelLink.ObjGUID = New Guid(ModelLinkTable("ModelObjectGUID").ToString)
                        aModelLink.ObjName = ModelLinkTable("ModelObjectName").ToString
                        If aModelLink.aLink.LoadOneModelLink(ModelLinkTable) AndAlso ModelDic.ContainsKey(mGUID) Then
                            ModelLinkLst.Add(New KeyValuePair(Of Guid, OneModelLink)(mGUID, aModelLink))
                        End If
                    Next
                End If
            Catch ex As Exception
                ' Any bad GUID text or missing column ends the whole load here. Rows before the
                ' failure stay in ModelLinkLst.
                MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("LoadingProjectConfigurationFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try

            Return bRet
        End Function

#End Region

#Region "Read Project Lists"
        ''' <summary>
        ''' Serialized as a Project_Lists element whose children are Project elements typed as
        ''' OneProject.
        ''' </summary>
        <XmlArray("Project_Lists")> <XmlArrayItem("Project", GetType(OneProject))>
        Public ProjectLists As ArrayList

        ''' <summary>
        ''' A model spans several consecutive rows, one per process ID. Example: rows A/p1, A/p2,
        ''' B/p1 give model A built from its first row with p2 appended, then model B. If rows of A
        ''' are not adjacent, A is built twice, and the second object is not added because the key
        ''' already exists.
        ''' </summary>
        Public Function ReadProjectModelFromDB(Optional EnableEnviro As Boolean = False) As Boolean
            Dim bRet As Boolean = True
            Dim project As OneModel = Nothing

            Try
                ModelDic = New Dictionary(Of Guid, OneModel)
                Dim ModelTables As DataTable = SYMENIAUtilities.SVManagerDBFunctions.SelectModelList()
                If ModelTables IsNot Nothing AndAlso ModelTables.Rows.Count > 0 Then
                    For Each ModelTable As DataRow In ModelTables.Rows
                        ' A Nothing result from AddOneModel keeps project at Nothing, so the next
                        ' row starts a new model again instead of comparing GUIDs.
                        If project Is Nothing Then
                            project = AddOneModel(ModelTable)
                        Else
                            Dim modGUID = New Guid(ModelTable("Model_GUID").ToString)
                            If project.ModelGUID = modGUID Then
                                Dim processID As Int32 = CType(ModelTable("ModelProcessID"), Int32)
                                project.ModelProcessDetailsList.Add(CType(processID, GlobalSettings.SYMENIA_SOFTWARE))
                            Else
                                project = AddOneModel(ModelTable)
                            End If
                        End If

                        ' This runs after every row, including rows that only add a process ID.
                        ' ContainsKey stops a model from being inserted twice, and the dictionary
                        ' holds the same object that later rows extend.
                        If project IsNot Nothing AndAlso project.IsPLAXISLE(EnableEnviro) AndAlso Not (ModelDic.ContainsKey(project.ModelGUID)) Then
                            ModelDic.Add(project.ModelGUID, project)
                        End If
                    Next
                End If

                ' Order matters here. ProjectDic is derived from the freshly loaded ModelDic, and
                ' UpdateProjectMappingList reads both.
                ReGenerateProjectDic()
                UpdateProjectMappingList()
            Catch ex As Exception
                MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("LoadingProjectConfigurationFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try

            Return bRet
        End Function

        ''' <summary>
        ''' Groups model GUIDs by their ProjectID, skipping Nothing entries and blank IDs. Example:
        ''' models m1 and m2 with ID "P1" and m3 with "" give ProjectDic = {"P1": [m1, m2]}. The
        ''' dictionary is always replaced, so it is empty when ModelDic is Nothing or empty.
        ''' </summary>
        Public Sub ReGenerateProjectDic()
            ProjectDic = New Dictionary(Of String, List(Of Guid))

            If Not (Me.ModelDic Is Nothing) AndAlso Me.ModelDic.Count > 0 Then
                For Each kvp In Me.ModelDic
                    If kvp.Value Is Nothing OrElse String.IsNullOrEmpty(kvp.Value.ProjectID) Then Continue For
                    If ProjectDic.ContainsKey(kvp.Value.ProjectID) Then
                        ProjectDic(kvp.Value.ProjectID).Add(kvp.Key)
                    Else
                        ProjectDic.Add(kvp.Value.ProjectID, New List(Of Guid) From {kvp.Key})
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds OneProject objects from rows sorted by Project_GUID and then Model_GUID. A change
        ''' of project GUID closes the current project and opens a new one. Inside a project, a
        ''' change of model GUID starts a new model, and a repeat appends a process ID. The last
        ''' open project is added after the loop. AddEmptyProjects runs afterwards, even when the
        ''' query returned no rows.
        ''' </summary>
        Public Function ReadLegacyProjectModelDBFile(ByVal SQLite As SQLiteDBFunctions) As Boolean
            Dim bRet As Boolean = True
            Try
                ProjectLists = New ArrayList
                Dim ProjectTables As DataTable = SYMENIAUtilities.SVManagerDBFunctions.SelectModelList(SQLite)
                Dim currentProject As OneProject = Nothing
                Dim currentModel As OneModel = Nothing

                If ProjectTables IsNot Nothing AndAlso ProjectTables.Rows.Count > 0 Then
                    For Each ProjectTable As DataRow In ProjectTables.Rows
                        Dim proGUID = New Guid(ProjectTable("Project_GUID").ToString)
                        If currentProject IsNot Nothing AndAlso currentProject.ProjectGUID = proGUID Then
                            'Add model to this project_update
                            Dim modGUID = New Guid(ProjectTable("Model_GUID").ToString)
                            If currentModel.ModelGUID = modGUID Then
                                Dim processID As Int32 = CType(ProjectTable("ModelProcessID"), Int32)
                                currentModel.ModelProcessDetailsList.Add(CType(processID, GlobalSettings.SYMENIA_SOFTWARE))
                            Else
                                currentModel = AddOneModel(ProjectTable)
                                If currentModel IsNot Nothing Then currentProject.ModelList.Add(currentModel)
                            End If
                        Else
                            'add the current project to the list, create new project for processing
                            If currentProject IsNot Nothing Then
                                ProjectLists.Add(currentProject)
                            End If
                            currentProject = New OneProject
                            currentProject.ProjectProperties = New GeneralDEF.PROJECT_PROPERTIES
                            currentProject.ModelList = New ArrayList

                            currentProject.ProjectGUID = proGUID
                            currentProject.ProjectID = ProjectTable("Project_ID").ToString
                            currentProject.ProjectProperties.ProjectName = ProjectTable("Project_Name").ToString
                            ' Only the Else branch does anything. It strips one trailing
                            ' backslash, so "C:\Proj\" is stored as "C:\Proj". An empty folder
                            ' value makes Substring throw and ends the read through the Catch.
                            If Not ProjectTable("Project_Folder").ToString.Substring(ProjectTable("Project_Folder").ToString.Length - 1, 1) = "\" Then
                            Else
                                ProjectTable("Project_Folder") = ProjectTable("Project_Folder").ToString.Substring(0, ProjectTable("Project_Folder").ToString.Length - 1)
                            End If
                            currentProject.ProjectProperties.Project_Folder = ProjectTable("Project_Folder").ToString
                            currentProject.ProjectProperties.Project_Notes = ProjectTable("Project_Description").ToString

                            currentProject.NeedScan = ProjectTable("Project_NeedScan").ToString
                            'OneProject file won't have a cloud database sync option anymore
                            'OneProjectFile only works in local version
                            currentProject.ProjectSync = OneDBSync.SYNC_TYPE.NO
                            ' The stored sync flag is kept as text in ProjectSyncInfo(0), while
                            ' ProjectSync itself is forced to NO.
                            currentProject.ProjectSyncInfo(0) = CType(ProjectTable("Project_Sync"), Boolean).ToString

                            Dim sequence As Integer
                            ' A null or non-numeric sequence leaves ProjectSequence at whatever
                            ' OneProject starts with.
                            If Not IsDBNull(ProjectTable("Project_Sequence")) Then
                                If Integer.TryParse(ProjectTable("Project_Sequence"), sequence) Then currentProject.ProjectSequence = sequence
                            End If

                            currentModel = AddOneModel(ProjectTable)
                            If currentModel IsNot Nothing Then currentProject.ModelList.Add(currentModel)
                        End If
                    Next
                    If currentProject IsNot Nothing Then ProjectLists.Add(currentProject)
                End If

                AddEmptyProjects(SQLite)
            Catch ex As Exception
                MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("LoadingProjectConfigurationFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try

            Return bRet
        End Function

#End Region

#Region "Watch Folder And Search Folder List"
        ''' <summary>
        ''' Neither this list nor FavoriteModelList is written to XML. Both are filled only by the
        ''' readers below.
        ''' </summary>
        <XmlIgnore()> Public WatchFolders As List(Of String)
        <XmlIgnore()> Public FavoriteModelList As List(Of Guid)

        ''' <summary>
        ''' Clears and refills the list in query order, without removing duplicates. An exception
        ''' returns False and keeps the rows read so far.
        ''' </summary>
        Public Function readWatchFolderFromDB() As Boolean
            If WatchFolders Is Nothing Then WatchFolders = New List(Of String)
            Try
                WatchFolders.Clear()
                Dim resultTable As DataTable = SYMENIAUtilities.SVManagerDBFunctions.SelectWatchingFolderList()
                If resultTable IsNot Nothing AndAlso resultTable.Rows.Count > 0 Then
                    For Each aRow As DataRow In resultTable.Rows
                        Dim aString As String = aRow("FilePath").ToString
                        WatchFolders.Add(aString)
                    Next
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        <XmlIgnore()> Public SearchFolders As List(Of String)
        ''' <summary>
        ''' Same clear-and-refill pattern as readWatchFolderFromDB, using the search folder query.
        ''' </summary>
        Public Function readSearchFolderFromDB() As Boolean
            If SearchFolders Is Nothing Then SearchFolders = New List(Of String)
            Try
                SearchFolders.Clear()
                Dim resultTable As DataTable = SYMENIAUtilities.SVManagerDBFunctions.SelectSearchFolderList()
                If resultTable IsNot Nothing AndAlso resultTable.Rows.Count > 0 Then
                    For Each aRow As DataRow In resultTable.Rows
                        Dim aString As String = aRow("FilePath").ToString
                        SearchFolders.Add(aString)
                    Next
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

#Region "Read Model Groups"
        ''' <summary>
        ''' Serialized as ModelGroup_List with ModelGroup items typed as OneModelGroup.
        ''' </summary>
        <XmlArray("ModelGroup_List")> <XmlArrayItem("ModelGroup", GetType(OneModelGroup))>
        Public ModelGroupList As ArrayList
        ''' <summary>
        ''' Maps a group GUID to the GUIDs of its member models. It is filled by
        ''' readModelGroupListFromDB, not from ModelGroupList.
        ''' </summary>
        <XmlIgnore()> Public ModelGroupDic As Dictionary(Of Guid, List(Of Guid))

        ''' <summary>
        ''' Each row becomes one group through AddOneModelGroup. Rows for which it returns Nothing
        ''' are left out, and an exception returns False with the groups built so far.
        ''' </summary>
        Public Function readModelGroupDBFile(ByVal SQLite As SQLiteDBFunctions) As Boolean
            Dim bRet As Boolean = True
            Try
                ModelGroupList = New ArrayList
                Dim GroupTables As DataTable = SYMENIAUtilities.SVManagerDBFunctions.SelectModelGroupList(SQLite)
                Dim currentGroup As OneModelGroup = Nothing

                If GroupTables IsNot Nothing AndAlso GroupTables.Rows.Count > 0 Then
                    For Each GroupTable As DataRow In GroupTables.Rows
                        currentGroup = AddOneModelGroup(GroupTable)
                        If currentGroup IsNot Nothing Then ModelGroupList.Add(currentGroup)
                    Next
                End If
            Catch ex As Exception
                Return False
            End Try

            Return bRet
        End Function

        ''' <summary>
        ''' Expects rows ordered by Group_GUID. A new GUID opens a new entry, and repeats append
        ''' model GUIDs. Example: G1/m1, G1/m2, G2/m3 give {G1: [m1, m2], G2: [m3]}. If a group
        ''' reappears after another group, Add throws on the duplicate key, which is caught, and the
        ''' dictionary keeps the entries built up to that row.
        ''' </summary>
        Public Function readModelGroupListFromDB() As Boolean
            Dim bRet As Boolean = False
            Dim currentGroupID As Guid = Guid.Empty
            Try
                ModelGroupDic = New Dictionary(Of Guid, List(Of Guid))
                Dim resultTable As DataTable = SYMENIAUtilities.SVManagerDBFunctions.SelectModelGroupListDetail()
                If resultTable IsNot Nothing AndAlso resultTable.Rows.Count > 0 Then
                    For Each aRow As DataRow In resultTable.Rows
                        If Not currentGroupID = New Guid(aRow("Group_GUID").ToString) Then
                            currentGroupID = New Guid(aRow("Group_GUID").ToString)
                            ModelGroupDic.Add(currentGroupID, New List(Of Guid))
                            ModelGroupDic(currentGroupID).Add(New Guid(aRow("Model_GUID").ToString))
                        Else
                            ModelGroupDic(currentGroupID).Add(New Guid(aRow("Model_GUID").ToString))
                        End If
                    Next
                End If
            Catch ex As Exception
                Return False
            End Try
            Return bRet
        End Function
#End Region

#Region "Read Other Lists and dictionaries"
        ''' <summary>
        ''' The list is cleared before the query, so a failure leaves it empty or partial. Only
        ''' GUIDs already in ModelDic are kept, which requires ReadProjectModelFromDB to have run
        ''' first; a Nothing ModelDic throws and returns False.
        ''' </summary>
        Public Function readFavoriteListFromDB() As Boolean
            If FavoriteModelList Is Nothing Then FavoriteModelList = New List(Of Guid)
            FavoriteModelList.Clear()
            Try
                Dim resultTable As DataTable = SYMENIAUtilities.SVManagerDBFunctions.SelectFavoriteModelList()
                For Each aRow As DataRow In resultTable.Rows
                    Dim aGUID As Guid = New Guid(aRow("ModelGUID").ToString)
                    If ModelDic.ContainsKey(aGUID) Then FavoriteModelList.Add(aGUID)
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
#End Region

#Region "Model In File System"
        ''' <summary>
        ''' These fields are all excluded from XML and are filled from the database at run time.
        ''' ModelDic is the main index that the project, link, favourite and mapping code looks up
        ''' by model GUID.
        ''' </summary>
        <XmlIgnore()> Public ShareModelList As Dictionary(Of Guid, String())
        <XmlIgnore()> Public ModelDic As Dictionary(Of Guid, OneModel)
        ''' <summary>
        ''' Project ID to the GUIDs of its models, rebuilt by ReGenerateProjectDic.
        ''' </summary>
        <XmlIgnore()> Public ProjectDic As Dictionary(Of String, List(Of Guid))
        ''' <summary>
        ''' A list of pairs rather than a dictionary, so one model GUID can carry several links.
        ''' </summary>
        <XmlIgnore()> Public ModelLinkLst As List(Of KeyValuePair(Of Guid, OneModelLink))
        <XmlIgnore()> Public MaterialDic As Dictionary(Of Guid, OneModel)
#End Region

#Region "Project Path Mapping"
        ''' <summary>
        ''' One entry per project ID, holding every folder where that project's models were found.
        ''' </summary>
        <XmlIgnore>
        Public ProjectMappingDic As Dictionary(Of String, OneProjectPathMapping)
        ''' <summary>
        ''' Rows sharing a Project_ID add their paths to one mapping. IsEmpty comes from the first
        ''' row of each ID, and later rows do not change it. CBool needs text such as "True",
        ''' "False" or a number, or the row throws and the method returns False.
        ''' </summary>
        Public Function ReadProjectMappingListFromDB() As Boolean
            If ProjectMappingDic Is Nothing Then ProjectMappingDic = New Dictionary(Of String, OneProjectPathMapping)
            ProjectMappingDic.Clear()
            Try
                Dim resultTable As DataTable = SYMENIAUtilities.SVManagerDBFunctions.SelectProjectMappingList()
                For Each aRow As DataRow In resultTable.Rows
                    Dim projectID As String = aRow("Project_ID").ToString
                    Dim aMap As OneProjectPathMapping = Nothing
                    If Me.ProjectMappingDic.ContainsKey(projectID) Then
                        aMap = Me.ProjectMappingDic(projectID)
                        aMap.ProjectPathList.Add(aRow("Project_Path").ToString)
                    Else
                        aMap = New OneProjectPathMapping()
                        aMap.ProjectID = projectID
                        aMap.ProjectPathList = New List(Of String)
                        aMap.ProjectPathList.Add(aRow("Project_Path").ToString)
                        aMap.IsEmpty = CBool(aRow("IsEmpty").ToString)
                        Me.ProjectMappingDic.Add(projectID, aMap)
                    End If
                Next
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' First merges the distinct parent folders of each project's models into the mapping,
        ''' creating a new entry with IsEmpty False when none exists. It then keeps only mappings
        ''' that are flagged IsEmpty or whose project is still in ProjectDic. Example: stored
        ''' mappings P1 and P9, with P9 not flagged and absent from ProjectDic, leave only P1.
        ''' </summary>
        Public Sub UpdateProjectMappingList()
            Dim tempFixedPathLst As List(Of String) = Nothing
            Dim projectID As String = ""
            Try
                If ProjectMappingDic Is Nothing Then ProjectMappingDic = New Dictionary(Of String, OneProjectPathMapping)

                If Not (ProjectDic Is Nothing) Then
                    Dim ProjectFolder As String
                    Dim amod As OneModel
                    For Each kvp In ProjectDic
                        projectID = kvp.Key
                        tempFixedPathLst = New List(Of String)

                        For Each mID As Guid In kvp.Value()
                            ' ProjectDic is built from ModelDic, so each GUID here is expected to
                            ' be a key. A missing one throws, and the exception is discarded by
                            ' the empty Catch.
                            amod = ModelDic(mID)
                            If amod IsNot Nothing Then
                                ProjectFolder = OneModel.GetModelParentFolderV2(projectID, amod.FilePathAndName)
                                ' The Contains check means two models in the same folder add that
                                ' folder once.
                                If Not tempFixedPathLst.Contains(ProjectFolder) Then tempFixedPathLst.Add(ProjectFolder)
                            End If
                        Next

                        If Me.ProjectMappingDic.ContainsKey(projectID) Then
                            Dim destMap As OneProjectPathMapping = Me.ProjectMappingDic(projectID)
                            MergeOneProjectMappingFromProjectModelList(destMap, tempFixedPathLst)
                        Else
                            Dim destMap As OneProjectPathMapping = New OneProjectPathMapping
                            destMap.ProjectID = projectID
                            destMap.ProjectPathList = New List(Of String)
                            destMap.ProjectPathList.AddRange(tempFixedPathLst)
                            destMap.IsEmpty = False
                            ProjectMappingDic.Add(projectID, destMap)
                        End If

                    Next
                End If

                ' The pruned result goes into a new dictionary that is swapped in only at the end.
                ' If an exception occurs first, ProjectMappingDic keeps the merged but unpruned
                ' entries.
                Dim newProjMappingDic As Dictionary(Of String, OneProjectPathMapping) = New Dictionary(Of String, OneProjectPathMapping)

                For Each kvp In Me.ProjectMappingDic
                    If kvp.Value.IsEmpty OrElse Me.ProjectDic.ContainsKey(kvp.Key) Then
                        newProjMappingDic.Add(kvp.Key, kvp.Value)
                    End If
                Next

                Me.ProjectMappingDic = newProjMappingDic
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Appends each folder not already in the list, keeping existing order, and marks the
        ''' mapping as no longer empty. If the mapping, its path list or the folder list is Nothing,
        ''' it returns without changes.
        ''' </summary>
        Public Sub MergeOneProjectMappingFromProjectModelList(oneMapping As OneProjectPathMapping, ProjLst As List(Of String))
            Try
                If oneMapping Is Nothing OrElse oneMapping.ProjectPathList Is Nothing OrElse ProjLst Is Nothing Then Exit Sub
                For Each sourceFolder In ProjLst
                    If Not oneMapping.ProjectPathList.Contains(sourceFolder) Then oneMapping.ProjectPathList.Add(sourceFolder)
                Next
                oneMapping.IsEmpty = False
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' The parent folder is the part of the path before the first occurrence of the project ID.
        ''' Example: "D:\Work\P123\m.dat" with ID "P123" gives "D:\Work\". The path must contain the
        ''' ID, or Substring receives -1 and throws out of this method.
        ''' </summary>
        Public Sub AddNewModelParentFolderInWatchingFolderList(ByVal ModelFilePath As String, ByVal ModelID As String)
            Dim parentFolder As String = ""
            Dim projectID As String = GetProjectIDFromModelFilePath(ModelFilePath, ModelID)
            parentFolder = ModelFilePath.Substring(0, ModelFilePath.IndexOf(projectID))

            If Not WatchFolders Is Nothing Then
                ' This is a substring test, so a folder is not added if any existing watch
                ' folder's text already appears inside it, such as an ancestor folder. Nothing is
                ' added when WatchFolders is Nothing.
                For Each folder In WatchFolders
                    If parentFolder.Contains(folder) Then Exit Sub
                Next
                WatchFolders.Add(parentFolder)
            End If
        End Sub

#End Region

#Region "Model Group Version Management"
        ''' <summary>
        ''' Created empty for each instance and excluded from XML serialization.
        ''' </summary>
        <XmlIgnore()> Private TempModelGroupUpdateList As List(Of OneModel) = New List(Of OneModel)
        <XmlIgnore()> Private TempGroupUpdateList As ArrayList = New ArrayList

        ''' <summary>
        ''' Shared by every instance of the class and starts as Nothing until assigned.
        ''' </summary>
        <XmlIgnore()> Public Shared FailedModelNameList As ArrayList = Nothing
#End Region
    End Class
End Namespace
