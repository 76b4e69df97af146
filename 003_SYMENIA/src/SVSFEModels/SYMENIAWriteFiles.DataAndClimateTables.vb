' Writes the plain-text tables used as model input, either from lists the caller supplies or from
' one climate dataset's N-factor, temperature, min/max temperature or relative humidity records.
' Each writer opens its file through Get_PDEInputFileWritePath, replacing any existing file.
' Except for the one-column table, the layout is the same: an axis label with a point count, the x
' values ten per line, a blank line, "Data", a blank line, then the y values ten per line, paired
' with x by position. The climate writers find the dataset with ClimateBC.Climate.GetOneCBC and
' read it one virtual index at a time. They then sort the pairs by time, and all but the min/max
' writer reject repeated times. Problems are shown in a message box and the function returns False
' instead of throwing, and Finally closes the writer.
Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports System.Math
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels
Partial Public Class SYMENIAWriteFiles

#Region "    ***** Write an input file containing two columns of data (eg Data vs Time OR Data vs Data) "
    ''' <summary>
    ''' Writes x_values and y_values in the order given, with no sorting or duplicate check, under a
    ''' fixed "t" header. y_values must hold at least as many entries as x_values, because the y
    ''' loop also runs to x_values.Count - 1. A shorter list raises an out-of-range exception, which
    ''' the Catch shows as an error before returning False. Extra y entries are ignored. Only an
    ''' empty x list is rejected up front.
    ''' </summary>
    Public Shared Function Write_DatavsTimeTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal strFileName As String, ByVal x_values As List(Of Double), ByVal y_values As List(Of Double), ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

        ' sw starts as Nothing so Finally can tell whether the file was ever opened.
        Dim sw As System.IO.StreamWriter = Nothing

        Try
            If x_values.Count > 0 Then

                ' The False argument opens the file for overwrite, so an earlier table with the
                ' same name is replaced rather than appended to.
                sw = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)

                ' Header line with the axis label and point count, e.g. "t 23" for 23 x values;
                ' the count equals the number of values written in each block below.
                sw.WriteLine("t " & x_values.Count)

                Dim i As Integer
                Dim strTmp As String
                strTmp = ""
                Dim intCount As Integer
                intCount = 0
                ' Values are joined with a trailing space and flushed at every tenth value, so 23
                ' values give rows of 10, 10 and 3. The leftover row is written after the loop
                ' even when it is empty, so an exact multiple of ten (e.g. 20) adds an empty line
                ' before the separating blank line.
                For i = 0 To x_values.Count - 1
                    intCount = intCount + 1

                    ' Concatenating a Double uses its default string conversion, which follows the
                    ' current culture's number format.
                    strTmp = strTmp & x_values.Item(i) & " "

                    If intCount = 10 Then
                        sw.WriteLine(strTmp)
                        strTmp = ""
                        intCount = 0
                    End If
                Next
                sw.WriteLine(strTmp)
                sw.WriteLine()

                ' The "Data" marker, framed by blank lines, divides the x block from the y block,
                ' which uses the same ten-per-line wrapping.
                sw.WriteLine("Data")
                sw.WriteLine()

                Dim strYValues As String
                strYValues = ""
                intCount = 0
                For i = 0 To x_values.Count - 1
                    intCount = intCount + 1

                    strYValues = strYValues & y_values.Item(i) & " "

                    If intCount = 10 Then
                        sw.WriteLine(strYValues)
                        strYValues = ""
                        intCount = 0
                    End If
                Next
                sw.WriteLine(strYValues)

                Return True
            Else
                ' Only an empty list reaches this branch; the caption joins the caller's title and
                ' section with the translated operation name.
                MessageBox.Show(GlobalSettings.Language.Translate("TableFileDataMustHaveAtLeast2Points"), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", ""), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

        Catch ex As Exception
            ' Any exception, including a failure to open or write the file, is shown with its full
            ' text and turned into False.
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", ""), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        Finally
            If Not (sw Is Nothing) Then
                sw.Close()
            End If

        End Try
    End Function


#End Region

#Region "    ***** Write an input file containing one column of data (eg Data vs Data) "
    ''' <summary>
    ''' Writes one block of sorted values with no header and no "Data" section, wrapped ten per line
    ''' like the two-column tables. Only an empty list is rejected, so a single value is written as
    ''' a one-value table.
    ''' </summary>
    Public Shared Function Write_DataTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal strFileName As String, ByVal x_values As List(Of Double), ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

        Dim sw As System.IO.StreamWriter = Nothing

        Try
            If x_values.Count > 0 Then

                ' Sorts the caller's List in place, so the caller sees x_values in ascending order
                ' after this call; repeated values are kept.
                x_values.Sort()

                sw = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)

                Dim i As Integer
                Dim strTmp As String
                strTmp = ""
                Dim intCount As Integer
                intCount = 0
                For i = 0 To x_values.Count - 1
                    intCount = intCount + 1

                    strTmp = strTmp & x_values.Item(i) & " "

                    If intCount = 10 Then
                        sw.WriteLine(strTmp)
                        strTmp = ""
                        intCount = 0
                    End If
                Next
                sw.WriteLine(strTmp)

                Return True
            Else
                MessageBox.Show(GlobalSettings.Language.Translate("TableFileDataMustHaveAtLeast2Points"), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", ""), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", ""), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        Finally
            If Not (sw Is Nothing) Then
                sw.Close()
            End If

        End Try
    End Function


