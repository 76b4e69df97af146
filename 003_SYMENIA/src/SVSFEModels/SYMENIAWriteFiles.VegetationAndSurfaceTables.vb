' Writes the text table files that describe one climate dataset's vegetation inputs, one gridded
' surface, and one Skempton A function, each to a path from Get_PDEInputFileWritePath. The five
' climate methods look up the item with Climate.GetOneCBC and need at least two stored points.
' They gather paired key and value lists, sort the pairs by key, and reject repeated keys. They
' then write a count header, the keys ten per line, a "Data" marker between blank lines, and the
' values in the same layout. The methods share no state and can be called in any order. Each one
' catches its own exceptions, shows them, returns False, and closes its writer in Finally.
Imports System.IO
Imports SYMENIA.DirectSolver.LinearEQTDEF
Imports SYMENIA.DirectSolver.GeneralDEF
Imports SYMENIA.DirectSolver.SlopeDEF
Imports SYMENIA.SVSFEModels.SVSolid
Imports SYMENIA.SVSFEModels.Project_Setting
Imports SYMENIA.SVSFEModels.ClimateBC
Imports SYMENIA.SVSFEModels.WaterBC
Imports SYMENIA.SVSFEModels.GeoMat
Imports SYMENIA.SVSFEModels.BoreProfile

