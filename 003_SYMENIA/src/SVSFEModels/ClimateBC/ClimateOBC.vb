Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SYMENIAUtilities.Algorithms

Namespace SVSFEModels.ClimateBC
    Partial Public Class Climate

        Partial Public Class CBC


#Region "Root Depth Top Data"

            ''' <summary>
            ''' Add to ArrayList x_values, y_values values for Root Depth Top Data for point i.
            ''' So that we can plot Root Depth Top Data as CBC Condition
            ''' </summary>
            ''' <param name="i"></param>
            ''' <param name="x_values"></param>
            ''' <param name="y_values"></param>
            ''' <param name="preTime"></param>
            ''' <returns>True if successful, False if not</returns>
            Private Function ReadSingleRootTopTableRecord(ByVal i As Integer, ByRef x_values As ArrayList, ByRef y_values As ArrayList, _
                                                        Optional ByRef preTime As Double = Nothing, _
                                                        Optional ByVal flagRepeat As Boolean = False) As Boolean

                ' Adds one raw point per record with no interpolation mode. The only filtering is
                ' against the previous Time in preTime.
                Dim rootDepthTopData As EBC_Root_DATA
                Dim maxVirtualIndex As Integer

                If EBCRootTopDataList.Count = 0 Then Return False

                ' The new-method bound is used, matching the index range the record is read with
                ' below.
                maxVirtualIndex = GetMaxVirtualRootTopIndex(flagNewMethod:=True)
                If i > maxVirtualIndex Then Return False

                rootDepthTopData = ReadVirtualRootTopTableRecord(i, flagNewMethod:=True, flagRepeat:=flagRepeat)

                'If already added (this might not happen), exit sub    
                If preTime = rootDepthTopData.Time Then Return True

                ' preTime is ByRef, so the caller's loop carries the last added Time into the next
                ' call.
                preTime = rootDepthTopData.Time
                x_values.Add(rootDepthTopData.Time)
                y_values.Add(rootDepthTopData.Depth)

                Return True

            End Function

            Public Function ReadVirtualRootTopTableRecord(ByVal i As Integer, Optional ByVal flagNewMethod As Boolean = False, _
                                                            Optional ByVal flagRepeat As Boolean = False) As EBC_Root_DATA

                Return ReadVirtualTableRecord(Of EBC_Root_DATA)(i, EBCRootTopDataList, flagNewMethod, flagRepeat)


            End Function

            Public Function GetMaxVirtualRootTopIndex(Optional ByVal flagNewMethod As Boolean = False) As Integer

                ' Repetition is on when either the global or the root-specific flag is set.
                Return GetMaxVirtualTableIndex(Of EBC_Root_DATA)(Me.RepeatAllClimateData Or Me.RepeatRootTopData, EBCRootTopDataList, flagNewMethod)

            End Function

#End Region


#Region "Wind Boundary Conditions"

            ''' <summary>
            ''' Define Values of x_output and y_output to Calculate Wind Boundary Conditions Arrays 
            ''' </summary>
            ''' <param name="x_output"></param>
            ''' <param name="y_output_MIN"></param>
            ''' <param name="y_output_MAX"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function GetWINDDetailedArrayList(ByRef x_output As ArrayList, ByRef y_output_MIN As ArrayList, ByRef y_output_MAX As ArrayList) As Boolean

                ' An empty list is rejected with the same exception as a null one.
                If WindMinMaxDataList Is Nothing OrElse WindMinMaxDataList.Count = 0 Then Throw New NullReferenceException("WindMinMaxDataList cannot be Null or empty")

                ' The outputs are passed ByRef, so a null argument is replaced and the caller
                ' receives the new list. Existing content is always cleared.
                If x_output Is Nothing Then x_output = New ArrayList
                If y_output_MIN Is Nothing Then y_output_MIN = New ArrayList
                If y_output_MAX Is Nothing Then y_output_MAX = New ArrayList

                x_output.Clear()
                y_output_MIN.Clear()
                y_output_MAX.Clear()

                Dim windData As Wind_MINMAX_DATA
                Dim maxIndex As Integer
                Dim flagRepeat As Boolean = False

                ' In repeat mode the loop runs over virtual indices, which can go past the stored
                ' record count.
                If RepeatAllClimateData OrElse RepeatWindMinMaxData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualWindMinMaxIndex(flagNewMethod:=True)
                Else
                    maxIndex = WindMinMaxDataList.Count - 1
                End If

                'WindSpeed
                For ci As Integer = 0 To maxIndex

                    windData = ReadVirtualWindMinMaxTableRecord(ci, flagNewMethod:=True, flagRepeat:=flagRepeat)

                    ' Drops a record whose Time equals the last one added, keeping the first of a
                    ' run of equal times. The ci = 0 test comes first so the empty list is never
                    ' indexed.
                    If (ci = 0) OrElse (windData.Time <> CDbl(x_output.Item(x_output.Count - 1))) Then
                        x_output.Add(windData.Time)

                        If (ApplyWindOffset) Then
                            ' The scales are percentages, and min uses WindScale1 while max uses
                            ' WindScale2. With MinWind 10 and WindScale1 80, the result is 10 * 80
                            ' / 100 = 8.
                            y_output_MIN.Add(windData.MinWind * WindScale1 / 100)
                            y_output_MAX.Add(windData.MaxWind * WindScale2 / 100)
                        Else
                            y_output_MIN.Add(windData.MinWind)
                            y_output_MAX.Add(windData.MaxWind)
                        End If

                    End If

                Next

                Return True

            End Function


            ''' <summary>
            ''' Define Values of x_output and y_output to Calculate nfactor Arrays 
            ''' </summary>
            ''' <param name="x_output"></param>
            ''' <param name="y_output"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function GetNFactorArrayList(ByRef x_output As ArrayList, ByRef y_output As ArrayList) As Boolean

                ' An empty list is rejected with the same exception as a null one.
                If NFACTORDataList Is Nothing OrElse NFACTORDataList.Count = 0 Then Throw New NullReferenceException("NFactorList cannot be Null or empty")

                If x_output Is Nothing Then x_output = New ArrayList
                If y_output Is Nothing Then y_output = New ArrayList

                x_output.Clear()
                y_output.Clear()

                Dim nfactorData As NFACTOR_DATA
                Dim maxIndex As Integer
                Dim flagRepeat As Boolean = False

                ' In repeat mode the loop runs over virtual indices, which can go past the stored
                ' record count.
                If RepeatAllClimateData OrElse RepeatNFactorData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualNFactorIndex(flagNewMethod:=True)
                Else
                    maxIndex = NFACTORDataList.Count - 1
                End If

                For ci As Integer = 0 To maxIndex

                    nfactorData = ReadVirtualNFactorTableRecord(ci, flagNewMethod:=True, flagRepeat:=flagRepeat)

                    ' Drops a record whose Time equals the last one added. The ci = 0 test comes
                    ' first so the empty list is never indexed.
                    If (ci = 0) OrElse (nfactorData.Time <> CDbl(x_output(x_output.Count - 1))) Then
                        x_output.Add(nfactorData.Time)
                        y_output.Add(nfactorData.nfactor)
                    End If

                Next

                Return True

            End Function

            ''' <summary>
            ''' Define Values of x_output and y_output to Calculate Wind Arrays 
            ''' </summary>
            ''' <param name="x_output"></param>
            ''' <param name="y_output"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function GetWINDArrayList(ByRef x_output As ArrayList, ByRef y_output As ArrayList) As Boolean

                ' An empty list is rejected with the same exception as a null one.
                If WindDataList Is Nothing OrElse WindDataList.Count = 0 Then Throw New NullReferenceException("WindDataList cannot be Null or empty")

                If x_output Is Nothing Then x_output = New ArrayList
                If y_output Is Nothing Then y_output = New ArrayList

                x_output.Clear()
                y_output.Clear()

                Dim windData As Wind_DATA
                Dim maxIndex As Integer
                Dim flagRepeat As Boolean = False

                ' In repeat mode the loop runs over virtual indices, which can go past the stored
                ' record count.
                If RepeatAllClimateData OrElse RepeatWindData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualWindIndex(flagNewMethod:=True)
                Else
                    maxIndex = WindDataList.Count - 1
                End If

                'WindSpeed
                For ci As Integer = 0 To maxIndex
                    windData = ReadVirtualWindTableRecord(ci, flagNewMethod:=True, flagRepeat:=flagRepeat)

                    ' Drops a record whose Time equals the last one added. The ci = 0 test comes
                    ' first so the empty list is never indexed.
                    If (ci = 0) OrElse (windData.Time <> CDbl(x_output.Item(x_output.Count - 1))) Then
                        x_output.Add(windData.Time)

                        If (ApplyWindOffset) Then
                            ' The scale is a percentage. With Wind 10 and WindScale1 80, the
                            ' plotted value is 8.
                            y_output.Add(windData.Wind * WindScale1 / 100)
                        Else
                            y_output.Add(windData.Wind)
                        End If

                    End If

                Next

                Return True

            End Function

            ''' <summary>
            ''' Max Time for Wind Arrays
            ''' </summary>
            ''' <param name="DataTableType"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function GetMaxTimeWindSpeed(ByVal DataTableType As Integer) As Double


                ' Type 0 selects WindDataList, and any other value selects WindMinMaxDataList. The
                ' list is sorted in place, so later index reads see the sorted order. An empty
                ' list fails on index -1.
                If DataTableType = 0 Then
                    'WindDataList
                    QuickSortIncreasing_ArrayList(Of Wind_DATA)(WindDataList)
                    Return CType(WindDataList(WindDataList.Count - 1), Wind_DATA).ElementTime
                Else
                    'WindMinMaxDataList
                    QuickSortIncreasingMAXMIN_ArrayList(Of Wind_MINMAX_DATA)(WindMinMaxDataList)
                    Return CType(WindMinMaxDataList(WindMinMaxDataList.Count - 1), Wind_MINMAX_DATA).ElementTime
                End If


            End Function

            ''' <summary>
            ''' Min Time for Wind Arrays
            ''' </summary>
            ''' <param name="DataTableType"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function GetMinTimeWindSpeed(ByVal DataTableType As Integer) As Double

                ' Type 0 selects WindDataList, and any other value selects WindMinMaxDataList. The
                ' list is sorted in place, so later index reads see the sorted order. An empty
                ' list fails on index 0.
                If DataTableType = 0 Then
                    'WindDataList
                    QuickSortIncreasing_ArrayList(Of Wind_DATA)(WindDataList)
                    Return CType(WindDataList(0), Wind_DATA).ElementTime
                Else
                    'WindMinMaxDataList
                    QuickSortIncreasingMAXMIN_ArrayList(Of Wind_MINMAX_DATA)(WindMinMaxDataList)
                    Return CType(WindMinMaxDataList(0), Wind_MINMAX_DATA).ElementTime
                End If

            End Function

            ''' <summary>
            ''' Add to ArrayList x_values, y_values values for Wind Data.
            ''' So that we can plot Wind Data as CBC Condition
            ''' </summary>
            ''' <param name="x_values"></param>
            ''' <param name="y_values"></param>
            ''' <returns>True if successful, False if not</returns>
            Public Function ReadWindTableData(ByRef x_values As ArrayList, ByRef y_values As ArrayList) As Boolean

                Dim preTime As Double
                Dim index As Integer
                Dim flagRepeat As Boolean = False
                Dim maxIndex As Integer

                ' At least two records are required, since the step drawing reads a neighbouring
                ' record.
                If WindDataList.Count < 2 Then Return False

                If RepeatAllClimateData Or RepeatWindData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualWindIndex(flagNewMethod:=True)
                Else
                    maxIndex = WindDataList.Count - 1
                End If

                ' -1 is the "nothing added yet" marker. A first record whose Time is exactly -1 is
                ' treated as already added and skipped.
                preTime = -1

                For index = 0 To maxIndex
                    ' The first failing record stops the series. Points added before it stay in
                    ' the caller's lists.
                    If Not ReadSingleWindTableRecord(index, x_values, y_values, preTime, flagRepeat) Then
                        Return False
                    End If
                Next

                Return True


            End Function

            ''' <summary>
            ''' Add to ArrayList x_values, y_values values for WindTable Data for point i.
            ''' So that we can plot WindTable Data as CBC Condition
            ''' </summary>
            ''' <param name="i"></param>
            ''' <param name="x_values"></param>
            ''' <param name="y_values"></param>
            ''' <param name="preTime"></param>
            ''' <returns>True if successful, False if not</returns>
            Private Function ReadSingleWindTableRecord(ByVal i As Integer, ByRef x_values As ArrayList, ByRef y_values As ArrayList, _
                                                        Optional ByRef preTime As Double = Nothing, _
                                                        Optional ByVal flagRepeat As Boolean = False) As Boolean

                Dim windData As Wind_DATA
                Dim windData_next As Wind_DATA
                Dim windData_prev As Wind_DATA
                Dim maxVirtualIndex As Integer
                Dim deltat As Double
                Dim w As Single

                If WindDataList.Count = 0 Then Return False

                maxVirtualIndex = GetMaxVirtualWindIndex(flagNewMethod:=True)
                If i > maxVirtualIndex Then Return False

                windData = ReadVirtualWindTableRecord(i, flagNewMethod:=True, flagRepeat:=flagRepeat)

                'If already added (this might not happen), exit sub    
                If preTime = windData.Time Then Return True

                'If next Time is the same Time (it happens in Engine) -> Exit Sub
                windData_next = ReadVirtualWindTableRecord(i + 1, flagNewMethod:=True, flagRepeat:=flagRepeat)
                ' When several records share a Time, only the last of the run is plotted. preTime
                ' is not updated here, so the next record with that Time is still added.
                If windData_next.Time = windData.Time Then Return True


                preTime = windData.Time

                If (ApplyWindOffset) Then
                    w = windData.Wind * WindScale1 / 100
                Else
                    w = windData.Wind
                End If

                ' LINEAR and SPLINE both emit the raw points. Any interpolation mode not handled
                ' here adds nothing, and the method still returns True.
                If WindType = INTERPOLATION_METHOD.LINEAR OrElse WindType = INTERPOLATION_METHOD.SPLINE Then
                    x_values.Add(windData.Time)
                    y_values.Add(w)
                ElseIf WindType = INTERPOLATION_METHOD.STEP_FUNCTION Then
                    If (i = 0) Then
                        x_values.Add(windData.Time)
                        y_values.Add(w)
                    ElseIf (i = maxVirtualIndex) Then
                        windData_prev = ReadPreviousDistinctRecord(Of Wind_DATA)(i, WindDataList, flagRepeat)
                        ' The last record gets only the left half of a ramp, 5% of the gap back
                        ' from its Time. With times 10 and 20, deltat is 0.5, so the points are
                        ' 19.5 and 20.
                        deltat = (windData.Time - windData_prev.Time) / 10 / 2
                        x_values.Add(windData.Time - deltat)
                        x_values.Add(windData.Time)

                        If (ApplyWindOffset) Then
                            y_values.Add(windData_prev.Wind * WindScale1 / 100)
                            ' The closing point sits halfway between the previous and the last
                            ' value. With 4 and 8, it is 6.
                            y_values.Add(windData_prev.Wind * WindScale1 / 100 + (windData.Wind * WindScale1 / 100 - windData_prev.Wind * WindScale1 / 100) / 2)
                        Else
                            y_values.Add(windData_prev.Wind)
                            y_values.Add(windData_prev.Wind + (windData.Wind - windData_prev.Wind) / 2)
                        End If


                    Else
                        windData_prev = ReadPreviousDistinctRecord(Of Wind_DATA)(i, WindDataList, flagRepeat)
                        windData_next = ReadVirtualWindTableRecord(i + 1, flagNewMethod:=True, flagRepeat:=flagRepeat)
                        If (windData.Time - windData_prev.Time) < (windData_next.Time - windData.Time) Then
                            ' The ramp's half-width is 5% of the shorter neighbouring gap, which
                            ' keeps the ramps of adjacent records from overlapping. With times 0,
                            ' 10 and 14, the gaps are 10 and 4, so deltat is 0.2 and the points
                            ' are 9.8 and 10.2.
                            deltat = (windData.Time - windData_prev.Time) / 10 / 2
                        Else
                            deltat = (windData_next.Time - windData.Time) / 10 / 2
                        End If
                        ' The step is drawn as a steep ramp. The previous value is held until just
                        ' before this Time, and this record's value starts just after it.
                        x_values.Add(windData.Time - deltat)
                        x_values.Add(windData.Time + deltat)

                        If (ApplyWindOffset) Then
                            y_values.Add(windData_prev.Wind * WindScale1 / 100)
                            y_values.Add(windData.Wind * WindScale1 / 100)
                        Else
                            y_values.Add(windData_prev.Wind)
                            y_values.Add(windData.Wind)
                        End If

                    End If
                End If

                Return True

            End Function

            ''' <summary>
            ''' Get Point from Wind Table based on index value "i" If flagNewMethod = False, flagRepeat as before
            ''' else NEW METHOD is used. The new method reads differently the data values, it only allows to
            ''' repeat data value when Time = MaximumTime, and fixes 
            ''' <para>
            ''' In SVSOLID code ClimateData values are read fromExternal Files into ClimateData Tables during the 
            ''' Geometry Initialization stage, so each record can be Repeated freely.
            '''</para>
            ''' </summary>
            ''' <param name="i">Index</param>
            ''' <param name="flagNewMethod">Boolean flag</param>
            ''' <param name="flagRepeat">Boolean flag</param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function ReadVirtualWindTableRecord(ByVal i As Integer, Optional ByVal flagNewMethod As Boolean = False, _
                                                        Optional ByVal flagRepeat As Boolean = False) As Wind_DATA

                Return ReadVirtualTableRecord(Of Wind_DATA)(i, WindDataList, flagNewMethod, flagRepeat)


            End Function

            Public Function GetMaxVirtualWindIndex(Optional ByVal flagNewMethod As Boolean = False) As Integer

                Return GetMaxVirtualTableIndex(Of Wind_DATA)(Me.RepeatAllClimateData Or Me.RepeatWindData, WindDataList, flagNewMethod)

            End Function

            ''' <summary>
            ''' Get Point from WindMinMax Table based on index value "i" If flagNewMethod = False, flagRepeat as before
            ''' else NEW METHOD is used. The new method reads differently the data values, it only allows to
            ''' repeat data value when Time = MaximumTime, and fixes 
            ''' <para>
            ''' In SVSOLID code ClimateData values are read fromExternal Files into ClimateData Tables during the 
            ''' Geometry Initialization stage, so each record can be Repeated freely.
            '''</para>
            ''' </summary>
            ''' <param name="i">Index</param>
            ''' <param name="flagNewMethod">Boolean flag</param>
            ''' <param name="flagRepeat">Boolean flag</param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function ReadVirtualWindMinMaxTableRecord(ByVal i As Integer, Optional ByVal flagNewMethod As Boolean = False, _
                                                        Optional ByVal flagRepeat As Boolean = False) As Wind_MINMAX_DATA

                Return ReadVirtualTableRecord(Of Wind_MINMAX_DATA)(i, WindMinMaxDataList, flagNewMethod, flagRepeat)


            End Function

            Public Function GetMaxVirtualWindMinMaxIndex(Optional ByVal flagNewMethod As Boolean = False) As Integer

                Return GetMaxVirtualTableIndex(Of Wind_MINMAX_DATA)(Me.RepeatAllClimateData Or Me.RepeatWindMinMaxData, WindMinMaxDataList, flagNewMethod)

            End Function


            ''' <summary>
            ''' Add to ArrayList x_values, y_values values for WindMinMax Data.
            ''' So that we can plot WindMinMax Data as CBC Condition
            ''' </summary>
            ''' <param name="x_values"></param>
            ''' <param name="y_values"></param>
            ''' <returns>True if successful, False if not</returns>
            Public Function ReadWindMinMaxTableData(ByRef x_values As ArrayList, ByRef y_values As ArrayList) As Boolean

                Dim preTime As Double
                Dim index As Integer
                Dim flagRepeat As Boolean = False
                Dim maxIndex As Integer

                If WindMinMaxDataList.Count < 2 Then Return False

                If RepeatAllClimateData Or RepeatWindMinMaxData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualWindMinMaxIndex(flagNewMethod:=True)
                Else
                    maxIndex = WindMinMaxDataList.Count - 1
                End If


                preTime = -1

                For index = 0 To maxIndex
                    ' The first failing record stops the series. Points added before it stay in
                    ' the caller's lists.
                    If Not ReadSingleWindMinMaxTableRecord(index, x_values, y_values, preTime, flagRepeat) Then
                        Return False
                    End If
                Next

                Return True


            End Function

            ''' <summary>
            ''' Add to ArrayList x_values, y_values values for WindMinMax Data for point i.
            ''' So that we can plot WindMinMax Data as CBC Condition
            ''' </summary>
            ''' <param name="i"></param>
            ''' <param name="x_values"></param>
            ''' <param name="y_values"></param>
            ''' <param name="preTime"></param>
            ''' <returns>True if successful, False if not</returns>
            Private Function ReadSingleWindMinMaxTableRecord(ByVal i As Integer, ByRef x_values As ArrayList, ByRef y_values As ArrayList, _
                                                        Optional ByRef preTime As Double = Nothing, _
                                                        Optional ByVal flagRepeat As Boolean = False) As Boolean

                Dim ndiv As Integer = 50
                Dim Twidth_up, WEb As Single
                Dim d_angle As Double
                Dim windData_min As Wind_MINMAX_DATA
                Dim windData_next As Wind_MINMAX_DATA
                Dim windData_prev As Wind_MINMAX_DATA
                Dim maxVirtualIndex As Integer
                Dim deltat As Double
                Dim w_min, w_max, w_average, w1_average As Single

                If WindMinMaxDataList.Count = 0 Then Return False

                maxVirtualIndex = GetMaxVirtualWindMinMaxIndex(flagNewMethod:=True)
                If i > maxVirtualIndex Then Return False

                windData_min = ReadVirtualWindMinMaxTableRecord(i, flagNewMethod:=True, flagRepeat:=flagRepeat)

                'If already added (this might not happen), exit sub    
                If preTime = windData_min.Time Then Return True

                'If next Time is the same Time (it happens in Engine) -> Exit Sub
                windData_next = ReadVirtualWindMinMaxTableRecord(i + 1, flagNewMethod:=True, flagRepeat:=flagRepeat)
                If windData_next.Time = windData_min.Time Then Return True

                preTime = windData_min.Time

                Twidth_up = DefaultAEOffTWidth
                ' The phase window is symmetric, trimmed by Twidth_up at both ends. With a width
                ' of 0.25, the phase runs from 0.25 up to just under 0.75.
                d_angle = 1 - 2 * Twidth_up
                WEb = Twidth_up

                If (ApplyWindOffset) Then
                    w_min = windData_min.MinWind * WindScale1 / 100
                    w_max = windData_min.MaxWind * WindScale2 / 100
                Else
                    w_min = windData_min.MinWind
                    w_max = windData_min.MaxWind
                End If
                ' The mean is taken from the current record before w_min and w_max are overwritten
                ' with the previous record's values below.
                w_average = (w_max + w_min) / 2


                ' Only AVERAGE and SIN_FUNCTION produce points. Any other WindType adds nothing
                ' and still returns True.
                If WindType = INTERPOLATION_METHOD.AVERAGE Then

                    If (i = 0) Then
                        x_values.Add(windData_min.Time)
                        y_values.Add(w_average)

                    ElseIf (i = maxVirtualIndex) Then

                        windData_prev = ReadPreviousDistinctRecord(Of Wind_MINMAX_DATA)(i, WindMinMaxDataList, flagRepeat)
                        deltat = (windData_min.Time - windData_prev.Time) / 10 / 2
                        x_values.Add(windData_min.Time - deltat)
                        x_values.Add(windData_min.Time)

                        If (ApplyWindOffset) Then
                            ' From here on, w_min and w_max hold the previous record's values.
                            ' They feed only w1_average.
                            w_min = windData_prev.MinWind * WindScale1 / 100
                            w_max = windData_prev.MaxWind * WindScale2 / 100
                        Else
                            w_min = windData_prev.MinWind
                            w_max = windData_prev.MaxWind
                        End If
                        w1_average = (w_max + w_min) / 2

                        y_values.Add(w1_average)
                        ' The closing point sits halfway between the previous mean and the last
                        ' mean.
                        y_values.Add(w1_average + (w_average - w1_average) / 2)

                    Else
                        windData_prev = ReadPreviousDistinctRecord(Of Wind_MINMAX_DATA)(i, WindMinMaxDataList, flagRepeat)
                        windData_next = ReadVirtualWindMinMaxTableRecord(i + 1, flagNewMethod:=True, flagRepeat:=flagRepeat)
                        If (windData_min.Time - windData_prev.Time) < (windData_next.Time - windData_min.Time) Then
                            deltat = (windData_min.Time - windData_prev.Time) / 10 / 2
                        Else
                            deltat = (windData_next.Time - windData_min.Time) / 10 / 2
                        End If
                        x_values.Add(windData_min.Time - deltat)
                        x_values.Add(windData_min.Time + deltat)

                        If (ApplyWindOffset) Then
                            w_min = windData_prev.MinWind * WindScale1 / 100
                            w_max = windData_prev.MaxWind * WindScale2 / 100
                        Else
                            w_min = windData_prev.MinWind
                            w_max = windData_prev.MaxWind
                        End If
                        w1_average = (w_max + w_min) / 2

                        y_values.Add(w1_average)
                        ' Holds the previous record's mean just before this Time and switches to
                        ' this record's mean just after it.
                        y_values.Add(w_average)

                    End If

                ElseIf WindType = INTERPOLATION_METHOD.SIN_FUNCTION Then
                    Dim d_step As Double = d_angle / ndiv
                    For ii As Integer = 0 To ndiv - 1
                        ' x is measured from the record's Time, starting at Time + WEb.
                        Dim t_val As Double = windData_min.Time + WEb + d_step * ii
                        x_values.Add(t_val)
                        ' Evaluates min + A(1 - cos(2π·phase)) with A = (max - min) / 2. With min
                        ' 2 and max 6, A is 2: phase 0 gives 2, and phase 0.5 gives 6. The phase
                        ' starts at WEb and advances by d_angle / 50 for each of the 50 samples,
                        ' so the end of the window is not itself sampled.
                        y_values.Add((w_max - w_min) / 2 - ((w_max - w_min) / 2 * Math.Cos(2 * Math.PI * (WEb + d_step * ii)) - w_min))
                    Next
                End If

                Return True

            End Function

#End Region


#Region "QN Boundary Conditions"

            ''' <summary>
            ''' Max Time for Net Solar Radiation Arrays
            ''' </summary>
            ''' <param name="DataTableType"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function GetMaxTimeNetRadiation(ByVal DataTableType As Integer) As Double

                ' Type 0 selects QNDataList, and any other value selects QNDetailedDataList. The
                ' list is sorted in place, so later index reads see the sorted order.
                If DataTableType = 0 Then
                    'QNDataList
                    QuickSortIncreasing_ArrayList(Of QN_DATA)(QNDataList)
                    Return CType(QNDataList(QNDataList.Count - 1), QN_DATA).ElementTime
                Else
                    'QNDetailedDataList
                    QuickSortIncreasingMAXMIN_ArrayList(Of QN_MINMAX_DATA)(QNDetailedDataList)
                    Return CType(QNDetailedDataList(QNDetailedDataList.Count - 1), QN_MINMAX_DATA).ElementTime
                End If

            End Function

            ''' <summary>
            ''' Min Time for QN Arrays
            ''' </summary>
            ''' <param name="DataTableType"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function GetMinTimeNetRadiation(ByVal DataTableType As Integer) As Double

                ' Type 0 selects QNDataList, and any other value selects QNDetailedDataList. The
                ' list is sorted in place, so later index reads see the sorted order.
                If DataTableType = 0 Then
                    'QNDataList
                    QuickSortIncreasing_ArrayList(Of QN_DATA)(QNDataList)
                    Return CType(QNDataList(0), QN_DATA).ElementTime
                Else
                    'QNDetailedDataList
                    QuickSortIncreasingMAXMIN_ArrayList(Of QN_MINMAX_DATA)(QNDetailedDataList)
                    Return CType(QNDetailedDataList(0), QN_MINMAX_DATA).ElementTime
                End If

            End Function


            ''' <summary>
            ''' Add to ArrayList x_values, y_values values for QN Data.
            ''' So that we can plot Net Solar Radiation Data as CBC Condition
            ''' </summary>
            ''' <param name="x_values"></param>
            ''' <param name="y_values"></param>
            ''' <returns>True if successful, False if not</returns>
            Public Function ReadQNTableData(ByRef x_values As ArrayList, ByRef y_values As ArrayList) As Boolean

                Dim preTime As Double
                Dim index As Integer
                Dim flagRepeat As Boolean = False
                Dim maxIndex As Integer

                If QNDataList.Count < 2 Then Return False

                If RepeatAllClimateData Or RepeatQNData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualQNIndex(flagNewMethod:=True)
                Else
                    maxIndex = QNDataList.Count - 1
                End If


                preTime = -1

                For index = 0 To maxIndex
                    ' The first failing record stops the series. Points added before it stay in
                    ' the caller's lists.
                    If Not ReadSingleQNTableRecord(index, x_values, y_values, preTime, flagRepeat) Then
                        Return False
                    End If
                Next

                Return True


            End Function

            ''' <summary>
            ''' Add to ArrayList x_values, y_values values for QNTable Data for point i.
            ''' So that we can plot QNTable Data as CBC Condition
            ''' </summary>
            ''' <param name="i"></param>
            ''' <param name="x_values"></param>
            ''' <param name="y_values"></param>
            ''' <param name="preTime"></param>
            ''' <returns>True if successful, False if not</returns>
            Private Function ReadSingleQNTableRecord(ByVal i As Integer, ByRef x_values As ArrayList, ByRef y_values As ArrayList, _
                                                        Optional ByRef preTime As Double = Nothing, _
                                                        Optional ByVal flagRepeat As Boolean = False) As Boolean

                Dim qnData As QN_DATA
                Dim qnData_next As QN_DATA
                Dim qnData_prev As QN_DATA
                Dim maxVirtualIndex As Integer
                Dim deltat As Double
                Dim qn As Single

                If QNDataList.Count = 0 Then Return False

                maxVirtualIndex = GetMaxVirtualQNIndex(flagNewMethod:=True)
                If i > maxVirtualIndex Then Return False

                qnData = ReadVirtualQNTableRecord(i, flagNewMethod:=True, flagRepeat:=flagRepeat)

                'If already added (this might not happen), exit sub    
                If preTime = qnData.Time Then Return True

                'If next Time is the same Time (it happens in Engine) -> Exit Sub
                qnData_next = ReadVirtualQNTableRecord(i + 1, flagNewMethod:=True, flagRepeat:=flagRepeat)
                If qnData_next.Time = qnData.Time Then Return True


                preTime = qnData.Time

                If (ApplyQNOffset) Then
                    ' The scale is a percentage. With Radiation 200 and QNScale1 50, the plotted
                    ' value is 100.
                    qn = qnData.Radiation * QNScale1 / 100
                Else
                    qn = qnData.Radiation
                End If

                If QNType = INTERPOLATION_METHOD.LINEAR OrElse QNType = INTERPOLATION_METHOD.SPLINE Then
                    x_values.Add(qnData.Time)
                    y_values.Add(qn)
                ElseIf QNType = INTERPOLATION_METHOD.STEP_FUNCTION Then
                    If (i = 0) Then
                        x_values.Add(qnData.Time)
                        y_values.Add(qn)
                    ElseIf (i = maxVirtualIndex) Then
                        qnData_prev = ReadPreviousDistinctRecord(Of QN_DATA)(i, QNDataList, flagRepeat)
                        deltat = (qnData.Time - qnData_prev.Time) / 10 / 2
                        x_values.Add(qnData.Time - deltat)
                        x_values.Add(qnData.Time)

                        If (ApplyQNOffset) Then
                            y_values.Add(qnData_prev.Radiation * QNScale1 / 100)
                            y_values.Add(qnData_prev.Radiation * QNScale1 / 100 + (qnData.Radiation * QNScale1 / 100 - qnData_prev.Radiation * QNScale1 / 100) / 2)
                        Else
                            y_values.Add(qnData_prev.Radiation)
                            y_values.Add(qnData_prev.Radiation + (qnData.Radiation - qnData_prev.Radiation) / 2)
                        End If

                    Else
                        qnData_prev = ReadPreviousDistinctRecord(Of QN_DATA)(i, QNDataList, flagRepeat)
                        qnData_next = ReadVirtualQNTableRecord(i + 1, flagNewMethod:=True, flagRepeat:=flagRepeat)
                        If (qnData.Time - qnData_prev.Time) < (qnData_next.Time - qnData.Time) Then
                            deltat = (qnData.Time - qnData_prev.Time) / 10 / 2
                        Else
                            deltat = (qnData_next.Time - qnData.Time) / 10 / 2
                        End If
                        x_values.Add(qnData.Time - deltat)
                        x_values.Add(qnData.Time + deltat)

                        If (ApplyQNOffset) Then
                            y_values.Add(qnData_prev.Radiation * QNScale1 / 100)
                            y_values.Add(qnData.Radiation * QNScale1 / 100)
                        Else
                            y_values.Add(qnData_prev.Radiation)
                            y_values.Add(qnData.Radiation)
                        End If

                    End If
                End If

                Return True

            End Function

            ''' <summary>
            ''' Get Point from QN Table based on index value "i" If flagNewMethod = False, flagRepeat as before
            ''' else NEW METHOD is used. The new method reads differently the data values, it only allows to
            ''' repeat data value when Time = MaximumTime, and fixes 
            ''' <para>
            ''' In SVSOLID code ClimateData values are read fromExternal Files into ClimateData Tables during the 
            ''' Geometry Initialization stage, so each record can be Repeated freely.
            '''</para>
            ''' </summary>
            ''' <param name="i">Index</param>
            ''' <param name="flagNewMethod">Boolean flag</param>
            ''' <param name="flagRepeat">Boolean flag</param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function ReadVirtualQNTableRecord(ByVal i As Integer, Optional ByVal flagNewMethod As Boolean = False, _
                                                        Optional ByVal flagRepeat As Boolean = False) As QN_DATA

                Return ReadVirtualTableRecord(Of QN_DATA)(i, QNDataList, flagNewMethod, flagRepeat)


            End Function

            Public Function GetMaxVirtualQNIndex(Optional ByVal flagNewMethod As Boolean = False) As Integer

                Return GetMaxVirtualTableIndex(Of QN_DATA)(Me.RepeatAllClimateData Or Me.RepeatQNData, QNDataList, flagNewMethod)

            End Function


            ''' <summary>
            ''' Get Point from QNDetailed Table based on index value "i" If flagNewMethod = False, flagRepeat as before
            ''' else NEW METHOD is used. The new method reads differently the data values, it only allows to
            ''' repeat data value when Time = MaximumTime, and fixes 
            ''' <para>
            ''' In SVSOLID code ClimateData values are read fromExternal Files into ClimateData Tables during the 
            ''' Geometry Initialization stage, so each record can be Repeated freely.
            '''</para>
            ''' </summary>
            ''' <param name="i">Index</param>
            ''' <param name="flagNewMethod">Boolean flag</param>
            ''' <param name="flagRepeat">Boolean flag</param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function ReadVirtualQNDetailedTableRecord(ByVal i As Integer, Optional ByVal flagNewMethod As Boolean = False, _
                                                        Optional ByVal flagRepeat As Boolean = False) As QN_MINMAX_DATA

                Return ReadVirtualTableRecord(Of QN_MINMAX_DATA)(i, QNDetailedDataList, flagNewMethod, flagRepeat)


            End Function

            Public Function GetMaxVirtualQNDetailedIndex(Optional ByVal flagNewMethod As Boolean = False) As Integer

                Return GetMaxVirtualTableIndex(Of QN_MINMAX_DATA)(Me.RepeatAllClimateData Or Me.RepeatQNDetailedData, QNDetailedDataList, flagNewMethod)

            End Function

            ''' <summary>
            ''' Add to ArrayList x_values, y_values values for QNMinMax Data.
            ''' So that we can plot QNMinMax Data as CBC Condition
            ''' </summary>
            ''' <param name="x_values"></param>
            ''' <param name="y_values"></param>
            ''' <param name="nPts"></param>
            ''' <returns>True if successful, False if not</returns>
            Public Function ReadQNDetailedTableData(ByRef x_values As ArrayList, ByRef y_values As ArrayList, Optional ByVal nPts As Integer = 1) As Boolean

                Dim preTime As Double
                Dim index As Integer
                Dim flagRepeat As Boolean = False
                Dim maxIndex As Integer

                If QNDetailedDataList.Count < 2 Then Return False

                If RepeatAllClimateData Or RepeatQNDetailedData Then
                    flagRepeat = True
                    maxIndex = GetMaxVirtualQNDetailedIndex(flagNewMethod:=True)
                Else
                    maxIndex = QNDetailedDataList.Count - 1
                End If

                ' Spreads the requested total of points over the intervals between records, so
                ' each interval gets nPts samples. With nPts 100 and 5 records, each interval gets
                ' 25. Count - 1 is at least 1 because lists with fewer than two records already
                ' returned False. CInt rounds, so a total smaller than the interval count, such as
                ' 3 points over 10 intervals, becomes 0. That sends every record to the fixed
                ' 50-sample branch instead.
                nPts = CInt(nPts / (QNDetailedDataList.Count - 1))

                preTime = -1

                For index = 0 To maxIndex
                    ' nPts is the per-interval count computed above, not the caller's total.
                    If Not ReadSingleQNDetailedTableRecord(index, x_values, y_values, nPts, preTime, flagRepeat) Then
                        Return False
                    End If
                Next

                Return True


            End Function

            ''' <summary>
            ''' Add to ArrayList x_values, y_values values for QNMinMax Data for point i.
            ''' So that we can plot QNMinMax Data as CBC Condition
            ''' </summary>
            ''' <param name="i"></param>
            ''' <param name="x_values"></param>
            ''' <param name="y_values"></param>
            ''' <param name="preTime"></param>
            ''' <returns>True if successful, False if not</returns>
            Private Function ReadSingleQNDetailedTableRecord(ByVal i As Integer, ByRef x_values As ArrayList, ByRef y_values As ArrayList, _
                                                        Optional ByRef nPts As Integer = 1, Optional ByRef preTime As Double = Nothing, _
                                                        Optional ByVal flagRepeat As Boolean = False) As Boolean

                Dim ndiv As Integer = 50
                Dim Twidth_up, WEb As Single
                Dim d_angle As Double
                Dim qnData_min As QN_MINMAX_DATA
                Dim qnData_next As QN_MINMAX_DATA
                Dim qnData_prev As QN_MINMAX_DATA
                Dim maxVirtualIndex As Integer
                Dim deltat As Double
                Dim qn_min, qn_max, qn_average, qn1_average As Single

                If QNDetailedDataList.Count = 0 Then Return False

                maxVirtualIndex = GetMaxVirtualQNDetailedIndex(flagNewMethod:=True)
                If i > maxVirtualIndex Then Return False

                Twidth_up = DefaultAEOffTWidth
                d_angle = 1 - 2 * Twidth_up
                WEb = Twidth_up

                qnData_min = ReadVirtualQNDetailedTableRecord(i, flagNewMethod:=True, flagRepeat:=flagRepeat)
                ' The next record is read before the duplicate checks because the equal-time test
                ' below needs it.
                qnData_next = ReadVirtualQNDetailedTableRecord(i + 1, flagNewMethod:=True, flagRepeat:=flagRepeat)

                'If already added (this might not happen), exit sub    
                If preTime = qnData_min.Time Then Return True

                'If next Time is the same Time (it happens in Engine) -> Exit Sub
                If qnData_next.Time = qnData_min.Time Then Return True

                preTime = qnData_min.Time

                If (ApplyQNOffset) Then
                    qn_min = qnData_min.MinRadiation * QNScale1 / 100
                    qn_max = qnData_min.MaxRadiation * QNScale2 / 100
                Else
                    qn_min = qnData_min.MinRadiation
                    qn_max = qnData_min.MaxRadiation
                End If
                qn_average = (qn_max + qn_min) / 2

                ' A record whose min exceeds its max returns False. The caller then stops the
                ' whole series, leaving the points added so far in place. Equal min and max are
                ' accepted. preTime has already moved on to this record.
                If qn_min > qn_max Then Return False

                ' Only AVERAGE and SIN_FUNCTION produce points. Any other QNType adds nothing and
                ' still returns True.
                If QNType = INTERPOLATION_METHOD.AVERAGE Then

                    If (i = 0) Then
                        x_values.Add(qnData_min.Time)
                        y_values.Add(qn_average)

                    ElseIf (i = maxVirtualIndex) Then

                        qnData_prev = ReadPreviousDistinctRecord(Of QN_MINMAX_DATA)(i, QNDetailedDataList, flagRepeat)
                        deltat = (qnData_min.Time - qnData_prev.Time) / 10 / 2
                        x_values.Add(qnData_min.Time - deltat)
                        x_values.Add(qnData_min.Time)

                        If (ApplyQNOffset) Then
                            qn_min = qnData_prev.MinRadiation * QNScale1 / 100
                            qn_max = qnData_prev.MaxRadiation * QNScale2 / 100
                        Else
                            qn_min = qnData_prev.MinRadiation
                            qn_max = qnData_prev.MaxRadiation
                        End If
                        qn1_average = (qn_max + qn_min) / 2

                        y_values.Add(qn1_average)
                        y_values.Add(qn1_average + (qn_average - qn1_average) / 2)

                    Else
                        qnData_prev = ReadPreviousDistinctRecord(Of QN_MINMAX_DATA)(i, QNDetailedDataList, flagRepeat)
                        qnData_next = ReadVirtualQNDetailedTableRecord(i + 1, flagNewMethod:=True, flagRepeat:=flagRepeat)
                        If (qnData_min.Time - qnData_prev.Time) < (qnData_next.Time - qnData_min.Time) Then
                            deltat = (qnData_min.Time - qnData_prev.Time) / 10 / 2
                        Else
                            deltat = (qnData_next.Time - qnData_min.Time) / 10 / 2
                        End If
                        x_values.Add(qnData_min.Time - deltat)
                        x_values.Add(qnData_min.Time + deltat)

                        If (ApplyQNOffset) Then
                            qn_min = qnData_prev.MinRadiation * QNScale1 / 100
                            qn_max = qnData_prev.MaxRadiation * QNScale2 / 100
                        Else
                            qn_min = qnData_prev.MinRadiation
                            qn_max = qnData_prev.MaxRadiation
                        End If
                        qn1_average = (qn_max + qn_min) / 2

                        y_values.Add(qn1_average)
                        y_values.Add(qn_average)

                    End If

                ElseIf QNType = INTERPOLATION_METHOD.SIN_FUNCTION Then
                    If (nPts > 0) Then ' There are intermediate points between data points

                        ' The last record adds nothing in this branch, so the curve ends with the
                        ' previous record's final sample.
                        If i < maxVirtualIndex Then

                            ' Get Next Point for Complex Case
                            qnData_next = ReadVirtualQNDetailedTableRecord(i + 1, flagNewMethod:=True, flagRepeat:=flagRepeat)

                            ' Variable Definition
                            Dim t1 As Double = qnData_min.Time
                            ' Step between samples. With t1 = 2, a next Time of 3 and nPts 4,
                            ' delta is 0.25, giving samples at 2, 2.25, 2.5, 2.75 and 3.
                            Dim delta As Double = (qnData_next.Time - t1) / nPts
                            Dim t As Double, qn_min_i As Double, qn_max_i As Double, qn_average_i As Double

                            Dim timeList As New List(Of Double)
                            Dim qnMinList As New List(Of Double)
                            Dim qnMaxList As New List(Of Double)

                            ' When the lists cannot be built, no points are added for this record,
                            ' but the method still returns True.
                            If GetQNDetailedListDouble(timeList, qnMinList, qnMaxList) Then

                                ' Sorts the three lists together by time, keeping min and max
                                ' aligned with their times before the linear fits read them.
                                Call QuickSortIncreasingDoubleList_3(timeList, qnMinList, qnMaxList, 0, timeList.Count - 1)

                                ' j runs to nPts inclusive, so each interval gives nPts + 1
                                ' samples. The last sample lands on the next record's Time, and
                                ' the next record's pass adds that time again as its j = 0.
                                For j As Integer = 0 To nPts
                                    t = delta * j + t1
                                    qn_min_i = Materials.LinearInterpolation.LinearFit(t, timeList, qnMinList)
                                    qn_max_i = Materials.LinearInterpolation.LinearFit(t, timeList, qnMaxList)
                                    qn_average_i = 0.5 * (qn_max_i - qn_min_i)

                                    x_values.Add(t)
                                    ' qn_average_i holds half the spread, not the mean, so this is
                                    ' min + A(1 - cos(2πt)). With min 100 and max 500, A is 200.
                                    ' At t = 0.0 the result is 100, and at t = 0.5 it is 500. The
                                    ' phase comes from t itself, so one cycle spans one time unit.
                                    y_values.Add(qn_average_i - (qn_average_i * Math.Cos(2 * Math.PI * t) - qn_min_i))

                                Next j

                            End If

                        End If

                    Else

                        ' Fallback when nPts is 0. This draws the record's own min and max over
                        ' the phase window, starting at the record's Time.
                        Dim d_step As Double = d_angle / ndiv
                        For ii As Integer = 0 To ndiv - 1
                            Dim t_val As Double = qnData_min.Time + WEb + d_step * ii
                            x_values.Add(t_val)
                            y_values.Add((qn_max - qn_min) / 2 - ((qn_max - qn_min) / 2 * Math.Cos(2 * Math.PI * (WEb + d_step * ii)) - qn_min))
                        Next

                    End If
                End If

                Return True

            End Function


