Imports System.IO
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.SYMENIAProjectAndModel
Imports SYMENIA.SYMENIABaseClass

Namespace SYMENIAUtilities
Public Class SVManagerDBFunctions
    ''' <summary>
    ''' Connection used by the overloads that take no database argument, such as
    ''' InsertOneModel(oneModel), DeleteOneModel(guid), the folder, favorite and mapping methods and
    ''' several selects. It must be assigned before those are called; most of them return False or
    ''' Nothing while it is unset. Methods with their own SQLite parameter hide this field and use
    ''' the argument instead.
    ''' </summary>
    Public Shared SQLite As SQLiteDBFunctions

    ''' <summary>
    ''' Prepares text for a single-quoted SQL literal by doubling each apostrophe, so it's becomes
    ''' it''s and the literal ends where intended. Nothing becomes an empty string, so callers can
    ''' concatenate without a null check. Callers still add the surrounding quotes themselves.
    ''' </summary>
    Private Shared Function SqlText(value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Writes one project row after normalising the caller's OneProject in place: it fills in a
    ''' GUID if unset, defaults the notes and strips their double quotes, drops a trailing backslash
    ''' from the folder and defaults the sync flag. Returns the result of the final write, or False
    ''' when there is no connection. Any exception is shown in a message box and also returns False.
    ''' </summary>
    Public Shared Function InsertOneProject(SQLite As SQLiteDBFunctions, oneProject As SVSFEModels.SYMENIAProjectAndModel.OneProject) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            ' For a Guid, Nothing compares equal to Guid.Empty, so both tests catch an id that was
            ' never set, and a fresh GUID gives the row a key.
            If oneProject.ProjectGUID = Nothing OrElse oneProject.ProjectGUID = System.Guid.Empty Then
                oneProject.ProjectGUID = System.Guid.NewGuid()
            End If

            ' The notes are later concatenated through .Replace, which would throw on Nothing, so
            ' they default to an empty string here.
            If oneProject.ProjectProperties.Project_Notes Is Nothing Then oneProject.ProjectProperties.Project_Notes = ""

            ' Drops one trailing backslash so stored folders have a single form, e.g. C:\Work\
            ' becomes C:\Work. The folder must be non-empty: Substring(Length - 1) on an empty
            ' string throws, and the catch then returns False.
            If oneProject.ProjectProperties.Project_Folder.Substring(oneProject.ProjectProperties.Project_Folder.Length - 1, 1) = "\" Then
                oneProject.ProjectProperties.Project_Folder = oneProject.ProjectProperties.Project_Folder.Substring(0, oneProject.ProjectProperties.Project_Folder.Length - 1)
            End If

            ' VB string equality treats Nothing and an empty string alike, so an unset or empty
            ' first sync entry becomes the text False, which CBool below can parse.
            If oneProject.ProjectSyncInfo(0) = Nothing Then
                oneProject.ProjectSyncInfo(0) = "False"
            End If

            '' To avoid insert error due to symbol "  
            If Not oneProject.ProjectProperties.Project_Notes Is Nothing Then
                ' Double quotes are removed from the notes on the caller's object; apostrophes are
                ' doubled separately when the SQL is built.
                oneProject.ProjectProperties.Project_Notes = oneProject.ProjectProperties.Project_Notes.Replace("""", "")
            End If

            Dim sql As String = ""

            ' Clears any row whose Project_Name equals this project's ID. The REPLACE below stores
            ' ProjectID in both Project_ID and Project_Name, so this removes an earlier copy of
            ' the same project even when its GUID differed. The result of this delete is not
            ' checked.
            sql = "DELETE FROM PM_Projects WHERE Project_Name = '" + SqlText(oneProject.ProjectID) + "';"
            SQLite.DBModify(sql, True)
            ' GUIDs are written as blob literals in .NET byte order. For
            ' 00112233-4455-6677-8899-AABBCCDDEEFF, ToByteArray gives 33 22 11 00 55 44 77 66 88
            ' 99 …, and removing BitConverter's dashes yields X'33221100554477668899AABBCCDDEEFF'.
            ' The sync text goes through CBool and then CInt, so True is stored as -1 and False as
            ' 0.
            sql = "REPLACE INTO  PM_Projects" +
               " (Project_GUID, Project_ID, Project_Name, Project_Folder, Project_Description, Project_Sync, Project_Sequence) " +
               "VALUES ( X'" + BitConverter.ToString(oneProject.ProjectGUID.ToByteArray).Replace("-", "") + "', " +
               "'" + SqlText(oneProject.ProjectID) + "', " +
               "'" + SqlText(oneProject.ProjectID) + "', " +
               "'" + SqlText(oneProject.ProjectProperties.Project_Folder) + "', " +
               "'" + oneProject.ProjectProperties.Project_Notes.Replace("'", "''") + "' , " &
               CInt(CBool(oneProject.ProjectSyncInfo(0))) & " , " &
               oneProject.ProjectSequence & ") ;"

            ' Only the outcome of this REPLACE is returned to the caller; the outcome of the
            ' delete above is not part of the result.
            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Insert Project", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes one group row keyed by its GUID and tied to its project by both project GUID and
    ''' project ID. Like InsertOneProject, it fills in a missing GUID on the caller's object.
    ''' Exceptions are shown in a message box before it returns False.
    ''' </summary>
    Public Shared Function InsertOneModelGroup(SQLite As SQLiteDBFunctions, oneModelGroup As OneModelGroup) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If oneModelGroup.ModelGroupGUID = Nothing OrElse oneModelGroup.ModelGroupGUID = System.Guid.Empty Then
                oneModelGroup.ModelGroupGUID = System.Guid.NewGuid()
            End If
            Dim sql As String = ""

            ' The delete matches on the group name alone. After this call no other group with the
            ' same name remains in PM_Groups, whichever project it belonged to.
            sql = "DELETE FROM PM_Groups WHERE Group_Name = '" + SqlText(oneModelGroup.ModelGroupName) + "';"
            SQLite.DBModify(sql, True)
            ' Both GUIDs use the same X'hex' byte-order form as InsertOneProject. The group order
            ' is concatenated as a bare number.
            sql = "REPLACE INTO  PM_Groups" +
               " (Group_GUID, Group_Project_GUID, Group_Name, Group_Order, Group_ProjectID) " +
               "VALUES ( X'" + BitConverter.ToString(oneModelGroup.ModelGroupGUID.ToByteArray).Replace("-", "") + "', " +
               "X'" + BitConverter.ToString(oneModelGroup.ModelGroupProjectGUID.ToByteArray).Replace("-", "") + "', " +
               "'" + SqlText(oneModelGroup.ModelGroupName) + "', " &
               oneModelGroup.ModelGroupOrder & ", " &
               "'" & SqlText(oneModelGroup.ModelGroupProjectID) & "') ;"

            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Insert Group", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds, but does not run, the REPLACE statement for one PM_Models row; InsertOneModel
    ''' executes it. The column list and the value list must stay aligned one to one, so adding a
    ''' field means editing both at the same position. Returns an empty string if anything throws,
    ''' and InsertOneModel passes that string on to DBModify unchanged.
    ''' </summary>
    Public Shared Function InsertOneModelSQL(oneModel As OneModel, projectGuid As System.Guid) As String
        ' The culture in effect on entry. The Finally block restores it whether the build succeeds
        ' or throws.
        Dim userCulture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
        Try
            ' Clones the current culture and gives it a fresh NumberFormatInfo. This keeps its
            ' other settings but formats numbers by invariant rules, so a fractional value
            ' concatenated below is written as 1.5 rather than 1,5 under a decimal-comma culture.
            ' A comma there would split one SQL value into two.
            Dim ukCulture As System.Globalization.CultureInfo = CType(System.Threading.Thread.CurrentThread.CurrentCulture.Clone(), System.Globalization.CultureInfo)
            ukCulture.NumberFormat = New System.Globalization.NumberFormatInfo
            System.Threading.Thread.CurrentThread.CurrentCulture = ukCulture

            Dim insertSql As String
            ' Fills in a GUID if unset. InsertOneModel does the same before calling, so this only
            ' matters for direct callers.
            If oneModel.ModelGUID = Nothing OrElse oneModel.ModelGUID = System.Guid.Empty Then
                oneModel.ModelGUID = System.Guid.NewGuid()
            End If

            oneModel.FilePathAndName = oneModel.FilePathAndName

            '' To avoid insert error due to symbol "  
            If Not oneModel.Description Is Nothing Then
                ' Strips double quotes from the caller's Description in place; SqlText doubles the
                ' apostrophes when the value is written.
                oneModel.Description = oneModel.Description.Replace("""", "")
            End If

            ' Booleans pass through CInt and become -1 or 0. Enums are stored by number (CInt) or
            ' by name (ToString) depending on the column. Dates use a fixed year-first yyyy-MM-dd
            ' HH:mm:ss pattern, so text ordering such as ORDER BY Model_ModifyDate follows date
            ' order. The project GUID comes from the parameter, not from the model object.
            insertSql = "REPLACE INTO PM_Models (" +
                "Model_GUID, Model_ID, Model_Project_GUID, Model_Title, Model_ApplicationID, Model_Origin, " +
                "Model_System, Model_UnitType, Model_TimeUnit, Model_isTransient, Model_FilePathAndName, Model_ForVerification, " +
                "Model_NumVerificationGraphs, Model_NumVerResults_ExternalData, Model_NumVerResults_Flux, Model_NumVerResults_BoundaryFlux, " +
                "Model_NumVerResults_SurfaceFlux, Model_NumVerResults_Well, Model_NumVerResults_Tunnel, Model_NumVerResults_PointHistory, " +
                "Model_NumVerResults_Range, Model_NumVerResults_PointHistory_Primary, Model_NumVerResults_Range_Primary, " +
                "Model_NumVerResults_PZHistory, Model_NumVerResults_ClimateHistory, Model_NumVerResults_Review, " +
                "Model_MaterialPropertyVerificationApplicable, Model_TutorialManual, Model_VerificationManual, Model_ExampleManual, " +
                "Model_SLOPEVerificationReference, Model_FEMVerificationReference, Model_NotValidFlexPDEStudent, " +
                "Model_DistributionModel, Model_Description, Model_Keywords, Model_Features,Model_Solver, " +
                "Model_CreateDate, Model_Runtime, Model_SlopeRuntime," +
                "Model_SlopeMinFOS, Model_SlopeMinFOSType, Model_AppVersion, Model_DateExecuated, Model_ModifyDate, " +
                "Model_SVOnlineModelID, Model_SVUserID, Model_MinAuthorLevel, Model_Group_GUID, Model_Project_Sequence, Model_ICReference, Model_GSE, Model_Advanced,Model_ProjectID) " +
                "VALUES ( " &
                "X'" & BitConverter.ToString(oneModel.ModelGUID.ToByteArray).Replace("-", "") & "', " &
                "'" & SqlText(oneModel.ModelID) & "', " &
                "X'" & BitConverter.ToString(projectGuid.ToByteArray).Replace("-", "") & "', " &
                " '" & SqlText(oneModel.Title) & "'," &
                CInt(oneModel.ApplicationID) & ", " &
                CInt(oneModel.ModelOrigin) & ", " &
                "'" & oneModel.ModelSystem.ToString & "', " &
                "'" & oneModel.ModelUnitType.ToString & "', " &
                "'" & oneModel.ModelTimeUnit & "', " &
                CInt(oneModel.IsTransient) & ",'" &
                SqlText(oneModel.FilePathAndName) & "',  " &
                CInt(oneModel.ForVerification) & ", " &
                oneModel.NumVerificationGraphs & ", " &
                oneModel.NumVerResults_ExternalData & ", " &
                oneModel.NumVerResults_Flux & ", " &
                oneModel.NumVerResults_BoundaryFlux & ", " &
                oneModel.NumVerResults_SurfaceFlux & ", " &
                oneModel.NumVerResults_Well & ", " &
                oneModel.NumVerResults_Tunnel & ", " &
                oneModel.NumVerResults_PointHistory & ", " &
                oneModel.NumVerResults_Range & ", " &
                oneModel.NumVerResults_PointHistory_Primary & ", " &
                oneModel.NumVerResults_Range_Primary & ", " &
                oneModel.NumVerResults_PZHistory & ", " &
                oneModel.NumVerResults_ClimateHistory & ", " &
                oneModel.NumVerResults_Review & ", " &
                CInt(oneModel.MaterialPropertyVerificationApplicable) & ", " &
                CInt(oneModel.TutorialManual) & ", " &
                CInt(oneModel.VerificationManual) & ", " &
                CInt(oneModel.ExampleManual) & ", " &
                oneModel.SLOPEVerificationReference & ", " &
                CInt(oneModel.FEMVerificationReference) & ", " &
                CInt(oneModel.NotValidFlexPDEStudent) & ", " &
                CInt(oneModel.DistributionModel) & ", " &
                "'" & SqlText(oneModel.Description) & "', " &
                "'" & SqlText(oneModel.Keywords) & "', " &
                "'" & SqlText(oneModel.Features) & "', " &
                CInt(oneModel.Solver) & ", " &
                "'" & oneModel.CreateDate.ToString("yyyy-MM-dd HH:mm:ss") & "', " &
                oneModel.Runtime & ", " &
                oneModel.SlopeRuntime & ", " &
                "'" & oneModel.SlopeMinFOS & "', " &
                "'" & oneModel.SlopeMinFOSType & "', " &
                "'" & oneModel.AppVersion & "', " &
                "'" & oneModel.DateExecuted.ToString("yyyy-MM-dd HH:mm:ss") & "', " &
                "'" & oneModel.ModifyDate.ToString("yyyy-MM-dd HH:mm:ss") & "', " &
                "'" & oneModel.SVOnlineModelID & "', " &
                "'" & oneModel.SVUserID & "'," &
                "'" & oneModel.ModelMinAuthorLevel & "', " &
                "X'" & BitConverter.ToString(oneModel.ModelGroupGUID.ToByteArray).Replace("-", "") & "', " &
                oneModel.ModelProjectSequence & "," &
                "'" & oneModel.ICReference & "'," &
                "'" & oneModel.GSELicense & "' ," &
                "'" & oneModel.AdvancedLicense & "' ," &
                "'" & SqlText(oneModel.ProjectID) & "');"

            Return insertSql
        Catch ex As Exception
            Return ""
        Finally
            ' Restoring here ensures a thrown exception cannot leave the calling thread with the
            ' altered number format.
            System.Threading.Thread.CurrentThread.CurrentCulture = userCulture
        End Try
    End Function

    ''' <summary>
    ''' Builds the PM_ModelProcess row for one entry of ModelProcessDetailsList. appID is an index
    ''' into that list, and the element at that index is what gets stored as Model_ApplicationID. An
    ''' out-of-range index throws, and the method then returns an empty string.
    ''' </summary>
    Public Shared Function InsertOneModelProcessSQL(oneModel As OneModel, appID As Integer) As String
        Try
            If oneModel.ModelGUID = Nothing OrElse oneModel.ModelGUID = System.Guid.Empty Then
                oneModel.ModelGUID = System.Guid.NewGuid()
            End If
            Dim insertSql As String = "REPLACE INTO PM_ModelProcess (Model_GUID, Model_ApplicationID) " &
                "VALUES (" &
              "X'" & BitConverter.ToString(oneModel.ModelGUID.ToByteArray).Replace("-", "") & "', " &
              CInt(oneModel.ModelProcessDetailsList(appID)) & ");"

            Return insertSql
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Builds one script for the model's PM_ModelLink rows: a delete of the model's existing rows,
    ''' then one REPLACE per material, then one per enabled IC_REFERENCE link. Returns an empty
    ''' string when the model has no GUID or anything throws. InsertOneModel treats an empty string
    ''' as nothing to run.
    ''' </summary>
    Public Shared Function InsertOneModelLinkInfo(ByVal oneModel As OneModel) As String
        Dim sqlCmd As String = ""
        Try
            If oneModel.ModelGUID = Nothing OrElse oneModel.ModelGUID = System.Guid.Empty Then
                Return sqlCmd
            End If

            ' Starting with the delete makes the script a full rewrite: links no longer present on
            ' the model disappear from the table when the script runs.
            sqlCmd = "DELETE FROM PM_ModelLink WHERE ModelGUID = " & Miscelllaneous.ConvertGUIDToSql(oneModel.ModelGUID, False) & ";"
            ' With no materials the script is only the delete. The IC_REFERENCE pass below is
            ' skipped too, so the model ends up with no link rows at all.
            If oneModel.MaterialInfoList Is Nothing OrElse oneModel.MaterialInfoList.Count = 0 Then Return sqlCmd

            ' Each material entry is keyed by the material GUID; its list holds the name at index
            ' 0 and the hash at index 1. The list needs at least two items, or the indexing throws
            ' and the whole script is discarded.
            For Each oneMaterialInfo As KeyValuePair(Of System.Guid, List(Of String)) In oneModel.MaterialInfoList
                '' if any material property is with linkinfo
                '' only save the link info here
                If oneModel.ModelLinkInfoList Is Nothing OrElse Not oneModel.ModelLinkInfoList.ContainsKey(oneMaterialInfo.Key) Then
                    ' A material with no entry in ModelLinkInfoList gets a plain MATERIAL row with
                    ' no parent columns and no ENABLE value.
                    sqlCmd += "REPLACE INTO PM_ModelLink (ModelGUID, ModelObjectGUID,ModelObjectHASH," & _
                              "ModelObjectName,LinkType) VALUES ( " & _
                              Miscelllaneous.ConvertGUIDToSql(oneModel.ModelGUID, False) & ", " & _
                              Miscelllaneous.ConvertGUIDToSql(oneMaterialInfo.Key, False) & ", " & _
                              "'" & SqlText(oneMaterialInfo.Value(1)) & "', " & _
                              "'" & SqlText(oneMaterialInfo.Value(0)) & "', " & _
                              CInt(SYMENIAModelLink.LinkType.MATERIAL) & ");"

                Else
                    ' A material that has link info is written with its parent model, parent
                    ' object and parent hash, plus the link's own type and its enable flag stored
                    ' as -1 or 0.
                    Dim oneModelLink As SYMENIAModelLink = oneModel.ModelLinkInfoList.Item(oneMaterialInfo.Key)
                    ' A key present with a Nothing value is skipped, so that material gets no row
                    ' at all.
                    If oneModelLink Is Nothing Then Continue For
                    sqlCmd += "REPLACE INTO PM_ModelLink (ModelGUID, ModelObjectGUID,ModelObjectHASH," & _
                                  "ModelObjectName,ParentGUID,ParentObjectGUID,ParentObjectHASH," & _
                                  "LinkType,[ENABLE]) VALUES ( " & _
                                  Miscelllaneous.ConvertGUIDToSql(oneModel.ModelGUID, False) & ", " & _
                                  Miscelllaneous.ConvertGUIDToSql(oneMaterialInfo.Key, False) & ", " & _
                                  "'" & SqlText(oneMaterialInfo.Value(1)) & "', " & _
                                  "'" & SqlText(oneMaterialInfo.Value(0)) & "', " & _
                                  Miscelllaneous.ConvertGUIDToSql(oneModelLink.ParentModelGUID, False) & ", " & _
                                  Miscelllaneous.ConvertGUIDToSql(oneModelLink.ParentObjectGUID, False) & ", " & _
                                  "'" & SqlText(oneModelLink.ParentObjectHASH) & "', " & _
                                  CInt(oneModelLink.ModelLinkType) & "," & _
                                  CInt(oneModelLink.Enable) & ");"
                End If
            Next

            '' add those links' parent
            If Not oneModel.ModelLinkInfoList Is Nothing Then
                ' Second pass over every link entry, including those already written for materials
                ' above. Only enabled IC_REFERENCE links produce a row here, keyed by the
                ' dictionary key.
                For Each oneLKPair As KeyValuePair(Of System.Guid, SYMENIAModelLink) In oneModel.ModelLinkInfoList
                    Dim oneModelLink As SYMENIAModelLink = oneLKPair.Value
                    If oneModelLink Is Nothing Then Continue For

                    If oneModelLink.ModelLinkType = SYMENIAModelLink.LinkType.IC_REFERENCE AndAlso oneModelLink.Enable Then
                        ' These rows carry an empty object name and hash and a NULL parent object
                        ' GUID; from the link they keep only the parent model GUID, parent hash,
                        ' type and enable flag.
                        sqlCmd += "REPLACE INTO PM_ModelLink (ModelGUID, ModelObjectGUID,ModelObjectHASH," & _
                                   "ModelObjectName,ParentGUID,ParentObjectGUID,ParentObjectHASH," & _
                                   "LinkType,[ENABLE]) VALUES ( " & _
                                   Miscelllaneous.ConvertGUIDToSql(oneModel.ModelGUID, False) & ", " & _
                                   Miscelllaneous.ConvertGUIDToSql(oneLKPair.Key, False) & ", " & _
                                   "'', " & _
                                   "'', " & _
                                   Miscelllaneous.ConvertGUIDToSql(oneModelLink.ParentModelGUID, False) & ", " & _
                                   "null, " & _
                                   "'" & SqlText(oneModelLink.ParentObjectHASH) & "', " & _
                                   CInt(oneModelLink.ModelLinkType) & "," & _
                                   CInt(oneModelLink.Enable) & ");"
                    End If

                Next
            End If

            Return sqlCmd
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns one REPLACE for PM_ModelGroup using positional VALUES, so it depends on the table's
    ''' columns being group, model, sequence, status in that order. The status is always the text
    ''' ENABLE, which is what SelectModelGroupListDetail filters on. Callers concatenate several of
    ''' these into one script.
    ''' </summary>
    Public Shared Function InsertOneGroupModel(GroupGUID As System.Guid, ModelGUID As System.Guid, sequence As Integer) As String
        Return "Replace INTO PM_ModelGroup VALUES (" & Miscelllaneous.ConvertGUIDToSql(GroupGUID, False) & ", " & _
                                                    Miscelllaneous.ConvertGUIDToSql(ModelGUID, False) & ", " & _
                                                    sequence & ", 'ENABLE' ); "
    End Function

    ''' <summary>
    ''' Uses the shared connection and passes Guid.Empty as the project GUID, so the model row is
    ''' written with that value as its project GUID.
    ''' </summary>
    Public Shared Function InsertOneModel(oneModel As OneModel) As Boolean
        Return InsertOneModel(SQLite, oneModel, Guid.Empty)
    End Function

    ''' <summary>
    ''' Insert one model into project manager database. Except reviews and attachments.
    ''' </summary>
    ''' <param name="SQLite">Customized SQLite Class</param>
    ''' <param name="oneModel">One model as an instance of OneModel class</param>
    ''' <returns>Return true if the model is successfully inserted to project manager database. 
    ''' False, if model is not inserted due to error or no model saved.</returns>
    ''' <remarks>All errors are displayed in a message box if exception happens. 
    ''' Internal errors are ignored.</remarks>
    Public Shared Function InsertOneModel(SQLite As SQLiteDBFunctions, oneModel As OneModel, projectGuid As System.Guid) As Boolean
        ' Writes in a fixed order: the model row, then one process row per ModelProcessDetailsList
        ' entry, then the link script. It returns False at the first failed write. Rows written by
        ' earlier DBModify calls are not removed here.
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If oneModel.ModelGUID = Nothing OrElse oneModel.ModelGUID = System.Guid.Empty Then
                oneModel.ModelGUID = System.Guid.NewGuid()
            End If

            oneModel.FilePathAndName = oneModel.FilePathAndName

            Dim insertSql As String = InsertOneModelSQL(oneModel, projectGuid)
            ' The SQL from InsertOneModelSQL is run even when it is empty after a build failure.
            ' DBModify's answer decides whether the process rows are attempted.
            If SQLite.DBModify(insertSql, True) Then

                ' i is passed as the list position; an empty list writes no process rows and goes
                ' straight to the links.
                For i = 0 To oneModel.ModelProcessDetailsList.Count - 1
                    insertSql = InsertOneModelProcessSQL(oneModel, i)
                    If Not SQLite.DBModify(insertSql, True) Then Return False
                Next

                insertSql = InsertOneModelLinkInfo(oneModel)
                ' An empty link script, from a missing GUID or a build failure, is skipped and
                ' counts as success.
                If Not String.IsNullOrEmpty(insertSql) AndAlso Not SQLite.DBModify(insertSql, True) Then
                    Return False
                End If

            Else
                Return False
            End If

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Insert Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Inserts one PM_ProjectPath row per path of a single project, with a 1-based Path_Order
    ''' matching list position: paths [A, B] become orders 1 and 2. Unlike InsertProjectMapping, it
    ''' does not delete the project's existing rows first.
    ''' </summary>
    Public Shared Function InsertOneProjectMapping(aMap As SVSFEModels.SYMENIAProjectAndModel.OneProjectPathMapping) As Boolean
        If SQLite Is Nothing Then Return False
        If aMap Is Nothing OrElse aMap.ProjectPathList Is Nothing Then Return False

        Dim sql As String = ""
        Try
            ' With an empty path list nothing is appended, and the empty string is what reaches
            ' DBModify.
            If Not aMap.ProjectPathList Is Nothing AndAlso
               aMap.ProjectPathList.Count > 0 Then
                For i = 0 To aMap.ProjectPathList.Count - 1
                    ' The mapping's IsEmpty flag is stored through CInt as -1 or 0 on every path
                    ' row of the project.
                    sql &= "INSERT INTO PM_ProjectPath VALUES('" & _
                                    SqlText(aMap.ProjectID) & "','" & _
                                    SqlText(aMap.ProjectPathList.Item(i)) & "'," & _
                                    CStr(i + 1) & "," & _
                                    CInt(aMap.IsEmpty) & "); " & vbCrLf
                Next
            End If

            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "PrjectMapping insert function", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the whole PM_WatchingFolder table with the given list in one script, storing each
    ''' folder with a second column of 0. A Nothing or empty list returns False before the delete,
    ''' so the existing folders are kept rather than cleared.
    ''' </summary>
    Public Shared Function InsertWatchFolders(WatchingList As List(Of String)) As Boolean
        If SQLite Is Nothing Then Return False
        If WatchingList Is Nothing OrElse WatchingList.Count = 0 Then Return False

        Dim sql As String = ""
        Try
            sql = "DELETE FROM PM_WatchingFolder;"
            For Each aFolder As String In WatchingList
                sql &= "REPLACE INTO PM_WatchingFolder VALUES ('" & SqlText(aFolder) & "',0); "
            Next

            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Insert Watching Folders", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as InsertWatchFolders, applied to PM_SearchFolder. The table is fully replaced
    ''' in one script, and an empty list leaves it untouched and returns False.
    ''' </summary>
    Public Shared Function InsertSearchFolders(SearchList As List(Of String)) As Boolean
        If SQLite Is Nothing Then Return False
        If SearchList Is Nothing OrElse SearchList.Count = 0 Then Return False

        Dim sql As String = ""
        Try
            sql = "DELETE FROM PM_SearchFolder;"
            For Each aFolder As String In SearchList
                sql &= "REPLACE INTO PM_SearchFolder VALUES ('" & SqlText(aFolder) & "',0); "
            Next

            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Insert Search Folders", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a favorite row holding only the model GUID; DeleteOneFavoriteModel removes it again by
    ''' the ModelGUID column.
    ''' </summary>
    Public Shared Function InsertOneFavoriteModel(mGUID As Guid) As Boolean
        If SQLite Is Nothing Then Return False

        Dim sql As String = ""
        Try
            sql = "INSERT INTO PM_Favorite VALUES(" + Miscelllaneous.ConvertGUIDToSql(mGUID, False) + "); "

            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Insert Model Favorite", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds PM_ProjectPath from the whole dictionary in one script. Every existing row is
    ''' deleted first, then each project's paths are inserted with 1-based orders. Entries without
    ''' paths add nothing, so an empty dictionary leaves the table empty. A Nothing dictionary
    ''' throws inside the Try and returns False after the message box.
    ''' </summary>
    Public Shared Function InsertProjectMapping(ProjectMappingDic As Dictionary(Of String, SVSFEModels.SYMENIAProjectAndModel.OneProjectPathMapping)) As Boolean
        If SQLite Is Nothing Then Return False

        Dim sql As String = ""
        Try
            sql = " DELETE FROM PM_ProjectPath ;" & vbCrLf
            For Each onePair As KeyValuePair(Of String, SVSFEModels.SYMENIAProjectAndModel.OneProjectPathMapping) In ProjectMappingDic
                Dim aMap As SVSFEModels.SYMENIAProjectAndModel.OneProjectPathMapping = onePair.Value
                If Not aMap.ProjectPathList Is Nothing AndAlso
                   aMap.ProjectPathList.Count > 0 Then
                    For i = 0 To aMap.ProjectPathList.Count - 1
                        sql &= "INSERT INTO PM_ProjectPath VALUES('" & _
                                        SqlText(aMap.ProjectID) & "','" & _
                                        SqlText(aMap.ProjectPathList.Item(i)) & "'," & _
                                        CStr(i + 1) & "," & _
                                        CInt(aMap.IsEmpty) & "); " & vbCrLf
                    Next
                End If

            Next
            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "PrjectMapping insert function", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Updates only the run-result columns of an existing model row found by GUID: run times, the
    ''' two SlopeMinFOS fields, execution date and description. A model without a GUID returns False
    ''' without writing. Double quotes are stripped from the caller's Description first.
    ''' </summary>
    Public Shared Function UpdateOneModelRunTime(ByVal SQLite As SQLiteDBFunctions, ByVal oneModel As OneModel) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If oneModel.ModelGUID = Nothing OrElse oneModel.ModelGUID = System.Guid.Empty Then Return False

            If Not oneModel.Description Is Nothing Then
                oneModel.Description = oneModel.Description.Replace("""", "")
            End If

            Dim sql As String = "UPDATE PM_Models SET " & _
                "[Model_Runtime] = " & oneModel.Runtime & ", " & _
                "[Model_SlopeRuntime] = " & oneModel.SlopeRuntime & ", " & _
                "[Model_SlopeMinFOS] = '" & oneModel.SlopeMinFOS & "' , " & _
                "[Model_SlopeMinFOSType] = '" & oneModel.SlopeMinFOSType & "' , " & _
                "[Model_DateExecuated] = '" & oneModel.DateExecuted.ToString("yyyy-MM-dd HH:mm:ss") & "' , " & _
                "[Model_Description] = '" & SqlText(oneModel.Description) & "' " & _
                " WHERE [Model_GUID] = " & Miscelllaneous.ConvertGUIDToSql(oneModel.ModelGUID, False) & " ;"

            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Insert Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns only links whose ENABLE column is -1, the value CInt(True) produces in
    ''' InsertOneModelLinkInfo. Links stored with Enable False (0) are left out. Rows are ordered by
    ''' model and then parent, so each model's links arrive together.
    ''' </summary>
    Public Shared Function SelectModelLinkList() As DataTable
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "SELECT * FROM PM_ModelLink m WHERE m.ENABLE = -1 ORDER BY m.ModelGUID , m.ParentGUID;"
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select ModelLink", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Joins each model to its PM_ModelProcess rows, so a model appears once per process row with
    ''' that row's value as ModelProcessID. A model with no process row is not returned. Results are
    ''' sorted by project ID, then model ID.
    ''' </summary>
    Public Shared Function SelectModelList() As DataTable
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "SELECT m.*, mp.Model_ApplicationID as 'ModelProcessID' FROM PM_Models m, PM_ModelProcess mp WHERE mp.Model_GUID = m.Model_GUID ORDER BY m.Model_ProjectID, m.Model_ID "
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike the parameterless overload, this reads the PM_View_ModelList view through the
    ''' connection passed in, with no join or ordering added here.
    ''' </summary>
    Public Shared Function SelectModelList(SQLite As SQLiteDBFunctions) As DataTable
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "SELECT * FROM PM_View_ModelList"
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the watched folders as written by InsertWatchFolders; no ordering is requested.
    ''' </summary>
    Public Shared Function SelectWatchingFolderList() As DataTable
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "SELECT * FROM PM_WatchingFolder"
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model Groups", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the search folders as written by InsertSearchFolders.
    ''' </summary>
    Public Shared Function SelectSearchFolderList() As DataTable
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "SELECT * FROM PM_SearchFolder"
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Set Search folder", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Every group row through the given connection, with no filter or ordering.
    ''' </summary>
    Public Shared Function SelectModelGroupList(ByVal SQLite As SQLiteDBFunctions) As DataTable
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "SELECT * FROM PM_Groups"
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model Groups", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' One row per favorite model added by InsertOneFavoriteModel.
    ''' </summary>
    Public Shared Function SelectFavoriteModelList() As DataTable
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "SELECT * FROM PM_Favorite; "
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model Favorite", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only membership rows with Status ENABLE, grouped by group GUID and in Model_Sequence order
    ''' within each group. This is the order UpdateOneModelGroupSequence and InsertOneGroupModel
    ''' write.
    ''' </summary>
    Public Shared Function SelectModelGroupListDetail() As DataTable
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "SELECT * FROM PM_ModelGroup mg WHERE mg.Status = 'ENABLE' ORDER BY mg.Group_GUID ,mg.Model_Sequence "
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model Groups", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sorting by project and then Path_Order returns each project's paths in the 1-based list
    ''' order they were inserted with.
    ''' </summary>
    Public Shared Function SelectProjectMappingList() As DataTable
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "SELECT * FROM PM_ProjectPath Order BY Project_ID, Path_Order "
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model Groups", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

  
    ''' <summary>
    ''' Free-text search over project name, model ID, features and keywords. Each hit comes back as
    ''' a string array of the eight selected columns in select order; empty input or no connection
    ''' returns Nothing. A model needs both a project row and a process row to be found, and appears
    ''' once per process row.
    ''' </summary>
    Public Shared Function GetQuichSearchModelList(SQLite As SQLiteDBFunctions, searchTxt As String) As List(Of String())
        Try
            If searchTxt Is Nothing OrElse searchTxt = "" Then Return Nothing
            If SQLite Is Nothing Then
                Return Nothing
            End If
            ' % and & become _, the LIKE wildcard for exactly one character, so a typed percent
            ' cannot widen the match to any length: 50% becomes 50_, which matches 50 followed by
            ' any one character. Apostrophes are then doubled for the quoted literal.
            searchTxt = searchTxt.Replace("%", "_")
            searchTxt = searchTxt.Replace("&", "_")
            searchTxt = searchTxt.Replace("'", "''")
            Dim sql As String = "select m.[Model_GUID] , m.[Model_ID] ,m.[Model_System] ,m.[Model_ApplicationID] ,m.[Model_CreateDate] , m.[Model_ModifyDate],m.[Model_FilePathAndName], mp.[Model_ApplicationID]  from PM_Models m , pm_projects p,PM_ModelProcess mp where mp.[Model_GUID] = m.[Model_GUID] and m.[Model_Project_GUID] = p.[Project_GUID] and (p.[Project_Name] like '%" & searchTxt & "%' or m.[Model_ID] like '%" & searchTxt & "%' or m.[Model_Features] like '%" & searchTxt & "%' or m.[Model_Keywords] like '%" & searchTxt & "%') "
            Return SQLite.DBSelect(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns model GUID and project GUID pairs for recently opened models as string arrays,
    ''' ordered by model GUID.
    ''' </summary>
    Public Shared Function GetRecentOpenModelList(SQLite As SQLiteDBFunctions,
                                                  recentModelGuidList As List(Of SYMENIAGlobalConfig.FILE_RECORD),
                                                  softwareID As GlobalSettings.SYMENIA_SOFTWARE) As List(Of String())
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If

            Dim sql As String = ""
            ' With no recent list, this falls back to the ten models with the latest
            ' Model_ModifyDate for any application; the softwareID filter applies only in the
            ' other branch.
            If recentModelGuidList Is Nothing OrElse recentModelGuidList.Count = 0 Then
                sql = "select m.[Model_GUID] , m.[Model_Project_GUID] from PM_MODELS m, PM_ModelProcess mp " +
                      "where mp.[Model_GUID] = m.[Model_GUID] and " +
                      "m.[Model_GUID] in (select [model_guid] from pm_models order by [Model_ModifyDate] desc limit 10) " +
                      "order by m.[Model_GUID];"

            Else
                ' Builds a comma-separated list of blob literals, one per record, e.g. X'…',X'…',
                ' after the trailing comma is cut off. The list cannot be empty here, because the
                ' empty case took the branch above.
                Dim guidsList As String = ""
                For Each record In recentModelGuidList
                    guidsList += "X'" + BitConverter.ToString(record.modelGUID.ToByteArray).Replace("-", "") + "',"
                Next
                guidsList = guidsList.Substring(0, guidsList.Length - 1)

                sql = "select m.[Model_GUID] , m.[Model_Project_GUID] from PM_MODELS m, PM_ModelProcess mp " +
                "where(mp.[Model_GUID] = m.[Model_GUID])  " +
                "And m.[Model_GUID]  in (" + guidsList + ") " +
                "AND  mp.[Model_ApplicationID] = " + CStr(softwareID) + " " +
                "ORDER BY m.[Model_GUID];"
            End If
            Return SQLite.DBSelect(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns models of one application with Model_DistributionModel 0, ordered by project GUID
    ''' and then model ID. GetUserModelStat counts the same 0 value under its User labels.
    ''' </summary>
    Public Shared Function GetMyModelList(SQLite As SQLiteDBFunctions, appid As GlobalSettings.SYMENIA_SOFTWARE) As List(Of String())
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "select m.[Model_GUID] , m.[Model_Project_GUID] " + _
                    "From pm_models m, pm_modelprocess mp " + _
                    "where m.[Model_GUID]  = mp.[Model_GUID] " + _
                    "and mp.[Model_ApplicationID] = " & CInt(appid) & " " & _
                    "and m.[Model_DistributionModel] = 0 " + _
                    "order by m.[Model_Project_GUID], m.[Model_ID] "
            Return SQLite.DBSelect(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the model's columns plus ModelProcessID for one GUID, with one row per process row
    ''' of that model. Guid.Empty or a missing connection returns Nothing without querying.
    ''' </summary>
    Public Shared Function GetOneModelInfo(mGUID As Guid) As DataTable
        If SQLite Is Nothing Then
            Return Nothing
        End If
        If mGUID = Guid.Empty Then Return Nothing
        Try
            Dim sql As String = "SELECT p.Model_ApplicationID as 'ModelProcessID' ,m.* FROM" +
                                " PM_Models m, PM_ModelProcess p" +
                                " WHERE p.Model_GUID = m.Model_GUID AND m.[Model_GUID] =  " + Miscelllaneous.ConvertGUIDToSql(mGUID, False) + ";"
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select One Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks a model up by stored path, but only when a file exists at that path on disk; otherwise
    ''' it returns Nothing without querying. The path is escaped with the connection's sqliteEscape
    ''' and must equal the stored text.
    ''' </summary>
    Public Shared Function GetOneModelInfo(FilePath As String) As DataTable
        If SQLite Is Nothing Then
            Return Nothing
        End If
        If Not File.Exists(FilePath) Then Return Nothing

        Try
            Dim sql As String = "SELECT p.Model_ApplicationID as 'ModelProcessID' ,m.* FROM" +
                                " PM_Models m, PM_ModelProcess p" +
                                " WHERE p.Model_GUID = m.Model_GUID AND m.Model_FilePathAndName = '" + SQLite.sqliteEscape(FilePath) + "';"
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select One Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Finds a model matching either the given path or the GUID, and returns the first row's stored
    ''' path and GUID through the ByRef arguments. When path and GUID match different rows, which
    ''' one comes first is up to the database. Returns False when nothing matches and leaves the
    ''' ByRef values unchanged.
    ''' </summary>
    Public Shared Function GetOneModelID(mGUID As Guid, mPath As String, ByRef ModelPathDB As String, ByRef ModelGUIDDB As Guid, SQLite As SQLiteDBFunctions) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If mGUID = Nothing OrElse mGUID = Guid.Empty Then Return False

            ' When mPath is empty the path test is left out entirely and only the GUID is matched.
            Dim sql As String = "SELECT m.[Model_FilePathAndName],m.[Model_GUID] FROM" +
                                " PM_Models m WHERE " + If(String.IsNullOrEmpty(mPath), "", "m.[Model_FilePathAndName] = '" + SQLite.sqliteEscape(mPath) + "' OR ") +
                                "m.[Model_GUID] =  " + Miscelllaneous.ConvertGUIDToSql(mGUID, False) + ";"

            Dim resultList As List(Of String()) = SQLite.DBSelect(sql)
            ' A Nothing result would make Count throw, which the catch turns into a message box
            ' and False.
            If resultList.Count = 0 Then Return False

            ModelPathDB = resultList(0)(0)
            ' The second column is parsed with New Guid(String), so it must arrive in a GUID text
            ' form that constructor accepts; otherwise the catch returns False.
            ModelGUIDDB = New Guid(resultList(0)(1))
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns one project's columns from the model list view, matched by trimmed-nonblank project
    ''' ID. LIMIT 1 keeps at most one row, however many view rows share that ID.
    ''' </summary>
    Public Shared Function GetOneProjectInfo(projectID As String, SQLite As SQLiteDBFunctions) As List(Of String())
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            If projectID Is Nothing OrElse projectID.Trim = "" Then Return Nothing

            Dim sql As String = "SELECT v.[Project_ID],v.[Project_GUID] ,v.[Project_Name],v.[Project_Folder], v.[Project_Description],v.[Project_Sync],v.[Project_Sequence] " +
                                "FROM PM_View_ModelList v WHERE v.[Project_ID] = '" + SqlText(projectID) + "' LIMIT 1;"
            Return SQLite.DBSelect(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same columns, but the view row must match both the model's GUID and its exact stored path.
    ''' An empty GUID or a blank path returns Nothing.
    ''' </summary>
    Public Shared Function GetOneProjectInfo(modelGUID As Guid, modelPath As String, SQLite As SQLiteDBFunctions) As List(Of String())
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            If modelGUID = Nothing OrElse modelGUID = Guid.Empty Then Return Nothing

            If modelPath = Nothing OrElse modelPath.Trim = "" Then Return Nothing
            Dim sql As String = "SELECT v.[Project_ID],v.[Project_GUID] ,v.[Project_Name],v.[Project_Folder], v.[Project_Description],v.[Project_Sync], v.[Project_Sequence] " +
                                "FROM PM_View_ModelList v " +
                                "WHERE v.[Model_GUID] = X'" + BitConverter.ToString(modelGUID.ToByteArray).Replace("-", "") + "' AND v.[Model_FilePathAndName] = '" + SQLite.sqliteEscape(modelPath) + "' LIMIT 1; "

            Return SQLite.DBSelect(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns projects whose GUID appears in no PM_View_ModelList row, together with their sync
    ''' and project_needscan columns.
    ''' </summary>
    Public Shared Function GetEmptyProjects(SQLite As SQLiteDBFunctions) As DataTable
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "select p.[Project_GUID],p.[Project_ID],p.[Project_Name],p.[Project_Folder],p.[Project_Description], " +
                "p.[project_sync],p.[project_needscan] " +
                "from PM_Projects p " +
                "where p.[Project_GUID] not in (select distinct v.[Project_GUID]  from PM_View_ModelList v)"
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    Public Shared Function IsModelsExist(SQLite As SQLiteDBFunctions) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            Dim sql As String = "SELECT COUNT(*) FROM PM_Models ;"
            Dim resultList As List(Of String()) = SQLite.DBSelect(sql)
            If resultList Is Nothing Then Return False

            ' COUNT(*) yields exactly one row, so resultList(0)(0) exists whenever the query
            ' succeeds; any count above zero means True.
            Return CInt(resultList(0)(0)) > 0

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Check Project", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Counts models with this trimmed ID inside the project identified by GUID. A Nothing
    ''' ModelName throws on Trim and ends as False after the message box.
    ''' </summary>
    Public Shared Function IsModelNameExisting(SQLite As SQLiteDBFunctions, pGUID As System.Guid, ModelName As String) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            Dim sql As String = "select count(*) from pm_models m where m.[Model_ID] = '" + SqlText(ModelName.Trim()) + "' and m.[Model_Project_GUID] = X'" + BitConverter.ToString(pGUID.ToByteArray).Replace("-", "") + "' ;"
            Dim resultList As List(Of String()) = SQLite.DBSelect(sql)
            If resultList Is Nothing Then Return False

            Return CInt(resultList(0)(0)) > 0

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Check Project", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same check, but the project is identified by its Project_ID text through the view, with both
    ''' names trimmed.
    ''' </summary>
    Public Shared Function IsModelNameExisting(SQLite As SQLiteDBFunctions, ProjectName As String, ModelName As String) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            Dim sql As String = "select count(*) from pm_view_modellist m where m.[Model_ID] = '" + SqlText(ModelName.Trim()) + "' and m.[Project_ID] = '" + SqlText(ProjectName.Trim()) + "' ;"
            Dim resultList As List(Of String()) = SQLite.DBSelect(sql)
            If resultList Is Nothing Then Return False

            Return CInt(resultList(0)(0)) > 0

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Check Project", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Moves every model of one project to another project GUID in a single UPDATE; both GUIDs must
    ''' be set. The project rows themselves are not changed.
    ''' </summary>
    Public Shared Function UpdateModelsProjectGUID(OldProjectGUID As System.Guid, NewProjectGUID As System.Guid, SQLite As SQLiteDBFunctions) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If OldProjectGUID = Nothing OrElse OldProjectGUID = Guid.Empty Then Return False
            If NewProjectGUID = Nothing OrElse NewProjectGUID = Guid.Empty Then Return False
            Dim sql As String = "UPDATE PM_Models SET " & _
                                "[Model_Project_GUID] = " & Miscelllaneous.ConvertGUIDToSql(NewProjectGUID, False) & " WHERE [Model_Project_GUID] = " & Miscelllaneous.ConvertGUIDToSql(OldProjectGUID, False) & " ;"
            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Cannot change model's project guid", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' -1 is refused as a sequence, and so is an unset GUID; otherwise the new value is written as
    ''' a bare number.
    ''' </summary>
    Public Shared Function UpdateProjectSequence(ProjectGUid As System.Guid, NewProjectSequence As Integer, SQLite As SQLiteDBFunctions) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If ProjectGUid = Nothing OrElse NewProjectSequence = -1 Then Return False

            Dim sql As String = "UPDATE PM_Projects SET " & _
                                "[Project_Sequence] = " & NewProjectSequence & " WHERE [Project_GUID] = " & Miscelllaneous.ConvertGUIDToSql(ProjectGUid, False) & " ;"
            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Cannot change Project's sequence", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same rules as UpdateProjectSequence, applied to one model's Model_Project_Sequence.
    ''' </summary>
    Public Shared Function UpdateModelProjectSequence(ModelGUid As System.Guid, NewModelProjectSequence As Integer, SQLite As SQLiteDBFunctions) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If ModelGUid = Nothing OrElse NewModelProjectSequence = -1 Then Return False

            Dim sql As String = "UPDATE PM_Models SET " & _
                                "[Model_Project_Sequence] = " & NewModelProjectSequence & " WHERE [Model_GUID] = " & Miscelllaneous.ConvertGUIDToSql(ModelGUid, False) & " ;"
            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Cannot change Model's project sequence", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Only the model GUID is checked; the group GUID is written as given, so Guid.Empty is
    ''' accepted.
    ''' </summary>
    Public Shared Function UpdateModelsModelGroupGUID(modelGUID As Guid, modelGroupGUID As Guid, SQLite As SQLiteDBFunctions) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If modelGUID = Nothing Then Return False


            Dim sql As String = "UPDATE PM_Models SET " & _
                "[Model_Group_GUID] = X'" + BitConverter.ToString(modelGroupGUID.ToByteArray).Replace("-", "") + "' WHERE [Model_GUID] = " & Miscelllaneous.ConvertGUIDToSql(modelGUID, False) & " ;"
            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Cannot change Project's sequence", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Renames a group by GUID; the name goes through SqlText, so apostrophes are kept.
    ''' </summary>
    Public Shared Function UpdateModelsModelGroupName(modelGroupGUID As Guid, modelGroupName As String, SQLite As SQLiteDBFunctions) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If modelGroupGUID = Nothing Then Return False

            Dim sql As String = "UPDATE PM_Groups SET " & _
                "[Group_Name] = '" + SqlText(modelGroupName) + "' WHERE [Group_GUID] = " & Miscelllaneous.ConvertGUIDToSql(modelGroupGUID, False) & " ;"
            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Cannot change Group's name", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sets the group's Group_Order by GUID; an unset GUID returns False.
    ''' </summary>
    Public Shared Function UpdateGroupsGroupOrder(modelGroupGUID As Guid, GroupOrder As Integer, SQLite As SQLiteDBFunctions) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If modelGroupGUID = Nothing Then Return False

            Dim sql As String = "UPDATE PM_Groups SET " & _
                "[Group_Order] = " & GroupOrder & " WHERE [Group_GUID] = " & Miscelllaneous.ConvertGUIDToSql(modelGroupGUID, False) & " ;"
            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Cannot change Group's Order", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Per-model data collected from the old database during migration: the model's group GUID and
    ''' its Model_Project_Sequence there.
    ''' </summary>
    Private Structure ModelGroupAndOrder
        Dim ModelGroupGUID As System.Guid
        Dim ModelGroupOrder As Integer
    End Structure

    ''' <summary>
    ''' Copies model grouping from an older project database into a newer one. The first pass maps
    ''' each old member model GUID to its old group and sequence. The second pass matches each old
    ''' group to the new database by group name plus project name, not by GUID. Missing groups are
    ''' created with the old group GUID under the new project's GUID, while existing groups only
    ''' receive models the view lists in the same project. Failed individual writes still return
    ''' True; any exception returns False.
    ''' </summary>
    Public Shared Function MigrateModelGroupProjectOrderSV5(oldSQLite As SQLiteDBFunctions, newSQLite As SQLiteDBFunctions) As Boolean
        Try
            ' Stops before any query when either connection is missing.
            If oldSQLite Is Nothing Or newSQLite Is Nothing Then
                Return False
            End If

            '' Migrate Model Grouping information
            Dim groupList As List(Of String())
            Dim modelGroupInfo As New Dictionary(Of System.Guid, ModelGroupAndOrder)

            ' Column positions used below: 0 group name, 1 group order, 2 project name, 3 group
            ' GUID, 4 group project GUID.
            Dim sql As String = "select g.[Group_Name], g.[Group_Order], p.[Project_Name], g.[Group_GUID], g.[Group_Project_GUID] " +
                "from PM_Groups g " +
                "INNER JOIN PM_Projects p ON p.Project_GUID = g.Group_Project_GUID;"
            groupList = oldSQLite.DBSelect(sql)

            For Each group As String() In groupList
                Dim modelList As List(Of String())
                sql = "SELECT m.[model_GUID], m.[Model_Project_Sequence] FROM PM_Models m WHERE m.[model_Group_GUID] = " & Miscelllaneous.ConvertGUIDToSql(New Guid(group(3)), False)
                ' Only models whose Model_Group_GUID points at this old group are collected; all
                ' other models keep the grouping they already have in the new database.
                modelList = oldSQLite.DBSelect(sql)
                If Not modelList Is Nothing Then
                    For Each model As String() In modelList
                        Dim modelGOrder As New ModelGroupAndOrder
                        modelGOrder.ModelGroupGUID = New Guid(group(3))
                        modelGOrder.ModelGroupOrder = CInt(model(1))
                        ' Dictionary.Add throws on a repeated model GUID. That sends the whole
                        ' migration to the catch, returning False before anything is written to
                        ' the new database.
                        modelGroupInfo.Add(New Guid(model(0)), modelGOrder)
                    Next
                End If
            Next

            For Each group As String() In groupList
                sql = "select g.[Group_GUID] from PM_Groups g INNER JOIN PM_Projects p ON p.Project_GUID = g.Group_Project_GUID " +
                    "WHERE g.Group_Name = '" + SqlText(group(0)) + "' AND p.Project_Name = '" + SqlText(group(2)) + "';"
                ' No group with this name exists under a project of this name in the new database,
                ' so the group is created.
                If newSQLite.DBSelect(sql).Count = 0 Then
                    Dim projectList As List(Of String())

                    sql = "SELECT p.[Project_GUID] FROM PM_Projects p WHERE p.[Project_Name] = '" + SqlText(group(2)) + "';"
                    projectList = newSQLite.DBSelect(sql)
                    If projectList Is Nothing OrElse projectList.Count = 0 Then '' Project was deleted; keep data clean
                        Continue For
                    End If

                    ' Reuses the old group GUID and the old order text group(1), which is
                    ' concatenated unquoted and so must be numeric text.
                    sql = "INSERT INTO PM_Groups (Group_GUID, Group_Project_GUID, Group_Name, Group_Order) VALUES (" + Miscelllaneous.ConvertGUIDToSql(New Guid(group(3)), False) +
                        " , " + Miscelllaneous.ConvertGUIDToSql(New Guid(projectList(0)(0)), False) + " , '" + SqlText(group(0)) + "' , " + group(1) + ") ;"
                    If newSQLite.DBModify(sql, True) Then

                        ' Every collected model of this group is updated by GUID; a model absent
                        ' from the new database matches no row, and the update changes nothing.
                        For Each modelG As KeyValuePair(Of System.Guid, ModelGroupAndOrder) In modelGroupInfo
                            If modelG.Value.ModelGroupGUID = New Guid(group(3)) Then
                                sql = "UPDATE PM_Models SET [Model_Group_GUID] = " + Miscelllaneous.ConvertGUIDToSql(modelG.Value.ModelGroupGUID, False) + ", [Model_Project_Sequence] = " + CStr(modelG.Value.ModelGroupOrder) + " WHERE [Model_GUID] = " + Miscelllaneous.ConvertGUIDToSql(modelG.Key, False) + ";"
                                newSQLite.DBModify(sql, True)
                            End If
                        Next
                    End If
                Else
                    '' Import Model Group information
                    For Each modelG As KeyValuePair(Of System.Guid, ModelGroupAndOrder) In modelGroupInfo
                        ' For a group that already exists, a model is updated only if the view
                        ' lists it under the same project name. It then receives the old group
                        ' GUID and old sequence, as in the branch above.
                        If modelG.Value.ModelGroupGUID = New Guid(group(3)) Then
                            sql = "SELECT 1 FROM pm_View_ModelList m WHERE m.[Model_GUID] = " + Miscelllaneous.ConvertGUIDToSql(modelG.Key, False) + " AND m.[Project_Name] = '" & SqlText(group(2)) + "';"
                            Dim existList As List(Of String()) = newSQLite.DBSelect(sql)
                            If Not existList Is Nothing AndAlso existList.Count > 0 Then
                                sql = "UPDATE PM_Models SET [Model_Group_GUID] = " + Miscelllaneous.ConvertGUIDToSql(modelG.Value.ModelGroupGUID, False) + ", [Model_Project_Sequence] = " + CStr(modelG.Value.ModelGroupOrder) + " WHERE [Model_GUID] = " + Miscelllaneous.ConvertGUIDToSql(modelG.Key, False) + ";"
                                newSQLite.DBModify(sql, True)
                            End If
                        End If
                    Next
                End If
            Next

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "A problem was encountered migrating the Model Grouping information", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' One hard-coded grouping: the project ID the group belongs to, the group's order within that
    ''' project, and the member model IDs in display order.
    ''' </summary>
    Private Structure ModelGroupProject
        Dim ProjectName As String
        Dim ModelGroupOrder As Integer
        Dim ModelList As List(Of String)
    End Structure
    ''' <summary>
    ''' Creates groups for a fixed set of example models in targetDB. For each entry it inserts a
    ''' group with a fresh GUID and assigns the listed models found in that project to the group
    ''' with 1-based sequences. It then rebuilds PM_ModelGroup rows from every grouped model in the
    ''' database. Returns True unless an exception occurs; individual failed writes are not
    ''' reported.
    ''' </summary>
    Public Shared Function CreatePublicModelGroupings(targetDB As SQLiteDBFunctions) As Boolean
        Try
            Dim ModelGrouping As New Dictionary(Of String, ModelGroupProject)
            ' Starts as Guid.Empty and is compared row by row during the PM_ModelGroup rebuild
            ' below to detect where one group's rows end.
            Dim prevGroupGUID As System.Guid
            Dim modelGUID As System.Guid
            Dim dt As DataTable
            ' Keys are the group names and must be distinct, or Add throws and the method returns
            ' False after the message box. Two groups are defined for the EarthDams project, with
            ' orders 2 and 1.
            ModelGrouping.Add("LandfillH", New ModelGroupProject() With {
                              .ProjectName = "Landfills",
                              .ModelGroupOrder = 1,
                              .ModelList = New List(Of String)(New String() {
                                                                "LandfillH_ClayCoverHighRain",
                                                                "LandfillH_ClayCoverLowRain",
                                                                "LandfillH_SandCoverHighRain"
                                                                })
                              })
            '' EarthDams
            ModelGrouping.Add("Muskat", New ModelGroupProject() With {
                              .ProjectName = "EarthDams",
                              .ModelGroupOrder = 2,
                              .ModelList = New List(Of String)(New String() {
                                                                "Muskat_h10",
                                                                "Muskat_h2",
                                                                "Muskat_h4",
                                                                "Muskat_h6",
                                                                "Muskat_h8",
                                                                "Muskat_h10_GT",
                                                                "Muskat_h2_GT",
                                                                "Muskat_h4_GT",
                                                                "Muskat_h6_GT",
                                                                "Muskat_h8_GT"
                                                                })
                              })
            '' WaterFlow
            ModelGrouping.Add("Tsai 1993", New ModelGroupProject() With {
                              .ProjectName = "WaterFlow",
                              .ModelGroupOrder = 1,
                              .ModelList = New List(Of String)(New String() {
                                                                "Tsai1993_Case1",
                                                                "Tsai1993_Case2",
                                                                "Tsai1993_Case3"
                                                                })
                              })
            '' "USMEP_Textbook/Foundations
            ModelGrouping.Add("HouseFoundation", New ModelGroupProject() With {
                              .ProjectName = "Foundations",
                              .ModelGroupOrder = 1,
                              .ModelList = New List(Of String)(New String() {
                                                                "HouseFoundationSS",
                                                                "HouseFoundation"
                                                                })
                              })
            '' USMEP_Textbook/Ponds
            ModelGrouping.Add("CircularPond", New ModelGroupProject() With {
                              .ProjectName = "Ponds",
                              .ModelGroupOrder = 1,
                              .ModelList = New List(Of String)(New String() {
                                                                "CircularPondTherm",
                                                                "TCircularPond"
                                                                })
                              })
            '' EarthCovers
            ModelGrouping.Add("ACAP", New ModelGroupProject() With {
                              .ProjectName = "EarthCovers",
                              .ModelGroupOrder = 1,
                              .ModelList = New List(Of String)(New String() {
                                                                "ACAP Albany 5",
                                                                "ACAP Altamont 4",
                                                                "ACAP Apple Valley 4",
                                                                "ACAP Boardman 1-7",
                                                                "ACAP Boardman 2-5",
                                                                "ACAP Helena11",
                                                                "ACAP Marina 5",
                                                                "ACAP Marion 6",
                                                                "ACAP Monticello 4",
                                                                "ACAP Omaha1 - 5",
                                                                "ACAP Omaha2- 6",
                                                                "ACAP Polson6",
                                                                "ACAP Sacramento 1-5",
                                                                "ACAP Sacramento 2-5"
                                                                })
                              })
            '' USMEP_Textbook
            ModelGrouping.Add("Rykaart Tailings Dam", New ModelGroupProject() With {
                              .ProjectName = "USMEP_Textbook",
                              .ModelGroupOrder = 1,
                              .ModelList = New List(Of String)(New String() {
                                                                "Rykaart_3DTailingsDam_Modified_SSSat",
                                                                "Rykaart_3DTailingsDam_Modified_SS",
                                                                "Rykaart_3DTailingsDam_Modified_T"
                                                                })
                              })
            '' EarthDams
            ModelGrouping.Add("Pentland_Earth_Fill_Dam", New ModelGroupProject() With {
                              .ProjectName = "EarthDams",
                              .ModelGroupOrder = 1,
                              .ModelList = New List(Of String)(New String() {
                                                                "Earth_Fill_Dam",
                                                                "Earth_Fill_Dam_GT",
                                                                "T_Earth_Fill_Dam_RDD",
                                                                "Pentland3D_Dam01",
                                                                "Pentland3D_DamDrawDown01"
                                                                })
                              })

            For Each anEntry As KeyValuePair(Of String, ModelGroupProject) In ModelGrouping
                Dim groupGUID As Guid = Guid.NewGuid()
                ' The group is tied to its project only through the Group_ProjectID text, not a
                ' project GUID. The hard-coded names contain no apostrophes, so they are
                ' concatenated directly.
                Dim sql As String = "INSERT INTO [PM_Groups] (Group_GUID, Group_ProjectID, Group_Name, Group_Order) " +
                    "VALUES (" + Miscelllaneous.ConvertGUIDToSql(groupGUID, False) + ",'" + anEntry.Value.ProjectName + "','" + anEntry.Key + "'," + CStr(anEntry.Value.ModelGroupOrder) + ");"
                ' Models are assigned only when the group row was inserted; otherwise the whole
                ' entry is skipped.
                If targetDB.DBModify(sql, True) Then
                    Dim seq As Integer = 0
                    '' For each model
                    '' determine if it is in the database
                    '' Add it into the group
                    For Each aModel As String In anEntry.Value.ModelList
                        ' The sequence advances for every listed ID, whether found or not, so it
                        ' reflects list position: if the second of three models is missing, the
                        ' third still gets 3.
                        seq += 1
                        Dim modelList As List(Of String())
                        ' Models are matched by Model_ID within Model_ProjectID, and the first
                        ' match is used.
                        sql = "SELECT m.[Model_GUID] FROM PM_Models m WHERE m.[Model_ID] = '" + aModel + "' AND m.[Model_ProjectID] = '" + anEntry.Value.ProjectName + "';"

                        modelList = targetDB.DBSelect(sql)
                        If Not modelList Is Nothing AndAlso modelList.Count > 0 Then
                            modelGUID = New Guid(modelList(0)(0))
                            sql = "UPDATE PM_Models SET [Model_Project_Sequence] = " + CStr(seq) +
                                    ", [Model_Group_GUID] = " + Miscelllaneous.ConvertGUIDToSql(groupGUID, False) +
                                    " WHERE [Model_GUID] = " + Miscelllaneous.ConvertGUIDToSql(modelGUID, False) + ";"
                            modelList = targetDB.DBSelect(sql)
                            ' Writes the group GUID and sequence directly on the model row;
                            ' PM_ModelGroup is filled from these columns below.
                            targetDB.DBModify(sql, True)
                        End If
                    Next
                    '' Convert Model grouping into models as one-to-many
                    Dim modelgroupOrder As Integer = 0
                    ' The count is used only to check that the database answered; its value is
                    ' never read.
                    sql = "SELECT COUNT(*) FROM PM_ModelGroup;"
                    dt = targetDB.DBSelectWithDataTable(sql)
                    If Not dt Is Nothing Then
                        ' Reads every model that has a group, across all groups and not only this
                        ' entry's, sorted by group name and then sequence, so each group's rows
                        ' are contiguous when group names are distinct.
                        sql = "SELECT g.Group_Name, m.Model_ID, m.Model_Project_Sequence, g.Group_GUID ,m.Model_GUID FROM PM_Models m, PM_Groups g " +
                            "WHERE m.Model_Group_GUID = g.Group_GUID ORDER BY g.Group_Name, m.Model_Project_Sequence;"
                        dt = targetDB.DBSelectWithDataTable(sql)
                        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                            sql = ""
                            For Each row As DataRow In dt.Rows
                                ' Numbering restarts at 1 when the group GUID changes and
                                ' otherwise counts rows, so gaps close up: sequences 1 and 3 in
                                ' one group become orders 1 and 2, and the next group starts again
                                ' at 1.
                                If prevGroupGUID = New Guid(row("Group_GUID").ToString()) Then
                                    modelgroupOrder += 1
                                Else
                                    modelgroupOrder = 1
                                End If
                                prevGroupGUID = New Guid(row("Group_GUID").ToString())
                                modelGUID = New Guid(row("Model_GUID").ToString())
                                sql += InsertOneGroupModel(prevGroupGUID, modelGUID, modelgroupOrder)
                            Next
                        End If
                        ' Runs the combined REPLACE script once per entry, so later entries emit
                        ' rows for earlier groups again.
                        targetDB.DBModify(sql, True)
                    End If
                End If
            Next

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "A problem was encountered creating the Model Groupings for Public models", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes Model_Group_Sequence, a column separate from the Model_Project_Sequence used by the
    ''' migration and public grouping code.
    ''' </summary>
    Public Shared Function UpdateModelsModelGroupOrder(modelGUID As Guid, modelGroupOrder As Integer, SQLite As SQLiteDBFunctions) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If modelGUID = Nothing Then Return False

            Dim sql As String = "UPDATE PM_Models SET " & _
                "[Model_Group_Sequence] = " & modelGroupOrder & " WHERE [Model_GUID] = " & Miscelllaneous.ConvertGUIDToSql(modelGUID, False) & " ;"
            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Cannot change Model's Group Sequence", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Keeps PM_Config to a single row: everything is deleted, then one row with the software
    ''' version and the given system text is inserted. If the delete fails, nothing is inserted and
    ''' False is returned.
    ''' </summary>
    Public Shared Function UpdateSystemInfo(SQLite As SQLiteDBFunctions, systemInfo As String) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            Dim sql As String = "DELETE FROM PM_Config;"
            If SQLite.DBModify(sql, True) Then
                sql = "INSERT INTO PM_Config (PM_Version, PM_System) VALUES ('" & _
                    GlobalSettings.SoftwareVersion & "' , '" & _
                    SqlText(systemInfo) & "') ;"
                Return SQLite.DBModify(sql, True)
            Else
                Return False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Cannot change system info", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rewrites one group's membership from an ordered list on the shared connection, in one
    ''' script. All of the group's PM_ModelGroup rows are deleted and each GUID is re-added at its
    ''' 1-based position, so [A, B, C] gives sequences 1, 2 and 3. An empty list only deletes; a
    ''' Nothing list throws and returns False after the message box.
    ''' </summary>
    Public Shared Function UpdateOneModelGroupSequence(GroupGUID As Guid, modelSequenceList As List(Of Guid)) As Boolean

        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If GroupGUID = Nothing OrElse GroupGUID = System.Guid.Empty Then
                Return False
            End If

            Dim sql As String = "DELETE FROM PM_ModelGroup WHERE Group_GUID = " + Miscelllaneous.ConvertGUIDToSql(GroupGUID, False) + "; "
            For i = 0 To modelSequenceList.Count - 1
                sql += InsertOneGroupModel(GroupGUID, modelSequenceList(i), i + 1)
            Next

            Return SQLite.DBModify(sql, True)

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Update Model Group Sequence", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Deletes a project in dependent-first order. Process rows are found through the models'
    ''' project GUID, so they must go before the models; deleting the models first would leave that
    ''' subquery empty and the process rows behind. The project row goes last, and group, membership
    ''' and link tables are not changed here.
    ''' </summary>
    Public Shared Function DeleteOneProject(ByVal projectGUID As Guid, SQLite As SQLiteDBFunctions) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If projectGUID = Nothing OrElse projectGUID = System.Guid.Empty Then Return False

            Dim sql As String
            sql = "DELETE FROM PM_ModelProcess WHERE [Model_GUID] IN " + _
                    "( SELECT m.[Model_GUID]  from pm_models m where m.[Model_Project_GUID] = X'" + BitConverter.ToString(projectGUID.ToByteArray).Replace("-", "") + "') ; "
            If SQLite.DBModify(sql, True) Then
                sql = "DELETE FROM PM_Models WHERE [Model_Project_GUID] = X'" + BitConverter.ToString(projectGUID.ToByteArray).Replace("-", "") + "' ; "
                If SQLite.DBModify(sql, True) Then
                    sql = "DELETE FROM PM_Projects WHERE [Project_GUID] = X'" + BitConverter.ToString(projectGUID.ToByteArray).Replace("-", "") + "' ; "
                    Return SQLite.DBModify(sql, True)
                Else
                    Return False
                End If
            End If
            ' Reached when the process-row delete reports failure.
            Return False
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Check Project", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shared-connection overload that matches by GUID only, with no path.
    ''' </summary>
    Public Shared Function DeleteOneModel(ByVal modelGUID As Guid) As Boolean
        Return DeleteOneModel(modelGUID, "", SQLite)
    End Function

    ''' <summary>
    ''' Removes a model's process rows by GUID, then its model row, then its group memberships and
    ''' every link where it is either the child or the parent. Each step runs only if the previous
    ''' one reported success.
    ''' </summary>
    Public Shared Function DeleteOneModel(ByVal modelGUID As Guid, modelPath As String, SQLite As SQLiteDBFunctions) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If modelGUID = Nothing OrElse modelGUID = System.Guid.Empty Then Return False

            Dim sql As String
            sql = "DELETE FROM PM_ModelProcess WHERE [Model_GUID] = X'" + BitConverter.ToString(modelGUID.ToByteArray).Replace("-", "") + "' ; "
            If SQLite.DBModify(sql, True) Then
                ' When modelPath is given, any model row stored at that path is removed as well,
                ' whatever its GUID.
                sql = "DELETE FROM PM_Models WHERE [Model_GUID] = X'" + BitConverter.ToString(modelGUID.ToByteArray).Replace("-", "") + "'" + If(String.IsNullOrEmpty(modelPath), "", " OR [Model_FilePathAndName] = '" + modelPath.Replace("'", "''") + "'") + " ; "
                If SQLite.DBModify(sql, True) Then

                    sql = "DELETE FROM PM_ModelGroup WHERE [Model_GUID] = " & Miscelllaneous.ConvertGUIDToSql(modelGUID, False) & ";"
                    sql += "DELETE FROM PM_ModelLink WHERE [ModelGUID] = " & Miscelllaneous.ConvertGUIDToSql(modelGUID, False) & " OR " &
                                                               "[ParentGUID] = " & Miscelllaneous.ConvertGUIDToSql(modelGUID, False) & ";"
                    Return SQLite.DBModify(sql, True)

                End If
            End If
            Return False
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Check Project", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes only the PM_Groups row; models keep their Model_Group_GUID and PM_ModelGroup keeps
    ''' its membership rows.
    ''' </summary>
    Public Shared Function DeleteOneModelGroup(modelGroupGUID As Guid, SQLite As SQLiteDBFunctions) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If
            If modelGroupGUID = Nothing OrElse modelGroupGUID = System.Guid.Empty Then Return False

            Dim sql As String
            sql = "DELETE FROM PM_Groups WHERE [Group_GUID] = X'" + BitConverter.ToString(modelGroupGUID.ToByteArray).Replace("-", "") + "' ; "
            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Delete Model Group", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the favorite row for one model GUID on the shared connection.
    ''' </summary>
    Public Shared Function DeleteOneFavoriteModel(mGUID As Guid) As Boolean
        If SQLite Is Nothing Then Return False

        Dim sql As String = ""
        Try
            sql = "DELETE FROM PM_Favorite WHERE ModelGUID = " + Miscelllaneous.ConvertGUIDToSql(mGUID, False) + "; "

            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Delete Model Favorite", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Clears process rows, models and projects in that order, stopping at the first failure.
    ''' Groups, memberships, links, folders and recent files are kept.
    ''' </summary>
    Public Shared Function DeleteAllProjects(SQLite As SQLiteDBFunctions) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If

            Dim sql As String = "DELETE FROM PM_ModelProcess ; "
            If SQLite.DBModify(sql, True) Then
                sql = "DELETE FROM PM_Models ; "
                If SQLite.DBModify(sql, True) Then
                    sql = "DELETE FROM PM_Projects ; "
                    Return SQLite.DBModify(sql, True)
                Else
                    Return False
                End If
            End If
            Return False

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Clear Up  Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same order as DeleteAllProjects but on the shared connection, and PM_ModelLink is cleared in
    ''' the same step as PM_Models.
    ''' </summary>
    Public Shared Function DeleteAllModels() As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If

            Dim sql As String = "DELETE FROM PM_ModelProcess ; "
            If SQLite.DBModify(sql, True) Then
                sql = "DELETE FROM PM_Models; DELETE FROM PM_ModelLink; "
                If SQLite.DBModify(sql, True) Then
                    sql = "DELETE FROM PM_Projects ; "
                    Return SQLite.DBModify(sql, True)
                Else
                    Return False
                End If
            End If
            Return False

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Clear Up  Database", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns each distinct Model_Features value as a one-element array; values are whole stored
    ''' strings, not split into single keywords.
    ''' </summary>
    Public Shared Function GetModelKeywords(SQLite As SQLiteDBFunctions) As List(Of String())
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "select distinct m.[Model_Features] from pm_models m ;"
            Return SQLite.DBSelect(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns recent files whose path ends in any of the given suffixes, newest first, as the four
    ''' selected columns. An empty FileTypes array returns Nothing; a Nothing array throws on Length
    ''' and is reported by the catch.
    ''' </summary>
    Public Shared Function GetRecentModelFiles(SQLite As SQLiteDBFunctions, FileTypes() As String) As List(Of String())
        Try
            If SQLite Is Nothing OrElse FileTypes.Length = 0 Then
                Return Nothing
            End If
            Dim sql As String = ""

            ' The outer query repeats the newest-first ORDER BY because SQL does not carry a
            ' subquery's ordering through to the outer SELECT.
            sql = "SELECT [FilePath],[ModelGUID], [AppID] ,[RootFolder] FROM ( SELECT r.[FilePath],r.[ModelGUID], r.[AppID] ,r.[RootFolder],r.[LastModifiedDate] FROM PM_RecentModels r WHERE " + BuildLikePattern("r.[FilePath]", FileTypes) + " ORDER BY r.[LastModifiedDate] DESC ) ORDER BY [LastModifiedDate] DESC;"

            Return SQLite.DBSelect(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Recent Models", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Joins one suffix test per file type with OR: types .x1 and .x2 on r.[FilePath] give
    ''' r.[FilePath] LIKE '%.x1' OR r.[FilePath] LIKE '%.x2'. An empty array gives an empty string.
    ''' </summary>
    Private Shared Function BuildLikePattern(FieldName As String, FileTypes() As String) As String
        Try
            Dim rePattern As String = ""
            For Each FileType As String In FileTypes
                If String.IsNullOrEmpty(rePattern) Then
                    rePattern = FieldName + " LIKE '%" + SqlText(FileType) + "'"
                Else
                    rePattern += " OR " + FieldName + " LIKE '%" + SqlText(FileType) + "'"
                End If
            Next

            Return rePattern
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager BuildLikePattern", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Records one opened file, first trimming each application's history so that old entries do
    ''' not accumulate.
    ''' </summary>
    Public Shared Function InsertRecentModel(ByVal SQLite As SQLiteDBFunctions, ByVal oneFile As SYMENIAGlobalConfig.FILE_RECORD) As Boolean
        Try
            If SQLite Is Nothing Then
                Return False
            End If

            ''  delete some old to clean up 
            Dim sql As String = "SELECT * FROM (SELECT r.[AppID], count(*) as 'count' FROM PM_RecentModels r GROUP BY r.[AppID]) d WHERE d.[count] > 20;"
            Dim deleteList As DataTable = SQLite.DBSelectWithDataTable(sql)
            If Not deleteList Is Nothing AndAlso deleteList.Rows.Count > 0 Then
                For Each oneRow As DataRow In deleteList.Rows
                    ' LIMIT 20, 100 skips the 20 newest rows of that application and takes up to
                    ' the next 100, which are then deleted by path; an application with 25 rows
                    ' loses its 5 oldest. Because the trim runs before the insert, an application
                    ' can hold 21 rows until the next call.
                    sql = "DELETE FROM PM_RecentModels WHERE FilePath in (SELECT r.[FilePath]  FROM PM_RecentModels r WHERE r.[AppID] = " + _
                          oneRow("AppId").ToString + " ORDER BY r.[LastModifiedDate] DESC LIMIT 20, 100);"
                    SQLite.DBModify(sql, True)
                Next
            End If

            ' REPLACE with datetime('now','localtime') stamps the entry with the current local
            ' time. That moves it to the top of the newest-first ordering used by
            ' GetRecentModelFiles and by the trim above.
            sql = "REPLACE INTO PM_RecentModels (FilePath, ModelGUID, AppID, RootFolder, LastModifiedDate) " & _
                  "VALUES ('" & SqlText(oneFile.filePathName) & "' , " & Miscelllaneous.ConvertGUIDToSql(oneFile.modelGUID, False) & ", " & _
                  CInt(oneFile.appID) & ", '" & SqlText(oneFile.rootFolder) & "', datetime('now','localtime') ) ;"
            Return SQLite.DBModify(sql, True)

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Recent Models", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends one usage row with the feature's enum member name (not its number), two key-value
    ''' pairs and the current local time; all text goes through SqlText.
    ''' </summary>
    Public Shared Function InsertFeatureUsageRecord(SQLite As SQLiteDBFunctions, f As VendorCode.BENTLEY_FEATURE,
                                                    key1 As String, value1 As String,
                                                    key2 As String, value2 As String) As Boolean
        If SQLite Is Nothing Then Return False

        Dim sql As String = ""
        Try
            sql += "INSERT INTO PM_Usage VALUES('" + SqlText(System.Enum.GetName(GetType(VendorCode.BENTLEY_FEATURE), f)) + "','" + SqlText(key1) + "','" + SqlText(value1) + "','" + SqlText(key2) + "','" + SqlText(value2) + "',datetime('now','localtime')); " + vbCrLf
            Return SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "InsertFeatureUsageRecord insert Function", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
    Public Shared Function SelectFeatureUsageList(SQLite As SQLiteDBFunctions) As DataTable
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "SELECT * FROM PM_Usage;"
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "SelectFeatureUsageList", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Empties PM_Usage. There is no connection check, so Nothing ends in the catch and a message
    ''' box.
    ''' </summary>
    Public Shared Sub CleanFeatureUsageRecordTable(SQLite As SQLiteDBFunctions)
        Try
            Dim sql As String = "DELETE FROM PM_Usage;"
            SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "CleanFeatureUsageRecordTable", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites stored paths that start with OPath so they start with TPath, in projects, models
    ''' and recent files, in that order, stopping with a message box at the first failed update.
    ''' Matching is case-insensitive and the whole value is written back upper-cased: with OPath
    ''' c:\data and TPath D:\New, C:\Data\Proj becomes D:\NEW\PROJ. SQLite's replace changes every
    ''' occurrence of OPath in the value.
    ''' </summary>
    Public Shared Function UpdateProjectAndModelRootFolder(SQLite As SQLiteDBFunctions, OPath As String, TPath As String) As Boolean
        Dim sql As String = ""
        Try
            sql = "UPDATE PM_Projects SET Project_Folder = replace( UPPER(Project_Folder), '" + _
                  SqlText(OPath.ToUpper) + "', '" + SqlText(TPath.ToUpper) + "' ) WHERE UPPER(Project_Folder) LIKE '" + _
                  SqlText(OPath.ToUpper) + "%';"
            If SQLite.DBModify(sql, True) Then
                sql = "UPDATE PM_Models SET Model_FilePathAndName = replace( UPPER(Model_FilePathAndName), '" + _
                      SqlText(OPath.ToUpper) + "', '" + SqlText(TPath.ToUpper) + "' ) WHERE UPPER(Model_FilePathAndName) LIKE '" + _
                      SqlText(OPath.ToUpper) + "%';"
                If SQLite.DBModify(sql, True) Then
                    sql = "UPDATE PM_RecentModels SET FilePath = replace( UPPER(FilePath), '" + _
                         SqlText(OPath.ToUpper) + "', '" + SqlText(TPath.ToUpper) + "' ) WHERE UPPER(FilePath) LIKE '" + _
                         SqlText(OPath.ToUpper) + "%';"
                    If SQLite.DBModify(sql, True) Then
                        Return True
                    Else
                        MessageBox.Show("Cannot update recent model list", "ProjectManager Rootfolder Change", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Else
                    MessageBox.Show("Cannot update models", "ProjectManager Rootfolder Change", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Else
                MessageBox.Show("Cannot update projects", "ProjectManager Rootfolder Change", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return False
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "ProjectManager Select Recent Models", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns one labelled count per row, sorted by label. Models with Model_DistributionModel 0
    ''' are counted under the User labels and any other value under the Example labels. Counts are
    ''' given overall, per application ID in PM_ModelProcess, and, for user models, by whether
    ''' Model_System starts with ONE_, TWO_ or THREE_. A model with several process rows counts once
    ''' in each matching application row.
    ''' </summary>
    Public Shared Function GetUserModelStat(SQLite As SQLiteDBFunctions) As DataTable
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "SELECT 'UserModelCount', count(*) FROM PM_View_ModelList v " _
                & "WHERE v.[Model_DistributionModel] = 0 " _
                & "UNION  SELECT 'ExampleModelCount', count(*) FROM PM_View_ModelList v " _
                & "WHERE v.[Model_DistributionModel] != 0 " _
                & "UNION SELECT 'UserSVFLUX', count(*) FROM PM_View_ModelList v, PM_ModelProcess p " _
                & "WHERE v.[Model_GUID] = p.[Model_GUID] " _
                & "AND v.[Model_DistributionModel] = 0 " _
                & "AND P.[Model_ApplicationID] = 1 " _
                & "UNION SELECT 'UserChemflux', count(*) FROM PM_View_ModelList v, PM_ModelProcess p " _
                & "WHERE v.[Model_GUID] = p.[Model_GUID] " _
                & "AND v.[Model_DistributionModel] = 0 " _
                & "AND P.[Model_ApplicationID] = 2 " _
                & "UNION SELECT 'UserSVSolid', count(*) FROM PM_View_ModelList v, PM_ModelProcess p " _
                & "WHERE v.[Model_GUID] = p.[Model_GUID] " _
                & "AND v.[Model_DistributionModel] = 0 " _
                & "AND P.[Model_ApplicationID] = 3 " _
                & "UNION SELECT 'UserSVHeat', count(*) FROM PM_View_ModelList v, PM_ModelProcess p " _
                & "WHERE v.[Model_GUID] = p.[Model_GUID] " _
                & "AND v.[Model_DistributionModel] = 0 " _
                & "AND P.[Model_ApplicationID] = 4 " _
                & "UNION SELECT 'UserSVAirflow', count(*) FROM PM_View_ModelList v, PM_ModelProcess p " _
                & "WHERE v.[Model_GUID] = p.[Model_GUID] " _
                & "AND v.[Model_DistributionModel] = 0 " _
                & "AND P.[Model_ApplicationID] = 9 " _
                & "UNION SELECT 'UserEVNERA', count(*) FROM PM_View_ModelList v, PM_ModelProcess p " _
                & "WHERE v.[Model_GUID] = p.[Model_GUID] " _
                & "AND v.[Model_DistributionModel] = 0 " _
                & "AND P.[Model_ApplicationID] = 13 " _
                & "UNION SELECT 'UserSVDesigner', count(*) FROM PM_View_ModelList v, PM_ModelProcess p " _
                & "WHERE v.[Model_GUID] = p.[Model_GUID] " _
                & "AND v.[Model_DistributionModel] = 0 " _
                & "AND P.[Model_ApplicationID] = 16 " _
                & "UNION SELECT 'ExampleSVFLUX', count(*) FROM PM_View_ModelList v, PM_ModelProcess p " _
                & "WHERE v.[Model_GUID] = p.[Model_GUID] " _
                & "AND v.[Model_DistributionModel] != 0 " _
                & "AND P.[Model_ApplicationID] = 1 " _
                & "UNION SELECT 'ExampleChemflux', count(*) FROM PM_View_ModelList v, PM_ModelProcess p " _
                & "WHERE v.[Model_GUID] = p.[Model_GUID] " _
                & "AND v.[Model_DistributionModel] != 0 " _
                & "AND P.[Model_ApplicationID] = 2 " _
                & "UNION SELECT 'ExampleSVSolid', count(*) FROM PM_View_ModelList v, PM_ModelProcess p " _
                & "WHERE v.[Model_GUID] = p.[Model_GUID] " _
                & "AND v.[Model_DistributionModel] != 0 " _
                & "AND P.[Model_ApplicationID] = 3 " _
                & "UNION SELECT 'ExampleSVHeat', count(*) FROM PM_View_ModelList v, PM_ModelProcess p " _
                & "WHERE v.[Model_GUID] = p.[Model_GUID] " _
                & "AND v.[Model_DistributionModel] != 0 " _
                & "AND P.[Model_ApplicationID] = 4 " _
                & "UNION SELECT 'ExampleSVAirflow', count(*) FROM PM_View_ModelList v, PM_ModelProcess p " _
                & "WHERE v.[Model_GUID] = p.[Model_GUID] " _
                & "AND v.[Model_DistributionModel] != 0 " _
                & "AND P.[Model_ApplicationID] = 9 " _
                & "UNION SELECT 'ExampleEVNERA', count(*) FROM PM_View_ModelList v, PM_ModelProcess p " _
                & "WHERE v.[Model_GUID] = p.[Model_GUID] " _
                & "AND v.[Model_DistributionModel] != 0 " _
                & "AND P.[Model_ApplicationID] = 13 " _
                & "UNION SELECT 'ExampleSVDesigner', count(*) FROM PM_View_ModelList v, PM_ModelProcess p " _
                & "WHERE v.[Model_GUID] = p.[Model_GUID] " _
                & "AND v.[Model_DistributionModel] != 0 " _
                & "AND P.[Model_ApplicationID] = 16 " _
                & "UNION SELECT 'UserModel1DCount', count(*) FROM PM_View_ModelList v " _
                & "WHERE v.[Model_DistributionModel] = 0 AND v.[Model_System] LIKE 'ONE_%' " _
                & "UNION SELECT 'UserModel2DCount', count(*) FROM PM_View_ModelList v " _
                & "WHERE v.[Model_DistributionModel] = 0 AND v.[Model_System] LIKE 'TWO_%' " _
                & "UNION SELECT 'UserModel3DCount', count(*) FROM PM_View_ModelList v " _
                & "WHERE v.[Model_DistributionModel] = 0 AND v.[Model_System] LIKE 'THREE_%' " _
                & "ORDER BY 1;"
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Usage Data Collection", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Has no Try block, so a database exception reaches the caller instead of a message box.
    ''' </summary>
    Public Shared Function GetAllModelsInDatabase(ByVal SQLite As SQLiteDBFunctions) As DataTable
        If SQLite Is Nothing Then
            Return Nothing
        End If
        Dim sql As String = "SELECT m.[Model_Project_GUID], m.[Model_GUID] from PM_Models m;"
        Return SQLite.DBSelectWithDataTable(sql)
    End Function
    ''' <summary>
    ''' Returns the features of every model whose Model_DistributionModel is not -1, including 0 and
    ''' all other values, ordered by model ID.
    ''' </summary>
    Public Shared Function GetModelKeywordsStatistics(SQLite As SQLiteDBFunctions) As DataTable
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If

            Dim sql As String = "SELECT " +
                    "m.[Model_Features] " +
                    "FROM PM_Models m WHERE m.[Model_DistributionModel] != -1 ORDER BY m.[Model_ID];"
            Return SQLite.DBSelectWithDataTable(sql)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Usage Keywords statistics", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing without a connection, an empty string when PM_Config has no row, and
    ''' otherwise the PM_System text stored by UpdateSystemInfo.
    ''' </summary>
    Public Shared Function GetSystemInfo(SQLite As SQLiteDBFunctions) As String
        Try
            If SQLite Is Nothing Then
                Return Nothing
            End If
            Dim sql As String = "SELECT * FROM PM_Config Limit 1;"
            Dim dt As DataTable = SQLite.DBSelectWithDataTable(sql)
            ' A Nothing table would throw here and end in the catch with an empty string.
            If dt.Rows.Count > 0 Then
                Return dt.Rows(0)("PM_System").ToString()
            End If

            Return ""
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "System information", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns table names from PM_LastUpdatedTable in ID order. An empty table gives an empty
    ''' list; any error, including an unset shared connection, gives Nothing, so callers must handle
    ''' both.
    ''' </summary>
    Public Shared Function LastUpdatedDBTable() As List(Of String)
        Dim updatedTables As New List(Of String)
        Try
            Dim sql As String = "SELECT TableName FROM PM_LastUpdatedTable Order By ID;"
            Dim dt As DataTable = SQLite.DBSelectWithDataTable(sql)
            If Not dt.Rows Is Nothing AndAlso dt.Rows.Count > 0 Then
                For Each row As DataRow In dt.Rows
                    updatedTables.Add(row("TableName").ToString())
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Last Updated Table", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
        Return updatedTables
    End Function

    ''' <summary>
    ''' Clears the list that LastUpdatedDBTable reads; errors, including an unset connection, only
    ''' show a message box.
    ''' </summary>
    Public Shared Sub CleanLastUpdateTable()
        Try
            Dim sql As String = "DELETE FROM PM_LastUpdatedTable;"
            SQLite.DBModify(sql, True)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Last Updated Table", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Posts the collection as form fields and decodes the reply as UTF-8. Any failure returns the
    ''' literal text Error, which callers cannot tell apart from a server reply of the same text.
    ''' The client is disposed in Finally on both paths.
    ''' </summary>
    Public Shared Function HttpPost(URL As String, Parameters As Specialized.NameValueCollection) As String
        Dim webClient As New System.Net.WebClient
        Try
            Miscelllaneous.EnableTLS1p2ForLegacySystems()
            Dim result As Byte() = webClient.UploadValues(URL, "POST", Parameters)
            Dim response As String = Text.Encoding.UTF8.GetString(result)

            Return response

        Catch ex As Exception
            Return "Error"
        Finally
            webClient.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Fetches a URI and returns the body with surrounding whitespace trimmed. There is no Try, so
    ''' network and HTTP errors reach the caller as exceptions. The Using blocks dispose the
    ''' response and reader even when reading throws.
    ''' </summary>
    Public Shared Function HttpGet(URI As String) As String
        Dim req As System.Net.WebRequest = System.Net.WebRequest.Create(URI)
        ' Get response  
        Using resp As System.Net.WebResponse = req.GetResponse()
            ' Get the response stream and read the whole contents as a string  
            Using reader As New StreamReader(resp.GetResponseStream())
                Return reader.ReadToEnd().Trim()
            End Using
        End Using
    End Function
End Class
End Namespace
