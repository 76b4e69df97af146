' Lets the user pick a model file, either from a project and model catalogue read from the project
' database or, with the first "no project" entry, by browsing the file system. Load fills the
' catalogue, then UpdateProjectList, UpdateFileList and UpdateUI rebuild the project combo, the
' file combo and the path box in that order, all reading the shared project and model
' dictionaries. The _updating flag is raised while lists are rebuilt so the selection-changed
' handlers skip their work. GetSelectedFileName returns the browsed path in no-project mode and
' otherwise the path shown for the chosen model.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities

Public Class frmLoadFromRenleLorProject

    ''' <summary>
    ''' Catalogue of projects and models; ProjectDic maps a project name to its model GUIDs and
    ''' ModelDic maps each GUID to its model.
    ''' </summary>
    Private _objProjectAndModel As SYMENIAProjectAndModel = Nothing
    ''' <summary>
    ''' Path picked through the browse dialog; shown only while the no-project entry is selected.
    ''' </summary>
    Private _fileName As String = ""
    ''' <summary>
    ''' Starts True so the checkbox assignment early in Load is ignored by its handler; each Update
    ''' routine resets it to False in its Finally.
    ''' </summary>
    Private _updating As Boolean = True

    Public Function GetSelectedFileName() As String
        ' Index 0 is always the no-project entry that UpdateProjectList adds first.
        If Me.cboProject.SelectedIndex = 0 Then
            Return _fileName
        Else
            Return Me.txtCurrentFilePath.Text
        End If

    End Function
    Private Sub frmLoadFromRenleLorProject_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.chkHidePublicModels.Checked = GlobalSettings.SYMENIA_Config.QuickStartHideDistribution
            _objProjectAndModel = New SYMENIAProjectAndModel()

            ' The shared SQLite helper is created only once and reused on later openings.
            If (SYMENIA.SYMENIAUtilities.SVManagerDBFunctions.SQLite Is Nothing) Then
                SYMENIA.SYMENIAUtilities.SVManagerDBFunctions.SQLite = New SYMENIA.SYMENIAUtilities.SQLiteDBFunctions(GlobalSettings.SYMENIA_Config.ProjectDatabaseName, GlobalSettings.SYMENIA_SOFTWARE.RENLELOR)
            End If

            _objProjectAndModel.ReadProjectModelFromDB(False)
            ' The legacy file is read only when the main read produced no models and no projects.
            If (_objProjectAndModel.ModelDic.Count = 0) AndAlso (_objProjectAndModel.ProjectDic.Count = 0) Then
                _objProjectAndModel.ReadLegacyProjectModelDBFile(SYMENIA.SYMENIAUtilities.SVManagerDBFunctions.SQLite)
                For Each project As SYMENIAProjectAndModel.OneProject In _objProjectAndModel.ProjectLists
                    For Each model As SYMENIAProjectAndModel.OneModel In project.ModelList
                        ' A legacy model without its own project ID takes the ID of the project it
                        ' was listed under.
                        If String.IsNullOrEmpty(model.ProjectID) Then
                            model.ProjectID = project.ProjectID
                        End If
                        ' Dictionary.Add throws on a repeated GUID; the Catch below then shows the
                        ' message.
                        _objProjectAndModel.ModelDic.Add(model.ModelGUID, model)
                    Next
                Next
                ' Runs only after every legacy model has been added to ModelDic.
                _objProjectAndModel.ReGenerateProjectDic()
            End If
            UpdateProjectList()
            ' UpdateProjectList has already cleared _updating, so this selection also runs
            ' cboProject_SelectedIndexChanged.
            Me.cboProject.SelectedIndex = 0
            UpdateUI()

        Catch ex As Exception
            ' Errors are reported but the dialog still opens.
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _updating = False
        End Try
    End Sub

    Private Sub UpdateProjectList()
        Try
            _updating = True
            ' The Graphics object is used only to measure item text so the drop-down can be
            ' widened to fit.
            Using objGraphics = Me.cboProject.CreateGraphics
                Me.cboProject.Items.Clear()
                Me.cboProject.Items.Add(My.Resources.ModelImporterStrings.NoProject)

                For Each projectEntry In _objProjectAndModel.ProjectDic
                    Dim blnAdd As Boolean = False
                    Dim intWidth As Integer
                    For Each guid In projectEntry.Value
                        ' A project counts as visible if at least one of its GUIDs is in ModelDic
                        ' and is not a distribution model; unknown GUIDs are skipped.
                        If (_objProjectAndModel.ModelDic.ContainsKey(guid)) AndAlso Not (_objProjectAndModel.ModelDic(guid).DistributionModel) Then
                            blnAdd = True
                            Exit For
                        End If
                    Next
                    ' With hiding off every project is listed; with it on, a project whose known
                    ' models are all distribution models is left out.
                    If Not (Me.chkHidePublicModels.Checked) OrElse blnAdd = True Then
                        ' The width only grows: text measuring 180 plus a 17-pixel scroll bar
                        ' gives 197, which replaces a drop-down width of 150 but not one of 250.
                        intWidth = CInt(objGraphics.MeasureString(projectEntry.Key, Me.cboProject.Font).Width) + SystemInformation.VerticalScrollBarWidth
                        If intWidth > Me.cboProject.DropDownWidth Then
                            Me.cboProject.DropDownWidth = intWidth
                        End If
                        Me.cboProject.Items.Add(projectEntry.Key)
                    End If
                Next
            End Using
        Finally
            _updating = False
        End Try
    End Sub

    ''' <summary>
    ''' Item1 is the selected text; Item2 is Nothing for the no-project entry or any name not in
    ''' ProjectDic, which the callers treat as browse mode.
    ''' </summary>
    Private Function GetSelectedProject() As (String, List(Of Guid))
        If (_objProjectAndModel.ProjectDic.ContainsKey(CStr(Me.cboProject.SelectedItem))) Then
            Return (CStr(Me.cboProject.SelectedItem), (_objProjectAndModel.ProjectDic(CStr(Me.cboProject.SelectedItem))))
        End If
        Return (CStr(Me.cboProject.SelectedItem), Nothing)
    End Function

    Private Sub UpdateFileList()
        Try
            _updating = True
            Dim selectedProject = GetSelectedProject()
            ' In browse mode the file list is left as it was; UpdateUI hides it.
            If (selectedProject.Item2 IsNot Nothing) Then
                Using objGraphics = Me.cboFileName.CreateGraphics
                    Me.cboFileName.Items.Clear()
                    For index As Integer = 0 To selectedProject.Item2.Count - 1
                        Dim model = _objProjectAndModel.ModelDic(selectedProject.Item2(index))
                        If Not (Me.chkHidePublicModels.Checked AndAlso model.DistributionModel) Then
                            Dim intWidth As Integer = CInt(objGraphics.MeasureString(model.ModelID, Me.cboFileName.Font).Width) + SystemInformation.VerticalScrollBarWidth
                            If intWidth > Me.cboFileName.DropDownWidth Then
                                Me.cboFileName.DropDownWidth = intWidth
                            End If
                            Me.cboFileName.Items.Add(model.ModelID)
                        End If
                    Next
                    ' When every model is hidden, a placeholder entry is shown and the combo
                    ' disabled; it matches no model, so the path stays empty and OK stays
                    ' disabled.
                    If Me.cboFileName.Items.Count = 0 Then
                        Me.cboFileName.Items.Add(My.Resources.ModelImporterStrings.NoFilesAvailable)
                        Me.cboFileName.Enabled = False
                    Else
                        Me.cboFileName.Enabled = True
                    End If
                End Using
            End If
        Finally
            _updating = False
        End Try
    End Sub

    Private Sub UpdateUI()
        Try
            Dim selectedProject As (String, List(Of Guid))
            _updating = True
            selectedProject = GetSelectedProject()
            If (selectedProject.Item2 Is Nothing) Then
                Me.btnBrowse.Visible = True
                Me.cboFileName.Visible = False
                Me.txtCurrentFilePath.Text = _fileName
            Else
                Me.btnBrowse.Visible = False
                Me.cboFileName.Visible = True
                ' Picks the first file automatically so a project choice immediately shows a path.
                If (Me.cboFileName.SelectedIndex = -1) AndAlso (Me.cboFileName.Items.Count > 0) Then
                    Me.cboFileName.SelectedIndex = 0
                End If
                Me.txtCurrentFilePath.Text = ""
                If (Me.cboFileName.SelectedIndex > -1) Then
                    ' The path is found by matching the displayed ModelID text; if two models
                    ' share an ID, the first GUID in the project list wins.
                    For Each guid In selectedProject.Item2
                        If (_objProjectAndModel.ModelDic.ContainsKey(guid)) Then
                            If (_objProjectAndModel.ModelDic(guid).ModelID = CStr(Me.cboFileName.SelectedItem)) Then
                                Me.txtCurrentFilePath.Text = _objProjectAndModel.ModelDic(guid).FilePathAndName
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
            ' OK is enabled only when the shown path exists on disk, so an empty path disables it.
            Me.btnOK.Enabled = (IO.File.Exists(Me.txtCurrentFilePath.Text))
        Catch ex As Exception
            Me.btnOK.Enabled = False
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _updating = False
        End Try
    End Sub

    ''' <summary>
    ''' Stores the new setting, then remembers the project and file text before the lists are
    ''' rebuilt and restores them by text match afterwards.
    ''' </summary>
    Private Sub chkHidePublicModels_CheckedChanged(sender As Object, e As EventArgs) Handles chkHidePublicModels.CheckedChanged
        If Not (_updating) Then
            Try
                GlobalSettings.SYMENIA_Config.QuickStartHideDistribution = Me.chkHidePublicModels.Checked
                Dim selectedProject = GetSelectedProject()
                Dim selectedFileName As String = Me.cboFileName.Text
                UpdateProjectList()
                For index = 0 To Me.cboProject.Items.Count - 1
                    If (selectedProject.Item1 = CStr(Me.cboProject.Items(index))) Then
                        Me.cboProject.SelectedIndex = index
                        Exit For
                    End If
                Next
                ' Items.Clear in UpdateProjectList leaves no selection, so a project that is now
                ' hidden falls back to the no-project entry.
                If ((Me.cboProject.SelectedIndex = -1)) Then
                    Me.cboProject.SelectedIndex = 0
                End If

                UpdateFileList()
                For index = 0 To Me.cboFileName.Items.Count - 1
                    If (selectedFileName = CStr(Me.cboFileName.Items(index))) Then
                        Me.cboFileName.SelectedIndex = index
                        Exit For
                    End If
                Next
                UpdateUI()
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub cboProject_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboProject.SelectedIndexChanged
        If Not (_updating) Then
            Try
                UpdateFileList()
                UpdateUI()
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub cboFileName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboFileName.SelectedIndexChanged
        If Not (_updating) Then
            Try
                UpdateUI()
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        With Me.OpenRenleLorFileDialog
            .Filter = GlobalSettings.FILTER_LANROREN_MODEL
            If Not String.IsNullOrEmpty(_fileName) Then
                ' The dialog reopens in the folder of the previous file with that file
                ' preselected.
                .InitialDirectory = IO.Path.GetDirectoryName(IO.Path.GetFullPath(_fileName))
                .FileName = _fileName
            End If
            If .ShowDialog(Me) = DialogResult.OK Then
                _fileName = .FileName
                ' UpdateUI copies _fileName into the path box and rechecks that it exists,
                ' enabling OK.
                If Not String.IsNullOrEmpty(_fileName) Then
                    UpdateUI()
                End If
            End If
        End With

    End Sub

End Class
