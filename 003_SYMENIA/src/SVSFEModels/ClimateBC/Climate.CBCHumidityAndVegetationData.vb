' Turns the stored climate and vegetation tables (temperature, relative humidity, potential
' evaporation, leaf area index, root depth and root top) into parallel x/y ArrayLists or
' TimeSerialData lists. Each builder first picks a last index: when RepeatAllClimateData or the
' table's own repeat flag is set, it asks a GetMaxVirtual...Index helper and reads through
' ReadVirtual...TableRecord with flagRepeat; otherwise it walks the stored list. Offsets are added
' to values only when ApplyCTOffset or ApplyRHOffset is set. The Read...TableData methods pass
' each index in ascending order to a private ReadSingle... helper and share a preTime variable by
' reference, which is how repeated times are skipped across calls.
#Region "Imports"

Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports NLog
Imports NLog.Fluent
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAUtilities.Algorithms

#End Region

Namespace SVSFEModels.ClimateBC
    Partial Public Class Climate

        Partial Public Class CBC

#Region "Climate Parameter Functions"

            ''' <summary>
            ''' Builds the daily mean temperature series: x gets each record's ElementTime and y the
            ''' midpoint of min and max. With min 10, max 20, MinCTOffset 1 and MaxCTOffset 3 and
            ''' offsets on, y is 0.5*(10+1+20+3) = 17. An empty or missing CTMinMaxDataList throws;
            ''' otherwise the result is always True.
            ''' </summary>
            Public Function GetTemperatureAVERAGEArrayLists(ByRef x_output As ArrayList, ByRef y_output As ArrayList) As Boolean
                If CTMinMaxDataList Is Nothing OrElse CTMinMaxDataList.Count = 0 Then
                    Throw New NullReferenceException("CTMinMaxDataList cannot be Null or empty")
                End If
                ' The lists are ByRef, so a Nothing argument is replaced by a new list that the
                ' caller receives back.
                If x_output Is Nothing Then
                    x_output = New ArrayList
                End If
                If y_output Is Nothing Then
                    y_output = New ArrayList
                End If
                ' Existing contents are cleared, so calling again rebuilds the series rather than
                ' appending to it.
                x_output.Clear()
                y_output.Clear()
                Dim maxIndex As Integer
                Dim flagRepeat As Boolean = False
                ' With repeating on, the last index comes from the virtual-index helper and may
                ' differ from the stored count; ReadVirtualCTDetailedTableRecord with flagRepeat
                ' supplies the records for those indices.
                If Me.RepeatAllClimateData OrElse Me.RepeatCTMinMaxData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualCTDetailedIndex(True)
                Else
                    maxIndex = CTMinMaxDataList.Count - 1
                End If
                For i As Integer = 0 To maxIndex
                    Dim CT_ad As CT_MINMAX_DATA = ReadVirtualCTDetailedTableRecord(i, True, flagRepeat)
                    ' A record is kept only when its time differs from the last x added, so of
                    ' consecutive records sharing a time only the first is used. OrElse makes i =
                    ' 0 skip the lookup, which would otherwise index x_output at -1.
                    If i = 0 OrElse CT_ad.ElementTime <> x_output(x_output.Count - 1) Then
                        x_output.Add(CT_ad.ElementTime)
                        If Me.ApplyCTOffset Then
                            y_output.Add(0.5 * (CT_ad.MinTemp + Me.MinCTOffset + CT_ad.MaxTemp + Me.MaxCTOffset))
                        Else
                            y_output.Add(0.5 * (CT_ad.MinTemp + CT_ad.MaxTemp))
                        End If
                    End If
                Next
                Return True
            End Function

            ''' <summary>
            ''' Relative-humidity counterpart of the mean temperature builder: y is the midpoint of
            ''' MinRH and MaxRH, with MinRHOffset and MaxRHOffset added when ApplyRHOffset is set.
            ''' An empty or missing RHAMinMaxDataList throws.
            ''' </summary>
            Public Function GetRHAVERAGEArrayLists(ByRef x_output As ArrayList, ByRef y_output As ArrayList) As Boolean
                If RHAMinMaxDataList Is Nothing OrElse RHAMinMaxDataList.Count = 0 Then
                    Throw New NullReferenceException("RHAMinMaxDataList cannot be Null or empty")
                End If
                If x_output Is Nothing Then
                    x_output = New ArrayList
                End If
                If y_output Is Nothing Then
                    y_output = New ArrayList
                End If
                x_output.Clear()
                y_output.Clear()
                Dim maxIndex As Integer
                Dim flagRepeat As Boolean = False
                If Me.RepeatAllClimateData OrElse Me.RepeatRHAMinMaxData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualRHAMinMaxIndex(True)
                Else
                    maxIndex = RHAMinMaxDataList.Count - 1
                End If
                For i As Integer = 0 To maxIndex
                    Dim RH_ad As RHA_MINMAX_DATA = ReadVirtualRHAMinMaxTableRecord(i, True, flagRepeat)
                    ' CDbl is needed because the ArrayList holds Object values; the comparison is
                    ' then numeric.
                    If i = 0 OrElse RH_ad.Time <> CDbl(x_output(x_output.Count - 1)) Then
                        x_output.Add(RH_ad.Time)
                        If Me.ApplyRHOffset Then
                            y_output.Add(0.5 * (RH_ad.MinRH + Me.MinRHOffset + RH_ad.MaxRH + Me.MaxRHOffset))
                        Else
                            y_output.Add(0.5 * (RH_ad.MinRH + RH_ad.MaxRH))
                        End If
                    End If
                Next
                Return True
            End Function

            ''' <summary>
            ''' Builds the potential evaporation series from EBCPotentialDataList with no offset
            ''' applied. Unlike the other builders, an empty or missing list returns False instead
            ''' of throwing, and the output lists are then left untouched.
            ''' </summary>
            Public Function GetPEArrayLists(ByRef x_output As ArrayList, ByRef y_output As ArrayList) As Boolean
                If EBCPotentialDataList Is Nothing OrElse EBCPotentialDataList.Count = 0 Then
                    Return False
                End If
                If x_output Is Nothing Then
                    x_output = New ArrayList
                End If
                If y_output Is Nothing Then
                    y_output = New ArrayList
                End If
                x_output.Clear()
                y_output.Clear()
                Dim maxIndex As Integer
                Dim flagRepeat As Boolean = False
                If Me.RepeatAllClimateData OrElse Me.RepeatEBCPotentialData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualEBCPotentialIndex(True)
                Else
                    maxIndex = EBCPotentialDataList.Count - 1
                End If
                For i As Integer = 0 To maxIndex
                    Dim ad As Climate.EBC_Potential_DATA = ReadVirtualEBCPotentialTableRecord(i, True, flagRepeat)
                    If i = 0 OrElse ad.Time <> CDbl(x_output(x_output.Count - 1)) Then
                        x_output.Add(ad.Time)
                        y_output.Add(ad.PE)
                    End If
                Next
                Return True
            End Function

            ''' <summary>
            ''' Builds the single-value relative humidity series from RHADataList. Only MaxRHOffset
            ''' is added here, since each record has one value rather than a min/max pair.
            ''' </summary>
            Public Function GetRHArrayLists(ByRef x_output As ArrayList, ByRef y_output As ArrayList) As Boolean
                If RHADataList Is Nothing OrElse RHADataList.Count = 0 Then
                    Throw New NullReferenceException("RHADataList cannot be Null or empty")
                End If
                If x_output Is Nothing Then
                    x_output = New ArrayList
                End If
                If y_output Is Nothing Then
                    y_output = New ArrayList
                End If
                x_output.Clear()
                y_output.Clear()
                Dim maxIndex As Integer
                Dim flagRepeat As Boolean = False
                If Me.RepeatAllClimateData OrElse Me.RepeatRHAData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualRHAIndex(True)
                Else
                    maxIndex = RHADataList.Count - 1
                End If
                For i As Integer = 0 To maxIndex
                    Dim RH_ad As RHA_DATA = ReadVirtualRHATableRecord(i, True, flagRepeat)
                    If i = 0 OrElse RH_ad.Time <> CDbl(x_output(x_output.Count - 1)) Then
                        x_output.Add(RH_ad.Time)
                        If Me.ApplyRHOffset Then
                            y_output.Add(RH_ad.RHA + Me.MaxRHOffset)
                        Else
                            y_output.Add(RH_ad.RHA)
                        End If
                    End If
                Next
                Return True
            End Function

            ''' <summary>
            ''' Builds the single-value temperature series from CTDataList, adding only MaxCTOffset
            ''' when ApplyCTOffset is set. An empty or missing list throws.
            ''' </summary>
            Public Function GetTemperatureArrayLists(ByRef x_output As ArrayList, ByRef y_output As ArrayList) As Boolean
                If CTDataList Is Nothing OrElse CTDataList.Count = 0 Then
                    Throw New NullReferenceException("CTDataList cannot be Null or empty")
                End If
                If x_output Is Nothing Then
                    x_output = New ArrayList
                End If
                If y_output Is Nothing Then
                    y_output = New ArrayList
                End If
                x_output.Clear()
                y_output.Clear()
                Dim maxIndex As Integer
                Dim flagRepeat As Boolean = False
                If Me.RepeatAllClimateData OrElse Me.RepeatCTData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualCTIndex(True)
                Else
                    maxIndex = CTDataList.Count - 1
                End If
                For i As Integer = 0 To maxIndex
                    Dim CT_ad As CT_DATA = ReadVirtualCTTableRecord(i, True, flagRepeat)
                    If i = 0 OrElse CT_ad.Time <> CDbl(x_output(x_output.Count - 1)) Then
                        x_output.Add(CT_ad.Time)
                        If Me.ApplyCTOffset Then
                            y_output.Add(CT_ad.Temperature + MaxCTOffset)
                        Else
                            y_output.Add(CT_ad.Temperature)
                        End If
                    End If
                Next
                Return True
            End Function

            ''' <summary>
            ''' Fills three index-aligned lists: times, minimum RH and maximum RH. When offsets
            ''' apply, each bound gets its own offset: MinRHOffset on the minimum and MaxRHOffset on
            ''' the maximum.
            ''' </summary>
            Public Function GetRHMAXMINArrayLists(ByRef x_output As ArrayList, ByRef y_output_MIN As ArrayList, ByRef y_output_MAX As ArrayList) As Boolean
                If RHAMinMaxDataList Is Nothing OrElse RHAMinMaxDataList.Count = 0 Then
                    Throw New NullReferenceException("RHAMinMaxDataList cannot be Null or empty")
                End If
                If x_output Is Nothing Then
                    x_output = New ArrayList
                End If
                If y_output_MIN Is Nothing Then
                    y_output_MIN = New ArrayList
                End If
                If y_output_MAX Is Nothing Then
                    y_output_MAX = New ArrayList
                End If
                x_output.Clear()
                y_output_MIN.Clear()
                y_output_MAX.Clear()
                Dim maxIndex As Integer
                Dim flagRepeat As Boolean = False
                If Me.RepeatAllClimateData OrElse Me.RepeatRHAMinMaxData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualRHAMinMaxIndex(True)
                Else
                    maxIndex = RHAMinMaxDataList.Count - 1
                End If
                For i As Integer = 0 To maxIndex
                    Dim RH_ad As RHA_MINMAX_DATA = ReadVirtualRHAMinMaxTableRecord(i, True, flagRepeat)
                    If i = 0 OrElse RH_ad.Time <> CDbl(x_output(x_output.Count - 1)) Then
                        x_output.Add(RH_ad.Time)
                        If Me.ApplyRHOffset Then
                            y_output_MIN.Add(RH_ad.MinRH + Me.MinRHOffset)
                            y_output_MAX.Add(RH_ad.MaxRH + Me.MaxRHOffset)
                        Else
                            y_output_MIN.Add(RH_ad.MinRH)
                            y_output_MAX.Add(RH_ad.MaxRH)
                        End If
                    End If
                Next
                Return True
            End Function

            ''' <summary>
            ''' Fills three index-aligned lists: times, minimum temperature and maximum temperature
            ''' from CTMinMaxDataList. Each bound gets its own offset when ApplyCTOffset is set. The
            ''' x list receives ElementTime.
            ''' </summary>
            Public Function GetTemperatureMAXMINArrayLists(ByRef x_output As ArrayList, ByRef y_output_MIN As ArrayList, ByRef y_output_MAX As ArrayList) As Boolean
                If CTMinMaxDataList Is Nothing OrElse CTMinMaxDataList.Count = 0 Then
                    Throw New NullReferenceException("CTMinMaxDataList cannot be Null or empty")
                End If
                If x_output Is Nothing Then
                    x_output = New ArrayList
                End If
                If y_output_MIN Is Nothing Then
                    y_output_MIN = New ArrayList
                End If
                If y_output_MAX Is Nothing Then
                    y_output_MAX = New ArrayList
                End If
                x_output.Clear()
                y_output_MIN.Clear()
                y_output_MAX.Clear()
                Dim maxIndex As Integer
                Dim flagRepeat As Boolean = False
                If Me.RepeatAllClimateData OrElse Me.RepeatCTMinMaxData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualCTDetailedIndex(True)
                Else
                    maxIndex = CTMinMaxDataList.Count - 1
                End If
                For i As Integer = 0 To maxIndex
                    Dim CT_ad As CT_MINMAX_DATA = ReadVirtualCTDetailedTableRecord(i, True, flagRepeat)
                    If i = 0 OrElse CT_ad.Time <> x_output(x_output.Count - 1) Then
                        x_output.Add(CT_ad.ElementTime)
                        If Me.ApplyCTOffset Then
                            y_output_MIN.Add(CT_ad.MinTemp + Me.MinCTOffset)
                            y_output_MAX.Add(CT_ad.MaxTemp + Me.MaxCTOffset)
                        Else
                            y_output_MIN.Add(CT_ad.MinTemp)
                            y_output_MAX.Add(CT_ad.MaxTemp)
                        End If
                    End If
                Next
                Return True
            End Function

            ''' <summary>
            ''' Returns the min/max temperature series as TimeSerialData items keyed by Time. A new
            ''' item is added only when its time differs from the previous item's KeyValue. An empty
            ''' or missing list throws rather than returning an empty series.
            ''' </summary>
            Public Function GetTemperatureSerialData() As IList(Of SYMENIAUtilities.TimeSerialData)
                If CTMinMaxDataList Is Nothing OrElse CTMinMaxDataList.Count = 0 Then
                    Throw New NullReferenceException("CTMinMaxDataList cannot be Null or empty")
                End If
                Dim timeSeries As New List(Of SYMENIAUtilities.TimeSerialData)
                Dim maxIndex As Integer
                Dim flagRepeat As Boolean = False
                If Me.RepeatAllClimateData OrElse Me.RepeatCTMinMaxData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualCTDetailedIndex(True)
                Else
                    maxIndex = CTMinMaxDataList.Count - 1
                End If
                For i As Integer = 0 To maxIndex
                    Dim CT_data As CT_MINMAX_DATA = ReadVirtualCTDetailedTableRecord(i, True, flagRepeat)
                    If i = 0 OrElse CT_data.Time <> timeSeries(timeSeries.Count - 1).KeyValue Then
                        Dim temp As New SYMENIAUtilities.TimeSerialData
                        temp.KeyValue = CT_data.Time
                        If Me.ApplyCTOffset Then
                            temp.MaxValue = CT_data.MaxTemp + Me.MaxCTOffset
                            temp.MinValue = CT_data.MinTemp + Me.MinCTOffset
                        Else
                            temp.MaxValue = CT_data.MaxTemp
                            temp.MinValue = CT_data.MinTemp
                        End If
                        timeSeries.Add(temp)
                    End If
                Next
                Return timeSeries
            End Function

            ''' <summary>
            ''' Decides whether air relative humidity input is required. The first branch is tested
            ''' first, so SVFLUX with neither a potential nor an actual evaporation method gives
            ''' False whatever CBCType is. Because AndAlso binds tighter than OrElse, the CBCType
            ''' test in the second branch applies to every softwareID. So RIGOROUS_THERMAL_BALANCE
            ''' or WILSON_APPROXIMATION gives True for any software that did not hit the first
            ''' branch.
            ''' </summary>
            Public Function RHAirNeeded(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
                If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX AndAlso CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.NO_POTENTIAL_EVAP_OPTION AndAlso CurrentActualEvapMethod = ACTUAL_EVAP_METHOD.NO_MOISTURE_FLUX_CALCULATION Then
                    Return False
                ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX AndAlso (CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Penman OrElse CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Thornthwaite OrElse CurrentActualEvapMethod = ACTUAL_EVAP_METHOD.Wilson_Empirical_Equation OrElse CurrentActualEvapMethod = ACTUAL_EVAP_METHOD.Wilson_Limiting_Equation OrElse CurrentActualEvapMethod = ACTUAL_EVAP_METHOD.Wilson_Penman OrElse CurrentActualEvapMethod = ACTUAL_EVAP_METHOD.Tran_And_Monteith) OrElse (CBCType = CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE OrElse CBCType = CBC_DATA_TYPE.WILSON_APPROXIMATION) Then
                    Return True
                Else
                    Return False
                End If
            End Function

            ''' <summary>
            ''' Read Relative Humidity data into array lists
            ''' </summary>
            ''' <param name="x_values">time [second]</param>
            ''' <param name="y_values">relative humidity [%]</param>
            Public Function ReadRHATableData(ByRef x_values As ArrayList, ByRef y_values As ArrayList) As Boolean
                ' At least two records are required, because the per-record reader also looks at
                ' index i+1. RHADataList is dereferenced directly here, so it must not be Nothing.
                If RHADataList.Count < 2 Then
                    Return False
                End If
                Dim flagRepeat As Boolean = False
                Dim maxIndex As Integer
                If Me.RepeatAllClimateData Or Me.RepeatRHAData Then
                    flagRepeat = True
                    maxIndex = Me.GetMaxVirtualRHAIndex(True)
                Else
                    maxIndex = RHADataList.Count - 1
                End If
                ' preTime starts at -1 so the first record is never treated as a repeat, unless
                ' its own time is exactly -1.
                Dim preTime As Double = -1.0
                For k = 0 To maxIndex
                    ' The first record that fails stops the loop and returns False. Points already
                    ' appended stay in the caller's lists.
                    If Not ReadSingleRHATableRecord(k, x_values, y_values, preTime, flagRepeat) Then
                        Return False
                    End If
                Next
                Return True
            End Function

            ''' <summary>
            ''' Appends the plot points for record i according to RHAType and updates preTime. A
            ''' record is skipped if its time equals preTime or the next record's time. For times 5,
            ''' 5, 6, index 0 is skipped and index 1 is emitted, so the last record of a run of
            ''' equal times supplies the value. Returns False only for an empty list or an index
            ''' beyond the virtual maximum.
            ''' </summary>
            Private Function ReadSingleRHATableRecord(ByVal i As Integer, ByRef x_values As ArrayList, ByRef y_values As ArrayList, Optional ByRef preTime As Double = 0.0, Optional ByVal flagRepeat As Boolean = False) As Boolean
                If RHADataList.Count = 0 Then
                    Return False
                End If
                ' The bound always comes from GetMaxVirtualRHAIndex(True), whatever flagRepeat is.
                Dim maxIndex As Integer = Me.GetMaxVirtualRHAIndex(True)
                If i > maxIndex Then
                    Return False
                End If
                Dim rh_ad_pre As RHA_DATA = ReadVirtualRHATableRecord(i, True, flagRepeat)
                If preTime = rh_ad_pre.Time Then
                    Return True
                End If
                ' Index i+1 is read even when i is the last index; what comes back for that index
                ' is decided by ReadVirtualRHATableRecord.
                Dim rh_ad_nxt As RHA_DATA = ReadVirtualRHATableRecord(i + 1, True, flagRepeat)
                If rh_ad_nxt.Time = rh_ad_pre.Time Then
                    Return True
                End If
                ' preTime is updated only for records that are emitted, so the next call compares
                ' against the last emitted time.
                preTime = rh_ad_pre.Time
                Dim currentValue As Double
                If Me.ApplyRHOffset Then
                    currentValue = rh_ad_pre.RHA + Me.MaxRHOffset
                Else
                    currentValue = rh_ad_pre.RHA
                End If
                ' Linear and spline interpolation need just one point per record; the
                ' interpolation itself is done by whoever consumes the lists.
                If RHAType = INTERPOLATION_METHOD.LINEAR OrElse RHAType = INTERPOLATION_METHOD.SPLINE Then
                    x_values.Add(rh_ad_pre.Time)
                    y_values.Add(currentValue)
                ElseIf RHAType = INTERPOLATION_METHOD.STEP_FUNCTION Then
                    Dim c As Double
                    ' The first record has no predecessor, so it contributes a single point at its
                    ' own time.
                    If i = 0 Then
                        x_values.Add(rh_ad_pre.Time)
                        y_values.Add(currentValue)
                    ElseIf i = maxIndex Then
                        Dim rh_ad_pre_pre As RHA_DATA = ReadPreviousDistinctRecord(Of RHA_DATA)(i, RHADataList, flagRepeat)
                        c = (rh_ad_pre.Time - rh_ad_pre_pre.Time) / 10.0 / 2.0
                        x_values.Add(rh_ad_pre.Time - c)
                        x_values.Add(rh_ad_pre.Time)
                        If Me.ApplyRHOffset Then
                            y_values.Add(rh_ad_pre_pre.RHA + Me.MaxRHOffset)
                            ' With offsets, both ends carry MaxRHOffset, so the midpoint is the
                            ' offset previous value plus half the difference.
                            y_values.Add(rh_ad_pre_pre.RHA + Me.MaxRHOffset + (rh_ad_pre.RHA + Me.MaxRHOffset - (rh_ad_pre_pre.RHA + Me.MaxRHOffset)) / 2)
                        Else
                            y_values.Add(rh_ad_pre_pre.RHA)
                            y_values.Add(rh_ad_pre_pre.RHA + (rh_ad_pre.RHA - rh_ad_pre_pre.RHA) / 2)
                        End If
                    Else
                        Dim rh_ad_pre_pre As RHA_DATA = ReadPreviousDistinctRecord(Of RHA_DATA)(i, RHADataList, flagRepeat)
                        ' This re-reads the same index i+1 as rh_ad_nxt; its time is what bounds c
                        ' on the right side.
                        Dim rh_ad_nxt_nxt As RHA_DATA = ReadVirtualRHATableRecord(i + 1, True, flagRepeat)
                        If rh_ad_pre.Time - rh_ad_pre_pre.Time < rh_ad_nxt_nxt.Time - rh_ad_pre.Time Then
                            c = (rh_ad_pre.Time - rh_ad_pre_pre.Time) / 10.0 / 2.0
                        Else
                            c = (rh_ad_nxt_nxt.Time - rh_ad_pre.Time) / 10.0 / 2.0
                        End If
                        x_values.Add(rh_ad_pre.Time - c)
                        x_values.Add(rh_ad_pre.Time + c)
                        If Me.ApplyRHOffset Then
                            y_values.Add(rh_ad_pre_pre.RHA + Me.MaxRHOffset)
                            y_values.Add(rh_ad_pre.RHA + Me.MaxRHOffset)
                        Else
                            y_values.Add(rh_ad_pre_pre.RHA)
                            y_values.Add(rh_ad_pre.RHA)
                        End If
                    End If
                End If
                Return True
            End Function

            ''' <summary>
            ''' Read Relative Humidity data into array lists
            ''' </summary>
            ''' <param name="x_values">time [second]</param>
            ''' <param name="y_values">relative humidity [%]</param>
            Public Function ReadRHADetailedTableData(ByRef x_values As ArrayList, ByRef y_values As ArrayList, Optional ByVal nPts As Integer = 1) As Boolean
                If RHAMinMaxDataList.Count < 2 Then
                    Return False
                End If
                Dim flagRepeat As Boolean = False
                Dim maxIndex As Integer
                If Me.RepeatAllClimateData Or Me.RepeatRHAMinMaxData Then
                    flagRepeat = True
                    maxIndex = Me.GetMaxVirtualRHAMinMaxIndex(True)
                Else
                    maxIndex = RHAMinMaxDataList.Count - 1
                End If
                Dim preTime As Double = -1.0
                ' nPts becomes samples per interval, rounded by CInt using banker's rounding. For
                ' 100 points over 5 records, nPts becomes 100/4 = 25. With the default 1 and 3
                ' records, 1/2 = 0.5 rounds to 0, which sends the sine branch to its fixed
                ' 50-point path.
                nPts = CInt(nPts / (RHAMinMaxDataList.Count - 1))
                For k = 0 To maxIndex
                    If Not ReadSingleRHAMinMaxTableRecord(k, x_values, y_values, nPts, preTime, flagRepeat) Then
                        Return False
                    End If
                Next
                Return True
            End Function

            ''' <summary>
            ''' Appends plot points for one min/max RH record according to RHAType: AVERAGE or
            ''' SIN_FUNCTION; other types add nothing but still return True. Records are skipped by
            ''' time exactly as in ReadSingleRHATableRecord. A record whose minimum exceeds its
            ''' maximum, after offsets, returns False and stops the caller's loop.
            ''' </summary>
            Private Function ReadSingleRHAMinMaxTableRecord(ByVal i As Integer, ByRef x_values As ArrayList, ByRef y_values As ArrayList, Optional nPts As Integer = 1, Optional ByRef preTime As Double = 0.0, Optional ByVal flagRepeat As Boolean = False) As Boolean
                If RHAMinMaxDataList.Count = 0 Then
                    Return False
                End If
                Dim maxIndex As Integer = Me.GetMaxVirtualRHAMinMaxIndex(True)
                If i > maxIndex Then
                    Return False
                End If
                ' These values set up the fixed-resolution sine path. widthT is the part of a unit
                ' interval left after trimming aeOffT from each side. With aeOffT 0.1, widthT =
                ' 0.8 and mult = 0.8/50 = 0.016.
                Dim nDetailPts As Integer = 50
                Dim aeOffT As Single = Me.DefaultAEOffTWidth
                Dim widthT As Double = 1 - (2 * aeOffT)
                Dim mult As Double = widthT / nDetailPts
                Dim aeCtr_shift As Single = aeOffT
                If RHAMinMaxDataList.Count = 0 Then
                    Return False
                End If
                Dim rh_ad As RHA_MINMAX_DATA = ReadVirtualRHAMinMaxTableRecord(i, True, flagRepeat)
                If preTime = rh_ad.Time Then
                    Return True
                End If
                Dim AEloc_nxt As RHA_MINMAX_DATA = ReadVirtualRHAMinMaxTableRecord(i + 1, True, flagRepeat)
                If AEloc_nxt.Time = rh_ad.Time Then
                    Return True
                End If
                preTime = rh_ad.Time
                Dim minValue As Single
                Dim maxValue As Single
                If Me.ApplyRHOffset Then
                    minValue = rh_ad.MinRH + Me.MinRHOffset
                    maxValue = rh_ad.MaxRH + Me.MaxRHOffset
                Else
                    minValue = rh_ad.MinRH
                    maxValue = rh_ad.MaxRH
                End If
                ' The average is formed before the min/max check, but it is used only after that
                ' check has passed.
                Dim avgValue As Single = (maxValue + minValue) / 2
                If minValue > maxValue Then
                    Return False
                End If

                Dim AEloc_pre As RHA_MINMAX_DATA
                AEloc_pre = Nothing
                ' The previous distinct record exists only from the second index on. At i = 0,
                ' AEloc_pre stays Nothing, and only branches that do not read it run for i = 0.
                If i > 0 Then
                    AEloc_pre = ReadPreviousDistinctRecord(Of RHA_MINMAX_DATA)(i, RHAMinMaxDataList, flagRepeat)
                End If
                If i < maxIndex Then
                    AEloc_nxt = ReadVirtualRHAMinMaxTableRecord(i + 1, True, flagRepeat)
                End If
                ' AVERAGE uses the same ramp scheme as the RH step function, but each value is the
                ' mean of min and max. The first record gives one point, interior records give
                ' (t-d, previous mean) and (t+d, current mean), and the last record ends at the
                ' midpoint of the two means.
                If RHAType = INTERPOLATION_METHOD.AVERAGE Then
                    If i = 0 Then
                        x_values.Add(rh_ad.Time)
                        y_values.Add(avgValue)
                    ElseIf i = maxIndex Then
                        Dim dt_pre_4_nxt As Double = (rh_ad.Time - AEloc_pre.Time) / 10.0 / 2.0
                        x_values.Add(rh_ad.Time - dt_pre_4_nxt)
                        x_values.Add(rh_ad.Time)
                        Dim avgValue_pre As Single,
                        minValue_pre As Single,
                        maxValue_pre As Single
                        If Me.ApplyRHOffset Then
                            minValue_pre = AEloc_pre.MinRH + Me.MinRHOffset
                            maxValue_pre = AEloc_pre.MaxRH + Me.MaxRHOffset
                        Else
                            minValue_pre = AEloc_pre.MinRH
                            maxValue_pre = AEloc_pre.MaxRH
                        End If
                        avgValue_pre = (maxValue_pre + minValue_pre) / 2
                        y_values.Add(avgValue_pre)
                        y_values.Add(avgValue_pre + (avgValue - avgValue_pre) / 2)
                    Else
                        Dim dt_pre_4_nxt As Double
                        If rh_ad.Time - AEloc_pre.Time < AEloc_nxt.Time - rh_ad.Time Then
                            dt_pre_4_nxt = (rh_ad.Time - AEloc_pre.Time) / 10.0 / 2.0
                        Else
                            dt_pre_4_nxt = (AEloc_nxt.Time - rh_ad.Time) / 10.0 / 2.0
                        End If
                        x_values.Add(rh_ad.Time - dt_pre_4_nxt)
                        x_values.Add(rh_ad.Time + dt_pre_4_nxt)
                        Dim avgValue_pre As Single,
                        minValue_pre As Single,
                        maxValue_pre As Single
                        If Me.ApplyRHOffset Then
                            minValue_pre = AEloc_pre.MinRH + Me.MinRHOffset
                            maxValue_pre = AEloc_pre.MaxRH + Me.MaxRHOffset
                        Else
                            minValue_pre = AEloc_pre.MinRH
                            maxValue_pre = AEloc_pre.MaxRH
                        End If
                        avgValue_pre = (maxValue_pre + minValue_pre) / 2
                        y_values.Add(avgValue_pre)
                        y_values.Add(avgValue)
                    End If
                ElseIf RHAType = INTERPOLATION_METHOD.SIN_FUNCTION Then
                    ' With samples per interval, nPts+1 points are drawn from this record's time
                    ' to the next record's. Each time t gets min and max by linear interpolation
                    ' over the whole table, which is re-fetched and sorted here on every call. The
                    ' last record adds nothing, and if the next record is emitted its first sample
                    ' repeats this interval's last time.
                    If nPts > 0 Then
                        Dim ix As Integer
                        If i < maxIndex Then
                            AEloc_nxt = ReadVirtualRHAMinMaxTableRecord(i + 1, True, flagRepeat)
                            Dim t0 As Double = rh_ad.Time
                            Dim dt As Double = (AEloc_nxt.Time - t0) / nPts
                            Dim t As Double
                            Dim rh_min As Double,
                            rh_max As Double,
                            rh_ave As Double
                            Dim timesort As New List(Of Double)
                            Dim rh_max_array As New List(Of Double)
                            Dim rh_min_array As New List(Of Double)

                            'get the values
                            If GetRHListDouble(timesort, rh_min_array, rh_max_array) Then
                                'sort the time list together with the values
                                Algorithms.QuickSortIncreasingDoubleList_3(timesort, rh_min_array, rh_max_array, 0, timesort.Count - 1)
                                For ix = 0 To nPts 'loop of time step
                                    ' Sample times are evenly spaced. With t0 = 10, next time 20
                                    ' and nPts 4, dt = 2.5 and t runs 10, 12.5, 15, 17.5, 20.
                                    t = dt * ix + t0
                                    'get the corresponding values at time t
                                    rh_min = SVSFEModels.Materials.LinearInterpolation.LinearFit(t, timesort, rh_min_array)
                                    rh_max = SVSFEModels.Materials.LinearInterpolation.LinearFit(t, timesort, rh_max_array)
                                    ' rh_ave holds half the spread between max and min, not their
                                    ' mean.
                                    rh_ave = 0.5 * (rh_max - rh_min)
                                    x_values.Add(t)
                                    ' The value is rh_ave - (rh_ave*cos(2πt) - rh_min), so it
                                    ' cycles once per unit of t. With min 40 and max 80, rh_ave is
                                    ' 20. At whole t, cos is 1 and y = 20 - (20 - 40) = 40; at
                                    ' half-way t, cos is -1 and y = 20 - (-20 - 40) = 80.
                                    y_values.Add(rh_ave - (rh_ave * Math.Cos(2.0 * Math.PI * (t)) - rh_min))

                                Next ix
                            End If
                        End If
                    Else
                        ' With no samples per interval, 50 points are spread across widthT,
                        ' starting aeOffT after the record time. y follows one full cosine cycle
                        ' over the 50 points: with min 40 and max 80, ix = 0 gives 80 and ix = 25
                        ' gives 40. x passes through CSng, so it is stored at single precision.
                        mult = widthT / nDetailPts
                        For ix = 0 To nDetailPts - 1
                            Dim x As Double = CSng(rh_ad.Time + aeCtr_shift + (mult * ix))
                            x_values.Add(x)
                            Dim y As Single = CSng((maxValue + minValue) / 2 + (maxValue - minValue) / 2 * Math.Cos(2 * Math.PI / nDetailPts * ix))
                            y_values.Add(y)
                        Next ix
                    End If
                End If
                Return True
            End Function

            ''' <summary>
            ''' Thin wrapper that hands RHADataList to the generic virtual record reader;
            ''' flagNewMethod and flagRepeat are passed through unchanged.
            ''' </summary>
            Public Function ReadVirtualRHATableRecord(ByVal i As Integer, Optional flagNewMethod As Boolean = False, Optional flagRepeat As Boolean = False) As RHA_DATA
                Return Me.ReadVirtualTableRecord(Of RHA_DATA) _
                    (i, RHADataList, flagNewMethod, flagRepeat)
            End Function

            ''' <summary>
            ''' The repeat flag is computed here from RepeatAllClimateData or RepeatRHAData, so
            ''' callers only choose flagNewMethod.
            ''' </summary>
            Public Function GetMaxVirtualRHAIndex(Optional flagNewMethod As Boolean = False) As Integer
                Return Me.GetMaxVirtualTableIndex(Of RHA_DATA) _
                    (Me.RepeatAllClimateData Or Me.RepeatRHAData, RHADataList, flagNewMethod)
            End Function

            ''' <summary>
            ''' Same wrapper as above, for RHAMinMaxDataList.
            ''' </summary>
            Public Function ReadVirtualRHAMinMaxTableRecord(ByVal i As Integer, Optional flagNewMethod As Boolean = False, Optional flagRepeat As Boolean = False) As RHA_MINMAX_DATA
                Return Me.ReadVirtualTableRecord(Of RHA_MINMAX_DATA) _
                    (i, RHAMinMaxDataList, flagNewMethod, flagRepeat)
            End Function

            Public Function GetMaxVirtualRHAMinMaxIndex(Optional flagNewMethod As Boolean = False) As Integer
                Return Me.GetMaxVirtualTableIndex(Of RHA_MINMAX_DATA) _
                    (Me.RepeatAllClimateData Or Me.RepeatRHAMinMaxData, RHAMinMaxDataList, flagNewMethod)
            End Function

            ''' <summary>
            ''' Returns the min/max RH series as TimeSerialData items keyed by Time, with each bound
            ''' given its own offset. Unlike the temperature version, the last index always comes
            ''' from GetMaxVirtualRHAMinMaxIndex(True), even when repeating is off.
            ''' </summary>
            Public Function GetRHASerialData() As IList(Of SYMENIAUtilities.TimeSerialData)
                If RHAMinMaxDataList Is Nothing OrElse RHAMinMaxDataList.Count = 0 Then
                    Throw New NullReferenceException("RHAMinMaxDataList cannot be Null or empty")
                End If
                Dim maxIndex As Integer = GetMaxVirtualRHAMinMaxIndex(True)
                Dim timeSeries As New List(Of SYMENIAUtilities.TimeSerialData)
                Dim flagRepeat As Boolean = False
                If Me.RepeatAllClimateData OrElse Me.RepeatRHAMinMaxData Then
                    flagRepeat = True
                End If
                For i As Integer = 0 To maxIndex
                    Dim RH_ad As RHA_MINMAX_DATA = ReadVirtualRHAMinMaxTableRecord(i, True, flagRepeat)
                    ' A new item is added only when its time differs from the previous item's
                    ' KeyValue, so of equal consecutive times the first is kept.
                    If i = 0 OrElse RH_ad.Time <> timeSeries(timeSeries.Count - 1).KeyValue Then
                        Dim temp As New SYMENIAUtilities.TimeSerialData
                        temp.KeyValue = RH_ad.Time
                        If Me.ApplyRHOffset Then
                            temp.MinValue = RH_ad.MinRH + Me.MinRHOffset
                            temp.MaxValue = RH_ad.MaxRH + Me.MaxRHOffset
                        Else
                            temp.MinValue = RH_ad.MinRH
                            temp.MaxValue = RH_ad.MaxRH
                        End If
                        timeSeries.Add(temp)
                    End If
                Next
                Return timeSeries
            End Function

            ''' <summary>
            ''' Read Leaf Area Index (LAI) data into array lists
            ''' </summary>
            ''' <param name="x_values">time [second]</param>
            ''' <param name="y_values">Leaf Area Index (LAI)</param>
            Public Function ReadEBCLAITableData(ByRef x_values As ArrayList, ByRef y_values As ArrayList) As Boolean
                ' Builds the leaf area index series. A missing list or one with fewer than two
                ' records returns False before anything is added.
                If EBCLAIDataList Is Nothing OrElse EBCLAIDataList.Count < 2 Then
                    Return False
                End If
                Dim flagRepeat As Boolean = False
                Dim maxIndex As Integer
                If Me.RepeatAllClimateData Or Me.RepeatEBCLAIData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualEBCLAIIndex(True)
                Else
                    maxIndex = EBCLAIDataList.Count - 1
                End If
                Dim preTime As Double = -1.0
                For k = 0 To maxIndex
                    If Not ReadSingleEBCLAITableRecord(k, x_values, y_values, preTime, flagRepeat) Then
                        Return False
                    End If
                Next
                Return True
            End Function

            ''' <summary>
            ''' Appends one raw LAI point with no offset. There is no look-ahead, so of a run of
            ''' equal times the first record is kept, unlike the RH readers that keep the last.
            ''' </summary>
            Private Function ReadSingleEBCLAITableRecord(ByVal i As Integer, ByRef x_values As ArrayList, ByRef y_values As ArrayList, Optional ByRef preTime As Double = 0.0, Optional ByVal flagRepeat As Boolean = False) As Boolean
                If EBCLAIDataList.Count = 0 Then
                    Return False
                End If
                Dim maxIndex As Integer = GetMaxVirtualEBCLAIIndex(True)
                If i > maxIndex Then
                    Return False
                End If
                Dim EBC_LAI_pre As EBC_LAI_DATA = ReadVirtualEBCLAITableRecord(i, True, flagRepeat)
                If preTime = EBC_LAI_pre.Time Then
                    Return True
                End If
                ' preTime is set before adding, so the next index with the same time is skipped.
                preTime = EBC_LAI_pre.Time
                x_values.Add(EBC_LAI_pre.Time)
                y_values.Add(EBC_LAI_pre.LAI)
                Return True
            End Function

            ''' <summary>
            ''' Wrapper passing EBCLAIDataList to the generic virtual record reader.
            ''' </summary>
            Public Function ReadVirtualEBCLAITableRecord(ByVal i As Integer, Optional flagNewMethod As Boolean = False, Optional flagRepeat As Boolean = False) As EBC_LAI_DATA
                Return Me.ReadVirtualTableRecord(Of EBC_LAI_DATA) _
                    (i, EBCLAIDataList, flagNewMethod, flagRepeat)
            End Function

            ''' <summary>
            ''' The repeat flag combines RepeatAllClimateData and RepeatEBCLAIData.
            ''' </summary>
            Public Function GetMaxVirtualEBCLAIIndex(Optional flagNewMethod As Boolean = False) As Integer
                Return Me.GetMaxVirtualTableIndex(Of EBC_LAI_DATA) _
                    (Me.RepeatAllClimateData Or Me.RepeatEBCLAIData, EBCLAIDataList, flagNewMethod)
            End Function

            ''' <summary>
            ''' Read Root Depth data into array lists
            ''' </summary>
            ''' <param name="x_values">time [second]</param>
            ''' <param name="y_values">Root Depth [m]</param>
            Public Function ReadRootDepthTableData(ByRef x_values As ArrayList, ByRef y_values As ArrayList) As Boolean
                ' Builds the root depth series. A missing list or one with fewer than two records
                ' returns False.
                If EBCRootDepthDataList Is Nothing OrElse EBCRootDepthDataList.Count < 2 Then
                    Return False
                End If
                Dim flagRepeat As Boolean = False
                Dim maxIndex As Integer
                If Me.RepeatAllClimateData Or Me.RepeatRootDepthData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualRootDepthIndex(True)
                Else
                    maxIndex = EBCRootDepthDataList.Count - 1
                End If
                Dim preTime As Double = -1.0
                For k = 0 To maxIndex
                    If Not ReadSingleRootDepthTableRecord(k, x_values, y_values, preTime, flagRepeat) Then
                        Return False
                    End If
                Next
                Return True
            End Function

            ''' <summary>
            ''' Appends one raw root depth point. As with LAI there is no look-ahead, so the first
            ''' of equal consecutive times is kept.
            ''' </summary>
            Private Function ReadSingleRootDepthTableRecord(ByVal i As Integer, ByRef x_values As ArrayList, ByRef y_values As ArrayList, Optional ByRef preTime As Double = 0.0, Optional ByVal flagRepeat As Boolean = False) As Boolean
                If EBCRootDepthDataList.Count = 0 Then
                    Return False
                End If
                Dim maxIndex As Integer = GetMaxVirtualRootDepthIndex(True)
                If i > maxIndex Then
                    Return False
                End If
                Dim EBC_RootDepth_pre As EBC_Root_DATA = ReadVirtualRootDepthTableRecord(i, True, flagRepeat)
                If preTime = EBC_RootDepth_pre.Time Then
                    Return True
                End If
                preTime = EBC_RootDepth_pre.Time
                x_values.Add(EBC_RootDepth_pre.Time)
                y_values.Add(EBC_RootDepth_pre.Depth)
                Return True
            End Function

            ''' <summary>
            ''' Wrapper passing EBCRootDepthDataList to the generic virtual record reader.
            ''' </summary>
            Public Function ReadVirtualRootDepthTableRecord(ByVal i As Integer, Optional flagNewMethod As Boolean = False, Optional flagRepeat As Boolean = False) As EBC_Root_DATA
                Return Me.ReadVirtualTableRecord(Of EBC_Root_DATA) _
                    (i, EBCRootDepthDataList, flagNewMethod, flagRepeat)
            End Function

            ''' <summary>
            ''' The repeat flag combines RepeatAllClimateData and RepeatRootDepthData.
            ''' </summary>
            Public Function GetMaxVirtualRootDepthIndex(Optional flagNewMethod As Boolean = False) As Integer
                Return Me.GetMaxVirtualTableIndex(Of EBC_Root_DATA) _
                    (Me.RepeatAllClimateData Or Me.RepeatRootDepthData, EBCRootDepthDataList, flagNewMethod)
            End Function

            ''' <summary>
            ''' Builds the root top series the same way as root depth, from EBCRootTopDataList and
            ''' its RepeatRootTopData flag. A missing list or one with fewer than two records
            ''' returns False, and the first failing record stops the loop.
            ''' </summary>
            Public Function ReadRootTopTableData(ByRef x_values As ArrayList, ByRef y_values As ArrayList) As Boolean
                If EBCRootTopDataList Is Nothing OrElse EBCRootTopDataList.Count < 2 Then
                    Return False
                End If
                Dim flagRepeat As Boolean = False
                Dim maxIndex As Integer
                If Me.RepeatAllClimateData Or Me.RepeatRootTopData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualRootTopIndex(True)
                Else
                    maxIndex = EBCRootTopDataList.Count - 1
                End If
                Dim preTime As Double = -1.0
                For k = 0 To maxIndex
                    If Not ReadSingleRootTopTableRecord(k, x_values, y_values, preTime, flagRepeat) Then
                        Return False
                    End If
                Next
                Return True
            End Function

#End Region

        End Class

    End Class

End Namespace
