' Writes the time-series tables for one climate dataset to text files used as model input:
' relative humidity, wind speed, net radiation (Qn) and potential evaporation. The detailed
' variants write either the minimum or the maximum column. Most writers look up the dataset with
' Climate.GetOneCBC, read every record into paired time and value lists, and sort the pair by
' time. They then write "t N", the times ten to a line, a blank line, "Data", a blank line, and
' the values ten to a line. Values can be shifted or scaled, by dataset settings or, for PE, by a
' caller-supplied offset. Each writer shows problems in a message box, returns False rather than
' throwing, and closes its writer in Finally.
Imports System.Collections
Imports System.IO
Imports DotSpatial.Projections
Imports SYMENIA.SVSFEModels.ClimateBC
Imports SYMENIA.Models
Imports SYMENIA.GlobalSettings
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels
Partial Public Class SYMENIAWriteFiles

#Region " Write RH Table File "

    ''' <summary>
    ''' Writes the relative-humidity table for dataset lngCBCIndex to the caller-named file. It
    ''' takes MinRH when intMinMax is 0 and MaxRH for any other value. It returns True only after
    ''' the whole file is written; a failed lookup, fewer than two records or any exception shows a
    ''' message and returns False.
    ''' </summary>
    Public Shared Function Write_RHADetailedTableFile(ByVal svDataSource As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource, ByVal lngCBCIndex As Integer, ByVal strFileName As String, ByVal intMinMax As Integer, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

        Dim sr As StreamWriter = Nothing
        Dim lngCBCIndexFound As Integer
        Dim Param_File_Count As Integer
        Dim objClimate As ClimateBC.Climate.CBC = Nothing
        Dim CurrentParamRecord As ClimateBC.Climate.RHA_MINMAX_DATA
        Dim strWriteLine1 As String, strWriteLine2 As String
        ' Times and humidity values go into two parallel ArrayLists so the sort below can reorder
        ' them together. The entries are boxed, so the data loop converts each one with CSng
        ' before doing arithmetic.
        Dim T_ArrayList As New ArrayList()
        Dim RH_ArrayList As New ArrayList()

        Try

            ' GetOneCBC fills objClimate when the index is found. Because of the AndAlso chain,
            ' the list checks run only after a successful lookup, and an absent or empty humidity
            ' list falls through to the missing-data message.
            If Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngCBCIndex, lngCBCIndexFound, objClimate) AndAlso objClimate.RHAMinMaxDataList IsNot Nothing AndAlso objClimate.RHAMinMaxDataList.Count > 0 Then

                ' A table needs at least two points. With a single record the method stops before
                ' any StreamWriter is created, so an existing file of the same name is left
                ' untouched.
                If objClimate.RHAMinMaxDataList.Count < 2 Then
                    MessageBox.Show(GlobalSettings.Language.Translate("RelativeHumidityDataMustHaveAtLeast2PointsForClimateDataset{param1}", objClimate.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "RH"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                ' Append is False, so any existing file at this path is overwritten from the
                ' start. The full path comes from Get_PDEInputFileWritePath with the caller's file
                ' name.
                sr = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
                Dim MaxPossibleParamIndex As Integer, intParameter As Integer
                MaxPossibleParamIndex = objClimate.GetMaxVirtualRHAMinMaxIndex(True)
                ' The loop below reads indexes 0 through MaxPossibleParamIndex, so the header
                ' count is that maximum plus one. For example, a maximum of 23 writes "t 24"
                ' followed by 24 times and 24 values.
                sr.WriteLine("t " & CStr(MaxPossibleParamIndex + 1))

                ' Set up the initial values
                strWriteLine1 = ""
                Param_File_Count = 0

                Dim blnRepeatTableData As Boolean = False
                ' Repeating is on when either the all-data switch or the humidity-specific switch
                ' is set. The flag is passed to the record reader for every index.
                If (objClimate.RepeatAllClimateData OrElse objClimate.RepeatRHAMinMaxData) Then blnRepeatTableData = True
                For intParameter = 0 To MaxPossibleParamIndex
                    CurrentParamRecord = objClimate.ReadVirtualRHAMinMaxTableRecord(intParameter, True, blnRepeatTableData)
                    T_ArrayList.Add(CurrentParamRecord.Time)
                    ' The column is chosen once per record: 0 means minimum and anything else
                    ' means maximum. The same test later picks MinRHOffset or MaxRHOffset, so the
                    ' column and its offset always match.
                    If intMinMax = 0 Then
                        RH_ArrayList.Add(CurrentParamRecord.MinRH)
                    Else
                        RH_ArrayList.Add(CurrentParamRecord.MaxRH)
                    End If
                Next

                ' The sort receives both lists and the range 0 to Count-1, so times and humidity
                ' values are reordered as pairs, increasing by time. No duplicate-time check
                ' follows here, unlike the Write_WindTableFile, Write_QNTableFile and
                ' Write_PETableFile writers.
                SYMENIA.SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForSingleArray(T_ArrayList, RH_ArrayList, 0, T_ArrayList.Count - 1)

                ' Process the Time Line
                strWriteLine1 = ""
                Param_File_Count = 0
                ' Times are written ten per line, each followed by a space, and the counter resets
                ' after every tenth value. For example, 23 times give lines of 10, 10 and 3
                ' values.
                For intParameter = 0 To T_ArrayList.Count - 1
                    Param_File_Count = Param_File_Count + 1
                    ' CStr formats numbers with the current culture, so the decimal separator
                    ' written to the file follows the machine's regional settings.
                    strWriteLine1 += CStr(T_ArrayList(intParameter)) & " "
                    If Param_File_Count = 10 Then 'We have enough time values - write out the line
                        sr.WriteLine(strWriteLine1)
                        strWriteLine1 = "" : Param_File_Count = 0 ' clear the string and the counter
                    End If
                Next
                ' Writes whatever remains after the last full line of ten. When the count is an
                ' exact multiple of ten this is an empty line: 20 times produce two full lines and
                ' then a blank one.
                sr.WriteLine(strWriteLine1)
                sr.WriteLine()
                ' The blank line, the word Data and another blank line separate the time block
                ' from the value block. The value block uses the same ten-per-line layout, so the
                ' Nth value sits in the same position as the Nth time.
                sr.WriteLine("Data") : sr.WriteLine()
                ' Now Process the data lines
                strWriteLine2 = ""
                Param_File_Count = 0
                For intParameter = 0 To RH_ArrayList.Count - 1
                    Param_File_Count = Param_File_Count + 1
                    ' With ApplyRHOffset on, the offset is added before the division by 100. For
                    ' example, a stored 65 with MinRHOffset 5 writes 0.7. With it off only the
                    ' division applies, so 65 writes 0.65.
                    If objClimate.ApplyRHOffset Then
                        If intMinMax = 0 Then
                            strWriteLine2 += CStr((CSng(RH_ArrayList(intParameter)) + objClimate.MinRHOffset) / 100) & " "
                        Else
                            strWriteLine2 += CStr((CSng(RH_ArrayList(intParameter)) + objClimate.MaxRHOffset) / 100) & " "
                        End If
                    Else
                        strWriteLine2 += CStr(CSng(RH_ArrayList(intParameter)) / 100) & " "
                    End If

                    ' Values are flushed ten per line, the same way as the time block, so both
                    ' blocks break at the same positions.
                    If Param_File_Count = 10 Then 'We have enough parameter values - write out the line
                        sr.WriteLine(strWriteLine2)
                        strWriteLine2 = "" : Param_File_Count = 0 ' clear the string and the counter
                    End If
                Next

                ' If there are any values left write them out
                sr.WriteLine(strWriteLine2)

                ' Returning from inside Try still runs Finally, which closes the writer and
                ' flushes the buffered text to disk.
                Return True

            Else
                ' Reached when the lookup fails or the dataset has no humidity records; no file is
                ' opened on this path.
                MessageBox.Show(GlobalSettings.Language.Translate("MissingRelativeHumidityDataForDataset{param1}", objClimate.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "RH"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

        Catch ex As Exception
            ' Any exception, including file access errors and conversion failures, is shown with
            ' its full text and turned into a False result, so callers only need to check the
            ' return value.
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "RH"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' Close runs on every exit after the writer was created, including the early returns
            ' and the Catch path, so the file handle is released and pending text is flushed.
            If sr IsNot Nothing Then
                ' Close the text file
                sr.Close()
            End If
        End Try

    End Function

#End Region

#Region " Write Wind Table File "

    ''' <summary>
    ''' Writes the wind-speed table for dataset lngCBCIndex to a file named from the model ID and
    ''' index. For example, model ID M1 and index 3 give M1_Wind_3.tbd. Unlike the detailed writers,
    ''' it uses typed Double lists and rejects tables with repeated times.
    ''' </summary>
    Public Shared Function Write_WindTableFile(ByVal svDataSource As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource, ByVal lngCBCIndex As Integer, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

        Dim strOutputFileName As String
        Dim writer As StreamWriter = Nothing
        Dim lngCBCIndexFound As Integer
        Dim Param_File_Count As Integer
        Dim objClimate As ClimateBC.Climate.CBC = Nothing
        Dim CurrentParamRecord As ClimateBC.Climate.Wind_DATA
        Dim strWriteLine1 As String, strWriteLine2 As String
        ' Typed lists hold times and speeds as Double, so the write loops need no per-item
        ' conversion.
        Dim T_List As New List(Of Double)
        Dim wind_List As New List(Of Double)

        Try
            strOutputFileName = String.Concat(svDataSource.ModelID, "_Wind_", CStr(lngCBCIndex), ".tbd")
            If Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngCBCIndex, lngCBCIndexFound, objClimate) AndAlso objClimate.WindDataList IsNot Nothing AndAlso objClimate.WindDataList.Count > 0 Then

                ' Fewer than two wind records stops the method before the output file is created.
                If objClimate.WindDataList.Count < 2 Then
                    MessageBox.Show(GlobalSettings.Language.Translate("WindSpeedDataMustHaveAtLeast2PointsForClimateDataset{param1}", objClimate.CBCName) & "!", GlobalSettings.Language.Translate("{param1} - {param2} - WriteWindSpeedTableFile", defaultMsgTitle, currentSection), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                ' Append is False, so the file for this model and dataset index is rewritten from
                ' scratch on each call.
                writer = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strOutputFileName), False)
                Dim MaxPossibleParamIndex As Integer, intParameter As Integer
                MaxPossibleParamIndex = objClimate.GetMaxVirtualWindIndex(True)
                ' The header count is the virtual maximum index plus one, matching the number of
                ' records the loop below reads.
                writer.WriteLine("t " & CStr(MaxPossibleParamIndex + 1))

                Dim blnRepeatTableData As Boolean = False
                ' Repeating is on when either the all-data switch or the wind-specific switch is
                ' set, and the flag is passed to every record read.
                If (objClimate.RepeatAllClimateData OrElse objClimate.RepeatWindData) Then blnRepeatTableData = True
                For intParameter = 0 To MaxPossibleParamIndex
                    CurrentParamRecord = objClimate.ReadVirtualWindTableRecord(intParameter, True, blnRepeatTableData)
                    T_List.Add(CurrentParamRecord.Time)
                    wind_List.Add(CurrentParamRecord.Wind)
                Next
                ' Times and speeds are passed together so the pairs are reordered, increasing by
                ' time, before the duplicate check looks at neighbouring times.
                SYMENIA.SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(T_List, wind_List, 0, T_List.Count - 1)
                ' Duplicate times are rejected after sorting. By this point the file has already
                ' been opened and its header written, so returning here leaves a file holding only
                ' the "t" line once Finally closes it.
                If SYMENIA.SYMENIAUtilities.Algorithms.DuplicatePresent(T_List) Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "Wind"), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Wind"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                ' Set up the initial values
                strWriteLine1 = ""
                Param_File_Count = 0
                ' The time block uses the same ten-per-line layout, with a trailing space after
                ' each value.
                For intParameter = 0 To T_List.Count - 1
                    Param_File_Count = Param_File_Count + 1
                    strWriteLine1 += CStr(T_List(intParameter)) & " "
                    If Param_File_Count = 10 Then 'We have enough time values - write out the line
                        writer.WriteLine(strWriteLine1)
                        strWriteLine1 = "" : Param_File_Count = 0 ' clear the string and the counter
                    End If
                Next
                ' Writes the last partial line of times, or an empty line when the count divides
                ' evenly by ten.
                writer.WriteLine(strWriteLine1)
                writer.WriteLine()
                writer.WriteLine("Data") : writer.WriteLine()

                ' Now Process the data lines
                strWriteLine2 = ""
                Param_File_Count = 0
                ' This loop runs over T_List.Count, which equals wind_List.Count because both
                ' lists received one entry per record.
                For intParameter = 0 To T_List.Count - 1
                    Param_File_Count = Param_File_Count + 1
                    ' With ApplyWindOffset on, each speed is scaled by WindScale1 as a percentage.
                    ' For example, 4 with WindScale1 150 writes 6. With it off, the speed is
                    ' written unchanged.
                    If objClimate.ApplyWindOffset Then
                        strWriteLine2 += CStr(wind_List(intParameter) * objClimate.WindScale1 / 100) & " "
                    Else
                        strWriteLine2 += CStr(wind_List(intParameter)) & " "
                    End If

                    If Param_File_Count = 10 Then 'We have enough parameter values - write out the line
                        writer.WriteLine(strWriteLine2)
                        strWriteLine2 = "" : Param_File_Count = 0 ' clear the string and the counter
                    End If
                Next

                ' If there are any values left write them out
                writer.WriteLine(strWriteLine2)

                ' Finally still runs after this return, closing and flushing the file.
                Return True

            Else
                ' Reached when the lookup fails or the dataset has no wind records; no file is
                ' opened on this path.
                MessageBox.Show(GlobalSettings.Language.Translate("MissingWindSpeedDataForDataset{param1}", objClimate.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Wind"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

        Catch ex As Exception
            ' Exceptions become a message box and a False result.
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Wind"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' The writer is closed on every path once created, including the duplicate-time
            ' return.
            If writer IsNot Nothing Then
                ' Close the text file
                writer.Close()
            End If
        End Try

    End Function

#End Region

#Region " Write Wind MinMax Table File "

    ''' <summary>
    ''' Writes the minimum (intMinMax 0) or maximum (any other value) wind-speed column for dataset
    ''' lngCBCIndex to the caller-named file, using the same layout as the humidity writer. The two
    ''' columns use separate scale factors: WindScale1 for the minimum and WindScale2 for the
    ''' maximum.
    ''' </summary>
    Public Shared Function Write_WindDetailedTableFile(ByVal svDataSource As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource, ByVal lngCBCIndex As Integer, ByVal strFileName As String, ByVal intMinMax As Integer, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

        Dim sr As StreamWriter = Nothing
        Dim lngCBCIndexFound As Integer
        Dim Param_File_Count As Integer
        Dim objClimate As ClimateBC.Climate.CBC = Nothing
        Dim CurrentParamRecord As Climate.Wind_MINMAX_DATA
        Dim strWriteLine1 As String, strWriteLine2 As String
        Dim T_ArrayList As New ArrayList()
        Dim Wind_ArrayList As New ArrayList()

        Try

            ' Only WindMinMaxDataList is checked here; WindDataList used by Write_WindTableFile
            ' plays no part.
            If Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngCBCIndex, lngCBCIndexFound, objClimate) AndAlso objClimate.WindMinMaxDataList IsNot Nothing AndAlso objClimate.WindMinMaxDataList.Count > 0 Then

                ' With a single min/max record the method stops before any file is created.
                If objClimate.WindMinMaxDataList.Count < 2 Then
                    MessageBox.Show(GlobalSettings.Language.Translate("WindSpeedDataMustHaveAtLeast2PointsForClimateDataset{param1}", objClimate.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Wind Speed"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                ' Append is False, so the caller-named file is overwritten.
                sr = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
                Dim MaxPossibleParamIndex As Integer, intParameter As Integer
                MaxPossibleParamIndex = objClimate.GetMaxVirtualWindMinMaxIndex(True)
                ' Header count is GetMaxVirtualWindMinMaxIndex plus one, the number of records
                ' read below.
                sr.WriteLine("t " & CStr(MaxPossibleParamIndex + 1))

                ' Set up the initial values
                strWriteLine1 = ""
                Param_File_Count = 0

                Dim blnRepeatTableData As Boolean = False
                ' The repeat flag combines the all-data switch with the wind min/max switch.
                If (objClimate.RepeatAllClimateData OrElse objClimate.RepeatWindMinMaxData) Then blnRepeatTableData = True
                For intParameter = 0 To MaxPossibleParamIndex
                    CurrentParamRecord = objClimate.ReadVirtualWindMinMaxTableRecord(intParameter, True, blnRepeatTableData)
                    T_ArrayList.Add(CurrentParamRecord.Time)
                    ' Column choice: 0 takes MinWind, any other value takes MaxWind; the scale
                    ' choice below follows the same test.
                    If intMinMax = 0 Then
                        Wind_ArrayList.Add(CurrentParamRecord.MinWind)
                    Else
                        Wind_ArrayList.Add(CurrentParamRecord.MaxWind)
                    End If
                Next

                ' Times and chosen speeds are sorted as pairs by increasing time. Repeated times
                ' are not checked in this writer.
                SYMENIA.SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForSingleArray(T_ArrayList, Wind_ArrayList, 0, T_ArrayList.Count - 1)

                ' Process the Time Line
                strWriteLine1 = ""
                Param_File_Count = 0
                ' The time block is flushed every ten values, e.g. 12 times give lines of 10 and
                ' 2.
                For intParameter = 0 To T_ArrayList.Count - 1
                    Param_File_Count = Param_File_Count + 1
                    strWriteLine1 += CStr(T_ArrayList(intParameter)) & " "
                    If Param_File_Count = 10 Then 'We have enough time values - write out the line
                        sr.WriteLine(strWriteLine1)
                        strWriteLine1 = "" : Param_File_Count = 0 ' clear the string and the counter
                    End If
                Next
                ' This writes the leftover times, or an empty line when the count is a multiple of
                ' ten.
                sr.WriteLine(strWriteLine1)
                sr.WriteLine()
                sr.WriteLine("Data") : sr.WriteLine()
                ' Now Process the data lines
                strWriteLine2 = ""
                Param_File_Count = 0
                For intParameter = 0 To Wind_ArrayList.Count - 1
                    Param_File_Count = Param_File_Count + 1
                    ' With ApplyWindOffset on, the speed is multiplied by the scale and divided by
                    ' 100. For example, a minimum of 2 with WindScale1 80 writes 1.6. CSng
                    ' converts the boxed ArrayList entry first.
                    If objClimate.ApplyWindOffset Then
                        If intMinMax = 0 Then
                            strWriteLine2 += CStr(CSng(Wind_ArrayList(intParameter)) * objClimate.WindScale1 / 100) & " "
                        Else
                            strWriteLine2 += CStr(CSng(Wind_ArrayList(intParameter)) * objClimate.WindScale2 / 100) & " "
                        End If
                    Else
                        ' Without scaling, the speed is still converted to Single before
                        ' formatting.
                        strWriteLine2 += CStr(CSng(Wind_ArrayList(intParameter))) & " "
                    End If

                    If Param_File_Count = 10 Then 'We have enough parameter values - write out the line
                        sr.WriteLine(strWriteLine2)
                        strWriteLine2 = "" : Param_File_Count = 0 ' clear the string and the counter
                    End If
                Next

                ' If there are any values left write them out
                sr.WriteLine(strWriteLine2)

                ' Finally closes the writer after this return.
                Return True

            Else
                ' Reached when the lookup fails or WindMinMaxDataList is absent or empty; no file
                ' is opened.
                MessageBox.Show(GlobalSettings.Language.Translate("MissingWindSpeedDataForDataset{param1}", objClimate.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Wind Speed"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

        Catch ex As Exception
            ' Exceptions are shown in full and reported as False.
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Wind Speed"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            If sr IsNot Nothing Then
                ' Close the text file
                sr.Close()
            End If
        End Try

    End Function

#End Region

#Region " Write QN Table File "

    ''' <summary>
    ''' Writes the net-radiation (Qn) table for dataset lngCBCIndex to ModelID_QN_index.tbd, e.g.
    ''' M1_QN_3.tbd. It follows the same steps as Write_WindTableFile, including the duplicate-time
    ''' rejection.
    ''' </summary>
    Public Shared Function Write_QNTableFile(ByVal svDataSource As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource, ByVal lngCBCIndex As Integer, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

        Dim strOutputFileName As String
        Dim writer As StreamWriter = Nothing
        Dim lngCBCIndexFound As Integer
        Dim Param_File_Count As Integer
        Dim objClimate As ClimateBC.Climate.CBC = Nothing
        Dim CurrentParamRecord As ClimateBC.Climate.QN_DATA
        Dim strWriteLine1 As String, strWriteLine2 As String
        Dim T_List As New List(Of Double)
        Dim QN_List As New List(Of Double)

        Try
            strOutputFileName = String.Concat(svDataSource.ModelID, "_QN_", CStr(lngCBCIndex), ".tbd")
            If Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngCBCIndex, lngCBCIndexFound, objClimate) AndAlso objClimate.QNDataList IsNot Nothing AndAlso objClimate.QNDataList.Count > 0 Then

                ' At least two radiation records are required; the method stops here before
                ' creating the file.
                If objClimate.QNDataList.Count < 2 Then
                    MessageBox.Show(GlobalSettings.Language.Translate("RadiationDataMustHaveAtLeast2PointsForClimateDataset{param1}", objClimate.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Qn"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                ' Append is False, so each call rewrites the Qn file for this model and dataset
                ' index.
                writer = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strOutputFileName), False)
                Dim MaxPossibleParamIndex As Integer, intParameter As Integer
                MaxPossibleParamIndex = objClimate.GetMaxVirtualQNIndex(True)
                ' Header count is GetMaxVirtualQNIndex plus one, matching the loop's record count.
                writer.WriteLine("t " & CStr(MaxPossibleParamIndex + 1))

                Dim blnRepeatTableData As Boolean = False
                ' The repeat flag combines the all-data switch with the Qn-specific switch.
                If (objClimate.RepeatAllClimateData OrElse objClimate.RepeatQNData) Then blnRepeatTableData = True
                For intParameter = 0 To MaxPossibleParamIndex
                    CurrentParamRecord = objClimate.ReadVirtualQNTableRecord(intParameter, True, blnRepeatTableData)
                    T_List.Add(CurrentParamRecord.Time)
                    QN_List.Add(CurrentParamRecord.Radiation)
                Next
                ' Times and radiation values are sorted as pairs by increasing time before the
                ' duplicate check.
                SYMENIA.SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(T_List, QN_List, 0, T_List.Count - 1)
                ' On duplicate times the method returns after the header was written, so the file
                ' is left with only the "t" line.
                If SYMENIA.SYMENIAUtilities.Algorithms.DuplicatePresent(T_List) Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "Qn"), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Qn"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                ' Set up the initial values
                strWriteLine1 = ""
                Param_File_Count = 0
                ' The time block is written ten values per line.
                For intParameter = 0 To T_List.Count - 1
                    Param_File_Count = Param_File_Count + 1
                    strWriteLine1 += CStr(T_List(intParameter)) & " "
                    If Param_File_Count = 10 Then 'We have enough time values - write out the line
                        writer.WriteLine(strWriteLine1)
                        strWriteLine1 = "" : Param_File_Count = 0 ' clear the string and the counter
                    End If
                Next
                ' This writes the leftover times, or an empty line when the count divides evenly
                ' by ten.
                writer.WriteLine(strWriteLine1)
                writer.WriteLine()
                writer.WriteLine("Data") : writer.WriteLine()

                ' Now Process the data lines
                strWriteLine2 = ""
                Param_File_Count = 0
                For intParameter = 0 To T_List.Count - 1
                    Param_File_Count = Param_File_Count + 1
                    ' With ApplyQNOffset on, each value is scaled by QNScale1 as a percentage. For
                    ' example, 500 with QNScale1 90 writes 450. With it off, the value is written
                    ' unchanged.
                    If objClimate.ApplyQNOffset Then
                        strWriteLine2 += CStr(QN_List(intParameter) * objClimate.QNScale1 / 100) & " "
                    Else
                        strWriteLine2 += CStr(QN_List(intParameter)) & " "
                    End If

                    If Param_File_Count = 10 Then 'We have enough parameter values - write out the line
                        writer.WriteLine(strWriteLine2)
                        strWriteLine2 = "" : Param_File_Count = 0 ' clear the string and the counter
                    End If
                Next

                ' If there are any values left write them out
                writer.WriteLine(strWriteLine2)

                ' Finally closes and flushes the file after this return.
                Return True

            Else
                ' Reached when the lookup fails or QNDataList is absent or empty; no file is
                ' opened.
                MessageBox.Show(GlobalSettings.Language.Translate("MissingNetRadiationDataForDataset{param1}", objClimate.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Qn"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

        Catch ex As Exception
            ' Exceptions are reported in a message box and returned as False.
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Qn"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            If writer IsNot Nothing Then
                ' Close the text file
                writer.Close()
            End If
        End Try

    End Function

#End Region

#Region " Write QN MinMax Table File "

    ''' <summary>
    ''' Writes the minimum (intMinMax 0) or maximum (any other value) radiation column for dataset
    ''' lngCBCIndex to the caller-named file. The minimum is scaled by QNScale1 and the maximum by
    ''' QNScale2 when ApplyQNOffset is on.
    ''' </summary>
    Public Shared Function Write_QNDetailedTableFile(ByVal svDataSource As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource, ByVal lngCBCIndex As Integer, ByVal strFileName As String, ByVal intMinMax As Integer, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

        Dim sr As StreamWriter = Nothing
        Dim lngCBCIndexFound As Integer
        Dim Param_File_Count As Integer
        Dim objClimate As ClimateBC.Climate.CBC = Nothing
        Dim CurrentParamRecord As Climate.QN_MINMAX_DATA
        Dim strWriteLine1 As String, strWriteLine2 As String
        Dim T_ArrayList As New ArrayList()
        Dim QN_ArrayList As New ArrayList()

        Try

            ' The source list is QNDetailedDataList; QNDataList used by Write_QNTableFile is not
            ' consulted.
            If Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngCBCIndex, lngCBCIndexFound, objClimate) AndAlso objClimate.QNDetailedDataList IsNot Nothing AndAlso objClimate.QNDetailedDataList.Count > 0 Then

                ' With one detailed record the method stops before any file is created.
                If objClimate.QNDetailedDataList.Count < 2 Then
                    MessageBox.Show(GlobalSettings.Language.Translate("RadiationDataMustHaveAtLeast2PointsForClimateDataset{param1}", objClimate.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Qn"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                sr = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
                Dim MaxPossibleParamIndex As Integer, intParameter As Integer
                MaxPossibleParamIndex = objClimate.GetMaxVirtualQNDetailedIndex(True)
                ' Header count is GetMaxVirtualQNDetailedIndex plus one.
                sr.WriteLine("t " & CStr(MaxPossibleParamIndex + 1))

                ' Set up the initial values
                strWriteLine1 = ""
                Param_File_Count = 0

                Dim blnRepeatTableData As Boolean = False
                ' The repeat flag combines the all-data switch with the detailed-Qn switch.
                If (objClimate.RepeatAllClimateData OrElse objClimate.RepeatQNDetailedData) Then blnRepeatTableData = True
                For intParameter = 0 To MaxPossibleParamIndex
                    CurrentParamRecord = objClimate.ReadVirtualQNDetailedTableRecord(intParameter, True, blnRepeatTableData)
                    T_ArrayList.Add(CurrentParamRecord.Time)
                    ' 0 selects MinRadiation, any other value MaxRadiation, and the same test
                    ' picks the scale factor later.
                    If intMinMax = 0 Then
                        QN_ArrayList.Add(CurrentParamRecord.MinRadiation)
                    Else
                        QN_ArrayList.Add(CurrentParamRecord.MaxRadiation)
                    End If
                Next

                ' Times and chosen values are sorted as pairs by increasing time, with no
                ' duplicate check afterwards.
                SYMENIA.SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForSingleArray(T_ArrayList, QN_ArrayList, 0, T_ArrayList.Count - 1)

                ' Process the Time Line
                strWriteLine1 = ""
                Param_File_Count = 0
                For intParameter = 0 To T_ArrayList.Count - 1
                    Param_File_Count = Param_File_Count + 1
                    strWriteLine1 += CStr(T_ArrayList(intParameter)) & " "
                    If Param_File_Count = 10 Then 'We have enough time values - write out the line
                        sr.WriteLine(strWriteLine1)
                        strWriteLine1 = "" : Param_File_Count = 0 ' clear the string and the counter
                    End If
                Next
                ' This writes the leftover times, or an empty line when the count is a multiple of
                ' ten.
                sr.WriteLine(strWriteLine1)
                sr.WriteLine()
                sr.WriteLine("Data") : sr.WriteLine()
                ' Now Process the data lines
                strWriteLine2 = ""
                Param_File_Count = 0
                For intParameter = 0 To QN_ArrayList.Count - 1
                    Param_File_Count = Param_File_Count + 1
                    ' With ApplyQNOffset on, the value is multiplied by the scale and divided by
                    ' 100. For example, a maximum of 200 with QNScale2 110 writes 220.
                    If objClimate.ApplyQNOffset Then
                        If intMinMax = 0 Then
                            strWriteLine2 += CStr(CSng(QN_ArrayList(intParameter)) * objClimate.QNScale1 / 100) & " "
                        Else
                            strWriteLine2 += CStr(CSng(QN_ArrayList(intParameter)) * objClimate.QNScale2 / 100) & " "
                        End If
                    Else
                        strWriteLine2 += CStr(CSng(QN_ArrayList(intParameter))) & " "
                    End If

                    If Param_File_Count = 10 Then 'We have enough parameter values - write out the line
                        sr.WriteLine(strWriteLine2)
                        strWriteLine2 = "" : Param_File_Count = 0 ' clear the string and the counter
                    End If
                Next

                ' If there are any values left write them out
                sr.WriteLine(strWriteLine2)

                ' Finally closes the writer after this return.
                Return True

            Else
                ' Reached when the lookup fails or QNDetailedDataList is absent or empty; no file
                ' is opened.
                MessageBox.Show(GlobalSettings.Language.Translate("MissingNetRadiationDataForDataset{param1}", objClimate.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Qn"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Qn"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            If sr IsNot Nothing Then
                ' Close the text file
                sr.Close()
            End If
        End Try

    End Function

#End Region

#Region " Write PE Table Files "

    ''' <summary>
    ''' Writes the potential-evaporation table for dataset lngCBCIndex to ModelID_PE_index.tbd, e.g.
    ''' M1_PE_3.tbd. Its times and values come from ReadPotentialEvapData rather than a
    ''' virtual-index loop. The shift comes from the caller: dblPEOffset is added to each value only
    ''' when blnOffset is True.
    ''' </summary>
    Public Shared Function Write_PETableFile(ByVal svDataSource As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource, ByVal lngCBCIndex As Integer,
                                             ByVal blnOffset As Boolean, ByVal dblPEOffset As Double,
                                             ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

        Dim strOutputFileName As String
        Dim strWriteLine1 As String, strWriteLine2 As String
        Dim lngCBCIndexFound As Integer
        Dim Param_File_Count As Integer
        Dim objClimate As ClimateBC.Climate.CBC = Nothing
        Dim writer As StreamWriter = Nothing
        ' ReadPotentialEvapData fills untyped ArrayLists. These are converted to Double lists so
        ' the same sort and duplicate check as the wind and Qn writers can be applied.
        Dim T_List As New ArrayList
        Dim Value_List As New ArrayList
        Dim T_List2 As New List(Of Double)
        Dim Value_List2 As New List(Of Double)

        Try
            strOutputFileName = String.Concat(svDataSource.ModelID, "_PE_", CStr(lngCBCIndex), ".tbd")
            ' An unknown dataset index returns False here without any message, unlike the other
            ' writers.
            If Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngCBCIndex, lngCBCIndexFound, objClimate) Then
                ' A False result from the reader is reported with the at-least-two-points message;
                ' this method performs no count check of its own.
                If objClimate.ReadPotentialEvapData(T_List, Value_List) Then
                    T_List2 = SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertArraylistToListD(T_List)
                    Value_List2 = SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertArraylistToListD(Value_List)
                    writer = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strOutputFileName), False)
                    ' Unlike the other writers, the header count is the number of records read,
                    ' not a virtual maximum index plus one.
                    writer.WriteLine("t " & CStr(T_List2.Count))

                    SYMENIA.SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(T_List2, Value_List2, 0, T_List2.Count - 1)
                    ' Duplicate times are rejected after sorting. The header is already written at
                    ' this point, so the file keeps only the "t" line.
                    If SYMENIA.SYMENIAUtilities.Algorithms.DuplicatePresent(T_List2) Then
                        MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "PE"), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "PE"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If

                    ' Set up the initial values
                    strWriteLine1 = ""
                    Param_File_Count = 0
                    ' The time block is written ten values per line, e.g. 7 times give a single
                    ' line of 7.
                    For intParameter As Integer = 0 To T_List2.Count - 1
                        Param_File_Count = Param_File_Count + 1
                        strWriteLine1 += CStr(T_List2(intParameter)) & " "
                        If Param_File_Count = 10 Then 'We have enough time values - write out the line
                            writer.WriteLine(strWriteLine1)
                            strWriteLine1 = "" : Param_File_Count = 0 ' clear the string and the counter
                        End If
                    Next

                    ' This writes the leftover times, or an empty line when the count divides
                    ' evenly by ten.
                    writer.WriteLine(strWriteLine1)
                    writer.WriteLine()
                    writer.WriteLine("Data")
                    writer.WriteLine()

                    ' Now Process the data lines
                    strWriteLine2 = ""
                    Param_File_Count = 0
                    For intParameter As Integer = 0 To T_List2.Count - 1
                        Param_File_Count = Param_File_Count + 1
                        ' The offset is added rather than used as a scale. For example, 3.2 with
                        ' dblPEOffset -0.5 writes 2.7. When blnOffset is False, dblPEOffset is
                        ' ignored.
                        If blnOffset Then
                            strWriteLine2 += CStr(Value_List2(intParameter) + dblPEOffset) & " "
                        Else
                            strWriteLine2 += CStr(Value_List2(intParameter)) & " "
                        End If

                        If Param_File_Count = 10 Then 'We have enough parameter values - write out the line
                            writer.WriteLine(strWriteLine2)
                            strWriteLine2 = "" : Param_File_Count = 0 ' clear the string and the counter
                        End If
                    Next

                    ' If there are any values left write them out
                    writer.WriteLine(strWriteLine2)

                    ' Finally closes and flushes the file after this return.
                    Return True
                Else
                    MessageBox.Show(GlobalSettings.Language.Translate("PotentialEvaporationDataMustHaveAtLeast2PointsForClimateDataset{param1}", objClimate.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "PE"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
            Else 'If CBC not found
                Return False
            End If
        Catch ex As Exception
            ' Any exception is shown in full and reported as False.
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "PE"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' Close the text file
            If writer Is Nothing = False Then writer.Close()
        End Try

    End Function

#End Region

End Class
End Namespace
