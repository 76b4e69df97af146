' Rewrites a keyword-based text results file line by line into a new file, and along the way
' collects the zones, stages, region layers and time steps it contains. ReadAndWrite opens the
' streams, gives the thread a fresh NumberFormatInfo and builds a KD-tree over the initial head
' map. It then feeds each line to ConvertOneLine, a two-state machine that sends TITLE, VARIABLES
' and ZONE records to their handlers and numeric rows to ConvertOneLineDataBlock, until the last
' accepted zone's node and element counts are used up. The title line gains the offsets, units and
' stage end times given to the constructor. The VARIABLES line is renamed and its column positions
' recorded, and node rows are then rewritten at those positions according to the listed conversion
' flags. ZoneState holds what each ZONE line declares and derives node and element counts from it.
Imports System.Globalization
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSBEMesh
Imports CytaDex
Imports System.IO
Imports System.Threading
Imports SYMENIA.CalroTec.Geometry.Zoned
Namespace CalroTec.Converters
    ''' <summary>
    ''' Keeps state across a whole run. The column indexes found on the VARIABLES line and the zone
    ''' list built from ZONE lines are read later by the row handlers, so a run must finish before
    ''' another starts on the same instance.
    ''' </summary>
    <Serializable()> Public Class ConvertAcuMeshOUTFile

        ''' <summary>
        ''' Prefix for the error messages raised while converting rows.
        ''' </summary>
        Private Const DATFILE As String = ".DAT file"
        ''' <summary>
        ''' Raised with 0 at the start of a run, then with an estimate from 0 to 99 whenever it
        ''' changes or half a second passes, and with 99 at the end unless the run was aborted.
        ''' </summary>
        Public Event ConvertProgress(ByVal percent As Integer)
        ''' <summary>
        ''' Raised with True unless Abort was set. The file overload raises it from its Finally
        ''' block, so it also fires after an exception; the stream overload raises it only after a
        ''' run that returns normally.
        ''' </summary>
        Public Event ConvertComplete(ByVal success As Boolean)

#Region "types"

        'Must not be larger than 12
        Public Enum CONVERSION_TYPE
            SVCORE_SKEMPTONBODYLOADSTAGE1
            SVCORE_READHPFROMINITWATER
            SVCORE_READHPFROMSTATICWATER
            SVCORE_READHPFROMDEFORMEDSTATICPZ
            SVCORE_CALCULATEHPFROMINITHPANDUE
            SVCORE_CALCULATEHPFROMSTATICHPANDUE
            SVCORE_CALCULATEHPFROMDEFORMEDSTATICHPANDUE
            SVCORE_CENTRIFUGECONSTANT
            SVCORE_CENTRIFUGENONCONSTANT
            SVCORE_USEEFFSTRESSFORTOTALSTRESS
            SVCORE_CALCULATETOTSTRESSFROMPWPANDEFFSTRESS
            SVCORE_USEDEFORMEDCOORDINATES
        End Enum


#Region "Additional Types for Validate Routine in Module1"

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
        ''' Enum.GetNames lists names in order of their values. These local enums use default
        ''' numbering from zero, so indexing the array with an enum value returns that value's own
        ''' name; the other keyword tables below rely on the same numbering.
        ''' </summary>
        Private Shared _recordKeywords As String() = System.Enum.GetNames(GetType(RecordKeywords))
        Private Shared ReadOnly Property GetRecordKeyword(ByVal key As RecordKeywords) As String
            Get
                Return _recordKeywords(key)
            End Get
        End Property

        Private Enum FileTypeKeywords
            FULL
            GRID
            SOLUTION
        End Enum
        Private Shared _fileTypeKeywords As String() = System.Enum.GetNames(GetType(FileTypeKeywords))
        Private Shared ReadOnly Property GetFileTypeKeyword(ByVal key As FileTypeKeywords) As String
            Get
                Return _fileTypeKeywords(key)
            End Get
        End Property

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
        Private Shared _zoneParameterKeywords As String() = System.Enum.GetNames(GetType(ZoneParameterKeywords))
        Private Shared ReadOnly Property GetZoneParameterKeyword(ByVal key As ZoneParameterKeywords) As String
            Get
                Return _zoneParameterKeywords(key)
            End Get
        End Property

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
        Private Shared _zoneTypeKeywords As String() = System.Enum.GetNames(GetType(ZoneTypeKeywords))
        Private Shared ReadOnly Property GetZoneTypeKeyword(ByVal key As ZoneTypeKeywords) As String
            Get
                Return _zoneTypeKeywords(key)
            End Get
        End Property

        ''' <summary>
        ''' Relies on ELEMENT_TYPE values matching their positions in GetNames, as the local keyword
        ''' tables do.
        ''' </summary>
        Private Shared _elementTypeKeywords As String() = System.Enum.GetNames(GetType(Geometry.Zoned.ELEMENT_TYPE))
        Private Shared ReadOnly Property GetElementTypeKeyword(ByVal key As Geometry.Zoned.ELEMENT_TYPE) As String
            Get
                Return _elementTypeKeywords(key)
            End Get
        End Property

        Private Enum DataPackingKeywords
            BLOCK
            FEBLOCK
            FEPOINT
            POINT
        End Enum
        Private Shared _dataPackingKeywords As String() = System.Enum.GetNames(GetType(DataPackingKeywords))
        Private Shared ReadOnly Property GetDataPackingKeyword(ByVal key As DataPackingKeywords) As String
            Get
                Return _dataPackingKeywords(key)
            End Get
        End Property


#End Region

#End Region

#Region "MemberVariables"
        ''' <summary>
        ''' Starts True, so a new instance reports that it needs saving until MarkAsSaved runs. The
        ''' Title, LengthUnit and TimeUnit setters set it again when their value changes, and the
        ''' Variables setter sets it on every assignment.
        ''' </summary>
        Private _notSaved As Boolean = True
        ''' <summary>
        ''' Checked before each input line is read. Once True, the read loop stops and the collected
        ''' zones, stages, layers and times are reset.
        ''' </summary>
        Private _abort As Boolean = False
        ''' <summary>
        ''' Each listed flag switches on one rewrite of the title, variables or node rows. Several
        ''' may be combined, but node rows get at most one of the centrifuge, head or total-stress
        ''' rewrites.
        ''' </summary>
        Private _conversionTypeList As New List(Of CONVERSION_TYPE)
        ''' <summary>
        ''' Keyed by node number. Each value holds the node's coordinate strings (one, two or three,
        ''' by the model's system type) followed by head values, which Get_HPFromNodeCoordinates
        ''' reads by position.
        ''' </summary>
        Private _InitHPMap As Dictionary(Of Integer, List(Of String)) = Nothing
        ''' <summary>
        ''' Rebuilt at the start of each run from _InitHPMap and disposed in the Finally block, so
        ''' it is Nothing outside a run.
        ''' </summary>
        Private _HPMapNodeByCoords As IntegerKDTree3D = Nothing

        ''' <summary>
        ''' Keyed by zone time. The feature for a zone's time is fetched through PWP when node rows
        ''' of a new time index arrive.
        ''' </summary>
        Private _DeformedStaticHPMap As Dictionary(Of Double, OneFeature) = Nothing
        ''' <summary>
        ''' Starting below any time index makes the first node row load the feature for its time.
        ''' </summary>
        Private _currentTimeIndexForDeformedStaticHPMap As Integer = Integer.MinValue
        ''' <summary>
        ''' Feature for the time index last loaded. It is Nothing when loading failed, and hp is
        ''' then left unchanged for rows of that time index.
        ''' </summary>
        Private _currentFeatureForDeformedStaticHPMap As OneFeature = Nothing

        ''' <summary>
        ''' Created only by the constructors that take offsets, and only when the Skempton flag is
        ''' listed. It maps a node's joined coordinate text to its stage-2 ue text.
        ''' </summary>
        Private _SkemptonBodyLoadUEMap As Dictionary(Of String, String) = Nothing

        Private _svDataSource As SYMENIAFrontEndModelSource = Nothing
        ''' <summary>
        ''' The outer index is the position of the accepted zone. Each inner list holds four surface
        ''' IDs per element, read at positions elementEntry * 4 through elementEntry * 4 + 3.
        ''' </summary>
        Private _surfaceIDLookup As List(Of List(Of Integer)) = Nothing


        'Title
        Private _title As String = ""
        ''' <summary>
        ''' Units and offsets come from the constructor, not from the input. Non-empty units and
        ''' positive offsets are written into the title line.
        ''' </summary>
        Private _lengthUnit As String = ""
        Private _timeUnit As String = ""
        Private _offsetX As Double = 0.0
        Private _offsetY As Double = 0.0
        'TimeSteps
        Private _durations As New List(Of Double)

        'Variables
        Private _variables As New List(Of String)

        ''' <summary>
        ''' Column positions in the current VARIABLES order, -1 until found. Node rows are indexed
        ''' with them, so every node row must follow the column order of the VARIABLES line.
        ''' </summary>
        Private _indexOfhp As Integer = -1
        Private _indexOfuw As Integer = -1
        Private _indexOfue As Integer = -1
        Private _indexOfYm As Integer = -1
        Private _indexOfU As Integer = -1
        Private _indexOfV As Integer = -1
        Private _indexOfW As Integer = -1
        ''' <summary>
        ''' Set only when an effective-stress flag is listed. They point at the columns that were
        ''' renamed to sx, sy and sz.
        ''' </summary>
        Private _indexOfsxEff As Integer = -1
        Private _indexOfsyEff As Integer = -1
        Private _indexOfszEff As Integer = -1
        Private _indexOfXm As Integer = -1
        Private _indexOfZm As Integer = -1

        'Zones
        Private _zones As New List(Of ZoneState)
        ''' <summary>
        ''' Distinct zone times in order of first appearance. When a zone is accepted, its
        ''' CurrentTimeIndex is the last index of this list.
        ''' </summary>
        Private _loadedTimeSteps As New List(Of Double)
        ''' <summary>
        ''' Region layers seen in the current stage. Seeing one of them again in a zone without a
        ''' time starts the next stage.
        ''' </summary>
        Private _currentRegionLayers As New List(Of String)
        Private _availableRegionLayers As New List(Of String)
        ''' <summary>
        ''' Largest layer number parsed from the titles of 3D zones.
        ''' </summary>
        Private _availableLayerCount As Integer = 0
        ''' <summary>
        ''' Distinct times parsed from zone titles, in order of first appearance.
        ''' </summary>
        Private _availableTimeSteps As New List(Of Double)
        Private _availableTimeStepsAsString As New List(Of String)
        ''' <summary>
        ''' Stage numbers 1, 2, 3 and so on, added by ProcessNewZone. The last entry is the stage of
        ''' the zone being read.
        ''' </summary>
        Private _availableStages As New List(Of Integer)

#Region "zone variables"

        'Parameters
        Private Const ZONE_TIME_STEP_SUBSECTION As String = "TIME="
        ''' <summary>
        ''' Matched against the upper-cased title, so "/Layer 2" also counts.
        ''' </summary>
        Private Const LAYER_NUMBER_SUBSECTION As String = "/LAYER "
#End Region


        ''' <summary>
        ''' In HEADER, keyword lines are routed to their handlers. In DATA, numeric rows go to the
        ''' last accepted zone.
        ''' </summary>
        Private _fileState As FileState = FileState.HEADER
        ''' <summary>
        ''' Zone being parsed from a ZONE line. It is handed to _zones and cleared once accepted.
        ''' </summary>
        Private _zone As ZoneState = Nothing


        'Data
        Private _nodeCount As Integer = 0
        Private _elementCount As Integer = 0
        ''' <summary>
        ''' Rows already consumed for the last accepted zone. Node rows come first, so element rows
        ''' start only after _nodeEntry reaches NodeCount.
        ''' </summary>
        Private _nodeEntry As Integer = 0
        Private _elementEntry As Integer = 0
#End Region

#Region "section variables"
        ''' <summary>
        ''' Title tokens. When the title line is rewritten, each is searched with a leading space.
        ''' </summary>
        Private Const LENGTH_UNIT As String = "lengthunit:"
        Private Const TIME_UNIT As String = "timeunit:"
        Private Const OFFSET_X As String = "offsetx:"
        Private Const OFFSET_Y As String = "offsety:"
        Private Const STAGE_END_TIMES As String = "stageendtimes:"
#End Region


#Region "constants"

        Private Const FORMAT_LINE_LIMIT As Integer = 10

#End Region

