' Writes plain-text table files to the path built by Get_PDEInputFileWritePath: a Skempton B
' table, per-soil sorption, diffusion and ka tables, and a tunnel time/rate table. Each function
' overwrites its file and writes a header line with a variable name and point count, then the x
' values, the word "Data", and the y values, several per line. Bad input and exceptions are
' reported in a MessageBox whose title is built from defaultMsgTitle and currentSection. In those
' cases the function returns False instead of throwing. Each stream is closed in a Finally block,
' so the file is closed on every exit.
Imports SYMENIA.SVSFEModels.SVSolid
Imports System.Math
Imports SYMENIA.Utilities
Imports SYMENIA.SYMENIAUtilities
Imports System.Windows
Imports System.Drawing

Namespace SVSFEModels
Partial Public Class SYMENIAWriteFiles

#Region "SkemptonBTable"
	''' <summary>
	''' Writes the Skempton B table for one function ID, using the PWP and Coefficient_B of every
	''' FunctionBList entry whose functionID equals lngBFunctionID. The global list is checked for
	''' two entries before filtering. The matching subset is checked again afterwards, because
	''' entries with other IDs can make the global count pass while this ID has only one point. At
	''' most ten points are written: 14 matches give the header "uw 10" and only the first ten pairs
	''' after the sort.
	''' </summary>
	Public Shared Function Write_B_Table_File(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal strFileName As String, ByVal lngBFunctionID As String, ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean
		Dim fileStream As System.IO.StreamWriter = Nothing
		Dim aFunctionB As SkemptonFunctions.FUNCTION_B
		Dim i As Integer, cntAllBVals As Integer
		Dim strLineData As String
		Dim uwList As New ArrayList
		Dim coef_BList As New ArrayList
		Try
			' This check runs before the file is opened, so a model with fewer than two B entries
			' in total leaves any existing file untouched.
			If svDataSource.GlobalModelSettings.SkemptionFunctionInfo.FunctionBList.Count < 2 Then
				MessageBox.Show(GlobalSettings.Language.Translate("SkemptonFunctionDataMustHaveAtLeast2Points", Nothing, Nothing, Nothing, Nothing, Nothing), defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Skempton B", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Return False
			End If
			' The stream is opened with append set to False, so an existing file is overwritten;
			' from here on, every return path goes through Finally, which closes the stream.
			fileStream = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)


			cntAllBVals = svDataSource.GlobalModelSettings.SkemptionFunctionInfo.FunctionBList.Count
			For i = 0 To cntAllBVals - 1
				aFunctionB = svDataSource.GlobalModelSettings.SkemptionFunctionInfo.FunctionBList(i)

				' An empty ID matches nothing, so uwList stays empty and the check below rejects
				' it; CInt throws on a non-numeric ID, and the Catch reports that.
				If lngBFunctionID <> "" Then
					If aFunctionB.functionID = CInt(lngBFunctionID) Then
						uwList.Add(aFunctionB.PWP)
						coef_BList.Add(aFunctionB.Coefficient_B)
					End If
				End If

			Next
			' This counts only the matching points; the file is already open, so a rejection here
			' leaves it created but empty.
			cntAllBVals = uwList.Count()
			If cntAllBVals < 2 Then
				MessageBox.Show(GlobalSettings.Language.Translate("SkemptonFunctionDataMustHaveAtLeast2Points", Nothing, Nothing, Nothing, Nothing, Nothing), defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Skempton B", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Return False
			End If
			' Fewer than two matching points were rejected above, so the header is always
			' written here.
			If cntAllBVals > 0 Then

				' The count in the header is capped at ten so that it matches the number of values
				' written below.
				fileStream.WriteLine("uw " + CStr(IIf(cntAllBVals >= 10, 10, cntAllBVals)))

				' Both lists are passed with the full index range; the loops below read them by
				' the same index, so they rely on this call keeping each pressure aligned with its
				' coefficient, and they take only the first ten positions.
				Call SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForSingleArray(uwList, coef_BList, 0, uwList.Count - 1)

			End If

			cntAllBVals = IIf(cntAllBVals >= 10, 10, cntAllBVals)
			strLineData = ""

			' Each value is preceded by a space, so the row starts with one, e.g. " 0 50 100".
			For i = 0 To cntAllBVals - 1
				strLineData = strLineData + " " + CStr(uwList(i))
			Next

			fileStream.WriteLine(strLineData)

			fileStream.WriteLine()
			' Unlike the per-soil tables, no blank line follows "Data" here.
			fileStream.WriteLine("Data")

			strLineData = ""

			For i = 0 To cntAllBVals - 1

				strLineData = strLineData + " " + CStr(coef_BList(i))
			Next

			fileStream.WriteLine(strLineData)

			Return True

		Catch e As Exception

			' The full exception text is shown, including the stack trace; Finally still closes
			' the stream.
			MessageBox.Show(e.ToString(), defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Skempton B", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

			Return False
		Finally

			If fileStream IsNot Nothing Then
				fileStream.Close()
			End If

		End Try

	End Function
#End Region

#Region "SorptionTable"
	''' <summary>
	''' Writes a soil's sorption table as the derivative of its curve: the x row holds midpoints of
	''' consecutive sorted x values and the Data row holds the slope between each pair, so n points
	''' give n-1 entries. For x = 0, 10, 30 and y = 1, 3, 7 the file gets "sorb 2", midpoints "5 20"
	''' and slopes "0.2 0.2". The file name is the model ID, the soil name after
	''' NameNonLetterDigitReplace, and _Sorb.tbd.
	''' </summary>
	Public Shared Function Write_AdsTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As SVSFEModels.Materials.OneSoil, ByVal x_values As System.Collections.Generic.List(Of Double), ByVal y_values As System.Collections.Generic.List(Of Double), ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean
		Dim fileStream As System.IO.StreamWriter = Nothing
		Dim strLineData As String
		Dim slopeString As String
		Dim strFileName As String
		Dim slope As Double
		Dim i As Integer
		Dim cnt As Integer
		Try
			strFileName = svDataSource.ModelID + "_" + GeneralCode.NameNonLetterDigitReplace((aSoil.SoilName)) + "_Sorb.tbd"
			' Three or more points are required, so at least two midpoint/slope pairs are written;
			' with two or fewer, no file is created and the message below is shown.
			If x_values.Count > 2 Then
				fileStream = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
				' The header is written before sorting and the duplicate check, so a duplicate
				' rejection leaves a file holding only this line.
				fileStream.WriteLine("sorb " + CStr(x_values.Count - 1))

				SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(x_values, y_values, 0, x_values.Count - 1)

				' This is checked after sorting, because a repeated x would make x(i+1) - x(i)
				' zero in the slope division below.
				If SYMENIAUtilities.Algorithms.DuplicatePresent(x_values) Then
					MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "Adsorption", Nothing, Nothing, Nothing, Nothing) + Environment.NewLine + Environment.NewLine + aSoil.SoilName, defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Adsorption", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Return False
				End If

				strLineData = ""
				cnt = 0
				' Values are written ten per line with a trailing space; after the loop the
				' remainder is flushed, which writes an empty line when the count is a multiple of
				' ten.
				For i = 0 To x_values.Count - 2
					cnt += 1
					strLineData = strLineData + CStr((x_values(i + 1) + x_values(i)) / 2) + " "
					If cnt = 10 Then
						fileStream.WriteLine(strLineData)
						strLineData = ""
						cnt = 0
					End If
				Next
				fileStream.WriteLine(strLineData)

				fileStream.WriteLine()
				fileStream.WriteLine("Data")
				fileStream.WriteLine()


				slopeString = ""
				cnt = 0
				For i = 0 To y_values.Count - 2
					cnt += 1
					' The loop indexes x_values with the y loop's index, so y_values must have the
					' same count as x_values.
					slope = (y_values(i + 1) - y_values(i)) / (x_values(i + 1) - x_values(i))
					slopeString = slopeString + CStr(slope) + " "
					If cnt = 10 Then
						fileStream.WriteLine(slopeString)
						slopeString = ""
						cnt = 0
					End If
				Next
				fileStream.WriteLine(slopeString)
				Return True
			Else
				MessageBox.Show(GlobalSettings.Language.Translate("AdsorptionDataMustHaveAtLeast2PointsForMaterial{param1}", aSoil.SoilName, Nothing, Nothing, Nothing, Nothing) + "!", defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Adsorption", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Return False
			End If
		Catch e As Exception
			MessageBox.Show(e.ToString(), defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Adsorption", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		Finally
			If fileStream IsNot Nothing Then
				fileStream.Close()
			End If
		End Try
	End Function
#End Region

#Region "DiffusionTable"
	''' <summary>
	''' Writes a soil's diffusion table straight from the points: the sorted x values, then "Data",
	''' then the y values in the same order, ten per line. The header "vwc N" carries the full point
	''' count, so 3 points give "vwc 3" followed by three values in each row.
	''' </summary>
	Public Shared Function Write_DiffTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As SVSFEModels.Materials.OneSoil, ByVal x_values As System.Collections.Generic.List(Of Double), ByVal y_values As System.Collections.Generic.List(Of Double), ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean
		Dim fileStream As System.IO.StreamWriter = Nothing
		Dim strLineData As String
		Dim WCString As String
		Dim strFileName As String
		Dim i As Integer
		Dim cnt As Integer
		Try
			strFileName = svDataSource.ModelID + "_" + GeneralCode.NameNonLetterDigitReplace((aSoil.SoilName)) + "_Diff.tbd"
			' Two points are enough here, unlike the sorption table, because no differences
			' between neighbours are taken.
			If x_values.Count > 1 Then
				fileStream = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
				' The header is written before the sort and the duplicate check, so rejecting
				' duplicates still leaves this line in the file.
				fileStream.WriteLine("vwc " + CStr(x_values.Count))
				SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(x_values, y_values, 0, x_values.Count - 1)
				' Duplicates are rejected even though no division follows, so every x value
				' written to this table is distinct.
				If SYMENIAUtilities.Algorithms.DuplicatePresent(x_values) Then
					MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "Diffusion", Nothing, Nothing, Nothing, Nothing) + Environment.NewLine + Environment.NewLine + aSoil.SoilName, defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Diffusion", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Return False
				End If
				strLineData = ""
				cnt = 0
				For i = 0 To x_values.Count - 1
					cnt += 1
					strLineData = strLineData + CStr(x_values(i)) + " "
					If cnt = 10 Then
						fileStream.WriteLine(strLineData)
						strLineData = ""
						cnt = 0
					End If
				Next
				fileStream.WriteLine(strLineData)
				fileStream.WriteLine()
				fileStream.WriteLine("Data")
				fileStream.WriteLine()
				WCString = ""
				cnt = 0
				' The y row is read pairwise with the x row by index, so y_values must match
				' x_values in length.
				For i = 0 To y_values.Count - 1
					cnt += 1
					WCString = WCString + CStr(y_values(i)) + " "
					If cnt = 10 Then
						fileStream.WriteLine(WCString)
						WCString = ""
						cnt = 0
					End If
				Next
				fileStream.WriteLine(WCString)
				Return True
			Else
				MessageBox.Show(GlobalSettings.Language.Translate("DiffusionDataMustHaveAtLeast2PointsForMaterial{param1}", aSoil.SoilName, Nothing, Nothing, Nothing, Nothing) + "!", defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Diffusion", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Return False
			End If
		Catch e As Exception
			MessageBox.Show(e.ToString(), defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Diffusion", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		Finally
			If fileStream IsNot Nothing Then
				fileStream.Close()
			End If
		End Try
	End Function
#End Region

#Region "KaTable"
	''' <summary>
	''' Writes a soil's ka table in the same layout as the diffusion table. The header word comes
	''' from Get_KaFOVName for the soil's kaDataFOV setting and is followed by the point count.
	''' </summary>
	Public Shared Function Write_KaTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As SVSFEModels.Materials.OneSoil, ByVal x_values As System.Collections.Generic.List(Of Double), ByVal y_values As System.Collections.Generic.List(Of Double), ByVal defaultMsgTitle As String, ByVal currentSection As String) As Boolean
		Dim fileStream As System.IO.StreamWriter = Nothing
		Dim strLineData As String
		Dim strFileName As String
		Dim yString As String
		Dim i As Integer
		Dim cnt As Integer
		Try
			strFileName = svDataSource.ModelID + "_" + GeneralCode.NameNonLetterDigitReplace((aSoil.SoilName)) + "_ka.tbd"
			If x_values.Count > 1 Then
				fileStream = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, strFileName), False)
				' The header name is read from aSoil.SoilSettings_AIRFLOW, so that object must be
				' set before this call; if it is Nothing, this line throws and the Catch reports
				' it.
				fileStream.WriteLine(SVAirFlow.ConstantTables.Get_KaFOVName(aSoil.SoilSettings_AIRFLOW.kaDataFOV) + " " + CStr(x_values.Count))
				SYMENIAUtilities.Algorithms.QuickSortIncreasing_ForDoubleList(x_values, y_values, 0, x_values.Count - 1)
				' After sorting, the table needs distinct x values; a repeated value stops the
				' write with a message that names the soil.
				If SYMENIAUtilities.Algorithms.DuplicatePresent(x_values) Then
					MessageBox.Show(GlobalSettings.Language.Translate("TR_DuplicateDataIn{param1}TableValues", "ka", Nothing, Nothing, Nothing, Nothing) + Environment.NewLine + Environment.NewLine + aSoil.SoilName, defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "k", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Return False
				End If
				strLineData = ""
				cnt = 0
				For i = 0 To x_values.Count - 1
					cnt += 1
					strLineData = strLineData + CStr(x_values(i)) + " "
					If cnt = 10 Then
						fileStream.WriteLine(strLineData)
						strLineData = ""
						cnt = 0
					End If
				Next
				fileStream.WriteLine(strLineData)
				fileStream.WriteLine()
				fileStream.WriteLine("Data")
				fileStream.WriteLine()
				yString = ""
				cnt = 0
				' Rows are ten values wide, as in the other per-soil tables; the final WriteLine
				' flushes any remainder.
				For i = 0 To y_values.Count - 1
					cnt += 1
					yString = yString + CStr(y_values(i)) + " "
					If cnt = 10 Then
						fileStream.WriteLine(yString)
						yString = ""
						cnt = 0
					End If
				Next
				fileStream.WriteLine(yString)
				Return True
			Else
				MessageBox.Show(GlobalSettings.Language.Translate("ConductivityCurveMustHaveAtLeast2PointsForMaterial{param1}", aSoil.SoilName, Nothing, Nothing, Nothing, Nothing) + "!", defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "k", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Return False
			End If
		Catch e As Exception
			MessageBox.Show(e.ToString(), defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "k", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		Finally
			If fileStream IsNot Nothing Then
				fileStream.Close()
			End If
		End Try
	End Function

#End Region

#Region "Tunnel Table"
	''' <summary>
	''' Writes a tunnel's time/rate table for the product chosen by softwareid: the header "t N",
	''' the Time values, "Data", then the Rate values from the matching list on aTunnel. Each
	''' product needs at least two points. SVSOLID, and any value not listed, writes no header or
	''' rows, leaving only the blank lines and "Data", and still returns True.
	''' </summary>
	Public Shared Function WriteTunnelTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, aTunnel As OneTunnel, fileName As String, ByVal softwareid As GlobalSettings.SYMENIA_SOFTWARE, defaultMsgTitle As String, ByVal currentSection As String) As Boolean

		Dim fileStream As System.IO.StreamWriter = Nothing
		Dim i As Integer
		Dim cnt As Integer
		Dim strLineData As String

		Try
			If svDataSource Is Nothing OrElse aTunnel Is Nothing Then
				MessageBox.Show(GlobalSettings.Language.Translate("WriteTunnel({param1})DataTableFail", fileName, Nothing, Nothing, Nothing, Nothing), defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Tunnel", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return False
			End If

			fileStream = New System.IO.StreamWriter(Get_PDEInputFileWritePath(svDataSource, fileName), False)
			cnt = 0
			strLineData = ""
			' Line breaking differs from the soil tables: cnt is tested before it is incremented,
			' so a line is flushed after its eleventh value; 25 times give lines of 11, 11 and 3
			' values.
			Select Case softwareid
				Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
					' The point-count check runs after the file was opened, so a rejection leaves
					' an empty file behind.
					If aTunnel.SVFluxRateCount <= 1 Then
						MessageBox.Show(GlobalSettings.Language.Translate("WriteTunnel({param1})DataTableFailItNeedsTwoOrMorePoints", fileName, Nothing, Nothing, Nothing, Nothing), defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Tunnel", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
						Return False
					End If
					fileStream.WriteLine("t " + CStr(aTunnel.SVFluxRateCount))
					For i = 0 To aTunnel.SVFluxRateCount - 1
						strLineData = strLineData + CStr(aTunnel.SVFluxRateData(i).Time) + " "
						If cnt >= 10 Then
							fileStream.WriteLine(strLineData)
							strLineData = ""
							cnt = 0
						Else
							cnt += 1
						End If
					Next
					fileStream.WriteLine(strLineData)

				Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
					If aTunnel.SVHeatRateCount <= 1 Then
						MessageBox.Show(GlobalSettings.Language.Translate("WriteTunnel({param1})DataTableFailItNeedsTwoOrMorePoints", fileName, Nothing, Nothing, Nothing, Nothing), defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Tunnel", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
						Return False
					End If
					fileStream.WriteLine("t " + CStr(aTunnel.SVHeatRateCount))
					For i = 0 To aTunnel.SVHeatRateCount - 1
						strLineData = strLineData + CStr(aTunnel.SVHeatRateData(i).Time) + " "
						If cnt >= 10 Then
							fileStream.WriteLine(strLineData)
							strLineData = ""
							cnt = 0
						Else
							cnt += 1
						End If
					Next
					fileStream.WriteLine(strLineData)

				Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
					If aTunnel.SVAirFlowRateCount <= 1 Then
						MessageBox.Show(GlobalSettings.Language.Translate("WriteTunnel({param1})DataTableFailItNeedsTwoOrMorePoints", fileName, Nothing, Nothing, Nothing, Nothing), defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Tunnel", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
						Return False
					End If
					fileStream.WriteLine("t " + CStr(aTunnel.SVAirFlowRateCount))
					For i = 0 To aTunnel.SVAirFlowRateCount - 1
						strLineData = strLineData + CStr(aTunnel.SVAirFlowRateData(i).Time) + " "
						If cnt >= 10 Then
							fileStream.WriteLine(strLineData)
							strLineData = ""
							cnt = 0
						Else
							cnt += 1
						End If
					Next
					fileStream.WriteLine(strLineData)


				Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
					If aTunnel.ChemFluxRateCount <= 1 Then
						MessageBox.Show(GlobalSettings.Language.Translate("WriteTunnel({param1})DataTableFailedItNeedsTwoOrMorePoints", fileName, Nothing, Nothing, Nothing, Nothing), defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Tunnel", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
						Return False
					End If
					fileStream.WriteLine("t " + CStr(aTunnel.ChemFluxRateCount))
					For i = 0 To aTunnel.ChemFluxRateCount - 1
						strLineData = strLineData + CStr(aTunnel.ChemFluxRateData(i).Time) + " "
						If cnt >= 10 Then
							fileStream.WriteLine(strLineData)
							strLineData = ""
							cnt = 0
						Else
							cnt += 1
						End If
					Next
					fileStream.WriteLine(strLineData)

				Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID

			End Select

			' The Data section is written by a second Select Case on the same softwareid, so each
			' branch there must use the same list and count as its header branch above.
			fileStream.WriteLine()
			fileStream.WriteLine("Data")
			fileStream.WriteLine()
			cnt = 0
			strLineData = ""
			' Resetting cnt and strLineData makes the Rate rows break at the same positions as the
			' Time rows.
			Select Case softwareid
				Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
					For i = 0 To aTunnel.SVFluxRateCount - 1
						strLineData = strLineData + CStr(aTunnel.SVFluxRateData(i).Rate) + " "
						If cnt >= 10 Then
							fileStream.WriteLine(strLineData)
							strLineData = ""
							cnt = 0
						Else
							cnt += 1
						End If
					Next
					fileStream.WriteLine(strLineData)

				Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
					For i = 0 To aTunnel.SVHeatRateCount - 1
						strLineData = strLineData + CStr(aTunnel.SVHeatRateData(i).Rate) + " "
						If cnt >= 10 Then
							fileStream.WriteLine(strLineData)
							strLineData = ""
							cnt = 0
						Else
							cnt += 1
						End If
					Next
					fileStream.WriteLine(strLineData)

				Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
					For i = 0 To aTunnel.SVAirFlowRateCount - 1
						strLineData = strLineData + CStr(aTunnel.SVAirFlowRateData(i).Rate) + " "
						If cnt >= 10 Then
							fileStream.WriteLine(strLineData)
							strLineData = ""
							cnt = 0
						Else
							cnt += 1
						End If
					Next
					fileStream.WriteLine(strLineData)

				Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
					For i = 0 To aTunnel.ChemFluxRateCount - 1
						strLineData = strLineData + CStr(aTunnel.ChemFluxRateData(i).Rate) + " "
						If cnt >= 10 Then
							fileStream.WriteLine(strLineData)
							strLineData = ""
							cnt = 0
						Else
							cnt += 1
						End If
					Next
					fileStream.WriteLine(strLineData)

				Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID

			End Select
		Catch e As Exception
			' A generic failure message is shown instead of the exception text; the stream is
			' closed here and again in Finally.
			MessageBox.Show(GlobalSettings.Language.Translate("WriteTunnel({param1})DataTableFailed", fileName, Nothing, Nothing, Nothing, Nothing), defaultMsgTitle + " - " + currentSection + " - " + GlobalSettings.Language.Translate("TR_Write{param1}TableFile", "Tunnel", Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
			If fileStream IsNot Nothing Then
				fileStream.Close()
			End If
			Return False
		Finally
			If fileStream IsNot Nothing Then
				fileStream.Close()
			End If
		End Try
		' This line is reached only when the Try body completes; every earlier exit returns False.
		Return True

	End Function

#End Region

End Class

End Namespace
