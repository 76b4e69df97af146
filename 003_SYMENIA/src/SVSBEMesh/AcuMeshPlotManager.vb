' Reads a model's cumulative data summary file or its water balance summary file into an in-memory
' time series. From that series it builds filtered time series, per-month or per-year increments
' with ranks, and a saved summary file. The constructor loads only one of the two kinds, chosen by
' whether a summary plot setting is passed; the data path and the balance path mirror each other
' with separate fields. Each loader maps header columns to fixed names, reads rows under a
' temporary number format and derives extra columns. The periodic methods then read the series
' through the time-series getters and cache their result until it is cleared, while the selected
' period, start date and requested-data flag steer all of them.
Option Strict Off
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SYMENIAUtilities
Imports System.Windows.Forms

''' <summary>
''' This class stores configurations for how the output plotting are used
''' </summary>
Namespace SVSBEMesh
''' <summary>
''' Holds both data summary and balance summary state, but only the kind chosen in the constructor
''' is filled; the other kind's fields stay Nothing and its Has… checks return False.
''' </summary>
<Serializable>
Public Class AcuMeshPlotManager
    ''' <summary>
    ''' _timeUnit is handed to ReportUtils.GetDatePeriod when rows are grouped into periods, and
    ''' together with the volume unit it goes to the header formatters; values are never converted
    ''' here.
    ''' </summary>
    Private _timeUnit As String
    Private _volumeUnit As String
    ''' <summary>
    ''' Stored and exposed through ModelFluxUnit only; nothing else in this class reads it.
    ''' </summary>
    Private _fluxUnit As String
    Private _modelName As String
    ''' <summary>
    ''' Folder that holds the summary file, not the file itself; _modelName is that folder's name
    ''' and prefixes the default save names.
    ''' </summary>
    Private _modelFilepath As String
    ''' <summary>
    ''' Grouping period for the periodic summaries; each load overwrites it with yearly when the
    ''' last row's time exceeds 365 and with monthly otherwise.
    ''' </summary>
    Private _selDatePeriod As ReportUtils.DatePeriodType
#Region "DataSummaryManagement"

    ''' <summary>
    ''' Full path of the data summary file, kept so the lazy loads and ReLoadDataSummary can reread
    ''' it.
    ''' </summary>
    Private _DataSummaryFileName As String
    ''' <summary>
    ''' Source of the requested output times and of the end time used by the time-series filter;
    ''' Nothing on an instance built for a balance summary.
    ''' </summary>
    Private _summaryplot As PLOT_SETTINGS

    'save the parsed data summary in memory
    Private _dataSummaryList As List(Of ReportDataSummary)

    'save the time serial data summary in memory
    Private _timeSerialSummary As List(Of KeyValuePair(Of Double, ReportDataSummary))

    'save the header
    Private _cumulativeSummaryHeader As Dictionary(Of String, Integer)

    ''' <summary>
    ''' Rows with a time below this value are dropped from every time series and therefore from the
    ''' periodic summaries as well; it starts at 0.
    ''' </summary>
    Private _selStartDate As Double

    ''' <summary>
    ''' True after construction; while set, and when the caller allows it, time series keep only
    ''' rows matched to requested output times.
    ''' </summary>
    Private _selRequestedData As Boolean

    ''' <summary>
    ''' Result of Check_ValidCumulativeVariables at construction; ReLoadDataSummary does not
    ''' recompute it.
    ''' </summary>
    Private _hasValidSummaryData As Boolean

    ''' <summary>
    ''' Shared by every instance: holds the thread culture captured before a file is read so the
    ''' loader can restore it afterwards; each load overwrites it.
    ''' </summary>
    Private Shared userCulture As System.Globalization.CultureInfo
#End Region

#Region "balancesummarymanagement"

    ''' <summary>
    ''' Full path of the balance summary file, used by the lazy loads and ReLoadBalanceSummary.
    ''' </summary>
    Private _BalanceSummaryFileName As String
    ''' <summary>
    ''' Source of requested times and end time for the balance time series; Nothing on an instance
    ''' built for a data summary.
    ''' </summary>
    Private _balancesummaryplot As PLOT_SETTINGS

    'save the parsed data summary in memory
    Private _balanceSummaryList As List(Of ReportBalanceSummary)

    'save the time serial data summary in memory
    Private _timeSerialbalanceSummary As List(Of KeyValuePair(Of Double, ReportBalanceSummary))

    'save the header
    Private _balancecumulativeSummaryHeader As Dictionary(Of String, Integer)

    ''' <summary>
    ''' Result of Check_ValidBalanceCumulativeVariables at construction; not recomputed on reload.
    ''' </summary>
    Private _hasValidBalanceSummaryData As Boolean

    ''' <summary>
    ''' Names of balance columns that are not Inflow, Outflow, Balance or Time, in header order;
    ''' rebuilt on every header read.
    ''' </summary>
    Private _userdefinedboundary As List(Of String)


#End Region

#Region "Constructor"


    ''' <summary>
    ''' Leaves every field unset: no header map, no series and no file names, so the Has… checks
    ''' return False and the loaders have no file to open.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' The file is read during construction, so a missing or unreadable file throws from here; the
    ''' validity check that follows may also show an error box.
    ''' </summary>
    Public Sub New(ByVal timeUnit As String, ByVal volumeUnit As String, ByVal fluxUnit As String, ByVal theFilePath As String,
                   ByVal theSummaryPlot As PLOT_SETTINGS, ByVal theBalanceSummaryPlot As PLOT_SETTINGS)
        Me._timeUnit = timeUnit
        Me._volumeUnit = volumeUnit
        Me._fluxUnit = fluxUnit

        'init
        Me._selStartDate = 0
        ' Start date 0 and requested-data on mean that, by default, rows from time zero onwards
        ' are considered and requested-time filtering is active.
        Me._selRequestedData = True

        ' The path names a file, so Parent is its folder; e.g. a path ending in Model1 then
        ' summary.csv gives _modelFilepath the full path of Model1 and _modelName "Model1".
        Dim f As New IO.DirectoryInfo(theFilePath)
        Me._modelFilepath = f.Parent.FullName
        Me._modelName = f.Parent.Name

        ' A non-null summary plot selects the data summary path; otherwise the file is treated as
        ' a balance summary, even when theBalanceSummaryPlot is also Nothing.
        If Not theSummaryPlot Is Nothing Then
            Me._summaryplot = theSummaryPlot
            Me._DataSummaryFileName = theFilePath
            ' Created empty so GetPeriodicalDataSummary sees Count = 0 and builds the periodic
            ' list on first use.
            Me._dataSummaryList = New List(Of ReportDataSummary)
            LoadDataSummary(Me._DataSummaryFileName)
            ' Must follow the load, since the check reads the header map that LoadDataSummary
            ' fills.
            Me._hasValidSummaryData = Check_ValidCumulativeVariables()
        Else
            Me._balancesummaryplot = theBalanceSummaryPlot
            _BalanceSummaryFileName = theFilePath
            Me._balanceSummaryList = New List(Of ReportBalanceSummary)
            LoadBalanceSummary(Me._BalanceSummaryFileName)
            Me._hasValidBalanceSummaryData = Check_ValidBalanceCumulativeVariables()
        End If
    End Sub


    ''' <summary>
    ''' Returns True as soon as any one of these ten parsed columns exists. The derived Flux and
    ''' water balance columns are not tested, as they are only added when some of these exist. When
    ''' none is found, a translated error box is shown before returning False.
    ''' </summary>
    Private Function Check_ValidCumulativeVariables() As Boolean
        If (HasDataSummaryHeader("Precipitation (PR)")) Then
            Return True
        ElseIf (HasDataSummaryHeader("Runoff (RO)")) Then
            Return True
        ElseIf (HasDataSummaryHeader("Potential Evaporation (PE)")) Then
            Return True
        ElseIf (HasDataSummaryHeader("Potential Transpiration (PT)")) Then
            Return True
        ElseIf (HasDataSummaryHeader("Actual Evaporation (AE)")) Then
            Return True
        ElseIf (HasDataSummaryHeader("Transpiration Sink (TS)")) Then
            Return True
        ElseIf (HasDataSummaryHeader("Net Boundary Flux (NF)")) Then
            Return True
        ElseIf (HasDataSummaryHeader("Net Percolation (NP)")) Then
            Return True
        ElseIf (HasDataSummaryHeader("Water Volume Change (Vwdiff)")) Then
            Return True
        ElseIf (HasDataSummaryHeader("Maximum Storage (MS)")) Then
            Return True
        Else
            MessageBox.Show(GlobalSettings.Language.Translate("TR_SelectedFileMissingVariables", Nothing, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("TR_LoadDataSummary", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

    End Function

    ''' <summary>
    ''' Same pattern for balance files: any of Inflow, Outflow or Balance is enough, so a file
    ''' holding only boundary columns fails and shows an error box.
    ''' </summary>
    Private Function Check_ValidBalanceCumulativeVariables() As Boolean
        If (HasBalanceSummaryHeader("Inflow")) Then
            Return True
        ElseIf (HasBalanceSummaryHeader("Outflow")) Then
            Return True
        ElseIf (HasBalanceSummaryHeader("Balance")) Then
            Return True
        Else
            MessageBox.Show(GlobalSettings.Language.Translate("MissingBalanceVariables", Nothing, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("WaterBalance", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
    End Function

#End Region

#Region "Access property"

    ''' <summary>
    ''' XmlIgnore keeps this and the other unit and selection properties out of XML serialization;
    ''' the Serializable mark on the class applies to its fields.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property ModelVolumeUnit() As String
        Get
            Return Me._volumeUnit
        End Get
        Set(ByVal value As String)
            Me._volumeUnit = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore>
    Public Property ModelFluxUnit() As String
        Get
            Return Me._fluxUnit
        End Get
        Set(ByVal value As String)
            Me._fluxUnit = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore>
    Public Property ModelTimeUnit() As String
        Get
            Return Me._timeUnit
        End Get
        Set(ByVal value As String)
            Me._timeUnit = value
        End Set
    End Property

    ''' <summary>
    ''' Read by GetDatePeriod; only monthly and yearly produce periods, any other value leaves the
    ''' periodic summaries empty. Setting it does not rebuild an already cached periodic list.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property SelectedDatePeriod As ReportUtils.DatePeriodType
        Get
            Return Me._selDatePeriod
        End Get
        Set(ByVal value As ReportUtils.DatePeriodType)
            Me._selDatePeriod = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this does not rebuild cached periodic lists; ClearDataSummary or ClearbalanceSummary
    ''' must be called for the next periodic request to use it.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property SelectedStartDate() As Double
        Get
            Return Me._selStartDate
        End Get
        Set(ByVal value As Double)
            Me._selStartDate = value
        End Set
    End Property

    ''' <summary>
    ''' Only takes effect when the time-series getter is also called with blnCanUseRequestedTimeList
    ''' True; the periodic parsers always pass False.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property SelectedRequestedData() As Boolean
        Get
            Return Me._selRequestedData
        End Get
        Set(ByVal value As Boolean)
            Me._selRequestedData = value
        End Set
    End Property

#End Region

#Region "Summary Public methods"

    ''' <summary>
    ''' whether there is valid data summary
    ''' </summary>

    Public Function HasValidSummaryData() As Boolean
        ' False on an instance built for a balance summary, because only the data path sets it.
        Return Me._hasValidSummaryData
    End Function
    Public Function GetModelPath() As String
        Return Me._modelFilepath
    End Function
    Public Function GetDefaultDataSummaryFileName() As String
        ' Model folder name plus a fixed suffix and no extension, e.g. "Model1_data_summary".
        Return Me._modelName & "_data_summary"
    End Function
    Public Sub ReLoadDataSummary()
        ' Clearing the series first is required, since LoadDataSummary does nothing while a series
        ' exists. The header map and _selDatePeriod are rebuilt from the file, but the cached
        ' periodic list is kept until ClearDataSummary.
        Me._timeSerialSummary = Nothing
        LoadDataSummary(Me._DataSummaryFileName)
    End Sub
    ''' <summary>
    ''' Returns fresh copies of the cached cumulative rows at or after _selStartDate. When
    ''' blnCanUseRequestedTimeList and SelectedRequestedData are both True, rows are also thinned so
    ''' that each requested time is claimed by at most one row, plus possibly the final row.
    ''' </summary>
    Public Function GetTimeSerialDataSummary(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal blnCanUseRequestedTimeList As Boolean) As List(Of KeyValuePair(Of Double, ReportDataSummary))

        Dim oneItem As KeyValuePair(Of Double, ReportDataSummary)
        Dim summaryData As New List(Of KeyValuePair(Of Double, ReportDataSummary))
        Dim cumulativeData As ReportDataSummary = Nothing
        Dim dummy As New ReportDataSummary
        Dim previousCumulativeData As ReportDataSummary = Nothing

        Dim blnIsFirstReading As Boolean = True

        ' Loads only when the series has never been read; LoadDataSummary itself also returns at
        ' once when a series exists.
        If Me._timeSerialSummary Is Nothing Then
            LoadDataSummary(Me._DataSummaryFileName)
        End If

        ' Maps each requested time to whether a series row has already claimed it; it stays empty
        ' when filtering is off or there is no summary plot.
        Dim selectedTimeList As New Dictionary(Of Double, Boolean)

        If (blnCanUseRequestedTimeList AndAlso Me.SelectedRequestedData AndAlso Not (IsNothing(_summaryplot))) Then
            Dim requestedList = _summaryplot.RequestedTimeList(svDataSource)

            For i As Integer = 0 To requestedList.Count - 1
                If requestedList(i) >= Me._selStartDate Then
                    ' Requested times before the start date are left out so they cannot claim
                    ' rows; Dictionary.Add throws if the requested list holds the same time twice.
                    selectedTimeList.Add(requestedList(i), False)
                End If

            Next
        End If

        For Each cumulativeItem As KeyValuePair(Of Double, ReportDataSummary) In Me._timeSerialSummary
            If cumulativeItem.Key >= Me._selStartDate Then

                ' selectedTimeList is never Nothing, so this branch runs whenever both flags are
                ' True; with no summary plot the list is empty and only the final row can pass.
                If (blnCanUseRequestedTimeList AndAlso Me.SelectedRequestedData AndAlso Not (IsNothing(selectedTimeList))) Then
                    Dim found As Boolean = False

                    ' A row is kept when some unclaimed requested time lies at or before it, and
                    ' it claims only one. E.g. requested {10, 20} against rows 5, 12, 15, 25: 5 is
                    ' dropped, 12 claims 10, 15 finds only 20 and is dropped, 25 claims 20.
                    For Each oneRequestedTime As KeyValuePair(Of Double, Boolean) In selectedTimeList
                        'find first requested data not selected previously
                        If (oneRequestedTime.Value = False AndAlso oneRequestedTime.Key <= cumulativeItem.Key) Then
                            found = True
                            selectedTimeList(oneRequestedTime.Key) = True
                            Exit For
                        End If
                    Next

                    If (Not found) Then

                        ' The last row of the whole series is kept even when it is unmatched,
                        ' unless its time equals the plot's EndTime; with no summary plot it is
                        ' always kept.
                        If (cumulativeItem.Key = Me._timeSerialSummary(Me._timeSerialSummary.Count - 1).Key) Then
                            If IsNothing(Me._summaryplot) OrElse cumulativeItem.Key.CompareTo(Me._summaryplot.EndTime) <> 0 Then
                                found = True
                            End If
                        End If

                    End If

                    If (Not found) Then
                        Continue For
                    End If
                End If

                If blnIsFirstReading Then
                    previousCumulativeData = cumulativeItem.Value
                    blnIsFirstReading = False
                End If

                ' A new object per kept row means callers cannot change the cached series; fields
                ' whose headers are absent keep the defaults of a new ReportDataSummary.
                cumulativeData = New ReportDataSummary
                oneItem = New KeyValuePair(Of Double, ReportDataSummary)(cumulativeItem.Key, cumulativeData)
                summaryData.Add(oneItem)

                'update data
                dummy = cumulativeItem.Value
                If HasDataSummaryHeader("Precipitation (PR)") Then
                    cumulativeData.Precipitation = dummy.Precipitation
                End If
                If HasDataSummaryHeader("Runoff (RO)") Then
                    cumulativeData.Runoff = dummy.Runoff
                End If
                If HasDataSummaryHeader("Potential Evaporation (PE)") Then
                    cumulativeData.PotentialEvaporation = dummy.PotentialEvaporation
                End If
                If HasDataSummaryHeader("Potential Transpiration (PT)") Then
                    cumulativeData.PotentialTranspiration = dummy.PotentialTranspiration
                End If
                If HasDataSummaryHeader("Actual Evaporation (AE)") Then
                    cumulativeData.ActualEvaporation = dummy.ActualEvaporation
                End If
                If HasDataSummaryHeader("Transpiration Sink (TS)") Then
                    cumulativeData.TranspirationSink = dummy.TranspirationSink
                End If

                ' The derived Flux column is held in NFSum, while the Net Boundary Flux column
                ' below is held in NPTop.
                If HasDataSummaryHeader("Flux (PR-RO+AE)") Then
                    cumulativeData.NFSum = dummy.NFSum
                End If
                If HasDataSummaryHeader("Net Boundary Flux (NF)") Then
                    cumulativeData.NPTop = dummy.NPTop
                End If
                If HasDataSummaryHeader("Net Percolation (NP)") Then
                    cumulativeData.NetPercolation = dummy.NetPercolation
                End If
                If HasDataSummaryHeader("Water Volume Change (Vwdiff)") Then
                    cumulativeData.Vwdiff = dummy.Vwdiff
                End If

                If HasDataSummaryHeader("Water Balance - Boundary Flux (WBNF)") Then
                    cumulativeData.WBNF = dummy.WBNF
                End If
                If HasDataSummaryHeader("Water Balance - Flux (WBS)") Then
                    cumulativeData.WBS = dummy.WBS
                End If
                If HasDataSummaryHeader("Maximum Storage (MS)") Then
                    cumulativeData.MS = dummy.MS
                End If

            End If
        Next
        Return summaryData
    End Function
    ''' <summary>
    ''' Builds the per-period list once and caches it; it is rebuilt only when the list is empty or
    ''' Nothing, e.g. after ClearDataSummary. The LoadDataSummary call is a no-op when the series is
    ''' already in memory.
    ''' </summary>
    Public Function GetPeriodicalDataSummary(ByVal svDataSource As SYMENIAFrontEndModelSource) As List(Of ReportDataSummary)
        'load summary data
        If Me._dataSummaryList Is Nothing OrElse Me._dataSummaryList.Count = 0 Then
            LoadDataSummary(Me._DataSummaryFileName)
            Me._dataSummaryList = ParsePeriodicallyCumulativeDataSummary(svDataSource)
            ' Sorting fills every rank field and ends with the ID pass, so the cached list is
            ' returned in creation order.
            SortDataSummary()
        End If
        Return Me._dataSummaryList
    End Function
    ''' <summary>
    ''' Starts as {Double.MaxValue, Double.MinValue}, an inverted range returned when no series
    ''' exists or it is empty; otherwise only the final row's GetMinMax result is used.
    ''' </summary>
    Public Function GetMaxCumulativeValue() As Double()
        Dim values() As Double = {Double.MaxValue, Double.MinValue}
        If (Not IsNothing(Me._timeSerialSummary)) Then
            If Me._timeSerialSummary.Count > 0 Then
                values = Me._timeSerialSummary(Me._timeSerialSummary.Count - 1).Value.GetMinMax
            End If
        End If
        Return values
    End Function
    ''' <summary>
    ''' Writes the periodic list, not the time series: one header line from FormatHeader, then one
    ''' FormatRow line per entry in the list's current order. CreateText overwrites an existing
    ''' file, and failures are shown in message boxes rather than thrown.
    ''' </summary>
    Public Sub SaveDataSummary(ByVal fileName As String)
        Dim fSum As IO.FileInfo = New IO.FileInfo(fileName)
        Dim fsSumWriter As IO.StreamWriter = Nothing
        Try
            fsSumWriter = fSum.CreateText()

            ' The header uses the same units, header map and period as GetDataSummaryHeader, so it
            ' lines up with rows built under those settings.
            fsSumWriter.WriteLine(ReportDataSummary.FormatHeader(Me.ModelTimeUnit, Me.ModelVolumeUnit, Me._cumulativeSummaryHeader, Me._selDatePeriod))
        Catch ex As Exception
            MessageBox.Show(GlobalSettings.Language.Translate("FailToOpenFile{param1}DueTo{param2}", fileName, ex.ToString, Nothing, Nothing, Nothing))
            ' If opening or writing the header fails, the writer is closed and no rows are
            ' written; the file may already exist with partial content.
            If Not fsSumWriter Is Nothing Then
                fsSumWriter.Close()
            End If
            Exit Sub
        End Try

        If Not fsSumWriter Is Nothing Then
            Try
                For Each sumData As ReportDataSummary In Me._dataSummaryList
                    fsSumWriter.WriteLine(sumData.FormatRow)
                Next
            Catch ex As Exception
                MessageBox.Show(GlobalSettings.Language.Translate("TR_FailToSaveDataSummaryDueTo{param1}", ex.ToString, Nothing, Nothing, Nothing, Nothing))
            Finally
                ' Closed in Finally so the file is released even when formatting a row throws.
                fsSumWriter.Close()
            End Try
        End If



    End Sub
    Public Sub ClearDataSummary()
        ' Emptying rather than setting Nothing makes the next GetPeriodicalDataSummary rebuild the
        ' list and number IdForInternalUse from 0 again.
        Me._dataSummaryList = New List(Of ReportDataSummary)
    End Sub
    ''' <summary>
    ''' Sort the summary list by Precipitation, runoff,.ID
    ''' </summary>
    Public Function SortDataSummary() As List(Of ReportDataSummary)
        ' Each pass re-sorts the whole list and writes that metric's rank; the final ID pass
        ' assigns no rank and restores creation order, so the ranks of earlier passes survive
        ' while their orderings do not.
        SortDataSummary(ReportDataSummary.SortType.PR)
        SortDataSummary(ReportDataSummary.SortType.RO)
        SortDataSummary(ReportDataSummary.SortType.PE)
        SortDataSummary(ReportDataSummary.SortType.PT)
        SortDataSummary(ReportDataSummary.SortType.AE)
        SortDataSummary(ReportDataSummary.SortType.TS)
        SortDataSummary(ReportDataSummary.SortType.NFSum)
        SortDataSummary(ReportDataSummary.SortType.NPTop)
        SortDataSummary(ReportDataSummary.SortType.NP)
        SortDataSummary(ReportDataSummary.SortType.VWDIFF)
        SortDataSummary(ReportDataSummary.SortType.WBNF)
        SortDataSummary(ReportDataSummary.SortType.WBS)
        SortDataSummary(ReportDataSummary.SortType.MS)
        SortDataSummary(ReportDataSummary.SortType.ID)

        Return Me._dataSummaryList
    End Function


    ''' <summary>
    ''' Usable before any load, as it returns False while the header map is Nothing; derived names
    ''' such as "Flux (PR-RO+AE)" count as present once the header reader has added them.
    ''' </summary>
    Public Function HasDataSummaryHeader(ByVal headerName As String) As Boolean
        Return (Not Me._cumulativeSummaryHeader Is Nothing AndAlso Me._cumulativeSummaryHeader.ContainsKey(headerName))
    End Function
    ''' <summary>
    ''' Unlike HasDataSummaryHeader this expects the map to exist. For derived names the stored
    ''' value is the map size at the moment they were added, not a file column, so it must not be
    ''' used to index a row.
    ''' </summary>
    Public Function GetDataSummaryHeaderIndex(ByVal headerName As String) As Integer
        If Me._cumulativeSummaryHeader.ContainsKey(headerName) Then
            Return Me._cumulativeSummaryHeader.Item(headerName)
        End If
        Return -1
    End Function
    Public Function GetDataSummaryHeader() As List(Of String)
        ' The display header comes from ReportDataSummary.GetHeader with the current units, map
        ' and period; an empty list is returned when the file had none of the expected columns.
        If Me.HasValidSummaryData Then
            Return ReportDataSummary.GetHeader(Me.ModelTimeUnit, Me.ModelVolumeUnit, Me._cumulativeSummaryHeader, Me._selDatePeriod)
        End If
        Return New List(Of String)
    End Function
    Private Function GetDatePeriod(ByVal time As Double) As Integer
        ' Int32.MinValue marks "no period" for any SelectedDatePeriod other than monthly or
        ' yearly; the periodic parsers then never start a period.
        Dim endDate As Integer = Int32.MinValue
        If Me.SelectedDatePeriod = ReportUtils.DatePeriodType.monthly Then
            endDate = ReportUtils.GetDatePeriod(time, Me._timeUnit, ReportUtils.DatePeriodType.monthly)
        ElseIf (Me.SelectedDatePeriod = ReportUtils.DatePeriodType.yearly) Then
            endDate = ReportUtils.GetDatePeriod(time, Me._timeUnit, ReportUtils.DatePeriodType.yearly)
        End If
        Return endDate
    End Function
    ''' <summary>
    ''' Sort the summary list by the given type and set the rank of each item
    ''' </summary>
    Private Function SortDataSummary(ByVal sortBy As ReportDataSummary.SortType) As List(Of ReportDataSummary)
        'sort by the given type
        ReportDataSummary.OrderBy = sortBy
        ' OrderBy is set on the type, not on this list, so it is shared by every list; the
        ' parameterless Sort follows whatever value it was given last.
        Me._dataSummaryList.Sort()

        'sort by rank
        Dim prevValue As Double = Double.MinValue
        ' Dense ranking over the sorted order: equal neighbours share a rank and the next distinct
        ' value gets the next number, e.g. values 3, 3, 7 give ranks 1, 1, 2. A first value equal
        ' to Double.MinValue keeps rank 0, and the ID sort matches no branch and assigns no rank.
        Dim rank As Integer = 0
        For i As Integer = 0 To Me._dataSummaryList.Count - 1
            With Me._dataSummaryList.Item(i)
                If sortBy = ReportDataSummary.SortType.PR Then
                    If Not .Precipitation = prevValue Then
                        rank += 1
                        prevValue = .Precipitation
                    End If
                    .PrecRank = rank
                ElseIf sortBy = ReportDataSummary.SortType.RO Then
                    If Not .Runoff = prevValue Then
                        rank += 1
                        prevValue = .Runoff
                    End If
                    .RORank = rank
                ElseIf sortBy = ReportDataSummary.SortType.PE Then
                    If Not .PotentialEvaporation = prevValue Then
                        rank += 1
                        prevValue = .PotentialEvaporation
                    End If
                    .PERank = rank
                ElseIf sortBy = ReportDataSummary.SortType.PT Then
                    If Not .PotentialTranspiration = prevValue Then
                        rank += 1
                        prevValue = .PotentialTranspiration
                    End If
                    .PTRank = rank
                ElseIf sortBy = ReportDataSummary.SortType.AE Then
                    If Not .ActualEvaporation = prevValue Then
                        rank += 1
                        prevValue = .ActualEvaporation
                    End If
                    .AERank = rank
                ElseIf sortBy = ReportDataSummary.SortType.TS Then
                    If Not .TranspirationSink = prevValue Then
                        rank += 1
                        prevValue = .TranspirationSink
                    End If
                    .TSRank = rank
                ElseIf sortBy = ReportDataSummary.SortType.NFSum Then
                    If Not .NFSum = prevValue Then
                        rank += 1
                        prevValue = .NFSum
                    End If
                    .NFSumRank = rank
                ElseIf sortBy = ReportDataSummary.SortType.NPTop Then
                    If Not .NPTop = prevValue Then
                        rank += 1
                        prevValue = .NPTop
                    End If
                    .NPTopRank = rank
                ElseIf sortBy = ReportDataSummary.SortType.NP Then
                    If Not .NetPercolation = prevValue Then
                        rank += 1
                        prevValue = .NetPercolation
                    End If
                    .NPRank = rank
                ElseIf sortBy = ReportDataSummary.SortType.VWDIFF Then
                    If Not .Vwdiff = prevValue Then
                        rank += 1
                        prevValue = .Vwdiff
                    End If
                    .VwdiffRank = rank
                ElseIf sortBy = ReportDataSummary.SortType.WBNF Then
                    If Not .WBNF = prevValue Then
                        rank += 1
                        prevValue = .WBNF
                    End If
                    .WBNFRank = rank
                ElseIf sortBy = ReportDataSummary.SortType.WBS Then
                    If Not .WBS = prevValue Then
                        rank += 1
                        prevValue = .WBS
                    End If
                    .WBSRank = rank
                ElseIf sortBy = ReportDataSummary.SortType.MS Then
                    If Not .MS = prevValue Then
                        rank += 1
                        prevValue = .MS
                    End If
                    .MSRank = rank
                End If
            End With
        Next
        Return Me._dataSummaryList
    End Function

    ''' <summary>
    ''' Reads the header and all rows of the data summary file into _timeSerialSummary, then sets
    ''' _selDatePeriod from the last time read.
    ''' </summary>
    Private Sub LoadDataSummary(ByVal fileName As String)
        If IsNothing(Me._timeSerialSummary) Then
            ' The list is assigned before the file is opened, so after a failed open or read it
            ' stays non-null, empty or partly filled, and later calls do not retry until
            ' ReLoadDataSummary resets it.
            Me._timeSerialSummary = New List(Of KeyValuePair(Of Double, ReportDataSummary))
            Dim fsReader As IO.StreamReader = Nothing
            Dim inputFileStream As IO.FileStream = Nothing

            Try
                inputFileStream = New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read)
                fsReader = New IO.StreamReader(inputFileStream)

            Catch ex As Exception
                ' Any open error, including path or access errors, is rethrown as
                ' FileNotFoundException carrying the original exception text.
                Throw New IO.FileNotFoundException("Cannot open file: " & fileName & " for " & ex.ToString)
            End Try

            If Not fsReader Is Nothing Then
                Try
                    '----------------save current culture info and set to invariant number format for reading files----------------------------'
                    userCulture = System.Globalization.CultureInfo.CurrentCulture
                    ' A clone of the current culture given a new NumberFormatInfo parses numbers
                    ' in the invariant format, so CDbl reads "." as the decimal point whatever the
                    ' user's locale; the saved culture is restored in Finally.
                    Dim modifiedCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture.Clone()
                    modifiedCulture.NumberFormat = New System.Globalization.NumberFormatInfo()
                    System.Threading.Thread.CurrentThread.CurrentCulture = modifiedCulture
                    '---------------end section for saving current culture info and set to invariant number format---------------------------'
                    'init header mapping
                    GetDataSummaryHeader(fsReader)
                    ' The header reader has already consumed the header row and the line after it.
                    ' Reading stops at end of file or at the first empty line, so lines after a
                    ' blank line are ignored.
                    Dim oneLine As String = fsReader.ReadLine
                    Dim strSplit() As String = Nothing
                    Dim time As Double
                    While (Not oneLine Is Nothing AndAlso oneLine <> "")
                        strSplit = oneLine.Split(",")
                        ' The first column is taken as the time; a non-numeric first field throws
                        ' and ends the load through the Catch below.
                        time = CDbl(strSplit(0))
                        LoadDataOneTime(time, strSplit)
                        oneLine = fsReader.ReadLine
                    End While

                    'set the time unit
                    If time > 365 Then
                        ' Decided from the last row read: e.g. a final time of 730 selects yearly,
                        ' 200 selects monthly, and a file without data rows leaves time at 0 and
                        ' selects monthly.
                        Me._selDatePeriod = ReportUtils.DatePeriodType.yearly
                    Else
                        Me._selDatePeriod = ReportUtils.DatePeriodType.monthly
                    End If

                Catch ex As Exception
                    ' Parse errors and short rows are also wrapped as FileNotFoundException, so
                    ' only the message tells them apart from a missing file.
                    Throw New IO.FileNotFoundException("Cannot read file: " & fileName & " due to " & ex.ToString)
                Finally
                    ' Closing the reader also closes the FileStream underneath it.
                    fsReader.Close()
                    '---------------reset to current culture info---------------------------'
                    If Not IsNothing(userCulture) Then
                        ' Restores the culture held in the shared field, which this load set just
                        ' before reading.
                        System.Threading.Thread.CurrentThread.CurrentCulture = userCulture
                    End If
                    '---------------reset to current culture info---------------------------'
                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the row to the series first and then fills the same object, parsing each column present
    ''' in the header map at its recorded index. A row shorter than a recorded index throws, and the
    ''' caller turns that into a read failure.
    ''' </summary>
    Private Sub LoadDataOneTime(ByVal time As Double, ByVal strValue() As String)
        Dim curIndex As Integer = -1
        Dim cumulative As New ReportDataSummary
        Dim oneVal As New KeyValuePair(Of Double, ReportDataSummary)(time, cumulative)
        Me._timeSerialSummary.Add(oneVal)

        curIndex = GetDataSummaryHeaderIndex("Precipitation (PR)")
        If curIndex <> -1 Then
            cumulative.Precipitation = CDbl(strValue(curIndex))
        End If
        curIndex = GetDataSummaryHeaderIndex("Runoff (RO)")
        If curIndex <> -1 Then
            cumulative.Runoff = CDbl(strValue(curIndex))
        End If
        curIndex = GetDataSummaryHeaderIndex("Potential Evaporation (PE)")
        If curIndex <> -1 Then
            cumulative.PotentialEvaporation = CDbl(strValue(curIndex))
        End If
        curIndex = GetDataSummaryHeaderIndex("Potential Transpiration (PT)")
        If curIndex <> -1 Then
            cumulative.PotentialTranspiration = CDbl(strValue(curIndex))
        End If
        curIndex = GetDataSummaryHeaderIndex("Actual Evaporation (AE)")
        If curIndex <> -1 Then
            cumulative.ActualEvaporation = CDbl(strValue(curIndex))
        End If
        curIndex = GetDataSummaryHeaderIndex("Transpiration Sink (TS)")
        If curIndex <> -1 Then
            cumulative.TranspirationSink = CDbl(strValue(curIndex))
        End If

        ' Flux is PR − RO + AE over the parts that pass Validator.IsValidDouble; Double.MinValue
        ' in NFSum is treated as not yet set, so the first valid part replaces it. E.g. PR 10, RO
        ' 2, AE −3 gives NFSum 5.
        If GetDataSummaryHeaderIndex("Flux (PR-RO+AE)") <> -1 Then

            'get PR
            If Validator.IsValidDouble(cumulative.Precipitation) Then
                If cumulative.NFSum = Double.MinValue Then
                    cumulative.NFSum = cumulative.Precipitation
                Else
                    cumulative.NFSum += cumulative.Precipitation
                End If
            End If
            'get RO
            If Validator.IsValidDouble(cumulative.Runoff) Then
                If cumulative.NFSum = Double.MinValue Then
                    cumulative.NFSum = -cumulative.Runoff
                Else
                    cumulative.NFSum -= cumulative.Runoff
                End If
            End If
            'get AE
            If Validator.IsValidDouble(cumulative.ActualEvaporation) Then
                If cumulative.NFSum = Double.MinValue Then
                    cumulative.NFSum = cumulative.ActualEvaporation
                Else
                    cumulative.NFSum += cumulative.ActualEvaporation
                End If
            End If


        End If

        ' Net Boundary Flux goes into NPTop; these three values must be parsed before the water
        ' balance terms below combine them.
        curIndex = GetDataSummaryHeaderIndex("Net Boundary Flux (NF)")
        If curIndex <> -1 Then
            cumulative.NPTop = CDbl(strValue(curIndex))
        End If
        curIndex = GetDataSummaryHeaderIndex("Net Percolation (NP)")
        If curIndex <> -1 Then
            cumulative.NetPercolation = CDbl(strValue(curIndex))
        End If
        curIndex = GetDataSummaryHeaderIndex("Water Volume Change (Vwdiff)")
        If curIndex <> -1 Then
            cumulative.Vwdiff = CDbl(strValue(curIndex))
        End If

        'get WBNF
        If GetDataSummaryHeaderIndex("Water Balance - Boundary Flux (WBNF)") <> -1 Then
            'get VwDiff
            If Validator.IsValidDouble(cumulative.Vwdiff) Then
                ' WBNF is Vwdiff − NPTop − NetPercolation under the same not-yet-set rule; e.g.
                ' Vwdiff 4, NPTop 6, NetPercolation 1 gives −3.
                If cumulative.WBNF = Double.MinValue Then
                    cumulative.WBNF = cumulative.Vwdiff
                Else
                    cumulative.WBNF += cumulative.Vwdiff
                End If
            End If
            'get NPToP
            If Validator.IsValidDouble(cumulative.NPTop) Then
                If cumulative.WBNF = Double.MinValue Then
                    cumulative.WBNF = -cumulative.NPTop
                Else
                    cumulative.WBNF -= cumulative.NPTop
                End If
            End If
            'get NetPercolation
            If Validator.IsValidDouble(cumulative.NetPercolation) Then
                If cumulative.WBNF = Double.MinValue Then
                    cumulative.WBNF = -cumulative.NetPercolation
                Else
                    cumulative.WBNF -= cumulative.NetPercolation
                End If
            End If

        End If

        ' WBS is Vwdiff − NFSum − NetPercolation and therefore depends on NFSum computed above;
        ' e.g. Vwdiff 4, NFSum 5, NetPercolation 1 gives −2.
        If GetDataSummaryHeaderIndex("Water Balance - Flux (WBS)") <> -1 Then
            'get VwDiff
            If Validator.IsValidDouble(cumulative.Vwdiff) Then
                If cumulative.WBS = Double.MinValue Then
                    cumulative.WBS = cumulative.Vwdiff
                Else
                    cumulative.WBS += cumulative.Vwdiff
                End If
            End If
            'get NFSum
            If Validator.IsValidDouble(cumulative.NFSum) Then
                If cumulative.WBS = Double.MinValue Then
                    cumulative.WBS = -cumulative.NFSum
                Else
                    cumulative.WBS -= cumulative.NFSum
                End If
            End If
            'get NetPercolation
            If Validator.IsValidDouble(cumulative.NetPercolation) Then
                If cumulative.WBS = Double.MinValue Then
                    cumulative.WBS = -cumulative.NetPercolation
                Else
                    cumulative.WBS -= cumulative.NetPercolation
                End If
            End If
        End If

        curIndex = GetDataSummaryHeaderIndex("Maximum Storage (MS)")
        If curIndex <> -1 Then
            ' Maximum Storage is parsed last as a plain value and takes no part in the derived
            ' terms.
            cumulative.MS = CDbl(strValue(curIndex))
        End If

    End Sub
    ''' <summary>
    ''' Turns the cumulative series into one entry per month or year, each holding the increase
    ''' since the end of the previous period.
    ''' </summary>
    Private Function ParsePeriodicallyCumulativeDataSummary(ByVal svDataSource As SYMENIAFrontEndModelSource) As List(Of ReportDataSummary)
        Dim currentDatePeriod As Integer = Int32.MinValue
        Dim previousDatePeriod As Integer = Int32.MinValue

        Dim periodicalData As New ReportDataSummary
        Dim dataSummaryList As New List(Of ReportDataSummary)
        Dim previousCumulative As New ReportDataSummary
        Dim curCumulative As New ReportDataSummary
        'init value

        curCumulative.Precipitation = 0
        ' Zero starting values mean the first period's increments are measured from zero rather
        ' than from the first row; MS is absent because it is never differenced.
        curCumulative.Runoff = 0
        curCumulative.PotentialEvaporation = 0
        curCumulative.PotentialTranspiration = 0
        curCumulative.ActualEvaporation = 0
        curCumulative.TranspirationSink = 0
        curCumulative.NFSum = 0
        curCumulative.NPTop = 0
        curCumulative.NetPercolation = 0
        curCumulative.Vwdiff = 0

        curCumulative.WBNF = 0
        curCumulative.WBS = 0


        ' Requested-time filtering is off here, but _selStartDate still drops earlier rows.
        For Each cumulativeItem As KeyValuePair(Of Double, ReportDataSummary) In GetTimeSerialDataSummary(svDataSource, False)
            Dim time As Double = cumulativeItem.Key
            ' Rows at time 0 or earlier are skipped entirely.
            If time > 0 Then
                currentDatePeriod = GetDatePeriod(time)
                ' When no period can be resolved, the rows below update a summary that was never
                ' added to the list, so the result stays empty.
                If Not currentDatePeriod = Int32.MinValue Then
                    ' A new period starts at the first row whose period differs from the previous
                    ' one; the cumulative values of the last row before it become the new period's
                    ' baseline.
                    If currentDatePeriod <> previousDatePeriod Then
                        periodicalData = New ReportDataSummary
                        ' IDs continue from the cached list's count, so with the emptied cache
                        ' they run 0, 1, 2 in period order; the final ID sort in SortDataSummary
                        ' restores this order.
                        periodicalData.IdForInternalUse = Me._dataSummaryList.Count + dataSummaryList.Count
                        periodicalData.DatePeriod = currentDatePeriod
                        dataSummaryList.Add(periodicalData)
                        'move on
                        previousDatePeriod = currentDatePeriod

                        If HasDataSummaryHeader("Precipitation (PR)") Then
                            previousCumulative.Precipitation = curCumulative.Precipitation
                        End If
                        If HasDataSummaryHeader("Runoff (RO)") Then
                            previousCumulative.Runoff = curCumulative.Runoff
                        End If
                        If HasDataSummaryHeader("Potential Evaporation (PE)") Then
                            previousCumulative.PotentialEvaporation = curCumulative.PotentialEvaporation
                        End If
                        If HasDataSummaryHeader("Potential Transpiration (PT)") Then
                            previousCumulative.PotentialTranspiration = curCumulative.PotentialTranspiration
                        End If
                        If HasDataSummaryHeader("Actual Evaporation (AE)") Then
                            previousCumulative.ActualEvaporation = curCumulative.ActualEvaporation
                        End If
                        If HasDataSummaryHeader("Transpiration Sink (TS)") Then
                            previousCumulative.TranspirationSink = curCumulative.TranspirationSink
                        End If

                        If HasDataSummaryHeader("Flux (PR-RO+AE)") Then
                            previousCumulative.NFSum = curCumulative.NFSum
                        End If

                        If HasDataSummaryHeader("Net Boundary Flux (NF)") Then
                            previousCumulative.NPTop = curCumulative.NPTop
                        End If
                        If HasDataSummaryHeader("Net Percolation (NP)") Then
                            previousCumulative.NetPercolation = curCumulative.NetPercolation
                        End If
                        If HasDataSummaryHeader("Water Volume Change (Vwdiff)") Then
                            previousCumulative.Vwdiff = curCumulative.Vwdiff
                        End If

                        If HasDataSummaryHeader("Water Balance - Boundary Flux (WBNF)") Then
                            previousCumulative.WBNF = curCumulative.WBNF
                        End If
                        If HasDataSummaryHeader("Water Balance - Flux (WBS)") Then
                            previousCumulative.WBS = curCumulative.WBS
                        End If
                    End If
                End If

                'update
                curCumulative = cumulativeItem.Value
                ' Every row of a period overwrites its values, so the last row wins: Time is that
                ' row's time and each field is its cumulative value minus the baseline. E.g.
                ' monthly rows t 10 PR 5 and t 25 PR 12, then t 40 PR 20 in the next month, give
                ' PR 12 and then 8.
                periodicalData.Time = time
                If HasDataSummaryHeader("Precipitation (PR)") Then
                    periodicalData.Precipitation = curCumulative.Precipitation - previousCumulative.Precipitation
                End If
                If HasDataSummaryHeader("Runoff (RO)") Then
                    periodicalData.Runoff = curCumulative.Runoff - previousCumulative.Runoff
                End If
                If HasDataSummaryHeader("Potential Evaporation (PE)") Then
                    periodicalData.PotentialEvaporation = curCumulative.PotentialEvaporation - previousCumulative.PotentialEvaporation
                End If
                If HasDataSummaryHeader("Potential Transpiration (PT)") Then
                    periodicalData.PotentialTranspiration = curCumulative.PotentialTranspiration - previousCumulative.PotentialTranspiration
                End If
                If HasDataSummaryHeader("Actual Evaporation (AE)") Then
                    periodicalData.ActualEvaporation = curCumulative.ActualEvaporation - previousCumulative.ActualEvaporation
                End If
                If HasDataSummaryHeader("Transpiration Sink (TS)") Then
                    periodicalData.TranspirationSink = curCumulative.TranspirationSink - previousCumulative.TranspirationSink
                End If

                If HasDataSummaryHeader("Flux (PR-RO+AE)") Then
                    periodicalData.NFSum = curCumulative.NFSum - previousCumulative.NFSum
                End If

                If HasDataSummaryHeader("Net Boundary Flux (NF)") Then
                    periodicalData.NPTop = curCumulative.NPTop - previousCumulative.NPTop
                End If
                If HasDataSummaryHeader("Net Percolation (NP)") Then
                    periodicalData.NetPercolation = curCumulative.NetPercolation - previousCumulative.NetPercolation
                End If

                If HasDataSummaryHeader("Water Volume Change (Vwdiff)") Then
                    periodicalData.Vwdiff = curCumulative.Vwdiff - previousCumulative.Vwdiff
                End If

                If HasDataSummaryHeader("Water Balance - Boundary Flux (WBNF)") Then
                    periodicalData.WBNF = curCumulative.WBNF - previousCumulative.WBNF
                End If
                If HasDataSummaryHeader("Water Balance - Flux (WBS)") Then
                    periodicalData.WBS = curCumulative.WBS - previousCumulative.WBS
                End If
                If HasDataSummaryHeader("Maximum Storage (MS)") Then
                    ' Maximum Storage is not differenced; it is the value at the period's last
                    ' row.
                    periodicalData.MS = curCumulative.MS
                End If
            End If

        Next
        Return dataSummaryList

    End Function

    ''' <summary>
    ''' Skips lines until one starting with "&lt;Time&gt;", then maps each &lt;name&gt; token to its
    ''' column index, using a fixed display name when recognised. Tokens without angle brackets are
    ''' ignored but still count as columns; e.g. "&lt;Time&gt;,&lt;TPRF&gt;,&lt;TRO&gt;" maps Time
    ''' 0, Precipitation (PR) 1, Runoff (RO) 2. With no such line the map stays empty and the reader
    ''' ends at end of file.
    ''' </summary>
    Private Sub GetDataSummaryHeader(ByVal fsReader As IO.StreamReader)
        Me._cumulativeSummaryHeader = New Dictionary(Of String, Integer)
        Dim oneLine As String = fsReader.ReadLine
        Dim headerName As String
        While Not oneLine Is Nothing
            If oneLine.StartsWith("<Time>") Then
                Dim splitString() As String = oneLine.Split(",")
                For i As Integer = 0 To splitString.Length - 1
                    Dim headerString As String = splitString(i).Trim()

                    Dim startIndex As Integer = headerString.IndexOf("<")
                    Dim endIndex As Integer = headerString.IndexOf(">")
                    If startIndex <> -1 AndAlso endIndex <> -1 Then
                        'get header name
                        headerName = headerString.Substring(startIndex + 1, endIndex - startIndex - 1)
                        'validate
                        If (headerName.IndexOf("TPRF") <> -1 OrElse headerName.IndexOf("PRF") <> -1) AndAlso Not Me._cumulativeSummaryHeader.ContainsKey("Precipitation (PR)") Then
                            ' Matching is by substring in this order, and only the first column
                            ' per name is kept; a later matching column falls through to the
                            ' remaining tests and may be stored under its own text. A name holding
                            ' several codes takes the earliest test it meets.
                            Me._cumulativeSummaryHeader.Add("Precipitation (PR)", i)
                        ElseIf (headerName.IndexOf("TRO") <> -1 OrElse headerName.IndexOf("RO") <> -1) AndAlso Not Me._cumulativeSummaryHeader.ContainsKey("Runoff (RO)") Then
                            Me._cumulativeSummaryHeader.Add("Runoff (RO)", i)
                        ElseIf (headerName.IndexOf("TPEF") <> -1 OrElse headerName.IndexOf("PEF") <> -1) AndAlso Not Me._cumulativeSummaryHeader.ContainsKey("Potential Evaporation (PE)") Then
                            Me._cumulativeSummaryHeader.Add("Potential Evaporation (PE)", i)
                        ElseIf (headerName.IndexOf("TPTF") <> -1 OrElse headerName.IndexOf("PTF") <> -1) AndAlso Not Me._cumulativeSummaryHeader.ContainsKey("Potential Transpiration (PT)") Then
                            Me._cumulativeSummaryHeader.Add("Potential Transpiration (PT)", i)
                        ElseIf (headerName.IndexOf("TAEF") <> -1 OrElse headerName.IndexOf("AEF") <> -1) AndAlso Not Me._cumulativeSummaryHeader.ContainsKey("Actual Evaporation (AE)") Then
                            Me._cumulativeSummaryHeader.Add("Actual Evaporation (AE)", i)
                        ElseIf (headerName.IndexOf("TSinktrans") <> -1 OrElse headerName.IndexOf("Sinktrans") <> -1) AndAlso Not Me._cumulativeSummaryHeader.ContainsKey("Transpiration Sink (TS)") Then
                            Me._cumulativeSummaryHeader.Add("Transpiration Sink (TS)", i)
                        ElseIf (headerName.IndexOf("TNF") <> -1 OrElse headerName.IndexOf("NF") <> -1) AndAlso Not Me._cumulativeSummaryHeader.ContainsKey("Net Boundary Flux (NF)") Then
                            Me._cumulativeSummaryHeader.Add("Net Boundary Flux (NF)", i)
                        ElseIf (headerName.IndexOf("TNP") <> -1 OrElse headerName.IndexOf("NP") <> -1) AndAlso Not Me._cumulativeSummaryHeader.ContainsKey("Net Percolation (NP)") Then
                            Me._cumulativeSummaryHeader.Add("Net Percolation (NP)", i)
                        ElseIf (headerName.IndexOf("Vwdiff") <> -1 AndAlso Not Me._cumulativeSummaryHeader.ContainsKey("Water Volume Change (Vwdiff)")) Then
                            Me._cumulativeSummaryHeader.Add("Water Volume Change (Vwdiff)", i)
                        ElseIf (headerName.IndexOf("MaxStorage") <> -1 AndAlso Not Me._cumulativeSummaryHeader.ContainsKey("Maximum Storage (MS)")) Then
                            Me._cumulativeSummaryHeader.Add("Maximum Storage (MS)", i)
                        ElseIf Not Me._cumulativeSummaryHeader.ContainsKey(headerName) Then
                            ' Unrecognised names, including Time itself, are stored under their
                            ' own text; a repeated unrecognised name keeps its first column.
                            Me._cumulativeSummaryHeader.Add(headerName, i)

                        End If


                    End If
                Next

                ' The line after the header row is read and discarded before returning, so data
                ' starts on the line after that.
                oneLine = fsReader.ReadLine

                ' Derived names get the map's current Count as value, which is not a real column;
                ' the loaders only test them for presence. Flux is added only when Maximum Storage
                ' and at least one of PR, RO or AE exist.
                If Me._cumulativeSummaryHeader.ContainsKey("Maximum Storage (MS)") Then
                    If (Me._cumulativeSummaryHeader.ContainsKey("Precipitation (PR)") OrElse Me._cumulativeSummaryHeader.ContainsKey("Runoff (RO)") OrElse Me._cumulativeSummaryHeader.ContainsKey("Actual Evaporation (AE)")) Then
                        Me._cumulativeSummaryHeader.Add("Flux (PR-RO+AE)", Me._cumulativeSummaryHeader.Count)
                    End If
                End If


                ' WBNF needs Net Boundary Flux and Vwdiff; WBS needs Flux, hence Maximum Storage,
                ' and Vwdiff, so it is tested after Flux may have been added.
                If Me._cumulativeSummaryHeader.ContainsKey("Net Boundary Flux (NF)") AndAlso Me._cumulativeSummaryHeader.ContainsKey("Water Volume Change (Vwdiff)") Then
                    Me._cumulativeSummaryHeader.Add("Water Balance - Boundary Flux (WBNF)", Me._cumulativeSummaryHeader.Count)
                End If

                If (Me._cumulativeSummaryHeader.ContainsKey("Flux (PR-RO+AE)") AndAlso Me._cumulativeSummaryHeader.ContainsKey("Water Volume Change (Vwdiff)")) Then
                    Me._cumulativeSummaryHeader.Add("Water Balance - Flux (WBS)", Me._cumulativeSummaryHeader.Count)
                End If

                ' Only the first header row found is used.
                Return
            Else
                oneLine = fsReader.ReadLine
            End If
        End While
    End Sub
