' Watches a children directory next to a main model for child model files (.svm) whose saved Dirty
' flag is set, and reports each one as an integer key through ChildModified. The constructor only
' resolves and creates the directory and configures the watcher; nothing is reported until
' StartWatching runs. That call starts a one-off background scan of the existing child folders and
' then enables change notifications, so a file can be reported by both paths. Both paths reach
' IsExportDirty and NameToKey, and the event is raised off the caller's thread.
Imports System.IO
Imports System.Xml.XPath
Imports System.Threading.Tasks

Namespace SOLROTOR
Public Class ExportedModelChangeWatcher
    Implements IDisposable

    Public Delegate Sub ChildModifiedEventHandler(key As Integer)
    Public Event ChildModified As ChildModifiedEventHandler

    Private _childrenDir As DirectoryInfo
    Private _watcher As FileSystemWatcher

    Public Sub New(ByVal mainModelPath As String)
        _childrenDir = SliceExporter.GetChildrenDir(mainModelPath)
        ' FileSystemWatcher rejects a directory that does not exist, so the directory must be
        ' created before the watcher is built.
        If Not _childrenDir.Exists Then _childrenDir.Create()

        _watcher = New FileSystemWatcher(_childrenDir.FullName, "*.svm")
        _watcher.IncludeSubdirectories = True
        ' Only last-write changes are reported; creations or renames that do not touch the write
        ' time raise nothing.
        _watcher.NotifyFilter = NotifyFilters.LastWrite
    End Sub

    Public Sub StartWatching()
        ' The scan is queued before the handler is attached, so it may still be running when the
        ' first live change arrives.
        Task.Factory.StartNew(AddressOf InitialCheck)

        AddHandler _watcher.Changed, AddressOf FileModified
        _watcher.EnableRaisingEvents = True
    End Sub

    Private Sub InitialCheck()
        If _childrenDir.Exists Then
            For Each childDir In _childrenDir.EnumerateDirectories
                ' Each child is expected at <dir>\<dirName>.svm; for a folder named "3-x" the file
                ' is "3-x\3-x.svm" and the key is 3.
                Dim modelPath = Path.Combine(childDir.FullName, childDir.Name & ".svm")
                If IsExportDirty(modelPath) Then
                    Dim key = NameToKey(childDir.Name)
                    RaiseEvent ChildModified(key)
                End If
            Next
        End If
    End Sub

    Private Sub FileModified(ByVal source As Object, ByVal e As FileSystemEventArgs)
        If e.ChangeType = WatcherChangeTypes.Changed Then
            Dim key = NameToKey(e.Name)
            ' Names whose text before the first "-" is not an integer yield -1 and are ignored
            ' here.
            If key >= 0 AndAlso IsExportDirty(e.FullPath) Then
                RaiseEvent ChildModified(key)
            End If
        End If
    End Sub

    Private Function IsExportDirty(ByVal childPath As String) As Boolean
        ' Catch any IO errors, such as trying to access an already open file, multiple times before giving up.
        If Not File.Exists(childPath) Then Return False

        Dim childDoc As XPathDocument = Nothing
        ' Up to ten attempts one second apart, because the file may still be held open or be only
        ' partly written by whatever is saving it. After that it is treated as not dirty.
        For i = 0 To 9
            Try
                childDoc = New XPathDocument(childPath)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is System.Xml.XmlException
                Threading.Thread.Sleep(1000) : Continue For
            End Try
            Exit For
        Next
        If childDoc Is Nothing Then Return False

        Dim child = childDoc.CreateNavigator()
        ' Any missing element on the path
        ' SVSXMLModel/SYMENIA_Front_End_Model/SolrotorChildInfo/Dirty counts as not dirty.
        If Not child.MoveToChild("SVSXMLModel", "") Then Return False
        If Not child.MoveToChild("SYMENIA_Front_End_Model", "") Then Return False
        If Not child.MoveToChild("SolrotorChildInfo", "") Then Return False
        If Not child.MoveToChild("Dirty", "") Then Return False

        Return child.ValueAsBoolean
    End Function

    Private Function NameToKey(ByVal fileName As String) As Integer
        ' Split always returns at least one element, so keyStr is the whole name when it contains
        ' no "-".
        Dim keyStr = fileName.Split("-"c).FirstOrDefault()
        Dim key As Integer
        If keyStr IsNot Nothing AndAlso Integer.TryParse(keyStr, key) Then
            Return key
        Else
            Return -1
        End If
    End Function

#Region "IDisposable Support"
    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Raising is disabled first so no further Changed events reach subscribers while the
        ' watcher is being disposed.
        _watcher.EnableRaisingEvents = False
        _watcher.Dispose()
    End Sub
#End Region

End Class
End Namespace
