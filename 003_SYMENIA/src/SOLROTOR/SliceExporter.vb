Imports System.IO
Imports NLog
Imports SYMENIA.SYMENIAEntities

Namespace SOLROTOR
''' <summary>
''' Exports one child model per SOLROTOR slip plane and rotation into the children folder of the
''' parent model: &lt;children dir&gt;\&lt;key&gt;-&lt;rotation&gt;\&lt;key&gt;-&lt;rotation&gt;.svm
''' </summary>
Public Class SliceExporter

    Public Const SolrotorChildrenDir As String = "SOLROTOR-children"

    Private Shared log As Logger = LogManager.GetCurrentClassLogger()

    ''' <summary>
    ''' The children folder of a parent model (.svm) or its solution (.sva): beside it, in the
    ''' folder named after the model
    ''' </summary>
    Public Shared Function GetChildrenDir(modelPath As String) As DirectoryInfo
        Return New DirectoryInfo(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(modelPath)), Path.GetFileNameWithoutExtension(modelPath), SolrotorChildrenDir))
    End Function

    Public Shared Function ChildName(solrotorKey As Integer, rotationIndex As Integer) As String
        Return $"{solrotorKey}-{rotationIndex}"
    End Function

    ''' <summary>
    ''' Deletes the solution files of one child (every file named after it but the model itself,
    ''' and its output folder); with deleteModel the child model goes too
    ''' </summary>
    Public Shared Sub DeleteChildSolutionFiles(childDir As String, childName As String, deleteModel As Boolean)
        If Not Directory.Exists(childDir) Then Return
        For Each f As String In Directory.GetFiles(childDir, childName & ".*")
            If Not deleteModel AndAlso Path.GetExtension(f).Equals(".svm", StringComparison.OrdinalIgnoreCase) Then Continue For
            File.Delete(f)
        Next
        Dim outDir As String = Path.Combine(childDir, childName)
        If Directory.Exists(outDir) Then Directory.Delete(outDir, True)
    End Sub

    ''' <summary>
    ''' Writes the child models of every slip plane and rotation of the parent model file; returns
    ''' the paths of the written children
    ''' </summary>
    Public Shared Function ExportChildren(parentSvmPath As String) As List(Of String)
        Dim written As New List(Of String)
        Dim childrenDir As DirectoryInfo = GetChildrenDir(parentSvmPath)
        childrenDir.Create()

        Dim parent As New Model.LanroRenModel()
        parent.Read(parentSvmPath)
        ' the entity lookup is rebuilt after a load, as the program does on opening a model
        parent.svFEModelDataSource.RebuildEntityLookupCache()
        For Each plane As SlipPlane In parent.svFEModelDataSource.SlipPlanes.GetEntitiesRecursive(Of SlipPlane)()
            For rotationIndex As Integer = 0 To plane.GetRotatedPlanes().Count - 1
                Dim name As String = ChildName(plane.Key, rotationIndex)
                Dim childDir As String = Path.Combine(childrenDir.FullName, name)
                Dim childPath As String = Path.Combine(childDir, name & ".svm")
                DeleteChildSolutionFiles(childDir, name, True)

                ' each child starts from a fresh copy of the parent, transformed in place
                Dim child As New Model.LanroRenModel()
                child.Read(parentSvmPath)
                child.svFEModelDataSource.RebuildEntityLookupCache()
                Dim transformer As New TransformInPlace(child, plane.Key, rotationIndex, childDir)
                transformer.EnsureOutputPathExists()
                transformer.Transform()
                child.Write(childPath)
                log.Info($"SOLROTOR child {name} exported to {childPath}")
                written.Add(childPath)
            Next
        Next
        Return written
    End Function

End Class
End Namespace
