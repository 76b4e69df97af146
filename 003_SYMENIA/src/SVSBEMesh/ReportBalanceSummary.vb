Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities

Namespace SVSBEMesh
''' <summary>
''' Holds one reporting period's inflow, outflow and balance with their ranks and a link to the
''' totals row. It turns them into header and row text whose columns line up only when both sides
''' see the same selection.
''' </summary>
<Serializable()>
Public Class ReportBalanceSummary
    Implements IComparable(Of ReportBalanceSummary)

    Public Const IFW_Short = "IFW"
    Public Const OFW_Short = "OFW"
    Public Const BAL_Short = "BAL"

    ''' <summary>
    ''' These three strings are the keys GetHeader looks up in selectedHeader. The rank headers
    ''' below are written out directly as column titles.
    ''' </summary>
    Public Const IFW_Header = "Inflow"
    Public Const OFW_Header = "Outflow"
    Public Const BAL_Header = "Balance"
    Public Const IFW_Rank_Header = "IFW Rank"
    Public Const OFW_Rank_Header = "OFW Rank"
    Public Const BAL_Rank_Header = "BAL Rank"
    Public Const Percent_IFW_Header = "Percent IFW"
    Public Const Percent_OFW_Header = "Percent OFW"
    Public Const Percent_BAL_Header = "Percent BAL"
    ''' <summary>
    ''' BDRY has no branch of its own in CompareTo, so it sorts by IdForInternalUse.
    ''' </summary>
    Enum SortType
        IFW
        OFW
        BAL
        BDRY
    End Enum


#Region "Fields"
    Private _inflow As Double
    Private _outflow As Double
    Private _balance As Double
    ''' <summary>
    ''' The constructor does not set this, so it stays Nothing until assigned. None of the row,
    ''' header, min/max or comparison code reads it.
    ''' </summary>
    Private _boundary As Double()
    Private _IFWRank As Integer
    Private _OFWRank As Integer
    Private _BALRank As Integer
    ''' <summary>
    ''' This is the fallback sort key that CompareTo uses when OrderBy is BDRY. It is exposed as
    ''' IdForInternalUse.
    ''' </summary>
    Private _idForInternalSort As Integer
    ''' <summary>
    ''' This stays 0 until set. It is always the first cell of a row.
    ''' </summary>
    Private _datePeriod As Integer
    Private _time As Double
    ''' <summary>
    ''' This points to another instance that holds the sums. While it is Nothing, every percent
    ''' property returns Double.MinValue.
    ''' </summary>
    Private _total As ReportBalanceSummary

    ''' <summary>
    ''' This is shared by all instances and threads. Set OrderBy before calling Sort.
    ''' </summary>
    Private Shared _orderBy As SortType