#End Region


#Region "Balance Summary Public methods"

    ''' <summary>
    ''' whether there is valid balance summary
    ''' </summary>

    Public Function HasValidBalanceSummaryData() As Boolean
        ' False on an instance built for a data summary, because only the balance path sets it.
        Return Me._hasValidBalanceSummaryData
    End Function
    Public Function GetDefaultBalanceSummaryFileName() As String
        ' Model folder name plus a fixed suffix and no extension, e.g. "Model1_balance_summary".
        Return Me._modelName & "_balance_summary"
    End Function

    Public Sub ReLoadBalanceSummary()
        ' Clearing the series makes LoadBalanceSummary reread the file, which also rebuilds the
        ' header map, _userdefinedboundary and _selDatePeriod; the periodic list stays cached
        ' until ClearbalanceSummary.
        Me._timeSerialbalanceSummary = Nothing
        LoadBalanceSummary(Me._BalanceSummaryFileName)
    End Sub

    ''' <summary>
    ''' Returns the list held by this instance, Nothing before any balance file has been read.
    ''' </summary>
    Public Function userdefinedboundary() As List(Of String)
        Return Me._userdefinedboundary
    End Function

    ''' <summary>
    ''' Applies the same selection rules as GetTimeSerialDataSummary to the balance series: start
    ''' date, one requested time claimed per row, and the kept final row, using _balancesummaryplot.
    ''' </summary>
    Public Function GetTimeSerialBalanceSummary(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal blnCanUseRequestedTimeList As Boolean) As List(Of KeyValuePair(Of Double, ReportBalanceSummary))

        Dim oneItem As KeyValuePair(Of Double, ReportBalanceSummary)
        Dim summaryData As New List(Of KeyValuePair(Of Double, ReportBalanceSummary))
        Dim cumulativeData As ReportBalanceSummary = Nothing
        Dim dummy As New ReportBalanceSummary
        Dim previousCumulativeData As ReportBalanceSummary = Nothing

        Dim blnIsFirstReading As Boolean = True
        If Me._timeSerialbalanceSummary Is Nothing Then
            LoadBalanceSummary(Me._BalanceSummaryFileName)
        End If

        Dim selectedTimeList As New Dictionary(Of Double, Boolean)

        If (blnCanUseRequestedTimeList AndAlso Me.SelectedRequestedData AndAlso Not (IsNothing(_balancesummaryplot))) Then
            Dim requestedList = _balancesummaryplot.RequestedTimeList(svDataSource)

            For i As Integer = 0 To requestedList.Count - 1
                If requestedList(i) >= Me._selStartDate Then
                    selectedTimeList.Add(requestedList(i), False)
                End If

            Next
        End If

        For Each cumulativeItem As KeyValuePair(Of Double, ReportBalanceSummary) In Me._timeSerialbalanceSummary
            If cumulativeItem.Key >= Me._selStartDate Then
                If (blnCanUseRequestedTimeList AndAlso Me.SelectedRequestedData AndAlso Not (IsNothing(selectedTimeList))) Then
                    Dim found As Boolean = False

                    For Each oneRequestedTime As KeyValuePair(Of Double, Boolean) In selectedTimeList
                        'find first requested data not selected previously
                        If (oneRequestedTime.Value = False AndAlso oneRequestedTime.Key <= cumulativeItem.Key) Then
                            found = True
                            selectedTimeList(oneRequestedTime.Key) = True
                            Exit For
                        End If
                    Next

                    If (Not found) Then

                        If (cumulativeItem.Key = Me._timeSerialbalanceSummary(Me._timeSerialbalanceSummary.Count - 1).Key) Then
                            If IsNothing(Me._balancesummaryplot) OrElse cumulativeItem.Key.CompareTo(Me._balancesummaryplot.EndTime) <> 0 Then
                                found = True
                            End If
                        End If

                    End If

                    If (Not found) Then
                        Continue For
                    End If
                End If
                If blnIsFirstReading Then
                    previousCumulativeData = cumulativeItem.Value
                    blnIsFirstReading = False
                End If

                cumulativeData = New ReportBalanceSummary
                oneItem = New KeyValuePair(Of Double, ReportBalanceSummary)(cumulativeItem.Key, cumulativeData)
                summaryData.Add(oneItem)

                'update data
                dummy = cumulativeItem.Value
                If HasBalanceSummaryHeader("Inflow") Then
                    cumulativeData.Inflow = dummy.Inflow
                End If
                If HasBalanceSummaryHeader("Outflow") Then
                    cumulativeData.Outflow = dummy.Outflow
                End If
                If HasBalanceSummaryHeader("Balance") Then
                    cumulativeData.Balance = dummy.Balance
                End If

                ' Boundary values are copied into a new array of the same length, so callers never
                ' share an array with the cached series.
                ReDim cumulativeData.Boundary(dummy.Boundary.Count - 1)

                For i As Integer = 0 To dummy.Boundary.Count - 1
                    cumulativeData.Boundary(i) = dummy.Boundary(i)
                Next

            End If
        Next
        Return summaryData
    End Function
    ''' <summary>
    ''' Cached like the data summary: rebuilt only when the list is empty or Nothing, and the load
    ''' call is a no-op once the series exists.
    ''' </summary>
    Public Function GetPeriodicalBalanceSummary(ByVal svDataSource As SYMENIAFrontEndModelSource) As List(Of ReportBalanceSummary)
        'load summary data
        If Me._balanceSummaryList Is Nothing OrElse Me._balanceSummaryList.Count = 0 Then
            LoadBalanceSummary(Me._BalanceSummaryFileName)
            Me._balanceSummaryList = ParsePeriodicallyCumulativeBalanceSummary(svDataSource)
            ' The last sort pass is BDRY, so the cached list is returned in BDRY order rather than
            ' creation order.
            SortBalanceSummary()
        End If
        Return Me._balanceSummaryList
    End Function
    Public Function GetMaxBalanceCumulativeValue() As Double()
        Dim values() As Double = {Double.MaxValue, Double.MinValue}
        ' Same inverted {Double.MaxValue, Double.MinValue} default as the data summary when no
        ' balance series exists or it is empty.
        If (Not IsNothing(Me._timeSerialbalanceSummary)) Then
            If Me._timeSerialbalanceSummary.Count > 0 Then
                values = Me._timeSerialbalanceSummary(Me._timeSerialbalanceSummary.Count - 1).Value.GetMinMax
            End If
        End If
        Return values
    End Function

    Public Sub ClearbalanceSummary()
        ' Emptying the list makes the next GetPeriodicalBalanceSummary rebuild it, with IDs from 0
        ' again.
        Me._balanceSummaryList = New List(Of ReportBalanceSummary)
    End Sub
    ''' <summary>
    ''' Sort the summary list by inflow, outflow, balance, boundary
    ''' </summary>
    Public Function SortBalanceSummary() As List(Of ReportBalanceSummary)
        ' Each pass writes one rank field; BDRY matches none of the rank branches, so it only
        ' reorders the list.
        SortBalanceSummary(ReportBalanceSummary.SortType.IFW)
        SortBalanceSummary(ReportBalanceSummary.SortType.OFW)
        SortBalanceSummary(ReportBalanceSummary.SortType.BAL)
        SortBalanceSummary(ReportBalanceSummary.SortType.BDRY)
        Return Me._balanceSummaryList
    End Function


    Public Function HasBalanceSummaryHeader(ByVal headerName As String) As Boolean
        ' Returns False while no balance header has been read.
        Return (Not Me._balancecumulativeSummaryHeader Is Nothing AndAlso Me._balancecumulativeSummaryHeader.ContainsKey(headerName))
    End Function
    Public Function GetBalanceSummaryHeaderIndex(ByVal headerName As String) As Integer
        ' Expects the balance header map to exist; boundary names map to their real column
        ' indexes.
        If Me._balancecumulativeSummaryHeader.ContainsKey(headerName) Then
            Return Me._balancecumulativeSummaryHeader.Item(headerName)
        End If
        Return -1
    End Function
    Public Function GetBalanceSummaryHeader() As List(Of String)
        If Me.HasValidBalanceSummaryData Then
            ' Empty list when the balance file had none of Inflow, Outflow or Balance.
            Return ReportBalanceSummary.GetHeader(Me.ModelTimeUnit, Me.ModelVolumeUnit, Me._balancecumulativeSummaryHeader, Me._selDatePeriod)
        End If
        Return New List(Of String)
    End Function
    ''' <summary>
    ''' Sort the summary list by the given type and set the rank of each item
    ''' </summary>
    Private Function SortBalanceSummary(ByVal sortBy As ReportBalanceSummary.SortType) As List(Of ReportBalanceSummary)
        'sort by the given type
        ReportBalanceSummary.OrderBy = sortBy
        ' Relies on the shared OrderBy setting of ReportBalanceSummary, as in the data summary
        ' sort.
        Me._balanceSummaryList.Sort()

        'sort by rank
        Dim prevValue As Double = Double.MinValue
        ' Same dense ranking as the data summary, e.g. values 3, 3, 7 rank 1, 1, 2; boundary
        ' columns get no rank.
        Dim rank As Integer = 0
        For i As Integer = 0 To Me._balanceSummaryList.Count - 1
            With Me._balanceSummaryList.Item(i)
                If sortBy = ReportBalanceSummary.SortType.IFW Then
                    If Not (.Inflow = prevValue) Then
                        rank += 1
                        prevValue = .Inflow
                    End If
                    .IFWRank = rank
                ElseIf sortBy = ReportBalanceSummary.SortType.OFW Then
                    If Not (.Outflow = prevValue) Then
                        rank += 1
                        prevValue = .Outflow
                    End If
                    .OFWRank = rank
                ElseIf sortBy = ReportBalanceSummary.SortType.BAL Then
                    If Not (.Balance = prevValue) Then
                        rank += 1
                        prevValue = .Balance
                    End If
                    .BALRank = rank
                End If
            End With
        Next
        Return Me._balanceSummaryList
    End Function

    ''' <summary>
    ''' Same loading scheme as LoadDataSummary: the list is created first, open and read errors
    ''' become FileNotFoundException, numbers are parsed in the invariant format, and the period is
    ''' chosen from the last time.
    ''' </summary>
    Private Sub LoadBalanceSummary(ByVal fileName As String)
        If IsNothing(Me._timeSerialbalanceSummary) Then
            Me._timeSerialbalanceSummary = New List(Of KeyValuePair(Of Double, ReportBalanceSummary))
            Dim fsReader As IO.StreamReader = Nothing
            Dim inputFileStream As IO.FileStream = Nothing

            Try
                inputFileStream = New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read)
                fsReader = New IO.StreamReader(inputFileStream)
            Catch ex As Exception
                Throw New IO.FileNotFoundException("Cannot open file: " & fileName & " for " & ex.ToString)
            End Try

            If Not fsReader Is Nothing Then
                Try
                    '----------------save current culture info and set to invariant number format for reading files----------------------------'
                    userCulture = System.Globalization.CultureInfo.CurrentCulture
                    Dim modifiedCulture As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture.Clone()
                    modifiedCulture.NumberFormat = New System.Globalization.NumberFormatInfo()
                    System.Threading.Thread.CurrentThread.CurrentCulture = modifiedCulture
                    '---------------end section for saving current culture info and set to invariant number format---------------------------'
                    'init header mapping
                    GetBalanceSummaryHeader(fsReader)
                    Dim oneLine As String = fsReader.ReadLine
                    Dim strSplit() As String = Nothing
                    Dim time As Double
                    ' Rows end at end of file or at a line that is exactly "}"; an empty line is
                    ' not a terminator here and would fail to parse as a time.
                    While (Not oneLine Is Nothing AndAlso oneLine <> "}")
                        strSplit = oneLine.Split(",")
                        time = CDbl(strSplit(0))
                        LoadBalanceOneTime(time, strSplit)
                        oneLine = fsReader.ReadLine
                    End While


                    'set the time unit
                    If time > 365 Then
                        ' Same rule as the data summary: a last time above 365 selects yearly.
                        Me._selDatePeriod = ReportUtils.DatePeriodType.yearly
                    Else
                        Me._selDatePeriod = ReportUtils.DatePeriodType.monthly
                    End If

                Catch ex As Exception
                    Throw New IO.FileNotFoundException("Cannot read file: " & fileName & " due to " & ex.ToString)
                Finally
                    fsReader.Close()
                    '---------------reset to current culture info---------------------------'
                    If Not IsNothing(userCulture) Then
                        System.Threading.Thread.CurrentThread.CurrentCulture = userCulture
                    End If
                    '---------------reset to current culture info---------------------------'
                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds one balance row to the series, parsing the fixed columns and then every remaining
    ''' header entry into the Boundary array.
    ''' </summary>
    Private Sub LoadBalanceOneTime(ByVal time As Double, ByVal strValue() As String)
        Dim curIndex As Integer = -1
        Dim cumulative As New ReportBalanceSummary
        Dim oneVal As New KeyValuePair(Of Double, ReportBalanceSummary)(time, cumulative)
        Me._timeSerialbalanceSummary.Add(oneVal)

        curIndex = GetBalanceSummaryHeaderIndex("Inflow")
        If curIndex <> -1 Then
            cumulative.Inflow = CDbl(strValue(curIndex))
        End If
        curIndex = GetBalanceSummaryHeaderIndex("Outflow")
        If curIndex <> -1 Then
            cumulative.Outflow = CDbl(strValue(curIndex))
        End If
        curIndex = GetBalanceSummaryHeaderIndex("Balance")
        If curIndex <> -1 Then
            cumulative.Balance = CDbl(strValue(curIndex))
        End If

        Dim count As Integer = 0

        ' The Boundary length is the map size minus each fixed column present, and Time is never
        ' in the balance map. E.g. <Time>,<Inflow>,<Outflow>,<Balance>,<B1>,<B2> gives 5 entries
        ' and upper bound 5 − 1 − 3 = 1, i.e. two slots.
        ReDim cumulative.Boundary(_balancecumulativeSummaryHeader.Count - 1 - If(HasBalanceSummaryHeader("Inflow"), 1, 0) - If(HasBalanceSummaryHeader("Outflow"), 1, 0) - If(HasBalanceSummaryHeader("Balance"), 1, 0))

        ' Slots are filled in the order the map is enumerated, so Boundary(k) holds the k-th
        ' non-fixed header entry's column.
        For Each dictitem As KeyValuePair(Of String, Integer) In _balancecumulativeSummaryHeader
            If dictitem.Key <> "Inflow" AndAlso dictitem.Key <> "Outflow" AndAlso dictitem.Key <> "Balance" AndAlso dictitem.Key <> "Time" Then
                curIndex = GetBalanceSummaryHeaderIndex(dictitem.Key)
                cumulative.Boundary(count) = CDbl(strValue(curIndex))
                count += 1
            End If
        Next



    End Sub
    ''' <summary>
    ''' Builds per-period Inflow, Outflow and Balance increments in the same way as the data
    ''' summary, starting from zero; boundary values are not carried into the periodic entries.
    ''' </summary>
    Private Function ParsePeriodicallyCumulativeBalanceSummary(ByVal svDataSource As SYMENIAFrontEndModelSource) As List(Of ReportBalanceSummary)
        Dim currentDatePeriod As Integer = Int32.MinValue
        Dim previousDatePeriod As Integer = Int32.MinValue

        Dim periodicalData As New ReportBalanceSummary
        Dim balanceSummaryList As New List(Of ReportBalanceSummary)
        Dim previousCumulative As New ReportBalanceSummary
        Dim curCumulative As New ReportBalanceSummary
        'init value

        curCumulative.Inflow = 0
        curCumulative.Outflow = 0
        curCumulative.Balance = 0


        ' No requested-time filtering here; rows at or before time 0, or before the start date,
        ' are skipped.
        For Each cumulativeItem As KeyValuePair(Of Double, ReportBalanceSummary) In GetTimeSerialBalanceSummary(svDataSource, False)
            Dim time As Double = cumulativeItem.Key
            If time > 0 Then
                currentDatePeriod = GetDatePeriod(time)
                If Not currentDatePeriod = Int32.MinValue Then
                    If (Not currentDatePeriod = previousDatePeriod) Then
                        periodicalData = New ReportBalanceSummary
                        periodicalData.IdForInternalUse = Me._balanceSummaryList.Count + balanceSummaryList.Count
                        periodicalData.DatePeriod = currentDatePeriod
                        balanceSummaryList.Add(periodicalData)
                        'move on
                        previousDatePeriod = currentDatePeriod
                        If HasBalanceSummaryHeader("Inflow") Then
                            previousCumulative.Inflow = curCumulative.Inflow
                        End If
                        If HasBalanceSummaryHeader("Outflow") Then
                            previousCumulative.Outflow = curCumulative.Outflow
                        End If
                        If HasBalanceSummaryHeader("Balance") Then
                            previousCumulative.Balance = curCumulative.Balance
                        End If
                    End If
                End If

                'update
                curCumulative = cumulativeItem.Value
                ' The last row of each period sets Time and the increments over the previous
                ' period's final cumulative values.
                periodicalData.Time = time
                If HasBalanceSummaryHeader("Inflow") Then
                    periodicalData.Inflow = curCumulative.Inflow - previousCumulative.Inflow
                End If
                If HasBalanceSummaryHeader("Outflow") Then
                    periodicalData.Outflow = curCumulative.Outflow - previousCumulative.Outflow
                End If
                If HasBalanceSummaryHeader("Balance") Then
                    periodicalData.Balance = curCumulative.Balance - previousCumulative.Balance
                End If
            End If

        Next
        'sum the periods for the percent columns
        Dim total As New ReportBalanceSummary
        ' One total object is shared by every period, so after the loop each entry's Total shows
        ' the sum over all periods, not a running sum; e.g. period inflows 5 and 8 leave every
        ' Total.Inflow at 13.
        total.Inflow = 0
        total.Outflow = 0
        total.Balance = 0
        For Each periodical As ReportBalanceSummary In balanceSummaryList
            If HasBalanceSummaryHeader("Inflow") Then total.Inflow += periodical.Inflow
            If HasBalanceSummaryHeader("Outflow") Then total.Outflow += periodical.Outflow
            If HasBalanceSummaryHeader("Balance") Then total.Balance += periodical.Balance
            periodical.Total = total
        Next
        Return balanceSummaryList
    End Function
    ''' <summary>
    ''' Finds the first line containing "&lt;Time&gt;" anywhere, not only at its start, and maps
    ''' each &lt;name&gt; token to its column. Inflow, Outflow and Balance are matched by substring,
    ''' first column only; every other name except Time becomes a boundary, recorded both in
    ''' _userdefinedboundary and in the map.
    ''' </summary>
    Private Sub GetBalanceSummaryHeader(ByVal fsReader As IO.StreamReader)
        Me._balancecumulativeSummaryHeader = New Dictionary(Of String, Integer)
        Me._userdefinedboundary = New List(Of String)

        Dim oneLine As String = fsReader.ReadLine
        Dim headerName As String
        While oneLine IsNot Nothing
            If oneLine.Contains("<Time>") Then
                Dim splitString() As String = oneLine.Split(",")
                For i As Integer = 0 To splitString.Length - 1
                    Dim headerString As String = splitString(i).Trim()
                    Dim startIndex As Integer = headerString.IndexOf("<")
                    Dim endIndex As Integer = headerString.IndexOf(">")
                    If startIndex <> -1 AndAlso endIndex <> -1 Then
                        'get header name
                        headerName = headerString.Substring(startIndex + 1, endIndex - startIndex - 1)
                        'validate
                        If headerName.IndexOf("Inflow") <> -1 AndAlso Not Me._balancecumulativeSummaryHeader.ContainsKey("Inflow") Then
                            Me._balancecumulativeSummaryHeader.Add("Inflow", i)
                        ElseIf headerName.IndexOf("Outflow") <> -1 AndAlso Not Me._balancecumulativeSummaryHeader.ContainsKey("Outflow") Then
                            Me._balancecumulativeSummaryHeader.Add("Outflow", i)
                        ElseIf (headerName.IndexOf("Balance") <> -1 AndAlso Not Me._balancecumulativeSummaryHeader.ContainsKey("Balance")) Then
                            Me._balancecumulativeSummaryHeader.Add("Balance", i)
                        ElseIf headerName <> "Time" Then
                            ' There is no duplicate check here: a repeated boundary name, or a
                            ' second Inflow-like column that falls through under an already used
                            ' name, makes Dictionary.Add throw, and the loader reports that as a
                            ' read failure.
                            userdefinedboundary.Add(headerName)
                            Me._balancecumulativeSummaryHeader.Add(headerName, i)
                        End If
                    End If
                Next
                ' As with the data summary, the line after the header row is consumed and
                ' discarded before returning.
                oneLine = fsReader.ReadLine
                Return
            Else
                oneLine = fsReader.ReadLine
            End If
        End While
    End Sub
#End Region

End Class
End Namespace
