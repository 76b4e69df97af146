' Writes a soil's material property curves as plain-text table files for the solver input, one
' shared function per curve type, each given paired x and y lists. The writers share one pattern:
' check the point count, sort the pairs by x, open the path from Get_PDEInputFileWritePath with
' overwrite, and write a header of keyword and count. Then come the x values, a blank line, the
' word Data, a blank line and the y values; the storage writer first turns the curve into slopes
' and digitises them. Suction tables are written negated and largest suction first, so the written
' axis rises. The two freezing tables turn suction into temperature with the freezing depression
' from ClapeyronEquation, and failures show a message box and return False instead of throwing.
Option Strict Off
Option Explicit On
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SVSFEModels.SVHeat.theory

Namespace SVSFEModels
Partial Public Class SYMENIAWriteFiles


#Region " Write material property tables files "


	''' <summary>
	''' Writes the hydraulic conductivity table under header keyword vr: x values in increasing
	''' order, then the conductivity values, which must all be above zero. Needs at least two points
	''' and returns True only after both blocks are written.
	''' </summary>
	Public Shared Function Write_kvseTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As Materials.OneSoil, ByVal x_values As List(Of Double), ByVal y_values As List(Of Double), ByVal strFileName As String, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

		' Declared outside the Try so the Finally block can close the writer on every exit,
		' including the early Return False paths inside the loops.
		Dim streamWrite As IO.StreamWriter = Nothing
		Try
			If x_values.Count > 1 Then
				' The False argument overwrites any existing file of that name instead of
				' appending to it.
				streamWrite = New IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
				streamWrite.WriteLine("vr " & x_values.Count)
				Dim strWriteLine As String = ""
				Dim iCount As Integer = 0
                ' Sorts x ascending and moves each y with its x so pairs stay matched; the
                ' duplicate check and both write loops below depend on this order.
                SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(x_values, y_values, 0, x_values.Count - 1)
                ' Equal x values are rejected with a warning naming the vr table, since the
                ' written x axis must not repeat.
                If SYMENIAUtilities.Algorithms.DuplicatePresent(x_values) Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "vr"), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "vr"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                ' Values go out ten per line, each followed by a space; the leftover is flushed
                ' after the loop, so 25 values give lines of 10, 10 and 5, and 20 values end with
                ' an empty line.
                For i As Integer = 0 To x_values.Count - 1
					iCount += 1
					strWriteLine = strWriteLine & x_values(i) & " "
					If iCount = 10 Then
						streamWrite.WriteLine(strWriteLine)
						strWriteLine = ""
						iCount = 0
					End If
				Next
				streamWrite.WriteLine(strWriteLine)
				streamWrite.WriteLine()
				' The Data marker, framed by blank lines, separates the axis block from the value
				' block in every table written here.
				streamWrite.WriteLine("Data")
				streamWrite.WriteLine()
				strWriteLine = ""
				iCount = 0
				For i As Integer = 0 To x_values.Count - 1
					' Each conductivity must be strictly positive; the first zero or negative
					' value shows a warning naming the soil and returns False.
					If y_values(i) <= 0.0 Then
                        MessageBox.Show(GlobalSettings.Language.Translate("HydraulicConductivityCurveKValuesMustBeGreaterThan0ForMaterial'{param1}'", aSoil.SoilName) & "'!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "k"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    End If
					iCount += 1
					strWriteLine = strWriteLine & y_values(i) & " "
					If iCount = 10 Then
						streamWrite.WriteLine(strWriteLine)
						strWriteLine = ""
						iCount = 0
					End If
				Next
				streamWrite.WriteLine(strWriteLine)

				Return True
			Else
                ' With zero or one point no file is opened, so an existing table of that name is
                ' left untouched.
                MessageBox.Show(GlobalSettings.Language.Translate("HydraulicConductivityCurveMustHaveAtLeast2PointsForMaterial'{param1}'", aSoil.SoilName) & "'!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "k"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
			End If
		Catch ex As Exception
            ' Any exception, for example y_values shorter than x_values, is shown in full and
            ' reported as False.
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "k"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
		Finally
			If streamWrite IsNot Nothing Then
				streamWrite.Close()
			End If
		End Try
	End Function

	''' <summary>
	''' Writes the soil-water characteristic curve as a table of negated suction against the y
	''' values, optionally as the initial-state variant. Needs at least two points.
	''' </summary>
	Public Shared Function Write_SWCCTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As Materials.OneSoil, ByVal blnInitial As Boolean, ByVal x_values As List(Of Double), ByVal y_values As List(Of Double), ByVal strFileName As String, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

		Dim swWrite As IO.StreamWriter = Nothing
		Try
			If blnInitial = True Then
				' The initial-state table gets a 0 before the extension, so swcc.tbd becomes
				' swcc0.tbd.
				strFileName = strFileName.Replace(".tbd", "0.tbd")
			End If
			If x_values.Count > 1 Then
				swWrite = New IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
				If blnInitial Then
					' The header keyword depends on both flags: msuc0 or uw0 for the initial table
					' and msuc or uw otherwise, with msuc chosen when the model has air flow.
					If svDataSource.HasSVAirFlow Then
                        swWrite.WriteLine("msuc0 " & x_values.Count)
                    Else
                        swWrite.WriteLine("uw0 " & x_values.Count)
                    End If
                ElseIf svDataSource.HasSVAirFlow Then
                    swWrite.WriteLine("msuc " & x_values.Count)
                Else
                    swWrite.WriteLine("uw " & x_values.Count)
                End If
				Dim strWriteLine As String = ""
				Dim iCount As Integer = 0
                SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(x_values, y_values, 0, x_values.Count - 1)
                If SYMENIAUtilities.Algorithms.DuplicatePresent(x_values) Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "SWCC") & Environment.NewLine & Environment.NewLine & aSoil.SoilName, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "SWCC"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                ' Reads the ascending list backwards and negates, so x = 1, 10, 100 is written as
                ' -100 -10 -1, an increasing axis.
                For i As Integer = x_values.Count - 1 To 0 Step -1
					iCount += 1
					strWriteLine = strWriteLine & (x_values(i) * -1) & " "
					If iCount = 10 Then
						swWrite.WriteLine(strWriteLine)
						strWriteLine = ""
						iCount = 0
					End If
				Next
				swWrite.WriteLine(strWriteLine)
				swWrite.WriteLine()
				swWrite.WriteLine("Data")
				swWrite.WriteLine()

				strWriteLine = ""
				iCount = 0
				' Same reverse order as the x block, so each value sits under its own negated
				' suction.
				For i As Integer = x_values.Count - 1 To 0 Step -1
					iCount += 1
					strWriteLine = strWriteLine & y_values(i) & " "
					If iCount = 10 Then
						swWrite.WriteLine(strWriteLine)
						strWriteLine = ""
						iCount = 0
					End If
				Next
				swWrite.WriteLine(strWriteLine)
				Return True
			Else
				MessageBox.Show(GlobalSettings.Language.Translate("SWCCMustHaveAtLeast2PointsForMaterial{param1}", aSoil.SoilName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "SWCC"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
				Return False
			End If
		Catch ex As Exception
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "SWCC"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
		Finally
			If swWrite IsNot Nothing Then
				swWrite.Close()
			End If
		End Try

	End Function

	''' <summary>
	''' Builds the storage table from the SWCC: the slope between each pair of neighbouring points
	''' is taken at the pair's midpoint suction, passed to Digi_m2wNegSuction, and the digitised
	''' points are written. Needs at least three input points; the file is opened only once
	''' digitising leaves points to write.
	''' </summary>
	Public Shared Function Write_StorageTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As Materials.OneSoil, ByVal blnInitial As Boolean, ByVal x_values As List(Of Double), ByVal y_values As List(Of Double), ByVal strFileName As String, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

		Dim swWrite As IO.StreamWriter = Nothing
		Try
			If blnInitial = True Then
				strFileName = strFileName.Replace(".tbd", "0.tbd")
			End If
            If x_values.Count > 2 Then
                Dim x_Digi As New List(Of Double)
                Dim y_Digi As New List(Of Double)

                Dim blnGood As Boolean = True
                Dim strWriteLine As String = ""
                Dim strWriteLine2 As String = ""
                Dim iCount As Integer = 0
                Dim iCount2 As Integer = 0

                Dim x_curr As Double
                Dim y_curr As Double
                Dim x_prev As Double
                Dim y_prev As Double
                Dim x_avg As Double
                Dim slope As Double
                Dim strMessage As String

                'first digitize the SWCC curve using the min slope parameter
                SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(x_values, y_values, 0, x_values.Count - 1)
                If SYMENIAUtilities.Algorithms.DuplicatePresent(x_values) Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "storage") & Environment.NewLine & Environment.NewLine & aSoil.SoilName, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "storage"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                ' Walks from the largest suction downward, pairing point i with point i + 1; both
                ' suctions are negated, so x_prev is the more negative one.
                For i As Integer = x_values.Count - 2 To 0 Step -1
                    x_prev = x_values(i + 1) * -1
                    y_prev = y_values(i + 1)

                    If x_values.Count > 2 Then
                        iCount += 1
                        x_curr = x_values(i) * -1
                        If x_curr - x_prev = 0 AndAlso iCount = 2 Then
                            MessageBox.Show(GlobalSettings.Language.Translate("TheCurveMustBeGivenAnInitialPositiveSlopeChangeOneOfTheFirstTwoPoints"), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2w"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            blnGood = False
                        ElseIf x_curr - x_prev = 0 Then
                            MessageBox.Show(GlobalSettings.Language.Translate("SuctionValuesMustBeDecreasingAndUnique"), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2w"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            blnGood = False
                        End If
                        If blnGood = False Then
                            Exit For
                        End If
                        y_curr = y_values(i)
                        ' Example with x = 10, 100 and y = 0.4, 0.3: x_prev = -100, x_curr = -10,
                        ' the midpoint is -55 and the slope is (0.4 - 0.3) / 90, about 0.00111,
                        ' stored as suction 55 with that slope.
                        x_avg = (x_prev + x_curr) / 2
                        slope = (y_curr - y_prev) / (x_curr - x_prev)
                        ' A positive slope means the y value falls as suction rises; the first
                        ' zero or negative slope shows one warning and ends the loop, and the
                        ' function then returns False without opening the file.
                        If slope > 0 Then
                            x_Digi.Add(-x_avg)
                            y_Digi.Add(slope)
                        Else
                            If blnGood = True Then
                                strMessage = "Zero or negative slope found on soil-water characteristic curve for material " & aSoil.SoilName & "!"
                                MessageBox.Show(GlobalSettings.Language.Translate(strMessage), defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2w"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                blnGood = False
                            End If
                            Exit For
                        End If
                    Else
                        MessageBox.Show(GlobalSettings.Language.Translate("SWCCCurveMustHaveAtLeast3PointsInATransientAnalysisForMaterial{param1}", aSoil.SoilName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2w"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                Next

                If blnGood = True Then
                    Dim RIGHT_SHIFT_POINTS As Integer = 0 'default to 0, not used by the interface during the tranisent storage curve computations
                    Dim fitEstimationSwccNegSuctionKappa As Double
                    Dim fitEstimationSwccNegSuctionZeta As Double
                    Dim fitEstimationSwccNegSuctionLimit As Double
                    Dim hasConverged As Boolean
                    ' Fills the three fit-estimation values for this soil's SWCC method and unit
                    ' type; the limit and kappa are then passed to the digitiser.
                    GeneralCode.Get_FitEstimationLimits(aSoil.SoilSettings_SVFlux.swccMethod, svDataSource.GlobalModelSettings.UnitType, aSoil, fitEstimationSwccNegSuctionKappa, fitEstimationSwccNegSuctionZeta, fitEstimationSwccNegSuctionLimit, True)
                    Dim blnFitEstimation As Boolean = True
                    Dim iitrNum As Integer = 100
                    ' The lists written below are the same ones handed to Digi_m2wNegSuction, so
                    ' whatever it leaves in them, possibly nothing, is what reaches the file.
                    SYMENIAGraphRoutines.Digi_m2wNegSuction(aSoil.SoilSettings_SVFlux.swccMethod, aSoil, fitEstimationSwccNegSuctionLimit, fitEstimationSwccNegSuctionKappa, hasConverged, blnFitEstimation, iitrNum, RIGHT_SHIFT_POINTS, x_Digi, y_Digi, False)

                    '6. save the m2w digitized points to a seperate table file
                    Call SYMENIAUtilities.Algorithms.Bubble_Sort_Descending_ForDoubleList(y_Digi.Count, y_Digi, x_Digi)

                    ' The digitised lists are sorted by suction, largest first, with the slopes
                    ' moved alongside. The header count is the number of digitised points, not the
                    ' number of input points.
                    If x_Digi.Count > 0 Then
                        ' The header count is taken from the digitised lists, which can differ
                        ' from the number of input points.
                        swWrite = New IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
                        If blnInitial Then
                            If svDataSource.HasSVAirFlow Then
                                swWrite.WriteLine("msuc0 " & x_Digi.Count)
                            Else
                                swWrite.WriteLine("uw0 " & x_Digi.Count)
                            End If
                        ElseIf svDataSource.HasSVAirFlow Then
                            swWrite.WriteLine("msuc " & x_Digi.Count)
                        Else
                            swWrite.WriteLine("uw " & x_Digi.Count)
                        End If

                        For i As Integer = 0 To x_Digi.Count - 1
                            iCount2 += 1
                            ' x_Digi holds positive midpoint suctions, negated here so a stored 55
                            ' is written as -55.
                            strWriteLine = strWriteLine & (x_Digi(i) * -1) & " "
                            If iCount2 = 10 Then
                                swWrite.WriteLine(strWriteLine)
                                strWriteLine = ""
                                iCount2 = 0
                            End If
                        Next
                        swWrite.WriteLine(strWriteLine)
                        swWrite.WriteLine()
                        swWrite.WriteLine("Data")
                        swWrite.WriteLine()

                        ' The counter restarts for the slope block; the leftover x values were
                        ' already flushed just above.
                        iCount2 = 0
                        For i As Integer = 0 To x_Digi.Count - 1
                            iCount2 += 1
                            strWriteLine2 = strWriteLine2 & y_Digi(i) & " "
                            If iCount2 = 10 Then
                                swWrite.WriteLine(strWriteLine2)
                                strWriteLine2 = ""
                                iCount2 = 0
                            End If
                        Next
                        swWrite.WriteLine(strWriteLine2)

                        Return True
                    Else
                        ' Reached when digitising left no points; the message reports the soil's
                        ' mv value and name.
                        MessageBox.Show(GlobalSettings.Language.Translate("AfterAdjustmentOfTheSWCCPointsToMaintainAMinimumSlopeEquivalentToTheMvValueOf{param1}ThereIsNoPortionOfTheStorageCurveM2wThatHasInAPositiveSlopeForSoil'{param2}'", aSoil.SoilSettings_SVFlux.mv.ToString, aSoil.SoilName) & "'!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2w"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                MessageBox.Show(GlobalSettings.Language.Translate("SWCCMustHaveAtLeast3PointsForMaterial{param1}", aSoil.SoilName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2w"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
		Catch ex As Exception
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2w"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
		Finally
			If swWrite IsNot Nothing Then
				swWrite.Close()
			End If
		End Try

	End Function

	''' <summary>
	''' Writes supplied m2w values against negated suction, with the same file name, header keyword
	''' and layout rules as the SWCC writer. Needs at least two points.
	''' </summary>
	Public Shared Function Write_m2wDataPointsTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As Materials.OneSoil, ByVal blnInitial As Boolean, ByVal x_values As List(Of Double), ByVal y_values As List(Of Double), ByVal strFileName As String, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

		Dim swWrite As IO.StreamWriter = Nothing
		Try
			If blnInitial = True Then
				strFileName = strFileName.Replace(".tbd", "0.tbd")
			End If
			If x_values.Count > 1 Then
				swWrite = New IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
				If blnInitial Then
					If svDataSource.HasSVAirFlow Then
                        swWrite.WriteLine("msuc0 " & x_values.Count)
                    Else
                        swWrite.WriteLine("uw0 " & x_values.Count)
                    End If
                ElseIf svDataSource.HasSVAirFlow Then
                    swWrite.WriteLine("msuc " & x_values.Count)
                Else
                    swWrite.WriteLine("uw " & x_values.Count)
                End If
				Dim strWriteLine As String = ""
				Dim iCount As Integer = 0
                SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(x_values, y_values, 0, x_values.Count - 1)
                If SYMENIAUtilities.Algorithms.DuplicatePresent(x_values) Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "uw") & Environment.NewLine & Environment.NewLine & aSoil.SoilName, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "uw"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                ' Reverse and negate as in the SWCC writer: ascending 1, 10, 100 becomes -100 -10
                ' -1, with the m2w values following in the same order.
                For i As Integer = x_values.Count - 1 To 0 Step -1
					iCount += 1
					strWriteLine = strWriteLine & (x_values(i) * -1) & " "
					If iCount = 10 Then
						swWrite.WriteLine(strWriteLine)
						strWriteLine = ""
						iCount = 0
					End If
				Next
				swWrite.WriteLine(strWriteLine)
				swWrite.WriteLine()
				swWrite.WriteLine("Data")
				swWrite.WriteLine()

				strWriteLine = ""
				iCount = 0
				For i As Integer = x_values.Count - 1 To 0 Step -1
					iCount += 1
					strWriteLine = strWriteLine & y_values(i) & " "
					If iCount = 10 Then
						swWrite.WriteLine(strWriteLine)
						strWriteLine = ""
						iCount = 0
					End If
				Next
				swWrite.WriteLine(strWriteLine)
				Return True
			Else
				MessageBox.Show(GlobalSettings.Language.Translate("SWCCMustHaveAtLeast2PointsForMaterial{param1}", aSoil.SoilName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2w"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
				Return False
			End If
		Catch ex As Exception
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2w"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
		Finally
			If swWrite IsNot Nothing Then
				swWrite.Close()
			End If
		End Try

	End Function

    ''' <summary>
    ''' Take the Freezing point depression into account when constructing the corrected SFCC curve
    ''' </summary>
    ''' <param name="svDataSource"></param>
    ''' <param name="aSoil"></param>
    ''' <param name="suctionDataList"></param>
    ''' <param name="vwcDataList"></param>
    ''' <param name="strFileName"></param>
    ''' <param name="defaultMsgTitle"></param>
    ''' <param name="currentSection"></param>
    ''' <returns></returns>
    Public Shared Function Write_SfccEstimatedBySwccTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As Materials.OneSoil, ByVal suctionDataList As List(Of Double), ByVal vwcDataList As List(Of Double), ByVal strFileName As String, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

		Dim swWrite As IO.StreamWriter = Nothing
		Dim strWriteLine As String
        Dim strWriteLine3 As String
        Dim TempTableVWC_List As New List(Of Double)
        ' Each suction is divided by this factor to give a temperature below freezing; with a
        ' factor of 1000, a suction of 500 becomes 0.5.
        Dim FreeingDepression As Double = ClapeyronEquation.GetFreezingDepression(svDataSource)

        Dim rndNum As New Random()
        Try 'get the temperature
            ' Converted before the count check, so an empty list reaches the warning below with no
            ' file opened.
            For i As Integer = 0 To suctionDataList.Count - 1
                Dim temp As Double = suctionDataList(i) / FreeingDepression
                TempTableVWC_List.Add(temp)
            Next
            If TempTableVWC_List.Count > 1 Then
                swWrite = New IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
                ' The header keyword is Te, and the count is the number of converted points.
                swWrite.WriteLine("Te " & TempTableVWC_List.Count)
                strWriteLine = ""
                ' Sorts temperatures ascending and carries the water contents with them,
                ' reordering the vwcDataList object passed in.
                SYMENIA.SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(TempTableVWC_List, vwcDataList, 0, TempTableVWC_List.Count - 1)
                ' Largest magnitude first and negated: 0.1, 1 and 5 are written as -5, -1 and
                ' -0.1.
                For i As Integer = TempTableVWC_List.Count - 1 To 0 Step -1
                    Dim tempPoint As Double = (TempTableVWC_List(i)) * -1
                    ' Imperial models get the Celsius-to-Fahrenheit formula, so -5 becomes 23.
                    If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                        tempPoint = (1.8 * tempPoint) + 32
                    End If
                    strWriteLine = strWriteLine & tempPoint & " "
                    ' Breaks by index instead of a counter: with 25 points the lines hold indices
                    ' 24 to 20, 19 to 10 and 9 to 0, so the short line comes first and no trailing
                    ' empty line appears.
                    If i > 0 Then
                        If i Mod 10 = 0 Then
                            swWrite.WriteLine(strWriteLine)
                            strWriteLine = ""
                        End If
                    End If
                Next
                swWrite.WriteLine(strWriteLine)
                swWrite.WriteLine()
                swWrite.WriteLine("Data")
                swWrite.WriteLine()

                strWriteLine3 = ""

                ' Water contents follow the same descending index order, so each sits under its
                ' own temperature.
                For i As Integer = TempTableVWC_List.Count - 1 To 0 Step -1
                    strWriteLine3 = strWriteLine3 & vwcDataList(i) & " "
                    If i > 0 Then
                        If i Mod 10 = 0 Then
                            swWrite.WriteLine(strWriteLine3)
                            strWriteLine3 = ""
                        End If
                    End If
                Next
                swWrite.WriteLine(strWriteLine3)

                Return True
            Else
                MessageBox.Show(GlobalSettings.Language.Translate("SWCCMustHaveAtLeast2PointsForMaterial{param1}", aSoil.SoilName) & "!", defaultMsgTitle & " - " & currentSection & " - " & "Write SFCC Data File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("{param1}-{param2}-WritingSFCCDataFile", defaultMsgTitle, currentSection), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
		Finally
			If swWrite IsNot Nothing Then
				swWrite.Close()
			End If
		End Try

	End Function

	' here we are calculating the m2i from the m2w unc numbers
	Public Shared Function Write_M2iEstimatedByM2WDataTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As Materials.OneSoil, ByVal suctionDataList As List(Of Double), ByVal m2wDataList As List(Of Double), ByVal strFileName As String, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean

        Dim swWrite As IO.StreamWriter = Nothing
        Dim strWriteLine As String
        Dim strWriteLine2 As String
        Dim TempTableVWC_List As New List(Of Double)
        Dim TempTableM2I_List As New List(Of Double)
        ' Freezing depression factor; temperatures below are suction divided by F, and the m2i
        ' values are the m2w values scaled by F.
        Dim F As Double = ClapeyronEquation.GetFreezingDepression(svDataSource)
        ' Checked before the Try, so no file is opened; m2wDataList must be at least as long as
        ' suctionDataList, or the index error is caught below.
        If suctionDataList.Count < 2 Then
            MessageBox.Show(GlobalSettings.Language.Translate("SWCCMustHaveAtLeast2PointsForMaterial{param1}", aSoil.SoilName) & "!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2w"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Try
            ' Example with F = 1000: suction 500 gives temperature 0.5, and m2w 0.0001 gives m2i
            ' 0.1, or about 0.0556 in imperial units after dividing by 1.8 for the Fahrenheit
            ' degree.
            For i As Integer = 0 To suctionDataList.Count - 1
                TempTableVWC_List.Add(suctionDataList(i) / F)
                If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                    Dim M2F_CONV As Double = 1.8    'constant conversion factor when back calculating M2I with Fahrenheit units
                    TempTableM2I_List.Add(m2wDataList(i) * F / M2F_CONV)
                Else
                    TempTableM2I_List.Add(m2wDataList(i) * F)
                End If
            Next
            ' The file is opened before the duplicate check, which runs while the temperatures are
            ' written.
            swWrite = New IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
            swWrite.WriteLine("Te " & TempTableVWC_List.Count)
            strWriteLine = ""
            ' The sort routine handles equal x values the same as the original SYMENIA code
            SYMENIA.SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(TempTableVWC_List, TempTableM2I_List, 0, TempTableVWC_List.Count - 1)

            For i As Integer = TempTableVWC_List.Count - 1 To 0 Step -1
                ' After sorting, equal temperatures are neighbours, and they come from equal
                ' suctions; the first pair found shows a warning and returns False.
                If i > 0 AndAlso TempTableVWC_List(i) = TempTableVWC_List(i - 1) Then
                    MessageBox.Show(GlobalSettings.Language.Translate("DuplicateTemperatureValuesForTheSFCCForMaterial'{param1}'", aSoil.SoilName) & "'!", defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2i"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                Dim tempPoint As Double = (TempTableVWC_List(i)) * -1
                If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                    ' Same Celsius-to-Fahrenheit conversion as the SFCC writer; -0.5 becomes 31.1.
                    tempPoint = (1.8 * tempPoint) + 32
                End If
                strWriteLine = strWriteLine & tempPoint & " "
                ' Same index-based line breaking as the SFCC writer: any short line comes first
                ' and the last line holds indices 9 to 0.
                If i > 0 Then
                    If i Mod 10 = 0 Then
                        swWrite.WriteLine(strWriteLine)
                        strWriteLine = ""
                    End If
                End If
            Next
            swWrite.WriteLine(strWriteLine)
            swWrite.WriteLine()
            swWrite.WriteLine("Data")
            swWrite.WriteLine()

            strWriteLine2 = ""
            For i As Integer = TempTableVWC_List.Count - 1 To 0 Step -1
                ' The m2i values are written in the same descending index order as the
                ' temperatures, keeping pairs aligned.
                strWriteLine2 = strWriteLine2 & TempTableM2I_List(i) & " "
                If i > 0 Then
                    If i Mod 10 = 0 Then
                        swWrite.WriteLine(strWriteLine2)
                        strWriteLine2 = ""
                    End If
                End If
            Next

            swWrite.WriteLine(strWriteLine2)

            Return True
        Catch ex As Exception
            ' Exceptions, including a short m2wDataList, are shown in full under the m2i title and
            ' reported as False.
            MessageBox.Show(ex.ToString, defaultMsgTitle & " - " & currentSection & " - " & GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "m2i"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
		Finally
			If swWrite IsNot Nothing Then
				swWrite.Close()
			End If
		End Try

	End Function


#End Region


End Class
End Namespace
