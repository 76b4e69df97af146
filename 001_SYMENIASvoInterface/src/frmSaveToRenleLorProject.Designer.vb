<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSaveToRenleLorProject
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSaveToRenleLorProject))
        Me.grpFilePath = New System.Windows.Forms.GroupBox()
        Me.txtCurrentFilePath = New System.Windows.Forms.TextBox()
        Me.cboProject = New System.Windows.Forms.ComboBox()
        Me.lblProject = New System.Windows.Forms.Label()
        Me.lblNewFileName = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.SaveRenleLorFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.btnSaveAs = New System.Windows.Forms.Button()
        Me.grpFilePath.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpFilePath
        '
        resources.ApplyResources(Me.grpFilePath, "grpFilePath")
        Me.grpFilePath.Controls.Add(Me.txtCurrentFilePath)
        Me.grpFilePath.Name = "grpFilePath"
        Me.grpFilePath.TabStop = False
        '
        'txtCurrentFilePath
        '
        resources.ApplyResources(Me.txtCurrentFilePath, "txtCurrentFilePath")
        Me.txtCurrentFilePath.Name = "txtCurrentFilePath"
        Me.txtCurrentFilePath.ReadOnly = True
        Me.txtCurrentFilePath.TabStop = False
        '
        'cboProject
        '
        resources.ApplyResources(Me.cboProject, "cboProject")
        Me.cboProject.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProject.Name = "cboProject"
        '
        'lblProject
        '
        resources.ApplyResources(Me.lblProject, "lblProject")
        Me.lblProject.Name = "lblProject"
        '
        'lblNewFileName
        '
        resources.ApplyResources(Me.lblNewFileName, "lblNewFileName")
        Me.lblNewFileName.Name = "lblNewFileName"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtFileName
        '
        resources.ApplyResources(Me.txtFileName, "txtFileName")
        Me.txtFileName.Name = "txtFileName"
        '
        'SaveRenleLorFileDialog
        '
        resources.ApplyResources(Me.SaveRenleLorFileDialog, "SaveRenleLorFileDialog")
        '
        'btnSaveAs
        '
        resources.ApplyResources(Me.btnSaveAs, "btnSaveAs")
        Me.btnSaveAs.Name = "btnSaveAs"
        Me.btnSaveAs.UseVisualStyleBackColor = True
        '
        'frmSaveToRenleLorProject
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnSaveAs)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.cboProject)
        Me.Controls.Add(Me.lblProject)
        Me.Controls.Add(Me.lblNewFileName)
        Me.Controls.Add(Me.grpFilePath)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSaveToRenleLorProject"
        Me.grpFilePath.ResumeLayout(False)
        Me.grpFilePath.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents grpFilePath As GroupBox
    Friend WithEvents txtCurrentFilePath As TextBox
    Friend WithEvents cboProject As ComboBox
    Friend WithEvents lblProject As Label
    Friend WithEvents lblNewFileName As Label
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents txtFileName As TextBox
    Friend WithEvents SaveRenleLorFileDialog As SaveFileDialog
    Friend WithEvents btnSaveAs As Button
End Class
