' Checks models against the display filters stored in the global configuration, and removes models
' from the in-memory indexes, from disk and from the database. Each ModelMatches*Criteria function
' tests one filter option, where an empty option list means no filtering.
' ModelMatchesSearchCriteriaV2 chains these tests and stops at the first one that fails.
' SetCriteriaForModelVisibility resets whichever options would hide a given model. Deletion works
' on shared state (ModelDic keyed by model GUID, ProjectDic mapping a project id to its model
' GUIDs, ModelLinkLst and ModelGroupDic), and DeleteOneModel strips the GUID from each of these
' before it removes the ModelDic entry. Shared helpers turn enum values into display text, test
' whether a filter list selects every value, and read the GUID and project id from a model or
' project XML file.
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports System.IO
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIADataStore
Imports SYMENIA.SVSFEModels


Namespace SVSFEModels

    Partial Public Class SYMENIAProjectAndModel
        Implements ICloneable

#Region "Properties"

        ' <XmlIgnore()>
        ' Public ModelDic As Dictionary(Of Guid, OneModel)

        'New model group

#End Region

#Region "Model Criteria"

        ''' <summary>
        ''' An empty option list disables this filter. Otherwise the model's Solver enum is cast to
        ''' Integer so it can be compared with the stored integer options.
        ''' </summary>
        Public Function ModelMatchesSolverCriteria(ByVal aModel As OneModel) As Boolean
            Dim theOptions As List(Of Integer) = GlobalSettings.SYMENIA_Config.displayModelSolverOptionsV2
            Return theOptions.Count = 0 OrElse theOptions.Contains(CInt(aModel.Solver))
        End Function

        ''' <summary>
        ''' An empty list means no type filter. Otherwise the model's IsTransient flag chooses which
        ''' of the two solution types must be in the list, so a list holding both types lets every
        ''' model through.
        ''' </summary>
        Public Function ModelMatchesTypeCriteria(ByVal aModel As OneModel) As Boolean
            Dim theOptions As List(Of Integer) = GlobalSettings.SYMENIA_Config.displayModelTypeOptionsV2
            If theOptions.Count = 0 Then
                Return True
            ElseIf aModel.IsTransient AndAlso theOptions.Contains(OneModel.MODEL_SOLUTION_TYPE.TRANSIENT) Then
                Return True
            ElseIf Not aModel.IsTransient AndAlso theOptions.Contains(OneModel.MODEL_SOLUTION_TYPE.STEADY) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Option 0 disables the filter. When the option is RECENTMODEL, the model passes only if
        ''' its GUID appears in the recent file records. Any other non-zero option value ends at the
        ''' final Return False.
        ''' </summary>
        Public Function ModelMatchesRecentCriteria(ByVal aModel As OneModel) As Boolean
            If GlobalSettings.SYMENIA_Config.displayModelRecentOption = 0 Then
                Return True
            End If

            If GlobalSettings.SYMENIA_Config.displayModelRecentOption = MODEL_RECENT.RECENTMODEL Then
                ' Records are matched on the model GUID, not on the file name.
                For Each theRecord As SYMENIABaseClass.SYMENIAGlobalConfig.FILE_RECORD In GlobalSettings.SYMENIA_Config.RecentFileList(False)
                    If theRecord.modelGUID = aModel.ModelGUID Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Function

        ''' <summary>
        ''' Builds a lower-cased, de-duplicated term list from the comma-separated Keywords and
        ''' Features. It then splits the search option into words, keeping double-quoted phrases
        ''' together, and requires every non-empty search word to match a term or a field of the
        ''' model.
        ''' </summary>
        <Obsolete()>
        Public Function ModelMatchesSearchwordsCriteria(ByVal aProject As OneProject, ByVal aModel As OneModel) As Boolean
            Dim theKeywords As New List(Of String)

            ' In VB, comparing a String with Nothing treats Nothing and "" as equal, so a null
            ' keyword string and an empty one both skip this block.
            If aModel.Keywords <> Nothing Then
                For Each theWord As String In aModel.Keywords.Split(","c)
                    ' Trimming and lower-casing make entries such as "Tunnel , tunnel" collapse
                    ' into the single term "tunnel".
                    theWord = Trim(theWord).ToLower()
                    If theWord <> "" AndAlso Not theKeywords.Contains(theWord) Then
                        theKeywords.Add(theWord)
                    End If
                Next
            End If

            ' Features go into the same list as keywords, so a search word may match either one.
            If aModel.Features <> Nothing Then
                For Each theFeature As String In aModel.Features.Split(","c)
                    theFeature = Trim(theFeature).ToLower()
                    If theFeature <> "" AndAlso Not theKeywords.Contains(theFeature) Then
                        theKeywords.Add(theFeature)
                    End If
                Next
            End If

            Dim theSearchWords As New List(Of String)
            Dim inQuote As Boolean = False
            ' The search text is lower-cased to match the lower-cased terms. RemoveEmptyEntries
            ' stops runs of spaces from producing empty tokens.
            For Each theText As String In Trim(GlobalSettings.SYMENIA_Config.displayModelSearchOption).ToLower().Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                Dim firstQuote As Integer = theText.IndexOf("""")
                ' A token is cut at its second quote, so a token such as "rock" (with both quotes)
                ' is handled as two parts: the opening-quoted word, then the lone closing quote.
                Dim secondQuote As Integer = theText.IndexOf("""", firstQuote + 1)
                ' Trace for the input "rock slope" tunnel (with the first two words in quotes).
                ' The token that starts with a quote adds "rock" and sets inQuote. The token that
                ' ends with a quote appends to give "rock slope" and clears inQuote. Then "tunnel"
                ' is added as its own word, giving the list rock slope, tunnel.
                While theText <> ""
                    Dim thePart As String
                    If secondQuote <> -1 Then
                        thePart = theText.Substring(0, secondQuote)
                        theText = theText.Substring(secondQuote)
                        firstQuote = theText.IndexOf("""")
                        secondQuote = theText.IndexOf("""", firstQuote + 1)
                    Else
                        thePart = theText
                        theText = ""
                        firstQuote = -1
                        secondQuote = -1
                    End If

                    ' While inside a phrase, parts are appended to the last entry instead of being
                    ' added as new words. A part that starts or ends with a quote closes the
                    ' phrase.
                    If inQuote Then
                        If thePart.StartsWith("""") Then
                            inQuote = False
                            theSearchWords.Add(thePart.Substring(1))
                        ElseIf thePart.EndsWith("""") Then
                            inQuote = False
                            ' A space is added only when the phrase built so far is not empty, so
                            ' the phrase gets no leading space.
                            If theSearchWords(theSearchWords.Count - 1) <> "" Then
                                theSearchWords(theSearchWords.Count - 1) &= " "
                            End If
                            theSearchWords(theSearchWords.Count - 1) &= thePart.Substring(0, thePart.Length - 1)
                        Else
                            If theSearchWords(theSearchWords.Count - 1) <> "" Then
                                theSearchWords(theSearchWords.Count - 1) &= " "
                            End If
                            theSearchWords(theSearchWords.Count - 1) &= thePart
                        End If
                    ElseIf thePart.StartsWith("""") Then
                        inQuote = True
                        theSearchWords.Add(thePart.Substring(1))
                    ElseIf thePart.EndsWith("""") Then
                        inQuote = True
                        theSearchWords.Add(thePart.Substring(0, thePart.Length - 1))
                        theSearchWords.Add("")
                    Else
                        theSearchWords.Add(thePart)
                    End If
                End While
            Next

            ' Every non-empty search word must match, or the function returns False at once. An
            ' empty search list returns True. Empty entries left by the quote handling are
            ' skipped.
            Dim wordIndex As Integer = -1
            While wordIndex < theSearchWords.Count - 1
                wordIndex += 1
                Dim isFound As Boolean = False
                If theSearchWords(wordIndex) <> "" Then
                    ' Exact term matches are tried first, then the word joined by spaces with the
                    ' next one to five words, so a multi-word keyword can match. Example: terms
                    ' hold "rock slope" and the search words are rock, slope. "rock" alone fails,
                    ' the pair "rock slope" matches, and wordIndex moves past "slope".
                    If theKeywords.Contains(theSearchWords(wordIndex)) Then
                        isFound = True
                    ElseIf wordIndex < theSearchWords.Count - 1 AndAlso theKeywords.Contains(theSearchWords(wordIndex) & " " & theSearchWords(wordIndex + 1)) Then
                        isFound = True
                        wordIndex += 1
                    ElseIf wordIndex < theSearchWords.Count - 2 AndAlso theKeywords.Contains(theSearchWords(wordIndex) & " " & theSearchWords(wordIndex + 1) & " " & theSearchWords(wordIndex + 2)) Then
                        isFound = True
                        wordIndex += 2
                    ElseIf wordIndex < theSearchWords.Count - 3 AndAlso theKeywords.Contains(theSearchWords(wordIndex) & " " & theSearchWords(wordIndex + 1) & " " & theSearchWords(wordIndex + 2) & " " & theSearchWords(wordIndex + 3)) Then
                        isFound = True
                        wordIndex += 3
                    ElseIf wordIndex < theSearchWords.Count - 4 AndAlso theKeywords.Contains(theSearchWords(wordIndex) & " " & theSearchWords(wordIndex + 1) & " " & theSearchWords(wordIndex + 2) & " " & theSearchWords(wordIndex + 3) & " " & theSearchWords(wordIndex + 4)) Then
                        isFound = True
                        wordIndex += 4
                    ElseIf wordIndex < theSearchWords.Count - 5 AndAlso theKeywords.Contains(theSearchWords(wordIndex) & " " & theSearchWords(wordIndex + 1) & " " & theSearchWords(wordIndex + 2) & " " & theSearchWords(wordIndex + 3) & " " & theSearchWords(wordIndex + 4) & " " & theSearchWords(wordIndex + 5)) Then
                        isFound = True
                        wordIndex += 5
                    ElseIf aProject.ProjectID.ToLower().Contains(theSearchWords(wordIndex)) Then
                        isFound = True
                    ElseIf aModel.ModelID.ToLower().Contains(theSearchWords(wordIndex)) Then
                        isFound = True
                    ElseIf aModel.Description.ToLower().Contains(theSearchWords(wordIndex)) Then
                        isFound = True
                    ElseIf aModel.Title IsNot Nothing AndAlso aModel.Title.ToLower().Contains(theSearchWords(wordIndex)) Then
                        isFound = True
                    End If

                    If Not isFound Then
                        Return False
                    End If
                End If
            End While

            Return True
        End Function

        <Obsolete()>
        Public Function ModelMatchesSearchCriteriaV2(ByVal aProject As OneProject, ByVal aModel As OneModel) As Boolean
            ' The checks are combined with AND and stop at the first failure. The search-word
            ' check comes last, so it only runs when every option filter has passed.
            If Not ModelMatchesAppAndSolverCriteria(aModel) Then
                Return False
            ElseIf Not ModelMatchesOriginCriteria(aModel) Then
                Return False
            ElseIf Not ModelMatchesCategoryCriteria(aModel) Then
                Return False
            ElseIf Not ModelMatchesSystemCritieria(aModel) Then
                Return False
            ElseIf Not ModelMatchesSolverCriteria(aModel) Then
                Return False
            ElseIf Not ModelMatchesTypeCriteria(aModel) Then
                Return False
            ElseIf Not ModelMatchesRecentCriteria(aModel) Then
                Return False
            ElseIf Not ModelMatchesSearchwordsCriteria(aProject, aModel) Then
                Return False
            Else
                Return True
            End If
        End Function

        <Obsolete()>
        Public Function SetCriteriaForModelVisibility(ByVal aProject As OneProject, ByVal aModel As OneModel) As Boolean
            ' Does the opposite of the match functions: each filter the model fails is reset to
            ' its no-filter value (Nothing, MODEL_RECENT.ALL or ""), so the model becomes visible.
            ' Returns True when at least one option was reset.
            Dim isChanged As Boolean = False

            If Not ModelMatchesAppAndSolverCriteria(aModel) Then
                GlobalSettings.SYMENIA_Config.displayApplicationOptionsV3 = Nothing
                isChanged = True
            End If
            If Not ModelMatchesOriginCriteria(aModel) Then
                GlobalSettings.SYMENIA_Config.displayModelOriginOptionsV2 = Nothing
                isChanged = True
            End If
            If Not ModelMatchesCategoryCriteria(aModel) Then
                GlobalSettings.SYMENIA_Config.displayModelCategoryOptionsV2 = Nothing
                isChanged = True
            End If
            If Not ModelMatchesSystemCritieria(aModel) Then
                GlobalSettings.SYMENIA_Config.displayModelSystemOptionsV2 = Nothing
                isChanged = True
            End If
            If Not ModelMatchesSolverCriteria(aModel) Then
                GlobalSettings.SYMENIA_Config.displayModelSolverOptionsV2 = Nothing
                isChanged = True
            End If
            If Not ModelMatchesTypeCriteria(aModel) Then
                GlobalSettings.SYMENIA_Config.displayModelTypeOptionsV2 = Nothing
                isChanged = True
            End If
            If Not ModelMatchesRecentCriteria(aModel) Then
                GlobalSettings.SYMENIA_Config.displayModelRecentOption = MODEL_RECENT.ALL
                isChanged = True
            End If
            If Not ModelMatchesSearchwordsCriteria(aProject, aModel) Then
                GlobalSettings.SYMENIA_Config.displayModelSearchOption = ""
                isChanged = True
            End If

            Return isChanged
        End Function

#End Region

#Region "Delete Models"

        '
        ' Summary:
        '     Delete one model
        Public Sub DeleteOneModel(ByVal aModel As OneModel, ByVal IsRemoveFiles As Boolean)
            ' A null model, or a GUID that is not in ModelDic, returns without any effect, so
            ' repeated calls do nothing.
            If aModel Is Nothing OrElse Not ModelDic.ContainsKey(aModel.ModelGUID) Then
                Return
            End If

            Try
                ' Deleting files sends the whole directory holding the model file to the recycle
                ' bin, not just the file. If the file is missing, the user is told, but the
                ' in-memory cleanup below still runs.
                If IsRemoveFiles Then
                    If File.Exists(aModel.FilePathAndName) Then
                        Dim modelDir As String = Path.GetDirectoryName(aModel.FilePathAndName)
                        My.Computer.FileSystem.DeleteDirectory(modelDir, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                    Else
                        MessageBox.Show(GlobalSettings.Language.Translate("File1{param1}{param2}DoesNotExist", aModel.FilePathAndName, ""), GlobalSettings.Language.Translate("TR_DeleteOneModelSetting"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    End If
                    ' The thumbnail sits in the model's directory. The Exists check avoids an
                    ' exception when the directory delete has already removed it.
                    Dim thumbnailFullname As String = Path.GetDirectoryName(aModel.FilePathAndName) & "\" & GlobalSettings.defaultThumbnailFilename
                    If File.Exists(thumbnailFullname) Then
                        File.Delete(thumbnailFullname)
                    End If
                End If

                ' Both the project key and the GUID are checked, so a model whose project is
                ' unknown does not throw here.
                If ProjectDic.ContainsKey(aModel.ProjectID) AndAlso ProjectDic(aModel.ProjectID).Contains(aModel.ModelGUID) Then
                    ProjectDic(aModel.ProjectID).Remove(aModel.ModelGUID)
                End If

                If ModelLinkLst IsNot Nothing AndAlso ModelLinkLst.Count > 0 Then
                    ' The loop runs backwards so that RemoveAt does not shift entries that have
                    ' not been visited yet. Only entries whose Key is this model are removed.
                    For i As Integer = ModelLinkLst.Count - 1 To 0 Step -1
                        If ModelLinkLst(i).Key = aModel.ModelGUID Then
                            ModelLinkLst.RemoveAt(i)
                        End If
                    Next
                End If

                'New model group
                If ModelGroupDic IsNot Nothing AndAlso ModelGroupDic.Count > 0 Then
                    ' Removing from the value lists inside For Each is allowed because the
                    ' dictionary itself is not changed.
                    For Each kvp As KeyValuePair(Of Guid, List(Of Guid)) In ModelGroupDic
                        If kvp.Value.Contains(aModel.ModelGUID) Then kvp.Value.Remove(aModel.ModelGUID)
                    Next
                End If

                ' The ModelDic entry is removed last. If an earlier step throws, for example on a
                ' locked file, the model stays in ModelDic, so the guard at the top still lets the
                ' user retry.
                ModelDic.Remove(aModel.ModelGUID)
            Catch ex As Exception
                ' Every exception shows the same message, asking the user to close the related
                ' files.
                MessageBox.Show(GlobalSettings.Language.Translate("TR_IfYouWishToDeleteThisModelPleaseInsureAllRelatedFilesAreClosed"), GlobalSettings.Language.Translate("TR_DeleteOneModelSetting"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End Try
        End Sub

        Public Sub DeleteAllModels()
            Try
                ' The in-memory collections are cleared only when the database call reports
                ' success, so a failed delete leaves them matching the database.
                Dim res As Boolean = SVManagerDBFunctions.DeleteAllModels()
                If res Then
                    ModelDic.Clear()
                    ModelLinkLst.Clear()
                    ProjectDic.Clear()
                End If
            Catch ex As Exception
                MessageBox.Show(GlobalSettings.Language.Translate("TR_IfYouWishToDeleteThisProjectPleaseInsureAllRelatedFilesAreClosed"), GlobalSettings.Language.Translate("TR_DeletingFiles"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End Try
        End Sub

        '''
        ''' Summary:
        '''     Delete the one model from project tree.
        '''
        <Obsolete()>
        Public Sub DeleteOneModelSetting(ByRef theProj As OneProject, strFileName As String)
            Try
                If theProj.ModelList IsNot Nothing Then
                    ' Finds the first model whose path matches, ignoring case. Exit For is needed
                    ' because Remove shortens ModelList while the loop still uses indexes based on
                    ' the old count.
                    For n As Integer = 0 To theProj.ModelList.Count - 1
                        Dim theModel As OneModel = DirectCast(theProj.ModelList(n), OneModel)
                        If theModel.FilePathAndName IsNot Nothing AndAlso theModel.FilePathAndName.ToLower() = strFileName.ToLower() Then
                            If File.Exists(theModel.FilePathAndName) Then
                                Dim modelDir As String = Path.GetDirectoryName(theModel.FilePathAndName)
                                My.Computer.FileSystem.DeleteDirectory(modelDir, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                            End If
                            Dim thumbnailFullname As String = Path.GetDirectoryName(theModel.FilePathAndName) & "\" & GlobalSettings.defaultThumbnailFilename
                            If File.Exists(thumbnailFullname) Then
                                File.Delete(thumbnailFullname)
                            End If
                            theProj.ModelList.Remove(theModel)
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                MessageBox.Show(GlobalSettings.Language.Translate("TR_IfYouWishToDeleteThisModelPleaseInsureAllRelatedFilesAreClosed"), GlobalSettings.Language.Translate("TR_DeleteOneModelSetting"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End Try
        End Sub

        '''
        ''' Summary:
        '''     Delete one model in the database.
        '''
        Public Function DeleteOneModelFromDB(ByVal ModelGUID As Guid, modelPath As String) As Boolean
            If ModelLinkLst IsNot Nothing Then
                ' The user is asked to confirm only when this GUID appears as the parent in a link
                ' value or as a link key. With no links, the empty Then branch falls through to
                ' the database deletion.
                If ModelLinkLst.Select(Function(kvp) kvp.Value.aLink.ParentModelGUID).Where(Function(linkedGUID) linkedGUID = ModelGUID).Count <= 0 AndAlso
                    ModelLinkLst.Select(Function(kvp) kvp.Key).Where(Function(linkedGUID) linkedGUID = ModelGUID).Count <= 0 Then
                Else
                    Dim result As DialogResult = MessageBox.Show("This model linked with other models, do you still want to delete it?", "Model Link", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    ' Any answer other than Yes returns False and leaves the database unchanged.
                    If result <> Windows.Forms.DialogResult.Yes Then
                        Return False
                    End If
                End If
            End If

            ' Only the database is changed here. The in-memory indexes are not touched by this
            ' function.
            Return SVManagerDBFunctions.DeleteOneModel(ModelGUID, modelPath, SVManagerDBFunctions.SQLite)
        End Function

        '''
        ''' Summary:
        '''     Delete the one model from the favorite list in the database.
        '''
        Public Function DeleteOneFavoriteInDB(ByVal ModelGUID As Guid) As Boolean
            Try
                ' Exceptions are shown with their full text and turned into a False result.
                Return SVManagerDBFunctions.DeleteOneFavoriteModel(ModelGUID)
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate(GlobalSettings.SoftwareName), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return False
            End Try
        End Function

        '''
        ''' Summary:
        '''     Check if one model is opened.
        '''
        <Obsolete()>
        Public Function TheModelIsOpened(theProj As OneProject, strFileName As String) As Boolean
            ' Returns True when a model in the project has the given path (ignoring case) and that
            ' file exists on disk. No other test is made.
            Try
                If theProj.ModelList IsNot Nothing Then
                    For n As Integer = 0 To theProj.ModelList.Count - 1
                        Dim theModel As OneModel = DirectCast(theProj.ModelList(n), OneModel)
                        If theModel.FilePathAndName.ToLower() = strFileName.ToLower() AndAlso File.Exists(theModel.FilePathAndName) Then
                            Return True
                        End If
                    Next
                End If

                Return False
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("CheckingModelFile"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End Try
        End Function

        '''
        ''' Summary:
        '''     Add one node in project tree.
        '''
        Public Sub AddOneModelSetting(ByVal theProjID As String, ByVal theModel As OneModel)
            Try
                ' A model already in ModelDic is ignored. It is added to ModelDic before being
                ' linked to the project named by its own ProjectID.
                If Not ModelDic.ContainsKey(theModel.ModelGUID) Then
                    ModelDic.Add(theModel.ModelGUID, theModel)
                    Call AddOneModelIntoProject(theModel.ModelGUID, theModel.ProjectID)
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), GlobalSettings.Language.Translate("AddingOneModel"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End Try
        End Sub
        '''
        ''' Summary:
        '''     Delete of all files in subfolders and folder.
        '''
        ''' Parameters:
        '''   strDirectoryName:
        '''     The given directory name.
        '''
        '''   blnDeleteFilesUnderSubDirectories:
        '''     if True, delete files under sub directories; If False, do not.
        '''
        '''   blnDeleteFolders:
        '''     if True, delete folders under sub directories; If False, do not.
        '''
        Private Sub RecursiveDeleteDirectory(ByVal strDirectoryName As String, ByVal blnDeleteFilesUnderSubDirectories As Boolean, ByVal blnDeleteFolders As Boolean)
            'Delete all files in subfolders and folder.
            If blnDeleteFilesUnderSubDirectories Then
                ' Depth-first: subfolders are emptied first, then this folder's files. This leaves
                ' the folder empty before the non-recursive Directory.Delete, which throws if the
                ' folder still has contents. When blnDeleteFolders is False, the empty folder tree
                ' stays in place.
                For Each subDirectory As String In Directory.GetDirectories(strDirectoryName)
                    RecursiveDeleteDirectory(subDirectory, blnDeleteFilesUnderSubDirectories, blnDeleteFolders)
                Next
                For Each fileNames As String In Directory.GetFiles(strDirectoryName)
                    File.Delete(fileNames)
                Next
                If blnDeleteFolders Then
                    Directory.Delete(strDirectoryName)
                End If
            Else
                'Delete files under current folder.
                For Each fileNames As String In Directory.GetFiles(strDirectoryName)
                    ' Without recursion, only the top folder's files are deleted, and subfolders
                    ' and their contents are kept.
                    File.Delete(fileNames)
                Next
            End If
        End Sub


#End Region

        ''' <summary>
        ''' Turns a category value into fixed English display text. Values not listed return "".
        ''' </summary>
        Public Shared Function Get_ModelCategoryDescription(ByVal ModelCategory As MODEL_CATEGORY) As String
            Select Case ModelCategory
                Case MODEL_CATEGORY.ALL
                    Return "All"
                Case MODEL_CATEGORY.EXAMPLE
                    Return "Example Manual"
                Case MODEL_CATEGORY.TUTORIAL
                    Return "Tutorial Manual"
                Case MODEL_CATEGORY.VERIFICATION
                    Return "Verification Manual"
                Case MODEL_CATEGORY.DISTRIBUTION
                    Return "PRINOTEC LE Distribution"
                Case MODEL_CATEGORY.MYMODEL
                    Return "My Models"
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' Turns an origin value into fixed English display text. Values not listed return "".
        ''' </summary>
        Public Shared Function GetModelOriginString(ByVal theModelOrigin As MODEL_ORIGIN) As String
            Select Case theModelOrigin
                Case MODEL_ORIGIN.ALL
                    Return "All"
                Case MODEL_ORIGIN.PROFESSIONAL
                    Return "Licensed"
                Case MODEL_ORIGIN.MINING
                    Return "Licensed Advanced"
                Case MODEL_ORIGIN.GSE
                    Return "Geotechnical SELECT Entitlements"
                Case Else
                    Return ""
            End Select
        End Function

        '
        ' Summary:
        '     Check if the current model data can be changed
        Public Shared Function Check_ModelCanBeChanged(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal blnMsg As Boolean) As Boolean
            'Do not add new model to distribution models
            If svDataSource.DistributionModel Then
                ' blnMsg lets callers test quietly. The message takes the category name from
                ' Get_ModelCategoryDescription, so its wording follows that mapping.
                If blnMsg Then
                    MessageBox.Show(GlobalSettings.Language.Translate("FilesCannotBeChangedFor{param1}Models", Get_ModelCategoryDescription(MODEL_CATEGORY.DISTRIBUTION)), GlobalSettings.Language.Translate("CheckModelCanBeEdited"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End If

            Return True
        End Function

        '
        ' Summary:
        '     Check if a model with the same name as a given model name already exists in the given project
        Public Function IsModelNameExisting(ByVal ModelName As String, ByVal ProjectID As String) As Boolean
            ' Only the given project's GUID list is searched. An unknown project returns False,
            ' and GUIDs missing from ModelDic are skipped. The name comparison ignores case, so
            ' "Slope1" matches an existing "slope1".
            If ProjectDic.ContainsKey(ProjectID) Then
                For Each modelGUID As Guid In ProjectDic(ProjectID)
                    If ModelDic.ContainsKey(modelGUID) Then
                        Dim theModel As OneModel = ModelDic(modelGUID)
                        If theModel IsNot Nothing AndAlso theModel.ModelID.ToLower() = ModelName.ToLower() Then
                            Return True
                        End If
                    End If
                Next
            End If

            Return False 'The model name does not exist. 
        End Function

        ''' <summary>
        ''' Nothing or an empty list counts as no filter and so means all. Otherwise all three
        ''' origin values must be present. The non-short-circuit And builds up the result, so a list
        ''' holding two of the three returns False.
        ''' </summary>
        Public Shared Function IsModelOriginFilterAll(filter As List(Of Integer)) As Boolean
            Dim theValue As Boolean = True
            If filter Is Nothing Then
                Return True
            End If
            If filter.Count = 0 Then Return True
            theValue = theValue And filter.Contains(SYMENIAFrontEndModelSource.MODEL_ORIGIN.LICENSED_STANDARD)
            theValue = theValue And filter.Contains(SYMENIAFrontEndModelSource.MODEL_ORIGIN.LICENSED_ADVANCED)
            theValue = theValue And filter.Contains(SYMENIAFrontEndModelSource.MODEL_ORIGIN.GSE_ENTITLEMENTS)
            Return theValue
        End Function

        ''' <summary>
        ''' Same rule as the origin check: a null or empty list means all, otherwise all four
        ''' category values must be present.
        ''' </summary>
        Public Shared Function IsModelCategoryFilterAll(filter As List(Of Integer)) As Boolean
            Dim theValue As Boolean = True
            If filter Is Nothing Then
                Return True
            End If
            If filter.Count = 0 Then Return True
            theValue = theValue And filter.Contains(SYMENIAFrontEndModelSource.MODEL_CATEGORY.MY_MODELS)
            theValue = theValue And filter.Contains(SYMENIAFrontEndModelSource.MODEL_CATEGORY.LIBRARY_DISTRIBUTION)
            theValue = theValue And filter.Contains(SYMENIAFrontEndModelSource.MODEL_CATEGORY.EXAMPLES)
            theValue = theValue And filter.Contains(SYMENIAFrontEndModelSource.MODEL_CATEGORY.BENCHMARKS)
            Return theValue
        End Function
        ''' <summary>
        ''' A null or empty list means all, otherwise all six listed system values must be present.
        ''' </summary>
        Public Shared Function IsModelSystemFilterAll(filter As List(Of Integer)) As Boolean
            Dim theValue As Boolean = True
            If filter Is Nothing Then
                Return True
            End If
            If filter.Count = 0 Then Return True
            theValue = theValue And filter.Contains(OneModel.MODEL_SYSTEM.USERDEFINED)
            theValue = theValue And filter.Contains(OneModel.MODEL_SYSTEM.PLAXISDESIGN)
            theValue = theValue And filter.Contains(OneModel.MODEL_SYSTEM.VONMISES)
            theValue = theValue And filter.Contains(OneModel.MODEL_SYSTEM.DRUCKERPRAGER)
            theValue = theValue And filter.Contains(OneModel.MODEL_SYSTEM.HOEKBROWN)
            theValue = theValue And filter.Contains(OneModel.MODEL_SYSTEM.HOEKBROWN_SUS)
            Return theValue
        End Function
        ''' <summary>
        ''' A null or empty list means all, otherwise both steady and transient must be present.
        ''' </summary>
        Public Shared Function IsModelTypeFilterAll(filter As List(Of Integer)) As Boolean
            Dim theValue As Boolean = True
            If filter Is Nothing Then
                Return True
            End If
            If filter.Count = 0 Then Return True
            theValue = theValue And filter.Contains(OneModel.MODEL_SOLUTION_TYPE.STEADY)
            theValue = theValue And filter.Contains(OneModel.MODEL_SOLUTION_TYPE.TRANSIENT)
            Return theValue
        End Function

        Public Function getProjectList() As List(Of String)
            Dim theProjectList As New List(Of String)
            ' Nothing is returned when ProjectDic is missing or enumeration fails. An empty
            ' dictionary gives an empty list instead. Keys come back in dictionary enumeration
            ' order.
            If ProjectDic Is Nothing Then Return Nothing

            Try
                For Each kvp As KeyValuePair(Of String, List(Of Guid)) In ProjectDic
                    theProjectList.Add(kvp.Key)
                Next
            Catch ex As Exception
                Return Nothing
            End Try

            Return theProjectList
        End Function

        ''' <summary>
        ''' Reads the model GUID and project id from a fixed XML element path chosen by the file
        ''' extension. The ByRef ProjectID changes only when its element is found, so otherwise the
        ''' caller's value is kept. A missing file, an unknown extension, a missing element or an
        ''' unparsable GUID all give Guid.Empty.
        ''' </summary>
        Public Shared Function GetModelFileGUID(strFilePath As String, ByRef ProjectID As String) As Guid
            Dim ID As Guid = Guid.Empty
            Dim aNavi As System.Xml.XPath.XPathNavigator = Nothing

            Try
                If Not String.IsNullOrEmpty(strFilePath) AndAlso IO.File.Exists(strFilePath) Then
                    Dim xPathDoc As System.Xml.XPath.XPathDocument = Nothing

                    Try
                        xPathDoc = New System.Xml.XPath.XPathDocument(strFilePath)
                    Catch ex As Exception
                        ' This FormatException is caught by the outer Catch, so an unreadable file
                        ' also returns Guid.Empty instead of propagating.
                        Throw New FormatException($"{strFilePath} is in an unrecognized file format", ex)
                    End Try
                    aNavi = xPathDoc.CreateNavigator

                    ' The comparison ignores case, so ".svm" and ".SVM" both take this branch.
                    If strFilePath.ToUpper.EndsWith(".SVM", StringComparison.OrdinalIgnoreCase) Then
                        If aNavi.MoveToChild("SVSXMLModel", "") Then
                            If aNavi.MoveToChild("SYMENIA_Front_End_Model", "") Then
                                If aNavi.MoveToChild("ModelGUID", "") Then
                                    ID = Guid.Parse(aNavi.Value)
                                    ' Moving back to the container element lets the sibling
                                    ' ProjectID element be found. NameOf(ProjectID) gives the
                                    ' literal element name "ProjectID".
                                    aNavi.MoveToParent()
                                End If
                                If aNavi.MoveToChild(NameOf(ProjectID), "") Then
                                    ProjectID = aNavi.Value.ToString
                                    aNavi.MoveToParent()
                                End If
                                Return ID
                            End If
                        End If
                    ElseIf strFilePath.ToUpper.EndsWith(".SVP", StringComparison.OrdinalIgnoreCase) Then
                        If aNavi.MoveToChild("SVSXMLProject", "") Then
                            If aNavi.MoveToChild("SYMENIA_Project", "") Then
                                If aNavi.MoveToChild("ModelGUID", "") Then
                                    ID = Guid.Parse(aNavi.Value)
                                    aNavi.MoveToParent()
                                End If
                                If aNavi.MoveToChild(NameOf(ProjectID), "") Then
                                    ProjectID = aNavi.Value.ToString
                                    aNavi.MoveToParent()
                                End If
                                Return ID
                            End If
                        End If
                    End If
                End If

                ' Reached when the file is missing or the expected root elements are absent,
                ' returning Guid.Empty unless a GUID was already read.
                Return ID
            Catch ex As Exception
                Return Guid.Empty
            End Try
        End Function

    End Class

End Namespace