#End Region

    ''' <summary>
    ''' MinValue marks "not set". Ranks left at Integer.MinValue print as empty cells.
    ''' </summary>
    Public Sub New()
        ' GetRowCells writes Time without any check, so an unset time appears as the text of
        ' Double.MinValue rather than as an empty cell.
        _time = Double.MinValue
        _inflow = Double.MinValue
        _outflow = Double.MinValue
        _balance = Double.MinValue
        _IFWRank = Integer.MinValue
        _OFWRank = Integer.MinValue
        _BALRank = Integer.MinValue
    End Sub

    ''' <summary>
    ''' Only key presence in selectedHeader matters, not the value. Column order here must match
    ''' GetRowCells: the period and time, then the values, percents and ranks, each in IFW, OFW, BAL
    ''' order. Any other period type adds no period columns.
    ''' </summary>
    Public Shared Function GetHeader(timeUnit As String, volumeUnit As String, selectedHeader As Dictionary(Of String, Integer), selDatePeriod As ReportUtils.DatePeriodType) As List(Of String)
        Dim lstOfHeaderNames = New List(Of String)

        ' For example, timeUnit "d" gives the two columns "Month" and "Month End Time (d)".
        If selDatePeriod = ReportUtils.DatePeriodType.monthly Then

            lstOfHeaderNames.Add("Month")
            lstOfHeaderNames.Add("Month End Time (" & timeUnit & ")")

        ElseIf selDatePeriod = ReportUtils.DatePeriodType.yearly Then

            lstOfHeaderNames.Add("Year")
            lstOfHeaderNames.Add("Year End Time (" & timeUnit & ")")

        End If

        ' With Inflow and Balance selected and a monthly period, the header is Month, Month End
        ' Time, Inflow, Balance, Inflow (%IFW), Balance (%BAL), IFW Rank, BAL Rank. That is eight
        ' columns, grouped by kind and not by quantity.
        If selectedHeader.ContainsKey(IFW_Header) = True Then
            lstOfHeaderNames.Add("Inflow (" & volumeUnit & ")")
        End If
        If selectedHeader.ContainsKey(OFW_Header) = True Then
            lstOfHeaderNames.Add("Outflow (" & volumeUnit & ")")
        End If
        If selectedHeader.ContainsKey(BAL_Header) = True Then
            lstOfHeaderNames.Add("Balance (" & volumeUnit & ")")
        End If

        If selectedHeader.ContainsKey(IFW_Header) = True Then
            lstOfHeaderNames.Add("Inflow (%IFW)")
        End If
        If selectedHeader.ContainsKey(OFW_Header) = True Then
            lstOfHeaderNames.Add("Outflow (%OFW)")
        End If
        If selectedHeader.ContainsKey(BAL_Header) = True Then
            lstOfHeaderNames.Add("Balance (%BAL)")
        End If

        ' The rank columns take their titles straight from the rank constants instead of adding
        ' the unit text.
        If selectedHeader.ContainsKey(IFW_Header) = True Then
            lstOfHeaderNames.Add(IFW_Rank_Header)
        End If
        If selectedHeader.ContainsKey(OFW_Header) = True Then
            lstOfHeaderNames.Add(OFW_Rank_Header)
        End If
        If selectedHeader.ContainsKey(BAL_Header) = True Then
            lstOfHeaderNames.Add(BAL_Rank_Header)
        End If

        Return lstOfHeaderNames
    End Function

    ''' <summary>
    ''' Joined with ", " and no quoting, so a unit containing a comma shifts the columns.
    ''' </summary>
    Public Shared Function FormatHeader(timeUnit As String, volumeUnit As String, selectedHeader As Dictionary(Of String, Integer), selDatePeriod As ReportUtils.DatePeriodType) As String
        ' Building the list through GetHeader keeps the column order in one place for both the
        ' list form and the text form.
        Dim lstOfHeaderNames As List(Of String) = ReportBalanceSummary.GetHeader(timeUnit, volumeUnit, selectedHeader, selDatePeriod)

        Dim sB As New System.Text.StringBuilder
        ' The separator goes before every entry except the first, so an empty list yields an empty
        ' string.
        For i = 0 To lstOfHeaderNames.Count - 1
            If i > 0 Then
                sB.Append(", ")
            End If
            sB.Append(lstOfHeaderNames(i))
        Next

        Return sB.ToString
    End Function

    ''' <summary>
    ''' The rows always start with DatePeriod and Time. A value column appears only when
    ''' IsValidDouble accepts that value, so the header selection must match which values are
    ''' filled. Numbers become strings through implicit conversion, which follows the current thread
    ''' culture, so a comma decimal separator clashes with the ", " joins.
    ''' </summary>
    Public Function GetRowCells() As List(Of String)
        Dim row As New List(Of String)
        ' These two cells are added for every period type, whereas GetHeader adds its period
        ' columns only for monthly and yearly.
        row.Add(DatePeriod)
        row.Add(Time)

        ' A value that IsValidDouble rejects drops its whole column from this row, instead of
        ' leaving an empty cell.
        If Validator.IsValidDouble(Inflow) = True Then
            row.Add(Me.Inflow)
        End If
        If Validator.IsValidDouble(Outflow) = True Then
            row.Add(Me.Outflow)
        End If
        If Validator.IsValidDouble(Balance) = True Then
            row.Add(Me.Balance)
        End If

        ' The percent cells are gated on the value's validity, not on the percent's, so this group
        ' has exactly the same columns as the value group. A rejected percent becomes "" so that
        ' its column stays in place.
        If Validator.IsValidDouble(Inflow) = True Then
            If Validator.IsValidDouble(PercentInflow) = True Then
                row.Add(PercentInflow)
            Else
                row.Add("")
            End If
        End If
        If Validator.IsValidDouble(Outflow) = True Then
            If Validator.IsValidDouble(PercentOutflow) = True Then
                row.Add(PercentOutflow)
            Else
                row.Add("")
            End If
        End If
        If Validator.IsValidDouble(Balance) = True Then
            If Validator.IsValidDouble(PercentBalance) = True Then
                row.Add(PercentBalance)
            Else
                row.Add("")
            End If
        End If


        ' Ranks are tested against Integer.MinValue directly rather than through Validator. Any
        ' other rank, including 0, is printed.
        If Validator.IsValidDouble(Inflow) = True Then
            If IFWRank <> Integer.MinValue Then
                row.Add(IFWRank)
            Else
                row.Add("")
            End If
        End If
        If Validator.IsValidDouble(Outflow) = True Then
            If OFWRank <> Integer.MinValue Then
                row.Add(OFWRank)
            Else
                row.Add("")
            End If
        End If
        If Validator.IsValidDouble(Balance) = True Then
            If BALRank <> Integer.MinValue Then
                row.Add(BALRank)
            Else
                row.Add("")
            End If
        End If

        Return row
    End Function

    ''' <summary>
    ''' The cells are joined with ", " exactly as in FormatHeader, so a row and its header split
    ''' into the same number of fields only when the value columns match the header selection.
    ''' </summary>
    Public Function FormatRow() As String
        Dim sB As New System.Text.StringBuilder
        Dim row = GetRowCells()

        For i = 0 To row.Count - 1
            If i > 0 Then
                sB.Append(", ")
            End If
            sB.Append(row(i))
        Next

        Return sB.ToString
    End Function

    ''' <summary>
    ''' Index 0 is the minimum and index 1 the maximum. The seeds are the opposite extremes, so the
    ''' first value compared replaces them. If nothing qualifies, the seeds come back unchanged.
    ''' </summary>
    Public Function GetMinMax() As Double()
        Dim arr(0 To 1) As Double
        arr(0) = Double.MaxValue
        arr(1) = Double.MinValue

        ' The maximum checks only exclude Double.MaxValue. An unset Double.MinValue value passes
        ' this test but cannot beat the Double.MinValue seed, so it leaves the maximum unchanged.
        If Me.Inflow <> Double.MaxValue Then
            If Me.Inflow > arr(1) Then
                arr(1) = Me.Inflow
            End If
        End If

        If Me.Outflow <> Double.MaxValue Then
            If Me.Outflow > arr(1) Then
                arr(1) = Me.Outflow
            End If
        End If

        If Me.Balance <> Double.MaxValue Then
            If Me.Balance > arr(1) Then
                arr(1) = Me.Balance
            End If
        End If

        ' The minimum checks use IsValidDouble instead. For example, Inflow 120, Outflow 80 and
        ' Balance -40 give {-40, 120}.
        If Validator.IsValidDouble(Me.Inflow) = True Then
            If Me.Inflow < arr(0) Then
                arr(0) = Me.Inflow
            End If
        End If

        If Validator.IsValidDouble(Me.Outflow) = True Then
            If Me.Outflow < arr(0) Then
                arr(0) = Me.Outflow
            End If
        End If

        If Validator.IsValidDouble(Me.Balance) = True Then
            If Me.Balance < arr(0) Then
                arr(0) = Me.Balance
            End If
        End If

        Return arr
    End Function

    ''' <summary>
    ''' IFW and OFW sort descending with the largest first, while BAL sorts ascending. Passing
    ''' Nothing for other throws.
    ''' </summary>
    Public Function CompareTo(other As ReportBalanceSummary) As Integer Implements IComparable(Of ReportBalanceSummary).CompareTo
        ' The shared OrderBy is read on every comparison, so changing it during a sort mixes
        ' orderings. Take Inflow 5 against 3: 5.CompareTo(3) is 1, and negating it gives -1, so 5
        ' sorts first. Unset Double.MinValue inflows therefore end up last.
        If ReportBalanceSummary.OrderBy = SortType.IFW Then
            Return -Inflow.CompareTo(other.Inflow)
        ElseIf ReportBalanceSummary.OrderBy = SortType.OFW Then
            Return -Outflow.CompareTo(other.Outflow)
        ElseIf ReportBalanceSummary.OrderBy = SortType.BAL Then
            ' Balance has no negation, so the smallest balance comes first, and unset
            ' Double.MinValue balances lead the list.
            Return Balance.CompareTo(other.Balance)
        Else
            ' This branch serves BDRY and any other SortType value.
            Return _idForInternalSort.CompareTo(other._idForInternalSort)
        End If
    End Function

    ''' <summary>
    ''' XmlIgnore on every property means XmlSerializer writes none of them. The Serializable
    ''' attribute covers the fields only.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property DatePeriod As Integer
        Get
            Return _datePeriod
        End Get
        Set(ByVal value As Integer)
            _datePeriod = value
        End Set
    End Property
    ''' <summary>
    ''' Time is the period's end time that GetHeader labels "Month End Time" or "Year End Time".
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property Time As Double
        Get
            Return _time
        End Get
        Set(ByVal value As Double)
            _time = value
        End Set
    End Property
    <System.Xml.Serialization.XmlIgnore()>
    Public Property Inflow() As Double
        Get
            Return _inflow
        End Get
        Set(ByVal value As Double)
            _inflow = value
        End Set
    End Property
    <System.Xml.Serialization.XmlIgnore()>
    Public Property Outflow() As Double
        Get
            Return _outflow
        End Get
        Set(ByVal value As Double)
            _outflow = value
        End Set
    End Property
    <System.Xml.Serialization.XmlIgnore()>
    Public Property Balance() As Double
        Get
            Return _balance
        End Get
        Set(ByVal value As Double)
            _balance = value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the stored array itself, so changes a caller makes to its elements alter
    ''' this instance.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property Boundary() As Double()
        Get
            Return _boundary
        End Get
        Set(ByVal value As Double())
            _boundary = value
        End Set
    End Property
    ''' <summary>
    ''' The sums over all periods that the percent columns take each period's share of.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property Total() As ReportBalanceSummary
        Get
            Return _total
        End Get
        Set(ByVal value As ReportBalanceSummary)
            _total = value
        End Set
    End Property
    ''' <summary>
    ''' This is the period's share of the total in percent. For example, Inflow 25 with Total.Inflow
    ''' 200 gives 12.5. Zero or negative inflow, a missing Total, or a total of zero or less all
    ''' return Double.MinValue.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentInflow As Double
        Get
            If Inflow > 0 AndAlso Validator.IsValidDouble(Inflow) = True AndAlso Total IsNot Nothing AndAlso Total.Inflow > 0 Then
                Return (Inflow / Total.Inflow) * 100.0
            Else
                Return Double.MinValue
            End If
        End Get
    End Property
    ''' <summary>
    ''' This follows the same rule as PercentInflow, applied to Outflow and Total.Outflow.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentOutflow As Double
        Get
            If Outflow > 0 AndAlso Validator.IsValidDouble(Outflow) = True AndAlso Total IsNot Nothing AndAlso Total.Outflow > 0 Then
                Return (Outflow / Total.Outflow) * 100.0
            Else
                Return Double.MinValue
            End If
        End Get
    End Property
    <System.Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property PercentBalance As Double
        Get
            ' Because both checks require a value greater than 0, a negative balance never gets a
            ' percent, even when the total balance is negative as well.
            If Balance > 0 AndAlso Validator.IsValidDouble(Balance) = True AndAlso Total IsNot Nothing AndAlso Total.Balance > 0 Then
                Return (Balance / Total.Balance) * 100.0
            Else
                Return Double.MinValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Nothing in this class sets the ranks. Callers assign them, typically after sorting with the
    ''' matching OrderBy.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property IFWRank() As Integer
        Get
            Return _IFWRank
        End Get
        Set(value As Integer)
            _IFWRank = value
        End Set
    End Property
    <System.Xml.Serialization.XmlIgnore()>
    Public Property OFWRank() As Integer
        Get
            Return _OFWRank
        End Get
        Set(value As Integer)
            _OFWRank = value
        End Set
    End Property
    <System.Xml.Serialization.XmlIgnore()>
    Public Property BALRank() As Integer
        Get
            Return _BALRank
        End Get
        Set(value As Integer)
            _BALRank = value
        End Set
    End Property
    ''' <summary>
    ''' Because this property is Shared, it sets the order for every instance, and CompareTo reads
    ''' it on each call.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Shared Property OrderBy As SortType
        Get
            Return _orderBy
        End Get
        Set(ByVal value As SortType)
            _orderBy = value
        End Set
    End Property
    ''' <summary>
    ''' This property reads and writes _idForInternalSort, the key that CompareTo falls back to for
    ''' BDRY.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public Property IdForInternalUse() As Integer
        Get
            Return _idForInternalSort
        End Get
        Set(value As Integer)
            _idForInternalSort = value
        End Set
    End Property
End Class
End Namespace
