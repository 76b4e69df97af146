' Turns the CBC climate tables (air temperature as single points or as min/max pairs, Thornthwaite
' monthly records, radiation and relative humidity) into parallel lists of times and values for
' interpolation or plotting. CTType picks the temperature path: LINEAR, SMOOTH, SPLINE and
' STEP_FUNCTION go through ReadCTTableData and ReadSingleCTTableRecord, AVERAGE and SIN_FUNCTION
' through ReadCTDetailedTableData and ReadSingleCTDetailedTableRecord, and SMOOTH_COS_FUNCTION
' through a daily-pattern interpolator. Each table reader picks an upper index, either the virtual
' one from GetMaxVirtual…Index when a repeat flag is set or the last real index, and reads records
' through ReadVirtual…TableRecord. Records that share a time with a neighbour are dropped, and the
' CT, QN or RH offsets and scales are applied as values are emitted. Several methods sort the
' shared data lists in place, so later readers see the reordered lists.
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.ClimateBC
Imports SVSAPI

Namespace SVSFEModels.ClimateBC

    Partial Public Class Climate

#Region "CBC Class"

        Partial Public Class CBC

#Region "Data Tables Reading"

            ''' <summary>
            ''' Returns the earliest temperature time by sorting the list CTType uses and reading
            ''' index 0. The point list serves the four point methods and the min/max list serves
            ''' the other three. For any other CTType no branch runs and the Double default of 0
            ''' comes back. An empty list makes the index access throw.
            ''' </summary>
            Public Function GetMinTimeAirTemperature() As Double

                If Me.CTType = INTERPOLATION_METHOD.LINEAR OrElse Me.CTType = INTERPOLATION_METHOD.SMOOTH OrElse Me.CTType = INTERPOLATION_METHOD.STEP_FUNCTION OrElse Me.CTType = INTERPOLATION_METHOD.SPLINE Then
                    ' The ascending in-place sort moves the earliest record to index 0. It also
                    ' reorders CTDataList for every later reader.
                    Call Algorithms.QuickSortIncreasing_ArrayList(Of CT_DATA)(CTDataList)
                    Return (CTDataList(0)).ElementTime

                ElseIf Me.CTType = INTERPOLATION_METHOD.AVERAGE OrElse Me.CTType = INTERPOLATION_METHOD.SIN_FUNCTION OrElse Me.CTType = INTERPOLATION_METHOD.SMOOTH_COS_FUNCTION Then
                    ' The detailed list has its own sort routine. Index 0 is its earliest record
                    ' once it is sorted.
                    Call Algorithms.QuickSortIncreasingMAXMIN_ArrayList(Of CT_MINMAX_DATA)(Me.CTMinMaxDataList)
                    Return (CTMinMaxDataList(0)).ElementTime

                End If


            End Function


            ''' <summary>
            ''' Only LINEAR selects the point humidity list. Any other DataTableType value falls to
            ''' the min/max list. After the ascending sort the last index holds the latest time.
            ''' </summary>
            Public Function GetMaxTimeHumidity(DataTableType As Integer) As Double

                ' DataTableType is an Integer compared with the enum value, so callers may pass
                ' either the enum or its number.
                If DataTableType = INTERPOLATION_METHOD.LINEAR Then
                    Call Algorithms.QuickSortIncreasing_ArrayList(Of RHA_DATA)(Me.RHADataList)
                    Return (Me.RHADataList(Me.RHADataList.Count - 1)).ElementTime

                Else
                    ' Sorting in place reorders RHAMinMaxDataList for every other user of it.
                    Call Algorithms.QuickSortIncreasingMAXMIN_ArrayList(Of RHA_MINMAX_DATA)(Me.RHAMinMaxDataList)
                    Return (Me.RHAMinMaxDataList(Me.RHAMinMaxDataList.Count - 1)).ElementTime

                End If


            End Function


            ''' <summary>
            ''' Mirrors GetMaxTimeHumidity but reads index 0 of the sorted list, so it gives the
            ''' earliest humidity time.
            ''' </summary>
            Public Function GetMinTimeHumidity(DataTableType As Integer) As Double

                If DataTableType = INTERPOLATION_METHOD.LINEAR Then
                    Call Algorithms.QuickSortIncreasing_ArrayList(Of RHA_DATA)(Me.RHADataList)
                    Return (Me.RHADataList(0)).ElementTime
                Else
                    Call Algorithms.QuickSortIncreasingMAXMIN_ArrayList(Of RHA_MINMAX_DATA)(Me.RHAMinMaxDataList)
                    Return (Me.RHAMinMaxDataList(0)).ElementTime

                End If

            End Function

            ''' <summary>
            ''' Wraps the ArrayList overload and zips x and y by position into AirTemperatureRecord
            ''' objects. When the overload returns False, nothing is copied and an empty list comes
            ''' back, even if the arrays were partly filled.
            ''' </summary>
            Public Function ReadAirTemperatureTableData() As List(Of AirTemperatureRecord)
                Dim x_array As New ArrayList
                Dim y_array As New ArrayList
                Dim airTempRecords As New List(Of AirTemperatureRecord)
                ' The default nPts of 1 applies here. For the detailed path,
                ' ReadCTDetailedTableData divides it by the interval count, which usually rounds
                ' it to 0 and selects the 50-sample sine shape.
                If Me.ReadAirTemperatureTableData(x_array, y_array) Then
                    ' x_array and y_array grow together, so index i pairs one time with its value.
                    For i = 0 To x_array.Count - 1
                        airTempRecords.Add(New AirTemperatureRecord(x_array(i), y_array(i)))
                    Next
                End If
                Return airTempRecords
            End Function
            ''' <summary>
            ''' This function creates x_values,y_values(time,temperature) arraylist 
            ''' nPts: number of equal time intervals within a month if the pattern is sine.
            ''' </summary>
            Public Function ReadAirTemperatureTableData(x_values As ArrayList, y_values As ArrayList, Optional ByVal nPts As Integer = 1) As Boolean
                ' These four methods work on single-value points, so they need no min/max
                ' expansion and no time conversion.
                If Me.CTType = INTERPOLATION_METHOD.LINEAR OrElse Me.CTType = INTERPOLATION_METHOD.SMOOTH OrElse Me.CTType = INTERPOLATION_METHOD.STEP_FUNCTION OrElse Me.CTType = INTERPOLATION_METHOD.SPLINE Then
                    ' Unlike the detailed branch, this one does not sort CTDataList first. Records
                    ' are read in their current list order.
                    Return Me.ReadCTTableData(x_values, y_values)
                ElseIf Me.CTType = INTERPOLATION_METHOD.AVERAGE OrElse Me.CTType = INTERPOLATION_METHOD.SIN_FUNCTION Then
                    ' The min/max list is sorted by time before reading, so the record-by-record
                    ' walk goes forward in time.
                    Call Algorithms.QuickSortIncreasingMAXMIN_ArrayList(Of CT_MINMAX_DATA)(Me.CTMinMaxDataList)
                    Return Me.ReadCTDetailedTableData(x_values, y_values, nPts)

                ElseIf Me.CTType = INTERPOLATION_METHOD.SMOOTH_COS_FUNCTION Then
                    ' This path hands the whole temperature series to the daily-pattern
                    ' interpolator. For any CTType not listed, the function returns the Boolean
                    ' default of False.
                    Return Me.GetTemperatureDailyPatttern(x_values, y_values, nPts)

                End If

            End Function

            ''' <summary>
            ''' Needs at least two point records. It returns False at the first record that
            ''' ReadSingleCTTableRecord rejects, and points already appended stay in the caller's
            ''' lists.
            ''' </summary>
            Public Function ReadCTTableData(ByRef x_values As ArrayList, ByRef y_values As ArrayList) As Boolean
                'this does not need time conversion

                Dim i, n_max As Integer
                ' The -1 sentinel stands for "no previous time yet", so the first record is never
                ' dropped as a repeat unless its own time is -1.
                Dim previousTime As Double = -1.0F

                If Me.CTDataList.Count < 2 Then Return False

                Dim flagRepeat As Boolean = False
                ' Either the global repeat flag or the table's own flag switches to the virtual
                ' index range, which runs past the real record count.
                If Me.RepeatAllClimateData = True Or Me.RepeatCTData = True Then
                    flagRepeat = True
                    ' The virtual maximum index lets i walk across the repeated copies that
                    ' ReadVirtualCTTableRecord serves.
                    n_max = Me.GetMaxVirtualCTIndex(True)
                Else
                    n_max = Me.CTDataList.Count - 1
                End If

                ' ReadSingleCTTableRecord updates previousTime ByRef, so consecutive calls share
                ' the last kept time.
                For i = 0 To n_max
                    If Me.ReadSingleCTTableRecord(i, x_values, y_values, previousTime, flagRepeat) = False Then Return False
                Next

                ReadCTTableData = True
            End Function

            ''' <summary>
            ''' Fills four parallel lists, one entry per kept record: month, temperature, days in
            ''' month and daylight hours. It uses the same repeat and index rules as
            ''' ReadCTTableData.
            ''' </summary>
            Public Function ReadThornthwaiteTableData(
                ByRef values1 As List(Of Double),
                ByRef values2 As List(Of Double),
                ByRef values3 As List(Of Double),
                ByRef values4 As List(Of Double)) As Boolean
                'this does not need time conversion

                If Me.ThornthwaiteDataList.Count < 2 Then Return False

                ' The repeat decision mirrors ReadCTTableData but uses RepeatThornthwaiteData.
                Dim flagRepeat As Boolean = False
                Dim nMax As Integer
                If Me.RepeatAllClimateData = True Or Me.RepeatThornthwaiteData = True Then
                    flagRepeat = True
                    nMax = Me.GetMaxVirtualThornthwaiteIndex(True)
                Else
                    nMax = Me.ThornthwaiteDataList.Count - 1
                End If

                ' previousTime is passed ByRef into every record read so each call sees the value
                ' the last one left.
                Dim previousTime As Double = -1.0F
                For i As Integer = 0 To nMax
                    If Me.ReadSingleThornthwaiteTableRecord(i, values1, values2, values3, values4, previousTime, flagRepeat) = False Then Return False
                Next

                Return True
            End Function
            ''' <summary>
            ''' Simple Air temperature data reading
            ''' For DSS conversion between Interpolation methods
            ''' To determine if AVERAGE temperature is the same for different methods
            ''' </summary>
            Private Function ReadSingleCTTableRecord(ByVal i As Integer, ByRef x_values As ArrayList, ByRef y_values As ArrayList,
                                Optional ByRef preTime As Double = 0.0F, Optional ByVal flagRepeat As Boolean = False) As Boolean
                ' Emits zero, one or two (time, temperature) points for virtual record i. A record
                ' is skipped, returning True, when its time equals the last kept time or the next
                ' record's time, so only the last of a run of equal times is emitted.
                Dim t As Double
                Dim temperatureOffset As Double
                Dim previousCT, nextCT As CT_DATA


                ' An empty table fails before any virtual index is computed.
                If Me.CTDataList.Count = 0 Then Return False
                ' The virtual maximum is computed with flagNewMethod True, the same as the
                ' callers, so the last-record check below matches their loop bound.
                Dim virtualCTMaxIndex = Me.GetMaxVirtualCTIndex(True)
                'add this check
                If i > virtualCTMaxIndex Then Return False

                ' Records are fetched through the virtual reader so repeated periods return
                ' shifted copies rather than running off the real list.
                Dim thiscurrentCT = Me.ReadVirtualCTTableRecord(i, True, flagRepeat)

                ' this sentence may cause some problems if currentCT.Time is -1
                If preTime = thiscurrentCT.Time Then Return True

                ' Looking one record ahead lets a later record with the same time replace this
                ' one. preTime is left unchanged here, so that later record is still accepted.
                Dim nextcurrentCT = Me.ReadVirtualCTTableRecord(i + 1, True, flagRepeat)
                If nextcurrentCT.Time = thiscurrentCT.Time Then Return True

                ' this sentence may cause some problems if currentCT.Time is -1
                preTime = thiscurrentCT.Time

                ' Point data gets MaxCTOffset added; MinCTOffset is used only by the min/max
                ' readers.
                If ApplyCTOffset Then
                    temperatureOffset = thiscurrentCT.Temperature + MaxCTOffset
                Else
                    temperatureOffset = thiscurrentCT.Temperature
                End If


                ' Smooth-curve methods take the record as a single point, and interpolation
                ' between points happens elsewhere.
                If Me.CTType = INTERPOLATION_METHOD.LINEAR OrElse
                    Me.CTType = INTERPOLATION_METHOD.SMOOTH OrElse
                    Me.CTType = INTERPOLATION_METHOD.SPLINE Then

                    x_values.Add(thiscurrentCT.Time)
                    y_values.Add(temperatureOffset)

                ElseIf Me.CTType = INTERPOLATION_METHOD.STEP_FUNCTION Then
                    ' For a step function the first record is a single point that starts the first
                    ' step.
                    If i = 0 Then
                        x_values.Add(thiscurrentCT.Time)
                        y_values.Add(temperatureOffset)

                    ElseIf i = virtualCTMaxIndex Then
                        ' The last record holds the previous value until just before its own time
                        ' and then ends at the halfway value. With the previous record at time 0
                        ' and this one at 10, t = 10/10/2 = 0.5, giving points at 9.5 and 10.
                        previousCT = ReadPreviousDistinctRecord(Of CT_DATA)(i, CTDataList, flagRepeat)
                        t = (thiscurrentCT.Time - previousCT.Time) / 10.0F / 2.0F
                        x_values.Add(thiscurrentCT.Time - t)
                        x_values.Add(thiscurrentCT.Time)

                        If ApplyCTOffset Then
                            y_values.Add(previousCT.Temperature + MaxCTOffset)
                            ' With offsets on, this works out to the midpoint of the two offset
                            ' temperatures, the same shape as the branch without offsets.
                            y_values.Add(previousCT.Temperature + MaxCTOffset + (thiscurrentCT.Temperature + MaxCTOffset - (previousCT.Temperature + MaxCTOffset)) / 2.0F)
                        Else
                            y_values.Add(previousCT.Temperature)
                            y_values.Add(previousCT.Temperature + (thiscurrentCT.Temperature - previousCT.Temperature) / 2.0F)
                        End If

                    Else
                        ' Inner records turn the step into a steep ramp centred on this record's
                        ' time, with the previous value just before it and this record's value
                        ' just after.
                        previousCT = ReadPreviousDistinctRecord(Of CT_DATA)(i, CTDataList, flagRepeat)
                        nextCT = Me.ReadVirtualCTTableRecord(i + 1, True, flagRepeat)
                        Dim time1 As Double = thiscurrentCT.Time - previousCT.Time
                        Dim time2 As Double = nextCT.Time - thiscurrentCT.Time

                        ' Half-width t is one twentieth of the shorter neighbouring gap, which
                        ' keeps the ramp inside both intervals. With the previous record at 0,
                        ' this one at 10 and the next at 30, t = 0.5, giving points at 9.5 and
                        ' 10.5.
                        If time1 < time2 Then
                            t = ((thiscurrentCT.Time - previousCT.Time) / 10.0F) / 2.0F
                        Else
                            t = ((nextCT.Time - thiscurrentCT.Time) / 10.0F) / 2.0F
                        End If

                        ' Two x values are added here, so one step record adds two entries to each
                        ' list.
                        x_values.Add(thiscurrentCT.Time - t)
                        x_values.Add(thiscurrentCT.Time + t)

                        If ApplyCTOffset Then
                            y_values.Add(previousCT.Temperature + MaxCTOffset)
                            y_values.Add(thiscurrentCT.Temperature + MaxCTOffset)
                        Else
                            y_values.Add(previousCT.Temperature)
                            y_values.Add(thiscurrentCT.Temperature)
                        End If

                    End If
                End If

                Return True

            End Function
            ''' <summary>
            ''' Read Single Thornthwaite data
            ''' </summary>
            Private Function ReadSingleThornthwaiteTableRecord(
                                ByVal i As Integer,
                                ByRef values1 As List(Of Double),
                                ByRef values2 As List(Of Double),
                                ByRef values3 As List(Of Double),
                                ByRef values4 As List(Of Double),
                                Optional ByRef preTime As Double = 0.0F,
                                Optional ByVal flagRepeat As Boolean = False) As Boolean

                ' Appends one Thornthwaite record to the four output lists when it is not dropped
                ' as a repeat. Repeats are judged by comparing this record's month with the next
                ' record's month.
                Dim previousThornthwaite, nextThornthwaite As THORNTHWAITE_DATA

                ' As in the temperature reader, an empty table or an index past the virtual
                ' maximum returns False, which stops the caller's loop.
                If Me.ThornthwaiteDataList.Count = 0 Then Return False
                Dim virtualThornthwaiteMaxIndex = Me.GetMaxVirtualThornthwaiteIndex(True)
                'add this check
                If i > virtualThornthwaiteMaxIndex Then Return False

                ' The virtual reader serves repeated periods when flagRepeat is True.
                Dim currentThornthwaite = Me.ReadVirtualThornthwaiteTableRecord(i, True, flagRepeat)
                ' this sentence may cause some problems if currentThornthwaite.Time is -1
                If preTime = currentThornthwaite.Month AndAlso
                    preTime = currentThornthwaite.Temperature AndAlso
                    preTime = currentThornthwaite.DaysInMonths AndAlso
                    preTime = currentThornthwaite.DaylightHours Then Return True 'Same data

                ' When the next record has the same month, this one is skipped and the later one
                ' of the pair is kept.
                Dim nextcurrentThornthwaite = Me.ReadVirtualThornthwaiteTableRecord(i + 1, True, flagRepeat)
                If nextcurrentThornthwaite.Month = currentThornthwaite.Month Then Return True

                ' this sentence may cause some problems if currentThornthwaite.Time is -1
                preTime = currentThornthwaite.Month
                preTime = currentThornthwaite.Temperature
                preTime = currentThornthwaite.DaysInMonths
                preTime = currentThornthwaite.DaylightHours

                ' Each accepted record adds its month, temperature, days in month and daylight
                ' hours at the same position in the four lists, so index k across them describes
                ' one record.
                If i = 0 Then
                    values1.Add(currentThornthwaite.Month)
                    values2.Add(currentThornthwaite.Temperature)
                    values3.Add(currentThornthwaite.DaysInMonths)
                    values4.Add(currentThornthwaite.DaylightHours)
                Else
                    previousThornthwaite = Me.ReadVirtualThornthwaiteTableRecord(i - 1, True, flagRepeat)
                    nextThornthwaite = Me.ReadVirtualThornthwaiteTableRecord(i + 1, True, flagRepeat)
                    values1.Add(currentThornthwaite.Month)
                    values2.Add(currentThornthwaite.Temperature)
                    values3.Add(currentThornthwaite.DaysInMonths)
                    values4.Add(currentThornthwaite.DaylightHours)
                End If

                Return True

            End Function

            ''' <summary>
            ''' Binds CTDataList to the generic virtual-record reader. The same pattern repeats
            ''' below for the min/max and Thornthwaite tables.
            ''' </summary>
            Function ReadVirtualCTTableRecord(ByVal i As Integer, Optional flagNewMethod As Boolean = False, Optional flagRepeat As Boolean = False) As CT_DATA
                Return Me.ReadVirtualTableRecord(Of CT_DATA)(i, CTDataList, flagNewMethod, flagRepeat)
            End Function

            Function GetMaxVirtualCTIndex(Optional ByVal flagNewMethod As Boolean = False) As Integer
                ' The repeat switch passed on is the global flag ORed with the table's own flag,
                ' so either one enables virtual indexing.
                Return Me.GetMaxVirtualTableIndex(Of CT_DATA)(RepeatAllClimateData Or RepeatCTData, CTDataList, flagNewMethod)
            End Function

            Function ReadVirtualCTDetailedTableRecord(ByVal i As Integer, Optional flagNewMethod As Boolean = False,
                                                      Optional flagRepeat As Boolean = False) As CT_MINMAX_DATA
                Return Me.ReadVirtualTableRecord(Of CT_MINMAX_DATA)(i, CTMinMaxDataList, flagNewMethod, flagRepeat)
            End Function

            Function GetMaxVirtualCTDetailedIndex(Optional ByVal flagNewMethod As Boolean = False) As Integer
                ' The detailed table repeats on RepeatCTMinMaxData, not RepeatCTData, so the two
                ' temperature forms can repeat independently.
                Return Me.GetMaxVirtualTableIndex(Of CT_MINMAX_DATA)(RepeatAllClimateData Or RepeatCTMinMaxData, CTMinMaxDataList, flagNewMethod)
            End Function

            Function ReadVirtualThornthwaiteTableRecord(ByVal i As Integer, Optional flagNewMethod As Boolean = False,
                                                        Optional flagRepeat As Boolean = False) As THORNTHWAITE_DATA
                Return Me.ReadVirtualTableRecord(Of THORNTHWAITE_DATA)(i, ThornthwaiteDataList, flagNewMethod, flagRepeat)
            End Function

            Function GetMaxVirtualThornthwaiteIndex(Optional ByVal flagNewMethod As Boolean = False) As Integer
                ' Thornthwaite repetition follows RepeatThornthwaiteData together with the global
                ' flag.
                Return Me.GetMaxVirtualTableIndex(Of THORNTHWAITE_DATA)(RepeatAllClimateData Or RepeatThornthwaiteData, ThornthwaiteDataList, flagNewMethod)
            End Function

            ''' <summary>
            ''' Reads the min/max temperature table record by record. nPts arrives as the total
            ''' points wanted and is turned into points per interval before the loop.
            ''' </summary>
            Public Function ReadCTDetailedTableData(ByRef x_values As ArrayList, ByRef y_values As ArrayList, Optional ByVal nPts As Integer = 1) As Boolean
                Dim nMax As Integer

                ' Needs two or more records. This also keeps the divisor in the nPts conversion at
                ' 1 or more.
                If Me.CTMinMaxDataList.Count < 2 Then Return False

                Dim flagRepeat As Boolean = False
                If Me.RepeatAllClimateData = True Or Me.RepeatCTMinMaxData = True Then
                    flagRepeat = True
                    nMax = Me.GetMaxVirtualCTDetailedIndex(True)
                Else
                    nMax = Me.CTMinMaxDataList.Count - 1
                End If

                ' The Double quotient is stored back into an Integer, rounding to the nearest
                ' whole number. For example, 120 points over 13 records gives 120/12 = 10 per
                ' interval, while the default 1 over 13 records gives 0, which selects the fixed
                ' 50-sample shape.
                nPts = nPts / (CTMinMaxDataList.Count - 1)
                Dim previousTime As Double = -1.0F
                For i As Integer = 0 To nMax
                    ' A False from any record, such as one whose minimum is above its maximum,
                    ' ends the read with partial output left in the lists.
                    If Me.ReadSingleCTDetailedTableRecord(i, x_values, y_values, nPts, previousTime, flagRepeat) = False Then Return False
                Next

                Return True

            End Function

            'it is based on CT_DETAILED_DATA
            'DSS conversion between Interpolation methods

            Private Function ReadSingleCTDetailedTableRecord(ByVal i As Integer, ByRef x_values As ArrayList, ByRef y_values As ArrayList, Optional ByVal nPts As Integer = 1,
                                                             Optional ByRef preTime As Double = 0.0F, Optional ByVal flagRepeat As Boolean = False) As Boolean

                ' Emits points for one min/max record. AVERAGE produces step-like points from
                ' daily averages; SIN_FUNCTION produces either an interpolated daily cosine wave
                ' or a 50-sample half-sine. Duplicate-time records are skipped the same way as in
                ' ReadSingleCTTableRecord.
                Dim previousCT, nextCT As CT_MINMAX_DATA
                Dim d, x, s As Double
                Dim width As Single
                ' Fixed sample count for the half-sine shape used when nPts is 0 or less.
                Dim sampleCount As Integer = 50

                If Me.CTMinMaxDataList.Count = 0 Then Return False
                Dim virtualMaxDetailedCTIndex = Me.GetMaxVirtualCTDetailedIndex(True)

                Dim thiscurrentCT = Me.ReadVirtualCTDetailedTableRecord(i, True, flagRepeat)

                ' this sentence may cause some problems if currentCT.Time is -1
                If preTime = thiscurrentCT.Time Then Return True

                Dim nextcurrentCT = Me.ReadVirtualCTDetailedTableRecord(i + 1, True, flagRepeat)
                ' A next record with the same time causes this one to be skipped, so the last of
                ' equal-time records is kept.
                If nextcurrentCT.Time = thiscurrentCT.Time Then Return True

                ' this sentence may cause some problems if currentCT.Time is -1
                preTime = thiscurrentCT.Time

                ' width trims both ends of the unit span: samples start at Time + width and cover
                ' d = 1 - 2·width. With width 0.1 they start 0.1 after the record time and step
                ' 0.8/50 = 0.016.
                width = Me.DefaultAEOffTWidth
                d = 1.0F - 2.0F * width
                x = width

                Dim minTemperatureOffset, maxTemperatureOffset, avgTemperature As Single

                If ApplyCTOffset Then
                    minTemperatureOffset = thiscurrentCT.MinTemp + MinCTOffset
                    maxTemperatureOffset = thiscurrentCT.MaxTemp + MaxCTOffset
                Else
                    minTemperatureOffset = thiscurrentCT.MinTemp
                    maxTemperatureOffset = thiscurrentCT.MaxTemp
                End If

                ' The average is the midpoint of the offset extremes. For example, min 10 and max
                ' 20 give 15.
                avgTemperature = (maxTemperatureOffset + minTemperatureOffset) / 2.0F
                ' A record whose offset minimum exceeds its maximum fails the read, and the caller
                ' stops.
                If minTemperatureOffset > maxTemperatureOffset Then Return False

                ' AVERAGE uses the same point layout as the step function in
                ' ReadSingleCTTableRecord, built from each record's (min+max)/2.
                If Me.CTType = INTERPOLATION_METHOD.AVERAGE Then
                    If i = 0 Then
                        x_values.Add(thiscurrentCT.Time)
                        y_values.Add(avgTemperature)

                    ElseIf i = virtualMaxDetailedCTIndex Then
                        ' The last record holds the previous average until one twentieth of the
                        ' gap before its time, then ends halfway between the two averages.
                        previousCT = ReadPreviousDistinctRecord(Of CT_MINMAX_DATA)(i, CTMinMaxDataList, flagRepeat)
                        s = (thiscurrentCT.Time - previousCT.Time) / 10.0F / 2.0F
                        x_values.Add(thiscurrentCT.Time - s)
                        x_values.Add(thiscurrentCT.Time)

                        If ApplyCTOffset Then
                            minTemperatureOffset = previousCT.MinTemp + (MinCTOffset)
                            maxTemperatureOffset = previousCT.MaxTemp + (MaxCTOffset)
                        Else
                            minTemperatureOffset = previousCT.MinTemp
                            maxTemperatureOffset = previousCT.MaxTemp
                        End If
                        ' avgTemperature1 is the previous record's average. The current average in
                        ' avgTemperature was computed before min/max were overwritten.
                        Dim avgTemperature1 As Single
                        avgTemperature1 = (maxTemperatureOffset + minTemperatureOffset) / 2.0F
                        y_values.Add(avgTemperature1)
                        y_values.Add(avgTemperature1 + (avgTemperature - avgTemperature1) / 2.0F)
                    Else
                        ' Inner records ramp from the previous average at Time − s to this
                        ' record's average at Time + s, where s is one twentieth of the shorter
                        ' neighbouring gap.
                        previousCT = ReadPreviousDistinctRecord(Of CT_MINMAX_DATA)(i, CTMinMaxDataList, flagRepeat)
                        nextCT = Me.ReadVirtualCTDetailedTableRecord(i + 1, True, flagRepeat)
                        Dim time1 As Double = thiscurrentCT.Time - previousCT.Time
                        Dim time2 As Double = nextCT.Time - thiscurrentCT.Time

                        If time1 < time2 Then
                            s = ((thiscurrentCT.Time - previousCT.Time) / 10.0F) / 2.0F
                        Else
                            s = ((nextCT.Time - thiscurrentCT.Time) / 10.0F) / 2.0F
                        End If

                        x_values.Add(thiscurrentCT.Time - s)
                        x_values.Add(thiscurrentCT.Time + s)

                        If ApplyCTOffset Then
                            minTemperatureOffset = previousCT.MinTemp + MinCTOffset
                            maxTemperatureOffset = previousCT.MaxTemp + MaxCTOffset
                        Else
                            minTemperatureOffset = previousCT.MinTemp
                            maxTemperatureOffset = previousCT.MaxTemp
                        End If
                        Dim avgTemperature1 As Single
                        avgTemperature1 = (maxTemperatureOffset + minTemperatureOffset) / 2.0F
                        y_values.Add(avgTemperature1)
                        y_values.Add(avgTemperature)
                    End If

                ElseIf Me.CTType = INTERPOLATION_METHOD.SIN_FUNCTION Then

                    ' A positive nPts means points are sampled from a time-varying cosine built
                    ' from interpolated min/max curves; otherwise a fixed half-sine is drawn per
                    ' record.
                    If nPts > 0 Then
                        ' The last record starts no interval, so it adds no points in this mode.
                        If i < virtualMaxDetailedCTIndex Then
                            nextcurrentCT = Me.ReadVirtualCTDetailedTableRecord(i + 1, True, flagRepeat)
                            Dim t1 As Double = thiscurrentCT.Time
                            Dim t3 As Double = nextcurrentCT.Time
                            ' nPts+1 points are spaced evenly from this record's time to the next
                            ' one's, both ends included. The end time of one interval is therefore
                            ' also the start time of the next, and it appears in both.
                            Dim deltaT As Double = (t3 - t1) / nPts
                            Dim time_i As Double, E0 As Double, E As Double, cosF As Double
                            Dim timeList As New List(Of Double)
                            Dim minList As New List(Of Double)
                            Dim maxList As New List(Of Double)
                            ' The full min/max series is rebuilt on every record call so LinearFit
                            ' can interpolate min and max at any sample time, across record
                            ' boundaries too.
                            If Me.GetTemperatureListDouble(timeList, minList, maxList) Then
                                ' The three lists are sorted over indices 0 to Count−1 so
                                ' LinearFit works on ascending times.
                                Call SYMENIAUtilities.Algorithms.QuickSortIncreasingDoubleList_3(timeList, minList, maxList, 0, timeList.Count - 1)

                                For ii = 0 To nPts
                                    time_i = deltaT * ii + t1
                                    E0 = Materials.LinearInterpolation.LinearFit(time_i, timeList, minList)
                                    E = Materials.LinearInterpolation.LinearFit(time_i, timeList, maxList)
                                    ' cosF is half the daily range.
                                    cosF = 0.5 * (E - E0)
                                    x_values.Add(time_i)
                                    ' y = cosF − cosF·cos(2π·t) + E0 gives E0 at whole-number
                                    ' times and E at half-integer times. With E0 = 10 and E = 20:
                                    ' at t = 0, y = 5 − 5 + 10 = 10; at t = 0.5, y = 5 + 5 + 10 =
                                    ' 20.
                                    y_values.Add(cosF - (cosF * Math.Cos(2 * Math.PI * time_i) - E0))
                                Next
                            End If
                        End If
                    Else
                        ' Draws 50 samples of a half-sine from this record's offset minimum up to
                        ' its maximum and back. j = 0 gives the minimum and j = 25 gives the
                        ' maximum; j = 50 is never reached, so the shape stops one step short of
                        ' returning to the minimum.
                        Dim dt As Double
                        Dim firstTime, firstValue As Single
                        dt = d / sampleCount
                        Dim j As Integer
                        For j = 0 To sampleCount - 1
                            firstTime = thiscurrentCT.Time + x + dt * j
                            x_values.Add(firstTime)
                            firstValue = minTemperatureOffset + (maxTemperatureOffset - minTemperatureOffset) * Math.Sin(Math.PI / sampleCount * j)
                            y_values.Add(firstValue)
                        Next
                    End If

                End If

                Return True

            End Function

            ''' <param name="nPts">the number of points every month</param>
            Public Function GetTemperatureDailyPatttern(ByVal x_values As ArrayList, ByVal y_values As ArrayList, Optional nPts As Integer = 0) As Boolean
                ' The temperature series and the times of daily maximum and minimum go to the
                ' shared daily-pattern interpolator, which fills x_values and y_values. The
                ' function reports True whatever the interpolator does.
                Call SYMENIAUtilities.algo.DataInterpolation.InterpolateDailyPatternTempOrHumidity(Me.GetTemperatureSerialData(), Me.TimeAtDailyMaxTemperature, Me.TimeAtDailyMinTemperature, x_values, y_values, 0)
                Return True
            End Function


            Public Function GetRelativeHumidityDailyPatttern(ByVal x_values As ArrayList, ByVal y_values As ArrayList) As Boolean
                ' Same as the temperature version, but with the humidity series and the times of
                ' daily maximum and minimum humidity.
                Call SYMENIAUtilities.algo.DataInterpolation.InterpolateDailyPatternTempOrHumidity(Me.GetRHASerialData, Me.TimeAtDailyMaxHumidity, Me.TimeAtDailyMinHumidity, x_values, y_values, 0)
                Return True
            End Function


            ''' <summary>
            ''' Produces one averaged radiation value per distinct time from the min/max radiation
            ''' table. With offsets on, min is scaled by QNScale1 percent and max by QNScale2
            ''' percent before averaging: min 100, max 300, scales 50 and 100 give 0.5·(50+300) =
            ''' 175.
            ''' </summary>
            Public Function GetQNAVERAGEArrayList(ByRef x_output As ArrayList, ByRef y_output As ArrayList) As Boolean
                ' A missing or empty table raises NullReferenceException rather than returning
                ' False.
                If Me.QNDetailedDataList Is Nothing OrElse Me.QNDetailedDataList.Count = 0 Then
                    Throw New NullReferenceException("QNDetailedDataList cannot be Null or empty")
                End If

                ' ByRef outputs that are Nothing are replaced with new lists the caller receives.
                ' Existing lists are cleared, so earlier contents are discarded.
                If x_output Is Nothing Then x_output = New ArrayList
                If y_output Is Nothing Then y_output = New ArrayList

                x_output.Clear()
                y_output.Clear()

                Dim nMax As Integer

                Dim flagRepeat As Boolean = False
                If Me.RepeatAllClimateData OrElse Me.RepeatQNDetailedData Then
                    flagRepeat = True
                    nMax = Me.GetMaxVirtualQNDetailedIndex(True)
                Else
                    nMax = Me.QNDetailedDataList.Count - 1
                End If

                For i As Integer = 0 To nMax
                    Dim currentQNData As QN_MINMAX_DATA = Me.ReadVirtualQNDetailedTableRecord(i, True, flagRepeat)

                    ' i = 0 short-circuits the comparison so the empty output is never indexed. A
                    ' record is dropped when its time equals the last kept time, so the first of a
                    ' run of equal times wins here, unlike the temperature readers.
                    If i = 0 OrElse Not currentQNData.Time = CDbl(x_output(x_output.Count - 1)) Then
                        x_output.Add(currentQNData.Time)
                        If Me.ApplyQNOffset = True Then
                            y_output.Add((0.5) * (currentQNData.MinRadiation * Me.QNScale1 / 100.0F + currentQNData.MaxRadiation * Me.QNScale2 / 100.0F))
                        Else
                            y_output.Add((0.5) * (currentQNData.MinRadiation + currentQNData.MaxRadiation))
                        End If
                    End If
                Next
                Return True

            End Function


            ''' <summary>
            ''' Lists radiation per distinct time from the single-value table. With offsets on, each
            ''' value is scaled by QNScale1 as a percentage: 400 at 50 gives 200.
            ''' </summary>
            Public Function GetQNArrayList(ByRef x_output As ArrayList, ByRef y_output As ArrayList) As Boolean
                If Me.QNDataList Is Nothing OrElse Me.QNDataList.Count = 0 Then
                    Throw New NullReferenceException("QNDataList cannot be Null or empty")
                End If

                If x_output Is Nothing Then x_output = New ArrayList
                If y_output Is Nothing Then y_output = New ArrayList

                x_output.Clear()
                y_output.Clear()
                Dim nMax As Integer

                If Me.RepeatAllClimateData OrElse Me.RepeatQNData Then
                    nMax = Me.GetMaxVirtualQNIndex(True)
                Else
                    nMax = Me.QNDataList.Count - 1
                End If

                For i As Integer = 0 To nMax
                    ' The repeat flag is computed inline with the same expression that chose nMax,
                    ' so the index range and record reads agree.
                    Dim currentQNData As QN_DATA = Me.ReadVirtualQNTableRecord(i, True, Me.RepeatAllClimateData OrElse Me.RepeatQNData)

                    ' Consecutive records with equal times keep only the first.
                    If i = 0 OrElse Not currentQNData.Time = CDbl(x_output(x_output.Count - 1)) Then
                        x_output.Add(currentQNData.Time)
                        If Me.ApplyQNOffset = True Then
                            y_output.Add(currentQNData.Radiation * Me.QNScale1 / 100.0F)
                        Else
                            y_output.Add(currentQNData.Radiation)
                        End If
                    End If
                Next
                Return True

            End Function

            ''' <summary>
            ''' The same output as GetQNArrayList but in List(Of Double). GetMaxVirtualQNIndex and
            ''' ReadVirtualQNTableRecord are called with their default arguments, so flagNewMethod
            ''' and flagRepeat take their defaults here.
            ''' </summary>
            Public Function GetQNListDouble(ByRef x_output As List(Of Double), ByRef y_output As List(Of Double)) As Boolean
                If Me.QNDataList Is Nothing OrElse Me.QNDataList.Count = 0 Then
                    Throw New NullReferenceException("QNDataList cannot be Null or empty")
                End If

                If x_output Is Nothing Then x_output = New List(Of Double)
                If y_output Is Nothing Then y_output = New List(Of Double)

                x_output.Clear()
                y_output.Clear()
                Dim nMax As Integer

                If Me.RepeatAllClimateData OrElse Me.RepeatQNData Then
                    nMax = Me.GetMaxVirtualQNIndex
                Else
                    nMax = Me.QNDataList.Count - 1
                End If

                For i As Integer = 0 To nMax
                    Dim currentQNData As QN_DATA = Me.ReadVirtualQNTableRecord(i)

                    ' As in the ArrayList version, only the first record of each run of equal
                    ' times is kept.
                    If i = 0 OrElse Not currentQNData.Time = CDbl(x_output(x_output.Count - 1)) Then
                        x_output.Add(currentQNData.Time)
                        If Me.ApplyQNOffset = True Then
                            y_output.Add(currentQNData.Radiation * Me.QNScale1 / 100.0F)
                        Else
                            y_output.Add(currentQNData.Radiation)
                        End If
                    End If
                Next
                Return True

            End Function
            ''' <summary>
            ''' Return the repeated x and y values
            ''' Note: It will repeat beyond the repeate years
            ''' </summary>
            Public Function GetQNDetailedArrayList(ByRef x_output As ArrayList, ByRef y_output_MIN As ArrayList, ByRef y_output_MAX As ArrayList) As Boolean
                ' Returns radiation minima and maxima as parallel lists keyed by distinct times.
                ' With offsets on, minima are scaled by QNScale1 and maxima by QNScale2, each as a
                ' percentage.
                If Me.QNDetailedDataList Is Nothing OrElse Me.QNDetailedDataList.Count = 0 Then
                    Throw New NullReferenceException("QNDetailedDataList cannot be Null or empty")
                End If

                If x_output Is Nothing Then x_output = New ArrayList
                If y_output_MIN Is Nothing Then y_output_MIN = New ArrayList
                If y_output_MAX Is Nothing Then y_output_MAX = New ArrayList

                ' The three outputs are cleared together so their indices stay aligned.
                x_output.Clear()
                y_output_MIN.Clear()
                y_output_MAX.Clear()

                Dim nMax As Integer

                Dim flagRepeat As Boolean = False
                If Me.RepeatAllClimateData OrElse Me.RepeatQNDetailedData Then
                    flagRepeat = True
                    nMax = Me.GetMaxVirtualQNDetailedIndex(True)
                Else
                    nMax = Me.QNDetailedDataList.Count - 1
                End If

                For i As Integer = 0 To nMax
                    Dim currentQNData As QN_MINMAX_DATA = Me.ReadVirtualQNDetailedTableRecord(i, True, flagRepeat)

                    ' The same first-of-run filter as the other radiation readers, applied to the
                    ' shared x list, so the min and max lists stay aligned with it.
                    If i = 0 OrElse Not currentQNData.Time = CDbl(x_output(x_output.Count - 1)) Then
                        x_output.Add(currentQNData.Time)
                        If Me.ApplyQNOffset = True Then
                            y_output_MIN.Add(currentQNData.MinRadiation * Me.QNScale1 / 100.0F)
                            y_output_MAX.Add(currentQNData.MaxRadiation * Me.QNScale2 / 100.0F)
                        Else
                            y_output_MIN.Add(currentQNData.MinRadiation)
                            y_output_MAX.Add(currentQNData.MaxRadiation)
                        End If
                    End If
                Next
                Return True

            End Function

            ''' <summary>
            ''' The List(Of Double) counterpart of GetQNDetailedArrayList, with identical repeat,
            ''' duplicate and scaling rules.
            ''' </summary>
            Public Function GetQNDetailedListDouble(ByRef x_output As List(Of Double), ByRef y_output_MIN As List(Of Double), ByRef y_output_MAX As List(Of Double)) As Boolean
                If Me.QNDetailedDataList Is Nothing OrElse Me.QNDetailedDataList.Count = 0 Then
                    Throw New NullReferenceException("QNDetailedDataList cannot be Null or empty")
                End If

                If x_output Is Nothing Then x_output = New List(Of Double)
                If y_output_MIN Is Nothing Then y_output_MIN = New List(Of Double)
                If y_output_MAX Is Nothing Then y_output_MAX = New List(Of Double)

                x_output.Clear()
                y_output_MIN.Clear()
                y_output_MAX.Clear()

                Dim nMax As Integer

                Dim flagRepeat As Boolean = False
                If Me.RepeatAllClimateData OrElse Me.RepeatQNDetailedData Then
                    flagRepeat = True
                    nMax = Me.GetMaxVirtualQNDetailedIndex(True)
                Else
                    nMax = Me.QNDetailedDataList.Count - 1
                End If

                For i As Integer = 0 To nMax
                    Dim currentQNData As QN_MINMAX_DATA = Me.ReadVirtualQNDetailedTableRecord(i, True, flagRepeat)

                    If i = 0 OrElse Not currentQNData.Time = CDbl(x_output(x_output.Count - 1)) Then
                        x_output.Add(currentQNData.Time)
                        If Me.ApplyQNOffset = True Then
                            y_output_MIN.Add(currentQNData.MinRadiation * Me.QNScale1 / 100.0F)
                            y_output_MAX.Add(currentQNData.MaxRadiation * Me.QNScale2 / 100.0F)
                        Else
                            y_output_MIN.Add(currentQNData.MinRadiation)
                            y_output_MAX.Add(currentQNData.MaxRadiation)
                        End If
                    End If
                Next
                Return True

            End Function

            ''' <summary>
            ''' Returns humidity minima and maxima per distinct time. Unlike radiation, RH offsets
            ''' are added rather than scaled: min 40 with MinRHOffset 5 gives 45.
            ''' </summary>
            Public Function GetRHListDouble(ByRef x_output As List(Of Double), ByRef y_output_MIN As List(Of Double), ByRef y_output_MAX As List(Of Double)) As Boolean
                If Me.RHAMinMaxDataList Is Nothing OrElse Me.RHAMinMaxDataList.Count = 0 Then
                    Throw New NullReferenceException("RHAMinMaxDataList cannot be Null or empty")
                End If

                If x_output Is Nothing Then x_output = New List(Of Double)
                If y_output_MIN Is Nothing Then y_output_MIN = New List(Of Double)
                If y_output_MAX Is Nothing Then y_output_MAX = New List(Of Double)

                x_output.Clear()
                y_output_MIN.Clear()
                y_output_MAX.Clear()

                Dim nMax As Integer

                Dim flagRepeat As Boolean = False
                ' Either the global repeat flag or RepeatRHAMinMaxData extends the loop over the
                ' virtual humidity index range.
                If Me.RepeatAllClimateData OrElse Me.RepeatRHAMinMaxData Then
                    flagRepeat = True
                    nMax = Me.GetMaxVirtualRHAMinMaxIndex(True)
                Else
                    nMax = Me.RHAMinMaxDataList.Count - 1
                End If

                For i As Integer = 0 To nMax
                    Dim currentRHData As RHA_MINMAX_DATA = Me.ReadVirtualRHAMinMaxTableRecord(i, True, flagRepeat)

                    ' Records that repeat the last kept time are dropped, and the first of a run
                    ' of equal times remains.
                    If i = 0 OrElse Not currentRHData.Time = CDbl(x_output(x_output.Count - 1)) Then
                        x_output.Add(currentRHData.Time)
                        If Me.ApplyRHOffset = True Then
                            y_output_MIN.Add(currentRHData.MinRH + Me.MinRHOffset)
                            y_output_MAX.Add(currentRHData.MaxRH + Me.MaxRHOffset)
                        Else
                            y_output_MIN.Add(currentRHData.MinRH)
                            y_output_MAX.Add(currentRHData.MaxRH)
                        End If
                    End If
                Next
                Return True

            End Function

            ''' <summary>
            ''' Returns offset temperature minima and maxima for every virtual record.
            ''' ReadSingleCTDetailedTableRecord relies on this for its interpolation source.
            ''' </summary>
            Public Function GetTemperatureListDouble(ByRef x_output As List(Of Double), ByRef y_output_MIN As List(Of Double), ByRef y_output_MAX As List(Of Double)) As Boolean
                If Me.CTMinMaxDataList Is Nothing OrElse Me.CTMinMaxDataList.Count = 0 Then
                    Throw New NullReferenceException("CTMinMaxDataList cannot be Null or empty")
                End If

                If x_output Is Nothing Then x_output = New List(Of Double)
                If y_output_MIN Is Nothing Then y_output_MIN = New List(Of Double)
                If y_output_MAX Is Nothing Then y_output_MAX = New List(Of Double)

                x_output.Clear()
                y_output_MIN.Clear()
                y_output_MAX.Clear()

                Dim nMax As Integer

                Dim flagRepeat As Boolean = False
                If Me.RepeatAllClimateData OrElse Me.RepeatCTMinMaxData Then
                    flagRepeat = True
                    nMax = Me.GetMaxVirtualCTDetailedIndex(True)
                Else
                    nMax = Me.CTMinMaxDataList.Count - 1
                End If

                ' There is no duplicate-time filter here, so equal times can appear more than once
                ' in the output.
                For i As Integer = 0 To nMax
                    Dim currentTemperature As CT_MINMAX_DATA = Me.ReadVirtualCTDetailedTableRecord(i, True, flagRepeat)
                    x_output.Add(currentTemperature.Time)
                    ' MinCTOffset shifts the minima and MaxCTOffset the maxima independently, so
                    ' the offsets can narrow or widen each record's range.
                    If Me.ApplyCTOffset = True Then
                        y_output_MIN.Add(currentTemperature.MinTemp + Me.MinCTOffset)
                        y_output_MAX.Add(currentTemperature.MaxTemp + Me.MaxCTOffset)
                    Else
                        y_output_MIN.Add(currentTemperature.MinTemp)
                        y_output_MAX.Add(currentTemperature.MaxTemp)
                    End If
                Next
                Return True

            End Function

#End Region

        End Class

#End Region

    End Class

End Namespace