#Region "Constructor(s)"
        ''' <summary>
        ''' Keeps the defaults: an empty conversion list and no model source.
        ''' </summary>
        Public Sub New()


        End Sub

        ''' <summary>
        ''' Takes the title rewrites (offsets, durations and units) and the head maps. The Skempton
        ''' ue map is created here only when that flag is in the list. No surface lookup is set, so
        ''' element rows pass through unchanged.
        ''' </summary>
        Public Sub New(ByVal svDataSource As SYMENIAFrontEndModelSource,
                       ByVal conversionTypeList As List(Of CONVERSION_TYPE),
                       ByVal offsetX As Double,
                       ByVal offsetY As Double,
                       ByVal durations As List(Of Double),
                       ByVal lengthUnit As String,
                       ByVal timeUnit As String,
                       ByVal InitHPMap As Dictionary(Of Integer, List(Of String)),
                       ByVal DeformedStaticHPMap As Dictionary(Of Double, OneFeature))


            _svDataSource = svDataSource
            _conversionTypeList = conversionTypeList
            _offsetX = offsetX
            _offsetY = offsetY
            _durations = durations
            _lengthUnit = lengthUnit
            _timeUnit = timeUnit
            _InitHPMap = InitHPMap
            _DeformedStaticHPMap = DeformedStaticHPMap
            If conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_SKEMPTONBODYLOADSTAGE1) = True Then
                _SkemptonBodyLoadUEMap = New Dictionary(Of String, String)
            End If

        End Sub
        ''' <summary>
        ''' Same as the previous overload plus surfaceIDLookup, which appends four surface IDs to
        ''' each element row that lacks a ':' section.
        ''' </summary>
        Public Sub New(ByVal svDataSource As SYMENIAFrontEndModelSource,
                       ByVal conversionTypeList As List(Of CONVERSION_TYPE),
                       ByVal offsetX As Double,
                       ByVal offsetY As Double,
                       ByVal durations As List(Of Double),
                       ByVal lengthUnit As String,
                       ByVal timeUnit As String,
                       ByVal surfaceIDLookup As List(Of List(Of Integer)),
                       ByVal InitHPMap As Dictionary(Of Integer, List(Of String)),
                       ByVal DeformedStaticHPMap As Dictionary(Of Double, OneFeature))


            _svDataSource = svDataSource
            _conversionTypeList = conversionTypeList
            _offsetX = offsetX
            _offsetY = offsetY
            _durations = durations
            _lengthUnit = lengthUnit
            _timeUnit = timeUnit
            _surfaceIDLookup = surfaceIDLookup
            _InitHPMap = InitHPMap
            _DeformedStaticHPMap = DeformedStaticHPMap
            If conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_SKEMPTONBODYLOADSTAGE1) = True Then
                _SkemptonBodyLoadUEMap = New Dictionary(Of String, String)
            End If

        End Sub
        ''' <summary>
        ''' Sets only the source and the flags. Offsets stay 0, units stay empty and durations stay
        ''' an empty list, so the title line keeps its own offset and unit tokens and gains no stage
        ''' end times.
        ''' </summary>
        Public Sub New(ByVal svDatasource As SYMENIAFrontEndModelSource,
                       ByVal conversionTypeList As List(Of CONVERSION_TYPE))
            MyBase.New()
            _svDataSource = svDatasource
            _conversionTypeList = conversionTypeList
        End Sub

#End Region

        ''' <summary>
        ''' Fills the KD-tree with one point per entry of _InitHPMap, using the model's system type
        ''' to pick which leading strings are coordinates. Missing axes are set to 0, so the lookups
        ''' in Get_HPFromNodeCoordinates query the same line or plane. Does nothing unless both the
        ''' map and the tree exist.
        ''' </summary>
        Private Sub BuildHPMapNodeByCoordLookup()
            If _InitHPMap IsNot Nothing AndAlso _HPMapNodeByCoords IsNot Nothing Then

                'Build kd node to HP map lookup
                For Each kvpHPMap In _InitHPMap
                    Dim lstStrNodeData As List(Of String) = kvpHPMap.Value
                    Dim XCoord As Double, YCoord As Double, ZCoord As Double
                    ' Example: in a 2D model, an entry whose strings start with "1.5", "2.0"
                    ' becomes the point (1.5, 2.0, 0), tagged with the entry's key. Other system
                    ' types, such as axisymmetric, throw here.
                    Select Case _svDataSource.SystemType
                        Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                            XCoord = 0
                            YCoord = CDbl(lstStrNodeData(0).Trim)
                            ZCoord = 0
                        Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                            XCoord = CDbl(lstStrNodeData(0).Trim)
                            YCoord = 0
                            ZCoord = 0
                        Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                            XCoord = CDbl(lstStrNodeData(0).Trim)
                            YCoord = CDbl(lstStrNodeData(1).Trim)
                            ZCoord = CDbl(lstStrNodeData(2).Trim)
                        Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
                            XCoord = CDbl(lstStrNodeData(0).Trim)
                            YCoord = CDbl(lstStrNodeData(1).Trim)
                            ZCoord = 0
                        Case Else
                            Throw New NotImplementedException("Unable to handle generating output for this system type")
                    End Select
                    _HPMapNodeByCoords.InsertNode(XCoord, YCoord, ZCoord, kvpHPMap.Key)
                Next
            End If
        End Sub

#Region "Properties"
        ''' <summary>
        ''' Setting it True during a run stops the loop before the next line. The file overload then
        ''' leaves the existing output untouched and deletes the temporary copy.
        ''' </summary>
        Public Property Abort() As Boolean
            Get
                Return _abort
            End Get
            Set(value As Boolean)
                _abort = value
            End Set
        End Property


        ''' <summary>
        ''' Returns the live list, so changes made by callers affect the next conversion.
        ''' </summary>
        Public ReadOnly Property ConversionTypeList As List(Of CONVERSION_TYPE)
            Get
                Return _conversionTypeList
            End Get
        End Property
        ''' <summary>
        ''' The setters here mark the instance unsaved only when the value actually changes.
        ''' </summary>
        Public Property Title() As String
            Get
                Return _title
            End Get
            Set(ByVal value As String)
                If _title = value Then Return
                _title = value
                _notSaved = True
            End Set
        End Property
        Public Property LengthUnit() As String
            Get
                Return _lengthUnit
            End Get
            Set(ByVal value As String)
                If _lengthUnit = value Then Return
                _lengthUnit = value
                _notSaved = True
            End Set
        End Property
        Public Property TimeUnit() As String
            Get
                Return _timeUnit
            End Get
            Set(ByVal value As String)
                If _timeUnit = value Then Return
                _timeUnit = value
                _notSaved = True
            End Set
        End Property
        Public ReadOnly Property OffsetX() As Double
            Get
                Return _offsetX
            End Get
        End Property
        Public ReadOnly Property OffsetY() As Double
            Get
                Return _offsetY
            End Get
        End Property

        Public ReadOnly Property Durations As List(Of Double)
            Get
                Return _durations
            End Get
        End Property

        ''' <summary>
        ''' The setter stores the caller's list itself and always marks the instance unsaved. The
        ''' VARIABLES handler later clears and refills that same list.
        ''' </summary>
        Public Property Variables() As List(Of String)
            Get
                Return _variables
            End Get
            Set(ByVal value As List(Of String))
                _variables = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' These lists are cleared by ConvertBegin and filled while reading, so they hold a file's
        ''' full contents only after a run that finished without abort.
        ''' </summary>
        Public ReadOnly Property AvailableRegionLayers() As List(Of String)
            Get
                Return _availableRegionLayers
            End Get
        End Property

        Public ReadOnly Property AvailableLayerCount() As Integer
            Get
                Return _availableLayerCount
            End Get
        End Property

        Public ReadOnly Property AvailableTimeSteps() As List(Of Double)
            Get
                Return _availableTimeSteps
            End Get
        End Property

        Public ReadOnly Property AvailableTimeStepsAsString() As List(Of String)
            Get
                Return _availableTimeStepsAsString
            End Get
        End Property

        Public ReadOnly Property AvailableStages() As List(Of Integer)
            Get
                Return _availableStages
            End Get
        End Property


#End Region

#Region "State/Status"
        Public Function NeedsSaving() As Boolean
            Return _notSaved
        End Function
        Protected Sub MarkAsSaved()
            _notSaved = False
        End Sub
        ''' <summary>
        ''' Copies another converter's settings and parse results. The source and the flag list are
        ''' shared by reference, the other lists are copied item by item into this instance's lists,
        ''' and zones are duplicated through the ZoneState copy constructor. The head maps, surface
        ''' lookup and column indexes are not copied.
        ''' </summary>
        Protected Sub MemberCopy(ByVal obj As Object)

            ' Throws InvalidCastException when obj is another type.
            Dim file As ConvertAcuMeshOUTFile = DirectCast(obj, ConvertAcuMeshOUTFile)

            _svDataSource = file._svDataSource
            _conversionTypeList = file._conversionTypeList
            _title = file._title
            _lengthUnit = file._lengthUnit
            _timeUnit = file._timeUnit
            _offsetX = file._offsetX
            _offsetY = file._offsetY

            ' A Nothing list is recreated so that the copy below always has a target; each list
            ' follows this pattern.
            If _variables Is Nothing Then
                _variables = New List(Of String)
            Else
                _variables.Clear()
            End If
            If file._variables IsNot Nothing Then
                For Each id As String In file._variables
                    _variables.Add(id)
                Next
            End If

            If _durations Is Nothing Then
                _durations = New List(Of Double)
            Else
                _durations.Clear()
            End If
            If file._durations IsNot Nothing Then
                For Each itime As Double In file._durations
                    _durations.Add(itime)
                Next
            End If

            If _zones Is Nothing Then
                _zones = New List(Of ZoneState)
            Else
                _zones.Clear()
            End If
            If file._zones IsNot Nothing Then
                For Each z As ZoneState In file._zones
                    _zones.Add(New ZoneState(z))
                Next
            End If

            If _availableRegionLayers Is Nothing Then
                _availableRegionLayers = New List(Of String)
            Else
                _availableRegionLayers.Clear()
            End If
            If file._availableRegionLayers IsNot Nothing Then
                For Each s As String In file._availableRegionLayers
                    _availableRegionLayers.Add(s)
                Next
            End If
            _availableLayerCount = file._availableLayerCount

            If _availableTimeSteps Is Nothing Then
                _availableTimeSteps = New List(Of Double)
            Else
                _availableTimeSteps.Clear()
            End If
            If file._availableTimeSteps IsNot Nothing Then
                For Each t As Double In file._availableTimeSteps
                    _availableTimeSteps.Add(t)
                Next
            End If

            If _availableStages Is Nothing Then
                _availableStages = New List(Of Integer)
            Else
                _availableStages.Clear()
            End If
            If file._availableStages IsNot Nothing Then
                For Each s As Integer In file._availableStages
                    _availableStages.Add(s)
                Next
            End If

        End Sub
        Public Sub Validate()
        End Sub
#End Region

        Public Shared Function IsSupportedFormat(ByVal filename As String) As Importers.FILE_FORMAT
            Return Importers.ImportAcuMeshDATFile.IsSupportedFormat(filename)
        End Function

        ''' <summary>
        ''' Writes a companion file that holds a one-node ZONE header for every pair of time label
        ''' and region layer. The file is rebuilt only when it is missing or not newer than
        ''' filename.
        ''' </summary>
        Public Sub CreateTimeStepsCache(ByVal filename As String)
            Dim currentCulture As CultureInfo = Nothing
            ' Example: a.dat gives aTimeStamps.dat. ChangeExtension with Nothing strips both the
            ' dot and the extension.
            Dim filenameTimeStamps = IO.Path.ChangeExtension(filename, Nothing) & "TimeStamps" & IO.Path.GetExtension(filename)
            Dim sw As StreamWriter = Nothing
            Try

                'turn OFF LOCALE when converting floats to string so decimal point isn't translated
                currentCulture = CultureInfo.CurrentCulture
                Dim noLocaleCulture As CultureInfo = DirectCast(Thread.CurrentThread.CurrentCulture.Clone, CultureInfo)
                noLocaleCulture.NumberFormat = New NumberFormatInfo
                Thread.CurrentThread.CurrentCulture = noLocaleCulture

                ' Equal write times also trigger a rebuild, so a cache written in the same clock
                ' tick as the source is regenerated.
                If File.Exists(filenameTimeStamps) = False OrElse File.GetLastWriteTime(filenameTimeStamps) <= File.GetLastWriteTime(filename) Then

                    If File.Exists(filenameTimeStamps) Then
                        File.Delete(filenameTimeStamps)
                    End If

                    sw = New StreamWriter(filenameTimeStamps)
                    ' Time labels form the outer loop: labels 0 and 10 with layers A and B write
                    ' "A 0", "B 0", "A 10", "B 10" in that order.
                    For Each stimestag As String In _availableTimeStepsAsString
                        For Each sregionLayer As String In _availableRegionLayers
                            sw.WriteLine("ZONE N=1 E=1 ET=TRIANGLE F=FEPOINT T=""" + sregionLayer + " " + stimestag + """")
                        Next
                    Next
                    sw.Close()
                    ' Set to Nothing after closing, so the Finally block does not close the writer
                    ' a second time.
                    sw = Nothing

                End If

            Finally
                If sw IsNot Nothing Then
                    sw.Close()
                End If

                If currentCulture IsNot Nothing Then
                    'Restore back to last state
                    Thread.CurrentThread.CurrentCulture = currentCulture
                End If
            End Try
        End Sub
        ''' <summary>
        ''' The private overload closes the reader and writer, which also closes both MemoryStreams.
        ''' ToArray still returns the written bytes after closing.
        ''' </summary>
        Public Sub ReadAndWrite(ByVal inputData As MemoryStream, ByVal outputData As MemoryStream)

            ' Placeholder title, replaced if the input has a TITLE line.
            _title = "MemoryStream"
            ReadAndWrite(New StreamReader(inputData), New StreamWriter(outputData))
            RaiseEvent ConvertComplete(Not Abort)

        End Sub
        ''' <summary>
        ''' Writes to outputFilename with a "c" suffix first and replaces the real output only after
        ''' a run that was not aborted. An aborted or failed run therefore leaves any earlier output
        ''' in place.
        ''' </summary>
        Public Sub ReadAndWrite(ByVal inputFilename As String, ByVal outputFilename As String)
            _title = Path.GetFileNameWithoutExtension(inputFilename)
            Try
                Dim sr As New StreamReader(inputFilename)
                Dim sw As StreamWriter
                Try
                    ' If the temporary writer cannot be opened, the reader is closed here, because
                    ' the private overload that would close it never runs.
                    sw = New StreamWriter(outputFilename + "c")
                Catch
                    sr.Close()
                    Throw
                End Try
                ReadAndWrite(sr, sw)

                'This line of code is a binary copy...the file is to important to discard

                If Abort = False Then
                    If File.Exists(outputFilename) = True Then
                        ' The existing target is deleted first because File.Copy without overwrite
                        ' throws when the target exists.
                        File.Delete(outputFilename)
                    End If

                    File.Copy(outputFilename + "c", outputFilename)
                    SYMENIA.SYMENIAUtilities.Miscelllaneous.WaitForFile(outputFilename + "c")
                    File.Delete(outputFilename + "c")
                End If
            Finally

                ' Runs on success, abort and exception alike, so no temporary copy is left behind.
                If File.Exists(outputFilename + "c") Then
                    SYMENIA.SYMENIAUtilities.Miscelllaneous.WaitForFile(outputFilename + "c")
                    File.Delete(outputFilename + "c")
                End If
                RaiseEvent ConvertComplete(Not Abort)
            End Try

        End Sub
        ''' <summary>
        ''' Core loop. It resets Abort, replaces the thread's number format and builds the head
        ''' lookup, then feeds each line to ConvertOneLine until the stream ends or Abort is set.
        ''' Both streams are closed, the culture restored and the tree disposed even when an
        ''' exception escapes.
        ''' </summary>
        Private Sub ReadAndWrite(ByVal sr As StreamReader, ByVal sw As StreamWriter)
            Dim currentCulture As CultureInfo = Nothing
            Try
                ' Because Abort is reset here, setting it before the call has no effect; it must
                ' be set while the run is in progress.
                Abort = False
                RaiseEvent ConvertProgress(0)

                Dim fileSize As Long = sr.BaseStream.Length


                'turn OFF LOCALE when converting floats to string so decimal point isn't translated
                currentCulture = CultureInfo.CurrentCulture
                Dim noLocaleCulture As CultureInfo = DirectCast(Thread.CurrentThread.CurrentCulture.Clone, CultureInfo)
                ' A new NumberFormatInfo uses '.' as the decimal separator, so CDbl and ToString
                ' read and write rows the same way whatever the user's locale.
                noLocaleCulture.NumberFormat = New NumberFormatInfo
                Thread.CurrentThread.CurrentCulture = noLocaleCulture

                _HPMapNodeByCoords = New IntegerKDTree3D
                ' The tree must exist before this call, because BuildHPMapNodeByCoordLookup does
                ' nothing when it is Nothing. This runs after the number format is replaced, so
                ' CDbl there parses like the node rows.
                BuildHPMapNodeByCoordLookup()


                ' Clears results left from any earlier run on this instance.
                ConvertBegin()
                Dim time As DateTime = Date.Now
                Dim prevPercent As Integer = 0
                ' On an empty stream EndOfStream is True at once, so the percent calculation never
                ' divides by a zero length.
                While Abort <> True AndAlso sr.EndOfStream <> True


                    ' Position counts the bytes the reader has buffered, so the estimate moves in
                    ' buffer-sized steps. For example, 5,000 of 20,000 bytes gives CInt(24.75) =
                    ' 25. The factor 99 keeps the value at or below 99.
                    Dim percent As Integer = CInt(99 * sr.BaseStream.Position / fileSize)
                    ' Raised when the value changes or every half second, so listeners still see
                    ' activity during slow stretches.
                    If prevPercent <> percent OrElse Date.Now.Subtract(time).TotalMilliseconds > 500 Then
                        time = Date.Now
                        prevPercent = percent
                        RaiseEvent ConvertProgress(prevPercent)
                    End If
                    ConvertOneLine(sr.ReadLine, sw)
                End While
                ConvertEnd()

                If Abort = True Then
                    ' An aborted run resets the collected zones, stages, layers and times, so the
                    ' properties do not show a partial file.
                    ConvertBegin()
                End If

                Validate()

            Finally

                If sr IsNot Nothing Then
                    sr.Close()
                End If
                If sw IsNot Nothing Then
                    'Terminate file so to make sure all data is written to file 
                    sw.Close()
                End If
                If currentCulture IsNot Nothing Then
                    'Restore back to last state
                    Thread.CurrentThread.CurrentCulture = currentCulture
                End If

                If _HPMapNodeByCoords IsNot Nothing Then
                    ' Disposed and cleared so that the next run builds a fresh tree.
                    _HPMapNodeByCoords.Dispose()
                    _HPMapNodeByCoords = Nothing
                End If

                If Abort = False Then
                    RaiseEvent ConvertProgress(99)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Case-sensitive prefix tests on the trimmed line, so 'VARIABLES', 'TITLE' and 'ZONE' are
        ''' recognised only in upper case.
        ''' </summary>
        Public Shared Function IsVariablesLine(ByVal line As String) As Boolean
            Return line.StartsWith(GetRecordKeyword(RecordKeywords.VARIABLES))
        End Function
        Public Shared Function IsTitleLine(ByVal line As String) As Boolean
            Return line.StartsWith(GetRecordKeyword(RecordKeywords.TITLE))
        End Function
        Public Shared Function IsZoneLine(ByVal line As String) As Boolean
            Return line.StartsWith(GetRecordKeyword(RecordKeywords.ZONE))
        End Function
        Public Shared Function ParseVariablesLine(ByVal line As String) As List(Of String)
            Return SYMENIA.CalroTec.Importers.ImportAcuMeshDATFile.ParseVariablesLine(line)
        End Function

#Region "Conversion Rules"

        ''' <summary>
        ''' Resets the per-run collections and counters. The variable list and the column indexes
        ''' are not touched and keep the values from the last VARIABLES line.
        ''' </summary>
        Private Sub ConvertBegin()
            _fileState = FileState.HEADER

            _loadedTimeSteps.Clear()
            _currentRegionLayers.Clear()

            _availableRegionLayers.Clear()
            _availableLayerCount = 0

            _availableStages.Clear()
            _availableTimeSteps.Clear()

            _zone = Nothing
            _nodeCount = 0
            _zones.Clear()
            _elementCount = 0

            _nodeEntry = 0
            _elementEntry = 0
        End Sub

        ''' <summary>
        ''' Two-state dispatcher. In HEADER, TITLE, VARIABLES and ZONE lines are handled and all
        ''' other lines are dropped from the output. In DATA, numeric rows go to the last accepted
        ''' zone, and the first non-numeric line switches back to HEADER and is processed again
        ''' there.
        ''' </summary>
        Private Sub ConvertOneLine(ByVal strOneLine As String, ByVal sw As StreamWriter)
            strOneLine = Trim(strOneLine)

            ' Comment lines are dropped, not copied to the output.
            If strOneLine.StartsWith("#") Then
                Return
            End If

            Select Case _fileState

                Case FileState.HEADER
                    If IsTitleLine(strOneLine) Then
                        ConvertOneLineTitleBlock(strOneLine, sw)

                    ElseIf IsVariablesLine(strOneLine) Then
                        ConvertOneLineVariablesBlock(strOneLine, sw)

                    ElseIf IsZoneLine(strOneLine) Then
                        ' The zone copies the current variable names before FindSystemType runs.
                        ' The system type decides whether the T parameter is split into region and
                        ' layer, and Capacity needs the variable count.
                        _zone = New ZoneState

                        _nodeCount = 0
                        _elementCount = 0

                        _zone.Variables.Clear()
                        For Each var As String In _variables
                            _zone.Variables.Add(var)
                        Next
                        _zone.FindSystemType()

                        ' Strips only the keyword. The remaining name=value list is parsed, and
                        ' the rewritten ZONE line is written before ProcessNewZone decides whether
                        ' to accept the zone.
                        strOneLine = Trim(strOneLine.Substring(GetRecordKeyword(RecordKeywords.ZONE).Length))
                        ConvertOneLineZoneBlock(strOneLine, sw)

                        ProcessNewZone()
                    End If

                Case FileState.DATA
                    ' SOLUTIONTIME lines inside the data section are dropped.
                    If strOneLine.StartsWith("SOLUTIONTIME") Then

                    Else

                        ' A row must start with a digit or '-'. For example, ".5 2" or "+1 2" ends
                        ' the data section and is then dropped as an unknown header line.
                        If strOneLine.Length = 0 OrElse (Char.IsDigit(strOneLine(0)) = False AndAlso strOneLine(0) <> "-"c) Then
                            _fileState = FileState.HEADER
                            ' Processing the line again lets a ZONE line that follows the last row
                            ' start the next zone.
                            ConvertOneLine(strOneLine, sw)
                        Else
                            ConvertOneLineDataBlock(strOneLine, sw)

                            ' Once both counts are reached, the next line is treated as a header
                            ' line even if it is numeric.
                            With _zones(_zones.Count - 1)
                                If _nodeEntry = .NodeCount AndAlso _elementEntry = .ElementCount Then
                                    _fileState = FileState.HEADER
                                End If
                            End With

                        End If
                    End If
            End Select
        End Sub
        ''' <summary>
        ''' Gives the new zone a stage and a time index, then accepts it unless a time-indexed zone
        ''' with the same title and time already exists.
        ''' </summary>
        Private Sub ProcessNewZone()

            ' Example with untimed zones A, B, A, B: A is new and opens stage 1; B is new and
            ' joins stage 1; A repeats, so the current set becomes {A} and stage 2 opens; B is not
            ' in {A}, so it joins stage 2. A repeated region layer with a time index stays in the
            ' current stage.
            If _currentRegionLayers.Contains(_zone.RegionLayerName) Then

                'a new state is encountered
                If _zone.HasTimeIndex = False Then
                    _currentRegionLayers.Clear()
                    _currentRegionLayers.Add(_zone.RegionLayerName)
                    _availableStages.Add(_availableStages.Count + 1)
                End If
            Else
                _currentRegionLayers.Add(_zone.RegionLayerName)
                If _availableStages.Count = 0 Then _availableStages.Add(1)
            End If

            ' Each zone takes the newest stage number.
            _zone.StageNumber = _availableStages(_availableStages.Count - 1)

            Dim invalidZone As Boolean = False
            ' Only time-indexed zones are checked for duplicates; untimed zones with equal titles
            ' are accepted as later stages.
            If _zone.HasTimeIndex = True Then
                For Each zone As ZoneState In _zones
                    If _zone.FullTitle = zone.FullTitle AndAlso _zone.CurrentTime = zone.CurrentTime Then
                        invalidZone = True
                        Exit For
                    End If
                Next
            End If

            If invalidZone = False Then
                _fileState = FileState.DATA

                ' Capacity needs _zone.Variables and ElementType to be set already. It throws for
                ' element types that ElementNodeCount does not size.
                _zone.Capacity(_nodeCount, _elementCount)

                If _zone.HasTimeIndex AndAlso _loadedTimeSteps.Contains(_zone.CurrentTime) = False Then
                    _loadedTimeSteps.Add(_zone.CurrentTime)
                End If

                ' The index is the position of the last loaded time, not a search: times 10, 10,
                ' 20 give indexes 0, 0, 1, and a file with no timed zone gives -1.
                _zone.CurrentTimeIndex = _loadedTimeSteps.Count - 1

                _zones.Add(_zone)
                ' Cleared so that the next ZONE line builds a new object.
                _zone = Nothing

                _nodeCount = 0
                _elementCount = 0

                _nodeEntry = 0
                _elementEntry = 0
            Else
                ' For a rejected zone, staying in HEADER drops its rows, because they match no
                ' keyword.
                _fileState = FileState.HEADER
            End If
        End Sub

        '<"old_title">
        Private Sub ConvertOneLineTitleBlock(ByVal strOneLine As String, ByVal sw As StreamWriter)
            ' Sets _title from the quoted text, or from the text after TITLE and an optional '=',
            ' with backslashes removed. Then it writes the original line with its offsets, units
            ' and stage end times rewritten from this instance's settings.
            _title = ""

            ' Uses the first and the last quote, so any inner quotes stay in the title.
            Dim start As Integer = strOneLine.IndexOf("""")
            Dim final As Integer = strOneLine.LastIndexOf("""")
            If start <> -1 AndAlso final <> -1 Then
                _title = strOneLine.Substring(start + 1, final - start - 1)
            Else
                _title = strOneLine.Substring(GetRecordKeyword(RecordKeywords.TITLE).Length)
                _title = Trim(_title)
                If _title.StartsWith("=") Then
                    _title = _title.Substring(1)
                End If
            End If

            _title = Trim(_title).Replace("\", "")
            Dim Xoffset As Double = 0.0
            Dim Yoffset As Double = 0.0
            For Each sectioniniLine As String In _title.Split(CChar(" "))
                If sectioniniLine.StartsWith(LENGTH_UNIT) Then
                ElseIf sectioniniLine.StartsWith(TIME_UNIT) Then
                ElseIf sectioniniLine.StartsWith(OFFSET_X) Then
                    Double.TryParse(sectioniniLine.Substring(OFFSET_X.Length), Xoffset)
                ElseIf sectioniniLine.StartsWith(OFFSET_Y) Then
                    Double.TryParse(sectioniniLine.Substring(OFFSET_Y.Length), Yoffset)
                End If

            Next

            ' The rewrite starts from the line as read, not from _title.
            Dim strNEWOneLine As String = strOneLine
            Dim indexOfOffestX As Integer = strNEWOneLine.IndexOf(" offsetx:")
            If indexOfOffestX > 0 Then
                Dim index As Integer = strNEWOneLine.IndexOf(" ", indexOfOffestX + 1)

            End If
            Dim indexOfOffestY As Integer = strNEWOneLine.IndexOf(" offsety:")
            If indexOfOffestY > 0 Then
                Dim index As Integer = strNEWOneLine.IndexOf(" ", indexOfOffestY + 1)

            End If
            Dim indexOfLengthUnit As Integer = strNEWOneLine.IndexOf(" lengthunit:")
            Dim indexOfTail As Integer = If(indexOfLengthUnit > 0, indexOfLengthUnit, strNEWOneLine.Length - 1)
            ' Both offsets must be positive. A zero or negative offset leaves any offset tokens in
            ' the line as they are.
            If _offsetX > 0.0 AndAlso _offsetY > 0.0 Then

                If indexOfOffestX > 0 Then


                    ' This branch keeps the text from " lengthunit:" onward, or only the closing
                    ' quote when that token is absent. Both offsets are rewritten with three
                    ' decimals, so 12.5 becomes "12.500".
                    strNEWOneLine = strNEWOneLine.Substring(0, indexOfOffestX + 1 + OFFSET_X.Length) + _offsetX.ToString("F3") +
                                   " offsety:" + _offsetY.ToString("F3") + strNEWOneLine.Substring(indexOfTail)


                ElseIf indexOfOffestX <= 0 AndAlso indexOfOffestY > 0 Then

                    ' Only offsety exists: the text from " offsety:" up to indexOfTail is replaced
                    ' by both offsets, followed by the tail.
                    strNEWOneLine = strNEWOneLine.Substring(0, indexOfOffestY) +
                                   " offsetx:" + _offsetX.ToString("F3") +
                                   " offsety:" + _offsetY.ToString("F3") + strNEWOneLine.Substring(indexOfTail)


                ElseIf indexOfLengthUnit > 0 Then

                    ' There are no offset tokens but there is a lengthunit token: both offsets are
                    ' inserted just before it, and everything from it onward is kept.
                    strNEWOneLine = strNEWOneLine.Substring(0, indexOfLengthUnit) +
                                   " offsetx:" + _offsetX.ToString("F3") +
                                   " offsety:" + _offsetY.ToString("F3") + strNEWOneLine.Substring(indexOfLengthUnit)

                Else


                    ' Neither token exists: the last character, taken as the closing quote, is
                    ' replaced by the offsets and a new quote. For example, TITLE = "Run1" with
                    ' offsets 10 and 20 becomes TITLE = "Run1 offsetx:10.000 offsety:20.000".
                    strNEWOneLine = strNEWOneLine.Substring(0, strNEWOneLine.Length - 1) +
                                    " offsetx:" + _offsetX.ToString("F3") +
                                    " offsety:" + _offsetY.ToString("F3") + """"

                End If
            End If

            ' Positions are searched again because the offset rewrite may have moved or inserted
            ' text.
            indexOfLengthUnit = strNEWOneLine.IndexOf(" lengthunit:")
            Dim indexOfTimeUnit As Integer = strNEWOneLine.IndexOf(" timeunit:")
            Dim indexBeforeTimeUnit As Integer = -1
            If indexOfTimeUnit > 0 Then
                indexBeforeTimeUnit = strNEWOneLine.IndexOf(" ", indexOfTimeUnit + 1)
            End If
            If indexBeforeTimeUnit < 0 Then indexBeforeTimeUnit = strNEWOneLine.Length - 1
            ' Units are written only when both are non-empty.
            If String.IsNullOrEmpty(_lengthUnit) = False AndAlso String.IsNullOrEmpty(_timeUnit) = False Then

                If indexOfLengthUnit > 0 Then

                    ' The values of existing lengthunit and timeunit tokens are replaced. The text
                    ' is kept from the first space after the timeunit token, or from the closing
                    ' quote when there is none.
                    strNEWOneLine = strNEWOneLine.Substring(0, indexOfLengthUnit + 1 + LENGTH_UNIT.Length) +
                                    _lengthUnit + " timeunit:" + _timeUnit + strNEWOneLine.Substring(indexBeforeTimeUnit)

                Else
                    ' With no lengthunit token, units m and s turn "Run1" into "Run1 lengthunit:m
                    ' timeunit:s", inserted before the closing quote.
                    strNEWOneLine = strNEWOneLine.Substring(0, strNEWOneLine.Length - 1) +
                                " lengthunit:" + _lengthUnit + " timeunit:" + _timeUnit + """"
                End If
            End If

            ' Appends the durations before the closing quote: {100, 250.5} adds "
            ' stageendtimes:100,250.5". ToString uses the replaced number format, so the decimal
            ' mark is '.'.
            If _durations.Count > 0 Then
                strNEWOneLine = strNEWOneLine.Substring(0, strNEWOneLine.Length - 1) + " stageendtimes:"
                For Idx As Integer = 0 To _durations.Count - 1
                    If Idx > 0 Then
                        strNEWOneLine &= ","
                    End If
                    strNEWOneLine &= _durations(Idx).ToString
                Next
                strNEWOneLine &= """"
            End If

            ' The title line is always written, whether or not it was changed.
            sw.WriteLine(strNEWOneLine)

        End Sub


        '<"variables=x,y">
        Private Sub ConvertOneLineVariablesBlock(ByVal strOneLine As String, ByVal sw As StreamWriter)
            ' The parsed list is handed to the shared Variables helper before the renames below,
            ' so the renames work on the list as the helper leaves it.
            Dim lstVars As List(Of String) = ParseVariablesLine(strOneLine)
            SYMENIA.SVSFEModels.Variables.ConvertSVCorePrimaryVariables_ToFrontEndFormatFromSVCoreFormat(_svDataSource, lstVars)

            ' Effective stress takes the total-stress names. For example, 'sx','sxeff' becomes
            ' 'sxOriginal','sx', and _indexOfsxEff keeps sxeff's column. The old column is renamed
            ' first because, once sxeff is renamed, IndexOf("sx") would find the first of two 'sx'
            ' entries. Matching is case-sensitive.
            If _conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_USEEFFSTRESSFORTOTALSTRESS) OrElse _conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_CALCULATETOTSTRESSFROMPWPANDEFFSTRESS) Then
                If lstVars.IndexOf("sxeff") <> -1 Then
                    _indexOfsxEff = lstVars.IndexOf("sxeff")
                    If lstVars.IndexOf("sx") <> -1 Then
                        lstVars(lstVars.IndexOf("sx")) = "sxOriginal"
                    End If
                    lstVars(lstVars.IndexOf("sxeff")) = "sx"
                End If
                If lstVars.IndexOf("syeff") <> -1 Then
                    _indexOfsyEff = lstVars.IndexOf("syeff")
                    If lstVars.IndexOf("sy") <> -1 Then
                        lstVars(lstVars.IndexOf("sy")) = "syOriginal"
                    End If
                    lstVars(lstVars.IndexOf("syeff")) = "sy"
                End If
                If lstVars.IndexOf("szeff") <> -1 Then
                    _indexOfszEff = lstVars.IndexOf("szeff")
                    If lstVars.IndexOf("sz") <> -1 Then
                        lstVars(lstVars.IndexOf("sz")) = "szOriginal"
                    End If
                    lstVars(lstVars.IndexOf("szeff")) = "sz"
                End If
            End If

            ' For each deformed coordinate column present, the undeformed column of the same axis
            ' is renamed with an "Original" suffix.
            If _conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_USEDEFORMEDCOORDINATES) Then
                If lstVars.IndexOf("Xm") <> -1 Then
                    _indexOfXm = lstVars.IndexOf("Xm")
                    If lstVars.IndexOf("X") <> -1 Then
                        lstVars(lstVars.IndexOf("X")) = "XOriginal"
                    End If
                End If
                If lstVars.IndexOf("Ym") <> -1 Then
                    _indexOfXm = lstVars.IndexOf("Ym")
                    If lstVars.IndexOf("Y") <> -1 Then
                        lstVars(lstVars.IndexOf("Y")) = "YOriginal"
                    End If
                End If
                If lstVars.IndexOf("Zm") <> -1 Then
                    _indexOfXm = lstVars.IndexOf("Zm")
                    If lstVars.IndexOf("Z") <> -1 Then
                        lstVars(lstVars.IndexOf("Z")) = "ZOriginal"
                    End If
                End If
            End If

            ' _variables is refilled in place, so a list set through the Variables property is the
            ' one updated. Each zone copies it when its ZONE line arrives.
            _variables.Clear()
            _variables.AddRange(lstVars)

            ' Matching here ignores case, so 'Ym' and 'YM' both set _indexOfYm. Each name is then
            ' quoted with inner quotes escaped, so X and hp are written as VARIABLES="X","hp".
            For Idx As Integer = 0 To lstVars.Count - 1
                If lstVars(Idx).ToLower = "hp" Then
                    _indexOfhp = Idx
                ElseIf lstVars(Idx).ToLower = "uw" Then
                    _indexOfuw = Idx
                ElseIf lstVars(Idx).ToLower = "ue" Then
                    _indexOfue = Idx
                ElseIf lstVars(Idx).ToLower = "ym" Then
                    _indexOfYm = Idx
                ElseIf lstVars(Idx).ToLower = "u" Then
                    _indexOfU = Idx
                ElseIf lstVars(Idx).ToLower = "v" Then
                    _indexOfV = Idx
                ElseIf lstVars(Idx).ToLower = "w" Then
                    _indexOfW = Idx
                End If

                lstVars(Idx) = """" & lstVars(Idx).Replace("""", "\""") & """"
            Next

            sw.WriteLine(GetRecordKeyword(RecordKeywords.VARIABLES) + "=" + String.Join(",", lstVars))

        End Sub

        ''' <summary>
        ''' Parses the name=value pairs after the ZONE keyword and applies the ones the converter
        ''' understands to _zone and to the node and element counters. It then writes the pairs back
        ''' as ZONE name=value pairs separated by single spaces, dropping the commas.
        ''' </summary>
        Private Sub ConvertOneLineZoneBlock(ByVal strOneLine As String, ByVal sw As StreamWriter)
            Dim result As String = GetRecordKeyword(RecordKeywords.ZONE)

            Dim finishedParsing As Boolean = strOneLine.Length = 0
            While finishedParsing = False
                ' Each pair needs an '='; without one, Substring(0, -1) throws.
                Dim index As Integer = strOneLine.IndexOf("=")
                Dim param As String = Trim(strOneLine.Substring(0, index))
                strOneLine = Trim(strOneLine.Substring(index + 1))

                Dim data As String = ""
                If strOneLine.Length > 0 Then
                    ' A quoted value may hold spaces, commas and '='. The quotes are dropped here,
                    ' and only T gets them back on output.
                    If strOneLine(0) = """" Then
                        index = strOneLine.IndexOf("""", 1)
                        If index <> -1 Then
                            data = strOneLine.Substring(1, index - 1)
                            strOneLine = strOneLine.Substring(index + 1)
                        Else
                            data = strOneLine.Substring(1, strOneLine.Length - 1)
                            strOneLine = ""
                        End If

                    ElseIf strOneLine(0) = "(" Then
                        ' Parenthesised values lose their parentheses, so
                        ' VARLOCATION=([3]=CELLCENTERED) is written as
                        ' VARLOCATION=[3]=CELLCENTERED.
                        index = strOneLine.IndexOf(")", 1)
                        If index <> -1 Then
                            data = strOneLine.Substring(1, index - 1)
                            strOneLine = strOneLine.Substring(index + 1)
                        Else
                            data = strOneLine.Substring(1, strOneLine.Length - 1)
                            strOneLine = ""
                        End If

                    ElseIf strOneLine.Contains(" ") OrElse strOneLine.Contains(",") Then
                        ' An unquoted value ends at the first space or comma.
                        Dim delim() As String = {" ", ","}
                        Dim array As String() = strOneLine.Split(delim, StringSplitOptions.RemoveEmptyEntries)
                        data = array(0)
                        strOneLine = strOneLine.Substring(data.Length)

                    Else
                        data = strOneLine
                        strOneLine = ""
                    End If

                    strOneLine = Trim(strOneLine)
                    If strOneLine.StartsWith(",") Then
                        strOneLine = strOneLine.Substring(1)
                    End If

                    strOneLine = Trim(strOneLine)
                End If

                ' Parsing ends when nothing is left, or when a quote or parenthesis was never
                ' closed (index -1).
                If index = -1 OrElse strOneLine = "" Then
                    finishedParsing = True
                End If

                ' Parameter names are compared case-sensitively. N and NODES both set the node
                ' count.
                If param = GetZoneParameterKeyword(ZoneParameterKeywords.N) OrElse param = GetZoneParameterKeyword(ZoneParameterKeywords.NODES) Then
                    If Integer.TryParse(data, _nodeCount) = False Then
                        Throw New IO.InvalidDataException(".DAT file contains invalid zone block node count {" + strOneLine + "}")
                    End If
                ElseIf param = GetZoneParameterKeyword(ZoneParameterKeywords.E) OrElse param = GetZoneParameterKeyword(ZoneParameterKeywords.ELEMENTS) Then
                    If Integer.TryParse(data, _elementCount) = False Then
                        Throw New IO.InvalidDataException(".DAT file contains invalid zone block element count {" + strOneLine + "}")
                    End If
                ElseIf param = GetZoneParameterKeyword(ZoneParameterKeywords.ET) Then
                    ' Enum.IsDefined with a string is case-sensitive, so ET must spell an
                    ' ELEMENT_TYPE name exactly.
                    If System.Enum.IsDefined(GetType(Geometry.Zoned.ELEMENT_TYPE), data) = True Then
                        _zone.ElementType = CType(System.Enum.Parse(GetType(Geometry.Zoned.ELEMENT_TYPE), data), Geometry.Zoned.ELEMENT_TYPE)
                    Else
                        Throw New IO.InvalidDataException(".DAT file contains invalid zone block edge type {" + strOneLine + "}")
                    End If

                ElseIf param = GetZoneParameterKeyword(ZoneParameterKeywords.ZONETYPE) Then
                    ' ORDERED is accepted but has no case, so the element type stays as it was
                    ' (TRIANGLE by default).
                    If System.Enum.IsDefined(GetType(ZoneTypeKeywords), data) = True Then
                        Select Case CType(System.Enum.Parse(GetType(ZoneTypeKeywords), data), ZoneTypeKeywords)
                            Case ZoneTypeKeywords.FEBRICK
                                _zone.ElementType = Geometry.Zoned.ELEMENT_TYPE.BRICK
                            Case ZoneTypeKeywords.FELINESEG
                                _zone.ElementType = Geometry.Zoned.ELEMENT_TYPE.LINESEG
                            Case ZoneTypeKeywords.FEPOLYGON
                                _zone.ElementType = Geometry.Zoned.ELEMENT_TYPE.POLYGON
                            Case ZoneTypeKeywords.FEPOLYHEDRAL
                                _zone.ElementType = Geometry.Zoned.ELEMENT_TYPE.POLYHEDRAL
                            Case ZoneTypeKeywords.FEQUADRILATERAL
                                _zone.ElementType = Geometry.Zoned.ELEMENT_TYPE.QUADRILATERAL
                            Case ZoneTypeKeywords.FETETRAHEDRON
                                _zone.ElementType = Geometry.Zoned.ELEMENT_TYPE.TETRAHEDRON
                            Case ZoneTypeKeywords.FETRIANGLE
                                _zone.ElementType = Geometry.Zoned.ELEMENT_TYPE.TRIANGLE
                        End Select
                    Else
                        Throw New IO.InvalidDataException(".DAT file contains invalid zone block edge type {" + strOneLine + "}")
                    End If

                ElseIf param = GetZoneParameterKeyword(ZoneParameterKeywords.T) Then


                    ' The FOS check looks only at the text after T's value, so FOS must follow T
                    ' on the line. Zones of a non-transient problem and FOS zones are untimed:
                    ' "Soil TIME=5" gives both FullTitle and the output T as "Soil".
                    If strOneLine.Contains(GetZoneParameterKeyword(ZoneParameterKeywords.FOS) + "=") OrElse _svDataSource.TransientProblem = False Then

                        Dim i As Integer = data.LastIndexOf(ZONE_TIME_STEP_SUBSECTION)
                        If i < 0 Then
                            _zone.FullTitle = data
                        Else
                            ' i - 1 drops the character before TIME=, normally the separating
                            ' space.
                            _zone.FullTitle = Trim(data.Substring(0, i - 1))
                            data = _zone.FullTitle
                        End If

                        _zone.HasTimeIndex = False

                    Else

                        ' Transient zone: "Soil TIME=12.5" gives FullTitle "Soil", adds time 12.5
                        ' to the available list once, and keeps the whole text in the output. A
                        ' time that does not parse throws.
                        If data.Contains(ZONE_TIME_STEP_SUBSECTION) Then

                            Dim i As Integer = data.LastIndexOf(ZONE_TIME_STEP_SUBSECTION)
                            _zone.FullTitle = Trim(data.Substring(0, i - 1))

                            Dim time_step_as_text As String = Trim(data.Substring(i + ZONE_TIME_STEP_SUBSECTION.Length, data.Length - i - ZONE_TIME_STEP_SUBSECTION.Length))
                            If Double.TryParse(time_step_as_text, _zone.CurrentTime) = True Then
                                If _availableTimeSteps.Contains(_zone.CurrentTime) = False Then
                                    _availableTimeSteps.Add(_zone.CurrentTime)
                                End If
                            Else
                                Throw New IO.InvalidDataException(".DAT file contains invalid time step {" + strOneLine + "}")
                            End If

                            _zone.HasTimeIndex = True
                        Else
                            _zone.FullTitle = data
                            _zone.HasTimeIndex = False
                        End If

                    End If

                    'Calculate RegionName/LayerName combination
                    Dim indexOfLayerNumberSubSection As Integer = _zone.FullTitle.ToUpper.LastIndexOf(LAYER_NUMBER_SUBSECTION)
                    ' Only 3D zones are split into region and layer: "Clay/Layer 3" gives region
                    ' "Clay", layer "Layer 3" and number 3. A title that starts with "/LAYER "
                    ' (index 0) is not split.
                    If _zone.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso indexOfLayerNumberSubSection > 0 Then
                        _zone.LayerName = _zone.FullTitle.Substring(indexOfLayerNumberSubSection + 1)
                        _zone.RegionName = _zone.FullTitle.Substring(0, indexOfLayerNumberSubSection)
                        If Integer.TryParse(_zone.FullTitle.Substring(indexOfLayerNumberSubSection + LAYER_NUMBER_SUBSECTION.Length), _zone.LayerNumber) Then
                            _availableLayerCount = Math.Max(_availableLayerCount, _zone.LayerNumber)
                        Else
                            ' A layer that is not a number gets 0 and does not change the layer
                            ' count.
                            _zone.LayerNumber = 0
                        End If
                    Else
                        ' Nothing rather than empty, so RegionLayerName returns just the region.
                        _zone.LayerName = Nothing
                        _zone.RegionName = _zone.FullTitle
                        _zone.LayerNumber = 1
                    End If

                    If _availableRegionLayers.Contains(_zone.RegionLayerName) = False Then
                        _availableRegionLayers.Add(_zone.RegionLayerName)
                    End If

                ElseIf param = GetZoneParameterKeyword(ZoneParameterKeywords.FOS) Then
                    _zone.FOSName = data

                ElseIf param = GetZoneParameterKeyword(ZoneParameterKeywords.VARSHARELIST) Then
                    ' A zone that shares variables or connectivity stops the conversion with an
                    ' InvalidDataException.
                    Throw New IO.InvalidDataException("Converters do not support " + GetZoneParameterKeyword(ZoneParameterKeywords.VARSHARELIST) + " {" + strOneLine + "}")

                ElseIf param = GetZoneParameterKeyword(ZoneParameterKeywords.CONNECTIVITYSHAREZONE) Then
                    Throw New IO.InvalidDataException("Converters do not support " + GetZoneParameterKeyword(ZoneParameterKeywords.CONNECTIVITYSHAREZONE) + " {" + strOneLine + "}")

                End If

                ' Only T is quoted again; other values, including ones read in quotes, are written
                ' bare.
                If param = GetZoneParameterKeyword(ZoneParameterKeywords.T) Then
                    result = result + " " + param + "=""" + data + """"
                Else
                    result = result + " " + param + "=" + data
                End If

            End While

            sw.WriteLine(result)
        End Sub


#Region "Data Lines"
        ''' <summary>
        ''' Handles one numeric row of the last accepted zone. The first NodeCount rows are node
        ''' rows, rewritten column by column according to the conversion flags. The next
        ''' ElementCount rows are element rows, which are checked and optionally given surface IDs.
        ''' </summary>
        Private Sub ConvertOneLineDataBlock(ByVal strOneLine As String, ByVal sw As StreamWriter)

            Dim result As String = DATFILE
            Dim returnString As String = ""
            Dim strNode_CoordCode As String = ""

            With _zones(_zones.Count - 1)

                If _nodeEntry < .NodeCount Then

                    ' Split on spaces only; tabs are not separators.
                    Dim data As String() = strOneLine.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)

                    'Save a copy (before making changes)
                    If _conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_SKEMPTONBODYLOADSTAGE1) Then
                        ' The key is the raw coordinate text joined without a separator, so '1.5'
                        ' and '2.0' give '1.52.0' in 2D. Nodes match across stages only when their
                        ' coordinate text is identical.
                        strNode_CoordCode = data(0)
                        If .SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION OrElse .SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                            strNode_CoordCode &= data(1)
                        End If
                        If .SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                            strNode_CoordCode &= data(2)
                        End If
                    End If

                    ' Stage 2 keeps each node's first ue and writes 0 in its place. Stage 3 and
                    ' later write ue minus the stored value, or 0 when the difference is not
                    ' positive; ue is left as read when it is not positive or the node was not
                    ' seen at stage 2. Example: with 3.5 stored, a later 5.0 gives 1.5.
                    If _conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_SKEMPTONBODYLOADSTAGE1) AndAlso .StageNumber = 2 Then

                        If _indexOfue < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable ue")
                        If _SkemptonBodyLoadUEMap.ContainsKey(strNode_CoordCode) = False Then
                            _SkemptonBodyLoadUEMap.Add(strNode_CoordCode, data(_indexOfue))
                        End If

                        data(_indexOfue) = "0.0000"

                    ElseIf _conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_SKEMPTONBODYLOADSTAGE1) AndAlso .StageNumber > 2 Then
                        'THis fix is to obtain correct UE value at stage 3 and onwards
                        If _indexOfue < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable ue")

                        If CDbl(data(_indexOfue)) > 0.0 Then

                            If _SkemptonBodyLoadUEMap.ContainsKey(strNode_CoordCode) = True Then

                                Dim usweDiff As Double = CDbl(data(_indexOfue)) - CDbl(_SkemptonBodyLoadUEMap(strNode_CoordCode))
                                If usweDiff > 0.0 Then
                                    ' G11 writes up to eleven significant digits.
                                    data(_indexOfue) = "  " + (usweDiff).ToString("G11") + "     "
                                Else
                                    data(_indexOfue) = "0.0000"
                                End If
                            End If
                        End If
                    End If

                    ' From here at most one rewrite applies per row, tried in this order:
                    ' non-constant centrifuge, constant centrifuge, hp from initial water, hp from
                    ' static water, hp from the deformed static map, plain initial hp, total
                    ' stress. Each uses ue as left by the Skempton step above.
                    If (ConversionTypeList.Contains(CONVERSION_TYPE.SVCORE_CENTRIFUGENONCONSTANT)) Then
                        If _indexOfYm < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable Ym")
                        If _indexOfue < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable ue")
                        If _indexOfuw < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable uw")
                        ' uw is recomputed from the deformed Y column (Ym), the constant of the
                        ' initial head condition and ue. The constant variant below passes 0 for
                        ' the last two arguments.
                        Dim InitWaterNodeSet As SYMENIAInitialConditions.INITIAL_CONDITIONS = _svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1)
                        data(_indexOfuw) = "  " + SecondaryVariableCalculations.CalculateUWFromCentrifuge(
                        CDbl(data(_indexOfYm)),
                       InitWaterNodeSet.ICConstant,
                       CDbl(data(_indexOfue)),
                       _svDataSource.GlobalModelSettings.ModelSettings(_svDataSource.GlobalModelSettings.UnitType),
                       _svDataSource.GlobalModelSettings.ModelSettings.N_Centrifuge,
                       _svDataSource.GlobalModelSettings.ModelSettings.Alpha_Centrifuge,
                       _svDataSource.Get1DBottomPoint.Value).ToString("G11") + "     "
                    ElseIf (ConversionTypeList.Contains(CONVERSION_TYPE.SVCORE_CENTRIFUGECONSTANT)) Then
                        If _indexOfYm < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable Ym")
                        If _indexOfue < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable ue")
                        If _indexOfuw < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable uw")
                        Dim InitWaterNodeSet As SYMENIAInitialConditions.INITIAL_CONDITIONS = _svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1)
                        data(_indexOfuw) = "  " + SecondaryVariableCalculations.CalculateUWFromCentrifuge(
                        CDbl(data(_indexOfYm)),
                       InitWaterNodeSet.ICConstant,
                       CDbl(data(_indexOfue)),
                       _svDataSource.GlobalModelSettings.ModelSettings(_svDataSource.GlobalModelSettings.UnitType),
                       _svDataSource.GlobalModelSettings.ModelSettings.N_Centrifuge,
                       0.0,
                       0.0).ToString("G11") + "     "
                    ElseIf _conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_READHPFROMINITWATER) AndAlso _conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_CALCULATEHPFROMINITHPANDUE) Then
                        If _indexOfue < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable ue")
                        If _indexOfhp < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable hp")
                        If _InitHPMap Is Nothing Then Throw New IO.InvalidDataException("Cannot find the " + GlobalSettings.strInitWaterNode + " file")

                        Dim HPFromInitWater As Double
                        ' Head column 0 of the map entry is used here; the static branch below
                        ' reads head column 1 from the same map.
                        HPFromInitWater = Get_HPFromNodeCoordinates(data, 0)

                        data(_indexOfhp) = SecondaryVariableCalculations.CalculateHPFromInitHPandUE(CDbl(data(_indexOfue)),
                                                                                                _svDataSource.GlobalModelSettings.ModelSettings(_svDataSource.GlobalModelSettings.UnitType),
                                                                                                HPFromInitWater).ToString("G11")

                    ElseIf _conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_READHPFROMSTATICWATER) AndAlso _conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_CALCULATEHPFROMSTATICHPANDUE) Then
                        If _indexOfue < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable ue")
                        If _indexOfhp < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable hp")
                        If _InitHPMap Is Nothing Then Throw New IO.InvalidDataException("Cannot find the " + GlobalSettings.strInitWaterNode + " file")

                        Dim HPFromStaticWater As Double
                        HPFromStaticWater = Get_HPFromNodeCoordinates(data, 1)

                        data(_indexOfhp) = SecondaryVariableCalculations.CalculateHPFromInitHPandUE(CDbl(data(_indexOfue)),
                                                                                                _svDataSource.GlobalModelSettings.ModelSettings(_svDataSource.GlobalModelSettings.UnitType),
                                                                                                HPFromStaticWater).ToString("G11")

                    ElseIf _conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_READHPFROMDEFORMEDSTATICPZ) AndAlso _conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_CALCULATEHPFROMDEFORMEDSTATICHPANDUE) Then

                        ' The feature is reloaded only when the zone's time index differs from the
                        ' cached one. A failed load leaves hp unchanged for every row until the
                        ' time index changes.
                        If _currentTimeIndexForDeformedStaticHPMap <> .CurrentTimeIndex Then
                            If PWP.LoadOneFeatureFromDeformedStaticHPMap(_DeformedStaticHPMap, .CurrentTime, _currentFeatureForDeformedStaticHPMap) = False Then
                                _currentFeatureForDeformedStaticHPMap = Nothing
                            End If
                            _currentTimeIndexForDeformedStaticHPMap = .CurrentTimeIndex
                        End If

                        If _indexOfue < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable ue")
                        If _indexOfhp < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable hp")
                        If _DeformedStaticHPMap Is Nothing Then Throw New IO.InvalidDataException("Cannot find the " + GlobalSettings.strDeformedStaticPZ + " file")
                        If _currentFeatureForDeformedStaticHPMap IsNot Nothing Then

                            Dim HPFromDeformedStaticWater As Double
                            HPFromDeformedStaticWater = Get_HPFromDeformedNodeCoordinates(data, .CurrentTime)

                            data(_indexOfhp) = SecondaryVariableCalculations.CalculateHPFromInitHPandUE(CDbl(data(_indexOfue)),
                                                                                                    _svDataSource.GlobalModelSettings.ModelSettings(_svDataSource.GlobalModelSettings.UnitType),
                                                                                                    HPFromDeformedStaticWater).ToString("G11")

                        End If

                    ElseIf _conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_READHPFROMINITWATER) AndAlso ((_svDataSource.TransientProblem = False AndAlso .StageNumber = 1) OrElse (_svDataSource.TransientProblem AndAlso .CurrentTimeIndex = 0)) Then

                        ' Plain replacement with the stored initial head, limited to stage 1 of a
                        ' non-transient run or the first time index of a transient one. A node
                        ' with no stored point within 0.0001 gets 0.
                        If _indexOfhp < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable hp")
                        If _InitHPMap Is Nothing Then Throw New IO.InvalidDataException("Cannot find the " + GlobalSettings.strInitWaterNode + " file")

                        Dim dblHP As Double
                        dblHP = Get_HPFromNodeCoordinates(data, 0)
                        data(_indexOfhp) = "  " + (dblHP).ToString("G11") + "     "

                    ElseIf _conversionTypeList.Contains(CONVERSION_TYPE.SVCORE_CALCULATETOTSTRESSFROMPWPANDEFFSTRESS) Then

                        ' Total stress is effective stress plus uw, written into the
                        ' effective-stress column (now named sx, sy or sz). For example, 50 + 10
                        ' gives 60, while -120 + 30 = -90 is not positive and leaves the value as
                        ' read.
                        If _indexOfuw < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable uw")
                        If _indexOfsxEff < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable sxEff")
                        If _indexOfsyEff < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable syEff")
                        If _indexOfszEff < 0 Then Throw New IO.InvalidDataException(result + " does not contain the variable szEff")

                        Dim dblStressx As Double
                        dblStressx = CDbl(data(_indexOfsxEff)) + CDbl(data(_indexOfuw))
                        If dblStressx > 0.0 Then
                            data(_indexOfsxEff) = dblStressx.ToString("G11")
                        End If
                        Dim dblStressy As Double
                        dblStressy = CDbl(data(_indexOfsyEff)) + CDbl(data(_indexOfuw))
                        If dblStressy > 0.0 Then
                            data(_indexOfsyEff) = dblStressy.ToString("G11")
                        End If
                        Dim dblStressz As Double
                        dblStressz = CDbl(data(_indexOfszEff)) + CDbl(data(_indexOfuw))
                        If dblStressz > 0.0 Then
                            data(_indexOfszEff) = dblStressz.ToString("G11")
                        End If
                    End If

                    ' Rejoined with single spaces. The column count must equal the zone's variable
                    ' count or the row throws, after _nodeEntry has already advanced.
                    Dim idx As Integer = 0
                    For Each value As String In data
                        If String.IsNullOrEmpty(returnString) = False Then
                            returnString &= " "
                        End If

                        returnString &= value

                        idx += 1
                    Next
                    _nodeEntry += 1
                    If idx <> .Variables.Count Then
                        Throw New IO.InvalidDataException(DATFILE + " node data list does not match the variables count {" + strOneLine + "}")
                    End If

                ElseIf _elementEntry < .ElementCount Then
                    ' Element rows keep their text. Every token must be an integer except ':',
                    ' which marks surface IDs already present.
                    returnString = strOneLine
                    Dim bIncludeSurfaceInfo As Boolean = False
                    Dim iIndexCount As Integer = 0
                    For Each value As String In strOneLine.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
                        If value = ":" Then
                            bIncludeSurfaceInfo = True
                        Else
                            Dim iTryParse As Integer = 0
                            If Integer.TryParse(value, iTryParse) = False Then
                                Throw New IO.InvalidDataException(DATFILE + " contains invalid node index {" + strOneLine + "}")
                            End If
                            iIndexCount += 1
                        End If
                    Next
                    ' Appends four IDs for this element: element entry 2 reads positions 8 to 11
                    ' of this zone's list, whatever the element type.
                    If _surfaceIDLookup IsNot Nothing Then
                        If bIncludeSurfaceInfo = False Then
                            Dim iZoneIndex As Integer = _zones.Count - 1
                            returnString = returnString & " : " & _surfaceIDLookup(iZoneIndex)(_elementEntry * 4 + 0) & " " &
                                _surfaceIDLookup(iZoneIndex)(_elementEntry * 4 + 1) & " " &
                                _surfaceIDLookup(iZoneIndex)(_elementEntry * 4 + 2) & " " &
                                _surfaceIDLookup(iZoneIndex)(_elementEntry * 4 + 3)
                        End If
                    End If
                    _elementEntry += 1
                    ' The count excludes ':' and any appended IDs. A triangle row needs 3 tokens,
                    ' or 6 when it carries its 3 surface IDs.
                    If iIndexCount <> .ElementNodeCount AndAlso iIndexCount <> .ElementNodeCount + .ElementFaceCount Then
                        Throw New IO.InvalidDataException(DATFILE + " element face count does not match the variables count {" + strOneLine + "}")
                    End If
                End If
            End With
            ' Only a zone declared with no nodes and no elements gets here with both counts used
            ' up, and its first row then writes an empty line.
            sw.WriteLine(returnString)
        End Sub

        ''' <summary>
        ''' Finds the nearest point in the KD-tree to the row's coordinates and accepts it only if
        ''' each used coordinate is within 0.0001 of the stored text; otherwise it returns 0.
        ''' intHPIndex picks a head column after the coordinates: in 2D, an entry {x, y, h0, h1}
        ''' gives h0 for 0 and h1 for 1. The row's first columns must be the coordinates.
        ''' </summary>
        Private Function Get_HPFromNodeCoordinates(ByVal data As String(), ByVal intHPIndex As Integer) As Double
            If _svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Dim dblY As Double = CDbl(data(0).Trim)
                Dim tntnearestNodeIndex As Integer
                Dim dblXnN, dblYnN, dblznN As Double
                ' Unused axes are queried as 0, matching how BuildHPMapNodeByCoordLookup inserted
                ' them.
                _HPMapNodeByCoords.FindNearest(0, dblY, 0, dblXnN, dblYnN, dblznN, tntnearestNodeIndex)
                Dim lstTarget As List(Of String) = _InitHPMap(tntnearestNodeIndex)

                If Math.Abs(dblY - CDbl(lstTarget(0).Trim)) < 0.0001 Then
                    Return CDbl(lstTarget(1 + intHPIndex).Trim)
                End If

            ElseIf _svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Dim dblX As Double = CDbl(data(0).Trim)
                Dim tntnearestNodeIndex As Integer
                Dim dblXnN, dblYnN, dblznN As Double
                _HPMapNodeByCoords.FindNearest(dblX, 0, 0, dblXnN, dblYnN, dblznN, tntnearestNodeIndex)
                Dim lstTarget As List(Of String) = _InitHPMap(tntnearestNodeIndex)
                If Math.Abs(dblX - CDbl(lstTarget(0).Trim)) < 0.0001 Then
                    Return CDbl(lstTarget(1 + intHPIndex).Trim)
                End If
            ElseIf _svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Dim dblX As Double = CDbl(data(0).Trim)
                Dim dblY As Double = CDbl(data(1).Trim)
                Dim dblZ As Double = CDbl(data(2).Trim)
                Dim tntnearestNodeIndex As Integer
                Dim dblXnN, dblYnN, dblznN As Double
                _HPMapNodeByCoords.FindNearest(dblX, dblY, dblZ, dblXnN, dblYnN, dblznN, tntnearestNodeIndex)
                Dim lstTarget As List(Of String) = _InitHPMap(tntnearestNodeIndex)
                If Math.Abs(dblX - CDbl(lstTarget(0).Trim)) < 0.0001 AndAlso Math.Abs(dblY - CDbl(lstTarget(1).Trim)) < 0.0001 AndAlso Math.Abs(dblZ - CDbl(lstTarget(2).Trim)) < 0.0001 Then
                    Return CDbl(lstTarget(3 + intHPIndex).Trim)
                End If
            Else
                ' Two-coordinate path, also taken by system types other than the three checked
                ' above.
                Dim dblX As Double = CDbl(data(0).Trim)
                Dim dblY As Double = CDbl(data(1).Trim)
                Dim tntnearestNodeIndex As Integer
                Dim dblXnN, dblYnN, dblznN As Double
                _HPMapNodeByCoords.FindNearest(dblX, dblY, 0, dblXnN, dblYnN, dblznN, tntnearestNodeIndex)
                Dim lstTarget As List(Of String) = _InitHPMap(tntnearestNodeIndex)
                If Math.Abs(dblX - CDbl(lstTarget(0).Trim)) < 0.0001 AndAlso Math.Abs(dblY - CDbl(lstTarget(1).Trim)) < 0.0001 Then
                    Return CDbl(lstTarget(2 + intHPIndex).Trim)
                End If
            End If
            Return 0
        End Function
        ''' <summary>
        ''' Gets the head at the row's position from the feature loaded for the zone's time. Only
        ''' the two-coordinate path queries the feature, reading the first two columns as x and y.
        ''' </summary>
        Private Function Get_HPFromDeformedNodeCoordinates(ByVal data As String(), ByVal dblDATTime As Double) As Double
            If _svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Dim dblY As Double = CDbl(data(0).Trim)

            ElseIf _svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Dim dblX As Double = CDbl(data(0).Trim)
                Dim dblY As Double = CDbl(data(1).Trim)
                Dim dblZ As Double = CDbl(data(2).Trim)


            Else
                Dim dblX As Double = CDbl(data(0).Trim)
                Dim dblY As Double = CDbl(data(1).Trim)

                Return PWP.GetHPFromDeformedPZLine(dblX, dblY, _currentFeatureForDeformedStaticHPMap)

            End If
            Return 0
        End Function
