' Writes three kinds of per-soil table files (.tbd) for the PDE solver input folder, each named
' from the model ID, the soil name with non-letter/digit characters replaced, and a suffix: m2i,
' usat or vhc. Each writer copies the soil's temperature list and its paired value list, sorts the
' copies by increasing temperature and rejects duplicate temperatures. It then writes a "Te n"
' header, the temperatures, a blank line, "Data", a blank line and the values, ten numbers per
' line in invariant culture. Every failure shows a message box and returns False, and a Finally
' block closes any opened writer.
Imports System.IO
Imports NLog
Imports SYMENIA.GlobalSettings.Language
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SYMENIAUtilities
Imports System.Management


Namespace SVSFEModels
Partial Public Class SYMENIAWriteFiles

#Region "Fileformat Routines"

#Region "Install Files"

#Region "Table Based & Special Files"

    ''' <summary>
    ''' Builds a table of slopes of water content against temperature, one per interval between
    ''' consecutive sorted temperatures, tabulated at the interval midpoints. Returns True once the
    ''' file is written and False after any warning or exception.
    ''' </summary>
    Public Shared Function Write_m2iTableFile(svDataSource As SYMENIAFrontEndModelSource,
                                            aSoil As OneSoil,
                                            defaultMsgTitle As String,
                                            currentSection As String) As Boolean

        Dim tableFileName As String
        Dim newTableFile As System.IO.StreamWriter = Nothing

        Dim iData As Integer
        Dim wrtLineCounter As Integer
        Dim wLine As String

        Dim lastTitrx As Double
        Dim lastSait As Double
        Dim avTitrx As Double
        Dim avSit_Sait As Double

        ' The first two hold sorted copies of the soil's temperatures and water contents. The last
        ' two collect one midpoint temperature and one slope per interval, kept in matching order.
        Dim newTitrxList As New List(Of Double)
        Dim newTotWaterList As New List(Of Double)
        Dim avgTitrxList As New List(Of Double)
        Dim avgdSitDTitrxList As New List(Of Double)

        Try
            '-- Create the Table File Name
            tableFileName = svDataSource.ModelID & "_" & NameNonLetterDigitReplace(aSoil.SoilName) & "_m2i.tbd"

            '-- Sort the Values in Increasing Temperature
            For iData = 0 To aSoil.SoilData.USATUserTemp.Count - 2
                ' The copies are remade and resorted on every pass, so iData always indexes sorted
                ' data. The soil's own lists are copied rather than sorted in place.
                newTitrxList = New List(Of Double)(aSoil.SoilData.USATUserTemp)
                newTotWaterList = New List(Of Double)(aSoil.SoilData.USATWater_Content)
                ' Pairing by index below relies on the water contents being reordered together
                ' with their temperatures.
                SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(newTitrxList, newTotWaterList, 0, newTitrxList.Count - 1)

                '-- Check for Duplicate Temperature Values
                If SYMENIAUtilities.Algorithms.DuplicatePresent(newTitrxList) Then
                    ' Duplicates end the method here, before any file has been opened.
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "m2i", Nothing, Nothing, Nothing, Nothing) & Environment.NewLine & Environment.NewLine & aSoil.SoilName, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2i", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                '-- Compute the Needed Average Values for Output
                lastTitrx = newTitrxList.Item(iData)        ' Last frozen TK Temperature
                lastSait = newTotWaterList.Item(iData)      ' Last frozen Tot Water Content
                avTitrx = newTitrxList.Item(iData + 1)      ' Next TK Temperature
                avSit_Sait = newTotWaterList.Item(iData + 1) ' Next Tot Water Content

                ' -- Error Condition if low temperature is equal to high temperature
                If avTitrx <> lastTitrx Then
                    ' Example: sorted temperatures -1, 0, 1 with water contents 0.1, 0.3, 0.5 give
                    ' midpoints -0.5 and 0.5. The slopes are (0.3-0.1)/(0-(-1)) = 0.2 and
                    ' (0.5-0.3)/(1-0) = 0.2.
                    avgTitrxList.Add((lastTitrx + avTitrx) / 2.0)
                    avgdSitDTitrxList.Add((avSit_Sait - lastSait) / (avTitrx - lastTitrx))
                Else
                    ' Equal neighbouring temperatures would divide by zero, so collection stops at
                    ' the first such interval. Only the intervals gathered before it reach the
                    ' count check below.
                    MessageBox.Show(GlobalSettings.Language.Translate("ZeroSlopeFoundOnTheUnfrozenSaturationCurveForMaterial{param1}", aSoil.SoilName, Nothing, Nothing, Nothing, Nothing) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2i", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit For
                End If
            Next

            '-- Make Sure That USAT Data has At Least 3 Points to Work With
            If avgTitrxList.Count <= 1 Then
                ' Fewer than two collected slopes ends the method without writing. This happens
                ' when there are fewer than three points or when the loop stopped early.
                MessageBox.Show(GlobalSettings.Language.Translate("UnfrozenSaturationCurveMustHaveAtLeastThreePointsInATransientAnalysisForMaterial{param1}", aSoil.SoilName, Nothing, Nothing, Nothing, Nothing) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2i", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            '-- Open the File
            newTableFile = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, tableFileName), False)

            '-- Write the Number of Temperature Values
            newTableFile.WriteLine("Te " & aSoil.SoilData.USATUserTemp.Count - 1)

            '-- Write the Values for TK Temperature
            wLine = ""
            ' The header written above gives USATUserTemp.Count - 1, the number of intervals for n
            ' points. Example: three points give "Te 2".
            wrtLineCounter = 0
            ' Values are joined with a trailing space and flushed every ten. Example: 23 values
            ' give lines of 10, 10 and 3.
            For iData = 0 To avgTitrxList.Count - 1
                wrtLineCounter += 1
                wLine &= avgTitrxList(iData).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
                If wrtLineCounter = 10 Then
                    newTableFile.WriteLine(wLine)
                    wLine = ""
                    wrtLineCounter = 0
                End If
            Next
            ' Writes the leftover partial line. When the count is an exact multiple of ten this
            ' line is empty.
            newTableFile.WriteLine(wLine)
            newTableFile.WriteLine()

            '-- Write the Values for Temperature Efect on Unfrozen Saturation
            newTableFile.WriteLine("Data")
            ' Layout between blocks is fixed: the temperature row(s), a blank line, "Data", a
            ' blank line, then the data row(s).
            newTableFile.WriteLine()

            wLine = ""
            wrtLineCounter = 0
            ' The slopes are written in the same order as the midpoints, so the nth slope belongs
            ' to the nth midpoint temperature.
            For iData = 0 To avgdSitDTitrxList.Count - 1
                wrtLineCounter += 1
                wLine &= avgdSitDTitrxList(iData).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
                If wrtLineCounter = 10 Then
                    newTableFile.WriteLine(wLine)
                    wLine = ""
                    wrtLineCounter = 0
                End If
            Next
            newTableFile.WriteLine(wLine)

            ' The Finally block still runs after this return and closes the writer.
            Return True

        Catch excepErr As Exception
            ' Unexpected failures, such as an unwritable path or mismatched list lengths that
            ' throw on indexing, are shown with their full exception text.
            MessageBox.Show(excepErr.ToString(), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2i", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' The writer is closed on every exit path, including the early Return False branches.
            ' It is skipped when the file was never opened.
            If newTableFile IsNot Nothing Then newTableFile.Close()
        End Try

    End Function

    ''' <summary>
    ''' Writes the unfrozen saturation table. This is the sorted temperatures followed by their
    ''' matching water contents, unchanged apart from ordering.
    ''' </summary>
    Public Shared Function Write_USATTableFile(svDataSource As SYMENIAFrontEndModelSource,
                                            aSoil As OneSoil,
                                            defaultMsgTitle As String,
                                            currentSection As String) As Boolean

        Dim tableFileName As String
        Dim newTableFile As System.IO.StreamWriter = Nothing

        Dim iData As Integer
        Dim wrtLineCounter As Integer
        Dim wLine As String

        Dim newTitrxList As New List(Of Double)
        Dim newTotWaterList As New List(Of Double)

        Try
            '-- Create the Table File Name
            tableFileName = svDataSource.ModelID & "_" & NameNonLetterDigitReplace(aSoil.SoilName) & "_usat.tbd"

            ' At least two points are required. Otherwise no file is created and the warning below
            ' is shown.
            If aSoil.SoilData.USATUserTemp.Count > 1 Then
                '--- Open the File
                newTableFile = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, tableFileName), False)

                '-- Write the Number of Temperature Values
                newTableFile.WriteLine("Te " & aSoil.SoilData.USATUserTemp.Count)

                '--- Sort the Values in Increasing Temperature
                newTitrxList = New List(Of Double)(aSoil.SoilData.USATUserTemp)
                ' These are copies, so sorting leaves the soil's stored lists in their original
                ' order.
                newTotWaterList = New List(Of Double)(aSoil.SoilData.USATWater_Content)

                ' Sorting by temperature over the full index range 0 to Count - 1 keeps each water
                ' content at the same index as its temperature.
                SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(newTitrxList, newTotWaterList, 0, newTitrxList.Count - 1)

                '--- Check for Duplicate Temperature Values
                If SYMENIAUtilities.Algorithms.DuplicatePresent(newTitrxList) Then
                    ' The file was already opened and the header written, so on this path the
                    ' Finally block closes a file that contains only the "Te n" line.
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "USAT", Nothing, Nothing, Nothing, Nothing) & Environment.NewLine & Environment.NewLine & aSoil.SoilName, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "USAT", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                '-- Write the Values for Temperature
                wLine = ""
                wrtLineCounter = 0
                ' Temperatures are written in sorted order, ten per line, using a decimal point
                ' regardless of the user's locale.
                For iData = 0 To newTitrxList.Count - 1
                    wrtLineCounter += 1
                    wLine &= newTitrxList(iData).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
                    If wrtLineCounter = 10 Then
                        newTableFile.WriteLine(wLine)
                        wLine = ""
                        wrtLineCounter = 0
                    End If
                Next
                ' Flushes the remainder. An exact multiple of ten leaves an empty line before the
                ' blank separator.
                newTableFile.WriteLine(wLine)
                newTableFile.WriteLine()

                '-- Write the Values for Unfrozen Saturation Curve
                newTableFile.WriteLine("Data")
                newTableFile.WriteLine()

                wLine = ""
                wrtLineCounter = 0
                ' One water content is written per temperature, in the same sorted order, so the
                ' counts of both blocks match the header.
                For iData = 0 To newTotWaterList.Count - 1
                    wrtLineCounter += 1
                    wLine &= newTotWaterList(iData).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
                    If wrtLineCounter = 10 Then
                        newTableFile.WriteLine(wLine)
                        wLine = ""
                        wrtLineCounter = 0
                    End If
                Next
                newTableFile.WriteLine(wLine)

                Return True

            Else
                ' With zero or one point no file is opened, so there is nothing for Finally to
                ' close.
                MessageBox.Show(GlobalSettings.Language.Translate("TheUnfrozenSaturationCurveMustHaveAtLeast2PointsForMaterial{param1}", aSoil.SoilName, Nothing, Nothing, Nothing, Nothing) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "USAT", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

        Catch excepErr As Exception
            MessageBox.Show(excepErr.ToString(), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "USAT", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            If newTableFile IsNot Nothing Then newTableFile.Close()
        End Try
    End Function

    ''' <summary>
    ''' Writes the volumetric heat capacity table as sorted temperature and capacity pairs. It
    ''' follows the same steps and layout as the unfrozen saturation writer, taking its data from
    ''' HCte and HCvhc.
    ''' </summary>
    Public Shared Function Write_HCTableFile(svDataSource As SYMENIAFrontEndModelSource,
                                            aSoil As OneSoil,
                                            defaultMsgTitle As String,
                                            currentSection As String) As Boolean

        Dim tableFileName As String
        Dim newTableFile As System.IO.StreamWriter = Nothing

        Dim iData As Integer
        Dim wrtLineCounter As Integer
        Dim wLine As String

        Dim newTeList As New List(Of Double)
        Dim newVHCList As New List(Of Double)

        Try
            '-- Create the Table File Name
            tableFileName = svDataSource.ModelID & "_" & NameNonLetterDigitReplace(aSoil.SoilName) & "_vhc.tbd"

            ' A heat capacity curve needs two or more temperatures. Otherwise the method warns and
            ' returns False without creating a file.
            If aSoil.SoilData.HCte.Count > 1 Then
                '--- Open the File
                newTableFile = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, tableFileName), False)

                '-- Write the Number of Temperature Values
                newTableFile.WriteLine("Te " & aSoil.SoilData.HCte.Count)

                '--- Sort the Values in Increasing Temperature
                newTeList = New List(Of Double)(aSoil.SoilData.HCte)
                newVHCList = New List(Of Double)(aSoil.SoilData.HCvhc)
                ' The capacities are passed with the temperature copy so each stays at the same
                ' index as its temperature after sorting.
                SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(newTeList, newVHCList, 0, newTeList.Count - 1)

                '--- Check for Duplicate Temperature Values
                If SYMENIAUtilities.Algorithms.DuplicatePresent(newTeList) Then
                    ' As in the saturation writer, the header has already been written when this
                    ' check fails, so the file is left holding only that line.
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "HC", Nothing, Nothing, Nothing, Nothing) & Environment.NewLine & Environment.NewLine & aSoil.SoilName, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "HC", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                '-- Write the Values for Temperature
                wLine = ""
                wrtLineCounter = 0
                For iData = 0 To newTeList.Count - 1
                    wrtLineCounter += 1
                    wLine &= newTeList(iData).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
                    If wrtLineCounter = 10 Then
                        newTableFile.WriteLine(wLine)
                        wLine = ""
                        wrtLineCounter = 0
                    End If
                Next
                newTableFile.WriteLine(wLine)
                newTableFile.WriteLine()

                '-- Write the Values for Volumetric Heat Capacity
                newTableFile.WriteLine("Data")
                newTableFile.WriteLine()

                wLine = ""
                wrtLineCounter = 0
                ' Capacities follow the temperature block in the same order, ten per line with
                ' trailing spaces.
                For iData = 0 To newVHCList.Count - 1
                    wrtLineCounter += 1
                    wLine &= newVHCList(iData).ToString(System.Globalization.CultureInfo.InvariantCulture) & " "
                    If wrtLineCounter = 10 Then
                        newTableFile.WriteLine(wLine)
                        wLine = ""
                        wrtLineCounter = 0
                    End If
                Next
                newTableFile.WriteLine(wLine)

                Return True

            Else
                ' This branch is reached only when HCte holds fewer than two entries.
                MessageBox.Show(GlobalSettings.Language.Translate("TR_TheHeatCapacityCurveMustHaveAtLeast2PointsForMaterial{param1}", aSoil.SoilName, Nothing, Nothing, Nothing, Nothing) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "HC", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

        Catch excepErr As Exception
            MessageBox.Show(excepErr.ToString(), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "HC", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' Closing here flushes the buffered text to disk, both after success and after an
            ' early return once the file was opened.
            If newTableFile IsNot Nothing Then newTableFile.Close()
        End Try
    End Function

#End Region

#End Region

#End Region

#Region "Cross Sections"

#End Region

End Class

End Namespace
