' Reads a keyword-based ASCII finite-element results format, with TITLE, VARIABLES and ZONE
' records followed by one-node-per-line data rows and element connectivity rows, into a list of
' Zoned objects. It can also pre-check a file's format or list its time steps without loading any
' data. A full load runs Read, then ImportBegin, then ImportOneLine for each line, then ImportEnd
' and Validate. ImportOneLine switches between header records and data rows, and ProcessNewZone
' decides for each zone header whether that zone's rows are kept. Each zone gets a time-and-stage
' index, which is the position of its distinct (time, stage) pair in order of first appearance,
' and callers pass those indexes and region-layer names back into Read to choose which zones to
' load. Parse state lives in private fields shared by these methods, so one instance can run only
' one read at a time.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels
Imports System.Globalization
Imports System.Threading

Namespace CalroTec.Importers
    ''' <summary>
    ''' Holds both the parse state and the loaded results. MemberCopy copies the results and header
    ''' values but not the per-read parse fields.
    ''' </summary>
    <Serializable()> _
    Public Class ImportAcuMeshDATFile
        ''' <summary>
        ''' Raised with a whole percentage, from 0 to 100, based on the underlying stream position.
        ''' Because StreamReader reads ahead into a buffer, the value runs ahead of the lines
        ''' actually parsed.
        ''' </summary>
        Public Event ImportProgress(percent As Integer)
        ''' <summary>
        ''' Raised from the Finally blocks of the read methods, so it fires even when an exception
        ''' leaves the read.
        ''' </summary>
        Public Event ImportComplete(success As Boolean)
        ''' <summary>
        ''' Member names are the record keywords exactly as they appear at the start of a line. The
        ''' Get*Keyword lookups below index the name array by enum value, which works only because
        ''' these members take the default values 0, 1, 2 and so on, and Enum.GetNames returns names
        ''' in value order.
        ''' </summary>
        Private Enum RecordKeywords
            CUSTOMLABELS
            DATASETAUXDATA
            FILETYPE
            GEOMETRY
            TEXT
            TITLE
            VARAUXDATA
            VARIABLES
            ZONE
        End Enum
        ''' <summary>
        ''' Cached once per type, so keyword lookups during parsing do no reflection.
        ''' </summary>
        Private Shared ReadOnly _recordKeywords As String() = [Enum].GetNames(GetType(RecordKeywords))
        ''' <summary>
        ''' Returns the keyword text for an enum member by using the member's numeric value as an
        ''' array index.
        ''' </summary>
        Private Shared ReadOnly Property GetRecordKeyword(ByVal key As RecordKeywords) As String
            Get
                Return _recordKeywords(key)
            End Get
        End Property

        ''' <summary>
        ''' File-type values that can follow a FILETYPE record. IsSupportedFormat only checks for
        ''' SOLUTION.
        ''' </summary>
        Private Enum FileTypeKeywords
            FULL
            GRID
            SOLUTION
        End Enum
        Private Shared ReadOnly _fileTypeKeywords As String() = [Enum].GetNames(GetType(FileTypeKeywords))
        Private Shared ReadOnly Property GetFileTypeKeyword(ByVal key As FileTypeKeywords) As String
            Get
                Return _fileTypeKeywords(key)
            End Get
        End Property

        ''' <summary>
        ''' Parameter names that may appear on a ZONE line. ImportOneLineZoneBlock acts on N, NODES,
        ''' E, ELEMENTS, ET, ZONETYPE, T, FOS, VARSHARELIST and CONNECTIVITYSHAREZONE, and silently
        ''' ignores every other parameter.
        ''' </summary>
        Private Enum ZoneParameterKeywords
            AUXDATA
            C
            CONNECTIVITYSHAREZONE
            D
            DATAPACKING
            DT
            E
            ELEMENTS
            ET
            F
            FACENEIGHBORCONNECTIONS
            FACENEIGHBORMODE
            FACES
            FOS
            I
            J
            K
            N
            NODES
            NUMCONNECTEDBOUNDARYFACES
            NV
            PARENTZONE
            PASSIVEVARLIST
            SOLUTIONTIME
            STRANDID
            T
            TOTALNUMBOUNDARYCONNECTIONS
            TOTALNUMFACENODES
            VARLOCATION
            VARSHARELIST
            ZONETYPE
        End Enum
        Private Shared ReadOnly _zoneParameterKeywords As String() = [Enum].GetNames(GetType(ZoneParameterKeywords))
        Private Shared ReadOnly Property GetZoneParameterKeyword(ByVal key As ZoneParameterKeywords) As String
            Get
                Return _zoneParameterKeywords(key)
            End Get
        End Property

        ''' <summary>
        ''' Values accepted after ZONETYPE=. ImportOneLineZoneBlock maps each FE* name to a
        ''' Zoned.ELEMENT_TYPE member; ORDERED is accepted there but leaves the element type
        ''' unchanged.
        ''' </summary>
        Private Enum ZoneTypeKeywords
            FEBRICK
            FELINESEG
            FEPOLYGON
            FEPOLYHEDRAL
            FEQUADRILATERAL
            FETETRAHEDRON
            FETRIANGLE
            ORDERED
        End Enum
        Private Shared ReadOnly _zoneTypeKeywords As String() = [Enum].GetNames(GetType(ZoneTypeKeywords))
        Private Shared ReadOnly Property GetZoneTypeKeyword(ByVal key As ZoneTypeKeywords) As String
            Get
                Return _zoneTypeKeywords(key)
            End Get
        End Property

        ''' <summary>
        ''' This index-by-value lookup assumes that Zoned.ELEMENT_TYPE members have consecutive
        ''' values starting at zero. If that enum gains explicit or gapped values,
        ''' GetElementTypeKeyword returns the wrong name.
        ''' </summary>
        Private Shared ReadOnly _elementTypeKeywords As String() = [Enum].GetNames(GetType(Zoned.ELEMENT_TYPE))
        Private Shared ReadOnly Property GetElementTypeKeyword(ByVal key As Zoned.ELEMENT_TYPE) As String
            Get
                Return _elementTypeKeywords(key)
            End Get
        End Property

        ''' <summary>
        ''' Packing names checked after DATAPACKING= and F= in IsSupportedFormat. The data reader
        ''' handles only rows that hold one node each.
        ''' </summary>
        Private Enum DataPackingKeywords
            BLOCK
            FEBLOCK
            FEPOINT
            POINT
        End Enum
        Private Shared ReadOnly _dataPackingKeywords As String() = [Enum].GetNames(GetType(DataPackingKeywords))
        Private Shared ReadOnly Property GetDataPackingKeyword(ByVal key As DataPackingKeywords) As String
            Get
                Return _dataPackingKeywords(key)
            End Get
        End Property

        ''' <summary>
        ''' Besides limiting the format sniff, this constant is used as the decimal base when
        ''' ImportOneLineZoneBlock builds the zone number from its digits, so changing it also
        ''' breaks zone-number parsing.
        ''' </summary>
        Private Const FORMAT_LINE_LIMIT As Integer = 10
        ''' <summary>
        ''' Sniffs the first few non-comment lines for the TITLE, VARIABLES and ZONE records and
        ''' rejects layouts the reader cannot handle. An IOException is rethrown; any other
        ''' exception yields CANNOT_DETERMINE. A missing file, or a file whose three records do not
        ''' all appear within the first ten non-comment lines, yields INVALID.
        ''' </summary>
        Public Shared Function IsSupportedFormat(filename As String) As FILE_FORMAT
            Dim vValidTitle As Boolean = False
            Dim vValidVariables As Boolean = False
            Dim vValidZone As Boolean = False
            Dim frReader As IO.StreamReader = Nothing

            Try

                ' This assignment is only the function's default value; every path below ends in
                ' an explicit Return or Throw.
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
                If IO.File.Exists(filename) Then
                    frReader = New IO.StreamReader(filename)

                    ' There are eleven passes, but the flags are checked before each read. The
                    ' three records are therefore recognised only if they all appear within the
                    ' first ten non-comment lines.
                    For loopcounter = 0 To FORMAT_LINE_LIMIT
                        If vValidTitle AndAlso vValidVariables AndAlso vValidZone Then
                            Return FILE_FORMAT.VALID_SUPPORTED
                        End If
                        ' Lines starting with '#' after trimming are skipped here and do not count
                        ' against the line limit.
                        Dim rawLine As String = frReader.ReadLine()
                        While Trim(rawLine).StartsWith("#")
                            rawLine = frReader.ReadLine()
                        End While

                        ' Removing all spaces lets "ZONE T = x, ET = BRICK" match the compact
                        ' "ET=BRICK" patterns below. It also means keyword matches are substring
                        ' tests on the joined text.
                        Dim strLine As String = rawLine.Replace(" ", "")

                        ' The If/ElseIf chain classifies a line by its leading record keyword. A
                        ' FILETYPE line that names SOLUTION ends the scan at once as a recognised
                        ' but unsupported format.
                        If strLine.StartsWith(GetRecordKeyword(RecordKeywords.TITLE)) Then
                            vValidTitle = True
                        ElseIf strLine.StartsWith(GetRecordKeyword(RecordKeywords.VARIABLES)) Then
                            vValidVariables = True
                        ElseIf strLine.StartsWith(GetRecordKeyword(RecordKeywords.FILETYPE)) Then
                            If strLine.Contains(GetFileTypeKeyword(FileTypeKeywords.SOLUTION)) Then
                                Return FILE_FORMAT.VALID_NOT_SUPPORTED
                            End If
                        ElseIf strLine.StartsWith(GetRecordKeyword(RecordKeywords.ZONE)) Then
                            vValidZone = True
                        End If

                        ' Once any ZONE line has been seen, every later line, including data rows,
                        ' is tested against the unsupported element types, zone types and packings
                        ' below. The first match returns VALID_NOT_SUPPORTED.
                        If vValidZone Then
                            ' Line-segment, polygon and polyhedral elements are refused by name.
                            ' For example, "ZONET="a",ET=POLYGON" contains "ET=POLYGON" and
                            ' returns VALID_NOT_SUPPORTED.
                            If strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.ET)) Then
                                If strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.ET) & "=" & GetElementTypeKeyword(Zoned.ELEMENT_TYPE.LINESEG)) _
                                        OrElse strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.ET) & "=" & GetElementTypeKeyword(Zoned.ELEMENT_TYPE.POLYGON)) _
                                        OrElse strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.ET) & "=" & GetElementTypeKeyword(Zoned.ELEMENT_TYPE.POLYHEDRAL)) Then
                                    Return FILE_FORMAT.VALID_NOT_SUPPORTED
                                End If
                            End If

                            ' ORDERED zones are refused along with the line, polygon and
                            ' polyhedral FE zone types.
                            If strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.ZONETYPE)) Then
                                If strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.ZONETYPE) & "=" & GetZoneTypeKeyword(ZoneTypeKeywords.FELINESEG)) _
                                                OrElse strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.ZONETYPE) & "=" & GetZoneTypeKeyword(ZoneTypeKeywords.FEPOLYGON)) _
                                                OrElse strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.ZONETYPE) & "=" & GetZoneTypeKeyword(ZoneTypeKeywords.FEPOLYHEDRAL)) _
                                                OrElse strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.ZONETYPE) & "=" & GetZoneTypeKeyword(ZoneTypeKeywords.ORDERED)) Then
                                    Return FILE_FORMAT.VALID_NOT_SUPPORTED
                                End If
                            End If

                            ' Block packing stores each variable for all nodes together, while
                            ' ImportOneLineDataBlock expects one node per line, so BLOCK and
                            ' FEBLOCK are refused under both DATAPACKING= and F=.
                            If strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.DATAPACKING)) Then
                                If strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.DATAPACKING) & "=" & GetDataPackingKeyword(DataPackingKeywords.BLOCK)) _
                                        OrElse strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.DATAPACKING) & "=" & GetDataPackingKeyword(DataPackingKeywords.FEBLOCK)) Then
                                    Return FILE_FORMAT.VALID_NOT_SUPPORTED
                                End If
                            End If
                            If strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.F)) Then
                                If strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.F) & "=" & GetDataPackingKeyword(DataPackingKeywords.BLOCK)) _
                                        OrElse strLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.F) & "=" & GetDataPackingKeyword(DataPackingKeywords.FEBLOCK)) Then
                                    Return FILE_FORMAT.VALID_NOT_SUPPORTED
                                End If
                            End If
                        End If
                    Next

                End If
            Catch ioExcept As IO.IOException
                Throw
            Catch ex As Exception
                Return FILE_FORMAT.CANNOT_DETERMINE
            Finally
                If frReader IsNot Nothing Then
                    frReader.Close()
                End If
            End Try

            ' Reached when the file does not exist, or when the line limit runs out before all
            ' three records are seen.
            Return FILE_FORMAT.INVALID
        End Function

        ''' <summary>
        ''' Starts True so that a freshly built or freshly read instance reports NeedsSaving until
        ''' MarkAsSaved is called. Header setters set it again only when a value actually changes.
        ''' </summary>
        Private _notSaved As Boolean = True
        ''' <summary>
        ''' Polled by the main Read loop between lines. When it is set, the partial results are
        ''' cleared and ImportComplete reports False.
        ''' </summary>
        Private _abort As Boolean = False

        ''' <summary>
        ''' The title and the units, offsets and stage end times below are overwritten by
        ''' ImportOneLineTitleBlock from tokens inside the TITLE text, and reset by each public Read
        ''' overload before parsing.
        ''' </summary>
        Private _title As String = ""
        Private _lengthUnit As String = ""
        Private _timeUnit As String = ""
        Private _fileDate As DateTime = Date.Now
        Private _offsetX As Double = 0
        Private _offsetY As Double = 0
        ''' <summary>
        ''' Kept sorted ascending and positive-only by ImportOneLineTitleBlock, which
        ''' StageFromEndTimes relies on when it scans for the first end time at or after a zone's
        ''' time.
        ''' </summary>
        Private _stageEndTimes As New List(Of Double)

        ''' <summary>
        ''' Names from the VARIABLES record followed by _numCustomVariables empty names. Every new
        ''' zone copies this list, so its count sets the width of each node row.
        ''' </summary>
        Private _variables As New List(Of String)
        ''' <summary>
        ''' The number of extra variable slots per node that are not present in the file's data
        ''' rows. ImportOneLineDataBlock leaves those slots at zero and subtracts them when it
        ''' checks row width.
        ''' </summary>
        Private _numCustomVariables As Integer
        ''' <summary>
        ''' The "Loaded" fields describe only zones whose data was kept by ProcessNewZone. The
        ''' "Available" fields below describe every zone header seen, even when its data was
        ''' skipped.
        ''' </summary>
        Private _loadedRegionLayers As New List(Of String)
        Private _loadedLayerCount As Integer = 0
        ''' <summary>
        ''' Values are indexes into the private list of distinct (time, stage) pairs. They are added
        ''' in the order the zones were loaded and are not sorted.
        ''' </summary>
        Private _loadedTimeAndStageIndexes As New List(Of Integer)
        Private _loadedDescriptions As New List(Of String)
        ''' <summary>
        ''' Kept zones in file order. Data rows are always written into the last entry, and
        ''' VARSHARELIST and CONNECTIVITYSHAREZONE refer to entries here by 1-based position.
        ''' </summary>
        Private _zones As New List(Of Zoned)

        Private _availableRegionLayers As New List(Of String)
        Private _availableLayerCount As Integer = 0
        Private _availableTimeAndStageIndexes As New List(Of Integer)
        Private _availableDescriptions As New List(Of String)
        ''' <summary>
        ''' Runs parallel to _availableTimeAndStageIndexes and _availableDescriptions, with one
        ''' entry each time a new (time, stage) pair is found.
        ''' </summary>
        Private _availableStages As New List(Of Integer)
        ''' <summary>
        ''' Rebuilt by ImportEnd from the per-variable minimums and maximums of the kept zones.
        ''' Offsets are not applied to it.
        ''' </summary>
        Private _boundingBox As New BoundingBox3d
        ''' <summary>
        ''' Derived by Validate from the bounding box proportions and never less than 1.
        ''' </summary>
        Private _defaultScaleZ As Integer = 1

        ''' <summary>
        ''' Marks where the time value starts inside a zone's T= title. For example, the title "Soil
        ''' TIME=5" gives FullTitle "Soil" and CurrentTime 5.
        ''' </summary>
        Private Const ZONE_TIME_STEP_SUBSECTION As String = "TIME="
        ''' <summary>
        ''' Matched against the upper-cased FullTitle. The text after the slash becomes the layer
        ''' name, and the number after the space becomes the layer number.
        ''' </summary>
        Private Const LAYER_NUMBER_SUBSECTION As String = "/LAYER "
        ''' <summary>
        ''' Title tokens are matched case-sensitively and with no space after the colon, because the
        ''' title is split on spaces before matching. For example, "lengthunit:m" sets LengthUnit to
        ''' "m".
        ''' </summary>
        Private Const LENGTH_UNIT As String = "lengthunit:"
        Private Const TIME_UNIT As String = "timeunit:"
        Private Const OFFSET_X As String = "offsetx:"
        Private Const OFFSET_Y As String = "offsety:"
        ''' <summary>
        ''' Takes a comma list with no spaces, such as "stageendtimes:10,20,30". Values that do not
        ''' parse or are not positive are dropped, and the rest are sorted.
        ''' </summary>
        Private Const STAGE_END_TIMES As String = "stageendtimes:"

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reserves numCustomVariables extra empty-named variable slots after the file's own
        ''' variables in every zone that this instance reads.
        ''' </summary>
        Public Sub New(numCustomVariables As Integer)
            _numCustomVariables = numCustomVariables
        End Sub

        ''' <summary>
        ''' Read checks this between lines. A handler of ImportProgress can set it to stop the
        ''' import, and Read resets it to False when it starts.
        ''' </summary>
        Public Property Abort As Boolean
            Get
                Return _abort
            End Get
            Set(value As Boolean)
                _abort = value
            End Set
        End Property

        ''' <summary>
        ''' This setter and the header setters below mark the instance as unsaved only when the new
        ''' value differs. The list setters further down mark it unsaved on every assignment.
        ''' </summary>
        Public Property Title As String
            Get
                Return _title
            End Get
            Set(value As String)
                If _title <> value Then
                    _title = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property LengthUnit As String
            Get
                Return _lengthUnit
            End Get
            Set(value As String)
                If _lengthUnit <> value Then
                    _lengthUnit = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property TimeUnit As String
            Get
                Return _timeUnit
            End Get
            Set(value As String)
                If _timeUnit <> value Then
                    _timeUnit = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property FileDate As Date
            Get
                Return _fileDate
            End Get
            Set(value As Date)
                If _fileDate <> value Then
                    _fileDate = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property OffsetX As Double
            Get
                Return _offsetX
            End Get
            Set(value As Double)
                If _offsetX <> value Then
                    _offsetX = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property OffsetY As Double
            Get
                Return _offsetY
            End Get
            Set(value As Double)
                If _offsetY <> value Then
                    _offsetY = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the live list, so callers that change it directly bypass the unsaved flag.
        ''' </summary>
        Public Property StageEndTimes As List(Of Double)
            Get
                Return _stageEndTimes
            End Get
            Set(value As List(Of Double))
                _stageEndTimes = value
                _notSaved = True
            End Set
        End Property


        Public Property Variables As List(Of String)
            Get
                Return _variables
            End Get
            Set(value As List(Of String))
                _variables = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' These read-only list properties expose the internal lists themselves. Each read clears
        ''' and refills them in place, so a reference kept by a caller follows the latest read.
        ''' </summary>
        Public ReadOnly Property LoadedRegionLayers As List(Of String)
            Get
                Return _loadedRegionLayers
            End Get
        End Property

        Public ReadOnly Property LoadedLayerCount As Integer
            Get
                Return _loadedLayerCount
            End Get
        End Property

        Public ReadOnly Property LoadedTimeAndStageIndexes As List(Of Integer)
            Get
                Return _loadedTimeAndStageIndexes
            End Get
        End Property
        ''' <summary>
        ''' Collects the sorted distinct stage numbers of kept zones whose time-and-stage index was
        ''' loaded. It scans every zone for every loaded index, so the cost grows with their
        ''' product.
        ''' </summary>
        Public ReadOnly Property LoadedDistinctStages As List(Of Integer)
            Get
                Dim distinct As New List(Of Integer)
                For i = 0 To _loadedTimeAndStageIndexes.Count - 1
                    For Each zn In _zones
                        If zn.TimeAndStageIndex = _loadedTimeAndStageIndexes(i) Then
                            Dim stage As Integer = zn.StageNumber
                            ' A negative BinarySearch result is the bitwise complement of the
                            ' insertion point. Xor with &HFFFFFFFF, which is -1 as an Integer,
                            ' restores that point. For example, searching [1, 3] for 2 returns -2,
                            ' -2 Xor -1 is 1, and inserting at 1 keeps the list sorted as [1, 2,
                            ' 3].
                            Dim distinctPlusId As Integer = distinct.BinarySearch(stage)
                            If distinctPlusId < 0 Then
                                distinctPlusId = distinctPlusId Xor &HFFFFFFFF
                                distinct.Insert(distinctPlusId, stage)
                            End If
                        End If
                    Next
                Next
                Return distinct
            End Get
        End Property
        ''' <summary>
        ''' Works like LoadedDistinctStages but collects CurrentTime values. Exact Double equality
        ''' decides whether two times count as distinct.
        ''' </summary>
        Public ReadOnly Property LoadedDistinctTimeSteps As List(Of Double)
            Get
                Dim distinct As New List(Of Double)
                For i = 0 To _loadedTimeAndStageIndexes.Count - 1
                    For Each zn In _zones
                        If zn.TimeAndStageIndex = _loadedTimeAndStageIndexes(i) Then
                            Dim stage As Double = zn.CurrentTime
                            Dim distinctPlusId As Integer = distinct.BinarySearch(stage)
                            If distinctPlusId < 0 Then
                                distinctPlusId = distinctPlusId Xor &HFFFFFFFF
                                distinct.Insert(distinctPlusId, stage)
                            End If
                        End If
                    Next
                Next
                Return distinct
            End Get
        End Property
        Public ReadOnly Property LoadedDescriptions As List(Of String)
            Get
                Return _loadedDescriptions
            End Get
        End Property

        Public ReadOnly Property Zones As List(Of Zoned)
            Get
                Return _zones
            End Get
        End Property
        ''' <summary>
        ''' Every region-layer name seen on a zone's T= parameter, including zones whose data was
        ''' skipped. It is filled by ImportOneLineZoneBlock, not by ProcessNewZone.
        ''' </summary>
        Public ReadOnly Property AvailableRegionLayers As List(Of String)
            Get
                Return _availableRegionLayers
            End Get
        End Property

        Public ReadOnly Property AvailableLayerCount As Integer
            Get
                Return _availableLayerCount
            End Get
        End Property

        Public ReadOnly Property AvailableTimeAndStageIndexes As List(Of Integer)
            Get
                Return _availableTimeAndStageIndexes
            End Get
        End Property

        ''' <summary>
        ''' Although it walks the available indexes, it can only find stages on zones that were
        ''' kept. Indexes whose zones were all skipped add nothing, even though AvailableStages
        ''' lists them.
        ''' </summary>
        Public ReadOnly Property AvailableDistinctStages As List(Of Integer)
            Get
                Dim distinct As New List(Of Integer)
                For i = 0 To _availableTimeAndStageIndexes.Count - 1
                    For Each zn In _zones
                        If zn.TimeAndStageIndex = _availableTimeAndStageIndexes(i) Then
                            Dim stage As Integer = zn.StageNumber
                            Dim distinctPlusId As Integer = distinct.BinarySearch(stage)
                            If distinctPlusId < 0 Then
                                distinctPlusId = distinctPlusId Xor &HFFFFFFFF
                                distinct.Insert(distinctPlusId, stage)
                            End If
                        End If
                    Next
                Next
                Return distinct
            End Get
        End Property
        Public ReadOnly Property AvailableDistinctTimeSteps As List(Of Double)
            Get
                Dim distinct As New List(Of Double)
                For i = 0 To _availableTimeAndStageIndexes.Count - 1
                    For Each zn In _zones
                        If zn.TimeAndStageIndex = _availableTimeAndStageIndexes(i) Then
                            Dim stage As Double = zn.CurrentTime
                            Dim distinctPlusId As Integer = distinct.BinarySearch(stage)
                            If distinctPlusId < 0 Then
                                distinctPlusId = distinctPlusId Xor &HFFFFFFFF
                                distinct.Insert(distinctPlusId, stage)
                            End If
                        End If
                    Next
                Next
                Return distinct
            End Get
        End Property

        Public ReadOnly Property AvailableDescriptions As List(Of String)
            Get
                Return _availableDescriptions
            End Get
        End Property

        Public ReadOnly Property AvailableStages As List(Of Integer)
            Get
                Return _availableStages
            End Get
        End Property

        ''' <summary>
        ''' Excluded from XML serialization, so a deserialized copy needs ImportEnd or MemberCopy to
        ''' restore it.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property BoundingBox As BoundingBox3d
            Get
                Return _boundingBox
            End Get
        End Property
        ''' <summary>
        ''' Set only by Validate, which Read calls after every import.
        ''' </summary>
        Public ReadOnly Property DefaultScaleZ As Integer
            Get
                Return _defaultScaleZ
            End Get
        End Property


        Public Overloads Function NeedsSaving() As Boolean
            Return _notSaved
        End Function

        ''' <summary>
        ''' Clears the unsaved flag. None of the shown methods calls it after a read, so a freshly
        ''' read instance still reports NeedsSaving.
        ''' </summary>
        Protected Overloads Sub MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Deep-copies another instance's header values and result lists, building new lists when
        ''' the target's lists are Nothing. Zones and the bounding box are rebuilt through their
        ''' copy constructors, so the two instances share no mutable state. Parse-state fields,
        ''' _numCustomVariables, Abort and the unsaved flag are not copied, and the argument must be
        ''' an ImportAcuMeshDATFile or DirectCast throws.
        ''' </summary>
        Protected Overloads Sub MemberCopy(obj As Object)
            Dim mobj As ImportAcuMeshDATFile = DirectCast(obj, ImportAcuMeshDATFile)

            _title = mobj._title
            _lengthUnit = mobj._lengthUnit
            _timeUnit = mobj._timeUnit
            _fileDate = mobj._fileDate
            _offsetX = mobj._offsetX
            _offsetY = mobj._offsetY
            ' Each list is cleared and refilled rather than replaced, so references callers took
            ' through the read-only properties stay valid and see the copied contents.
            If _stageEndTimes Is Nothing Then
                _stageEndTimes = New List(Of Double)
            Else
                _stageEndTimes.Clear()
            End If
            If mobj._stageEndTimes IsNot Nothing Then
                For Each time In mobj._stageEndTimes
                    _stageEndTimes.Add(time)
                Next
            End If

            If _variables Is Nothing Then
                _variables = New List(Of String)
            Else
                _variables.Clear()
            End If
            If mobj._variables IsNot Nothing Then
                For Each var As String In mobj._variables
                    _variables.Add(var)
                Next var
            End If
            If _loadedRegionLayers Is Nothing Then
                _loadedRegionLayers = New List(Of String)
            Else
                _loadedRegionLayers.Clear()
            End If
            If mobj._loadedRegionLayers IsNot Nothing Then
                For Each layer As String In mobj._loadedRegionLayers
                    _loadedRegionLayers.Add(layer)
                Next layer
            End If
            _loadedLayerCount = mobj._loadedLayerCount
            If _loadedTimeAndStageIndexes Is Nothing Then
                _loadedTimeAndStageIndexes = New List(Of Integer)
            Else
                _loadedTimeAndStageIndexes.Clear()
            End If
            If mobj._loadedTimeAndStageIndexes IsNot Nothing Then
                For Each index As Integer In mobj._loadedTimeAndStageIndexes
                    _loadedTimeAndStageIndexes.Add(index)
                Next index
            End If
            If _loadedDescriptions Is Nothing Then
                _loadedDescriptions = New List(Of String)
            Else
                _loadedDescriptions.Clear()
            End If
            If mobj._loadedDescriptions IsNot Nothing Then
                For Each desc As String In mobj._loadedDescriptions
                    _loadedDescriptions.Add(desc)
                Next desc
            End If
            If _zones Is Nothing Then
                _zones = New List(Of Zoned)
            Else
                _zones.Clear()
            End If
            If mobj._zones IsNot Nothing Then
                For Each zone As Zoned In mobj._zones
                    ' Each zone is cloned with the Zoned copy constructor, so later edits to
                    ' either instance's zones do not affect the other.
                    _zones.Add(New Zoned(zone))
                Next zone
            End If
            If _availableRegionLayers Is Nothing Then
                _availableRegionLayers = New List(Of String)
            Else
                _availableRegionLayers.Clear()
            End If
            If mobj._availableRegionLayers IsNot Nothing Then
                For Each layer As String In mobj._availableRegionLayers
                    _availableRegionLayers.Add(layer)
                Next layer
            End If
            _availableLayerCount = mobj._availableLayerCount
            If _availableTimeAndStageIndexes Is Nothing Then
                _availableTimeAndStageIndexes = New List(Of Integer)
            Else
                _availableTimeAndStageIndexes.Clear()
            End If
            If mobj._availableTimeAndStageIndexes IsNot Nothing Then
                For Each index As Integer In mobj._availableTimeAndStageIndexes
                    _availableTimeAndStageIndexes.Add(index)
                Next index
            End If
            If _availableDescriptions Is Nothing Then
                _availableDescriptions = New List(Of String)
            Else
                _availableDescriptions.Clear()
            End If
            If mobj._availableDescriptions IsNot Nothing Then
                For Each desc As String In mobj._availableDescriptions
                    _availableDescriptions.Add(desc)
                Next desc
            End If
            If _availableStages Is Nothing Then
                _availableStages = New List(Of Integer)
            Else
                _availableStages.Clear()
            End If
            If mobj._availableStages IsNot Nothing Then
                For Each stage As Integer In mobj._availableStages
                    _availableStages.Add(stage)
                Next stage
            End If

            _boundingBox = New BoundingBox3d(mobj._boundingBox)
            _defaultScaleZ = mobj._defaultScaleZ
        End Sub
        ''' <summary>
        ''' Sets DefaultScaleZ from the bounding box. The smaller horizontal extent is divided by
        ''' the vertical extent and scaled by 0.3, for example min(1000, 500) / 10 * 0.3 = 15. That
        ''' value is rounded by nicenum and then clamped to at least 1.
        ''' </summary>
        Public Sub Validate()
            With _boundingBox
                _defaultScaleZ = Math.Max(CInt(Algorithms.Miscellaneous.nicenum(Math.Min(.DeltaX, .DeltaY) / .DeltaZ * 0.3F, False)), 1)
            End With
        End Sub


        ''' <summary>
        ''' A quick pass that reads only TITLE and ZONE lines to fill descriptions and regionLayers,
        ''' without storing zones, and sets isTransisent when any zone has a time. It keeps a cache
        ''' file holding just those lines next to the source and reads the cache instead whenever
        ''' the cache is newer than the source.
        ''' </summary>
        Public Sub ReadOnlyTimeSteps(filename As String,
                                     descriptions As List(Of String),
                                     regionLayers As List(Of String),
                                     ByRef isTransisent As Boolean)
            Dim previousCulture As CultureInfo = Nothing
            ' ChangeExtension with Nothing strips the extension. For example, "C:\runs\model.dat"
            ' becomes "C:\runs\modelTimeStamps.dat".
            Dim timestampfile As String = IO.Path.ChangeExtension(filename, Nothing) & "TimeStamps" & IO.Path.GetExtension(filename)
            Dim frstamp As IO.StreamReader = Nothing
            Dim fwstamp As IO.StreamWriter = Nothing

            Try
                Dim tlist As New List(Of String)
                descriptions.Clear()
                regionLayers.Clear()
                isTransisent = False
                _stageEndTimes.Clear()
                ' A single Zoned object is reused for every zone line in this pass.
                ' ImportOneLineZoneBlock overwrites its fields, and only the values derived from
                ' it are kept.
                Me._zone = New Zoned
                ' The cache is trusted only when its write time is strictly later than the
                ' source's. Otherwise the source is read in full and the cache is rewritten after
                ' the loop.
                If IO.File.Exists(timestampfile) AndAlso IO.File.GetLastWriteTime(timestampfile) > IO.File.GetLastWriteTime(filename) Then
                    frstamp = New IO.StreamReader(timestampfile)
                Else
                    frstamp = New IO.StreamReader(filename)
                End If

                RaiseEvent ImportProgress(0)
                Dim FILE_SIZE As Long = frstamp.BaseStream.Length
                ' The current culture is cloned and given a fresh NumberFormatInfo, whose default
                ' uses '.' as the decimal separator. This makes Double.TryParse read file numbers
                ' the same way under any user locale. The original culture is restored in Finally.
                previousCulture = System.Globalization.CultureInfo.CurrentCulture
                Dim readCulture As CultureInfo = DirectCast(Thread.CurrentThread.CurrentCulture.Clone(), CultureInfo)
                readCulture.NumberFormat = New NumberFormatInfo
                Thread.CurrentThread.CurrentCulture = readCulture

                Dim dtNow As DateTime = Date.Now
                Dim lastFilePosition As Integer = 0

                ' Unlike Read, this loop does not check Abort, so it always runs to the end of the
                ' file.
                Do While frstamp.Peek > -1
                    ' Percent of the stream consumed. A progress event is raised when this changes
                    ' or when half a second has passed since the last event.
                    Dim filePosition As Integer = CInt(100 * frstamp.BaseStream.Position / FILE_SIZE)
                    If lastFilePosition <> filePosition OrElse Date.Now.Subtract(dtNow).TotalMilliseconds > 500 Then
                        dtNow = Date.Now
                        lastFilePosition = filePosition
                        RaiseEvent ImportProgress(lastFilePosition)
                    End If

                    Dim sOneLine As String = Trim(frstamp.ReadLine)

                    ' A TITLE line runs the full title parser, so stage end times given in the
                    ' title apply to every zone line after it. Only these matched lines are
                    ' written to the cache.
                    If IsTitleLine(sOneLine) Then
                        tlist.Add(sOneLine)
                        ImportOneLineTitleBlock(sOneLine)
                    ElseIf IsZoneLine(sOneLine) Then
                        tlist.Add(sOneLine)
                        ' The ZONE keyword is cut off before the parameters are parsed, leaving
                        ' text such as "T="Soil TIME=5", N=8".
                        ImportOneLineZoneBlock(Trim(sOneLine.Substring(GetRecordKeyword(RecordKeywords.ZONE).Length)))
                        ' Zones without a time are treated as time 0, which StageFromEndTimes and
                        ' FriendlyDescriptionFromTimeAndStage map to stage 0 and an initial or
                        ' steady-state label.
                        If Me._zone.HasTimeIndex Then
                            isTransisent = True
                        Else
                            Me._zone.CurrentTime = 0
                        End If
                        ' When the title gives no stage end times, every zone in this pass is
                        ' stage 1. The full Read instead counts stages per region layer in
                        ' ProcessNewZone, so the two can disagree.
                        If Me._stageEndTimes.Count > 0 Then
                            Me._zone.StageNumber = StageFromEndTimes(Me._zone.CurrentTime, Me._stageEndTimes)
                        Else
                            Me._zone.StageNumber = 1
                        End If
                        ' Only the first description can become "Initial Conditions". Any later
                        ' zone at time 0 and stage 1 is labelled "Steady State (Stage 1)" instead.
                        Dim initialConditionsAlreadyPresent As Boolean = descriptions.Count > 0
                        Me._zone.FriendlyDescription = FriendlyDescriptionFromTimeAndStage(initialConditionsAlreadyPresent, Me._zone.CurrentTime, Me._zone.StageNumber)
                        If Not descriptions.Contains(Me._zone.FriendlyDescription) Then
                            descriptions.Add(Me._zone.FriendlyDescription)
                        End If
                        If Not regionLayers.Contains(Me._zone.RegionLayerName) Then
                            regionLayers.Add(Me._zone.RegionLayerName)
                        End If
                    End If

                Loop
                frstamp.Close()
                frstamp = Nothing
                ' The cache is rewritten only when it was not already newer than the source, so a
                ' pass that read the cache leaves it untouched. The lines are kept in file order.
                If (Not IO.File.Exists(timestampfile)) OrElse IO.File.GetLastWriteTime(timestampfile) <= IO.File.GetLastWriteTime(filename) Then
                    If IO.File.Exists(timestampfile) Then IO.File.Delete(timestampfile)
                    fwstamp = New IO.StreamWriter(timestampfile)
                    For Each sline As String In tlist
                        fwstamp.WriteLine(sline)
                    Next sline
                    fwstamp.Close()
                    fwstamp = Nothing
                End If
            Finally
                If frstamp IsNot Nothing Then
                    frstamp.Close()
                End If
                If fwstamp IsNot Nothing Then
                    fwstamp.Close()
                End If
                If previousCulture IsNot Nothing Then
                    Thread.CurrentThread.CurrentCulture = previousCulture
                End If
                RaiseEvent ImportComplete(True)
            End Try
        End Sub

        ''' <summary>
        ''' Maps a time to a 1-based stage by finding the first end time at or after it, and it
        ''' expects stageEndTimes sorted ascending. With end times [10, 20], a time of 5 or 10 gives
        ''' stage 1, 15 gives stage 2, 25 gives stage 3, and any time of 0 or below gives stage 0.
        ''' </summary>
        Private Shared Function StageFromEndTimes(curtime As Double, stageEndTimes As List(Of Double)) As Integer
            If curtime <= 0 Then
                Return 0
            ElseIf stageEndTimes.Count = 0 Then
                Return 1
            Else
                ' Each end time belongs to the stage it closes, because the comparison is
                ' less-than-or-equal.
                For i = 0 To stageEndTimes.Count - 1
                    If curtime <= stageEndTimes(i) Then
                        Return i + 1
                    End If
                Next
                ' Times past the last end time form one extra trailing stage.
                Return stageEndTimes.Count + 1
            End If
        End Function
        ''' <summary>
        ''' Builds the label shown for a (time, stage) pair. For example, (0, 0) gives "Initial
        ''' Conditions" when nothing is yet present, (0, 1) gives "Steady State (Stage 1)" once
        ''' something is present, and (12.5, 2) gives "T=12.5 (Stage 2)". The time is formatted with
        ''' the current culture.
        ''' </summary>
        Private Shared Function FriendlyDescriptionFromTimeAndStage(initialConditionsAlreadyPresent As Boolean, curtime As Double, stage As Integer) As String
            ' At time 0, stages 0 and 1 give "Initial Conditions" only for the first occurrence.
            ' Later occurrences, and any stage above 1, are labelled as steady state.
            If curtime = 0 AndAlso stage <= 1 Then
                Return If(initialConditionsAlreadyPresent, "Steady State (Stage " & stage & ")", "Initial Conditions")
            ElseIf curtime = 0 Then
                Return "Steady State" & " (Stage " & stage & ")"
            End If
            Return "T=" & curtime & " (Stage " & stage & ")"
        End Function

        ''' <summary>
        ''' Reads from an in-memory stream with the title "MemoryStream" unless the data holds its
        ''' own TITLE record. Closing the StreamReader at the end of the private Read also closes
        ''' the caller's MemoryStream.
        ''' </summary>
        Public Overloads Sub Read(data As IO.MemoryStream, Optional selectedTimeAndStageIndexes As List(Of Integer) = Nothing, Optional selectedRegionLayers As List(Of String) = Nothing)
            _title = "MemoryStream"
            _lengthUnit = ""
            _timeUnit = ""
            _offsetX = 0
            _offsetY = 0
            _stageEndTimes.Clear()
            Read(New IO.StreamReader(data), DateTime.Now, selectedTimeAndStageIndexes, selectedRegionLayers)
        End Sub
        ''' <summary>
        ''' Uses the file name without extension as the default title. A TITLE record in the file
        ''' replaces it, along with any units, offsets and stage end times given there.
        ''' </summary>
        Public Overloads Sub Read(filename As String, Optional selectedTimeAndStageIndexes As List(Of Integer) = Nothing, Optional selectedRegionLayers As List(Of String) = Nothing)
            _title = IO.Path.GetFileNameWithoutExtension(filename)
            _lengthUnit = ""
            _timeUnit = ""
            _offsetX = 0
            _offsetY = 0
            _stageEndTimes.Clear()
            Read(New IO.StreamReader(filename), IO.File.GetLastWriteTime(filename), selectedTimeAndStageIndexes, selectedRegionLayers)
        End Sub
        ''' <summary>
        ''' Drives a full import. The selection is stored, the culture is switched for number
        ''' parsing, parse state is reset, and each line is fed to ImportOneLine until the end of
        ''' the stream, an abort, or the selection being complete. The bounding box and default
        ''' vertical scale are then rebuilt from the kept zones.
        ''' </summary>
        Private Overloads Sub Read(sr As IO.StreamReader, fileDate As Date, selectedTimeAndStageIndexes As List(Of Integer), selectedRegionLayers As List(Of String))
            Dim previousCulture As CultureInfo = Nothing
            Try
                _selectedTimeAndStageIndexes = selectedTimeAndStageIndexes
                ' This sorts the caller's list in place. ProcessNewZone needs it ascending because
                ' it treats the last entry as the largest selected index.
                If _selectedTimeAndStageIndexes IsNot Nothing Then _selectedTimeAndStageIndexes.Sort()

                _selectedRegionLayers = selectedRegionLayers
                Abort = False

                RaiseEvent ImportProgress(0)
                Dim FILE_SIZE As Long = sr.BaseStream.Length
                previousCulture = System.Globalization.CultureInfo.CurrentCulture
                Dim readCulture As CultureInfo = DirectCast(Thread.CurrentThread.CurrentCulture.Clone(), CultureInfo)
                readCulture.NumberFormat = New NumberFormatInfo
                Thread.CurrentThread.CurrentCulture = readCulture

                ImportBegin()

                Dim dtNow As DateTime = Date.Now
                Dim lastFilePosition As Integer = 0

                ' The reader stops early either through Abort or through _selectionComplete, which
                ' ProcessNewZone sets once every selected time-and-stage index has been passed.
                Do While Not Abort AndAlso Not sr.EndOfStream
                    Dim filePosition As Integer = CInt(100 * sr.BaseStream.Position / FILE_SIZE)
                    If lastFilePosition <> filePosition OrElse Date.Now.Subtract(dtNow).TotalMilliseconds > 500 Then
                        dtNow = Date.Now
                        lastFilePosition = filePosition
                        RaiseEvent ImportProgress(lastFilePosition)
                    End If

                    ImportOneLine(sr.ReadLine)
                    If _selectionComplete Then Exit Do
                Loop

                ' The bounding box is computed from whatever zones were kept before stopping. On
                ' abort, ImportBegin then throws those zones and all the lists away, leaving an
                ' empty result.
                ImportEnd()
                If Abort Then ImportBegin()
                ' Validate runs even after an abort, so it works on the bounding box built from
                ' the partial data.
                Validate()
            Finally
                If sr IsNot Nothing Then
                    sr.Close()
                End If
                If previousCulture IsNot Nothing Then
                    Thread.CurrentThread.CurrentCulture = previousCulture
                End If
                ' Reports success as "not aborted". An exception leaves the read through this
                ' Finally with ImportComplete still raised with True, unless Abort was set.
                RaiseEvent ImportComplete(Not Abort)
            End Try
        End Sub
        ''' <summary>
        ''' These tests are case-sensitive prefix checks on the trimmed line, so lowercase record
        ''' keywords are not recognised.
        ''' </summary>
        Public Shared Function IsVariablesLine(line As String) As Boolean
            Return line.StartsWith(GetRecordKeyword(RecordKeywords.VARIABLES))
        End Function
        Public Shared Function IsTitleLine(line As String) As Boolean
            Return line.StartsWith(GetRecordKeyword(RecordKeywords.TITLE))
        End Function
        Public Shared Function IsZoneLine(line As String) As Boolean
            Return line.StartsWith(GetRecordKeyword(RecordKeywords.ZONE))
        End Function
        ''' <summary>
        ''' Extracts the names written between double quotes after the first '='. For example,
        ''' VARIABLES = "X" "Y" "Z" gives X, Y and Z. Unquoted names produce an empty list, and
        ''' backslashes are removed from each name.
        ''' </summary>
        Public Shared Function ParseVariablesLine(line As String) As List(Of String)
            Dim variableNames As New List(Of String)
            Dim determinant As String
            Dim fi As Integer
            Dim si As Integer

            ' With no '=' present, IndexOf returns -1 and the whole line is searched.
            fi = line.IndexOf("=")
            determinant = Trim(line.Substring(fi + 1))
            fi = determinant.IndexOf("""")
            si = determinant.IndexOf("""", fi + 1)
            ' A quote preceded by a backslash does not close the first name; the search moves on
            ' to the next quote.
            While (si <> -1)
                If determinant(si - 1) <> "\" Then Exit While
                si = determinant.IndexOf("""", si + 1)
            End While
            ' Each pass keeps the text between one pair of quotes, then drops everything up to the
            ' closing quote, so text outside the quotes is ignored.
            While fi <> -1 AndAlso si <> -1
                Dim variable As String = determinant.Substring(fi + 1, si - fi - 1)
                variableNames.Add(variable.Replace("\", ""))
                determinant = determinant.Substring(si + 1)
                fi = determinant.IndexOf("""")
                si = determinant.IndexOf("""", fi + 1)
            End While
            Return variableNames
        End Function

        ''' <summary>
        ''' The state of ImportOneLine. HEADER accepts records, and DATA treats numeric lines as
        ''' rows of the last kept zone.
        ''' </summary>
        Private _fileState As FileState = FileState.HEADER
        ''' <summary>
        ''' Nothing or empty means every time-and-stage index is loaded. Otherwise it is sorted
        ''' ascending by Read.
        ''' </summary>
        Private _selectedTimeAndStageIndexes As List(Of Integer) = Nothing
        ''' <summary>
        ''' Nothing or empty means every region layer is loaded. Entries may match either a zone's
        ''' RegionLayerName or its FullTitle.
        ''' </summary>
        Private _selectedRegionLayers As List(Of String) = Nothing
        ''' <summary>
        ''' Set by ProcessNewZone to make Read stop before the end of the file.
        ''' </summary>
        Private _selectionComplete As Boolean = False

        ''' <summary>
        ''' The zone whose header is being parsed. It is handed to _zones when kept, and set to
        ''' Nothing afterwards.
        ''' </summary>
        Private _zone As Zoned = Nothing
        ''' <summary>
        ''' Counts parsed from the N/NODES and E/ELEMENTS parameters of the current zone line. They
        ''' size the zone through Capacity before its rows arrive.
        ''' </summary>
        Private _nodeCount As Integer = 0
        Private _elementCount As Integer = 0
        ''' <summary>
        ''' The distinct (time, stage) pairs in order of first appearance. A pair's position in this
        ''' list is the time-and-stage index used for selection and stored on each zone.
        ''' </summary>
        Private _currentTimeAndStages As List(Of (time As Double, stage As Integer)) = New List(Of (time As Double, stage As Integer))
        ''' <summary>
        ''' The latest (time, stage) pair for each region layer, used by ProcessNewZone to derive
        ''' the next pair when the same region layer appears again.
        ''' </summary>
        Private _currentRegionLayersTimeAndStages As Dictionary(Of String, (time As Double, stage As Integer)) = New Dictionary(Of String, (time As Double, stage As Integer))
        ''' <summary>
        ''' 1-based variable numbers whose values are copied from another zone rather than read from
        ''' the data rows.
        ''' </summary>
        Private _varShareList As List(Of Integer) = New List(Of Integer)
        ''' <summary>
        ''' 1-based position in _zones of the zone that shared variables are copied from. It is -1
        ''' when nothing is shared.
        ''' </summary>
        Private _varShareListZone As Integer = 0
        ''' <summary>
        ''' 1-based position in _zones of the zone that the current zone shares connectivity with.
        ''' It is -1 when nothing is shared.
        ''' </summary>
        Private _connectivityShareZone As Integer = 0
        ''' <summary>
        ''' The number of node rows and element rows already stored in the last kept zone. They are
        ''' compared with its NodeCount and ElementCount to know when its data ends.
        ''' </summary>
        Private _nodeEntry As Integer = 0
        Private _elementEntry As Integer = 0


        ''' <summary>
        ''' ZONE is never assigned by the methods shown here; the reader moves only between HEADER
        ''' and DATA.
        ''' </summary>
        Private Enum FileState
            HEADER
            ZONE
            DATA
        End Enum
        ''' <summary>
        ''' Clears every result list and parse field before a read. Read also calls it after an
        ''' abort to throw away partial results.
        ''' </summary>
        Private Sub ImportBegin()
            _fileState = FileState.HEADER
            _loadedRegionLayers.Clear()
            _loadedLayerCount = 0
            _loadedTimeAndStageIndexes.Clear()
            _loadedDescriptions.Clear()
            _currentTimeAndStages.Clear()
            _currentRegionLayersTimeAndStages.Clear()
            _availableRegionLayers.Clear()
            _availableLayerCount = 0
            _availableTimeAndStageIndexes.Clear()
            _availableDescriptions.Clear()
            _availableStages.Clear()
            _selectionComplete = False

            _zone = Nothing
            _nodeCount = 0
            _zones.Clear()
            _elementCount = 0
            _varShareList.Clear()
            ' -1 means no sharing. CONNECTIVITYSHAREZONE is also reset for each zone line. The
            ' VARSHARELIST zone is reset only here, so it stays in effect for later zones until
            ' another zone line sets it again.
            _varShareListZone = -1
            _connectivityShareZone = -1
            _nodeEntry = 0
            _elementEntry = 0

        End Sub
        ''' <summary>
        ''' Handles one raw line according to the current state. In HEADER it recognises TITLE,
        ''' VARIABLES and ZONE. In DATA it stores numeric rows into the last kept zone and falls
        ''' back to header handling at the first non-numeric line. Blank lines and '#' comment lines
        ''' produce no data.
        ''' </summary>
        Private Sub ImportOneLine(strOneLine As String)
            strOneLine = Trim(strOneLine)

            ' Only lines whose first character after trimming is '#' are comments; a '#' later in
            ' a line is kept.
            If Not String.IsNullOrEmpty(strOneLine) AndAlso strOneLine(0) = "#"c Then Return

            ' In HEADER, any line that is not a recognised record is ignored. This is how the data
            ' rows of a skipped zone are passed over without being stored.
            Select Case _fileState
                Case FileState.HEADER
                    If IsTitleLine(strOneLine) Then
                        ImportOneLineTitleBlock(strOneLine)
                    ElseIf IsVariablesLine(strOneLine) Then
                        ImportOneLineVariablesBlock(strOneLine)
                    ElseIf IsZoneLine(strOneLine) Then
                        ' Each zone starts with a fresh Zoned object and fresh counts.
                        ' Connectivity sharing is cleared for every zone, but the variable-sharing
                        ' zone set by an earlier zone line stays in effect.
                        _zone = New Zoned
                        _nodeCount = 0
                        _elementCount = 0
                        _connectivityShareZone = -1
                        ' Minimums start at Double.MaxValue and maximums at Double.MinValue, so
                        ' the first value read for a variable replaces both.
                        _zone.Variables.Clear()
                        _zone.VariableMinimums.Clear()
                        _zone.VariableMaximums.Clear()
                        For Each var As String In _variables
                            _zone.Variables.Add(var)
                            _zone.VariableMinimums.Add(Double.MaxValue)
                            _zone.VariableMaximums.Add(Double.MinValue)
                        Next var
                        ' This must run before the zone line is parsed, because the T= handling in
                        ' ImportOneLineZoneBlock splits region and layer names only for
                        ' three-dimensional zones.
                        _zone.FindSystemType()
                        strOneLine = Trim(strOneLine.Substring(GetRecordKeyword(RecordKeywords.ZONE).Length))
                        ImportOneLineZoneBlock(strOneLine)
                        ' ProcessNewZone decides whether this zone's data is kept and, if so,
                        ' switches the state to DATA.
                        ProcessNewZone()
                    End If
                Case Else
                    ' SOLUTIONTIME lines inside a zone's data are skipped without leaving DATA.
                    If strOneLine.Length > 0 AndAlso strOneLine(0) = "S"c AndAlso strOneLine.StartsWith("SOLUTIONTIME") Then
                        'Solution time lines carry no node or element data
                    ElseIf strOneLine.Length = 0 OrElse
                    (Not Char.IsDigit(strOneLine(0)) AndAlso strOneLine(0) <> "-"c) Then
                        ' A blank line or any line that starts with something other than a digit
                        ' or '-' ends the data section and is re-handled as a header line. This
                        ' lets a ZONE line directly after data open the next zone. A row starting
                        ' with '.' or '+' is treated the same way.
                        _fileState = FileState.HEADER
                        ' This recursive call runs at most one level deep, since the state is now
                        ' HEADER.
                        ImportOneLine(strOneLine)
                    Else
                        ' _zones always ends with the zone that DATA refers to, because
                        ' ProcessNewZone adds a zone before switching to DATA.
                        ImportOneLineDataBlock(strOneLine)
                        Dim lastZone As Zoned = _zones(_zones.Count - 1)
                        ' Once every node row and element row has been stored, the next line is
                        ' read as a header even if it starts with a digit.
                        If _nodeEntry = lastZone.NodeCount AndAlso _elementEntry = lastZone.ElementCount Then
                            _fileState = FileState.HEADER
                        End If
                        ' A zone that shares connectivity lists no element rows of its own. Once
                        ' its node rows are done, CopyAllNodeData is called with the zone named by
                        ' CONNECTIVITYSHAREZONE (1-based) and header parsing resumes.
                        If _nodeEntry = lastZone.NodeCount AndAlso _elementEntry = 0 AndAlso _connectivityShareZone <> -1 Then
                            lastZone.CopyAllNodeData(_zones(_connectivityShareZone - 1))
                            _fileState = FileState.HEADER
                        End If
                    End If
            End Select

        End Sub
        ''' <summary>
        ''' Gives the newly parsed zone its (time, stage) pair and time-and-stage index and records
        ''' any newly found pair in the available lists. It then keeps the zone, setting state DATA,
        ''' or skips it, setting state HEADER and possibly marking the selection complete.
        ''' </summary>
        Private Sub ProcessNewZone()
            ' This tests whether this region layer has appeared before in the file, whatever its
            ' time. It also serves as the flag telling FriendlyDescriptionFromTimeAndStage whether
            ' initial conditions were already seen.
            Dim zoneAlreadyLoadedForThisTimeAndStage As Boolean = _currentRegionLayersTimeAndStages.ContainsKey(_zone.RegionLayerName)
            ' Without stage end times, stages are counted per region layer. For layer "A" with
            ' three untimed zones, the pairs are (0, 0), (0, 1) and (0, 2), labelled "Initial
            ' Conditions", "Steady State (Stage 1)" and "Steady State (Stage 2)".
            If _stageEndTimes.Count = 0 Then
                ' A repeat of a layer without a time advances the stage and keeps the time. A
                ' repeat with a positive time takes that time and at least stage 1.
                If zoneAlreadyLoadedForThisTimeAndStage Then
                    If Not _zone.HasTimeIndex Then
                        _currentRegionLayersTimeAndStages(_zone.RegionLayerName) = (_currentRegionLayersTimeAndStages(_zone.RegionLayerName).time, _currentRegionLayersTimeAndStages(_zone.RegionLayerName).stage + 1)
                    ElseIf _zone.CurrentTime > 0 Then
                        _currentRegionLayersTimeAndStages(_zone.RegionLayerName) = (_zone.CurrentTime, Math.Max(1, _currentRegionLayersTimeAndStages(_zone.RegionLayerName).stage))
                    Else
                        ' A repeated region layer that carries a time must have a time above zero.
                        Throw New IO.InvalidDataException("Time cannot stay at zero, it has to increase with each ZONE entry.")
                    End If
                Else
                    ' The first zone of a region layer starts at stage 0. Its time is the zone's
                    ' time when present, otherwise 0.
                    If Not _zone.HasTimeIndex Then
                        _currentRegionLayersTimeAndStages.Add(_zone.RegionLayerName, (0, 0))
                    Else
                        _currentRegionLayersTimeAndStages.Add(_zone.RegionLayerName, (_zone.CurrentTime, 0))
                    End If
                End If
            Else
                ' With stage end times, the stage of any timed zone comes from StageFromEndTimes.
                ' For end times [10, 20], a repeated layer at time 15 gets (15, 2). Untimed
                ' repeats still advance the stage by one.
                If zoneAlreadyLoadedForThisTimeAndStage Then
                    If Not _zone.HasTimeIndex Then
                        _currentRegionLayersTimeAndStages(_zone.RegionLayerName) = (_currentRegionLayersTimeAndStages(_zone.RegionLayerName).time, _currentRegionLayersTimeAndStages(_zone.RegionLayerName).stage + 1)
                    Else
                        _currentRegionLayersTimeAndStages(_zone.RegionLayerName) = (_zone.CurrentTime, StageFromEndTimes(_zone.CurrentTime, _stageEndTimes))
                    End If
                Else
                    If Not _zone.HasTimeIndex Then
                        _currentRegionLayersTimeAndStages.Add(_zone.RegionLayerName, (0, 0))
                    Else
                        _currentRegionLayersTimeAndStages.Add(_zone.RegionLayerName, (_zone.CurrentTime, StageFromEndTimes(_zone.CurrentTime, _stageEndTimes)))
                    End If
                End If
            End If
            ' The description and stage are both taken from the pair just stored for this region
            ' layer, so every zone sharing that pair shows the same label.
            _zone.FriendlyDescription = FriendlyDescriptionFromTimeAndStage(zoneAlreadyLoadedForThisTimeAndStage, _currentRegionLayersTimeAndStages(_zone.RegionLayerName).time, _currentRegionLayersTimeAndStages(_zone.RegionLayerName).stage)
            _zone.StageNumber = _currentRegionLayersTimeAndStages(_zone.RegionLayerName).stage
            ' Tuples compare by value, so equal (time, stage) pairs from different region layers
            ' share one index. The available lists grow only when a new pair appears.
            If Not _currentTimeAndStages.Contains(_currentRegionLayersTimeAndStages(_zone.RegionLayerName)) Then
                _currentTimeAndStages.Add(_currentRegionLayersTimeAndStages(_zone.RegionLayerName))
                _availableTimeAndStageIndexes.Add(_currentTimeAndStages.Count - 1)
                _availableDescriptions.Add(_zone.FriendlyDescription)
                _availableStages.Add(_zone.StageNumber)
            End If
            Dim timeAndStageIndex As Integer = _currentTimeAndStages.IndexOf(_currentRegionLayersTimeAndStages(_zone.RegionLayerName))

            ' Only timed zones are checked for duplicates. A zone with the same FullTitle and the
            ' exact same time as one already kept is skipped, and untimed zones are never treated
            ' as duplicates.
            Dim zoneIsDuplicate As Boolean = False
            If _zone.HasTimeIndex Then
                For Each zn As Zoned In _zones
                    If _zone.FullTitle = zn.FullTitle AndAlso _zone.CurrentTime = zn.CurrentTime Then
                        zoneIsDuplicate = True
                        Exit For
                    End If
                Next
            End If

            ' A zone is kept when its index is selected, or no index is selected, and it is not a
            ' duplicate, and its region layer or full title is selected, or no region filter is
            ' given.
            If (_selectedTimeAndStageIndexes Is Nothing) OrElse (_selectedTimeAndStageIndexes.Count = 0) OrElse _selectedTimeAndStageIndexes.Contains(timeAndStageIndex) Then
                If Not zoneIsDuplicate Then
                    If (_selectedRegionLayers Is Nothing) OrElse _selectedRegionLayers.Count = 0 OrElse _selectedRegionLayers.Contains(_zone.RegionLayerName) OrElse _selectedRegionLayers.Contains(_zone.FullTitle) Then
                        _fileState = FileState.DATA
                        ' Storage is sized from the counts on the zone line before any data row
                        ' arrives, and ImportOneLineDataBlock writes by position into that
                        ' storage.
                        _zone.Capacity(_nodeCount, _elementCount)
                        If _zone.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                            ' Unlike the keep test above, this check and the one for
                            ' _loadedRegionLayers treat only Nothing as "all layers", not an empty
                            ' list.
                            If (_selectedRegionLayers Is Nothing) OrElse _selectedRegionLayers.Contains(_zone.RegionLayerName) OrElse _selectedRegionLayers.Contains(_zone.FullTitle) Then
                                _loadedLayerCount = Math.Max(_loadedLayerCount, _zone.LayerNumber)
                            End If
                        End If
                        If Not _loadedRegionLayers.Contains(_zone.RegionLayerName) Then
                            If (_selectedRegionLayers Is Nothing) OrElse _selectedRegionLayers.Contains(_zone.RegionLayerName) OrElse _selectedRegionLayers.Contains(_zone.FullTitle) Then
                                _loadedRegionLayers.Add(_zone.RegionLayerName)
                            End If
                        End If
                        ' Loaded indexes and descriptions are added once, in the order their first
                        ' kept zone appears.
                        If Not _loadedTimeAndStageIndexes.Contains(timeAndStageIndex) Then
                            _loadedTimeAndStageIndexes.Add(timeAndStageIndex)
                            _loadedDescriptions.Add(_zone.FriendlyDescription)
                        End If
                        _zone.TimeAndStageIndex = timeAndStageIndex

                        ' From here on, the row counters refer to this zone, which the data-row
                        ' code finds as the last entry of _zones.
                        _zones.Add(_zone)
                        _zone = Nothing
                        _nodeCount = 0
                        _elementCount = 0

                        _nodeEntry = 0
                        _elementEntry = 0

                        Exit Sub
                    End If
                End If
            End If

            ' A skipped zone leaves the reader in HEADER, so its data rows fall through
            ' ImportOneLine without matching any record.
            _fileState = FileState.HEADER
            ' Once the number of distinct pairs exceeds the largest selected index, every selected
            ' index has appeared. For example, with the selection [0, 2] the import stops at the
            ' first skipped zone after the third pair has been found.
            If _selectedTimeAndStageIndexes IsNot Nothing AndAlso _selectedTimeAndStageIndexes.Count > 0 AndAlso _currentTimeAndStages.Count > _selectedTimeAndStageIndexes(_selectedTimeAndStageIndexes.Count - 1) Then
                _selectionComplete = True
            End If

        End Sub
        ''' <summary>
        ''' Sets the title and re-derives the length unit, time unit, offsets and stage end times
        ''' from space-separated tokens inside it. The tokens stay part of the title text. All of
        ''' these values are reset first, so a token missing from a later TITLE line clears the
        ''' earlier value.
        ''' </summary>
        Private Sub ImportOneLineTitleBlock(strOneLine As String)
            _title = ""
            ' The title is taken from between the first and last double quote, so inner quotes are
            ' kept. With no quotes, it is the text after "TITLE" with one leading '=' removed.
            Dim i As Integer = strOneLine.IndexOf("""")
            Dim j As Integer = strOneLine.LastIndexOf("""")

            If i <> -1 AndAlso j <> -1 Then
                _title = strOneLine.Substring(i + 1, j - i - 1)
            Else
                _title = strOneLine.Substring(GetRecordKeyword(RecordKeywords.TITLE).Length)
                _title = Trim(_title)
                If _title.StartsWith("=") Then
                    _title = _title.Substring(1)
                End If
            End If
            ' Backslashes are removed, so escaped quotes inside the title become plain quotes.
            _title = Trim(_title).Replace("\", "")

            _lengthUnit = ""
            _timeUnit = ""
            _offsetX = 0
            _offsetY = 0
            _stageEndTimes.Clear()
            ' For example, "Run1 lengthunit:m offsetx:100.5 stageendtimes:20,10" sets LengthUnit
            ' to "m", OffsetX to 100.5 and the stage end times to [10, 20].
            For Each determinant As String In _title.Split(" "c)
                If determinant.StartsWith(LENGTH_UNIT) Then
                    _lengthUnit = Trim(determinant.Substring(LENGTH_UNIT.Length))
                ElseIf determinant.StartsWith(TIME_UNIT) Then
                    _timeUnit = Trim(determinant.Substring(TIME_UNIT.Length))
                ElseIf determinant.StartsWith(OFFSET_X) Then
                    ' On a parse failure TryParse sets the target to 0, so a malformed offset
                    ' token reads as zero offset.
                    Double.TryParse(determinant.Substring(OFFSET_X.Length), _offsetX)
                ElseIf determinant.StartsWith(OFFSET_Y) Then
                    Double.TryParse(determinant.Substring(OFFSET_Y.Length), _offsetY)
                ElseIf determinant.StartsWith(STAGE_END_TIMES) Then
                    Dim sEndTimes = Trim(determinant.Substring(STAGE_END_TIMES.Length))
                    If Not String.IsNullOrEmpty(sEndTimes) Then
                        _stageEndTimes.Clear()
                        For Each strngTime As String In sEndTimes.Split(","c)
                            Dim time As Double = 0
                            If Double.TryParse(strngTime, time) AndAlso time > 0 Then
                                _stageEndTimes.Add(time)
                            End If
                        Next
                        ' Sorted so that StageFromEndTimes can return the first end time at or
                        ' after a zone's time.
                        _stageEndTimes.Sort()
                    End If
                End If
            Next

        End Sub
        ''' <summary>
        ''' Replaces the variable list with the quoted names from the VARIABLES line, plus one empty
        ''' name for each custom variable slot. Zones created afterwards copy this list, so
        ''' VARIABLES must come before any ZONE line.
        ''' </summary>
        Private Sub ImportOneLineVariablesBlock(strOneLine As String)
            _variables.Clear()
            _variables.AddRange(ParseVariablesLine(strOneLine))
            For i = 0 To _numCustomVariables - 1
                _variables.Add("")
            Next
        End Sub
        ''' <summary>
        ''' Parses the text after "ZONE": an optional leading zone number and comma, then
        ''' parameter=value pairs separated by commas or spaces. Values may be quoted, in
        ''' parentheses, or bare. Node and element counts go to the count fields and sharing
        ''' settings to the sharing fields; the title, element type and layer go onto _zone.
        ''' </summary>
        Private Sub ImportOneLineZoneBlock(strOneLine As String)
            ' Empty text skips both the zone-number parsing and the parameter loop, leaving the
            ' zone with no title or counts set.
            Dim exitLoop As Boolean = strOneLine.Length = 0
            Dim zoneNumber As Integer = Integer.MinValue
            If Not exitLoop Then
                ' Leading digits build the zone number in base ten. For example, "12, T=..." gives
                ' 12, which is later prefixed to the title as "Zone 12 ".
                While Char.IsDigit(strOneLine(0))
                    If zoneNumber = Integer.MinValue Then zoneNumber = 0
                    zoneNumber = zoneNumber * FORMAT_LINE_LIMIT + (Asc(strOneLine(0)) - 48)
                    strOneLine = strOneLine.Remove(0, 1)
                End While
                If strOneLine(0) = ","c Then strOneLine = strOneLine.Remove(0, 1)
                strOneLine = Trim(strOneLine)
            End If
            ' Each pass takes one parameter. Every remaining segment must contain '=', otherwise
            ' the Substring call below throws ArgumentOutOfRangeException.
            While Not exitLoop
                Dim equalsor As Integer = strOneLine.IndexOf("=")
                Dim parameter As String = Trim(strOneLine.Substring(0, equalsor))
                strOneLine = Trim(strOneLine.Substring(equalsor + 1))
                Dim value As String = ""
                If strOneLine.Length > 0 Then
                    ' A quoted value runs to the next quote, and a parenthesised value to the next
                    ' ')'. If the closing mark is missing, the value takes the rest of the line.
                    If strOneLine(0) = """" Then
                        equalsor = strOneLine.IndexOf("""", 1)
                        If equalsor <> -1 Then
                            value = strOneLine.Substring(1, equalsor - 1)
                            strOneLine = strOneLine.Substring(equalsor + 1)
                        Else
                            value = strOneLine.Substring(1, strOneLine.Length - 1)
                            strOneLine = ""
                        End If
                    ElseIf strOneLine(0) = "(" Then
                        equalsor = strOneLine.IndexOf(")", 1)
                        If equalsor <> -1 Then
                            value = strOneLine.Substring(1, equalsor - 1)
                            strOneLine = strOneLine.Substring(equalsor + 1)
                        Else
                            value = strOneLine.Substring(1, strOneLine.Length - 1)
                            strOneLine = ""
                        End If
                    Else
                        ' A bare value ends at the first space or comma.
                        If strOneLine.Contains(" ") OrElse strOneLine.Contains(",") Then
                            Dim delimiters As String() = New String() {" ", ","}
                            value = strOneLine.Split(delimiters, StringSplitOptions.RemoveEmptyEntries)(0)
                            strOneLine = strOneLine.Substring(value.Length)
                        Else
                            value = strOneLine
                            strOneLine = ""
                        End If

                    End If
                    ' The separator after a value is dropped so the next pass starts at a
                    ' parameter name.
                    strOneLine = Trim(strOneLine)
                    If strOneLine.StartsWith(",") Then
                        strOneLine = strOneLine.Substring(1)
                    End If
                    strOneLine = Trim(strOneLine)
                End If

                ' The loop ends once the line is used up, or when a quoted or parenthesised value
                ' had no closing mark.
                If equalsor = -1 OrElse strOneLine = "" Then exitLoop = True

                ' The parameter names are compared with their case preserved, so lowercase
                ' parameters are ignored.
                If parameter = GetZoneParameterKeyword(ZoneParameterKeywords.N) OrElse parameter = GetZoneParameterKeyword(ZoneParameterKeywords.NODES) Then
                    If Not Integer.TryParse(value, _nodeCount) Then
                        Throw New IO.InvalidDataException("Results data file contains invalid zone block node count {" & strOneLine & "}")
                    End If
                ElseIf parameter = GetZoneParameterKeyword(ZoneParameterKeywords.E) OrElse parameter = GetZoneParameterKeyword(ZoneParameterKeywords.ELEMENTS) Then
                    If Not Integer.TryParse(value, _elementCount) Then
                        Throw New IO.InvalidDataException("Results data file contains invalid zone block element count {" & strOneLine & "}")
                    End If
                ElseIf parameter = GetZoneParameterKeyword(ZoneParameterKeywords.ET) Then
                    ' The ET value must be an exact Zoned.ELEMENT_TYPE member name, as
                    ' Enum.IsDefined checks names case-sensitively.
                    If [Enum].IsDefined(GetType(Zoned.ELEMENT_TYPE), value) Then
                        _zone.ElementType = CType([Enum].Parse(GetType(Zoned.ELEMENT_TYPE), value), Zoned.ELEMENT_TYPE)
                    Else
                        Throw New IO.InvalidDataException("Results data file contains invalid zone block edge type {" & strOneLine & "}")
                    End If
                ElseIf parameter = GetZoneParameterKeyword(ZoneParameterKeywords.ZONETYPE) Then
                    ' An unknown ZONETYPE name throws. ORDERED matches no Case, so the element
                    ' type stays as it was.
                    If [Enum].IsDefined(GetType(ZoneTypeKeywords), value) Then
                        Select Case CType([Enum].Parse(GetType(ZoneTypeKeywords), value), ZoneTypeKeywords)
                            Case ZoneTypeKeywords.FEBRICK
                                _zone.ElementType = Zoned.ELEMENT_TYPE.BRICK
                            Case ZoneTypeKeywords.FELINESEG
                                _zone.ElementType = Zoned.ELEMENT_TYPE.LINESEG
                            Case ZoneTypeKeywords.FEPOLYGON
                                _zone.ElementType = Zoned.ELEMENT_TYPE.POLYGON
                            Case ZoneTypeKeywords.FEPOLYHEDRAL
                                _zone.ElementType = Zoned.ELEMENT_TYPE.POLYHEDRAL
                            Case ZoneTypeKeywords.FEQUADRILATERAL
                                _zone.ElementType = Zoned.ELEMENT_TYPE.QUADRILATERAL
                            Case ZoneTypeKeywords.FETETRAHEDRON
                                _zone.ElementType = Zoned.ELEMENT_TYPE.TETRAHEDRON
                            Case ZoneTypeKeywords.FETRIANGLE
                                _zone.ElementType = Zoned.ELEMENT_TYPE.TRIANGLE
                        End Select
                    Else
                        Throw New IO.InvalidDataException("Results data file contains invalid zone block edge type {" & strOneLine & "}")
                    End If
                ElseIf parameter = GetZoneParameterKeyword(ZoneParameterKeywords.T) Then
                    ' With a leading zone number, the title becomes, for example, "Zone 3 Soil
                    ' TIME=5" before the time is split off.
                    If zoneNumber > Integer.MinValue Then
                        value = "Zone " & zoneNumber.ToString & " " & value
                    End If
                    ' This checks the text after the T value, so FOS= must come later on the line
                    ' to take effect. When it does, the time is cut from the title but not parsed,
                    ' and the zone counts as untimed.
                    If strOneLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.FOS) & "=") Then
                        Dim zoneEndPos As Integer = value.LastIndexOf(ZONE_TIME_STEP_SUBSECTION)
                        If zoneEndPos < 0 Then
                            _zone.FullTitle = value
                        Else
                            _zone.FullTitle = Trim(value.Substring(0, zoneEndPos - 1))
                        End If
                        _zone.HasTimeIndex = False
                    ElseIf value.Contains(ZONE_TIME_STEP_SUBSECTION) Then
                        ' The title keeps the text before "TIME=" without the character just
                        ' before it. "Soil TIME=5.0" gives FullTitle "Soil" and CurrentTime 5.0,
                        ' and a time that does not parse throws.
                        Dim zoneEndPos As Integer = value.LastIndexOf(ZONE_TIME_STEP_SUBSECTION)
                        _zone.FullTitle = Trim(value.Substring(0, zoneEndPos - 1))
                        Dim ts As String = Trim(value.Substring(zoneEndPos + ZONE_TIME_STEP_SUBSECTION.Length, value.Length - zoneEndPos - ZONE_TIME_STEP_SUBSECTION.Length))
                        If Not Double.TryParse(ts, _zone.CurrentTime) Then
                            Throw New IO.InvalidDataException("Results data file contains invalid time step {" & strOneLine & "}")
                        End If
                        _zone.HasTimeIndex = True
                    Else
                        _zone.FullTitle = value
                        _zone.HasTimeIndex = False
                    End If
                    ' The search is case-insensitive because the title is upper-cased. For "Soil
                    ' /Layer 2" in a three-dimensional zone, RegionName is "Soil ", LayerName is
                    ' "Layer 2" and LayerNumber is 2.
                    Dim pos = _zone.FullTitle.ToUpper.LastIndexOf(LAYER_NUMBER_SUBSECTION)
                    ' pos > 0 requires some region text before the slash. A title that starts with
                    ' "/LAYER " is handled as a single-layer region.
                    If _zone.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso pos > 0 Then
                        _zone.LayerName = _zone.FullTitle.Substring(pos + 1)
                        _zone.RegionName = _zone.FullTitle.Substring(0, pos)
                        ' A layer suffix that does not parse as an integer gives layer number 0
                        ' and does not raise the available layer count.
                        If Integer.TryParse(_zone.FullTitle.Substring(pos + LAYER_NUMBER_SUBSECTION.Length), _zone.LayerNumber) Then
                            _availableLayerCount = Math.Max(_availableLayerCount, _zone.LayerNumber)
                        Else
                            _zone.LayerNumber = 0
                        End If
                    Else
                        ' Two-dimensional and one-dimensional zones always count as layer 1 of a
                        ' region named by the whole title.
                        _zone.LayerName = Nothing
                        _zone.RegionName = _zone.FullTitle
                        _zone.LayerNumber = 1
                    End If
                    ' Every zone header adds its region layer here, whether or not ProcessNewZone
                    ' later keeps the zone.
                    If Not _availableRegionLayers.Contains(_zone.RegionLayerName) Then
                        _availableRegionLayers.Add(_zone.RegionLayerName)
                    End If
                ElseIf parameter = GetZoneParameterKeyword(ZoneParameterKeywords.FOS) Then
                    _zone.FOSName = value
                ElseIf parameter = GetZoneParameterKeyword(ZoneParameterKeywords.VARSHARELIST) Then
                    ' The value arrives without its parentheses, for example "[1-3]=2" for
                    ' variables 1 to 3 taken from zone 2. With no "=zone" part, the zone is
                    ' _zones.Count, the last kept zone as a 1-based position.
                    Dim i As Integer = value.IndexOf("=")
                    If i = -1 Then
                        _varShareListZone = _zones.Count
                    Else
                        If Not Integer.TryParse(value.Substring(i + 1), _varShareListZone) Then
                            Throw New IO.InvalidDataException("Results data file contains invalid zone block node count {" & strOneLine & "}")
                        End If
                    End If
                    ' Brackets are optional. Only a single number or one a-b range is accepted,
                    ' and anything else, such as a comma list, throws.
                    Dim nodeValue As String = value
                    If i <> -1 Then nodeValue = Trim(value.Substring(0, i))
                    If nodeValue.StartsWith("[") Then
                        nodeValue = Trim(nodeValue.Substring(1))
                    End If
                    If nodeValue.EndsWith("]") Then
                        nodeValue = Trim(nodeValue.Substring(0, nodeValue.Length - 1))
                    End If

                    Dim firstval As Integer = 0, lastval As Integer = 0
                    i = nodeValue.IndexOf("-")
                    If i = -1 Then
                        If Not Integer.TryParse(nodeValue, firstval) Then
                            Throw New IO.InvalidDataException("Results data file contains invalid zone block node count {" & strOneLine & "}")
                        End If
                        lastval = firstval
                    Else
                        If Not Integer.TryParse(nodeValue.Substring(0, i), firstval) Then
                            Throw New IO.InvalidDataException("Results data file contains invalid zone block node count {" & strOneLine & "}")
                        End If
                        If Not Integer.TryParse(nodeValue.Substring(i + 1), lastval) Then
                            Throw New IO.InvalidDataException("Results data file contains invalid zone block node count {" & strOneLine & "}")
                        End If
                    End If
                    ' The list holds every variable number in the range, inclusive. For example,
                    ' "3-5" gives {3, 4, 5}.
                    _varShareList.Clear()
                    For x As Integer = firstval To lastval
                        _varShareList.Add(x)
                    Next
                ElseIf parameter = GetZoneParameterKeyword(ZoneParameterKeywords.CONNECTIVITYSHAREZONE) Then
                    ' Stored as a 1-based position in _zones and used by ImportOneLine once the
                    ' zone's node rows are done.
                    If Not Integer.TryParse(value, _connectivityShareZone) Then
                        Throw New IO.InvalidDataException("Results data file contains invalid zone block node count {" & strOneLine & "}")
                    End If
                End If
            End While
        End Sub
        ''' <summary>
        ''' Stores one data row into the last kept zone. Rows are treated as node rows until
        ''' NodeCount rows have been read, then as element rows until ElementCount, so all node rows
        ''' must come before any element row.
        ''' </summary>
        Private Sub ImportOneLineDataBlock(strOneLine As String)

            Dim zone As Zoned = _zones(_zones.Count - 1)
            ' A node row holds one value per file variable in order. Shared variables are filled
            ' from the sharing zone, and custom slots are left at zero.
            If _nodeEntry < zone.NodeCount Then
                Dim vars_datumIndex As Integer = 0


                ' When the row has more columns than the zone has variables, writing past the end
                ' of this array throws IndexOutOfRangeException.
                Dim datumVector(zone.Variables.Count - 1) As Double
                For Each datumValue As String In strOneLine.Split({" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                    Dim datum As Double = 0

                    ' Before each file column, runs of shared variables that fall at the current
                    ' position are filled from the same node and variable of the sharing zone. For
                    ' example, with variables X, Y, Z, H and the share list {1, 2, 3}, the row
                    ' "4.5" gets X, Y and Z copied and H set to 4.5.
                    If _varShareListZone <> -1 AndAlso _varShareList.Count > 0 Then
                        Dim varFound As Boolean = False
                        Do
                            varFound = False
                            For Each vindex As Integer In _varShareList
                                If vars_datumIndex = vindex - 1 Then
                                    datum = _zones(_varShareListZone - 1).Datum(_nodeEntry, vars_datumIndex)
                                    If zone.VariableMinimums.Count > vars_datumIndex Then
                                        zone.VariableMinimums(vars_datumIndex) = Math.Min(zone.VariableMinimums(vars_datumIndex), datum)
                                        zone.VariableMaximums(vars_datumIndex) = Math.Max(zone.VariableMaximums(vars_datumIndex), datum)
                                    End If
                                    datumVector(vars_datumIndex) = datum
                                    zone.IsDatumBlanked(_nodeEntry) = False
                                    varFound = True
                                    vars_datumIndex += 1
                                    Exit For
                                End If
                            Next
                        Loop While varFound = True
                    End If

                    ' A value that does not parse is stored as NaN and left out of the variable's
                    ' minimum and maximum.
                    If Double.TryParse(datumValue, datum) Then
                        If zone.VariableMinimums.Count > vars_datumIndex Then
                            zone.VariableMinimums(vars_datumIndex) = Math.Min(zone.VariableMinimums(vars_datumIndex), datum)
                            zone.VariableMaximums(vars_datumIndex) = Math.Max(zone.VariableMaximums(vars_datumIndex), datum)
                        End If
                    Else
                        datum = Double.NaN
                    End If
                    datumVector(vars_datumIndex) = datum
                    zone.IsDatumBlanked(_nodeEntry) = False
                    vars_datumIndex += 1
                Next

                ' Shared variables that come after the last file column are filled here, so a
                ' shared trailing block needs no columns in the row.
                If _varShareListZone <> -1 AndAlso _varShareList.Count > 0 Then
                    Dim varFound As Boolean = False
                    Do
                        varFound = False
                        For Each vindex As Integer In _varShareList
                            If vars_datumIndex = vindex - 1 Then
                                Dim datum As Double = _zones(_varShareListZone - 1).Datum(_nodeEntry, vars_datumIndex)
                                If zone.VariableMinimums.Count > vars_datumIndex Then
                                    zone.VariableMinimums(vars_datumIndex) = Math.Min(zone.VariableMinimums(vars_datumIndex), datum)
                                    zone.VariableMaximums(vars_datumIndex) = Math.Max(zone.VariableMaximums(vars_datumIndex), datum)
                                End If
                                datumVector(vars_datumIndex) = datum
                                zone.IsDatumBlanked(_nodeEntry) = False
                                varFound = True
                                vars_datumIndex += 1
                                Exit For
                            End If
                        Next
                    Loop While varFound = True
                End If

                ' The row is stored before the width check below, so a row of the wrong width is
                ' already written when the exception is thrown.
                zone.SetNodeDataTo(_nodeEntry, datumVector)
                _nodeEntry += 1
                ' File columns plus shared values plus custom slots must equal the zone's variable
                ' count. For example, with four variables and one custom slot, a row must supply
                ' exactly three values from the file or the sharing zone.
                If vars_datumIndex + _numCustomVariables <> zone.Variables.Count Then
                    Throw New IO.InvalidDataException("Results data file node data list does not match the variables count {" & strOneLine & "}")
                End If
            ElseIf _elementEntry < zone.ElementCount Then
                ' An element row lists 1-based node numbers, stored as 0-based. Any face-map
                ' values follow them, ":" tokens are ignored, and numbers beyond nodes plus faces
                ' are dropped.
                Dim enodeIndex As Integer = 0

                For Each enode As String In strOneLine.Split({" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                    If enode <> ":" Then
                        Dim nodeIdex As Integer = 0
                        If Not Integer.TryParse(enode, nodeIdex) Then
                            Throw New IO.InvalidDataException("Results data file contains invalid node index {" & strOneLine & "}")
                        End If
                        ' The first ElementNodeCount numbers go to the node table. The next
                        ' ElementFaceCount numbers go to the face map, also converted to 0-based.
                        If enodeIndex < zone.ElementNodeCount Then
                            zone.Node(_elementEntry, enodeIndex) = nodeIdex - 1
                        ElseIf enodeIndex < zone.ElementNodeCount + zone.ElementFaceCount Then
                            zone.ElementFaceMap(_elementEntry, enodeIndex - zone.ElementNodeCount) = nodeIdex - 1
                        Else
                            Exit For
                        End If
                        enodeIndex += 1
                    End If
                Next
                ' The counter moves on before the check, so a row with the wrong count is counted
                ' as consumed when the exception is thrown.
                _elementEntry += 1
                ' A row must supply either just the nodes or the nodes plus the full face map. For
                ' example, with 4 nodes and 4 faces, rows of 4 or 8 numbers pass and a row of 6
                ' throws.
                If enodeIndex <> zone.ElementNodeCount AndAlso enodeIndex <> zone.ElementNodeCount + zone.ElementFaceCount Then
                    Throw New IO.InvalidDataException("Results data file element face count does not match the variables count {" & strOneLine & "}")
                End If
            End If
        End Sub
        ''' <summary>
        ''' Rebuilds the bounding box from each kept zone's variable minimums and maximums, treating
        ''' the leading variables as coordinates according to the zone's system type.
        ''' </summary>
        Private Sub ImportEnd()
            _boundingBox = New BoundingBox3d
            For Each zone As Zoned In _zones
                ' Three-dimensional zones use variables 0, 1 and 2 as X, Y and Z.
                If zone.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    _boundingBox.MinX = Math.Min(_boundingBox.MinX, zone.VariableMinimums(0))
                    _boundingBox.MaxX = Math.Max(_boundingBox.MaxX, zone.VariableMaximums(0))
                    _boundingBox.MinY = Math.Min(_boundingBox.MinY, zone.VariableMinimums(1))
                    _boundingBox.MaxY = Math.Max(_boundingBox.MaxY, zone.VariableMaximums(1))
                    _boundingBox.MinZ = Math.Min(_boundingBox.MinZ, zone.VariableMinimums(2))
                    _boundingBox.MaxZ = Math.Max(_boundingBox.MaxZ, zone.VariableMaximums(2))
                ElseIf zone.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                    ' Both one-dimensional system types use variable 0 for both X and Y, and they
                    ' reset Z to zero for the whole box.
                    _boundingBox.MinX = Math.Min(_boundingBox.MinX, zone.VariableMinimums(0))
                    _boundingBox.MaxX = Math.Max(_boundingBox.MaxX, zone.VariableMaximums(0))
                    _boundingBox.MinY = Math.Min(_boundingBox.MinY, zone.VariableMinimums(0))
                    _boundingBox.MaxY = Math.Max(_boundingBox.MaxY, zone.VariableMaximums(0))
                    _boundingBox.MinZ = 0
                    _boundingBox.MaxZ = 0
                ElseIf zone.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                    _boundingBox.MinX = Math.Min(_boundingBox.MinX, zone.VariableMinimums(0))
                    _boundingBox.MaxX = Math.Max(_boundingBox.MaxX, zone.VariableMaximums(0))
                    _boundingBox.MinY = Math.Min(_boundingBox.MinY, zone.VariableMinimums(0))
                    _boundingBox.MaxY = Math.Max(_boundingBox.MaxY, zone.VariableMaximums(0))
                    _boundingBox.MinZ = 0
                    _boundingBox.MaxZ = 0
                Else
                    ' Any other system type uses variables 0 and 1 as X and Y and resets Z to
                    ' zero.
                    _boundingBox.MinX = Math.Min(_boundingBox.MinX, zone.VariableMinimums(0))
                    _boundingBox.MaxX = Math.Max(_boundingBox.MaxX, zone.VariableMaximums(0))
                    _boundingBox.MinY = Math.Min(_boundingBox.MinY, zone.VariableMinimums(1))
                    _boundingBox.MaxY = Math.Max(_boundingBox.MaxY, zone.VariableMaximums(1))
                    _boundingBox.MinZ = 0
                    _boundingBox.MaxZ = 0
                End If
            Next
        End Sub

    End Class
End Namespace