#End Region

        Private Sub ConvertEnd()
        End Sub

#End Region

        Private Enum FileState
            HEADER
            ZONE
            DATA
        End Enum

        ''' <summary>
        ''' Describes one zone as declared by its ZONE line: title, coordinate layout, region and
        ''' layer, stage, time and element type. It also holds capacity totals from which the node
        ''' and element counts are derived.
        ''' </summary>
        Private Class ZoneState

#Region "Tables"

            ''' <summary>
            ''' Its 24 entries give bricks an ElementIndexCount of 24; with six faces that is four
            ''' per face in ElementTypeCount.
            ''' </summary>
            Private BRICK_QUAD_INDEX_ORDER() As Integer =
                {7, 6, 5, 4,
                 0, 1, 2, 3,
                 7, 3, 2, 6,
                 0, 4, 5, 1,
                 1, 5, 6, 2,
                 3, 7, 4, 0}

            ''' <summary>
            ''' Its length, 6, is the brick face count.
            ''' </summary>
            Private BRICK_QUAD_FACE_ORDER() As Integer =
                {5,
                 4,
                 3,
                 2,
                 1,
                 0}

            ''' <summary>
            ''' 8 entries for 4 faces, which gives 2 per face.
            ''' </summary>
            Private QUADRILATERAL_EDGE_INDEX_ORDER() As Integer =
                {0, 1,
                 1, 2,
                 2, 3,
                 3, 0}

            ''' <summary>
            ''' Its length, 4, serves as both the node count and the face count of a quadrilateral.
            ''' </summary>
            Private QUADRILATERAL_EDGE_FACE_ORDER() As Integer =
                {3,
                 2,
                 1,
                 0}
            Private QUADRILATERAL_TRIANGLE_INDEX_ORDER() As Integer =
                {0, 1, 2,
                 2, 3, 0}

            ''' <summary>
            ''' 12 entries for 4 faces, which gives 3 per face.
            ''' </summary>
            Private TETRAHEDRON_TRIANGLE_INDEX_ORDER() As Integer =
                {0, 1, 2,
                 0, 3, 1,
                 0, 2, 3,
                 3, 2, 1}

            Private TETRAHEDRON_TRIANGLE_FACE_ORDER() As Integer =
                {3,
                 2,
                 1,
                 0}

            ''' <summary>
            ''' 6 entries for 3 faces, which gives 2 per face.
            ''' </summary>
            Private TRIANGLE_EDGE_INDEX_ORDER() As Integer =
                {0, 1,
                 0, 2,
                 2, 1}

            ''' <summary>
            ''' Its length, 3, gives triangles 3 nodes and 3 faces, so a triangle element row holds
            ''' 3 or 6 integers.
            ''' </summary>
            Private TRIANGLE_EDGE_FACE_ORDER() As Integer =
                {2,
                 1,
                 0}
            Private LINESEG_EDGE_INDEX_ORDER() As Integer =
                {0, 1}


            ''' <summary>
            ''' Its length, 2, is used as both the node count and the face count of a line segment.
            ''' </summary>
            Private LINESEG_EDGE_FACE_ORDER() As Integer =
                {0,
                 1}
#End Region

            Private _fullTitle As String = ""
            ''' <summary>
            ''' Set by FindSystemType from the variable names; NULL until then.
            ''' </summary>
            Private _systemType As SYMENIA.SVSFEModels.GeneralDEF.SYSTEM_TYPE = GeneralDEF.SYSTEM_TYPE.NULL


