' Sniffs and imports LanroRen project XML files into an EntityCollection of user entities.
' IsSupportedFormat reads only the first characters of the file and finds the root tag and three
' tagged values by plain string search, without parsing the XML. Read loads the whole file through
' Model.LanroRenProject. ProcessSVP then takes over the project's user entities and recursively
' strips every entity whose key is in the project's system-defined key list. The Abort flag can be
' set from another thread between those steps, and the ImportProgress and ImportComplete events
' report how the import went.
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Importers
<Serializable()> Public Class ImportSVPFile


    ''' <summary>
    ''' Size of the header that IsSupportedFormat inspects; a tag that starts or ends beyond this
    ''' many characters is treated as absent.
    ''' </summary>
    Protected Const FORMAT_LENGTH As Integer = 1000
    Protected Const FORMAT_XMLTAG As String = "<SVSXMLProject xmlns"
    Protected Const FORMAT_LANRORENVERSION As String = "LanroRenVersion"
    Protected Const FORMAT_START_LANRORENVERSION As String = "<LanroRenVersion>"
    Protected Const FORMAT_END_LANRORENVERSION As String = "</LanroRenVersion>"
    Protected Const FORMAT_APPLICATIONID As String = "ApplicationID"
    Protected Const FORMAT_START_APPLICATIONID As String = "<ApplicationID>"
    Protected Const FORMAT_END_APPLICATIONID As String = "</ApplicationID>"
    Protected Const FORMAT_APPLICATIONVERSION As String = "ApplicationVersion"
    Protected Const FORMAT_START_APPLICATIONVERSION As String = "<ApplicationVersion>"
    Protected Const FORMAT_END_APPLICATIONVERSION As String = "</ApplicationVersion>"

    'copy of document data
    Private _notSaved As Boolean = True
    Private _abort As Boolean = False

    ''' <summary>
    ''' Replaced outright by ProcessSVP with the project's own collection, so callers holding the
    ''' old reference keep the old, cleared collection.
    ''' </summary>
    Private _entities As New EntityCollection

    Public Event ImportProgress(ByVal percent As Integer)
    Public Event ImportComplete(ByVal success As Boolean)

    ''' <summary>
    ''' The memory barriers make a value written on one thread, such as a cancel request, visible to
    ''' the thread running Read, which polls it between steps.
    ''' </summary>
    Public Property Abort As Boolean
        Get
            Dim local As Boolean = _abort
            Threading.Thread.MemoryBarrier()
            Return local
        End Get
        Set(value As Boolean)
            Threading.Thread.MemoryBarrier()
            _abort = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a new collection marks the importer as unsaved, even when the collection itself
    ''' reports nothing to save.
    ''' </summary>
    Public Property Entities As EntityCollection
        Get
            Return _entities
        End Get
        Set(value As EntityCollection)
            _entities = value
            _notSaved = True
        End Set
    End Property

    Protected Sub ReportProgress(ByVal percent As Integer)
        RaiseEvent ImportProgress(percent)
    End Sub

    Protected Sub ReportComplete(ByVal success As Boolean)
        RaiseEvent ImportComplete(success)
    End Sub

    ''' <summary>
    ''' True when either the collection has its own pending changes or the importer-level flag is
    ''' set; the flag starts True, so a fresh importer needs saving until MarkAsSaved runs.
    ''' </summary>
    Public Function NeedsSaving() As Boolean
        Dim iNeeds As Boolean
        If _entities.NeedsSaving Then
            iNeeds = True
        Else
            iNeeds = _notSaved
        End If
        Return iNeeds
    End Function

    ''' <summary>
    ''' Both flags must be cleared together; clearing only one would leave NeedsSaving returning
    ''' True.
    ''' </summary>
    Protected Sub MarkAsSaved()
        _entities.MarkAsSaved()
        _notSaved = False
    End Sub

    Public Sub Validate()
        If _entities IsNot Nothing Then _entities.Validate()
    End Sub

    ''' <summary>
    ''' Passing NULL as the desired application means only the generic rule applies: a recognised
    ''' ApplicationID plus some version text.
    ''' </summary>
    Public Shared Function IsSupportedFormat(ByVal filename As String) As FILE_FORMAT
        Dim strVersion As String = ""
        Dim appVersion As String = ""
        Dim appID As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL
        Return IsSupportedFormat(filename, GlobalSettings.SYMENIA_SOFTWARE.NULL, strVersion, appID, appVersion)
    End Function

    Public Shared Function IsSupportedFormat(ByVal filename As String, ByVal desiredAppID As GlobalSettings.SYMENIA_SOFTWARE,
                                             ByRef version As String, ByRef appID As GlobalSettings.SYMENIA_SOFTWARE,
                                             ByRef appVersion As String) As FILE_FORMAT
        ' VB array bounds are inclusive, so this holds FORMAT_LENGTH + 1 characters, one more than
        ' Read is asked for.
        Dim c(FORMAT_LENGTH) As Char
        Const FORMAT_XMLTAG As String = "<SVSXMLProject xmlns"
        Dim strHeader As String = ""

        Dim sr As System.IO.StreamReader = Nothing

        Try

            IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE

            If System.IO.File.Exists(filename) Then

                sr = New System.IO.StreamReader(filename)

                ' Read returns the count of characters actually read, so subtracting one gives the
                ' last index to copy; an empty file gives -1, the loop copies nothing and the
                ' missing root tag returns INVALID.
                Dim lenRead As Integer = sr.Read(c, 0, FORMAT_LENGTH) - 1

                For i As Integer = 0 To lenRead
                    strHeader &= c(i)
                Next

                ' Rejected unless the root tag is found somewhere in the header.
                If strHeader.IndexOf(FORMAT_XMLTAG) < 0 Then Return FILE_FORMAT.INVALID

                ' IndexOf returns -1 for any tag that is not in the header; the checks below use
                ' those positions to decide whether a value can be cut out.
                Dim lanroRenVersionStartLoc As Integer = strHeader.IndexOf(FORMAT_START_LANRORENVERSION)
                Dim lanroRenVersionEndLoc As Integer = strHeader.IndexOf(FORMAT_END_LANRORENVERSION)
                Dim applicationIDStartLoc As Integer = strHeader.IndexOf(FORMAT_START_APPLICATIONID)
                Dim applicationIDEndLoc As Integer = strHeader.IndexOf(FORMAT_END_APPLICATIONID)
                Dim applicationVersionStartLoc As Integer = strHeader.IndexOf(FORMAT_START_APPLICATIONVERSION)
                Dim applicationVersionEndLoc As Integer = strHeader.IndexOf(FORMAT_END_APPLICATIONVERSION)

                version = ""
                ' The value lies between the end of the opening tag and the start of the closing
                ' tag, for example an opening tag at 40, 17 characters long, and a closing tag at
                ' 62 give Substring(57, 5).
                If (lanroRenVersionStartLoc + FORMAT_START_LANRORENVERSION.Length > -1) AndAlso
                    (lanroRenVersionStartLoc + FORMAT_START_LANRORENVERSION.Length < strHeader.Length) AndAlso
                    (lanroRenVersionEndLoc > lanroRenVersionStartLoc) AndAlso
                    (lanroRenVersionEndLoc < strHeader.Length) Then

                    version = strHeader.Substring(lanroRenVersionStartLoc + FORMAT_START_LANRORENVERSION.Length,
                        lanroRenVersionEndLoc - lanroRenVersionStartLoc - FORMAT_START_LANRORENVERSION.Length)

                End If

                appID = GlobalSettings.SYMENIA_SOFTWARE.NULL
                If (applicationIDStartLoc + FORMAT_START_APPLICATIONID.Length > -1) AndAlso
                    (applicationIDStartLoc + FORMAT_START_APPLICATIONID.Length < strHeader.Length) AndAlso
                    (applicationIDEndLoc > applicationIDStartLoc) AndAlso
                    (applicationIDEndLoc < strHeader.Length) Then

                    ' Parsing ignores case; a name that is not a SYMENIA_SOFTWARE member throws,
                    ' which the general Catch turns into CANNOT_DETERMINE.
                    appID = CType([Enum].Parse(GetType(GlobalSettings.SYMENIA_SOFTWARE),
                                               strHeader.Substring(applicationIDStartLoc + FORMAT_START_APPLICATIONID.Length,
                                                                   applicationIDEndLoc - applicationIDStartLoc - FORMAT_START_APPLICATIONID.Length), True), GlobalSettings.SYMENIA_SOFTWARE)

                End If


                appVersion = ""
                If (applicationVersionStartLoc + FORMAT_START_APPLICATIONVERSION.Length > -1) AndAlso
                    (applicationVersionStartLoc + FORMAT_START_APPLICATIONVERSION.Length < strHeader.Length) AndAlso
                    (applicationVersionEndLoc > applicationVersionStartLoc) AndAlso
                    (applicationVersionEndLoc < strHeader.Length) Then

                    appVersion = strHeader.Substring(applicationVersionStartLoc + FORMAT_START_APPLICATIONVERSION.Length,
                        applicationVersionEndLoc - applicationVersionStartLoc - FORMAT_START_APPLICATIONVERSION.Length)

                End If

                ' A matching desired application is enough; otherwise any recognised application
                ' with a LanroRenVersion or ApplicationVersion is still accepted, so a file from
                ' another application can pass the second branch.
                If (desiredAppID <> GlobalSettings.SYMENIA_SOFTWARE.NULL) AndAlso (desiredAppID = appID) Then
                    Return FILE_FORMAT.VALID_SUPPORTED
                ElseIf appID <> GlobalSettings.SYMENIA_SOFTWARE.NULL Then
                    If version <> "" OrElse appVersion <> "" Then
                        Return FILE_FORMAT.VALID_SUPPORTED
                    End If
                End If

                Return FILE_FORMAT.INVALID

            End If

        Catch exIO As System.IO.IOException
            ' IO failures propagate to the caller, while every other exception is reported as
            ' CANNOT_DETERMINE.
            Throw

        Catch ex As Exception
            Return FILE_FORMAT.CANNOT_DETERMINE
        Finally
            If sr IsNot Nothing Then sr.Close()
        End Try

        ' Reached only when the file does not exist.
        Return FILE_FORMAT.INVALID

    End Function

    Public Sub Clear()
        _entities.Clear()
    End Sub

    Public Overridable Sub Read(ByVal filename As String)

        Dim prjSVP As Model.LanroRenProject = Nothing
        Dim succeeded As Boolean = False

        Try

            ' Cleared at the start so a cancel from a previous import does not stop this one.
            Abort = False
            RaiseEvent ImportProgress(0)

            prjSVP = New Model.LanroRenProject
            prjSVP.Read(filename)

            ' A cancel that arrives while the file is being read skips entity processing entirely.
            If Not Abort Then ProcessSVP(prjSVP)

            ' Validate still runs after an abort, on the now-empty collection.
            If Abort Then Clear()
            Validate()
            succeeded = True

        Finally

            ' Raised from Finally, so it fires even when reading throws; its flag is False then
            ' or when aborted.
            RaiseEvent ImportComplete(succeeded AndAlso Abort = False)

        End Try

    End Sub

    Private Sub ProcessSVP(ByVal project As Model.LanroRenProject)
        ' The field is assigned directly rather than through Entities, so the importer-level
        ' unsaved flag is not set here.
        Clear()
        If project.svProjectDataSource IsNot Nothing AndAlso
            project.svProjectDataSource.UserEntities IsNot Nothing Then
            _entities = project.svProjectDataSource.UserEntities
            RemoveBuiltInKeys(_entities, project.svProjectDataSource.SystemDefinedKeys)
        End If
    End Sub

    Protected Sub RemoveBuiltInKeys(ByVal entityCollection As EntityCollection, ByVal keys As List(Of Integer))
        ' Walks backwards so RemoveAt never shifts an item that has not been visited yet. Example:
        ' with keys [5, 7, 9] and {7} to remove, i=2 keeps 9, i=1 removes 7 and i=0 keeps 5.
        ' Groups are searched recursively before the group's own key is checked.
        For i As Integer = entityCollection.Count - 1 To 0 Step -1
            Dim entBase As EntityBase = entityCollection.Item(i)
            If TypeOf entBase Is SYMENIAEntities.GroupingEntity Then RemoveBuiltInKeys(DirectCast(entBase, SYMENIAEntities.GroupingEntity).Collection, keys)
            If keys.Contains(entBase.Key) Then entityCollection.RemoveAt(i)
        Next
    End Sub

End Class
End Namespace
