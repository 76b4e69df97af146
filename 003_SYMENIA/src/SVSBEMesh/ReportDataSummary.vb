' Holds one reporting period's water-balance totals, their percentages of precipitation and their
' ranks, and turns them into comma-separated header and data lines. Every quantity starts at
' Double.MinValue and every rank at Integer.MinValue. Those sentinels decide which cells a row
' gets. GetHeader picks columns from the keys of a selection dictionary, while GetRowCells picks
' cells by which values pass Validator.IsValidDouble, so header and row line up only when exactly
' the selected quantities have been assigned. Sorting goes through CompareTo, which reads the
' shared OrderBy setting, so OrderBy must be set before a list of these is sorted, and it applies
' to every instance at once.
Imports SYMENIA.SYMENIAUtilities

Namespace SVSBEMesh
''' <summary>
''' Marked Serializable so its private fields can be serialized, while every property in this file
''' carries XmlIgnore, which keeps them all out of XmlSerializer output.
''' </summary>
<Serializable> Public Class ReportDataSummary
    Implements IComparable(Of ReportDataSummary)
    ''' <summary>
    ''' Each quantity field holds Double.MinValue until assigned. GetRowCells writes a quantity, and
    ''' the Percent properties use it, only when Validator.IsValidDouble accepts the stored value.
    ''' </summary>
    Private _precipitation As Double
    Private _runoff As Double
    Private _potentialEvaporation As Double
    Private _potentialTranspiration As Double
    Private _actualEvaporation As Double
    Private _transpirationsink As Double
    ''' <summary>
    ''' Labelled "Flux (PR-RO+AE)" in headers, but this class only stores the value and never
    ''' derives it from precipitation, runoff and actual evaporation, so it changes only through its
    ''' own setter.
    ''' </summary>
    Private _NFSum As Double
    ''' <summary>
    ''' Reported under the code NF and the title Net Boundary Flux, not under a name built from
    ''' NPTop.
    ''' </summary>
    Private _NPTop As Double
    ''' <summary>
    ''' Net percolation, reported as NP. Its rank field is _NPRank, not _NetPercolationRank.
    ''' </summary>
    Private _netPercolation As Double
    Private _Vwdiff As Double
    Private _WBNF As Double
    Private _WBS As Double
    ''' <summary>
    ''' Maximum storage gets value, percentage and rank columns like the others, but GetMinMax does
    ''' not scan it.
    ''' </summary>
    Private _MS As Double
    ''' <summary>
    ''' Ranks are assigned from outside the class. Integer.MinValue, set by the constructor, means
    ''' "not ranked", and GetRowCells writes an empty cell for it.
    ''' </summary>
    Private _PrecRank As Integer
    Private _RORank As Integer
    Private _PERank As Integer
    Private _PTRank As Integer
    Private _AERank As Integer
    Private _TSRank As Integer
    Private _NFSumRank As Integer
    Private _NPTopRank As Integer
    Private _NPRank As Integer
    Private _VwdiffRank As Integer
    Private _WBNFRank As Integer
    Private _WBSRank As Integer
    Private _MSRank As Integer
    ''' <summary>
    ''' Fallback sort key that CompareTo uses when OrderBy matches none of the quantity branches. It
    ''' is exposed as IdForInternalUse.
    ''' </summary>
    Private _idForInternalSort As Integer
    ''' <summary>
    ''' Period number written as the first cell of every row. The constructor does not set it, so it
    ''' starts at 0.
    ''' </summary>
    Private _datePeriod As Integer
    ''' <summary>
    ''' End time of the period, written as the second cell of every row. It starts at
    ''' Double.MinValue.
    ''' </summary>
    Private _time As Double
    ''' <summary>
    ''' A single Shared value for the whole process. Every CompareTo call on every instance reads
    ''' it, so one assignment changes how all lists of this type sort.
    ''' </summary>
    Private Shared _orderBy As SortType

    ''' <summary>
    ''' Short codes for each quantity. NFSum's code spells out its formula, while NPTop's code is
    ''' NF, matching its header title.
    ''' </summary>
    Public Const PR_Short As String = "PR"
    Public Const RO_Short As String = "RO"
    Public Const PE_Short As String = "PE"
    Public Const PT_Short As String = "PT"
    Public Const AE_Short As String = "AE"
    Public Const TS_Short As String = "TS"
    Public Const NFSum_Short As String = "PR-RO+AE"
    Public Const NPTop_Short As String = "NF"
    Public Const NP_Short As String = "NP"
    Public Const Vwdiff_Short As String = "Vwdiff"
    Public Const WBNF_Short As String = "WBNF"
    Public Const WBS_Short As String = "WBS"
    Public Const MS_Short As String = "MS"

    ''' <summary>
    ''' These titles double as the keys GetHeader looks up in the selection dictionary. GetHeader
    ''' writes its own literal copies with units appended, so editing a constant here changes which
    ''' key selects a column but not the text printed for it.
    ''' </summary>
    Public Const PR_Header As String = "Precipitation (PR)"
    Public Const RO_Header As String = "Runoff (RO)"
    Public Const PE_Header As String = "Potential Evaporation (PE)"
    Public Const PT_Header As String = "Potential Transpiration (PT)"
    Public Const AE_Header As String = "Actual Evaporation (AE)"
    Public Const TS_Header As String = "Transpiration Sink (TS)"
    Public Const NFSum_Header As String = "Flux (PR-RO+AE)"
    Public Const NPTop_Header As String = "Net Boundary Flux (NF)"
    Public Const NP_Header As String = "Net Percolation (NP)"
    Public Const Vwdiff_Header As String = "Water Volume Change (Vwdiff)"
    Public Const WBNF_Header As String = "Water Balance - Boundary Flux (WBNF)"
    Public Const WBS_Header As String = "Water Balance - Flux (WBS)"
    Public Const MS_Header As String = "Maximum Storage (MS)"

    ''' <summary>
    ''' Rank column titles. GetHeader writes them verbatim, without units, in the final group of
    ''' columns.
    ''' </summary>
    Public Const PR_Rank_Header As String = "PR Rank"
    Public Const RO_Rank_Header As String = "RO Rank"
    Public Const PE_Rank_Header As String = "PE Rank"
    Public Const PT_Rank_Header As String = "PT Rank"
    Public Const AE_Rank_Header As String = "AE Rank"
    Public Const TS_Rank_Header As String = "TS Rank"
    Public Const NFSum_Rank_Header As String = "(PR-RO+AE) Rank"
    Public Const NPTop_Rank_Header As String = "NF Rank"
    Public Const NP_Rank_Header As String = "NP Rank"
    Public Const Vwdiff_Rank_Header As String = "Vwdiff Rank"
    Public Const WBNF_Rank_Header As String = "WBNF Rank"
    Public Const WBS_Rank_Header As String = "WBS Rank"
    Public Const MS_Rank_Header As String = "MS Rank"

    ''' <summary>
    ''' Titles for percentage-of-precipitation columns. There is no PR entry, matching the Percent
    ''' properties, which exist for every quantity except precipitation.
    ''' </summary>
    Public Const Percent_RO_Header As String = "Percent RO"
    Public Const Percent_PE_Header As String = "Percent PE"
    Public Const Percent_PT_Header As String = "Percent PT"
    Public Const Percent_AE_Header As String = "Percent AE"
    Public Const Percent_TS_Header As String = "Percent TS"
    Public Const Percent_NFSum_Header As String = "Percent (PR-RO+AE)"
    Public Const Percent_NPTop_Header As String = "Percent NF"
    Public Const Percent_NP_Header As String = "Percent NP"
    Public Const Percent_Vwdiff_Header As String = "Percent Vwdiff"
    Public Const Percent_WBNF_Header As String = "Percent WBNF"
    Public Const Percent_WBS_Header As String = "Percent WBS"
    Public Const Percent_MS_Header As String = "Percent MS"

    ''' <summary>
    '''   Initializes a new ReportDataSummary instance.
    ''' </summary>
    Public Sub New()
        ' Seeding every quantity and Time with Double.MinValue, and every rank with
        ' Integer.MinValue, gives "not set" a value the output code can test for. Without it, an
        ' unassigned field would read as a real zero. DatePeriod and the sort id are left at their
        ' default of 0.
        _time = Double.MinValue
        ' values are all initializing to effectively null values
        _precipitation = Double.MinValue
        _runoff = Double.MinValue
        _potentialEvaporation = Double.MinValue
        _potentialTranspiration = Double.MinValue
        _actualEvaporation = Double.MinValue
        _transpirationsink = Double.MinValue
        _NFSum = Double.MinValue
        _NPTop = Double.MinValue
        _netPercolation = Double.MinValue
        _Vwdiff = Double.MinValue
        _WBNF = Double.MinValue
        _WBS = Double.MinValue
        _MS = Double.MinValue
        ' Integer.MinValue is the exact value GetRowCells compares each rank against when it
        ' decides between writing the rank and writing an empty cell.
        _PrecRank = Integer.MinValue
        _RORank = Integer.MinValue
        _PERank = Integer.MinValue
        _AERank = Integer.MinValue
        _PTRank = Integer.MinValue
        _TSRank = Integer.MinValue
        _NFSumRank = Integer.MinValue
        _NPTopRank = Integer.MinValue
        _NPRank = Integer.MinValue
        _VwdiffRank = Integer.MinValue
        _WBNFRank = Integer.MinValue
        _WBSRank = Integer.MinValue
        _MSRank = Integer.MinValue
    End Sub

    ''' <summary>
    ''' Builds column titles in four groups: period and end time, absolute values in volumeUnit, the
    ''' same quantities as a percentage of PR, then ranks. Only whether a key is present in
    ''' selectedHeader matters; its Integer value is never read. For example, keys PR_Header and
    ''' RO_Header with a yearly period give Year, Year End Time (d), Precipitation (PR) (m3), Runoff
    ''' (RO) (m3), Runoff (RO) (%PR), PR Rank, RO Rank.
    ''' </summary>
    Public Shared Function GetHeader(timeUnit As String, volumeUnit As String, selectedHeader As Dictionary(Of String, Integer), selDatePeriod As SYMENIA.SYMENIAUtilities.ReportUtils.DatePeriodType) As List(Of String)
        Dim resultList = New List(Of String)
        ' Only the monthly and yearly period types add the two leading columns. Any other
        ' DatePeriodType starts the list directly with the quantity columns.
        If selDatePeriod = SYMENIA.SYMENIAUtilities.ReportUtils.DatePeriodType.monthly Then
            resultList.Add("Month")
            resultList.Add("Month End Time (" & timeUnit & ")")
        ElseIf selDatePeriod = SYMENIA.SYMENIAUtilities.ReportUtils.DatePeriodType.yearly Then
            resultList.Add("Year")
            resultList.Add("Year End Time (" & timeUnit & ")")
        End If
        ' The order of these checks fixes the column order. It must stay identical to the order of
        ' the quantity checks in GetRowCells, or values land under the wrong titles.
        If selectedHeader.ContainsKey(PR_Header) Then resultList.Add("Precipitation (PR) (" & volumeUnit & ")")
        If selectedHeader.ContainsKey(RO_Header) Then resultList.Add("Runoff (RO) (" & volumeUnit & ")")
        If selectedHeader.ContainsKey(PE_Header) Then resultList.Add("Potential Evaporation (PE) (" & volumeUnit & ")")
        If selectedHeader.ContainsKey(PT_Header) Then resultList.Add("Potential Transpiration (PT) (" & volumeUnit & ")")
        If selectedHeader.ContainsKey(AE_Header) Then resultList.Add("Actual Evaporation (AE) (" & volumeUnit & ")")
        If selectedHeader.ContainsKey(TS_Header) Then resultList.Add("Transpiration Sink (TS) (" & volumeUnit & ")")
        ' The printed title is a literal, not NFSum_Header plus a unit, so both strings have to be
        ' edited together.
        If selectedHeader.ContainsKey(NFSum_Header) Then resultList.Add("Flux (PR-RO+AE) (" & volumeUnit & ")")
        If selectedHeader.ContainsKey(NPTop_Header) Then resultList.Add("Net Boundary Flux (NF) (" & volumeUnit & ")")
        If selectedHeader.ContainsKey(NP_Header) Then resultList.Add("Net Percolation (NP) (" & volumeUnit & ")")
        If selectedHeader.ContainsKey(Vwdiff_Header) Then resultList.Add("Water Volume Change (Vwdiff) (" & volumeUnit & ")")
        If selectedHeader.ContainsKey(WBNF_Header) Then resultList.Add("Water Balance - Boundary Flux (WBNF) (" & volumeUnit & ")")
        If selectedHeader.ContainsKey(WBS_Header) Then resultList.Add("Water Balance - Flux (WBS) (" & volumeUnit & ")")
        If selectedHeader.ContainsKey(MS_Header) Then resultList.Add("Maximum Storage (MS) (" & volumeUnit & ")")

        ' The percentage group begins at RO because precipitation has no percentage of itself.
        ' GetRowCells likewise emits no percentage cell for PR.
        If selectedHeader.ContainsKey(RO_Header) Then resultList.Add("Runoff (RO) (%PR)")
        If selectedHeader.ContainsKey(PE_Header) Then resultList.Add("Potential Evaporation (PE) (%PR)")
        If selectedHeader.ContainsKey(PT_Header) Then resultList.Add("Potential Transpiration (PT) (%PR)")
        If selectedHeader.ContainsKey(AE_Header) Then resultList.Add("Actual Evaporation (AE) (%PR)")
        If selectedHeader.ContainsKey(TS_Header) Then resultList.Add("Transpiration Sink (TS) (%PR)")
        If selectedHeader.ContainsKey(NFSum_Header) Then resultList.Add("Flux (PR-RO+AE) (%PR)")
        If selectedHeader.ContainsKey(NPTop_Header) Then resultList.Add("Net Boundary Flux (NF) (%PR)")
        If selectedHeader.ContainsKey(NP_Header) Then resultList.Add("Net Percolation (NP) (%PR)")
        If selectedHeader.ContainsKey(Vwdiff_Header) Then resultList.Add("Water Volume Change (Vwdiff) (%PR)")
        If selectedHeader.ContainsKey(WBNF_Header) Then resultList.Add("Water Balance - Boundary Flux (WBNF) (%PR)")
        If selectedHeader.ContainsKey(WBS_Header) Then resultList.Add("Water Balance - Flux (WBS) (%PR)")
        If selectedHeader.ContainsKey(MS_Header) Then resultList.Add("Maximum Storage (MS) (%PR)")

        ' The rank group does include PR, so a selected PR contributes two columns (value and
        ' rank) while every other selected quantity contributes three.
        If selectedHeader.ContainsKey(PR_Header) Then resultList.Add(PR_Rank_Header)
        If selectedHeader.ContainsKey(RO_Header) Then resultList.Add(RO_Rank_Header)
        If selectedHeader.ContainsKey(PE_Header) Then resultList.Add(PE_Rank_Header)
        If selectedHeader.ContainsKey(PT_Header) Then resultList.Add(PT_Rank_Header)
        If selectedHeader.ContainsKey(AE_Header) Then resultList.Add(AE_Rank_Header)
        If selectedHeader.ContainsKey(TS_Header) Then resultList.Add(TS_Rank_Header)
        If selectedHeader.ContainsKey(NFSum_Header) Then resultList.Add(NFSum_Rank_Header)
        If selectedHeader.ContainsKey(NPTop_Header) Then resultList.Add(NPTop_Rank_Header)
        If selectedHeader.ContainsKey(NP_Header) Then resultList.Add(NP_Rank_Header)
        If selectedHeader.ContainsKey(Vwdiff_Header) Then resultList.Add(Vwdiff_Rank_Header)
        If selectedHeader.ContainsKey(WBNF_Header) Then resultList.Add(WBNF_Rank_Header)
        If selectedHeader.ContainsKey(WBS_Header) Then resultList.Add(WBS_Rank_Header)
        If selectedHeader.ContainsKey(MS_Header) Then resultList.Add(MS_Rank_Header)
        Return resultList
    End Function

    ''' <summary>
    ''' Joins GetHeader's titles into one line with ", " between them. Titles are written as they
    ''' are, with no quoting or escaping. Three titles A, B and C give "A, B, C", and an empty
    ''' selection with a non-monthly, non-yearly period gives an empty string.
    ''' </summary>
    Public Shared Function FormatHeader(timeUnit As String, volumeUnit As String,
                                        selectedHeader As Dictionary(Of String, Integer), selDatePeriod As SYMENIA.SYMENIAUtilities.ReportUtils.DatePeriodType) As String
        Dim resultList = GetHeader(timeUnit, volumeUnit, selectedHeader, selDatePeriod)
        Dim sb As New System.Text.StringBuilder
        For i = 0 To resultList.Count - 1
            ' The separator goes before every title except the first, so the line has no leading
            ' or trailing comma.
            If i > 0 Then sb.Append(", ")
            sb.Append(resultList.Item(i))
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Produces one row's cells in the same four groups as GetHeader: DatePeriod and Time, each
    ''' quantity accepted by Validator.IsValidDouble, its percentage of PR, then its rank.
    ''' Percentage and rank cells appear only when the quantity itself was written. They fall back
    ''' to an empty string, not to nothing, so every written quantity other than PR yields exactly
    ''' three cells and PR yields two. Numbers enter the List(Of String) through Visual Basic's
    ''' implicit conversion to String.
    ''' </summary>
    Public Function GetRowCells() As List(Of String)
        Dim resultList = New List(Of String)
        ' Period and time are written unconditionally, even if Time still holds its
        ' Double.MinValue starting value.
        resultList.Add(Me.DatePeriod)
        resultList.Add(Me.Time)
        ' The validity test on each stored value is what stands in for GetHeader's dictionary
        ' lookup. A quantity left at its constructor value is expected to fail it and so produce
        ' no cell.
        If Validator.IsValidDouble(Me.Precipitation) Then resultList.Add(Me.Precipitation)
        If Validator.IsValidDouble(Me.Runoff) Then resultList.Add(Me.Runoff)
        If Validator.IsValidDouble(Me.PotentialEvaporation) Then resultList.Add(Me.PotentialEvaporation)
        If Validator.IsValidDouble(Me.PotentialTranspiration) Then resultList.Add(Me.PotentialTranspiration)
        If Validator.IsValidDouble(Me.ActualEvaporation) Then resultList.Add(Me.ActualEvaporation)
        If Validator.IsValidDouble(Me.TranspirationSink) Then resultList.Add(Me.TranspirationSink)
        If Validator.IsValidDouble(Me.NFSum) Then resultList.Add(Me.NFSum)
        If Validator.IsValidDouble(Me.NPTop) Then resultList.Add(Me.NPTop)
        If Validator.IsValidDouble(Me.NetPercolation) Then resultList.Add(Me.NetPercolation)
        If Validator.IsValidDouble(Me.Vwdiff) Then resultList.Add(Me.Vwdiff)
        If Validator.IsValidDouble(Me.WBNF) Then resultList.Add(Me.WBNF)
        If Validator.IsValidDouble(Me.WBS) Then resultList.Add(Me.WBS)
        If Validator.IsValidDouble(Me.MS) Then resultList.Add(Me.MS)
        ' The gate tests the quantity, not the percentage. With RO = 30 and PR = 0, the runoff
        ' cell is written, PercentRunoff takes its fallback branch, and the percentage cell
        ' becomes "" so the later columns do not shift left.
        If Validator.IsValidDouble(Me.Runoff) Then
            If Validator.IsValidDouble(Me.PercentRunoff) Then
                resultList.Add(Me.PercentRunoff)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.PotentialEvaporation) Then
            If Validator.IsValidDouble(Me.PercentPE) Then
                resultList.Add(Me.PercentPE)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.PotentialTranspiration) Then
            If Validator.IsValidDouble(Me.PercentPT) Then
                resultList.Add(Me.PercentPT)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.ActualEvaporation) Then
            If Validator.IsValidDouble(Me.PercentAE) Then
                resultList.Add(Me.PercentAE)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.TranspirationSink) Then
            If Validator.IsValidDouble(Me.PercentTS) Then
                resultList.Add(Me.PercentTS)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.NFSum) Then
            If Validator.IsValidDouble(Me.PercentNFSum) Then
                resultList.Add(Me.PercentNFSum)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.NPTop) Then
            If Validator.IsValidDouble(Me.PercentNPTop) Then
                resultList.Add(Me.PercentNPTop)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.NetPercolation) Then
            If Validator.IsValidDouble(Me.PercentNP) Then
                resultList.Add(Me.PercentNP)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.Vwdiff) Then
            If Validator.IsValidDouble(Me.PercentVwdiff) Then
                resultList.Add(Me.PercentVwdiff)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.WBNF) Then
            If Validator.IsValidDouble(Me.PercentWBNF) Then
                resultList.Add(Me.PercentWBNF)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.WBS) Then
            If Validator.IsValidDouble(Me.PercentWBS) Then
                resultList.Add(Me.PercentWBS)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.MS) Then
            If Validator.IsValidDouble(Me.PercentMS) Then
                resultList.Add(Me.PercentMS)
            Else
                resultList.Add("")
            End If
        End If

        ' Rank cells follow the value group's order. For example, PrecRank = 3 writes "3", and a
        ' precipitation value that was never ranked writes "".
        If Validator.IsValidDouble(Me.Precipitation) Then
            If Me.PrecRank <> Integer.MinValue Then
                resultList.Add(Me.PrecRank)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.Runoff) Then
            If Me.RORank <> Integer.MinValue Then
                resultList.Add(Me.RORank)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.PotentialEvaporation) Then
            If Me.PERank <> Integer.MinValue Then
                resultList.Add(Me.PERank)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.PotentialTranspiration) Then
            If Me.PTRank <> Integer.MinValue Then
                resultList.Add(Me.PTRank)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.ActualEvaporation) Then
            If Me.AERank <> Integer.MinValue Then
                resultList.Add(Me.AERank)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.TranspirationSink) Then
            If Me.TSRank <> Integer.MinValue Then
                resultList.Add(Me.TSRank)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.NFSum) Then
            If Me.NFSumRank <> Integer.MinValue Then
                resultList.Add(Me.NFSumRank)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.NPTop) Then
            If Me.NPTopRank <> Integer.MinValue Then
                resultList.Add(Me.NPTopRank)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.NetPercolation) Then
            If Me.NPRank <> Integer.MinValue Then
                resultList.Add(Me.NPRank)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.Vwdiff) Then
            If Me.VwdiffRank <> Integer.MinValue Then
                resultList.Add(Me.VwdiffRank)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.WBNF) Then
            If Me.WBNFRank <> Integer.MinValue Then
                resultList.Add(Me.WBNFRank)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.WBS) Then
            If Me.WBSRank <> Integer.MinValue Then
                resultList.Add(Me.WBSRank)
            Else
                resultList.Add("")
            End If
        End If
        If Validator.IsValidDouble(Me.MS) Then
            If Me.MSRank <> Integer.MinValue Then
                resultList.Add(Me.MSRank)
            Else
                resultList.Add("")
            End If
        End If
        Return resultList
    End Function

    ''' <summary>
    ''' Joins GetRowCells with ", " in the same way FormatHeader joins titles. A row therefore lines
    ''' up with the header only when both lists have the same length and order.
    ''' </summary>
    Public Function FormatRow() As String
        Dim sb As New System.Text.StringBuilder
        Dim resultList As List(Of String) = Me.GetRowCells

        For i = 0 To resultList.Count - 1
            If i > 0 Then sb.Append(", ")
            sb.Append(resultList.Item(i))
        Next
        Return sb.ToString

    End Function

    ''' <summary>
    ''' Returns a two-element array: index 0 is the smallest and index 1 the largest of the twelve
    ''' quantities Precipitation through WBS. If nothing qualifies, the starting pair
    ''' {Double.MaxValue, Double.MinValue} comes back unchanged, with the minimum above the maximum.
    ''' Example: PR = 10, RO = 2 and every other field at its sentinel gives a maximum of 10, and a
    ''' minimum of 2 when Validator.IsValidDouble rejects the sentinels.
    ''' </summary>
    Public Function GetMinMax() As Double()
        'Return the minimum and maximum values of the fields in the array of doubles
        Dim minMax As Double() = {Double.MaxValue, Double.MinValue}
        ' The maximum pass filters on "not Double.MaxValue" rather than calling the validator.
        ' Unset fields hold Double.MinValue, which cannot exceed the starting maximum, so they
        ' still never become the result.
        If Me.Precipitation <> Double.MaxValue Then
            If Me.Precipitation > minMax(1) Then minMax(1) = Me.Precipitation
        End If
        If Me.Runoff <> Double.MaxValue Then
            If Me.Runoff > minMax(1) Then minMax(1) = Me.Runoff
        End If
        If Me.PotentialEvaporation <> Double.MaxValue Then
            If Me.PotentialEvaporation > minMax(1) Then minMax(1) = Me.PotentialEvaporation
        End If
        If Me.PotentialTranspiration <> Double.MaxValue Then
            If Me.PotentialTranspiration > minMax(1) Then minMax(1) = Me.PotentialTranspiration
        End If
        If Me.ActualEvaporation <> Double.MaxValue Then
            If Me.ActualEvaporation > minMax(1) Then minMax(1) = Me.ActualEvaporation
        End If
        If Me.TranspirationSink <> Double.MaxValue Then
            If Me.TranspirationSink > minMax(1) Then minMax(1) = Me.TranspirationSink
        End If

        If Me.NFSum <> Double.MaxValue Then
            If Me.NFSum > minMax(1) Then minMax(1) = Me.NFSum
        End If
        If Me.NPTop <> Double.MaxValue Then
            If Me.NPTop > minMax(1) Then minMax(1) = Me.NPTop
        End If
        If Me.NetPercolation <> Double.MaxValue Then
            If Me.NetPercolation > minMax(1) Then minMax(1) = Me.NetPercolation
        End If
        If Me.Vwdiff <> Double.MaxValue Then
            If Me.Vwdiff > minMax(1) Then minMax(1) = Me.Vwdiff
        End If
        If Me.WBNF <> Double.MaxValue Then
            If Me.WBNF > minMax(1) Then minMax(1) = Me.WBNF
        End If
        If Me.WBS <> Double.MaxValue Then
            If Me.WBS > minMax(1) Then minMax(1) = Me.WBS
        End If
        ' The minimum pass does need the validator. Otherwise a Double.MinValue sentinel would sit
        ' below every real value and always become the minimum.
        If Validator.IsValidDouble(Me.Precipitation) Then
            If Me.Precipitation < minMax(0) Then minMax(0) = Me.Precipitation
        End If
        If Validator.IsValidDouble(Me.Runoff) Then
            If Me.Runoff < minMax(0) Then minMax(0) = Me.Runoff
        End If
        If Validator.IsValidDouble(Me.PotentialEvaporation) Then
            If Me.PotentialEvaporation < minMax(0) Then minMax(0) = Me.PotentialEvaporation
        End If
        If Validator.IsValidDouble(Me.PotentialTranspiration) Then
            If Me.PotentialTranspiration < minMax(0) Then minMax(0) = Me.PotentialTranspiration
        End If
        If Validator.IsValidDouble(Me.ActualEvaporation) Then
            If Me.ActualEvaporation < minMax(0) Then minMax(0) = Me.ActualEvaporation
        End If
        If Validator.IsValidDouble(Me.TranspirationSink) Then
            If Me.TranspirationSink < minMax(0) Then minMax(0) = Me.TranspirationSink
        End If

        If Validator.IsValidDouble(Me.NFSum) Then
            If Me.NFSum < minMax(0) Then minMax(0) = Me.NFSum
        End If
        If Validator.IsValidDouble(Me.NPTop) Then
            If Me.NPTop < minMax(0) Then minMax(0) = Me.NPTop
        End If
        If Validator.IsValidDouble(Me.NetPercolation) Then
            If Me.NetPercolation < minMax(0) Then minMax(0) = Me.NetPercolation
        End If
        If Validator.IsValidDouble(Me.Vwdiff) Then
            If Me.Vwdiff < minMax(0) Then minMax(0) = Me.Vwdiff
        End If
        If Validator.IsValidDouble(Me.WBNF) Then
            If Me.WBNF < minMax(0) Then minMax(0) = Me.WBNF
        End If
        If Validator.IsValidDouble(Me.WBS) Then
            If Me.WBS < minMax(0) Then minMax(0) = Me.WBS
        End If
        Return minMax
    End Function

    ''' <summary>
    ''' Orders by the quantity named in the shared OrderBy. PR, RO, NFSum, NPTop, NP, VWDIFF, WBNF,
    ''' WBS and MS sort largest first because the comparison is negated, while PE, PT, AE and TS
    ''' sort smallest first. Example with OrderBy = PR: 5 against 3 gives 1, negated to -1, so 5
    ''' sorts ahead. An unset field sorts last in the descending orders and first in the ascending
    ''' ones. other must not be Nothing.
    ''' </summary>
    Public Function CompareTo(other As ReportDataSummary) As Integer Implements IComparable(Of ReportDataSummary).CompareTo
        If OrderBy = SortType.PR Then
            Return (-1 * Me.Precipitation.CompareTo(other.Precipitation))
        ElseIf OrderBy = SortType.RO Then
            Return (-1 * Me.Runoff.CompareTo(other.Runoff))
        ElseIf OrderBy = SortType.PE Then
            Return (Me.PotentialEvaporation.CompareTo(other.PotentialEvaporation))
        ElseIf OrderBy = SortType.PT Then
            Return (Me.PotentialTranspiration.CompareTo(other.PotentialTranspiration))
        ElseIf OrderBy = SortType.AE Then
            Return (Me.ActualEvaporation.CompareTo(other.ActualEvaporation))
        ElseIf OrderBy = SortType.TS Then
            Return (Me.TranspirationSink.CompareTo(other.TranspirationSink))
        ElseIf OrderBy = SortType.NFSum Then
            Return (-1 * Me.NFSum.CompareTo(other.NFSum))
        ElseIf OrderBy = SortType.NPTop Then
            Return (-1 * Me.NPTop.CompareTo(other.NPTop))
        ElseIf OrderBy = SortType.NP Then
            Return (-1 * Me.NetPercolation.CompareTo(other.NetPercolation))
        ElseIf OrderBy = SortType.VWDIFF Then
            Return (-1 * Me.Vwdiff.CompareTo(other.Vwdiff))
        ElseIf OrderBy = SortType.WBNF Then
            Return (-1 * Me.WBNF.CompareTo(other.WBNF))
        ElseIf OrderBy = SortType.WBS Then
            Return (-1 * Me.WBS.CompareTo(other.WBS))
        ElseIf OrderBy = SortType.MS Then
            Return (-1 * Me.MS.CompareTo(other.MS))
        Else
            ' Reached for SortType.ID, the only enum member without its own branch. Ties on the id
            ' compare as equal.
            Return Me._idForInternalSort.CompareTo(other._idForInternalSort)
        End If
    End Function

    ''' <summary>
    ''' XmlIgnore here, as on every property in this file, keeps the value out of XmlSerializer
    ''' output.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property DatePeriod() As Integer
        Get
            Return _datePeriod
        End Get
        Set(ByVal value As Integer)
            _datePeriod = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property Time() As Double
        Get
            Return _time
        End Get
        Set(ByVal value As Double)
            _time = value
        End Set
    End Property

    ''' <summary>
    ''' Precipitation is the denominator of every Percent property. Any value of 0 or below, the
    ''' Double.MinValue sentinel included, makes them all return Double.MinValue.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property Precipitation() As Double
        Get
            Return _precipitation
        End Get
        Set(ByVal value As Double)
            _precipitation = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property Runoff() As Double
        Get
            Return _runoff
        End Get
        Set(ByVal value As Double)
            _runoff = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property PotentialEvaporation() As Double
        Get
            Return _potentialEvaporation
        End Get
        Set(ByVal value As Double)
            _potentialEvaporation = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property PotentialTranspiration() As Double
        Get
            Return _potentialTranspiration
        End Get
        Set(ByVal value As Double)
            _potentialTranspiration = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property ActualEvaporation() As Double
        Get
            Return _actualEvaporation
        End Get
        Set(ByVal value As Double)
            _actualEvaporation = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property TranspirationSink() As Double
        Get
            Return _transpirationsink
        End Get
        Set(ByVal value As Double)
            _transpirationsink = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property NFSum() As Double
        Get
            Return _NFSum
        End Get
        Set(ByVal value As Double)
            _NFSum = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property NPTop() As Double
        Get
            Return _NPTop
        End Get
        Set(ByVal value As Double)
            _NPTop = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property NetPercolation() As Double
        Get
            Return _netPercolation
        End Get
        Set(ByVal value As Double)
            _netPercolation = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property Vwdiff() As Double
        Get
            Return _Vwdiff
        End Get
        Set(ByVal value As Double)
            _Vwdiff = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property WBNF() As Double
        Get
            Return _WBNF
        End Get
        Set(ByVal value As Double)
            _WBNF = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property WBS() As Double
        Get
            Return _WBS
        End Get
        Set(ByVal value As Double)
            _WBS = value
        End Set
    End Property
    ''' <summary>
    ''' MS gets value, percentage and rank columns in the output methods, but GetMinMax does not
    ''' include it.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property MS() As Double
        Get
            Return _MS
        End Get
        Set(ByVal value As Double)
            _MS = value
        End Set
    End Property
    ''' <summary>
    ''' Runoff as a percentage of precipitation, recomputed on every read. The Precipitation &gt; 0
    ''' test avoids dividing by zero and also rejects the negative sentinel, and AndAlso skips the
    ''' validator call when that test fails. Example: RO = 25, PR = 200 gives 25 / 200 * 100 = 12.5.
    ''' A failed check returns Double.MinValue, the same sentinel the stored fields use.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentRunoff() As Double
        Get
            If Me.Precipitation > 0 AndAlso Validator.IsValidDouble(Me.Runoff) Then
                Return Me.Runoff / Me.Precipitation * 100
            Else
                Return Double.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same formula and guards as PercentRunoff. Nothing caps the result, so PE = 300 with PR = 200
    ''' gives 150.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentPE() As Double
        Get
            If Me.Precipitation > 0 AndAlso Validator.IsValidDouble(Me.PotentialEvaporation) Then
                Return Me.PotentialEvaporation / Me.Precipitation * 100
            Else
                Return Double.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same pattern for potential transpiration. The result depends on both fields at the moment of
    ''' reading, so changing Precipitation changes every percentage at once.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentPT() As Double
        Get
            If Me.Precipitation > 0 AndAlso Validator.IsValidDouble(Me.PotentialTranspiration) Then
                Return Me.PotentialTranspiration / Me.Precipitation * 100
            Else
                Return Double.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same pattern for actual evaporation.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentAE() As Double
        Get
            If Me.Precipitation > 0 AndAlso Validator.IsValidDouble(Me.ActualEvaporation) Then
                Return Me.ActualEvaporation / Me.Precipitation * 100
            Else
                Return Double.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same pattern for the transpiration sink.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentTS() As Double
        Get
            If Me.Precipitation > 0 AndAlso Validator.IsValidDouble(Me.TranspirationSink) Then
                Return Me.TranspirationSink / Me.Precipitation * 100
            Else
                Return Double.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' This property is declared before PercentNFSum, but that does not matter. Column order comes
    ''' only from GetHeader and GetRowCells, where NFSum comes before NPTop.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentNPTop() As Double
        Get
            If Me.Precipitation > 0 AndAlso Validator.IsValidDouble(Me.NPTop) Then
                Return Me.NPTop / Me.Precipitation * 100
            Else
                Return Double.MinValue
            End If
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentNFSum() As Double
        Get
            If Me.Precipitation > 0 AndAlso Validator.IsValidDouble(Me.NFSum) Then
                Return Me.NFSum / Me.Precipitation * 100
            Else
                Return Double.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same pattern for net percolation, shown in the NP percentage column.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentNP() As Double
        Get
            If Me.Precipitation > 0 AndAlso Validator.IsValidDouble(Me.NetPercolation) Then
                Return Me.NetPercolation / Me.Precipitation * 100
            Else
                Return Double.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' A negative volume change keeps its sign: Vwdiff = -50 with PR = 200 gives -25.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentVwdiff() As Double
        Get
            If Me.Precipitation > 0 AndAlso Validator.IsValidDouble(Me.Vwdiff) Then
                Return Me.Vwdiff / Me.Precipitation * 100
            Else
                Return Double.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same pattern for WBNF. A negative balance yields a negative percentage in the same way.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentWBNF() As Double
        Get
            If Me.Precipitation > 0 AndAlso Validator.IsValidDouble(Me.WBNF) Then
                Return Me.WBNF / Me.Precipitation * 100
            Else
                Return Double.MinValue
            End If
        End Get
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentWBS() As Double
        Get
            If Me.Precipitation > 0 AndAlso Validator.IsValidDouble(Me.WBS) Then
                Return Me.WBS / Me.Precipitation * 100
            Else
                Return Double.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same pattern for maximum storage.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentMS() As Double
        Get
            If Me.Precipitation > 0 AndAlso Validator.IsValidDouble(Me.MS) Then
                Return Me.MS / Me.Precipitation * 100
            Else
                Return Double.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Rank properties only store what they are given; nothing in this class computes a rank.
    ''' Leaving one at Integer.MinValue yields an empty rank cell whenever its quantity is written.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property PrecRank() As Integer
        Get
            Return _PrecRank
        End Get
        Set(ByVal value As Integer)
            _PrecRank = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()>
    Public Property RORank() As Integer
        Get
            Return _RORank
        End Get
        Set(ByVal value As Integer)
            _RORank = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property PERank() As Integer
        Get
            Return _PERank
        End Get
        Set(ByVal value As Integer)
            _PERank = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property PTRank() As Integer
        Get
            Return _PTRank
        End Get
        Set(ByVal value As Integer)
            _PTRank = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property AERank() As Integer
        Get
            Return _AERank
        End Get
        Set(ByVal value As Integer)
            _AERank = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property TSRank() As Integer
        Get
            Return _TSRank
        End Get
        Set(ByVal value As Integer)
            _TSRank = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property NFSumRank() As Integer
        Get
            Return _NFSumRank
        End Get
        Set(ByVal value As Integer)
            _NFSumRank = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property NPTopRank() As Integer
        Get
            Return _NPTopRank
        End Get
        Set(ByVal value As Integer)
            _NPTopRank = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property NPRank() As Integer
        Get
            Return _NPRank
        End Get
        Set(ByVal value As Integer)
            _NPRank = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property VwdiffRank() As Integer
        Get
            Return _VwdiffRank
        End Get
        Set(ByVal value As Integer)
            _VwdiffRank = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property WBNFRank() As Integer
        Get
            Return _WBNFRank
        End Get
        Set(ByVal value As Integer)
            _WBNFRank = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property WBSRank() As Integer
        Get
            Return _WBSRank
        End Get
        Set(ByVal value As Integer)
            _WBSRank = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()>
    Public Property MSRank() As Integer
        Get
            Return _MSRank
        End Get
        Set(ByVal value As Integer)
            _MSRank = value
        End Set
    End Property

    ''' <summary>
    ''' Every comparison reads this value, so set it before calling Sort and leave it unchanged
    ''' until the sort returns. It also stays in force for every later sort of any ReportDataSummary
    ''' list.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Shared Property OrderBy() As SortType
        Get
            Return _orderBy
        End Get
        Set(ByVal value As SortType)
            _orderBy = value
        End Set
    End Property

    ''' <summary>
    ''' Public face of _idForInternalSort. Within this class only CompareTo reads it, and only when
    ''' OrderBy falls through to the id branch.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property IdForInternalUse() As Integer
        Get
            Return _idForInternalSort
        End Get
        Set(ByVal value As Integer)
            _idForInternalSort = value
        End Set
    End Property

    ''' <summary>
    ''' One member per sortable quantity plus ID. CompareTo has a dedicated branch for every member
    ''' except ID, which takes the id fallback, so a new member added here without a branch would
    ''' also sort by id.
    ''' </summary>
    <Serializable> Public Enum SortType
        PR
        RO
        PE
        PT
        AE
        TS
        NFSum
        NPTop
        NP
        VWDIFF
        WBNF
        WBS
        MS
        ID
    End Enum

End Class
End Namespace
