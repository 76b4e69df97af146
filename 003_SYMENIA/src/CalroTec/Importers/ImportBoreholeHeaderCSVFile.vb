' Loads borehole collar rows from a CSV file into a list of BoreholeHeader records, matching
' columns to fields by the names in their CsvImportFieldAttribute. Read sets up a default column
' layout when none is configured, hands the parsing to GenericCsv, and then replaces the header
' list and file date with its results. A progress event is raised only at the start. Abort is
' guarded by memory barriers but in Read it only changes the success value passed to
' ImportComplete.
Imports SYMENIA.CalroTec
Imports System.IO

Namespace CalroTec.Importers
    <Serializable()> _
    Public Class ImportBoreholeHeaderCSVFile
        'event to notify if progress changes
        Public Event ImportProgress(ByVal percent As Integer)

        'event to notify if completing success or failure
        Public Event ImportComplete(ByVal success As Boolean)

        'flag to indicate if object has unsaved changes
        Private _notSaved As Boolean = True

        'flag to indicate IF this file is to be aborted
        Private _abort As Boolean = False

        'the format of this file (CSV only)
        Private _format As New CsvImportConfig

        'variable to hold file date
        Private _fileDate As DateTime = Date.Now

        'list of borehole collars
        Private _headers As New List(Of BoreholeHeader)

        '
        ' propeties
        '

        Public Class BoreholeHeader
            <CsvImportFieldAttribute("HoleID", FriendlyName:="Hole ID", Description:="Unique Borehole identifier", Ordered:=True)> _
            Public HoleID As String

            <CsvImportFieldAttribute("X", FriendlyName:="Position X", Description:="Position X Coordinate")> _
            Public X As Double

            <CsvImportFieldAttribute("Y", FriendlyName:="Position Y", Description:="Position Y Coordinate")> _
            Public Y As Double

            <CsvImportFieldAttribute("Z", FriendlyName:="Position Z", Description:="Position Z Coordinate")> _
            Public Z As Double

            <CsvImportFieldAttribute("Length", FriendlyName:="Borehole Length", Description:="Total Borehole Length")> _
            Public Length As Double

            ''' <summary>
            ''' This is the only field marked as not required. It starts as NaN.
            ''' </summary>
            <CsvImportFieldAttribute("WaterDepth", FriendlyName:="Water Level Depth", Description:="Depth to Water Level", Required:=False)> _
            Public WaterDepth As Double = Double.NaN
        End Class

        Public Property Abort() As Boolean
            Get
                Dim value As Boolean = _abort
                ' The barrier after this read and before the write lets a value set on another
                ' thread be seen here.
                System.Threading.Thread.MemoryBarrier()
                Return value
            End Get
            Set(ByVal value As Boolean)
                System.Threading.Thread.MemoryBarrier()
                _abort = value
            End Set
        End Property

        Public Property Format() As CsvImportConfig
            Get
                Return _format
            End Get
            Set(ByVal value As CsvImportConfig)
                _format = Value
                _notSaved = True
            End Set
        End Property

        Public Property FileDate() As DateTime
            Get
                Return _fileDate
            End Get
            Set(ByVal Value As DateTime)
                _fileDate = Value
                _notSaved = True
            End Set
        End Property

        Public Property Headers() As List(Of BoreholeHeader)
            Get
                Return _headers
            End Get
            Set(ByVal value As List(Of BoreholeHeader))
                _headers = value
                _notSaved = True
            End Set
        End Property

        '
        ' member functions
        '

        'check for unsaved changes...
        Public Function NeedsSaving() As Boolean
            ' Edits made through the Headers getter are not tracked, so only the setters and Read
            ' change this flag.
            Return _notSaved
        End Function

        'call this when saved....
        Protected Sub MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Replaces the current headers with new objects copied field by field, so later edits to
        ''' the source records do not reach this list. _notSaved is not copied.
        ''' </summary>
        Protected Sub MemberCopy(ByVal obj As Object)
            Dim sobj As ImportBoreholeHeaderCSVFile = obj

            _abort = sobj._abort
            _format = sobj._format
            _fileDate = sobj._fileDate

            _headers.Clear()
            For Each header As BoreholeHeader In sobj._headers
                Dim newheader As New BoreholeHeader
                newheader.HoleID = header.HoleID
                newheader.X = header.X
                newheader.Y = header.Y
                newheader.Z = header.Z
                newheader.Length = header.Length
                newheader.WaterDepth = header.WaterDepth
                _headers.Add(newheader)
            Next
        End Sub

        Public Sub Validate()

        End Sub

        Public Sub Read(ByVal filename As String)
            'this procedure reads a file from a CSV file
            'and imports the values of the header files
            Dim completed As Boolean = False
            Try
                'set flags...
                Abort = False

                'default definition for csv file (create new)
                If _format.Columns Is Nothing OrElse _format.Columns.Count = 0 Then
                    ' The default layout lists the six fields in declaration order and skips one
                    ' header row. It is stored in _format, so later reads reuse it.
                    _format.Columns = New List(Of String)
                    _format.Columns.Add("HoleID")
                    _format.Columns.Add("X")
                    _format.Columns.Add("Y")
                    _format.Columns.Add("Z")
                    _format.Columns.Add("Length")
                    _format.Columns.Add("WaterDepth")
                    _format.SkipFirstRows = 1
                End If

                RaiseEvent ImportProgress(0)

                'parse the file (as necessary)
                Dim x As New GenericCsv(Of BoreholeHeader)(filename, _format)

                'mark empty variables as needing update....
                _fileDate = x.FileDate
                ' Clearing and refilling keeps the same list instance, so references already taken
                ' through Headers see the new rows.
                _headers.Clear()
                _headers.AddRange(x.Data)
                _notSaved = True

                If Abort Then
                End If

                Validate()
                completed = True
            Finally
                ' If GenericCsv throws, completed stays False, so this reports failure before the
                ' exception propagates.
                RaiseEvent ImportComplete(completed AndAlso Not Abort)
            End Try
        End Sub
    End Class

End Namespace
