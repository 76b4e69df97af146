Imports System.IO
Imports SYMENIA.Model
Imports System.Collections.ObjectModel

Namespace SYMENIAUtilities
''' <summary>
''' Undo/redo history of whole-model snapshots, each written to its own temp file;
''' GlobalSettings.SoftwareID chooses between the BE history and the FE history on every call.
''' </summary>
Public Class SYMENIAUndoRedo

    ''' <summary>
    ''' One history entry: the label offered in the menu and the path of the temp file holding that
    ''' model state.
    ''' </summary>
    Private Structure ACTION_RECORD
        Dim actionName As String
        Dim fileName As String
    End Structure

    ''' <summary>
    ''' While False, every snapshot is written to disk, and its file is deleted when the entry
    ''' leaves the history.
    ''' </summary>
    Private USE_MEMORY As Boolean = False

    'the max number of action records will be saved
    'if the stack limit is reached, the older record will be removed in first popin order
    Const MAX_SNAPSHOTS As Integer = 20

    'each time of undo and redo would decrease and increase currentSnapshot by 1, respectively
    'when currentSnapshot == 1, it cannot undo; when currentSnapshot == count, it cannot redo

    Private _ActionStack_FE As Collection
    ''' <summary>
    ''' One-based index of the entry matching the live model, 0 when the history is empty; item 1 is
    ''' the oldest kept state, so undo needs at least 2.
    ''' </summary>
    Private _CurrentSnapshot_FE As Integer

    Private _ActionStack_BE As Collection
    Private _CurrentSnapshot_BE As Integer

    Private _ActionStack_Dyn As Collection
    Private _CurrentSnapshot_Dyn As Integer

    Public Sub New()
        Initialize()
    End Sub

    ''' <summary>
    ''' Each stack is walked from Count down to 1 so that removing an item never shifts an index
    ''' still to be visited; on the first call from New the stacks are Nothing and only the reset
    ''' below runs.
    ''' </summary>
    Public Sub Initialize()
        Dim actionRecord As ACTION_RECORD
        If _ActionStack_BE IsNot Nothing Then
            For i As Integer = _ActionStack_BE.Count To 1 Step -1
                If USE_MEMORY = False Then
                    actionRecord = CType(_ActionStack_BE.Item(i), ACTION_RECORD)
                    If File.Exists(actionRecord.fileName) Then File.Delete(actionRecord.fileName)
                End If
                _ActionStack_BE.Remove(i)
            Next
        End If

        If _ActionStack_FE IsNot Nothing Then
            For i As Integer = _ActionStack_FE.Count To 1 Step -1
                If USE_MEMORY = False Then
                    actionRecord = CType(_ActionStack_FE.Item(i), ACTION_RECORD)
                    If File.Exists(actionRecord.fileName) Then File.Delete(actionRecord.fileName)
                End If
                _ActionStack_FE.Remove(i)
            Next
        End If

        _ActionStack_FE = New Collection
        _CurrentSnapshot_FE = 0

        _ActionStack_BE = New Collection
        _CurrentSnapshot_BE = 0

        _ActionStack_Dyn = New Collection
        _CurrentSnapshot_Dyn = 0
    End Sub

    ReadOnly Property CurrentActionName As String
        Get
            ' Returns the newest entry's label, which after an undo is not the entry at the
            ' cursor; an empty history throws, since a Collection has no item 0.
            Return CType(_ActionStack_FE.Item(_ActionStack_FE.Count), ACTION_RECORD).actionName
        End Get
    End Property


    ''' <summary>
    ''' Reads the snapshot file into a fresh model; callers copy only its data source into the live
    ''' model.
    ''' </summary>
    Private Function GetOneModel(ByVal currentSnapShot As Integer, ByVal actionStack As Collection) As SYMENIA.Model.LanroRenModel
        Dim actionRecord As ACTION_RECORD = CType(actionStack.Item(currentSnapShot), ACTION_RECORD)
        Dim objSYMENIAModel As New SYMENIA.Model.LanroRenModel

        objSYMENIAModel.Read(actionRecord.fileName)

        Return objSYMENIAModel
    End Function

    Private Sub UndoIt(ByRef objSYMENIAModel As SYMENIA.Model.LanroRenModel, ByRef currentSnapShot As Integer, ByVal actionStack As Collection)
        ' At cursor 0 or 1 nothing changes and the ByRef model stays Nothing, which Undo treats as
        ' "nothing to undo".
        If currentSnapShot >= 2 Then
            currentSnapShot -= 1
            objSYMENIAModel = GetOneModel(currentSnapShot, actionStack)
        End If
    End Sub

    Private Sub RedoIt(ByRef objSYMENIAModel As SYMENIA.Model.LanroRenModel, ByRef currentSnapShot As Integer, ByVal actionStack As Collection)
        ' Mirror of UndoIt: at the top of the stack the model stays Nothing.
        If currentSnapShot < actionStack.Count Then
            currentSnapShot += 1
            objSYMENIAModel = GetOneModel(currentSnapShot, actionStack)
        End If
    End Sub

    Private Sub AddSnapShot(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel, ByRef currentSnapShot As Integer, ByVal actionStack As Collection, ByVal strActionName As String)
        Dim i As Integer
        Dim actionRecord As ACTION_RECORD

        ' A new action after an undo discards the redo branch; removal always targets cursor+1
        ' because each Remove shifts later items down, e.g. count 5, cursor 3 removes the old
        ' items 4 and 5.
        While currentSnapShot < actionStack.Count
            If USE_MEMORY = False Then
                actionRecord = CType(actionStack.Item(currentSnapShot + 1), ACTION_RECORD)
                If File.Exists(actionRecord.fileName) Then File.Delete(actionRecord.fileName)
            End If
            actionStack.Remove(currentSnapShot + 1)
        End While

        actionRecord.actionName = strActionName
        ' File numbering starts at the current count and climbs past any existing file, e.g. count
        ' 2 with temp_FE_2 present gives temp_FE_3.
        i = actionStack.Count

        Do
            If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH OrElse GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND Then
                actionRecord.fileName = Application.UserAppDataPath() & "\~$temp_BE_" & i & ".svm"
            Else
                actionRecord.fileName = Application.UserAppDataPath() & "\~$temp_FE_" & i & ".svm"
            End If
            i += 1
        Loop While File.Exists(actionRecord.fileName)

        If USE_MEMORY = False Then
            If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH OrElse GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND Then
                objSYMENIAModel.Write(actionRecord.fileName)
            Else
                objSYMENIAModel.Write(actionRecord.fileName)
            End If
        End If

        ' The structure is boxed into the Collection as a copy, so reusing actionRecord in the
        ' trim loop below does not alter the stored entry.
        actionStack.Add(actionRecord)

        ' The oldest entries and their files are dropped until MAX_SNAPSHOTS remain, and the
        ' cursor moves to the new last entry, e.g. 21 entries become 20 with cursor 20.
        While actionStack.Count > MAX_SNAPSHOTS
            If USE_MEMORY = False Then
                actionRecord = CType(actionStack.Item(1), ACTION_RECORD)
                If File.Exists(actionRecord.fileName) Then File.Delete(actionRecord.fileName)
            End If
            actionStack.Remove(1)
        End While

        currentSnapShot = actionStack.Count
    End Sub

    ''' <summary>
    ''' Records the state after an action; the first snapshot saved is the baseline that undo cannot
    ''' move past.
    ''' </summary>
    Public Sub SaveSnapShot(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel, ByVal strActionName As String)
        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH OrElse GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND Then
            AddSnapShot(objSYMENIAModel, _CurrentSnapshot_BE, _ActionStack_BE, strActionName)
        Else
            AddSnapShot(objSYMENIAModel, _CurrentSnapshot_FE, _ActionStack_FE, strActionName)
        End If
    End Sub

    ''' <summary>
    ''' Only the data source of the caller's model object is replaced, so references held elsewhere
    ''' to that object stay valid.
    ''' </summary>
    Public Sub Undo(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel)
        Dim objNewSYMENIAModel As SYMENIA.Model.LanroRenModel = Nothing
        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH OrElse GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND Then
            UndoIt(objNewSYMENIAModel, _CurrentSnapshot_BE, _ActionStack_BE)
            If objNewSYMENIAModel IsNot Nothing Then objSYMENIAModel.svBEModelDataSource = objNewSYMENIAModel.svBEModelDataSource
        Else
            UndoIt(objNewSYMENIAModel, _CurrentSnapshot_FE, _ActionStack_FE)
            If objNewSYMENIAModel IsNot Nothing Then
                ' The FE result files path and the meshing source are read before the swap so undo
                ' does not roll them back.
                Dim Result_Files_Path As String = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.Result_Files_Path
                Dim objMeshSource As SYMENIA.ObsaLor.MeshingSource = objSYMENIAModel.svFEModelDataSource.obsaLorSource
                objSYMENIAModel.svFEModelDataSource = objNewSYMENIAModel.svFEModelDataSource
                objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.Result_Files_Path = Result_Files_Path

                ' The cursor has already moved back, so cursor+1 is the action being undone; only
                ' when that is "Edit FEM Options" is the snapshot's meshing source kept, with a
                ' new one created if it had none.
                Dim strActionName As String = CType(_ActionStack_FE.Item(_CurrentSnapshot_FE + 1), ACTION_RECORD).actionName
                If strActionName <> "Edit FEM Options" Then
                    objSYMENIAModel.svFEModelDataSource.obsaLorSource = objMeshSource
                Else
                    If objSYMENIAModel.svFEModelDataSource.obsaLorSource Is Nothing Then
                        objSYMENIAModel.svFEModelDataSource.obsaLorSource = New SYMENIA.ObsaLor.MeshingSource
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub Redo(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel)
        Dim objNewSYMENIAModel As SYMENIA.Model.LanroRenModel = Nothing
        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH OrElse GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND Then
            RedoIt(objNewSYMENIAModel, _CurrentSnapshot_BE, _ActionStack_BE)
            If objNewSYMENIAModel IsNot Nothing Then objSYMENIAModel.svBEModelDataSource = objNewSYMENIAModel.svBEModelDataSource
        Else
            RedoIt(objNewSYMENIAModel, _CurrentSnapshot_FE, _ActionStack_FE)
            ' Unlike Undo, redo takes the whole FE data source from the snapshot, including its
            ' result files path and meshing source.
            If objNewSYMENIAModel IsNot Nothing Then objSYMENIAModel.svFEModelDataSource = objNewSYMENIAModel.svFEModelDataSource
        End If
    End Sub

    ''' <summary>
    ''' Returns whether undo is possible and sets strActionName to the label at the cursor, the
    ''' action an undo would reverse; when False the argument is left unchanged.
    ''' </summary>
    Public Function EnableUndoMenuItem(ByRef strActionName As String) As Boolean
        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH OrElse GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND Then
            EnableUndoMenuItem = _CurrentSnapshot_BE > 1
            If _CurrentSnapshot_BE > 1 Then
                Dim actionRecord As ACTION_RECORD = CType(_ActionStack_BE.Item(_CurrentSnapshot_BE), ACTION_RECORD)
                strActionName = actionRecord.actionName
            End If
        Else
            EnableUndoMenuItem = _CurrentSnapshot_FE > 1
            If _CurrentSnapshot_FE > 1 Then
                Dim actionRecord As ACTION_RECORD = CType(_ActionStack_FE.Item(_CurrentSnapshot_FE), ACTION_RECORD)
                strActionName = actionRecord.actionName
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns whether redo is possible and sets strActionName to the label of the entry above the
    ''' cursor; when False the argument is left unchanged.
    ''' </summary>
    Public Function EnableRedoMenuItem(ByRef strActionName As String) As Boolean
        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH OrElse GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND Then
            EnableRedoMenuItem = _CurrentSnapshot_BE < _ActionStack_BE.Count
            If _CurrentSnapshot_BE < _ActionStack_BE.Count Then
                Dim actionRecord As ACTION_RECORD = CType(_ActionStack_BE.Item(_CurrentSnapshot_BE + 1), ACTION_RECORD)
                strActionName = actionRecord.actionName
            End If
        Else
            EnableRedoMenuItem = _CurrentSnapshot_FE < _ActionStack_FE.Count
            If _CurrentSnapshot_FE < _ActionStack_FE.Count Then
                Dim actionRecord As ACTION_RECORD = CType(_ActionStack_FE.Item(_CurrentSnapshot_FE + 1), ACTION_RECORD)
                strActionName = actionRecord.actionName
            End If
        End If
    End Function

End Class
End Namespace
