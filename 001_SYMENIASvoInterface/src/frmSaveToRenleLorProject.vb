' Lets the user choose where a model will be saved: either under "no project" (index 0 of the
' project combo box) with a path picked in a save-file dialog, or under an existing project from
' the project database, where a typed model name becomes a path. On load, the form reads projects
' and models from the database and fills the combo box. UpdateUI recomputes the target path and
' the OK button state after every change of project, name or chosen file. After the dialog closes,
' callers read the result through GetSelectedFileName and GetSelectedProject.
Imports System.ComponentModel
Imports System.IO
Imports SYMENIA.GlobalSettings
Imports SYMENIA.SvoInterface.My.Resources
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities

Public Class frmSaveToRenleLorProject

    ''' <summary>
    ''' Existing RenleLor Model
    ''' </summary>
    Dim _objProjectAndModel As SYMENIAProjectAndModel = Nothing

    ''' <summary>
    ''' Project Model Database Name
    ''' </summary>
    Dim _fileName As String = ""

    ''' <summary>
    ''' Project Name as listed in RenleLor Model database
    ''' </summary>
    Dim _project As String = ""

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' In project mode this returns the path computed by UpdateUI, which is empty when the name is
    ''' blank or already used by a model.
    ''' </summary>
    Public Function GetSelectedFileName() As String
        If cboProject.SelectedIndex = 0 Then
            Return _fileName
        Else
            Return txtCurrentFilePath.Text
        End If
    End Function

    ''' <summary>
    ''' An empty string means the model is saved outside any project.
    ''' </summary>
    Public Function GetSelectedProject() As String
        If cboProject.SelectedIndex = 0 Then
            Return ""
        Else
            Return _project
        End If
    End Function

    Private Sub frmSaveToRenleLorProject_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' The shared database helper is created only once and then reused by later opens of
            ' this form.
            If SVManagerDBFunctions.SQLite Is Nothing Then
                SVManagerDBFunctions.SQLite = New SQLiteDBFunctions(SYMENIA_Config.ProjectDatabaseName,
                                                                    SYMENIA_SOFTWARE.EVNERA)
            End If
            _objProjectAndModel = New SYMENIAProjectAndModel
            _objProjectAndModel.ReadProjectModelFromDB(False)
            ' The graphics object is used only to measure item text so the drop-down can be
            ' widened to fit the longest project name.
            Using gfx As Graphics = cboProject.CreateGraphics
                ' This entry must stay at index 0, because every mode check in the form tests for
                ' SelectedIndex = 0.
                cboProject.Items.Add(ModelImporterStrings.NoProject)
                For Each kvp As KeyValuePair(Of String, List(Of Guid)) In _objProjectAndModel.ProjectDic
                    ' For example, a name measuring 180 pixels with a 17-pixel scroll bar needs
                    ' 197 pixels, and the drop-down grows only if that is wider than it already
                    ' is.
                    Dim width As Integer = CInt(gfx.MeasureString(kvp.Key, cboProject.Font).Width) +
                                           SystemInformation.VerticalScrollBarWidth

                    If width > cboProject.DropDownWidth Then
                        cboProject.DropDownWidth = width
                    End If
                    cboProject.Items.Add(kvp.Key)
                Next
            End Using
            cboProject.SelectedIndex = 0
            UpdateUI()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub UpdateUI()
        Try
            If cboProject.SelectedIndex = 0 Then
                btnSaveAs.Visible = True
                txtFileName.Visible = False
                txtCurrentFilePath.Text = _fileName
                _project = ""
            Else
                btnSaveAs.Visible = False
                txtFileName.Visible = True
                _project = cboProject.Text
                ' An empty name, or a name that a model in this project already has as its
                ' ModelID, clears the path so that OK stays disabled.
                If String.IsNullOrEmpty(txtFileName.Text) Then
                    txtCurrentFilePath.Text = ""
                ElseIf _objProjectAndModel.ModelDic.Where(
                    Function(kvp) kvp.Value.ProjectID = cboProject.Text AndAlso kvp.Value.ModelID = txtFileName.Text).Count > 0 Then
                    txtCurrentFilePath.Text = ""
                Else
                    ' For a project path P and the name "Bridge.v1", this gives
                    ' P\Bridge\Bridge.<FILEEXT_SVM>, since only the last extension is stripped
                    ' from the name.
                    txtCurrentFilePath.Text = Path.Combine(_objProjectAndModel.GetLatestProjectPath(cboProject.Text),
                                                           Path.GetFileNameWithoutExtension(txtFileName.Text),
                                                           Path.GetFileNameWithoutExtension(txtFileName.Text) & "." & FILEEXT_SVM)
                End If
            End If
            ' OK is enabled only when a target path exists, in either mode.
            btnOK.Enabled = Not String.IsNullOrEmpty(txtCurrentFilePath.Text)
        Catch ex As Exception
            btnOK.Enabled = False
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cboProject_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboProject.SelectedIndexChanged
        Try
            UpdateUI()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub txtFileName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtFileName.KeyPress
        ' Control keys such as Backspace are let through so that editing still works.
        If Not Char.IsControl(e.KeyChar) Then
            '34 => " (Double Quotes)
            '39 => '	(Single Quotes)
            '92 => \
            '47 => /
            '58 => :
            '42 => *
            '63 => ?
            '60 => <
            '62 => >
            '124 => |
            If Asc(e.KeyChar) = 34 OrElse Asc(e.KeyChar) = 39 OrElse Asc(e.KeyChar) = 92 OrElse
               Asc(e.KeyChar) = 47 OrElse Asc(e.KeyChar) = 58 OrElse Asc(e.KeyChar) = 42 OrElse
               Asc(e.KeyChar) = 63 OrElse Asc(e.KeyChar) = 60 OrElse Asc(e.KeyChar) = 62 OrElse
               Asc(e.KeyChar) = 124 Then
                ' Marking the key as handled drops the character before it reaches the text box.
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub txtFileName_TextChanged(sender As Object, e As EventArgs) Handles txtFileName.TextChanged
        UpdateUI()
    End Sub

    Private Sub txtFileName_Validating(sender As Object, e As CancelEventArgs) Handles txtFileName.Validating
        ' The overwrite prompt applies only in project mode and checks the path that UpdateUI
        ' computed.
        If cboProject.SelectedIndex > 0 AndAlso File.Exists(txtCurrentFilePath.Text) Then
            Dim dr As DialogResult = MessageBox.Show(
                Me,
                "The model """ & Path.GetFileName(txtCurrentFilePath.Text) & """ already exists. Are you sure you want to overwrite it?",
                "Save As", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            ' Both No and Cancel keep focus in the name box and select its text for retyping.
            If dr <> Windows.Forms.DialogResult.Yes Then
                e.Cancel = True
                txtFileName.SelectAll()
            End If
        End If
    End Sub

    Private Sub btnSaveAs_Click(sender As Object, e As EventArgs) Handles btnSaveAs.Click
        With SaveRenleLorFileDialog
            .Filter = FILTER_LANROREN_MODEL
            ' A previously chosen file seeds the dialog's folder and name.
            If Not String.IsNullOrEmpty(_fileName) Then
                .InitialDirectory = Path.GetDirectoryName(Path.GetFullPath(_fileName))
                .FileName = _fileName
            End If
            If .ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                _fileName = SaveRenleLorFileDialog.FileName
                If Not String.IsNullOrEmpty(_fileName) Then
                    UpdateUI()
                End If
            End If
        End With
    End Sub
End Class