#End Region


#Region "Air Temperature Routines"

            Public Function CheckAllAirTemperature() As Boolean

                ' For SIMPLE this check is stricter than CheckAvailableAirTemperatureData, which
                ' also accepts an empty expression.
                If Me.CTType = INTERPOLATION_METHOD.SIMPLE Then
                    Return (Not CTSimple Is Nothing) AndAlso (Not CTSimple.Expression Is Nothing) AndAlso (CTSimple.Expression.Length > 0)
                End If

                Return Me.CheckAvailableAirTemperatureData()

            End Function

#End Region


#Region "Special Convection_Radiation Methods"

            ''' <summary>
            ''' Return the Convection / Radiation flux expression.
            ''' if ApplyConvectionBC And ApplyRadiationBC -> Convection + Radiation
            ''' if only ApplyConvectionBC -> Convection
            ''' otherwise -> Radiation
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function GetConvectionRadiationFluxExpr() As String


                ' When neither flag is set, the radiation expression is still returned.
                If ApplyConvectionBC And ApplyRadiationBC Then
                    ' The two expressions are joined as text into one summed expression.
                    Return Me.ConvectionBC.GetVarConvectionExpr() & " + " & Me.RadiationBC.GetVarRadiationFluxExpr
                ElseIf ApplyConvectionBC Then
                    Return Me.ConvectionBC.GetVarConvectionExpr()
                Else
                    Return Me.RadiationBC.GetVarRadiationFluxExpr
                End If

            End Function

            ''' <summary>
            ''' Check if Air Temperature Data is Available for the current interpolation method
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function CheckAvailableAirTemperatureData() As Boolean

                'Check CT
                Select Case Me.CTType

                    ' Any CTType not listed in this Select returns the Boolean default, False.
                    Case INTERPOLATION_METHOD.CONSTANT

                        ' CONSTANT needs only a non-null Constant. SIMPLE below needs only a
                        ' non-null Expression, which may be empty.
                        Return (Not CTSimple Is Nothing) AndAlso (Not CTSimple.Constant Is Nothing)

                    Case INTERPOLATION_METHOD.SIMPLE

                        Return (Not CTSimple Is Nothing) AndAlso (Not CTSimple.Expression Is Nothing)

                    Case INTERPOLATION_METHOD.LINEAR, INTERPOLATION_METHOD.STEP_FUNCTION, INTERPOLATION_METHOD.SPLINE, INTERPOLATION_METHOD.SMOOTH

                        'Check Ta
                        Return (Not Me.CTDataList Is Nothing) AndAlso (Me.CTDataList.Count > 0)

                    ' The min/max modes read CTMinMaxDataList, while the point modes above read
                    ' CTDataList.
                    Case INTERPOLATION_METHOD.AVERAGE, INTERPOLATION_METHOD.SIN_FUNCTION, INTERPOLATION_METHOD.SMOOTH_COS_FUNCTION

                        'Check Ta
                        Return (Not CTMinMaxDataList Is Nothing) AndAlso (CTMinMaxDataList.Count > 0)

                End Select


            End Function

#End Region


        End Class


    End Class
End Namespace