#Region "Ten obligatory Variables"

            ''' <summary>
            ''' Copy of the converter's variable names, taken when the ZONE line is read.
            ''' </summary>
            Private _variables As New List(Of String)

            Private _indexX As Integer = -1
            Private _indexY As Integer = -1
            Private _indexZ As Integer = -1

            Private _indexXM As Integer = -1
            Private _indexYM As Integer = -1
            Private _indexZM As Integer = -1
            Private _hasDeformedCoordinates As Boolean = False
#End Region

#Region "Region/Layer ID"

            Private _regionName As String = ""
            Private _layerName As String = ""
            ''' <summary>
            ''' -1 until the T parameter is parsed. After that it is 1 for zones that are not split,
            ''' the parsed number, or 0.
            ''' </summary>
            Private _layerNumber As Integer = -1
            ''' <summary>
            ''' -1 until ProcessNewZone assigns a stage.
            ''' </summary>
            Private _stageNumber As Integer = -1

#End Region

#Region "Parameters"
            Private _hasTimeIndex As Boolean = False
            Private _currentTime As Double = 0
            ''' <summary>
            ''' -1 before ProcessNewZone runs, and also for zones accepted before any timed zone has
            ''' been read.
            ''' </summary>
            Private _currentTimeIndex As Integer = -1
            Private _fosName As String = ""
            ''' <summary>
            ''' Used when the ZONE line has neither ET nor a mapped ZONETYPE.
            ''' </summary>
            Private _elementType As Geometry.Zoned.ELEMENT_TYPE = Geometry.Zoned.ELEMENT_TYPE.TRIANGLE

#End Region

            'Dynamic array capacity
            Private _variableDataCapacity As Integer = 0
            ''' <summary>
            ''' Capacity totals rather than counts: nodes times variables, and elements times
            ''' element nodes. NodeCount and ElementCount divide them back.
            ''' </summary>
            Private _elementDataCapacity As Integer = 0

            Public Sub New()
                MyBase.New()
            End Sub
            Public Sub New(ByVal z As ZoneState)
                MyBase.New()
                MemberCopy(z)
            End Sub

            ''' <summary>
            ''' Example output: "Soil" Time index 0 {5} {TRIANGLE:10N:8E:5V}. The braces are passed
            ''' as arguments because literal braces would be read as format items.
            ''' </summary>
            Public Overrides Function ToString() As String
                Dim strCurrent As String = ""
                If _hasTimeIndex Then
                    strCurrent = "Time index " + _currentTimeIndex.ToString + " {" + _currentTime.ToString + "}"
                Else
                    strCurrent = "Stage# " + _stageNumber.ToString

                End If
                Return String.Format("""{0}"" {1} {2}{3}:{4}N:{5}E:{6}V{7}", _fullTitle, strCurrent, "{", _elementType, NodeCount.ToString, ElementCount.ToString, Variables.Count.ToString, "}")
            End Function

            ''' <summary>
            ''' Tries a case-insensitive exact match first, then the first name that starts with
            ''' var, and returns -1 when neither matches. Trying exact first means "X" finds X even
            ''' when "XOriginal" or "Xm" comes earlier in the list.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()> Default Public ReadOnly Property VariableIndex(ByVal var As String) As Integer
                Get

                    'then look for the exact match
                    Dim i As Integer
                    For i = 0 To _variables.Count - 1
                        If String.Compare(_variables(i), var, True) = 0 Then
                            Return i
                        End If
                    Next

                    'then look for part string
                    For i = 0 To _variables.Count - 1
                        If _variables(i).StartsWith(var, StringComparison.InvariantCultureIgnoreCase) Then
                            Return i
                        End If
                    Next
                    Return -1
                End Get
            End Property

            <Xml.Serialization.XmlIgnore()> Public ReadOnly Property HasDeformedCoordinates() As Boolean
                Get
                    Return _hasDeformedCoordinates
                End Get
            End Property

            ''' <summary>
            ''' Nodes per element: 8 for bricks, otherwise the length of the face-order table
            ''' (LINESEG 2, QUADRILATERAL 4, TETRAHEDRON 4, TRIANGLE 3). Other types, such as
            ''' POLYGON, throw, which also makes Capacity and ElementCount throw.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()> Public ReadOnly Property ElementNodeCount() As Integer
                Get
                    Select Case _elementType
                        Case Geometry.Zoned.ELEMENT_TYPE.HEXAHEDRON, Geometry.Zoned.ELEMENT_TYPE.BRICK
                            Return 8
                        Case Geometry.Zoned.ELEMENT_TYPE.LINESEG
                            Return LINESEG_EDGE_FACE_ORDER.Length
                        Case Geometry.Zoned.ELEMENT_TYPE.QUADRILATERAL
                            Return QUADRILATERAL_EDGE_FACE_ORDER.Length
                        Case Geometry.Zoned.ELEMENT_TYPE.TETRAHEDRON
                            Return TETRAHEDRON_TRIANGLE_FACE_ORDER.Length
                        Case Geometry.Zoned.ELEMENT_TYPE.TRIANGLE
                            Return TRIANGLE_EDGE_FACE_ORDER.Length
                        Case Else
                            Throw New IO.InvalidDataException("Not implemented")
                    End Select
                End Get
            End Property
            ''' <summary>
            ''' Faces per element: 6 for bricks; each other type has as many faces as nodes.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()> Public ReadOnly Property ElementFaceCount() As Integer
                Get
                    Select Case _elementType
                        Case Geometry.Zoned.ELEMENT_TYPE.HEXAHEDRON, Geometry.Zoned.ELEMENT_TYPE.BRICK
                            Return BRICK_QUAD_FACE_ORDER.Length
                        Case Geometry.Zoned.ELEMENT_TYPE.LINESEG
                            Return LINESEG_EDGE_FACE_ORDER.Length
                        Case Geometry.Zoned.ELEMENT_TYPE.QUADRILATERAL
                            Return QUADRILATERAL_EDGE_FACE_ORDER.Length
                        Case Geometry.Zoned.ELEMENT_TYPE.TETRAHEDRON
                            Return TETRAHEDRON_TRIANGLE_FACE_ORDER.Length
                        Case Geometry.Zoned.ELEMENT_TYPE.TRIANGLE
                            Return TRIANGLE_EDGE_FACE_ORDER.Length
                        Case Else
                            Throw New IO.InvalidDataException("Not implemented")
                    End Select
                End Get
            End Property
            ''' <summary>
            ''' Returns the zone's own array, so writing into it changes the result of later calls
            ''' on this zone.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()> Public ReadOnly Property ElementFaceOrder() As Integer()
                Get
                    Select Case _elementType
                        Case Geometry.Zoned.ELEMENT_TYPE.HEXAHEDRON, Geometry.Zoned.ELEMENT_TYPE.BRICK
                            Return BRICK_QUAD_FACE_ORDER
                        Case Geometry.Zoned.ELEMENT_TYPE.QUADRILATERAL
                            Return QUADRILATERAL_EDGE_FACE_ORDER
                        Case Geometry.Zoned.ELEMENT_TYPE.TETRAHEDRON
                            Return TETRAHEDRON_TRIANGLE_FACE_ORDER
                        Case Geometry.Zoned.ELEMENT_TYPE.TRIANGLE
                            Return TRIANGLE_EDGE_FACE_ORDER
                        Case Geometry.Zoned.ELEMENT_TYPE.LINESEG
                            Return LINESEG_EDGE_FACE_ORDER
                        Case Else
                            Throw New IO.InvalidDataException("Not implemented")
                    End Select
                End Get
            End Property

            <Xml.Serialization.XmlIgnore()> Public ReadOnly Property ElementIndexCount() As Integer
                Get
                    Select Case _elementType
                        Case Geometry.Zoned.ELEMENT_TYPE.HEXAHEDRON, Geometry.Zoned.ELEMENT_TYPE.BRICK
                            Return BRICK_QUAD_INDEX_ORDER.Length
                        Case Geometry.Zoned.ELEMENT_TYPE.LINESEG
                            Return LINESEG_EDGE_INDEX_ORDER.Length
                        Case Geometry.Zoned.ELEMENT_TYPE.QUADRILATERAL
                            Return QUADRILATERAL_EDGE_INDEX_ORDER.Length
                        Case Geometry.Zoned.ELEMENT_TYPE.TETRAHEDRON
                            Return TETRAHEDRON_TRIANGLE_INDEX_ORDER.Length
                        Case Geometry.Zoned.ELEMENT_TYPE.TRIANGLE
                            Return TRIANGLE_EDGE_INDEX_ORDER.Length
                        Case Else
                            Throw New IO.InvalidDataException("Not implemented")
                    End Select
                End Get
            End Property
            <Xml.Serialization.XmlIgnore()> Public ReadOnly Property ElementIndexOrder() As Integer()
                Get
                    Select Case _elementType
                        Case Geometry.Zoned.ELEMENT_TYPE.BRICK, ELEMENT_TYPE.HEXAHEDRON
                            Return BRICK_QUAD_INDEX_ORDER
                        Case Geometry.Zoned.ELEMENT_TYPE.QUADRILATERAL
                            Return QUADRILATERAL_EDGE_INDEX_ORDER
                        Case Geometry.Zoned.ELEMENT_TYPE.TETRAHEDRON
                            Return TETRAHEDRON_TRIANGLE_INDEX_ORDER
                        Case Geometry.Zoned.ELEMENT_TYPE.TRIANGLE
                            Return TRIANGLE_EDGE_INDEX_ORDER
                        Case Geometry.Zoned.ELEMENT_TYPE.LINESEG
                            Return LINESEG_EDGE_INDEX_ORDER
                        Case Else
                            Throw New IO.InvalidDataException("Not implemented")
                    End Select
                End Get
            End Property
            ''' <summary>
            ''' Index entries per face: bricks 24/6 = 4, quadrilaterals 8/4 = 2, tetrahedra 12/4 =
            ''' 3, triangles 6/3 = 2, line segments 2/2 = 1.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()> Public ReadOnly Property ElementTypeCount() As Integer
                Get
                    Return ElementIndexCount \ ElementFaceCount
                End Get
            End Property


            ''' <summary>
            ''' Example: a capacity of 50 with 5 variables gives 10 nodes. With no variables the
            ''' count is 0, and every data row is then handled as an element row.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()> Public ReadOnly Property NodeCount() As Integer
                Get
                    If _variables.Count = 0 Then
                        Return 0
                    End If

                    Return _variableDataCapacity \ _variables.Count
                End Get
            End Property
            ''' <summary>
            ''' E=8 triangles store a capacity of 24, which gives 8 back.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()> Public ReadOnly Property ElementCount() As Integer
                Get
                    Return _elementDataCapacity \ ElementNodeCount
                End Get
            End Property

            Public Property FullTitle() As String
                Get
                    Return _fullTitle
                End Get
                Set(ByVal value As String)
                    _fullTitle = value
                End Set
            End Property
            Public Property SystemType() As SYMENIA.SVSFEModels.GeneralDEF.SYSTEM_TYPE
                Get
                    Return _systemType
                End Get
                Set(ByVal value As SYMENIA.SVSFEModels.GeneralDEF.SYSTEM_TYPE)
                    _systemType = value
                End Set
            End Property

            Public Property Variables() As List(Of String)
                Get
                    Return _variables
                End Get
                Set(ByVal value As List(Of String))
                    _variables = value
                End Set
            End Property
            Public Property RegionName() As String
                Get
                    Return _regionName
                End Get
                Set(ByVal value As String)
                    _regionName = value
                End Set
            End Property
            Public Property LayerName() As String
                Get
                    Return _layerName
                End Get
                Set(ByVal value As String)
                    _layerName = value
                End Set
            End Property
            ''' <summary>
            ''' Key used to track stages and layers: "Clay/Layer 3" for a split 3D title, otherwise
            ''' the plain region.
            ''' </summary>
            Public ReadOnly Property RegionLayerName() As String
                Get
                    If _layerName Is Nothing Then
                        Return _regionName
                    Else
                        Return _regionName & "/" & _layerName
                    End If
                End Get
            End Property
            Public Property LayerNumber() As Integer
                Get
                    Return _layerNumber
                End Get
                Set(ByVal value As Integer)
                    _layerNumber = value
                End Set
            End Property
            Public Property StageNumber() As Integer
                Get
                    Return _stageNumber
                End Get
                Set(ByVal value As Integer)
                    _stageNumber = value
                End Set
            End Property

            Public Property HasTimeIndex() As Boolean
                Get
                    Return _hasTimeIndex
                End Get
                Set(ByVal value As Boolean)
                    _hasTimeIndex = value
                End Set
            End Property
            Public Property CurrentTime() As Double
                Get
                    Return _currentTime
                End Get
                Set(ByVal value As Double)
                    _currentTime = value
                End Set
            End Property
            Public Property CurrentTimeIndex() As Integer
                Get
                    Return _currentTimeIndex
                End Get
                Set(ByVal value As Integer)
                    _currentTimeIndex = value
                End Set
            End Property

            Public Property FOSName() As String
                Get
                    Return _fosName
                End Get
                Set(ByVal value As String)
                    _fosName = value
                End Set
            End Property
            Public Property ElementType() As Geometry.Zoned.ELEMENT_TYPE
                Get
                    Return _elementType
                End Get
                Set(ByVal value As Geometry.Zoned.ELEMENT_TYPE)
                    _elementType = value
                End Set
            End Property


            ''' <summary>
            ''' Keeps the larger of the old and new totals, so capacity never shrinks. It must run
            ''' after the variables are copied and the element type is set, because both feed the
            ''' products.
            ''' </summary>
            Public Sub Capacity(ByVal nodeCount As Integer, ByVal elementCount As Integer)
                _variableDataCapacity = Math.Max(_variableDataCapacity, nodeCount * _variables.Count)
                _elementDataCapacity = Math.Max(_elementDataCapacity, elementCount * ElementNodeCount)
            End Sub
            ''' <summary>
            ''' Classifies the coordinate layout from the variable names and records the coordinate
            ''' column indexes. Each name is upper-cased and cut at its first space, so "x (m)"
            ''' counts as X, and the M forms count too. The first matching rule wins: X, Y and Z
            ''' give 3D; R with Z gives axisymmetric; X with Y gives 2D; X alone gives horizontal
            ''' 1D; Y alone gives vertical 1D; anything else falls back to 2D. For example, Y and Z
            ''' without X or R give vertical 1D.
            ''' </summary>
            Public Sub FindSystemType()

                _indexX = -1
                _indexY = -1
                _indexZ = -1

                _indexXM = -1
                _indexYM = -1
                _indexZM = -1
                _hasDeformedCoordinates = False

                Dim foundX As Boolean = False
                Dim foundY As Boolean = False
                Dim foundZ As Boolean = False
                Dim foundR As Boolean = False
                For Each var As String In _variables
                    var = var.ToUpper
                    If var.Contains(" ") Then var = var.Substring(0, var.IndexOf(" "))
                    Select Case var
                        Case "X", "XM"
                            foundX = True
                        Case "Y", "YM"
                            foundY = True
                        Case "Z", "ZM"
                            foundZ = True
                        Case "R", "RM"
                            foundR = True
                    End Select
                Next

                If foundX AndAlso foundY AndAlso foundZ Then
                    _systemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION

                    'there's no need to check for errors here - let it happen on other code
                    _indexX = Me.VariableIndex("X")
                    _indexY = Me.VariableIndex("Y")
                    _indexZ = Me.VariableIndex("Z")

                    _indexXM = Me.VariableIndex("XM")
                    _indexYM = Me.VariableIndex("YM")
                    _indexZM = Me.VariableIndex("ZM")

                    ' Deformed coordinates count only when both the plain column and the M column
                    ' resolve.
                    _hasDeformedCoordinates = (_indexX <> -1 AndAlso _indexXM <> -1)
                ElseIf foundR AndAlso foundZ Then

                    _systemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC

                    'there's no need to check for errors here - let it happen on other code
                    _indexX = Me.VariableIndex("R")
                    _indexY = Me.VariableIndex("Z")

                    _indexXM = Me.VariableIndex("RM")
                    _indexYM = Me.VariableIndex("ZM")

                    _hasDeformedCoordinates = (_indexX <> -1 AndAlso _indexXM <> -1)

                ElseIf foundX AndAlso foundY Then
                    _systemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION

                    'there's no need to check for errors here - let it happen on other code
                    _indexX = Me.VariableIndex("X")
                    _indexY = Me.VariableIndex("Y")

                    _indexXM = Me.VariableIndex("XM")
                    _indexYM = Me.VariableIndex("YM")

                    _hasDeformedCoordinates = (_indexX <> -1 AndAlso _indexXM <> -1)

                ElseIf foundX Then
                    _systemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H

                    'there's no need to check for errors here - let it happen on other code
                    _indexX = Me.VariableIndex("X")

                    _indexXM = Me.VariableIndex("XM")

                    _hasDeformedCoordinates = (_indexX <> -1 AndAlso _indexXM <> -1)


                ElseIf foundY Then
                    _systemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V

                    'there's no need to check for errors here - let it happen on other code
                    _indexY = Me.VariableIndex("Y")
                    _indexYM = Me.VariableIndex("YM")

                    _hasDeformedCoordinates = (_indexY <> -1 AndAlso _indexYM <> -1)
                Else

                    _systemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION

                    'there's no need to check for errors here - let it happen on other code
                    _indexX = Me.VariableIndex("X")
                    _indexY = Me.VariableIndex("Y")

                    _indexXM = Me.VariableIndex("XM")
                    _indexYM = Me.VariableIndex("YM")

                    _hasDeformedCoordinates = (_indexX <> -1 AndAlso _indexXM <> -1)
                End If

            End Sub

            ''' <summary>
            ''' Copies the descriptive fields of another zone and duplicates its variable names into
            ''' this zone's own list, so a later change to one list leaves the other alone. The
            ''' capacity totals are not copied.
            ''' </summary>
            Public Sub MemberCopy(ByVal o As Object)

                Dim z As ZoneState = DirectCast(o, ZoneState)

                _fullTitle = z._fullTitle
                _systemType = z._systemType

                _indexX = z._indexX
                _indexY = z._indexY
                _indexZ = z._indexZ

                _indexXM = z._indexXM
                _indexYM = z._indexYM
                _indexZM = z._indexZM
                _hasDeformedCoordinates = z._hasDeformedCoordinates

                _regionName = z._regionName
                _layerName = z._layerName
                _layerNumber = z._layerNumber
                _stageNumber = z._stageNumber

                _hasTimeIndex = z._hasTimeIndex
                _currentTime = z._currentTime
                _currentTimeIndex = z._currentTimeIndex


                _elementType = z._elementType

                _variables.Clear()
                ' The capacity is set before copying, so the adds that follow do not reallocate
                ' the list.
                _variables.Capacity = z._variables.Capacity
                For Each var As String In z._variables
                    _variables.Add(var)
                Next
            End Sub
        End Class

    End Class

End Namespace
