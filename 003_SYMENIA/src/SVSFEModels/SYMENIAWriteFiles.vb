' Writes plain-text table files into the model's input folder: variable-grid initial-condition
' tables, random-field tables, and hydraulic conductivity tables with their freezing-temperature
' reduction tables. Each public writer builds its path with Get_PDEInputFileWritePath and opens an
' overwriting StreamWriter. It then writes a header of a label and a count, the values in rows of
' about ten, and a "Data"/"DATA" block, and closes the writer in Finally. The axis and data
' helpers share the writer opened by Write_VGTableFile and must run in axis order before the data
' block. Problems are reported in a message box and returned as False rather than thrown.
Option Strict On
Option Explicit On
Option Infer Off


Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.EvneRa.Common.RFEM
Imports SYMENIA.SVSFEModels.SVHeat
Imports SYMENIA.SVSFEModels.SVHeat.theory
Imports SYMENIA.SYMENIAUtilities
Imports System.Text
Imports System.IO

Namespace SVSFEModels
    Partial Public Class SYMENIAWriteFiles

        ''' <summary>
        ''' The folder path and file name are joined with no separator added, so the folder string
        ''' must already end with one.
        ''' </summary>
        Public Shared Function Get_PDEInputFileWritePath(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal strFileName As String) As String

            Return svDataSource.GlobalModelSettings.Get_InputFolderPath & strFileName

        End Function

        ''' <summary>
        ''' The system type decides which axes are written: vertical 1D writes only Y, horizontal 1D
        ''' only X, 3D writes X, Y and Z with the 3D data, and every other type writes X and Y with
        ''' the 2D data. Each later step runs only if the previous one returned True, so the first
        ''' failure stops the file at that point.
        ''' </summary>
        Public Shared Function Write_VGTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal strFileName As String, ByVal theVGKey As Integer, ByVal strVarName As String, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

            Dim myFile As StreamWriter = Nothing
            Dim success As Boolean = False

            Try

                ' The file is created and truncated before the grid is looked up, so a later
                ' failure leaves a partly written file behind.
                myFile = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
                Dim aGridVar As SYMENIAInitialConditions.VARIABLE_GRID = svDataSource.InitialConditionSettings.Get_VariableGrid(theVGKey)

                ' The first helper call below overwrites this flag. A missing grid therefore
                ' surfaces as an exception from that helper, which the Catch reports.
                If Not IsNothing(aGridVar) Then success = True

                Select Case svDataSource.SystemType
                    Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V

                        ' The 2D data check multiplies the gridX and gridY counts even here. With
                        ' 5 Y lines and 1 X line, 5 data values are expected; with no X lines, the
                        ' product is 0 and only an empty data list passes.
                        success = WriteVGY(myFile, svDataSource, aGridVar, defaultMsgTitle, currentSection)
                        If success Then success = Write2DVGData(myFile, svDataSource, aGridVar, strVarName, defaultMsgTitle, currentSection)

                    Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H

                        success = WriteVGX(myFile, svDataSource, aGridVar, defaultMsgTitle, currentSection)
                        If success Then success = Write2DVGData(myFile, svDataSource, aGridVar, strVarName, defaultMsgTitle, currentSection)

                    Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION

                        success = WriteVGX(myFile, svDataSource, aGridVar, defaultMsgTitle, currentSection)
                        If success Then success = WriteVGY(myFile, svDataSource, aGridVar, defaultMsgTitle, currentSection)
                        If success Then success = WriteVGZ(myFile, svDataSource, aGridVar, defaultMsgTitle, currentSection)
                        If success Then success = Write3DVGData(myFile, svDataSource, aGridVar, strVarName, defaultMsgTitle, currentSection)


                    ' This branch also covers the axisymmetric type, for which the axis helpers
                    ' label the two axes R and Z instead of X and Y.
                    Case Else

                        success = WriteVGX(myFile, svDataSource, aGridVar, defaultMsgTitle, currentSection)
                        If success Then success = WriteVGY(myFile, svDataSource, aGridVar, defaultMsgTitle, currentSection)
                        If success Then success = Write2DVGData(myFile, svDataSource, aGridVar, strVarName, defaultMsgTitle, currentSection)

                End Select

                Return success

            Catch ex As Exception
                MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Initial Conditions", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                ' Closing in Finally runs on every exit, including the early Return of success, so
                ' buffered lines are flushed to disk.
                If Not (myFile Is Nothing) Then myFile.Close()
            End Try

        End Function

        ''' <summary>
        ''' Writes the header "X n" ("R n" for axisymmetric) and then the grid coordinates, ten per
        ''' line. For example, 23 lines give the header, two rows of 10, a row of 3 and a blank
        ''' line. The header is emitted inside the loop at i = 0, so an empty grid writes nothing
        ''' for this axis.
        ''' </summary>
        Public Shared Function WriteVGX(ByVal myFile As StreamWriter, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aGridVar As SYMENIAInitialConditions.VARIABLE_GRID, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

            Dim i As Integer
            Dim j As Integer
            Dim strData As String = ""

            For i = 0 To aGridVar.gridX.Count - 1

                If i = 0 Then
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                        myFile.WriteLine("R " & aGridVar.gridX.Count)
                    Else
                        myFile.WriteLine("X " & aGridVar.gridX.Count)
                    End If
                End If

                j = j + 1
                ' Concatenating a Double to text with & uses the current culture's number format.
                strData = strData & CDbl(aGridVar.gridX(i)) & " "
                If j = 10 Then
                    myFile.WriteLine(strData)
                    strData = ""
                    j = 0
                End If

            Next

            ' When the count is an exact multiple of ten, the remainder is empty, so this writes
            ' an empty row before the blank separator line.
            If aGridVar.gridX.Count > 0 Then

                myFile.WriteLine(strData)
                myFile.WriteLine()

                Return True

            Else

                ' An empty X grid returns False, and Write_VGTableFile then skips every later
                ' section.
                MessageBox.Show(GlobalSettings.Language.Translate("MissingXGridLines", Nothing, Nothing, Nothing, Nothing, Nothing), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Initial Conditions", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False

            End If

        End Function

        ''' <summary>
        ''' Same layout as WriteVGX for the second axis, which is labelled Z instead of Y for
        ''' axisymmetric models.
        ''' </summary>
        Public Shared Function WriteVGY(ByVal myFile As StreamWriter, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aGridVar As SYMENIAInitialConditions.VARIABLE_GRID, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

            Dim i As Integer
            Dim j As Integer
            Dim strData As String = ""

            For i = 0 To aGridVar.gridY.Count - 1

                If i = 0 Then
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                        myFile.WriteLine("Z " & aGridVar.gridY.Count)
                    Else
                        myFile.WriteLine("Y " & aGridVar.gridY.Count)
                    End If
                End If

                j = j + 1
                strData = strData & CDbl(aGridVar.gridY(i)) & " "
                If j = 10 Then
                    myFile.WriteLine(strData)
                    strData = ""
                    j = 0
                End If

            Next

            If aGridVar.gridY.Count > 0 Then
                myFile.WriteLine(strData)
                myFile.WriteLine()
                Return True
            Else

                MessageBox.Show(GlobalSettings.Language.Translate("MissingYGridLines", Nothing, Nothing, Nothing, Nothing, Nothing), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Initial Conditions", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False

            End If

        End Function

        ''' <summary>
        ''' The third axis is always labelled Z; only the 3D branch of Write_VGTableFile calls this.
        ''' </summary>
        Public Shared Function WriteVGZ(ByVal myFile As StreamWriter, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aGridVar As SYMENIAInitialConditions.VARIABLE_GRID, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

            Dim i As Integer
            Dim j As Integer
            Dim strData As String = ""

            For i = 0 To aGridVar.gridZ.Count - 1

                If i = 0 Then
                    myFile.WriteLine("Z " & aGridVar.gridZ.Count)
                End If

                j = j + 1
                strData = strData & CDbl(aGridVar.gridZ(i)) & " "
                If j = 10 Then
                    myFile.WriteLine(strData)
                    strData = ""
                    j = 0
                End If

            Next

            If aGridVar.gridZ.Count > 0 Then
                myFile.WriteLine(strData)
                myFile.WriteLine()
                Return True
            Else

                MessageBox.Show(GlobalSettings.Language.Translate("MissingZGridLines", Nothing, Nothing, Nothing, Nothing, Nothing), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Initial Conditions", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False

            End If

        End Function

        ''' <summary>
        ''' Writes the grid values only when their count equals X lines times Y lines. For example,
        ''' 4 by 3 lines need exactly 12 values. Values go out in list order, ten per row, under
        ''' "DATA" or "DATA { name }" when a variable name is given. No blank line follows, unlike
        ''' the axis blocks.
        ''' </summary>
        Public Shared Function Write2DVGData(ByVal myFile As StreamWriter, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aGridVar As SYMENIAInitialConditions.VARIABLE_GRID, ByVal strVarName As String, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

            Dim i As Integer
            Dim j As Integer
            Dim aVG_DataVal As SYMENIAInitialConditions.DATA_VALUE
            Dim strData As String = ""

            If aGridVar.dataValueList.Count = aGridVar.gridX.Count * aGridVar.gridY.Count Then

                For i = 0 To aGridVar.dataValueList.Count - 1

                    aVG_DataVal = CType(aGridVar.dataValueList.Item(i), SYMENIAInitialConditions.DATA_VALUE)

                    If i = 0 Then
                        If strVarName <> "" Then
                            myFile.WriteLine("DATA { " & strVarName & " }")
                        Else
                            myFile.WriteLine("DATA")
                        End If
                    End If

                    j = j + 1
                    strData = strData & aVG_DataVal.Value & " "
                    If j = 10 Then
                        myFile.WriteLine(strData)
                        strData = ""
                        j = 0
                    End If

                Next

                myFile.WriteLine(strData)
                strData = ""

                Return True

            Else

                ' A count mismatch writes no data block, but the axis blocks already written stay
                ' in the file.
                MessageBox.Show(GlobalSettings.Language.Translate("TR_ErrorWithTheinitialConditionsData", Nothing, Nothing, Nothing, Nothing, Nothing), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Initial Conditions", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False

            End If

        End Function

        ''' <summary>
        ''' Same as Write2DVGData, but the value count must equal the product of all three axis
        ''' counts; 3 by 2 by 2 lines need 12 values.
        ''' </summary>
        Public Shared Function Write3DVGData(ByVal myFile As StreamWriter, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aGridVar As SYMENIAInitialConditions.VARIABLE_GRID, ByVal strVarName As String, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

            Dim i As Integer
            Dim j As Integer
            Dim aVG_DataVal As SYMENIAInitialConditions.DATA_VALUE
            Dim strData As String = ""

            If aGridVar.dataValueList.Count = aGridVar.gridX.Count * aGridVar.gridY.Count * aGridVar.gridZ.Count Then

                For i = 0 To aGridVar.dataValueList.Count - 1

                    aVG_DataVal = CType(aGridVar.dataValueList.Item(i), SYMENIAInitialConditions.DATA_VALUE)

                    If i = 0 Then
                        If strVarName <> "" Then
                            myFile.WriteLine("DATA { " & strVarName & " }")
                        Else
                            myFile.WriteLine("DATA")
                        End If
                    End If

                    j = j + 1
                    strData = strData & aVG_DataVal.Value & " "
                    If j = 10 Then
                        myFile.WriteLine(strData)
                        strData = ""
                        j = 0
                    End If

                Next

                myFile.WriteLine(strData)
                strData = ""

                Return True

            Else

                ' Unlike the other messages, this text is shown as a literal key rather than
                ' passed through the translator.
                MessageBox.Show("SomethingIsWrongWithVGData", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Initial Conditions", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False

            End If

        End Function

        ''' <summary>
        ''' Writes a random-field table from regular cell spacing. Each axis lists a leading 0
        ''' followed by the cell centres xMin + dx*i + dx/2. With nGridX = 3, xMin = 0 and dx = 2,
        ''' this gives "X 4" and "0 1 3 5". Values are log10-transformed when the method is
        ''' LogNormal.
        ''' </summary>
        Public Shared Function Write_RFEMTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aRFP As RandomField_Parameters, ByVal strFileName As String, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

            Dim myFile As StreamWriter = Nothing
            Dim i, j, cnt As Integer
            Dim stbld As New StringBuilder(150)

            Try

                If Not (aRFP Is Nothing) Then
                    ' The file is opened only after the null check, so a missing parameter object
                    ' leaves any existing file untouched.
                    myFile = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)

                    'Write x gridlines
                    myFile.WriteLine("X " & (aRFP.nGridX + 1))
                    stbld.Remove(0, stbld.Length)
                    cnt = 0
                    stbld.Append("0 ")
                    ' The count starts at 1 because the leading zero fills the first slot, so the
                    ' first row holds the zero plus nine centres.
                    cnt = 1
                    For i = 0 To aRFP.nGridX - 1
                        cnt = cnt + 1
                        stbld.Append((aRFP.xMin + aRFP.dx * i + aRFP.dx / 2))
                        stbld.Append(" ")

                        If cnt >= 10 Then
                            myFile.WriteLine(stbld.ToString)
                            stbld.Remove(0, stbld.Length)
                            cnt = 0
                        End If

                    Next

                    ' No blank line follows the X block, while the Y block below is followed by
                    ' one.
                    myFile.WriteLine(stbld.ToString)

                    'Write y gridlines
                    myFile.WriteLine("Y " & (aRFP.nGridY + 1))
                    stbld.Remove(0, stbld.Length)
                    cnt = 0
                    stbld.Append("0 ")
                    cnt = 1
                    For i = 0 To aRFP.nGridY - 1
                        cnt = cnt + 1
                        stbld.Append((aRFP.yMin + aRFP.dy * i + aRFP.dy / 2))
                        stbld.Append(" ")

                        If cnt >= 10 Then
                            myFile.WriteLine(stbld.ToString)
                            stbld.Remove(0, stbld.Length)
                            cnt = 0
                        End If

                    Next

                    myFile.WriteLine(stbld.ToString)
                    myFile.WriteLine()

                    'Data
                    myFile.WriteLine("Data")
                    myFile.WriteLine()
                    stbld.Remove(0, stbld.Length)
                    cnt = 0
                    ' The count starts at 1 to account for the Parafld(0, 0) value appended just
                    ' below, before the loops.
                    cnt = 1

                    ' Parafld(0, 0) is appended here and again when the loops reach i = 0, j = 0.
                    ' The first cell therefore appears twice, and the data block holds
                    ' nGridX*nGridY + 1 values.
                    If aRFP.method = DISTRIBUTION_METHOD_RFEM.LogNormal Then
                        ' Log10 of a zero or negative value yields -Infinity or NaN, which is
                        ' written as text without any check.
                        stbld.Append(Math.Log10(aRFP.Parafld(0, 0)))
                    Else
                        stbld.Append((aRFP.Parafld(0, 0)))
                    End If
                    stbld.Append(" ")

                    ' Rows run over y in the outer loop and x in the inner loop, so the x index
                    ' varies fastest. Parafld is indexed as (x, y).
                    For i = 0 To aRFP.nGridY - 1

                        For j = 0 To aRFP.nGridX - 1

                            cnt = cnt + 1

                            If aRFP.method = DISTRIBUTION_METHOD_RFEM.LogNormal Then
                                'Log10 Transformation
                                stbld.Append(Math.Log10(aRFP.Parafld(j, i)))
                            Else
                                stbld.Append((aRFP.Parafld(j, i)))
                            End If

                            stbld.Append(" ")

                            If cnt >= 10 Then
                                myFile.WriteLine(stbld.ToString)
                                stbld.Remove(0, stbld.Length)
                                cnt = 0
                            End If

                        Next

                    Next

                    myFile.WriteLine(stbld.ToString)

                Else
                    MessageBox.Show(GlobalSettings.Language.Translate("ThereIsNoRFEMDataToWrite", Nothing, Nothing, Nothing, Nothing, Nothing), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "RFEM", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

            Catch ex As Exception
                MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "RFEM", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                If Not (myFile Is Nothing) Then myFile.Close()
            End Try

            ' Reached only after the Try completes normally, with the file already closed by
            ' Finally.
            Return True

        End Function

        ''' <summary>
        ''' Writes a user-specified field table. Unlike the random-field overload, the headers give
        ''' exactly nGridX and nGridY, there is no leading 0, and no first value is repeated. With
        ''' nGridX = 2, xMin = 0 and dx = 1, this gives "X 2" and "0.5 1.5". The data block holds
        ''' nGridX*nGridY values with x varying fastest.
        ''' </summary>
        Public Shared Function Write_RFEMTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aUSP As UserSpecifiedField_Parameters, ByVal strFileName As String, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

            Dim myFile As StreamWriter = Nothing
            Dim i, j, cnt As Integer
            Dim stbld As New StringBuilder(150)

            Try

                If Not (aUSP Is Nothing) Then
                    myFile = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)

                    'Write x gridlines
                    myFile.WriteLine("X " & aUSP.nGridX)
                    stbld.Remove(0, stbld.Length)
                    cnt = 0
                    For i = 0 To aUSP.nGridX - 1
                        cnt = cnt + 1
                        stbld.Append(aUSP.xMin + aUSP.dx * i + aUSP.dx / 2)
                        stbld.Append(" ")

                        If cnt >= 10 Then
                            myFile.WriteLine(stbld.ToString)
                            stbld.Remove(0, stbld.Length)
                            cnt = 0
                        End If

                    Next

                    myFile.WriteLine(stbld.ToString)

                    'Write y gridlines
                    myFile.WriteLine("Y " & aUSP.nGridY)
                    stbld.Remove(0, stbld.Length)
                    cnt = 0
                    For i = 0 To aUSP.nGridY - 1
                        cnt = cnt + 1
                        stbld.Append(aUSP.yMin + aUSP.dy * i + aUSP.dy / 2)
                        stbld.Append(" ")

                        If cnt >= 10 Then
                            myFile.WriteLine(stbld.ToString)
                            stbld.Remove(0, stbld.Length)
                            cnt = 0
                        End If

                    Next

                    myFile.WriteLine(stbld.ToString)
                    myFile.WriteLine()

                    'Data
                    myFile.WriteLine("Data")
                    myFile.WriteLine()
                    stbld.Remove(0, stbld.Length)
                    cnt = 0

                    For i = 0 To aUSP.nGridY - 1

                        For j = 0 To aUSP.nGridX - 1

                            cnt = cnt + 1

                            ' The LogNormal choice is checked per value, so every cell in the
                            ' table uses the same transform.
                            If aUSP.method = DISTRIBUTION_METHOD_RFEM.LogNormal Then
                                'Log10 Transformation
                                stbld.Append(Math.Log10(aUSP.Parafld(j, i)))
                            Else
                                stbld.Append(aUSP.Parafld(j, i))
                            End If
                            stbld.Append(" ")

                            If cnt >= 10 Then
                                myFile.WriteLine(stbld.ToString)
                                stbld.Remove(0, stbld.Length)
                                cnt = 0
                            End If

                        Next

                    Next

                    myFile.WriteLine(stbld.ToString)

                Else
                    MessageBox.Show(GlobalSettings.Language.Translate("ThereIsNoRFEMDataToWrite", Nothing, Nothing, Nothing, Nothing, Nothing), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "RFEM", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

            Catch ex As Exception
                MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "RFEM", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                If Not (myFile Is Nothing) Then myFile.Close()
            End Try

            Return True

        End Function

        ''' <summary>
        ''' Writes a hydraulic conductivity table from paired suction (x) and conductivity (y)
        ''' lists. When the heat module is active and the soil uses the SWCC reduction method, the
        ''' freezing reduction table is written first. At least two points are required, the header
        ''' label depends on whether air flow is modelled, and the points are written sorted,
        ''' negated and reversed.
        ''' </summary>
        Public Shared Function Write_PermTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As OneSoil, ByVal x_values As List(Of Double), ByVal y_values As List(Of Double), ByVal strFileName As String, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

            Dim myFile As StreamWriter = Nothing

            Try

                If svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT) Then
                    If aSoil.SoilSettings_SVHeat.SoilPermReductProperties.PermReductionMethod = Materials.SVHeat.PERM_REDUCTION_METHOD.swccMethod Then
                        ' The reduction file name is built from the model ID and the soil's
                        ' variable name, so each soil gets its own file.
                        Dim reductStrFileName As String = svDataSource.ModelID & "_" & aSoil.GetSoilVarName & "_k_reduct.tbd"
                        ' The result is ignored, so a failed reduction table shows only its own
                        ' message and this table is still written. The lists are passed before the
                        ' sort below; the called method copies the conductivity list and builds
                        ' its own temperature list, so neither list is reordered by it.
                        Write_PermReductionTableFile(svDataSource, aSoil, x_values, y_values, reductStrFileName, defaultMsgTitle, currentSection)
                    End If
                End If

                If x_values.Count > 1 Then

                    ' The header is written before the sort, duplicate and positivity checks. A
                    ' later rejection still leaves this overwritten, partial file behind.
                    myFile = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)

                    If svDataSource.HasSVAirFlow() Then

                        'Write the number of x-data rows
                        myFile.WriteLine("msuc " & x_values.Count)

                    Else

                        'Write the number of x-data rows
                        myFile.WriteLine("uw " & x_values.Count)

                    End If

                    Dim aLine As String = ""
                    Dim cnt As Integer = 0

                    'We need to sort the values
                    Algorithms.QuickSortIncreasing_ForDoubleList(x_values, y_values, 0, x_values.Count - 1) 'Sort the data list in increasing data values in x direction

                    ' Any repeated suction rejects the whole table; only the header has been
                    ' written at this point.
                    If Algorithms.DuplicatePresent(x_values) = True Then
                        MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "k", Nothing, Nothing, Nothing, Nothing) & Environment.NewLine & Environment.NewLine & aSoil.SoilName, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "k", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    End If

                    'Write out the X values
                    For i As Integer = x_values.Count - 1 To 0 Step -1

                        cnt = cnt + 1
                        aLine = aLine & CStr(x_values(i) * -1) & " "

                        If cnt = 10 Then
                            myFile.WriteLine(aLine)
                            aLine = ""
                            cnt = 0
                        End If

                    Next

                    'Finalise the x-value list
                    myFile.WriteLine(aLine)

                    'Write out the DATA directive
                    myFile.WriteLine()
                    myFile.WriteLine("Data")
                    myFile.WriteLine()

                    'Write out the K-values
                    aLine = ""
                    cnt = 0

                    For i As Integer = x_values.Count - 1 To 0 Step -1

                        ' Conductivities are checked while they are written. A non-positive value
                        ' midway leaves an incomplete data block in the file, which Finally still
                        ' closes.
                        If y_values(i) <= 0 Then
                            MessageBox.Show(GlobalSettings.Language.Translate("HydraulicConductivityCurveKValuesMustBeGreaterThan0ForMaterial'{param1}'", aSoil.SoilName, Nothing, Nothing, Nothing, Nothing) & "'!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "k", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return False
                        End If

                        cnt = cnt + 1
                        ' The k values are written in the same reversed order as the x values, so
                        ' the nth k pairs with the nth written x.
                        aLine = aLine & CStr(y_values(i)) & " "

                        If cnt = 10 Then
                            myFile.WriteLine(aLine)
                            aLine = ""
                            cnt = 0
                        End If

                    Next

                    'Finalise the k-value list
                    myFile.WriteLine(aLine)

                    Return True

                Else
                    ' With fewer than two points, no file is created or overwritten.
                    MessageBox.Show(GlobalSettings.Language.Translate("HydraulicConductivityCurveMustHaveAtLeast2PointsForMaterial'{param1}'", aSoil.SoilName, Nothing, Nothing, Nothing, Nothing) & "'!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "k", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False

                End If

            Catch ex As Exception
                MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "k", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                If Not (myFile Is Nothing) Then myFile.Close()
            End Try

        End Function

        ''' <summary>
        ''' Builds a freezing reduction table by turning each suction into a temperature (suction
        ''' divided by the freezing depression) and pairing it with the matching conductivity.
        ''' Temperatures are negated, written in reverse, and converted to Fahrenheit for imperial
        ''' units. At least two points are required.
        ''' </summary>
        Public Shared Function Write_PermReductionTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As OneSoil, ByVal suctionDataList As List(Of Double), ByVal hydroConductivityDataList As List(Of Double), ByVal strFileName As String, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

            Dim myFile As StreamWriter = Nothing
            Dim strData2 As String
            Dim freezingTempList As New List(Of Double)
            ' This call sits outside the Try, so an exception here goes to the caller without a
            ' message box.
            Dim freezingDepresstion As Double = ClapeyronEquation.GetFreezingDepression(svDataSource)

            Try

                If suctionDataList.Count < 2 Then
                    MessageBox.Show(GlobalSettings.Language.Translate("HydraulicConductivityCurveMustHaveAtLeast2PointsForMaterial'{param1}'", aSoil.SoilName, Nothing, Nothing, Nothing, Nothing) & "'!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "k", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                'Create temperature and its corresponding k-values
                For index As Integer = 0 To suctionDataList.Count - 1
                    Dim aSuction As Double = suctionDataList.Item(index)
                    ' For example, a freezing depression of 50 turns a suction of 100 into T = 2,
                    ' which is written as -2. A zero depression gives infinite temperatures.
                    Dim T As Double = aSuction / freezingDepresstion
                    freezingTempList.Add(T)
                Next

                myFile = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)

                'Write the number of x-data rows
                myFile.WriteLine("Te " & freezingTempList.Count)

                Dim aLine As String = ""

                'We need to sort the values
                hydroConductivityDataList = New List(Of Double)(hydroConductivityDataList)
                Algorithms.QuickSortIncreasing_ForDoubleList(freezingTempList, hydroConductivityDataList, 0, freezingTempList.Count - 1) 'Sort the data list in increasing data values in x direction

                ' Different suctions cannot map to the same temperature unless the depression is
                ' zero or infinite, so this mainly catches repeated suctions.
                If Algorithms.DuplicatePresent(freezingTempList) = True Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "Te", Nothing, Nothing, Nothing, Nothing) & Environment.NewLine & Environment.NewLine & aSoil.SoilName, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Te", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                'Write out the X values
                For i As Integer = freezingTempList.Count - 1 To 0 Step -1

                    Dim temp As Double = freezingTempList(i) * -1
                    If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                        ' The value is converted after negation; -2 °C becomes 1.8 × -2 + 32 =
                        ' 28.4 °F.
                        temp = (1.8 * temp) + 32
                    End If
                    aLine = aLine & CStr(temp) & " "

                    ' Rows break after indices that are multiples of ten, not after every ten
                    ' values. With 25 points, the first row holds indices 24 to 20 (5 values),
                    ' then 19 to 10, then 9 to 0. With 21 points, the first row holds a single
                    ' value.
                    If i > 0 AndAlso i Mod 10 = 0 Then
                        myFile.WriteLine(aLine)
                        aLine = ""
                    End If

                Next

                'Finalise the x-value list
                myFile.WriteLine(aLine)

                'Write out the DATA directive
                myFile.WriteLine()
                myFile.WriteLine("Data")
                myFile.WriteLine()

                'Write out the K-values
                strData2 = ""

                For i As Integer = freezingTempList.Count - 1 To 0 Step -1

                    ' As in Write_PermTableFile, a non-positive conductivity stops writing midway
                    ' and returns False after the temperature block is already complete.
                    If hydroConductivityDataList(i) <= 0 Then
                        MessageBox.Show(GlobalSettings.Language.Translate("HydraulicConductivityCurveKValuesMustBeGreaterThan0ForMaterial'{param1}'", aSoil.SoilName, Nothing, Nothing, Nothing, Nothing) & "'!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "k", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    End If

                    strData2 = strData2 & CStr(hydroConductivityDataList(i)) & " "

                    ' The same index rule as the temperature rows keeps each k row aligned with
                    ' its temperature row.
                    If i > 0 AndAlso i Mod 10 = 0 Then
                        myFile.WriteLine(strData2)
                        strData2 = ""
                    End If

                Next

                'Finalise the k-value list
                myFile.WriteLine(strData2)

                Return True

            Catch ex As Exception
                MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "k", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Finally
                If Not (myFile Is Nothing) Then myFile.Close()
            End Try

        End Function

    End Class

End Namespace