#End Region

#Region "    ***** Write an input file containing two columns of data (eg Data vs Time OR Data vs Data) "
    ''' <summary>
    ''' Writes y against x under the caller's header label, after sorting by x and rejecting any two
    ''' points that share an x value; its messages name the water table. The lists are untyped
    ''' ArrayLists, so elements are converted with CSng for comparison and CStr for output.
    ''' </summary>
    Public Shared Function Write_HeadvsXTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal strFileName As String, ByVal x_values As ArrayList, ByVal y_values As ArrayList, ByVal defaultMsgTitle As String, ByVal currentSection As String, ByVal strXVal As String) As Boolean

        Dim sw As System.IO.StreamWriter = Nothing

        Try

            If x_values.Count > 0 Then

                ' The sort receives both lists and the full index range 0 to Count - 1. The
                ' adjacent-pair check below depends on equal x values ending up next to each
                ' other.
                Algorithms.QuickSortIncreasing_ForSingleArray(x_values, y_values, 0, x_values.Count - 1)

                sw = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)

                ' The header uses the caller's label, e.g. strXVal "x" with 12 points gives "x
                ' 12".
                sw.WriteLine(strXVal & " " & x_values.Count)

                Dim i As Integer
                Dim strTmp As String
                strTmp = ""
                Dim intCount As Integer
                intCount = 0
                For i = 0 To x_values.Count - 1

                    ' Neighbouring x values are compared at Single precision, so values that
                    ' differ only beyond about seven significant digits count as equal. Example:
                    ' sorted x = 1, 1, 3 with y = 2, 2, 5 gives the duplicate warning at i = 0.
                    ' With y = 2, 4, 5, the same x has two different y values, so the
                    ' vertical-line warning is shown instead. The i <= Count - 2 guard keeps
                    ' x_values(i + 1) in range on the last pass.
                    If (i <= x_values.Count - 2) AndAlso CSng(x_values(i)) = CSng(x_values(i + 1)) Then

                        If CSng(y_values(i)) = CSng(y_values(i + 1)) Then
                            MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "water table"), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "water table"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Else
                            MessageBox.Show(GlobalSettings.Language.Translate("TR_VerticalLineEncounteredInInitialWaterTable"), defaultMsgTitle & " - " & currentSection, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                        ' Returning here still runs Finally, which closes the writer; the header
                        ' and any x rows already flushed remain in the file.
                        Return False
                    Else
                        intCount = intCount + 1
                        ' CStr formats each element according to its runtime type and the current
                        ' culture.
                        strTmp = strTmp & CStr(x_values.Item(i)) & " "

                        If intCount = 10 Then
                            sw.WriteLine(strTmp)
                            strTmp = ""
                            intCount = 0
                        End If
                    End If

                Next
                sw.WriteLine(strTmp)

                sw.WriteLine()

                sw.WriteLine("Data")
                sw.WriteLine()

                Dim strYValues As String
                strYValues = ""
                intCount = 0
                For i = 0 To x_values.Count - 1
                    intCount = intCount + 1

                    strYValues = strYValues & CStr(y_values.Item(i)) & " "

                    If intCount = 10 Then
                        sw.WriteLine(strYValues)
                        strYValues = ""
                        intCount = 0
                    End If
                Next
                sw.WriteLine(strYValues)

                Return True
            Else
                MessageBox.Show(GlobalSettings.Language.Translate("TableFileDataMustHaveAtLeast2Points"), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "water table"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "water table"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        Finally
            If Not (sw Is Nothing) Then
                sw.Close()
            End If

        End Try
    End Function

#End Region

#Region " Write the  Theoretical N-Factor Table File"
    ''' <summary>
    ''' Builds the N-factor table for the climate dataset at lngCBCIndex and writes it to a name
    ''' built from the model ID and that index, e.g. "M1_CBC_3_NFactor.tbd". Unlike the temperature
    ''' and RH writers, it accepts a dataset with a single N-factor record. It also drops repeated
    ''' times while reading, so its header count is taken after that filtering.
    ''' </summary>
    Public Shared Function Write_NFactorTable(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal lngCBCIndex As Integer, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean
        Dim sw As System.IO.StreamWriter = Nothing
        Dim strFileName As String
        Dim i As Integer

        Try
            strFileName = svDataSource.ModelID & "_CBC_" & lngCBCIndex & "_NFactor.tbd"

            Dim CBC As ClimateBC.Climate.CBC = Nothing
            Dim NF_Data As ClimateBC.Climate.NFACTOR_DATA
            Dim intOrder As Integer
            ' AndAlso short-circuits, so the list checks run only after GetOneCBC returns True; a
            ' missing or empty N-factor list goes to the error branch.
            If ClimateBC.Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngCBCIndex, intOrder, CBC) AndAlso Not CBC.NFACTORDataList Is Nothing AndAlso CBC.NFACTORDataList.Count > 0 Then

                Dim blnUseCBCWhenRepeatingOptionSpecified As Boolean = False
                ' Either the all-climate repeat flag or the N-factor repeat flag sets this value,
                ' which is passed as the third argument of every record read below.
                If CBC.RepeatAllClimateData OrElse CBC.RepeatNFactorData Then
                    blnUseCBCWhenRepeatingOptionSpecified = True
                End If
                sw = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)

                Dim m_lngNumLoopIterations As Integer

                ' GetMaxVirtualNFactorIndex gives the highest virtual index, not a count, so the
                ' inclusive loop reads that index plus one records.
                m_lngNumLoopIterations = CBC.GetMaxVirtualNFactorIndex(True)

                Dim X_Vals As New List(Of Double)
                Dim Y_Vals As New List(Of Double)

                For i = 0 To m_lngNumLoopIterations
                    NF_Data = CBC.ReadVirtualNFactorTableRecord(i, True, blnUseCBCWhenRepeatingOptionSpecified)

                    ' Only the first record for each time is kept, using exact Double equality. A
                    ' later record at the same time is dropped together with its N-factor, which
                    ' keeps both lists aligned by position.
                    If Not X_Vals.Contains(NF_Data.Time) Then
                        X_Vals.Add(NF_Data.Time)
                        Y_Vals.Add(CDbl(NF_Data.Nfactor))
                    End If
                Next

                'Sort the data
                Algorithms.QuickSortIncreasing_ForDoubleList(X_Vals, Y_Vals, 0, X_Vals.Count - 1)

                ' This runs after sorting, on the filtered times. A True result stops the write
                ' with a warning before any line has been written, so the file closed by Finally
                ' is left empty.
                If Algorithms.DuplicatePresent(X_Vals) Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "N-Factor"), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "N-Factor"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                ' The count is taken after filtering, so it matches the number of x values written
                ' below.
                sw.WriteLine("t " & X_Vals.Count)

                Dim strTmp As String
                strTmp = ""
                Dim intCount As Integer
                intCount = 0
                For i = 0 To X_Vals.Count - 1
                    intCount = intCount + 1

                    strTmp = strTmp & X_Vals(i) & " "

                    If intCount = 10 Then
                        sw.WriteLine(strTmp)
                        strTmp = ""
                        intCount = 0
                    End If
                Next
                sw.WriteLine(strTmp)
                sw.WriteLine()

                sw.WriteLine("Data")
                sw.WriteLine()

                Dim strYValues As String
                strYValues = ""
                intCount = 0
                For i = 0 To X_Vals.Count - 1
                    intCount = intCount + 1

                    strYValues = strYValues & Y_Vals(i) & " "

                    If intCount = 10 Then
                        sw.WriteLine(strYValues)
                        strYValues = ""
                        intCount = 0
                    End If
                Next
                sw.WriteLine(strYValues)

                Return True
            Else
                ' Reached when the dataset's N-factor list is missing or empty; the dataset name
                ' is appended to the translated message.
                MessageBox.Show(GlobalSettings.Language.Translate("MissingN-FactorDataForDataset{param1}", CBC.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "N-Factor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "N-Factor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        Finally
            If Not (sw Is Nothing) Then
                sw.Close()
            End If

        End Try
    End Function

#End Region

#Region " Write the  Theoretical Temperature table file"
    ''' <summary>
    ''' Writes the temperature table for the dataset at lngCBCIndex to
    ''' "&lt;ModelID&gt;_CT_&lt;index&gt;.tbd". It keeps every virtual record, sorts by time and
    ''' rejects repeated times. At least two temperature records are required: with none the
    ''' missing-data error is shown, and with one the two-point warning is shown.
    ''' </summary>
    Public Shared Function Write_CTTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal lngCBCIndex As Integer, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

        Dim sw As System.IO.StreamWriter = Nothing
        Dim strFileName As String
        Dim i As Integer

        Try
            strFileName = svDataSource.ModelID & "_CT_" & lngCBCIndex & ".tbd"

            Dim CBC As ClimateBC.Climate.CBC = Nothing
            Dim CT_Data As ClimateBC.Climate.CT_DATA
            Dim intOrder As Integer
            If ClimateBC.Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngCBCIndex, intOrder, CBC) AndAlso Not (CBC.CTDataList Is Nothing) AndAlso CBC.CTDataList.Count > 0 Then
                If CBC.CTDataList.Count < 2 Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TemperatureDataMustHaveAtLeast2PointsForClimateDataset{param1}", CBC.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Temperature"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                sw = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)

                Dim m_lngNumLoopIterations As Integer

                m_lngNumLoopIterations = CBC.GetMaxVirtualCTIndex(True)

                ' The header is written before any record is read, using the highest virtual index
                ' plus one, e.g. 47 gives "t 48". It matches the x block because every record read
                ' below is added and none is filtered out.
                sw.WriteLine("t " & m_lngNumLoopIterations + 1)

                Dim X_Vals As New List(Of Double)
                Dim Y_Vals As New List(Of Double)

                Dim blnUseCBCWhenRepeatingOptionSpecified As Boolean = False
                If CBC.RepeatAllClimateData OrElse CBC.RepeatCTData Then
                    blnUseCBCWhenRepeatingOptionSpecified = True
                End If
                For i = 0 To m_lngNumLoopIterations
                    CT_Data = CBC.ReadVirtualCTTableRecord(i, True, blnUseCBCWhenRepeatingOptionSpecified)

                    X_Vals.Add(CT_Data.Time)
                    Y_Vals.Add(CDbl(CT_Data.Temperature))
                Next

                'Sort the data
                Algorithms.QuickSortIncreasing_ForDoubleList(X_Vals, Y_Vals, 0, X_Vals.Count - 1)

                ' A repeated time after sorting stops the write with a warning; the header line is
                ' already written, so the closed file holds only that line.
                If Algorithms.DuplicatePresent(X_Vals) Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "Temperature"), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Temperature"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If


                Dim strTmp As String
                strTmp = ""
                Dim intCount As Integer
                intCount = 0
                For i = 0 To X_Vals.Count - 1
                    intCount = intCount + 1

                    strTmp = strTmp & X_Vals(i) & " "

                    If intCount = 10 Then
                        sw.WriteLine(strTmp)
                        strTmp = ""
                        intCount = 0
                    End If
                Next
                sw.WriteLine(strTmp)
                sw.WriteLine()

                sw.WriteLine("Data")
                sw.WriteLine()

                Dim strYValues As String
                strYValues = ""
                intCount = 0
                For i = 0 To X_Vals.Count - 1
                    intCount = intCount + 1
                    ' With ApplyCTOffset set, MaxCTOffset is added to every temperature on output,
                    ' e.g. -5 with an offset of 2 is written as -3; Y_Vals itself is not changed.
                    If CBC.ApplyCTOffset Then
                        strYValues = strYValues & (Y_Vals(i) + CBC.MaxCTOffset) & " "
                    Else
                        strYValues = strYValues & Y_Vals(i) & " "
                    End If

                    If intCount = 10 Then
                        sw.WriteLine(strYValues)
                        strYValues = ""
                        intCount = 0
                    End If
                Next
                sw.WriteLine(strYValues)

                Return True
            Else
                ' Reached when the dataset's temperature list is missing or empty.
                MessageBox.Show(GlobalSettings.Language.Translate("MissingTemperatureDataForDataset{param1}", CBC.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Temperature"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Temperature"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        Finally
            If Not (sw Is Nothing) Then
                sw.Close()
            End If

        End Try
    End Function

    ''' <summary>
    ''' Writes one column of a min/max temperature series to the file name given by the caller.
    ''' intMinMax = 0 selects the minimum temperatures with MinCTOffset, and any other value selects
    ''' the maximum temperatures with MaxCTOffset. Every record must have its minimum strictly below
    ''' its maximum. Unlike the plain temperature table, this writer makes no check for repeated
    ''' times.
    ''' </summary>
    Public Shared Function Write_CTDetailedTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal lngCBCIndex As Integer, ByVal strFileName As String, ByVal intMinMax As Integer, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

        Dim sw As System.IO.StreamWriter = Nothing

        Dim i As Integer

        Try

            Dim CBC As ClimateBC.Climate.CBC = Nothing
            Dim CT_MinMax_Data As ClimateBC.Climate.CT_MINMAX_DATA
            Dim intOrder As Integer

            If ClimateBC.Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngCBCIndex, intOrder, CBC) AndAlso Not CBC.CTMinMaxDataList Is Nothing AndAlso CBC.CTMinMaxDataList.Count > 0 Then

                ' A single record passes the non-empty test above but is still refused here.
                If CBC.CTMinMaxDataList.Count < 2 Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TemperatureDataMustHaveAtLeast2PointsForClimateDataset{param1}", CBC.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Temperature"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                sw = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)

                Dim m_lngNumLoopIterations As Integer

                ' The header written next assumes that all of these index-plus-one records are
                ' kept. That holds, because any failing record ends the whole write.
                m_lngNumLoopIterations = CBC.GetMaxVirtualCTDetailedIndex(True)

                sw.WriteLine("t " & m_lngNumLoopIterations + 1)

                Dim strTmp As String
                strTmp = ""
                Dim intCount As Integer
                intCount = 0

                Dim X_Vals As New ArrayList
                Dim Y_Vals As New ArrayList

                Dim blnUseCBCWhenRepeatingOptionSpecified As Boolean = False
                ' The repeat decision for this series follows its own CT min/max repeat flag, as
                ' the other climate tables use their own CT, RH or N-factor flag.
                If CBC.RepeatAllClimateData OrElse CBC.RepeatCTMinMaxData Then
                    blnUseCBCWhenRepeatingOptionSpecified = True
                End If

                For i = 0 To m_lngNumLoopIterations
                    CT_MinMax_Data = CBC.ReadVirtualCTDetailedTableRecord(i, True, blnUseCBCWhenRepeatingOptionSpecified)

                    X_Vals.Add(CT_MinMax_Data.Time)
                    ' When offsets are applied, the comparison uses the adjusted values. Example:
                    ' min 10 and max 12 with MinCTOffset 3 and MaxCTOffset 0 compares 13 >= 12 and
                    ' fails, while without offsets 10 < 12 passes. Equal values also fail.
                    If (CBC.ApplyCTOffset AndAlso CT_MinMax_Data.MinTemp + CBC.MinCTOffset >= CT_MinMax_Data.MaxTemp + CBC.MaxCTOffset) OrElse
                       (Not CBC.ApplyCTOffset AndAlso CT_MinMax_Data.MinTemp >= CT_MinMax_Data.MaxTemp) Then
                        MessageBox.Show(GlobalSettings.Language.Translate("AMinimumTemperatureDataPointIsNotLessThanTheMaximumTemperatureForTheClimateDataset{param1}", CBC.CBCName), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Temperature"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    Else
                        ' The raw temperature is stored and the offset is added only when writing,
                        ' so the check above and the output use the same adjusted values.
                        If intMinMax = 0 Then
                            Y_Vals.Add(CT_MinMax_Data.MinTemp)
                        Else
                            Y_Vals.Add(CT_MinMax_Data.MaxTemp)
                        End If
                    End If
                Next

                'Sort the data
                Algorithms.QuickSortIncreasing_ForSingleArray(X_Vals, Y_Vals, 0, X_Vals.Count - 1)

                ' Resets the row builder and counter before the x block, since they were declared
                ' before the read loop.
                strTmp = ""
                intCount = 0
                For i = 0 To X_Vals.Count - 1
                    intCount = intCount + 1

                    strTmp = strTmp & CStr(X_Vals.Item(i)) & " "

                    If intCount = 10 Then
                        sw.WriteLine(strTmp)
                        strTmp = ""
                        intCount = 0
                    End If
                Next
                sw.WriteLine(strTmp)
                sw.WriteLine()

                sw.WriteLine("Data")
                sw.WriteLine()

                Dim strYValues As String
                strYValues = ""
                intCount = 0
                For i = 0 To Y_Vals.Count - 1
                    intCount = intCount + 1

                    If CBC.ApplyCTOffset Then
                        If intMinMax = 0 Then
                            ' Each stored value is converted with CSng before the offset is added,
                            ' so the output has Single precision whatever type the record field
                            ' holds.
                            strYValues = strYValues & (CSng(Y_Vals(i)) + CBC.MinCTOffset) & " "
                        Else
                            strYValues = strYValues & (CSng(Y_Vals(i)) + CBC.MaxCTOffset) & " "
                        End If

                    Else
                        strYValues = strYValues & CSng(Y_Vals(i)) & " "

                    End If
                    If intCount = 10 Then
                        sw.WriteLine(strYValues)
                        strYValues = ""
                        intCount = 0
                    End If
                Next
                sw.WriteLine(strYValues)

                Return True
            Else
                ' Reached when the dataset's min/max temperature list is missing or empty.
                MessageBox.Show(GlobalSettings.Language.Translate("MissingTemperatureDataForDataset{param1}", CBC.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Temperature"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Temperature"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        Finally
            If Not (sw Is Nothing) Then
                sw.Close()
            End If

        End Try
    End Function

#End Region

#Region " Write the  Theoretical Relative Humidity table file"
    ''' <summary>
    ''' Writes the relative humidity table for the dataset at lngCBCIndex to
    ''' "&lt;ModelID&gt;_RHA_&lt;index&gt;.tbd". It follows the same lookup, two-record minimum,
    ''' reading, sorting and repeated-time steps as the temperature table, but every written value
    ''' is divided by 100.
    ''' </summary>
    Public Shared Function Write_RHATableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal lngCBCIndex As Integer, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

        Dim sw As System.IO.StreamWriter = Nothing
        Dim strFileName As String
        Dim i As Integer

        Try
            strFileName = svDataSource.ModelID & "_RHA_" & lngCBCIndex & ".tbd"

            Dim CBC As ClimateBC.Climate.CBC = Nothing
            Dim RHA_Data As ClimateBC.Climate.RHA_DATA
            Dim intOrder As Integer
            If ClimateBC.Climate.GetOneCBC(svDataSource.GlobalModelSettings.CBCList, lngCBCIndex, intOrder, CBC) AndAlso Not (CBC.RHADataList Is Nothing) AndAlso CBC.RHADataList.Count > 0 Then
                If CBC.RHADataList.Count < 2 Then
                    MessageBox.Show(GlobalSettings.Language.Translate("RelativeHumidityDataMustHaveAtLeast2PointsForClimateDataset{param1}", CBC.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "RH"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                sw = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)

                Dim m_lngNumLoopIterations As Integer

                m_lngNumLoopIterations = CBC.GetMaxVirtualRHAIndex(True)

                ' As in the temperature table, the count is the highest virtual index plus one,
                ' and it matches because every record read is kept.
                sw.WriteLine("t " & m_lngNumLoopIterations + 1)

                Dim X_Vals As New List(Of Double)
                Dim Y_Vals As New List(Of Double)

                Dim blnUseCBCWhenRepeatingOptionSpecified As Boolean = False
                If CBC.RepeatAllClimateData OrElse CBC.RepeatRHAData Then
                    blnUseCBCWhenRepeatingOptionSpecified = True
                End If
                For i = 0 To m_lngNumLoopIterations
                    RHA_Data = CBC.ReadVirtualRHATableRecord(i, True, blnUseCBCWhenRepeatingOptionSpecified)

                    X_Vals.Add(RHA_Data.Time)
                    Y_Vals.Add(CDbl(RHA_Data.RHA))
                Next

                'Sort the data
                Algorithms.QuickSortIncreasing_ForDoubleList(X_Vals, Y_Vals, 0, X_Vals.Count - 1)

                ' Unlike the N-factor table, repeated times are not filtered while reading, so any
                ' repeat reaches this check and stops the write after the header line.
                If Algorithms.DuplicatePresent(X_Vals) Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "RH"), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "RH"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                Dim strTmp As String
                strTmp = ""
                Dim intCount As Integer
                intCount = 0
                For i = 0 To X_Vals.Count - 1
                    intCount = intCount + 1

                    strTmp = strTmp & X_Vals(i) & " "

                    If intCount = 10 Then
                        sw.WriteLine(strTmp)
                        strTmp = ""
                        intCount = 0
                    End If
                Next
                sw.WriteLine(strTmp)
                sw.WriteLine()

                sw.WriteLine("Data")
                sw.WriteLine()

                Dim strYValues As String
                strYValues = ""
                intCount = 0
                For i = 0 To X_Vals.Count - 1
                    intCount = intCount + 1
                    If CBC.ApplyRHOffset Then
                        ' The offset is added before dividing by 100, e.g. RH 80 with MaxRHOffset
                        ' 5 is written as 0.85, and as 0.8 without the offset.
                        strYValues = strYValues & ((Y_Vals(i) + CBC.MaxRHOffset) / 100) & " "
                    Else
                        strYValues = strYValues & (Y_Vals(i) / 100) & " "
                    End If

                    If intCount = 10 Then
                        sw.WriteLine(strYValues)
                        strYValues = ""
                        intCount = 0
                    End If
                Next
                sw.WriteLine(strYValues)

                Return True
            Else
                ' Reached when the dataset's relative humidity list is missing or empty.
                MessageBox.Show(GlobalSettings.Language.Translate("MissingRelativeHumidityDataForDataset{param1}", CBC.CBCName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "RH"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "RH"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        Finally
            If Not (sw Is Nothing) Then
                sw.Close()
            End If

        End Try
    End Function

#End Region

End Class


End Namespace
