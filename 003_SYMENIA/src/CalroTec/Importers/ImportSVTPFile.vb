Imports SYMENIA.CalroTec
Imports System.IO

Namespace CalroTec.Importers
    ''' <summary>
    ''' Reads a tailings planner project and keeps its user entities, minus built-in keys and zone
    ''' nodes.
    ''' </summary>
    <Serializable()> Public Class ImportSVTPFile
        Inherits ImportSVPFile

        'this is the text attached to the beginning of the XYZ file
        Private Const FORMAT_XMLTAG_SVTP As String = "<SVSXMLTailingsPlannerProject xmlns"

        ''' <summary>
        ''' Passes NULL as the desired ID, so a file is accepted when it carries the project root
        ''' tag, an application ID, and a non-empty version or application version.
        ''' </summary>
        Public Shared Function IsSupportedFormat(ByVal filename As String) As FILE_FORMAT
            'has no conditions on the file version or application id
            Dim version As String = ""
            Dim appversion As String = ""
            Dim appid As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL

            Return IsSupportedFormat(filename, GlobalSettings.SYMENIA_SOFTWARE.NULL, version, appid, appversion)
        End Function

        ''' <summary>
        ''' Reads up to FORMAT_LENGTH characters into a 1001-character buffer, so that constant must
        ''' not exceed 1001. The root tag may occur anywhere in that text, including at index 0. An
        ''' empty file reads 0 characters and gives INVALID.
        ''' </summary>
        Public Shared Function IsSupportedFormat(ByVal filename As String, ByVal desiredAppID As GlobalSettings.SYMENIA_SOFTWARE, ByRef version As String, ByRef appID As GlobalSettings.SYMENIA_SOFTWARE, ByRef appVersion As String) As FILE_FORMAT
            Dim buffer(1000) As Char
            Dim seq As String = ""
            Dim sr As StreamReader = Nothing

            ' IOExceptions are rethrown so unreadable paths reach the caller. Any other failure,
            ' such as an unknown application ID, returns CANNOT_DETERMINE.
            Try
                'check set of odds and ends
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE

                'open file and read to see if this is a non-zero file...
                If System.IO.File.Exists(filename) Then
                    sr = New StreamReader(filename)

                    'read first part of file...
                    For i As Integer = 0 To sr.Read(buffer, 0, FORMAT_LENGTH) - 1
                        seq &= buffer(i)
                    Next

                    'parse
                    If seq.IndexOf(ImportSVTPFile.FORMAT_XMLTAG_SVTP) >= 0 Then
                        'Success this is an SYMENIA tailings plan project file

                        'look for format tags
                        Dim ix1, ix2, ix3, ix4, ix5, ix6 As Integer

                        ' Each value is the text between the end of its start tag and the start of
                        ' its end tag. With a start tag at 10 of length 12 and an end tag at 27,
                        ' Substring(22, 5) is taken.
                        ix1 = seq.IndexOf(ImportSVTPFile.FORMAT_START_LANRORENVERSION)
                        ix2 = seq.IndexOf(ImportSVTPFile.FORMAT_END_LANRORENVERSION)
                        ix3 = seq.IndexOf(ImportSVTPFile.FORMAT_START_APPLICATIONID)
                        ix4 = seq.IndexOf(ImportSVTPFile.FORMAT_END_APPLICATIONID)
                        ix5 = seq.IndexOf(ImportSVTPFile.FORMAT_START_APPLICATIONVERSION)
                        ix6 = seq.IndexOf(ImportSVTPFile.FORMAT_END_APPLICATIONVERSION)

                        version = ""
                        If ix1 + ImportSVPFile.FORMAT_START_LANRORENVERSION.Length > -1 AndAlso ix1 + ImportSVPFile.FORMAT_START_LANRORENVERSION.Length < seq.Length AndAlso ix2 > ix1 AndAlso ix2 < seq.Length Then
                            version = seq.Substring(ix1 + ImportSVPFile.FORMAT_START_LANRORENVERSION.Length, ix2 - ix1 - ImportSVPFile.FORMAT_START_LANRORENVERSION.Length)
                        End If
                        appID = GlobalSettings.SYMENIA_SOFTWARE.NULL
                        If ix3 + ImportSVPFile.FORMAT_START_APPLICATIONID.Length > -1 AndAlso ix3 + ImportSVPFile.FORMAT_START_APPLICATIONID.Length < seq.Length AndAlso ix4 > ix3 AndAlso ix4 < seq.Length Then
                            ' Parsing ignores case. A name that is not an SYMENIA_SOFTWARE member
                            ' throws and ends in CANNOT_DETERMINE.
                            appID = DirectCast([Enum].Parse(GetType(GlobalSettings.SYMENIA_SOFTWARE), seq.Substring(ix3 + ImportSVPFile.FORMAT_START_APPLICATIONID.Length, ix4 - ix3 - ImportSVPFile.FORMAT_START_APPLICATIONID.Length), True), GlobalSettings.SYMENIA_SOFTWARE)
                        End If
                        appVersion = ""
                        If ix5 + ImportSVPFile.FORMAT_START_APPLICATIONVERSION.Length > -1 AndAlso ix5 + ImportSVPFile.FORMAT_START_APPLICATIONVERSION.Length < seq.Length AndAlso ix6 > ix5 AndAlso ix6 < seq.Length Then
                            appVersion = seq.Substring(ix5 + ImportSVPFile.FORMAT_START_APPLICATIONVERSION.Length, ix6 - ix5 - ImportSVPFile.FORMAT_START_APPLICATIONVERSION.Length)
                        End If

                        'check format against desired format
                        If desiredAppID <> GlobalSettings.SYMENIA_SOFTWARE.NULL AndAlso desiredAppID = appID Then
                            'then the file is recognizeable and compatible
                            IsSupportedFormat = FILE_FORMAT.VALID_SUPPORTED
                        ElseIf Not appID = GlobalSettings.SYMENIA_SOFTWARE.NULL Then
                            ' Also reached when a desired ID was given but differs from the
                            ' file's. Such a file still passes if it carries either version.
                            If version <> "" OrElse appVersion <> "" Then
                                'app validated
                                IsSupportedFormat = FILE_FORMAT.VALID_SUPPORTED
                            Else
                                IsSupportedFormat = FILE_FORMAT.INVALID
                            End If
                        Else
                            IsSupportedFormat = FILE_FORMAT.INVALID
                        End If
                    Else
                        'file format is not foundable in this tile
                        IsSupportedFormat = FILE_FORMAT.INVALID
                    End If
                Else
                    'not a supported file format
                    IsSupportedFormat = FILE_FORMAT.INVALID
                End If

            Catch ioex As IO.IOException
                'bad file name or path invalid
                Throw
            Catch ex As Exception
                'trap error and return cannot determine
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
            Finally
                ' Runs on every path, including the rethrown IOException.
                If sr IsNot Nothing Then
                    sr.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Abort is reset at entry. It is checked only after the whole project has been read, so a
        ''' cancel cannot interrupt p.Read itself. ReportComplete runs on every exit.
        ''' </summary>
        Public Overrides Sub Read(ByVal filename As String)
            'this procedure reads a file from an SVTP file in the current version
            'and imports its entities into *this* data structure

            Dim p As SYMENIA.Model.TailingsPlannerProject = Nothing
            Dim succeeded As Boolean = False

            Try
                'set flags...
                Abort = False

                'notification that we are beginning
                ReportProgress(0)

                'create a new tailing project in place
                p = New SYMENIA.Model.TailingsPlannerProject

                'read the project file from the disk
                p.Read(filename)
                If Not Abort Then
                    'now process the project
                    ProcessSVTP(p)
                End If

                ' Checked again because a cancel during processing would leave a partial entity
                ' set; Clear discards it.
                If Abort Then
                    Clear()
                End If
                Validate()
                succeeded = True

            Finally
                ReportComplete(succeeded AndAlso Not Abort)
            End Try
        End Sub

        ''' <summary>
        ''' Clears first, so a project with no data source or no user entities leaves this object
        ''' empty. The removals act on Me.Entities after assignment.
        ''' </summary>
        Private Sub ProcessSVTP(ByVal project As SYMENIA.Model.TailingsPlannerProject)
            'reset this object....
            Clear()

            'set the entity collection to this value...
            If project.svProjectDataSource IsNot Nothing AndAlso project.svProjectDataSource.UserEntities IsNot Nothing Then
                'this should add the previous collection to this one...
                Me.Entities = project.svProjectDataSource.UserEntities

                'remove built-in keys
                RemoveBuiltInKeys(Me.Entities, project.svProjectDataSource.SystemDefinedKeys)

                'remove zone node
                RemoveZoneNodes(Me.Entities)
            End If
        End Sub

        ''' <summary>
        ''' Walks backwards so RemoveAt only shifts entries already visited. For example, removing
        ''' index 3 moves index 4 down to 3, which has been handled. Groups are searched recursively
        ''' but never removed, even if they end up empty.
        ''' </summary>
        Protected Sub RemoveZoneNodes(ByVal entityCollection As SYMENIAEntities.EntityCollection)
            'loops through and removes all zone nodes
            For i As Integer = entityCollection.Count - 1 To 0 Step -1
                'if the type is a grouping entity, run recursively on it.
                Dim entity As SYMENIA.SYMENIAEntities.EntityBase = entityCollection(i)

                If TypeOf entity Is SYMENIA.SYMENIAEntities.GroupingEntity Then
                    'if it is a group, then...
                    RemoveZoneNodes(DirectCast(entity, SYMENIA.SYMENIAEntities.GroupingEntity).Collection)
                Else
                    If TypeOf entity Is SYMENIA.SYMENIAEntities.ZoneNode Then
                        entityCollection.RemoveAt(i)
                    End If
                End If
            Next
        End Sub

    End Class

End Namespace
