' Reads a plot's output text files and turns them into paired lists of x values (time, distance or
' step) and y values for comparison. getActualAnswer first gets the plot's file list from
' Get_TXTFileName. It then hands each file to getActualAnswerFor1File, or, for FEHM volume plots,
' to getActualAnswerFromFEHMOutputFile and ReadFEHMData. These readers append into the caller's
' ByRef ArrayLists, which therefore build up across files. Each reader parses a temporary copy of
' its file under a thread culture with a fresh NumberFormatInfo, and restores the culture saved in
' the Shared userCulture field in its Finally block.
Option Strict On
Imports System.Globalization.CultureInfo
Imports System.IO
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.Model


Namespace SVSFEModels
''' <summary>
''' Its only state is _blnTimeStep and the Shared userCulture. The public entry points are
''' getActualAnswer and Get_TXTFileName, and every private method is reached from getActualAnswer.
''' </summary>
Public Class ReadPlotTXTFile
    ''' <summary>
    ''' Holds the culture captured at the start of each file read. Being Shared, it is one slot for
    ''' all instances, and the Finally blocks restore the thread culture from it whenever it is not
    ''' Nothing.
    ''' </summary>
    Private Shared userCulture As Globalization.CultureInfo
    ''' <summary>
    ''' Set by ReadFEHMData once a line starting with VARIABLES has been seen, after which every
    ''' later line is parsed as a fixed-width data row. It is reset to False at the start of each
    ''' ReadFEHMData call.
    ''' </summary>
    Private _blnTimeStep As Boolean = False
#Region "Read Data File to get analysis answer to compare with FRACTAL results "
    ''' <summary>
    ''' Returns True when at least one value was collected, and puts the last collected value in
    ''' dblValue; the series itself is left in the ByRef lists. When blnReadLastElevOnly is False,
    ''' intElevationSpecificIndex picks one step file for an elevation plot and must equal a key
    ''' produced by Get_TXTFileName.
    ''' </summary>
    Public Function getActualAnswer(ByVal strFilePath As String, ByVal blnReverse As Boolean, ByVal objSYMENIAModel As LanroRenModel, ByVal aPlot As GeneralDEF.PLOT_SETTINGS, ByRef cal_values_alt As ArrayList, ByRef cal_times_alt As ArrayList, ByRef cal_elevtimes As ArrayList, Optional ByVal aPoint As OneRegionPoint = Nothing, Optional ByVal blnReadLastElevOnly As Boolean = False, Optional ByRef dblValue As Double = 0, Optional ByVal intElevationSpecificIndex As Integer = 1) As Boolean

        Dim blnDataFound As Boolean
        Dim intIndex As Integer
        Dim strFileNameArray As New List(Of KeyValuePair(Of Integer, String))
        Dim strActualFileName As String = ""
        Dim thePlotSteps As New ArrayList
        Dim intColIndex As Integer
        ' thePlotSteps and intColIndex are computed once here and used for every file read below;
        ' intColIndex selects the column for grouped plots and the entry for report plots.
        Call GeneralCode.Get_StepArray(objSYMENIAModel, aPlot, thePlotSteps) 'Get plot step arrays for plot series options through the step array.
        intColIndex = GeneralCode.Get_ColumnIndexGroupPlot(objSYMENIAModel.svFEModelDataSource.OutputSettings.PlotSettingList, aPlot, objSYMENIAModel.svFEModelDataSource)
        Dim intIndex2 As Integer = 1
        ' intIndex2 is the highest step number that Get_TXTFileName probes for. For FEFLOW it is
        ' the number of step entries; otherwise it is the last entry's value, or 1 when the array
        ' is empty. For example, steps 1, 2, 5 give 3 for FEFLOW and 5 for any other solver.
        If objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEFLOW Then intIndex2 = thePlotSteps.Count Else If thePlotSteps.Count > 0 Then intIndex2 = CInt(thePlotSteps(thePlotSteps.Count - 1))
        ' FEHM volume plots read the model-ID global history file instead of a plot text file. Key
        ' 0 is only a placeholder, since this file is later taken by position, not by key.
        If objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEHM AndAlso aPlot.PlotType = PLOT_TYPES.Volume_Area Then
            strFileNameArray.Add(New KeyValuePair(Of Integer, String)(0, objSYMENIAModel.svFEModelDataSource.ModelID & "_glob_his.dat"))
        Else
            ' Get_TXTFileName assigns a new list to this ByRef argument, so afterwards
            ' strFileNameArray holds only the files it found, in ascending step order.
            Call Get_TXTFileName(objSYMENIAModel, strFilePath, intIndex2, aPlot, strFileNameArray)
        End If

        ' Reads only the final entry, which is the highest step because Get_TXTFileName adds steps
        ' in ascending order. When no file was found, nothing is read and the lists are not
        ' cleared, so dblValue below reflects whatever the caller passed in.
        If blnReadLastElevOnly AndAlso aPlot.TypeIndex = PLOT_INDEX.ELEVATION Then
            If strFileNameArray.Count > 0 Then
                cal_values_alt.Clear()
                cal_times_alt.Clear()
                cal_elevtimes.Clear()
                strActualFileName = strFileNameArray(strFileNameArray.Count - 1).Value
                Call getActualAnswerFor1File(strFilePath, strActualFileName, objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.TransientProblem, blnReverse, objSYMENIAModel.svFEModelDataSource.OutputSettings, aPlot, intColIndex, cal_values_alt, cal_times_alt, cal_elevtimes, aPoint)
            End If
        Else If Not blnReadLastElevOnly AndAlso aPlot.TypeIndex = PLOT_INDEX.ELEVATION Then
            ' The lists are not cleared in this branch, so rows from the one matching file are
            ' appended to whatever the caller passed in. When no key matches, nothing is read.
            For intIndex = 0 To strFileNameArray.Count - 1
                If strFileNameArray(intIndex).Key = intElevationSpecificIndex Then
                    strActualFileName = strFileNameArray(intIndex).Value
                    Call getActualAnswerFor1File(strFilePath, strActualFileName, objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.TransientProblem, blnReverse, objSYMENIAModel.svFEModelDataSource.OutputSettings, aPlot, intColIndex, cal_values_alt, cal_times_alt, cal_elevtimes, aPoint)
                    Exit For
                End If
            Next
        Else
            ' All other plots start from empty lists and append every file in turn, so a
            ' multi-step report produces one combined series in file order.
            cal_values_alt.Clear()
            cal_times_alt.Clear()
            cal_elevtimes.Clear()
            If objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEHM AndAlso aPlot.PlotType = PLOT_TYPES.Volume_Area Then
                ' Index 0 exists here because the same solver and plot-type condition added the
                ' history file name above.
                getActualAnswerFromFEHMOutputFile(strFilePath, objSYMENIAModel.svFEModelDataSource, strFileNameArray(0).Value, objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.TransientProblem, blnReverse, aPlot, intColIndex, cal_values_alt, cal_times_alt)
            Else
                For intIndex = 0 To strFileNameArray.Count - 1
                    strActualFileName = strFileNameArray(intIndex).Value
                    Call getActualAnswerFor1File(strFilePath, strActualFileName, objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.TransientProblem, blnReverse, objSYMENIAModel.svFEModelDataSource.OutputSettings, aPlot, intColIndex, cal_values_alt, cal_times_alt, cal_elevtimes, aPoint)
                Next
            End If
        End If
        ' dblValue is the last value in the combined lists, that is, from the last file that added
        ' one. The return values of the per-file readers are ignored; only the lists they fill
        ' matter.
        If cal_values_alt.Count > 0 Then
            dblValue = CDbl(cal_values_alt(cal_values_alt.Count - 1))
            blnDataFound = True
        Else
            blnDataFound = False
        End If
        Return blnDataFound
    End Function

    ''' <summary>
    ''' Reads one plot text file and appends its rows to the ByRef lists. Report plots gather name =
    ''' value lines across the base file and its page files, then add the single point chosen by
    ''' colIndex. All other plots parse comma-separated rows that follow a header line containing a
    ''' closing brace. Returns the last value of cal_values_alt (possibly from an earlier file,
    ''' since the list is shared), or Double.MinValue when the folder or file is missing or an
    ''' exception is caught.
    ''' </summary>
    Private Function getActualAnswerFor1File(ByVal strFilePath As String, ByVal strFileName As String, ByVal SystemType As GeneralDEF.SYSTEM_TYPE, ByVal blnTransient As Boolean, ByVal blnReverse As Boolean, ByVal outputSettings As SYMENIAOutputSettings, ByVal aPlot As GeneralDEF.PLOT_SETTINGS, ByVal colIndex As Integer, _
ByRef cal_values_alt As ArrayList, ByRef cal_times_alt As ArrayList, ByRef cal_elevtimes As ArrayList, Optional ByVal aPoint As OneRegionPoint = Nothing) As Double
        ' A new temporary file is created per call, and the Finally block deletes whichever temp
        ' path strTempFileName holds at that point.
        Dim strTempFileName As String = System.IO.Path.GetTempFileName
        Dim fsSourceFile As FileStream = Nothing

        Dim srSourceFile As StreamReader = Nothing
        Dim strLine As String = ""
        Dim tempList As ArrayList
        Dim blnGroupPlot As Boolean


        Dim arrTime As New ArrayList
        Dim arrValue As New ArrayList

        ' dblTime is the step value attached to elevation rows. Steady-state files start at 1 and
        ' transient files at 0, until a Stage, Strength Reduction Factor or Time line sets it.
        Dim dblTime As Double = 0
        If Not blnTransient Then
            dblTime = 1
        End If

        Dim groupFiles As New ArrayList 'Changes for Group i.e page format

        Try

            ' CDbl and IsNumeric follow the thread culture. A culture clone given a new
            ' NumberFormatInfo uses the invariant number format with a period decimal separator,
            ' so files parse the same under any user locale.
            userCulture = Globalization.CultureInfo.CurrentCulture
            Dim newCulture As System.Globalization.CultureInfo = CType(System.Threading.Thread.CurrentThread.CurrentCulture.Clone(), System.Globalization.CultureInfo)
            newCulture.NumberFormat = New System.Globalization.NumberFormatInfo()
            System.Threading.Thread.CurrentThread.CurrentCulture = newCulture


            ' Both checks return Double.MinValue without touching the output lists. The copy below
            ' joins strFilePath and strFileName directly, so strFilePath must end with a directory
            ' separator.
            If Not Directory.Exists(strFilePath) Then
                Return Double.MinValue
            End If

            Dim di As DirectoryInfo = New DirectoryInfo(strFilePath)
            'check whether file exists-if not can't get actual answer for these series
            If di.GetFiles(strFileName, SearchOption.TopDirectoryOnly).Length = 0 Then
                Return Double.MinValue
            End If

            'note: strFileName includes extension while txtPlotFile.FileName.txt(Output file) does not include extension
            File.Copy(strFilePath + strFileName, strTempFileName, True)

            ' The stream is opened on the temporary copy, so only the copy, not the source file,
            ' is held open while parsing.
            fsSourceFile = New FileStream(strTempFileName, FileMode.Open, FileAccess.Read)
            srSourceFile = New StreamReader(fsSourceFile)


            ''**********************************************************************
            '' Read Report Plots
            ''**********************************************************************
            If aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.REPORT Then

                ' The first report file is closed and deleted at once because the page files below
                ' reuse the same stream and temp-name variables; the Finally block only sees the
                ' last pair.
                populateReportVerificationData(srSourceFile, aPlot, blnTransient, arrTime, arrValue)
                If srSourceFile IsNot Nothing Then
                    srSourceFile.Close()
                End If
                If fsSourceFile IsNot Nothing Then
                    fsSourceFile.Close()
                End If
                If strTempFileName <> "" Then
                    If System.IO.File.Exists(strTempFileName) Then
                        System.IO.File.Delete(strTempFileName)
                    End If
                End If

                Dim strPageFieldName As String
                'aplot.plotgroup will be non-null and empty("") only for report type since group defined through Find option
                If Not IsNothing(aPlot.PlotGroup) AndAlso Not aPlot.PlotGroup = "" Then
                    strPageFieldName = GeneralCode.FileNameChrReplace(aPlot.PlotGroup)
                Else
                    strPageFieldName = GeneralCode.FileNameChrReplace(aPlot.Title)
                End If

                ' aFileName is the file name with the page field removed; for example,
                ' Report_3.txt with field Report gives _3.txt. The search string pairs a pattern
                ' using one ? with one using ??, covering one- and two-digit page numbers such as
                ' Report (Page 2)_3.txt and Report (Page 12)_3.txt.
                Dim aFileName As String = strFileName.Replace(strPageFieldName, "")
                Dim theFiles As String() = GeneralCode.getFilesWithMultipleSearchPatterns(strFilePath, "*" + strPageFieldName + " (Page ?)" + aFileName + " | *" + strPageFieldName + " (Page ??)" + aFileName, IO.SearchOption.TopDirectoryOnly)
                ' Pages are looked for in numeric order from 2, and with three matching files
                ' pages 2, 3 and 4 are sought. Values from page 2 therefore precede page 3 in
                ' arrTime and arrValue, and a page number with no file is simply skipped.
                If theFiles IsNot Nothing Then
                    'page count loop starts with 2 since page 1 is already read
                    For intPageCount As Integer = 2 To 2 + theFiles.Count - 1
                        For aFileCount As Integer = 0 To theFiles.Count - 1
                            ' A file matches only when it contains both the step suffix and the
                            ' page text, and the inner loop stops at the first match, so each page
                            ' number reads at most one file.
                            If theFiles(aFileCount).Contains(aFileName) AndAlso theFiles(aFileCount).Contains("Page " & intPageCount) Then
                                strTempFileName = System.IO.Path.GetTempFileName
                                'note: strFileName includes extension while txtPlotFile.FileName.txt(Output file) does not include extension
                                File.Copy(theFiles(aFileCount), strTempFileName, True)

                                fsSourceFile = New FileStream(strTempFileName, FileMode.Open, FileAccess.Read)
                                srSourceFile = New StreamReader(fsSourceFile)

                                populateReportVerificationData(srSourceFile, aPlot, blnTransient, arrTime, arrValue)
                                srSourceFile.Close()
                                fsSourceFile.Close()
                                If System.IO.File.Exists(strTempFileName) Then
                                    System.IO.File.Delete(strTempFileName)
                                End If
                                Exit For 'for aFileCount
                            End If
                        Next
                    Next intPageCount
                End If


                ' Only one point is reported: the entry at colIndex among all name = value lines
                ' collected across the pages, used as a zero-based index before the increment
                ' below. For example, colIndex 2 takes the third accepted line.
                If arrValue.Count > 0 Then

                    cal_times_alt.Add(CDbl(arrTime(colIndex)))
                    cal_values_alt.Add(CDbl(arrValue(colIndex)))
                    Return CDbl(arrValue(colIndex))
                Else
                    Return Double.MinValue
                End If

            End If

            '' end of report porion
            colIndex += 1

            ''**********************************************************************
            ''Read General Plot (Group or Single)
            ''**********************************************************************
            While (srSourceFile.Peek() > -1)
                ' colIndex was moved one place right just above this loop because column 0 of
                ' comma-separated rows is time. A trimmed line counts as a step header only when
                ' removing its label leaves a number, so Stage 3 sets dblTime to 3, while other
                ' lines fall through to the data checks. A file with no lines never enters the
                ' loop, so the function ends without a Return and yields 0.
                strLine = Trim(srSourceFile.ReadLine)

                'if plot group (page format) then startime/stage/days etc is already in time column and hence SKIP
                If strLine.Contains("Stage ") AndAlso IsNumeric(strLine.Replace("Stage ", "")) Then
                    dblTime = CDbl(strLine.Replace("Stage ", ""))
                ElseIf strLine.Contains("Strength Reduction Factor ") AndAlso IsNumeric(strLine.Replace("Strength Reduction Factor ", "")) Then
                    dblTime = CDbl(strLine.Replace("Strength Reduction Factor ", ""))
                ElseIf strLine.Contains("Time ") AndAlso IsNumeric(strLine.Replace("Time ", "")) Then
                    dblTime = CDbl(strLine.Replace("Time ", ""))
                ElseIf strLine.IndexOf("}") >= 0 Then 'column header
                    ' Rows before the first header are never treated as data. Once set, the flag
                    ' stays on for the rest of the file, so later header lines are just skipped.
                    blnGroupPlot = True
                    Continue While 'goto next line
                    'read data for 1 page starting from here
                End If


                If blnGroupPlot Then 'Section for page format (Group option)
                    ' Rows are split on every comma with no quoting, and the fields keep any
                    ' surrounding spaces, which IsNumeric and CDbl accept.
                    tempList = New ArrayList(strLine.Split(","c))
                    'For a plotgroup, all pages are read
                    'but specific page (SAY. COL INDEX=2 can be plotted instead of all columns which is 
                    'the case now)
                    If aPlot.PlotGroup Is Nothing OrElse aPlot.PlotGroup = "" Then
                        ' Without a plot group, these types take column 0 as x and column 1 as y.
                        ' A row is kept only when both fields parse, so text rows and single-field
                        ' rows are dropped.
                        If aPlot.PlotType = PLOT_TYPES.Flux_Section OrElse aPlot.PlotType = PLOT_TYPES.Flux_Surface OrElse aPlot.PlotType = PLOT_TYPES.AtBoundary OrElse aPlot.PlotType = PLOT_TYPES.Tunnel OrElse aPlot.PlotType = PLOT_TYPES.Well OrElse aPlot.PlotType = PLOT_TYPES.Evaporation OrElse aPlot.PlotType = PLOT_TYPES.Global_Evaporation OrElse aPlot.PlotType = PLOT_TYPES.Volume_Area OrElse aPlot.PlotType = PLOT_TYPES.Energy OrElse aPlot.PlotType = PLOT_TYPES.Boundary_Flux OrElse aPlot.PlotType = PLOT_TYPES.AtPoint OrElse aPlot.PlotType = PLOT_TYPES.AtGroundSurface OrElse aPlot.PlotType = PLOT_TYPES.MinMax OrElse aPlot.PlotType = PLOT_TYPES.Piezometer OrElse aPlot.PlotType = PLOT_TYPES.Balance Then
                            'if total columns are 2 then may be time1, value , that is blnMostResults = true)
                            'if not then for cases 4/8 or 10 array tempList(0) is time and tempList(1) is volume flow rate
                            'and tempList(2) is Supplied Mass Flow Rate of Water and so on(case = 4)
                            If tempList.Count > 1 AndAlso IsNumeric(tempList(0)) AndAlso IsNumeric(tempList(1)) Then
                                cal_times_alt.Add(CDbl(tempList(0)))
                                cal_values_alt.Add(CDbl(tempList(1)))
                            End If

                        ElseIf aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.ELEVATION AndAlso IsNumeric(tempList(0)) Then
                            ' Each elevation row adds the current step value to cal_elevtimes,
                            ' keeping it the same length as the other two lists. blnReverse swaps
                            ' the axes: reversed puts column 0 on x and the distance on y,
                            ' otherwise distance goes on x and column 0 on y. A distance of -1
                            ' marks unusable coordinates.
                            cal_elevtimes.Add(dblTime)
                            If blnReverse Then
                                cal_times_alt.Add(CDbl(tempList(0)))
                                cal_values_alt.Add(Get_ElevPlotDistance(SystemType, aPlot, tempList, aPoint))
                            Else
                                cal_times_alt.Add(Get_ElevPlotDistance(SystemType, aPlot, tempList, aPoint))
                                cal_values_alt.Add(CDbl(tempList(0)))
                            End If

                        End If

                    Else 'plot group
                        'Changed to suit aPlot.Data Position (starts from 1 and not 2, because 
                        'data position 1 is used to read time The following condition also checks for 'timestep
                        'column only in Column8Header check
                        If IsNumeric(tempList(0)) Then
                            ' Grouped plots keep one entry per row whose first column is numeric.
                            ' Time comes from column 0, and the value from colIndex, or
                            ' Double.MinValue when that column is missing or not numeric, so times
                            ' and values stay equal in length.
                            cal_times_alt.Add(CDbl(tempList(0)))
                            If colIndex <> -1 AndAlso colIndex < tempList.Count AndAlso IsNumeric(tempList(colIndex)) Then
                                cal_values_alt.Add(CDbl(tempList(colIndex)))
                            Else
                                cal_values_alt.Add(Double.MinValue)

                            End If
                        End If
                    End If
                End If '' end of page format section (Group Option)

                ' The loop returns right after handling the last line; its value is the last entry
                ' of the shared list, which may have come from an earlier file.
                If srSourceFile.EndOfStream Then
                    If cal_values_alt.Count = 0 Then Return Double.MinValue
                    Return CDbl(cal_values_alt(cal_values_alt.Count - 1))
                End If

            End While
        Catch ex As Exception
            ' Any exception is shown to the user and turned into Double.MinValue; rows already
            ' appended stay in the lists.
            System.Windows.Forms.MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("LoadingDataFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Double.MinValue
        Finally
            ' Runs on every exit path, including the early Returns and the report branch's Return,
            ' closing the streams, deleting the last temp copy and restoring the culture.
            If srSourceFile IsNot Nothing Then
                srSourceFile.Close()
            End If
            If fsSourceFile IsNot Nothing Then
                fsSourceFile.Close()
            End If
            If strTempFileName <> "" Then
                If System.IO.File.Exists(strTempFileName) Then
                    System.IO.File.Delete(strTempFileName)
                End If
            End If
            If Not IsNothing(userCulture) Then
                System.Threading.Thread.CurrentThread.CurrentCulture = userCulture
            End If

        End Try
    End Function

    ''' <summary>
    ''' Collects report values from name = value lines, appending to arrTime and arrValue so that
    ''' several page files can feed one series. Each value is paired with the most recent Stage,
    ''' Strength Reduction Factor or Time header, or with 0 before any header. Which lines count
    ''' depends on the plot type.
    ''' </summary>
    Private Sub populateReportVerificationData(ByVal sr As StreamReader, ByVal aPlot As GeneralDEF.PLOT_SETTINGS, ByVal blnTransient As Boolean, ByRef arrTime As ArrayList, ByRef arrValue As ArrayList)
        Dim aLine As String = ""
        Dim dblTime As Double = 0

        While sr.Peek() > -1
            aLine = Trim(sr.ReadLine)

            'if plot group (page format) then startime/stage/days etc is already in time column and hence SKIP
            If aLine.Contains("Stage ") AndAlso IsNumeric(aLine.Replace("Stage ", "")) Then
                dblTime = CDbl(aLine.Replace("Stage ", ""))
            ElseIf aLine.Contains("Strength Reduction Factor ") AndAlso IsNumeric(aLine.Replace("Strength Reduction Factor ", "")) Then
                dblTime = CDbl(aLine.Replace("Strength Reduction Factor ", ""))
            ElseIf aLine.Contains("Time ") AndAlso IsNumeric(aLine.Replace("Time ", "")) Then
                dblTime = CDbl(aLine.Replace("Time ", ""))
            ElseIf aLine.Contains("=") Then

                ' Flux plots keep only normal-component lines: in transient runs the line must
                ' also contain Cumulative, while in steady runs any Normal line counts. For
                ' example, a transient run keeps "Normal Cumulative Flow = 4.2" but skips "Normal
                ' Flow = 1.1".
                If aPlot.PlotType = PLOT_TYPES.Flux_Section OrElse aPlot.PlotType = PLOT_TYPES.Flux_Surface OrElse aPlot.PlotType = PLOT_TYPES.Boundary_Flux Then
                    If blnTransient Then
                        If aLine.Contains("Normal") Then
                            If aLine.Contains("Cumulative") Then
                                GoTo Label
                            End If
                            Continue While
                        Else
                            Continue While
                        End If
                    Else
                        If aLine.Contains("Normal") Then GoTo Label Else Continue While
                    End If
                ElseIf aPlot.PlotType = PLOT_TYPES.Tunnel OrElse aPlot.PlotType = PLOT_TYPES.Well Then
                    ' Tunnel and well reports keep only Flow in lines, and every other plot type
                    ' accepts any line that contains an equals sign.
                    If Not aLine.Contains("Flow in") Then
                        Continue While
                    End If
                End If
' Only the text between the first and second equals signs is used. A pair is added only when that
' text parses as a number, so arrTime and arrValue always grow together.
Label:          Dim aList As New ArrayList(aLine.Split("="c))
                If IsNumeric(aList(1)) Then
                    arrTime.Add(dblTime)
                    arrValue.Add(CDbl(aList(1)))
                End If
            End If

        End While
    End Sub

    ''' <summary>
    ''' Reads an FEHM global history file into the lists through ReadFEHMData, with the same
    ''' temp-copy and culture handling as getActualAnswerFor1File. Returns Double.MinValue when the
    ''' folder or file is missing or an exception is caught. A successful read ends without a Return
    ''' and yields 0, which getActualAnswer ignores.
    ''' </summary>
    Private Function getActualAnswerFromFEHMOutputFile(ByVal strFilePath As String, ByVal ds As SYMENIAFrontEndModelSource, ByVal strFileName As String, ByVal SystemType As GeneralDEF.SYSTEM_TYPE, ByVal blnTransient As Boolean, ByVal blnReverse As Boolean, ByVal aPlot As GeneralDEF.PLOT_SETTINGS, ByVal colIndex As Integer, ByRef cal_values_alt As ArrayList, ByRef cal_times_alt As ArrayList) As Double
        Dim strTempFileName As String = System.IO.Path.GetTempFileName
        Dim fsSourceFile As FileStream = Nothing
        Dim srSourceFile As StreamReader = Nothing
        Dim initialVolume As Single = Single.MinValue

        Try
            userCulture = Globalization.CultureInfo.CurrentCulture
            Dim newCulture As System.Globalization.CultureInfo = CType(System.Threading.Thread.CurrentThread.CurrentCulture.Clone(), System.Globalization.CultureInfo)
            newCulture.NumberFormat = New System.Globalization.NumberFormatInfo()
            System.Threading.Thread.CurrentThread.CurrentCulture = newCulture

            If Not Directory.Exists(strFilePath) Then
                Return Double.MinValue
            End If

            Dim di As DirectoryInfo = New DirectoryInfo(strFilePath)
            'check whether file exists-if not can't get actual answer for these series
            If di.GetFiles(strFileName, SearchOption.TopDirectoryOnly).Length = 0 Then
                Return Double.MinValue
            End If

            'note: strFileName includes extension while txtPlotFile.FileName.txt(Output file) does not include extension
            File.Copy(strFilePath + strFileName, strTempFileName, True)
            fsSourceFile = New FileStream(strTempFileName, FileMode.Open, FileAccess.Read)
            srSourceFile = New StreamReader(fsSourceFile)

            ' ReadFEHMData catches its own exceptions and returns False, which is ignored here. A
            ' bad row therefore ends reading with the earlier rows kept, and the steady-state
            ' trimming below still runs.
            ReadFEHMData(aPlot.Variable, srSourceFile, ds, blnTransient, cal_times_alt, cal_values_alt, initialVolume)
            If Not blnTransient Then
                ' Steady state keeps only the first and last rows. Removing backward from Count -
                ' 2 down to 1 leaves index 0 and the last index in place, e.g. 5 rows lose indexes
                ' 3, 2 and 1. Times are then forced to 0 and 1; a single row keeps only time 0.
                For idx As Integer = cal_values_alt.Count - 2 To 1 Step -1
                    cal_values_alt.RemoveAt(idx)
                    cal_times_alt.RemoveAt(idx)
                Next
                ' When no rows were read, assigning index 0 raises an exception, which the Catch
                ' below shows in a message box.
                cal_times_alt(0) = 0
                If cal_times_alt.Count > 1 Then cal_times_alt(1) = 1
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("LoadingDataFile"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Double.MinValue
        Finally
            If srSourceFile IsNot Nothing Then
                srSourceFile.Close()
            End If
            If fsSourceFile IsNot Nothing Then
                fsSourceFile.Close()
            End If
            If strTempFileName <> "" Then
                If System.IO.File.Exists(strTempFileName) Then
                    System.IO.File.Delete(strTempFileName)
                End If
            End If
            If Not IsNothing(userCulture) Then
                System.Threading.Thread.CurrentThread.CurrentCulture = userCulture
            End If

        End Try
    End Function

    ''' <summary>
    ''' Parses the fixed-width rows after the VARIABLES line. Characters 0 to 11 hold time in days,
    ''' converted to hours for xValues, and the field picked by variable is divided by gammaWater
    ''' for yValues. Returns False if any step throws, for example Substring on a row shorter than
    ''' the field it reads, and the earlier rows stay in the lists.
    ''' </summary>
    Private Function ReadFEHMData(ByVal variable As String, ByVal sr As StreamReader, ByVal ds As SYMENIAFrontEndModelSource, ByVal blnTransient As Boolean, ByRef xValues As ArrayList, ByRef yValues As ArrayList, ByRef initialVolume As Single) As Boolean
        Dim aLine As String = ""
        Dim day As Single = Single.MinValue
        Dim gammaWater As Single = Single.MinValue
        Try
            ' gammaWater comes from the model's PW setting, first passed through
            ' UNITS.ConvertUnits for density when the model is not metric; every y value is
            ' divided by it.
            If ds.GlobalModelSettings.UnitType <> UNIT_TYPE.METRIC Then
                gammaWater = UNITS.ConvertUnits("density", True, CSng(ds.GlobalModelSettings.ModelSettings.PW))
            Else
                gammaWater = CSng(ds.GlobalModelSettings.ModelSettings.PW)
            End If
            _blnTimeStep = False
            While sr.Peek() > -1
                aLine = Trim(sr.ReadLine)
                ' Every line after the first VARIABLES line is taken as a data row, so an empty or
                ' short line there ends the read through the Catch.
                If aLine.StartsWith("VARIABLES") Then
                    _blnTimeStep = True
                ElseIf _blnTimeStep Then
                    day = Single.MinValue
                    ' Single.TryParse sets day to 0 when the field does not parse, so the
                    ' Single.MinValue preset never survives and an unparsable field becomes 0.
                    ' Parsing uses the thread culture, which the caller has switched to the
                    ' invariant number format.
                    Single.TryParse(aLine.Substring(0, 12), day)
                    ' Days times 24 gives hours; for example, a time field of 1.5 stores 36.
                    xValues.Add(day * 24.0)
                    ' Volume Water and Vw0 read characters 13 to 29, and Vwdiff reads characters
                    ' 115 to 128. For any other variable name, only the x value is added for the
                    ' row.
                    Select Case variable
                        Case "Volume Water"
                            day = Single.MinValue
                            ' For example, a field of 1000 with a gammaWater of 10 stores 100.
                            Single.TryParse(aLine.Substring(13, 17), day)
                            yValues.Add(day / gammaWater)
                        Case "Vwdiff"
                            day = Single.MinValue
                            Single.TryParse(aLine.Substring(115, 14), day)
                            yValues.Add(day / gammaWater)
                        Case "Vw0"
                            day = Single.MinValue
                            Single.TryParse(aLine.Substring(13, 17), day)
                            yValues.Add(day / gammaWater)
                            ' Vw0 takes only the first data row and then stops reading, leaving a
                            ' single point.
                            Exit While
                    End Select
                End If
            End While
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Turns an elevation row into the distance plotted along the section, using columns 1 to 3 as
    ''' X, Y and Z. It returns -1 when the needed coordinates are not numeric or no reference can be
    ''' used.
    ''' </summary>
    Private Function Get_ElevPlotDistance(ByVal SystemType As GeneralDEF.SYSTEM_TYPE, ByVal aPlot As GeneralDEF.PLOT_SETTINGS, ByVal tempList As ArrayList, Optional ByVal aPoint As OneRegionPoint = Nothing) As Double
        'tempList(0) = Time, templist(1) = X, templist(2) = Y, templist(3) = Z 
        Dim currDist As Double
        If SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION OrElse SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D OrElse SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
            'if x and y is not numeric then currentDist =-1 since none of the region contains this point
            If Not IsNumeric(tempList(1)) OrElse Not IsNumeric(tempList(2)) Then 'VField  x,y,z (templist(1),templist(2),templist(3) optional)
                currDist = -1
            ElseIf aPlot.PlotType = PLOT_TYPES.Review_Boundary Then
                ' In 2D, review boundary rows measure the straight XY distance from the supplied
                ' point; with no point, the row gets -1.
                If IsNothing(aPoint) Then
                    currDist = -1
                Else
                    currDist = Math.Sqrt(Math.Pow(CDbl(tempList(1)) - aPoint.X, 2) + Math.Pow(CDbl(tempList(2)) - aPoint.Y, 2))
                End If
            ElseIf aPlot.X1 = aPlot.X2 Then
                ' A vertical section (X1 equal to X2) is measured from its lower end. For example,
                ' X1 = X2 = 5, Y1 = 10, Y2 = 2 and a row at (5, 6) give the distance from (5, 2),
                ' which is 4. Any other section is measured from (X1, Y1).
                currDist = Math.Sqrt(Math.Pow(CDbl(tempList(1)) - aPlot.X1.Value, 2) + Math.Pow(CDbl(tempList(2)) - Math.Min(aPlot.Y1.Value, aPlot.Y2.Value), 2))
            Else
                currDist = Math.Sqrt(Math.Pow(CDbl(tempList(1)) - aPlot.X1.Value, 2) + Math.Pow(CDbl(tempList(2)) - aPlot.Y1.Value, 2))
            End If
        ElseIf SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            ' In 3D, review boundary rows always get -1.
            If aPlot.PlotType = PLOT_TYPES.Review_Boundary Then
                currDist = -1
            ElseIf Not IsNumeric(tempList(1)) OrElse Not IsNumeric(tempList(2)) OrElse Not IsNumeric(tempList(3)) Then
                currDist = -1
            Else
                ' The row is placed on the section line by its plan distance from the start:
                ' totalDist is the section's XY length, and blDist is the row's XY distance from
                ' (X1, Y1).
                Dim totalDist As Double = Math.Sqrt(Math.Pow(aPlot.X2.Value - aPlot.X1.Value, 2) + Math.Pow(aPlot.Y2.Value - aPlot.Y1.Value, 2))
                Dim blDist As Double = Math.Sqrt(Math.Pow(aPlot.X1.Value - CDbl(tempList(1)), 2) + Math.Pow(aPlot.Y1.Value - CDbl(tempList(2)), 2))

                Dim objVector3d As New Vector3d
                ' A section with zero plan length uses the row's own coordinates, which also keeps
                ' the division below from running with a zero divisor.
                If totalDist = 0 Then
                    objVector3d.X = CDbl(tempList(1))
                    objVector3d.Y = CDbl(tempList(2))
                    objVector3d.Z = CDbl(tempList(3))
                Else
                    ' The point lies at fraction blDist / totalDist along the line in X, Y and Z,
                    ' so the result is the distance along the sloping 3D section and the row's own
                    ' Z is not used. For example, from (0, 0, 0) to (3, 4, 12) totalDist is 5, and
                    ' a row at plan (3, 4) gives fraction 1, point (3, 4, 12) and distance 13.
                    objVector3d.X = aPlot.X1.Value + ((aPlot.X2.Value - aPlot.X1.Value) * blDist / totalDist)
                    objVector3d.Y = aPlot.Y1.Value + ((aPlot.Y2.Value - aPlot.Y1.Value) * blDist / totalDist)
                    objVector3d.Z = aPlot.Z1.Value + ((aPlot.Z2.Value - aPlot.Z1.Value) * blDist / totalDist)
                End If
                currDist = Math.Sqrt(Math.Pow(aPlot.X1.Value - objVector3d.X, 2) + Math.Pow(aPlot.Y1.Value - objVector3d.Y, 2) + Math.Pow(aPlot.Z1.Value - objVector3d.Z, 2))
            End If

        ElseIf Not IsNumeric(tempList(1)) Then
            currDist = -1
        Else
            ' Other system types take column 1 directly as the distance.
            currDist = CDbl(tempList(1))
        End If
        Return currDist
    End Function
    ''' <summary>
    ''' Builds the list of text files for a plot, each keyed by step number: -1 for a single
    ''' unsuffixed file and 0 for the display-only report file. Returns the name of the last entry,
    ''' or an empty string. Numbered files are added in ascending order, and only if they exist
    ''' under strPath, which is joined directly to the name. Every single-file case except the
    ''' boundary history file is added without an existence check.
    ''' </summary>
    Public Function Get_TXTFileName(ByVal objSYMENIAModel As LanroRenModel, ByVal strPath As String, ByVal intSteps As Integer, ByVal aPlot As GeneralDEF.PLOT_SETTINGS, ByRef theFiles As List(Of KeyValuePair(Of Integer, String))) As String
        ' Whatever list the caller passed is replaced, not appended to.
        theFiles = New List(Of KeyValuePair(Of Integer, String))
        Dim strPlotFileName As String
        ' The base name comes from the plot group when one is set, otherwise from the title, after
        ' FileNameChrReplace. getActualAnswerFor1File derives the report page field the same way.
        If Not IsNothing(aPlot.PlotGroup) AndAlso Not aPlot.PlotGroup = "" Then
            strPlotFileName = GeneralCode.FileNameChrReplace(aPlot.PlotGroup)
        Else
            strPlotFileName = GeneralCode.FileNameChrReplace(aPlot.Title)
        End If

        ' History and data-summary plots of these types use one file with no step suffix, keyed
        ' -1.
        If (aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY OrElse aPlot.TypeIndex = PLOT_INDEX.DATASUMMARY_CUMULATIVE OrElse aPlot.TypeIndex = PLOT_INDEX.DATASUMMARY_INSTANTANEOUS) AndAlso
                (aPlot.PlotType = GeneralDEF.PLOT_TYPES.Flux_Section OrElse
                aPlot.PlotType = GeneralDEF.PLOT_TYPES.Evaporation OrElse
                aPlot.PlotType = GeneralDEF.PLOT_TYPES.Global_Evaporation OrElse
                aPlot.PlotType = GeneralDEF.PLOT_TYPES.AtPoint OrElse
                aPlot.PlotType = GeneralDEF.PLOT_TYPES.AtGroundSurface OrElse
                aPlot.PlotType = GeneralDEF.PLOT_TYPES.MinMax OrElse
                aPlot.PlotType = GeneralDEF.PLOT_TYPES.Piezometer OrElse
                aPlot.PlotType = GeneralDEF.PLOT_TYPES.Boundary_Flux OrElse
                aPlot.PlotType = GeneralDEF.PLOT_TYPES.Volume_Area OrElse
                aPlot.PlotType = GeneralDEF.PLOT_TYPES.Energy OrElse
                aPlot.PlotType = GeneralDEF.PLOT_TYPES.Tunnel OrElse
                aPlot.PlotType = GeneralDEF.PLOT_TYPES.Well) Then
            theFiles.Add(New KeyValuePair(Of Integer, String)(-1, strPlotFileName & ".txt"))
        ElseIf aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.REPORT Then
            If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                ' For transient reports, display-only plots use the _0 file. Other options except
                ' PLOTOFF probe _1 up to one past intSteps, so an intSteps of 5 checks _1 to _6.
                ' PLOTOFF yields no file.
                If aPlot.PlotSolverOption = PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY Then
                    theFiles.Add(New KeyValuePair(Of Integer, String)(0, strPlotFileName & "_0.txt"))
                ElseIf aPlot.PlotSolverOption <> GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.PLOTOFF Then
                    For intIndex As Integer = 1 To intSteps + 1
                        If System.IO.File.Exists(strPath + strPlotFileName + "_" + CStr(intIndex) + ".txt") Then
                            theFiles.Add(New KeyValuePair(Of Integer, String)(intIndex, strPlotFileName + "_" + CStr(intIndex) + ".txt"))
                        End If
                    Next
                End If
            Else
                ' For steady reports, a one-stage FEFLOW model uses an unsuffixed file; otherwise
                ' stage files _1 to intSteps are probed.
                If objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEFLOW AndAlso objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.SelectData.STAGES = 1 Then
                    theFiles.Add(New KeyValuePair(Of Integer, String)(-1, strPlotFileName & ".txt"))
                Else
                    For intIndex As Integer = 1 To intSteps
                        If System.IO.File.Exists(strPath + strPlotFileName + "_" + CStr(intIndex) + ".txt") Then
                            theFiles.Add(New KeyValuePair(Of Integer, String)(intIndex, strPlotFileName + "_" + CStr(intIndex) + ".txt"))
                        End If
                    Next
                End If
            End If
        ElseIf aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.ELEVATION AndAlso (aPlot.PlotType = GeneralDEF.PLOT_TYPES.Plot OrElse aPlot.PlotType = GeneralDEF.PLOT_TYPES.Review_Boundary) Then
            ' Transient elevation files are probed from _1 to one past intSteps, as for reports.
            If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                For intIndex As Integer = 1 To intSteps + 1
                    If System.IO.File.Exists(strPath + strPlotFileName + "_" + CStr(intIndex) + ".txt") Then
                        theFiles.Add(New KeyValuePair(Of Integer, String)(intIndex, strPlotFileName + "_" + CStr(intIndex) + ".txt"))
                    End If
                Next
            Else
                ' A one-stage steady FEFLOW elevation file gets key 1, which is the default
                ' intElevationSpecificIndex in getActualAnswer.
                If objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEFLOW AndAlso objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.SelectData.STAGES = 1 Then
                    theFiles.Add(New KeyValuePair(Of Integer, String)(1, strPlotFileName & ".txt"))
                Else
                    ' Steady GP and FEHM runs also probe a _0 file before the stage files, while
                    ' other solvers start at _1.
                    Dim initcol As Integer = 1
                    If (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP OrElse objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEHM) Then
                        If Not objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                            initcol = 0
                        End If
                    End If
                    For intIndex As Integer = initcol To intSteps
                        If System.IO.File.Exists(strPath + strPlotFileName + "_" + CStr(intIndex) + ".txt") Then
                            theFiles.Add(New KeyValuePair(Of Integer, String)(intIndex, strPlotFileName + "_" + CStr(intIndex) + ".txt"))
                        End If
                    Next
                End If

            End If

        ElseIf aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY AndAlso aPlot.PlotType = GeneralDEF.PLOT_TYPES.AtBoundary Then
            ' Boundary history plots use only the first step file, and only when it exists.
            If System.IO.File.Exists(strPath + strPlotFileName + "_1.txt") Then
                theFiles.Add(New KeyValuePair(Of Integer, String)(1, strPlotFileName + "_1.txt"))
            End If
        ElseIf (aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY AndAlso aPlot.PlotType = GeneralDEF.PLOT_TYPES.Flux_Surface) Then
            ' Surface flux history reads the unsuffixed file in every case except a transient plot
            ' set to PLOTOFF, which yields none.
            If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                If aPlot.PlotSolverOption = PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY Then
                    theFiles.Add(New KeyValuePair(Of Integer, String)(-1, strPlotFileName & ".txt"))
                ElseIf aPlot.PlotSolverOption <> GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.PLOTOFF Then
                    theFiles.Add(New KeyValuePair(Of Integer, String)(-1, strPlotFileName & ".txt"))
                End If
            Else
                theFiles.Add(New KeyValuePair(Of Integer, String)(-1, strPlotFileName & ".txt"))
            End If
        ElseIf aPlot.PlotType = PLOT_TYPES.Balance Then
            ' Balance plots produce a file only for the two balance-summary graph indexes; any
            ' other type index leaves the list empty.
            If aPlot.TypeIndex = PLOT_INDEX.BALANCESUMMARY_CUMULATIVE_GRAPH OrElse aPlot.TypeIndex = PLOT_INDEX.BALANCESUMMARY_INSTANTANEOUS_GRAPH Then
                theFiles.Add(New KeyValuePair(Of Integer, String)(-1, strPlotFileName & ".txt"))
            End If

        End If
        ' The last entry is the highest step found, which is the file getActualAnswer reads for
        ' last-step elevation plots.
        If theFiles.Count > 0 Then
            Return theFiles(theFiles.Count - 1).Value
        Else
            Return ""
        End If
    End Function
#End Region
End Class
End Namespace