Namespace SVSFEModels
Partial Public Class SYMENIAWriteFiles
    ''' <summary>
    ''' Writes the leaf area index table for the climate item at lngCBCIndex to
    ''' ModelID_LAI_&lt;index&gt;.tbd. Records come from the virtual reader, so repeating data can
    ''' give more records than the stored list holds. Returns True only after both the time rows and
    ''' the value rows are written. Returns False when the item is not found, has fewer than two
    ''' stored points, has a repeated time, or throws.
    ''' </summary>
    Public Shared Function Write_LAITableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal lngCBCIndex As Integer, _
                                              ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean
        ' Stays Nothing until the point count check passes, so Finally closes a writer only when a
        ' file was really opened.
        Dim aStreamWriter As StreamWriter = Nothing
        Dim aCBC As Climate.CBC = Nothing
        Dim aLAIData As Climate.EBC_LAI_DATA
        Dim lngCntr As Integer
        Dim lngFldCntr As Integer
        Dim lngMaxT As Integer
        Dim lngCBCCntr As Integer
        Dim strTimeList As String
        Dim strLAIList As String
        Dim strFileName As String
        ' timeList and lais are parallel lists: entry i of each comes from the same record, and
        ' the paired sort below keeps it that way.
        Dim timeList As New List(Of Double)
        Dim lais As New List(Of Double)
        Try
            '  Open the LAI file for writing
            strFileName = svDataSource.ModelID + "_LAI_" + CStr(lngCBCIndex) + ".tbd"
            '      Get the CBC Item
            If (Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngCBCIndex, lngCBCCntr, aCBC) = True) Then
                ' The check is on the stored list, not the virtual count, so two stored points are
                ' needed even when repetition would produce more records.
                If (aCBC.EBCLAIDataList.Count > 1) Then
                    ' False as the second argument opens the file for overwrite, so an older file
                    ' of the same name is replaced rather than appended to.
                    aStreamWriter = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
                    'Write the time values on one line
                    lngMaxT = aCBC.GetMaxVirtualEBCLAIIndex(True)
                    ' The header is written before any record is read or checked, so if the
                    ' duplicate check later fails, the closed file holds only this line. Example:
                    ' lngMaxT = 11 gives "t 12", matching the twelve reads of indices 0 to 11.
                    aStreamWriter.WriteLine("t " + CStr(lngMaxT + 1))
                    Dim repeatEBCLAIData As Boolean = False
                    ' Either the global repeat flag or the LAI-only flag switches on repetition;
                    ' the result is passed to the reader as its third argument.
                    If (aCBC.RepeatAllClimateData = True Or aCBC.RepeatEBCLAIData = True) Then
                        repeatEBCLAIData = True
                    End If
                    '          Cycle through each LAI item for the climate item
                    For lngCntr = 0 To lngMaxT
                        ' The second argument True is the same value given to
                        ' GetMaxVirtualEBCLAIIndex above, so the reads use the same mode as the
                        ' index that sized the header.
                        aLAIData = aCBC.ReadVirtualEBCLAITableRecord(lngCntr, True, repeatEBCLAIData)
                        timeList.Add(aLAIData.Time)
                        ' CDbl widens the stored LAI so both lists hold Double for the shared sort
                        ' routine.
                        lais.Add(CDbl(aLAIData.LAI))
                    Next lngCntr


                    ' Sorts timeList ascending and moves each LAI value with its time. Example:
                    ' times 30, 10, 20 with LAI 3, 1, 2 become 10, 20, 30 and 1, 2, 3.
                    Call SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(timeList, lais, 0, timeList.Count - 1)

                    ' Runs on the sorted times. A repeated time rejects the whole table with a
                    ' warning icon, not an error icon.
                    If SYMENIAUtilities.Algorithms.DuplicatePresent(timeList) Then
                        MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "LAI", Nothing, Nothing, Nothing, Nothing),
                                        defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "LAI", Nothing, Nothing, Nothing, Nothing) _
                                        , MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' Return inside Try still runs Finally, so the writer opened above is
                        ' closed.
                        Return False
                    End If

                    ' Row layout: lngFldCntr counts fields on the current line, and at ten the
                    ' line is written and both are reset. Example: 23 times give lines of 10, 10
                    ' and 3 values. With exactly 20, the WriteLine after the loop writes an empty
                    ' line.
                    strTimeList = ""

                    lngFldCntr = 0
                    For t = 0 To timeList.Count - 1

                        lngFldCntr = lngFldCntr + 1
                        ' Every value is followed by one space, so each written line ends with a
                        ' trailing space.
                        strTimeList = strTimeList & CStr(timeList(t)) & " "
                        '              Check the field position
                        If (lngFldCntr = 10) Then
                            aStreamWriter.WriteLine(strTimeList)
                            strTimeList = ""
                            lngFldCntr = 0
                        End If
                    Next t
                    '      Print the remaining fields to the file
                    aStreamWriter.WriteLine(strTimeList)

                    ' The value rows use the same ten-per-line layout, so the nth LAI sits in the
                    ' same position as the nth time.
                    aStreamWriter.WriteLine()
                    aStreamWriter.WriteLine("Data")
                    aStreamWriter.WriteLine()
                    strLAIList = ""

                    lngFldCntr = 0
                    ' Goes over the sorted list, so each value is written in the order of its
                    ' time, not the stored order.
                    For t = 0 To timeList.Count - 1

                        lngFldCntr = lngFldCntr + 1
                        strLAIList = strLAIList & lais(t) & " "
                        '              Check the field position
                        If (lngFldCntr = 10) Then
                            aStreamWriter.WriteLine(strLAIList)
                            strLAIList = ""
                            lngFldCntr = 0
                        End If
                    Next t
                    '      Print the remaining fields to the file
                    aStreamWriter.WriteLine(strLAIList)

                    ' Assigning to the function name sets the result without leaving the method;
                    ' Finally then closes the file.
                    Write_LAITableFile = True
                Else
                    '          Show error message that data for this Climate BC should be at
                    '          least 2 points
                    MessageBox.Show(GlobalSettings.Language.Translate("LeafAreaIndexDataMustHaveAtLeast2PointsForClimateDataset{param1}", aCBC.CBCName, Nothing, Nothing, Nothing, Nothing) + "!", _
                                    defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "LAI", Nothing, Nothing, Nothing, Nothing) _
                                    , MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' The message names the climate item by its CBCName. The writer was never
                    ' opened on this path.
                    Write_LAITableFile = False
                End If
            Else
                ' When GetOneCBC finds no item, no message is shown here; the caller gets only
                ' False.
                Write_LAITableFile = False
            End If
        Catch ex As Exception

            ' Any exception from the path lookup, the reader or the writes is shown in full, and
            ' False is returned.
            MessageBox.Show(ex.ToString, defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "LAI", Nothing, Nothing, Nothing, Nothing) _
                                    , MessageBoxButtons.OK, MessageBoxIcon.Error)
            Write_LAITableFile = False
        Finally

            ' Close flushes the buffered text to disk; any lines still buffered would be lost
            ' without it.
            If (Not (aStreamWriter Is Nothing)) Then
                aStreamWriter.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same layout as the LAI table, but it reads EBCDeadLAIDataList as stored, with no virtual
    ''' index and no repeat flags. The header count is therefore the list count, not a maximum index
    ''' plus one. Output goes to ModelID_DeadLAI_&lt;index&gt;.tbd.
    ''' </summary>
    Public Shared Function Write_DeadLAITableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal lngcbcindex As Integer, _
                                                  ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean
        Dim aStreamWriter As StreamWriter = Nothing
        Dim aCBC As Climate.CBC = Nothing
        Dim aLAIData As Climate.EBC_LAI_DATA
        Dim lngCntr As Integer
        Dim lngFldCntr As Integer
        Dim lngMaxT As Integer
        Dim lngCBCCntr As Integer
        Dim strTimeList As String
        Dim strLAIList As String
        Dim strFileName As String
        Dim timeList As New List(Of Double)
        Dim lais As New List(Of Double)
        Try
            '  Open the LAI file for writing
            strFileName = svDataSource.ModelID + "_DeadLAI_" + CStr(lngcbcindex) + ".tbd"
            '      Get the CBC Item
            If (Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngcbcindex, lngCBCCntr, aCBC) = True) Then
                If (aCBC.EBCDeadLAIDataList.Count > 1) Then
                    ' Opened for overwrite only after the two-point check passes.
                    aStreamWriter = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
                    'Write the time values on one line
                    lngMaxT = aCBC.EBCDeadLAIDataList.Count
                    ' Example: five stored points give "t 5", and indices 0 to 4 are read below.
                    aStreamWriter.WriteLine("t " + CStr(lngMaxT))
                    '          Cycle through each LAI item for the climate item
                    For lngCntr = 0 To aCBC.EBCDeadLAIDataList.Count - 1
                        ' Each stored record is taken as is; no repetition is applied.
                        aLAIData = aCBC.EBCDeadLAIDataList(lngCntr)
                        timeList.Add(aLAIData.Time)
                        lais.Add(CDbl(aLAIData.LAI))
                    Next lngCntr


                    ' Pairs are sorted by time, so the stored order of the dead LAI list does not
                    ' matter.
                    Call SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(timeList, lais, 0, timeList.Count - 1)

                    ' A repeated time rejects the table, as in the LAI writer.
                    If SYMENIAUtilities.Algorithms.DuplicatePresent(timeList) Then
                        MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "DEAD LAI", Nothing, Nothing, Nothing, Nothing),
                                        defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "DEAD LAI", Nothing, Nothing, Nothing, Nothing) _
                                        , MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If

                    strTimeList = ""

                    lngFldCntr = 0
                    For t = 0 To timeList.Count - 1

                        lngFldCntr = lngFldCntr + 1
                        strTimeList = strTimeList & CStr(timeList(t)) & " "
                        '              Check the field position
                        If (lngFldCntr = 10) Then
                            aStreamWriter.WriteLine(strTimeList)
                            strTimeList = ""
                            lngFldCntr = 0
                        End If
                    Next t
                    '      Print the remaining fields to the file
                    aStreamWriter.WriteLine(strTimeList)

                    aStreamWriter.WriteLine()
                    aStreamWriter.WriteLine("Data")
                    aStreamWriter.WriteLine()
                    strLAIList = ""

                    lngFldCntr = 0
                    For t = 0 To timeList.Count - 1

                        lngFldCntr = lngFldCntr + 1
                        strLAIList = strLAIList & lais(t) & " "
                        '              Check the field position
                        If (lngFldCntr = 10) Then
                            aStreamWriter.WriteLine(strLAIList)
                            strLAIList = ""
                            lngFldCntr = 0
                        End If
                    Next t
                    '      Print the remaining fields to the file
                    aStreamWriter.WriteLine(strLAIList)

                    ' True only after both rows are written.
                    Write_DeadLAITableFile = True
                Else
                    '          Show error message that data for this Climate BC should be at
                    '          least 2 points
                    MessageBox.Show(GlobalSettings.Language.Translate("DeadLeafAreaIndexDataMustHaveAtLeast2PointsForClimateDataset{param1}", aCBC.CBCName, Nothing, Nothing, Nothing, Nothing) + "!", GlobalSettings.Language.Translate("{param1}-{param2}-Write_LAITableFile", defaultMsgTitle, currentSection, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' The title here is built by Translate from a key with defaultMsgTitle and
                    ' currentSection as parameters, not by joining strings as the other writers
                    ' do.
                    Write_DeadLAITableFile = False
                End If
            Else
                ' No message when the climate item is not found.
                Write_DeadLAITableFile = False
            End If
        Catch ex As Exception
            ' Uses the same translated title form as the two-point message above.
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("{param1}-{param2}-Write_LAITableFile", defaultMsgTitle, currentSection, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Write_DeadLAITableFile = False
        Finally

            If (Not (aStreamWriter Is Nothing)) Then
                aStreamWriter.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Writes the plant limiting factor table, keyed by the base-10 log of suction, for one climate
    ''' item from its stored list. blnInitial chooses both the file name ("_PLF0_" or "_PLF_") and
    ''' the header keyword ("logsuc0" or "logsuc"). Two calls with different flags therefore write
    ''' two separate files from the same data.
    ''' </summary>
    Public Shared Function Write_PLFTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal lngcbcindex As Integer, _
                                              ByVal blnInitial As Boolean, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean
        Dim aStreamWriter As StreamWriter = Nothing
        Dim aCBC As Climate.CBC = Nothing
        Dim aPLFData As Climate.EBC_PLF_DATA
        Dim lngCntr As Integer
        Dim lngFldCntr As Integer
        Dim lngCBCCntr As Integer
        Dim strTimeList As String
        Dim strPLFList As String
        Dim strFileName As String
        Dim timeList As New List(Of Double)
        ' plfs is parallel to timeList, which here holds log suction, not time.
        Dim plfs As New List(Of Double)

        Try
            '  Open the PLF file for writing
            If (blnInitial = True) Then
                strFileName = svDataSource.ModelID + "_PLF0_" + CStr(lngcbcindex) + ".tbd"
            Else
                strFileName = svDataSource.ModelID + "_PLF_" + CStr(lngcbcindex) + ".tbd"
            End If

            '      Get the CBC Item
            If (Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngcbcindex, lngCBCCntr, aCBC) = True) Then
                'Write the time values on one line
                If (aCBC.EBCPLFDataList.Count > 1) Then
                    ' Opened for overwrite once the list holds at least two points.
                    aStreamWriter = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
                    ' The keyword is followed by two spaces and the stored count; every stored
                    ' item is written, so the count matches the rows.
                    If (blnInitial = True) Then
                        aStreamWriter.WriteLine("logsuc0  " + CStr(aCBC.EBCPLFDataList.Count))
                    Else
                        aStreamWriter.WriteLine("logsuc  " + CStr(aCBC.EBCPLFDataList.Count))
                    End If
                    '          Cycle through each PLF item for the climate item
                    For lngCntr = 0 To aCBC.EBCPLFDataList.Count - 1
                        aPLFData = aCBC.EBCPLFDataList.Item(lngCntr)
                        ' Example: suction 100 gives 2 and 1000 gives 3. Math.Log10 returns
                        ' negative infinity for zero and NaN for a negative value.
                        timeList.Add(Math.Log10(aPLFData.Suction))
                        ' CDbl widens the stored PLF for the Double sort routine.
                        plfs.Add(CDbl(aPLFData.PLF))
                    Next lngCntr

                    ' For positive suctions, log10 keeps the same order as suction, so this sort
                    ' orders rows by increasing suction.
                    Call SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(timeList, plfs, 0, timeList.Count - 1)

                    ' The check works on log values, so two suctions that give the same log count
                    ' as duplicates.
                    If SYMENIAUtilities.Algorithms.DuplicatePresent(timeList) Then
                        MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "PLF", Nothing, Nothing, Nothing, Nothing),
                                        defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "PLF", Nothing, Nothing, Nothing, Nothing) _
                                        , MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' Finally still closes the file, which then holds only the header line.
                        Return False
                    End If

                    strTimeList = ""

                    lngFldCntr = 0
                    For t = 0 To timeList.Count - 1

                        lngFldCntr = lngFldCntr + 1
                        strTimeList = strTimeList & CStr(timeList(t)) & " "
                        '              Check the field position
                        If (lngFldCntr = 10) Then
                            aStreamWriter.WriteLine(strTimeList)
                            strTimeList = ""
                            lngFldCntr = 0
                        End If
                    Next t
                    '      Print the remaining fields to the file
                    aStreamWriter.WriteLine(strTimeList)

                    aStreamWriter.WriteLine()
                    aStreamWriter.WriteLine("Data")
                    aStreamWriter.WriteLine()
                    strPLFList = ""

                    lngFldCntr = 0
                    ' PLF values are written in sorted log-suction order, ten per line, matching
                    ' the key rows above.
                    For t = 0 To timeList.Count - 1

                        lngFldCntr = lngFldCntr + 1
                        strPLFList = strPLFList & CStr(plfs(t)) & " "
                        '              Check the field position
                        If (lngFldCntr = 10) Then
                            aStreamWriter.WriteLine(strPLFList)
                            strPLFList = ""
                            lngFldCntr = 0
                        End If
                    Next t
                    '      Print the remaining fields to the file
                    aStreamWriter.WriteLine(strPLFList)

                    ' True only after both rows are written.
                    Write_PLFTableFile = True
                Else
                    '          Show error message that data for this Climate BC should be at
                    '          least 2 points
                    MessageBox.Show(GlobalSettings.Language.Translate("PlantLimitingFactorDataMustHaveAtLeast2PointsForClimateDataset{param1}", aCBC.CBCName, Nothing, Nothing, Nothing, Nothing) + "!",
                                    defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "PLF", Nothing, Nothing, Nothing, Nothing) _
                                    , MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' The writer was never opened on this path.
                    Write_PLFTableFile = False
                End If
            Else
                ' No message when the climate item is not found.
                Write_PLFTableFile = False
            End If
        Catch ex As Exception
            ' Full exception text is shown and False is returned.
            MessageBox.Show(ex.ToString, defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "PLF", Nothing, Nothing, Nothing, Nothing) _
                                    , MessageBoxButtons.OK, MessageBoxIcon.Error)
            Write_PLFTableFile = False
        Finally

            If (Not (aStreamWriter Is Nothing)) Then
                aStreamWriter.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Writes the root depth table for one climate item to ModelID_RootDepth_&lt;index&gt;.tbd,
    ''' using the virtual reader and repeat flags as the LAI writer does. A depth of exactly zero is
    ''' written as 0.0001.
    ''' </summary>
    Public Shared Function Write_RootDepthTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal lngCBCIndex As Integer, _
                                                    ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean
        Dim aStreamWriter As StreamWriter = Nothing
        Dim aCBC As Climate.CBC = Nothing
        Dim aRTData As Climate.EBC_Root_DATA
        Dim lngCntr As Integer
        Dim lngFldCntr As Integer
        Dim lngMaxT As Integer
        Dim lngCBCCntr As Integer
        Dim strTimeList As String
        Dim strFldList As String
        Dim strFileName As String
        Dim timeList As New List(Of Double)
        Dim rds As New List(Of Double)

        Try
            '  Open the Root Depth file for writing
            strFileName = svDataSource.ModelID + "_RootDepth_" + CStr(lngCBCIndex) + ".tbd"
            '      Get the CBC Item
            If (Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngCBCIndex, lngCBCCntr, aCBC) = True) Then
                'Write the time values on one line
                If (aCBC.EBCRootDepthDataList.Count > 1) Then
                    ' Opened for overwrite after the two-point check on the stored list.
                    aStreamWriter = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)

                    ' The maximum virtual index, not the stored count, sizes both the header and
                    ' the read loop.
                    lngMaxT = aCBC.GetMaxVirtualRootDepthIndex(True)
                    ' Example: a maximum index of 7 gives "t 8", matching reads 0 to 7.
                    aStreamWriter.WriteLine("t " + CStr(lngMaxT + 1))
                    ' Set from either the global repeat flag or the root-depth flag and passed as
                    ' the reader's third argument.
                    Dim replaceDTRepeatData As Boolean = False
                    If (aCBC.RepeatAllClimateData = True Or aCBC.RepeatRootDepthData = True) Then
                        replaceDTRepeatData = True
                    End If
                    '          Cycle through each RT item for the climate item
                    For lngCntr = 0 To lngMaxT
                        ' True as the second argument matches the mode given to
                        ' GetMaxVirtualRootDepthIndex.
                        aRTData = aCBC.ReadVirtualRootDepthTableRecord(lngCntr, True, replaceDTRepeatData)
                        timeList.Add(aRTData.Time)
                        ' Only an exact zero is replaced, so no zero depth reaches the file. Any
                        ' other depth, negative ones included, passes through unchanged. Example:
                        ' depths 0 and 0.5 are written as 0.0001 and 0.5.
                        If aRTData.Depth = 0.0F Then
                            rds.Add(0.0001)
                        Else
                            rds.Add(CDbl(aRTData.Depth))
                        End If
                    Next lngCntr

                    ' The replaced value moves with its time during the sort.
                    Call SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(timeList, rds, 0, timeList.Count - 1)

                    ' A repeated time rejects the table after the header has been written.
                    If SYMENIAUtilities.Algorithms.DuplicatePresent(timeList) Then
                        MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "Root Depth", Nothing, Nothing, Nothing, Nothing),
                                        defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Root Depth", Nothing, Nothing, Nothing, Nothing) _
                                        , MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If

                    strTimeList = ""
                    lngFldCntr = 0
                    For t = 0 To timeList.Count - 1

                        lngFldCntr = lngFldCntr + 1
                        strTimeList = strTimeList & CStr(timeList(t)) & " "
                        '              Check the field position
                        If (lngFldCntr = 10) Then
                            aStreamWriter.WriteLine(strTimeList)
                            strTimeList = ""
                            lngFldCntr = 0
                        End If
                    Next t
                    '      Print the remaining fields to the file
                    aStreamWriter.WriteLine(strTimeList)

                    aStreamWriter.WriteLine()
                    aStreamWriter.WriteLine("Data")
                    aStreamWriter.WriteLine()
                    strFldList = ""

                    lngFldCntr = 0
                    ' Depths follow the sorted time order, ten per line.
                    For t = 0 To timeList.Count - 1

                        lngFldCntr = lngFldCntr + 1
                        strFldList = strFldList & rds(t) & " "
                        '              Check the field position
                        If (lngFldCntr = 10) Then
                            aStreamWriter.WriteLine(strFldList)
                            strFldList = ""
                            lngFldCntr = 0
                        End If
                    Next t
                    '      Print the remaining fields to the file
                    aStreamWriter.WriteLine(strFldList)

                    ' True only after both rows are written.
                    Write_RootDepthTableFile = True
                Else
                    '          Show error message that data for this Climate BC should be at
                    '          least 2 points
                    MessageBox.Show(GlobalSettings.Language.Translate("RootDepthDataMustHaveAtLeast2PointsForClimateDataset{param1}", aCBC.CBCName, Nothing, Nothing, Nothing, Nothing) + "!",
                                    defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Root Depth", Nothing, Nothing, Nothing, Nothing) _
                                    , MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' The writer was never opened on this path.
                    Write_RootDepthTableFile = False
                End If
            Else
                ' No message when the climate item is not found.
                Write_RootDepthTableFile = False
            End If
        Catch ex As Exception

            ' Full exception text is shown and False is returned.
            MessageBox.Show(ex.ToString, defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Root Depth", Nothing, Nothing, Nothing, Nothing) _
                                    , MessageBoxButtons.OK, MessageBoxIcon.Error)
            Write_RootDepthTableFile = False
        Finally

            ' Closing flushes what was written, including a partial file left by the duplicate
            ' return.
            If (Not (aStreamWriter Is Nothing)) Then
                aStreamWriter.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Writes the root top table for one climate item to ModelID_RootTop_&lt;index&gt;.tbd, in the
    ''' same way as the root depth writer but with its own list, reader and repeat flag. Zero depths
    ''' are written as zero here, with no replacement.
    ''' </summary>
    Public Shared Function Write_RootTopTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal lngCBCIndex As Integer, _
                                                  ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean
        Dim aStreamWriter As StreamWriter = Nothing
        Dim aCBC As Climate.CBC = Nothing
        Dim aRTData As Climate.EBC_Root_DATA
        Dim lngCntr As Integer
        Dim lngFldCntr As Integer
        Dim lngMaxT As Integer
        Dim lngCBCCntr As Integer
        Dim strTimeList As String
        Dim strFldList As String
        Dim strFileName As String
        Dim timeList As New List(Of Double)
        ' ds is parallel to timeList and is sorted with it.
        Dim ds As New List(Of Double)
        Try
            '  Open the Root Top file for writing
            strFileName = svDataSource.ModelID + "_RootTop_" + CStr(lngCBCIndex) + ".tbd"
            '      Get the CBC Item
            If (Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngCBCIndex, lngCBCCntr, aCBC) = True) Then
                'Write the time values on one line
                If (aCBC.EBCRootTopDataList.Count > 1) Then
                    ' Opened for overwrite after the two-point check.
                    aStreamWriter = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)

                    ' The header below is this index plus one, matching the reads from 0 to this
                    ' index.
                    lngMaxT = aCBC.GetMaxVirtualRootTopIndex(True)
                    aStreamWriter.WriteLine("t " + CStr(lngMaxT + 1))
                    ' Either the global flag or the root-top flag turns on repetition for the
                    ' reader.
                    Dim repeatRootTopData As Boolean = False
                    If (aCBC.RepeatAllClimateData = True Or aCBC.RepeatRootTopData = True) Then
                        repeatRootTopData = True
                    End If
                    '          Cycle through each RT item for the climate item
                    For lngCntr = 0 To lngMaxT
                        aRTData = aCBC.ReadVirtualRootTopTableRecord(lngCntr, True, repeatRootTopData)
                        timeList.Add(aRTData.Time)
                        ' Unlike the root depth writer, a zero depth is kept as zero.
                        ds.Add(CDbl(aRTData.Depth))
                    Next lngCntr

                    ' Pairs are sorted by time, and each depth moves with its time.
                    Call SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(timeList, ds, 0, timeList.Count - 1)

                    ' A repeated time rejects the table, leaving only the header in the file.
                    If SYMENIAUtilities.Algorithms.DuplicatePresent(timeList) Then
                        MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "Root Top", Nothing, Nothing, Nothing, Nothing),
                                        defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Root Top", Nothing, Nothing, Nothing, Nothing) _
                                        , MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If

                    strTimeList = ""
                    lngFldCntr = 0
                    For t = 0 To timeList.Count - 1

                        lngFldCntr = lngFldCntr + 1
                        strTimeList = strTimeList & CStr(timeList(t)) & " "
                        '              Check the field position
                        If (lngFldCntr = 10) Then
                            aStreamWriter.WriteLine(strTimeList)
                            strTimeList = ""
                            lngFldCntr = 0
                        End If
                    Next t
                    '      Print the remaining fields to the file
                    aStreamWriter.WriteLine(strTimeList)

                    aStreamWriter.WriteLine()
                    aStreamWriter.WriteLine("Data")
                    aStreamWriter.WriteLine()
                    strFldList = ""

                    lngFldCntr = 0
                    For t = 0 To timeList.Count - 1

                        lngFldCntr = lngFldCntr + 1
                        strFldList = strFldList & ds(t) & " "
                        '              Check the field position
                        If (lngFldCntr = 10) Then
                            aStreamWriter.WriteLine(strFldList)
                            strFldList = ""
                            lngFldCntr = 0
                        End If
                    Next t
                    '      Print the remaining fields to the file
                    aStreamWriter.WriteLine(strFldList)

                    ' True only after both rows are written.
                    Write_RootTopTableFile = True
                Else
                    '          Show error message that data for this Climate BC should be at
                    '          least 2 points
                    MessageBox.Show(GlobalSettings.Language.Translate("RootTopDataMustHaveAtLeast2PointsForClimateDataset{param1}", aCBC.CBCName, Nothing, Nothing, Nothing, Nothing) + "!",
                                    defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Root Top", Nothing, Nothing, Nothing, Nothing) _
                                    , MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' The writer was never opened on this path.
                    Write_RootTopTableFile = False
                End If
            Else
                ' No message when the climate item is not found.
                Write_RootTopTableFile = False
            End If
        Catch ex As Exception
            ' Full exception text is shown and False is returned.
            MessageBox.Show(ex.ToString, defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Root Top", Nothing, Nothing, Nothing, Nothing) _
                        , MessageBoxButtons.OK, MessageBoxIcon.Error)
            Write_RootTopTableFile = False
        Finally

            ' Closing flushes the buffered lines to the file.
            If (Not (aStreamWriter Is Nothing)) Then
                aStreamWriter.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Writes one gridded surface to strFileName: an "x n" header and x coordinates, a "y n" header
    ''' and y coordinates, a "Data" line, then a scaled Z value for every grid node. strMsg only
    ''' names the surface in messages. Returns True only when every node is set. Returns False for
    ''' an empty grid list, an unset node, or an exception.
    ''' </summary>
    Public Shared Function Print_SurfaceFiles(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSurface As OneSurface, ByVal strFileName As String, ByVal strMsg As String, ByVal defaultMsgTitle As String, ByVal currentSection As String, ByVal z_scale As Double) As Boolean
        ' Stays Nothing unless all three grid lists are non-empty, so Finally closes only a file
        ' that was opened.
        Dim aStreamWriter As StreamWriter = Nothing
        Dim xCntr, yCntr As Integer
        Dim lngFldCntr As Integer
        Dim lngNoX As Integer
        Dim lngNoY As Integer
        Dim lngNoZ As Integer
        Dim strXList As String = ""
        Dim strYList As String = ""
        Dim strZList As String = ""
        ' Holds the node read on each pass; only isSet and Z are used.
        Dim aZ As GeneralDEF.GRID_Z
        Try
            ' The three counts are read once and used as loop bounds below.
            lngNoX = aSurface.GridXs.Count
            lngNoY = aSurface.GridYs.Count
            lngNoZ = aSurface.GridZs.Count
            ' All three lists must be non-empty. The Z count is not compared with NoX times NoY
            ' here, though the loop below reads that many entries.
            If lngNoX > 0 And lngNoY > 0 And lngNoZ > 0 Then
                ' The constructor with no append argument overwrites an existing file.
                aStreamWriter = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName))
                'Print the X gridline descriptions
                lngFldCntr = 0
                For xCntr = 0 To lngNoX - 1
                    ' The header is written inside the loop on the first index; the check above
                    ' ensures at least one x, so it is always written on this path.
                    If xCntr = 0 Then
                        aStreamWriter.WriteLine("x " + CStr(lngNoX))
                    End If
                    lngFldCntr = lngFldCntr + 1
                    ' Coordinates are converted to Single before formatting, so they are written
                    ' at single precision, while Z values are written as Double.
                    strXList = strXList & CSng(aSurface.GridXs.Item(xCntr)) & " "
                    If lngFldCntr = 10 Then
                        aStreamWriter.WriteLine(strXList)
                        strXList = ""
                        lngFldCntr = 0
                    End If
                Next xCntr
                '  Print the remaining fields to the X file
                aStreamWriter.WriteLine(strXList)
                ' Reset so the y rows start on a fresh line with their own field count.
                strXList = ""
                lngFldCntr = 0
                '  Print the Y Grid lines
                For yCntr = 0 To lngNoY - 1
                    ' Written on the first y index, so it follows the last x line.
                    If yCntr = 0 Then
                        aStreamWriter.WriteLine("y " + CStr(lngNoY))
                    End If
                    lngFldCntr = lngFldCntr + 1
                    ' Same ten-per-line layout and Single conversion as the x row.
                    strYList = strYList & CSng(aSurface.GridYs.Item(yCntr)) & " "
                    If lngFldCntr = 10 Then
                        aStreamWriter.WriteLine(strYList)
                        strYList = ""
                        lngFldCntr = 0
                    End If
                Next yCntr
                '  Print the remaining fields to the surface file
                aStreamWriter.WriteLine(strYList)
                ' Reset before the Z loop. From here Z lines run on across grid rows, ten values a
                ' line, not one line per y.
                strYList = ""
                lngFldCntr = 0
                '  Print the Z Grid
                aStreamWriter.WriteLine("Data")
                ' y is the outer loop and x the inner, so nodes are written row by row: increasing
                ' y, and increasing x within each row.
                For yCntr = 0 To lngNoY - 1
                    For xCntr = 0 To lngNoX - 1
                        lngFldCntr = lngFldCntr + 1
                        ' Row-major lookup. Example: with lngNoX = 4, the node at x = 2, y = 1 is
                        ' entry 1 × 4 + 2 = 6.
                        aZ = aSurface.GridZs.Item(yCntr * lngNoX + xCntr)
                        ' Only isSet = 1 counts as set; any other value takes the error path.
                        If aZ.isSet = 1 Then
                            ' The scale is applied only to the text written; the product is not
                            ' stored back. Example: Z = 12.5 with z_scale = 0.5 writes 6.25.
                            strZList = strZList & CStr(aZ.Z * z_scale) & " "
                            If lngFldCntr = 10 Then
                                aStreamWriter.WriteLine(strZList)
                                strZList = ""
                                lngFldCntr = 0
                            End If
                        Else
                            ' The message is shown for the first cell that is not set, using strMsg
                            ' to name the surface, and False is returned.
                            MessageBox.Show(GlobalSettings.Language.Translate("ErrorWritingFileFor{param1}", strMsg, Nothing, Nothing, Nothing, Nothing) + "!",
                                            defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Surface", Nothing, Nothing, Nothing, Nothing) _
                                            , MessageBoxButtons.OK, MessageBoxIcon.Error)
                            ' Finally closes the file holding the lines already written; values
                            ' still waiting in strZList are not written.
                            Return False
                        End If
                    Next xCntr
                Next yCntr
                '  Print the remaining fields to the surface file
                aStreamWriter.WriteLine(strZList)
                ' Cleared after the final partial line is written.
                strZList = ""
                ' This is reached only after every cell has been visited and found set.
                Print_SurfaceFiles = True
            Else
                '      Print a message that the grid x and y cannot be nothing
                MessageBox.Show(GlobalSettings.Language.Translate("ErrorWritingFileFor{param1}GridNotPresent", strMsg, Nothing, Nothing, Nothing, Nothing),
                                defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Surface", Nothing, Nothing, Nothing, Nothing) _
                                , MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' The writer was never opened on this path.
                Print_SurfaceFiles = False
            End If
        Catch ex As Exception

            ' Full exception text is shown and False is returned.
            MessageBox.Show(ex.ToString, defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Surface", Nothing, Nothing, Nothing, Nothing) _
                                    , MessageBoxButtons.OK, MessageBoxIcon.Error)
            Print_SurfaceFiles = False
        Finally
            ' Closing flushes the x, y and Z rows to disk.
            If (Not (aStreamWriter Is Nothing)) Then
                aStreamWriter.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Writes the Skempton A coefficient table for the function whose ID is given as text in
    ''' lngAFunctionID. The file has a "sdev n" header, a line of deviator stresses, a "Data"
    ''' marker, and a line of matching A coefficients. At least two points must exist for the
    ''' requested function, or False is returned.
    ''' </summary>
    Public Shared Function Write_A_Table_File(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal strFileName As String, ByVal lngAFunctionID As String, _
                                                ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean
        ' Created only after the first count check, so the early exit below leaves nothing to
        ' close.
        Dim aStreamWriter As StreamWriter = Nothing
        Dim aFitem As SVSolid.SkemptonFunctions.FUNCTION_A
        Dim lngCntr As Integer
        Dim strDEV As String
        Dim strCOEFF As String
        Dim numPoints As Integer
        ' devList and coeffList are parallel ArrayLists, sorted together by the Single-array
        ' routine below.
        Dim devList As New ArrayList
        Dim coeffList As New ArrayList
        Try
            ' Counts the items of every function before filtering by ID, so passing this check
            ' does not mean the requested function has two points.
            If (svDataSource.GlobalModelSettings.SkemptionFunctionInfo.FunctionAList.Count < 2) Then
                MessageBox.Show(GlobalSettings.Language.Translate("SkemptonFunctionDataMustHaveAtLeast2Points", Nothing, Nothing, Nothing, Nothing, Nothing) _
                                , defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Skempton A", Nothing, Nothing, Nothing, Nothing) _
                                , MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Write_A_Table_File = False
                ' Exit Function inside Try still runs Finally; the writer is still Nothing here.
                Exit Function
            End If
            ' The file is opened for overwrite before filtering. If the matched-point check fails,
            ' the closed file is left empty.
            aStreamWriter = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
            'Write the DEV values on one line
            numPoints = svDataSource.GlobalModelSettings.SkemptionFunctionInfo.FunctionAList.Count
            ' Visits every item of the shared list and keeps only those whose functionID matches.
            For lngCntr = 0 To numPoints - 1
                aFitem = svDataSource.GlobalModelSettings.SkemptionFunctionInfo.FunctionAList.Item(lngCntr)
                ' When the ID text is empty, no item is added, so the matched-point check below
                ' fails.
                If (lngAFunctionID <> "") Then
                    ' The ID text is converted on every pass. Text that is not a valid integer
                    ' throws on the first item, and the Catch shows it.
                    If (aFitem.functionID = CInt(lngAFunctionID)) Then
                        devList.Add(aFitem.Deviator_Stress)
                        coeffList.Add(aFitem.Coefficient_A)
                    End If
                End If
            Next lngCntr

            ' From here numPoints counts only the matched points.
            numPoints = devList.Count
            ' This is the check that applies to the requested function.
            If (numPoints < 2) Then
                MessageBox.Show(GlobalSettings.Language.Translate("SkemptonFunctionDataMustHaveAtLeast2Points", Nothing, Nothing, Nothing, Nothing, Nothing) _
                                , defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Skempton A", Nothing, Nothing, Nothing, Nothing) _
                                , MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Write_A_Table_File = False
                Exit Function
            End If
            ' The check above leaves at least two points, so this branch always runs, and the
            ' header and sort always happen.
            If (numPoints > 0) Then
                ' The header shows the number of points written, the matched points up to ten,
                ' as the B table does.
                aStreamWriter.WriteLine("sdev " + CStr(IIf(numPoints >= 10, 10, numPoints)))
                ' Sorts by increasing deviator stress, and each coefficient moves with its stress.
                ' No duplicate check is made on the stresses.
                Call SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForSingleArray(devList, coeffList, 0, devList.Count - 1)
            End If
            ' Only the first ten sorted points are written, so larger stresses beyond ten are
            ' dropped. Example: 14 matched points give the header "sdev 10" and the ten smallest
            ' stresses.
            numPoints = CInt(IIf(numPoints >= 10, 10, numPoints))
            strDEV = ""
            For lngCntr = 0 To numPoints - 1
                ' Each value is preceded by a space, so the line begins with one; all values go on
                ' a single line, unlike the ten-per-line layout elsewhere.
                strDEV = strDEV & " " & CStr(devList(lngCntr))
            Next lngCntr
            aStreamWriter.WriteLine(strDEV)
            aStreamWriter.WriteLine()
            ' A blank line comes before "Data" but none after it, unlike the climate tables.
            aStreamWriter.WriteLine("Data")
            strCOEFF = ""
            For lngCntr = 0 To numPoints - 1
                ' Coefficients are in the same sorted order as the stresses, so position n in each
                ' line belongs to the same point.
                strCOEFF = strCOEFF & " " & CStr(coeffList(lngCntr))
            Next lngCntr
            aStreamWriter.WriteLine(strCOEFF)
            ' True only after both lines are written.
            Write_A_Table_File = True
        Catch ex As Exception

            ' Full exception text is shown, including a failed ID conversion, and False is
            ' returned.
            MessageBox.Show(ex.ToString, defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Skempton A", Nothing, Nothing, Nothing, Nothing) _
                                    , MessageBoxButtons.OK, MessageBoxIcon.Error)
            Write_A_Table_File = False
        Finally

            ' Closing flushes the written lines; on the matched-point failure this leaves an empty
            ' file.
            If (Not (aStreamWriter Is Nothing)) Then
                aStreamWriter.Close()
            End If
        End Try
    End Function
End Class
End Namespace
