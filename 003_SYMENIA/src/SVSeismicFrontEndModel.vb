' Post-processes seismic solver output on disk so it can be plotted. SeismicAcuMeshRender backs up
' the mesh .dat results and reads their variable header through ParseVariablesLineNew, which first
' waits with WaitForFile and CheckIfFileIsInUse until the file can be opened. It then adds X/Y/Z
' and totd columns, moves each node's coordinate by its displacement, rewrites the unit tags in
' the title and writes the .dat back. SeismicPlotOutputUpdate separately turns each plot's .txt
' output into a time/value listing and keeps the solver's file as .org. The class also holds a
' SeismicAnalysisModel, created by the constructor, which FindModelIndex searches to map a soil
' index to a model index.
Imports SYMENIA.CalroTec
Imports SYMENIA.TalbeNo
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels

<Serializable()>
Public Class SVSeismicFrontEndModel

#Region "Properties"

	''' <summary>
	''' Backing field for SeismicAnalysisModel. The constructor fills it, so FindModelIndex can run
	''' without a setter call, but the setter accepts Nothing.
	''' </summary>
	Private m_seismicAnalysisModel As SeismicAnalysisModel
	''' <summary>
	''' Seismic analysis model properties
	''' </summary>
	Public Property SeismicAnalysisModel() As TalbeNo.SeismicAnalysisModel
		Get
			Return m_seismicAnalysisModel
		End Get
		Set(ByVal value As TalbeNo.SeismicAnalysisModel)
			m_seismicAnalysisModel = value
		End Set
	End Property

	Private m_seismicExecutableSolver As String
	Property SeismicAExecutableSolver() As String
		Get
			Return m_seismicExecutableSolver
		End Get
		Set(ByVal value As String)
			m_seismicExecutableSolver = value
		End Set
	End Property

#End Region

#Region "Functions"

	''' <summary>
	''' class constructor 
	''' </summary>
	Public Sub New()

		' Creating the model here gives FindModelIndex a non-null object to search on a freshly
		' built instance.
		m_seismicAnalysisModel = New SeismicAnalysisModel

	End Sub

	''' <summary>
	''' Convert accumesh Output file into the table (DEF Version 1 )
	''' </summary>
	Public Function SeismicAcuMeshRender(ByVal officeModel As Model.LanroRenModel, ByVal modelExecuteFolder As String) As Boolean

		' The results file sits in the "output" subfolder of the run folder and is named after the
		' plot title from the model's data source, plus ".dat".
		Dim acuMeshDATFileName As String = System.IO.Path.Combine(modelExecuteFolder, "output", SYMENIAOutputSettings.GetAcumeshDATPlotTitle(officeModel.svFEModelDataSource) + ".dat")
		Dim variableDic As New Dictionary(Of String, Integer)
		Dim variableline As String = ""
		Dim x As Double
		Dim ux As Double
		Dim y As Double
		Dim uy As Double
		Dim z As Double


		' A missing file ends the render with False after the error dialog, before any backup or
		' rewrite is attempted.
		If Not System.IO.File.Exists(acuMeshDATFileName) Then
			'error popup
			MessageBox.Show("Generation of Results data file incomplete due to an error.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Return False
		End If

		' The old backup is deleted first because File.Copy without overwrite throws when the
		' target exists; the .old copy keeps the solver's unmodified data, since the .dat is
		' overwritten at the end.
		If System.IO.File.Exists(acuMeshDATFileName.Replace(".dat", ".old")) Then
			System.IO.File.Delete(acuMeshDATFileName.Replace(".dat", ".old"))
		End If
		System.IO.File.Copy(acuMeshDATFileName, acuMeshDATFileName.Replace(".dat", ".old"))

		' Counts the columns appended to variableDic that the solver did not write; the importer
		' below is built with this count.
		Dim newVariableCount As Integer = 0

		' When set, the relative displacements Uxr/Uyr/Uzr are added instead of Ux/Uy/Uz, but only
		' for axes whose relative column exists.
		Dim useDisplacement As Boolean = officeModel.svFEModelDataSource.GlobalModelSettings.SeismicModelSettings.UseRelativeDisplacement

		'check vaiable list
		If ParseVariablesLineNew(acuMeshDATFileName, variableline, variableDic) Then

			' Reached only when ParseVariablesLineNew found a non-empty header; otherwise the
			' whole block is skipped and the function ends returning the default False. These
			' flags record which columns the solver wrote, before X/Y/Z/totd are added.
			Dim hasXm = variableDic.ContainsKey("Xm")
			Dim hasYm = variableDic.ContainsKey("Ym")
			Dim hasZm = variableDic.ContainsKey("Zm")
			Dim hasUx = variableDic.ContainsKey("Ux")
			Dim hasUy = variableDic.ContainsKey("Uy")
			Dim hasUz = variableDic.ContainsKey("Uz")
			Dim hasUxr = variableDic.ContainsKey("Uxr")
			Dim hasUyr = variableDic.ContainsKey("Uyr")
			Dim hasUzr = variableDic.ContainsKey("Uzr")
			Dim hasTotd = variableDic.ContainsKey("totd")

			' Missing names are appended at index Count, after the solver's columns. Example:
			' header Xm,Ym,Ux,Uy gives 0..3, so X becomes 4, Y 5 and, in 2D, totd 6.
			If Not variableDic.ContainsKey("X") Then
				variableDic.Add("X", variableDic.Count)
				newVariableCount += 1
			End If

			If Not variableDic.ContainsKey("Y") Then
				variableDic.Add("Y", variableDic.Count)
				newVariableCount += 1
			End If
			' 3D
			If officeModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
				' A Z column is added only for three-dimensional systems.
				If Not variableDic.ContainsKey("Z") Then
					variableDic.Add("Z", variableDic.Count)
					newVariableCount += 1
				End If
			End If

			If Not variableDic.ContainsKey("totd") Then
				variableDic.Add("totd", variableDic.Count)
				newVariableCount += 1
			End If

			' The importer is told how many extra columns to expect beyond those in the file's
			' header.
			Dim acuMeshDATFile = New SVCommon.Importers.ImportAcuMeshDATFile(newVariableCount)
			acuMeshDATFile.Read(acuMeshDATFileName, Nothing, Nothing)

			' With no zones read, the .dat is left as the solver wrote it (the .old copy already
			' exists) and the render reports False.
			If acuMeshDATFile.Zones.Count = 0 Then

				MessageBox.Show("Generation of Results data file incomplete; solver failed to generate any output.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return False


			End If

			Dim timestepCount = 0

			If Not officeModel.svFEModelDataSource.SVSeismicSettings Is Nothing Then
				timestepCount = officeModel.svFEModelDataSource.SVSeismicSettings.MainTimeSteps.Count
			End If

			Try
				'add updated information
				For Each SVZone As SVCommon.Geometry.Zoned In acuMeshDATFile.Zones

					' Every node of every zone is processed; Datum(node, column) is addressed
					' through the column indexes held in variableDic.
					For index = 0 To SVZone.NodeCount - 1

						' The X slot is named "X" in both the file and zone variable lists only
						' when the file lacks an X column, so the name is written once, not per
						' node.
						If hasXm And hasUx Then

							If Not acuMeshDATFile.Variables.Contains("X") Then
								If variableDic("X") <= acuMeshDATFile.Variables.Count Then
									acuMeshDATFile.Variables(variableDic("X")) = "X"
									SVZone.Variables(variableDic("X")) = "X"
								End If

							End If
							'the first sample X + Ux
							SVZone.Datum(index, variableDic("X")) = SVZone.Datum(index, variableDic("Xm"))

							If useDisplacement And hasUxr Then
								' The copy into X must come before the addition: X keeps the
								' undeformed coordinate and Xm becomes the displaced one. Example:
								' Xm=10, Ux=0.5 gives X=10 and Xm=10.5.
								SVZone.Datum(index, variableDic("Xm")) += SVZone.Datum(index, variableDic("Uxr"))
							Else
								SVZone.Datum(index, variableDic("Xm")) += SVZone.Datum(index, variableDic("Ux"))
							End If

						End If

						' Same treatment for Y, requiring both Ym and Uy.
						If hasYm Then

							If hasUy Then
								If Not acuMeshDATFile.Variables.Contains("Y") Then
									If Not acuMeshDATFile.Variables.Contains("Y") Then

										If variableDic("Y") <= acuMeshDATFile.Variables.Count Then
											acuMeshDATFile.Variables(variableDic("Y")) = "Y"
											SVZone.Variables(variableDic("Y")) = "Y"
										End If

									End If
								End If
								'the first sample Y + Uy
								SVZone.Datum(index, variableDic("Y")) = SVZone.Datum(index, variableDic("Ym"))
								If useDisplacement And hasUyr Then
									SVZone.Datum(index, variableDic("Ym")) += SVZone.Datum(index, variableDic("Uyr"))
								Else
									SVZone.Datum(index, variableDic("Ym")) += SVZone.Datum(index, variableDic("Uy"))
								End If

							End If
						End If

						' Same treatment for Z, requiring both Zm and Uz.
						If hasZm Then
							If hasUz Then
								If Not acuMeshDATFile.Variables.Contains("Z") Then
									If Not acuMeshDATFile.Variables.Contains("Z") Then

										If variableDic("Z") <= acuMeshDATFile.Variables.Count Then
											acuMeshDATFile.Variables(variableDic("Z")) = "Z"
											SVZone.Variables(variableDic("Z")) = "Z"
										End If

									End If
								End If
								'the first sample Z + Uz
								SVZone.Datum(index, variableDic("Z")) = SVZone.Datum(index, variableDic("Zm"))
								If useDisplacement And hasUzr Then
									SVZone.Datum(index, variableDic("Zm")) += SVZone.Datum(index, variableDic("Uzr"))
								Else
									SVZone.Datum(index, variableDic("Zm")) += SVZone.Datum(index, variableDic("Uz"))
								End If

							End If
						End If

						'total displacement
						If officeModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

							' In 3D, totd is computed only when Ux, Uy and Uz all exist and the
							' solver did not already write totd. It always uses the absolute
							' displacements, never the relative ones. Example: 3, 4, 12 gives 13.
							If hasUx Then
								If hasUy Then
									If hasUz Then
										If Not hasTotd Then

											If Not acuMeshDATFile.Variables.Contains("totd") Then
												If variableDic("totd") <= acuMeshDATFile.Variables.Count Then
													acuMeshDATFile.Variables(variableDic("totd")) = "totd"
													SVZone.Variables(variableDic("totd")) = "totd"
												End If

											End If
											x = SVZone.Datum(index, variableDic("Ux"))
											y = SVZone.Datum(index, variableDic("Uy"))
											z = SVZone.Datum(index, variableDic("Uz"))
											SVZone.Datum(index, variableDic("totd")) = (x * x + y * y + z * z) ^ 0.5
										End If

									End If
								End If


							End If


						ElseIf hasUx Then
							' In 2D, totd is the in-plane magnitude, e.g. Ux=3, Uy=4 gives 5.
							If hasUy Then
								If Not hasTotd Then

									If Not acuMeshDATFile.Variables.Contains("totd") Then
										If variableDic("totd") <= acuMeshDATFile.Variables.Count Then
											acuMeshDATFile.Variables(variableDic("totd")) = "totd"
											SVZone.Variables(variableDic("totd")) = "totd"
										End If

									End If

									ux = SVZone.Datum(index, variableDic("Ux"))
									uy = SVZone.Datum(index, variableDic("Uy"))
									SVZone.Datum(index, variableDic("totd")) = (ux * ux + uy * uy) ^ 0.5
								End If

							End If
						End If

						' This runs inside the node loop, so the Contains test keeps the " TIME="
						' tag from being appended more than once per zone.
						If Not SVZone.FullTitle.Contains("TIME=") Then
							SVZone.FullTitle &= " TIME=" & SVZone.CurrentTime
						End If

					Next

				Next
			Finally

			End Try

			'update length unit and time unit in title
			Dim updateLengthUnit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, officeModel.svFEModelDataSource.GlobalModelSettings.UnitType, officeModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, "length", "")
			' The time unit is written as stored in the model's unit settings, while the length
			' unit is looked up for that unit system.
			Dim updateTimeUnit As String = officeModel.svFEModelDataSource.GlobalModelSettings.UnitS.time

			Dim updateTitle = acuMeshDATFile.Title
			Dim LengthUnitName As String = "lengthunit:"
			Dim TimeUnitName As String = "timeunit:"
			' Both tags are searched with a leading space, and a position of 0 or -1 is treated as
			' absent by the > 0 tests below.
			Dim lengthPosition As Integer = updateTitle.IndexOf(" " + LengthUnitName)
			Dim timePosition As Integer = updateTitle.IndexOf(" " + TimeUnitName)
			Dim timeEndPosition = -1
			' timeEndPosition is the space that follows the time value, so the text after it can
			' be kept.
			If timePosition > 0 Then timeEndPosition = updateTitle.IndexOf(" ", timePosition + 1)
			' If either unit string is empty, the title is written back unchanged.
			If Not String.IsNullOrEmpty(updateLengthUnit) AndAlso Not String.IsNullOrEmpty(updateTimeUnit) Then
				If lengthPosition > 0 AndAlso timeEndPosition > 0 Then
					' Everything between "lengthunit:" and the end of the time value is replaced.
					' Example: "Run lengthunit:ft timeunit:s extra" becomes "Run lengthunit:m
					' timeunit:s extra" when the units are m and s.
					updateTitle = updateTitle.Substring(0, lengthPosition + 1 + LengthUnitName.Length) + updateLengthUnit + " " + TimeUnitName + updateTimeUnit + updateTitle.Substring(timeEndPosition)
				ElseIf lengthPosition > 0 Then
					' When the time tag is missing or is the last token, everything after
					' "lengthunit:" is replaced by the two new tags.
					updateTitle = updateTitle.Substring(0, lengthPosition + 1 + LengthUnitName.Length) + updateLengthUnit + " " + TimeUnitName + updateTimeUnit
				Else
					' When no tag exists, the two unit tags are appended to the title.
					updateTitle = updateTitle + " " + LengthUnitName + updateLengthUnit + " " + TimeUnitName + updateTimeUnit
				End If
			End If

			' Overwrites the original .dat with the modified zones and title.
			Dim exportAcuMesh As New SVCommon.Exporters.ExportDATFile(updateTitle, acuMeshDATFile.Zones)
			exportAcuMesh.Write(acuMeshDATFileName)
			Return True

		End If

	End Function


	''' <summary>
	''' Seismic Plot Output Format Update adding "Time" before the "TOTD"
	''' </summary>
	Function SeismicPlotOutputUpdate(ByVal officeModel As Model.LanroRenModel, ByVal modelExecuteFolder As String) As Boolean
		' Returning Nothing from a Boolean function yields False.
		If officeModel Is Nothing OrElse officeModel.svFEModelDataSource Is Nothing OrElse officeModel.svFEModelDataSource.OutputSettings Is Nothing Then Return Nothing
		If officeModel.svFEModelDataSource.OutputSettings.PlotSettingList Is Nothing Then Return Nothing

		Dim plotSettings As GeneralDEF.PLOT_SETTINGS
		Dim OutputFolder As String
		Dim TxtFileName As String
		Dim TxtComparer As New List(Of KeyValuePair(Of Integer, String))

		Dim originReader As IO.FileStream = Nothing
		Dim orgReader As IO.StreamReader = Nothing
		Dim newReader As IO.StreamWriter = Nothing

		Dim cultureInfo_US As System.Globalization.CultureInfo = Nothing
		Dim line_org As String = ""

		Dim StreamText As New List(Of String)
		Dim DataLineStart_org As Boolean = False
		Dim DataLineEnd_org As Boolean = False

		Dim timeIdx As Integer = -1
		Dim fxnIdx As Integer = -1
		Dim uxIdx As Integer = -1
		Dim uyIdx As Integer = -1

		Try
			For settingIndex As Integer = 0 To officeModel.svFEModelDataSource.OutputSettings.PlotSettingList.Count - 1
				plotSettings = DirectCast(officeModel.svFEModelDataSource.OutputSettings.PlotSettingList(settingIndex), GeneralDEF.PLOT_SETTINGS)

				' Only plots whose software ID is in the model's process list, or is NULL, are
				' handled, and instantaneous data summaries and reports are skipped.
				If officeModel.svFEModelDataSource.ModelProcessDetailsList.Contains(plotSettings.PlotSoftwareID) OrElse plotSettings.PlotSoftwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL Then
					If plotSettings.TypeIndex <> GeneralDEF.PLOT_INDEX.DATASUMMARY_INSTANTANEOUS AndAlso plotSettings.TypeIndex <> GeneralDEF.PLOT_INDEX.REPORT Then
						Dim stepArr As New ArrayList
						GeneralCode.Get_StepArray(officeModel, plotSettings, stepArr)

						OutputFolder = IO.Path.Combine(modelExecuteFolder, "output")
						Dim plotReader As New SYMENIA.SVSFEModels.ReadPlotTXTFile
						' The folder and file name are joined by plain concatenation, not
						' Path.Combine, in every path built below.
						TxtFileName = plotReader.Get_TXTFileName(officeModel, OutputFolder, stepArr.Count, plotSettings, TxtComparer)


						'Remove the backup file first
						If IO.File.Exists((OutputFolder & TxtFileName).Replace(".txt", ".org")) Then
							' The stale .org is removed first because File.Move throws when the
							' destination exists.
							IO.File.Delete((OutputFolder & TxtFileName).Replace(".txt", ".org"))
						End If

						'Check if the output txt file exists from solver
						If IO.File.Exists(OutputFolder & TxtFileName) Then
							'Rename it as *.org
							IO.File.Move(OutputFolder & TxtFileName, (OutputFolder & TxtFileName).Replace(".txt", ".org"))

							'Force the Region.CultureInfo.Name to English-US 
							If IsNothing(cultureInfo_US) Then cultureInfo_US = Globalization.CultureInfo.CurrentCulture
							' The first file handled saves the thread's culture. A clone with a
							' fresh NumberFormatInfo then makes CDbl and the E3 format use
							' invariant number formatting, and the Finally block restores the
							' saved culture.
							Dim customCulture As Globalization.CultureInfo = DirectCast(System.Threading.Thread.CurrentThread.CurrentCulture.Clone(), Globalization.CultureInfo)
							customCulture.NumberFormat = New System.Globalization.NumberFormatInfo()
							System.Threading.Thread.CurrentThread.CurrentCulture = customCulture

							'Read the original file, *.org
							originReader = New IO.FileStream((OutputFolder & TxtFileName).Replace(".txt", ".org"), IO.FileMode.Open, IO.FileAccess.Read)
							orgReader = New IO.StreamReader(originReader)

							' Header flags and column indexes are reset for each file so one
							' plot's columns never leak into the next.
							DataLineStart_org = False
							DataLineEnd_org = False
							timeIdx = -1
							fxnIdx = -1
							uxIdx = -1
							uyIdx = -1

							StreamText.Clear()
							' Lines before "{" set neither flag and are dropped. Once set, a flag
							' stays set for the rest of the file.
							While orgReader.Peek > -1
								line_org = Trim(orgReader.ReadLine)

								If line_org.Trim = "{" Then DataLineStart_org = True
								If line_org.Trim = "}" Then DataLineEnd_org = True

								If DataLineStart_org OrElse DataLineEnd_org Then
									If DataLineEnd_org OrElse Not DataLineEnd_org Then
										' Between "{" and "}" are header lines. The "{" line
										' itself matches neither column test and is copied as is.
										If DataLineStart_org AndAlso Not DataLineEnd_org Then
											' For TOTD, the column header is replaced by "<Time>,
											' <TOTD>" only when Time, Ux and Uy columns are all
											' found; otherwise that header line is not written.
											If plotSettings.Variable.ToUpper = "TOTD" AndAlso line_org.Contains("<Time>") Then
												Dim colArr As String() = line_org.Split(",")
												For c As Integer = 0 To colArr.Length - 1
													If colArr(c).Trim.Replace("<", "").Replace(">", "").ToUpper = "TIME" Then timeIdx = c
													If colArr(c).Trim.Replace("<", "").Replace(">", "").ToUpper = "UX" Then uxIdx = c
													If colArr(c).Trim.Replace("<", "").Replace(">", "").ToUpper = "UY" Then uyIdx = c

												Next
												If timeIdx >= 0 And uxIdx >= 0 AndAlso uyIdx >= 0 Then
													StreamText.Add("<Time>, <" & plotSettings.Variable & ">")
												End If
											ElseIf line_org.Contains("<" & plotSettings.Variable & ">") Then
												' For other variables, the Time and variable columns
												' are located and the header is always rewritten to
												' two columns.
												Dim colArr As String() = line_org.Split(",")
												For c As Integer = 0 To colArr.Length - 1
													If colArr(c).Trim.Replace("<", "").Replace(">", "").ToUpper = "TIME" Then timeIdx = c
													If colArr(c).Trim.Replace("<", "").Replace(">", "").ToUpper = plotSettings.Variable.ToUpper Then fxnIdx = c
												Next
												StreamText.Add("<Time>, <" & plotSettings.Variable & ">")
											Else
												StreamText.Add(line_org)
											End If
										ElseIf DataLineStart_org Then
											If DataLineEnd_org Then
												' After "}", a row counts as data when it has a
												' comma and its first field is numeric; the "}" line
												' and other rows are copied unchanged.
												If line_org.Contains(",") AndAlso IsNumeric(line_org.Substring(0, line_org.IndexOf(","))) Then
													Dim colArr As String() = line_org.Split(",")
													If plotSettings.Variable.ToUpper = "TOTD" Then
														' If any needed column is missing or beyond this
														' row's width, the row is copied unchanged.
														If timeIdx >= 0 AndAlso uxIdx >= 0 AndAlso uyIdx >= 0 AndAlso timeIdx < colArr.Length AndAlso uxIdx < colArr.Length AndAlso uyIdx < colArr.Length Then
															Dim x, y As Double
															x = CDbl(colArr(uxIdx))
															y = CDbl(colArr(uyIdx))
															Dim totalD As Double
															totalD = (x * x + y * y) ^ 0.5
															' Example: Ux=3, Uy=4 writes the time followed by
															' "5.000E+000".
															StreamText.Add(colArr(timeIdx) & ", " & String.Format("{0:E3}", totalD))
														Else
															StreamText.Add(line_org)
														End If
													Else
														If timeIdx >= 0 AndAlso fxnIdx >= 0 AndAlso timeIdx < colArr.Length AndAlso fxnIdx < colArr.Length Then
															' The time and value fields are copied as text,
															' without parsing.
															StreamText.Add(colArr(timeIdx) & ", " & colArr(fxnIdx))
														Else
															StreamText.Add(line_org)
														End If
													End If
												Else
													StreamText.Add(line_org)
												End If
											End If
										End If
									End If
								End If
							End While
							orgReader.Close()

							'Make a new file
							'Adding the time stpe values with node value
							If StreamText.Count > 0 Then
								' The .txt is recreated only when something was collected;
								' otherwise only the .org remains.
								newReader = New System.IO.StreamWriter(OutputFolder & TxtFileName)
								For sl As Integer = 0 To StreamText.Count - 1
									newReader.WriteLine(StreamText(sl))
								Next
								newReader.Close()
							End If
						End If
					End If
				End If
			Next
			' True once all settings are processed; an exception shows its text and the function
			' returns the default False.
			Return True

		Catch ex As Exception
			MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			' Only the readers and writer from the last file handled are still referenced here;
			' closing an already-closed stream is harmless.
			If Not orgReader Is Nothing Then
				orgReader.Close()
			End If

			If Not originReader Is Nothing Then
				originReader.Close()
			End If

			If Not newReader Is Nothing Then
				newReader.Close()
			End If
			If Not IsNothing(cultureInfo_US) Then
				System.Threading.Thread.CurrentThread.CurrentCulture = cultureInfo_US
			End If
		End Try
	End Function

	''' <summary>
	''' read the header array of the Accumesh.dat file
	''' </summary>
	Private Function ParseVariablesLineNew(ByVal inputDATFileName As String, ByRef strVariableLine As String, ByRef VariableDic As Dictionary(Of String, Integer)) As Boolean

		Dim sr As System.IO.StreamReader = Nothing
		Dim strVariables As String = "VARIABLES"
		Try
			' WaitForFile returns only once the file exists and can be opened, so the check below
			' runs on an available file.
			If Not WaitForFile(inputDATFileName) Then
				Return True
			End If

			VariableDic.Clear()
			sr = New IO.StreamReader(inputDATFileName)
			Dim line As String = ""
			' An empty file returns True with the dictionary left cleared.
			If IO.File.ReadAllBytes(inputDATFileName).Length = 0 Then
				sr.Close()
				Return True
			End If

			' Lines are scanned until one contains "VARIABLES"; reaching the end first returns
			' False.
			Do While Not line.Contains(strVariables)
				If sr.EndOfStream Then Return False
				line = Trim(sr.ReadLine)
			Loop

			sr.Close()
			' The text after "VARIABLES=" is the comma-separated column list.
			strVariableLine = line.Replace(strVariables + "=", "")

			Dim VariableArr As String() = strVariableLine.Split(",")
			If VariableArr Is Nothing Then Return False

			For v As Integer = 0 To VariableArr.Length - 1
				' Quotes are stripped but names are not trimmed, and a repeated name keeps its
				' first index. Example: "Xm","Ym" maps Xm to 0 and Ym to 1.
				If Not VariableDic.ContainsKey(VariableArr(v).Replace("""", "")) Then VariableDic.Add(VariableArr(v).Replace("""", ""), v)
			Next
			If VariableDic.Count > 0 Then Return True
			Return False
		Catch ex As Exception
			MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			If Not sr Is Nothing Then
				sr.Close()
			End If
		End Try
	End Function

	'check acumesh .dat file avalible before every loop
	Private Function WaitForFile(ByVal sFile As String) As Boolean
		' Polls every millisecond until the file exists and is not in use, with no time limit, so
		' the call blocks while the file is absent or locked.
		Do Until (System.IO.File.Exists(sFile) AndAlso Not CheckIfFileIsInUse(sFile))
			System.Threading.Thread.Sleep(1)
		Loop
		Return System.IO.File.Exists(sFile)
	End Function

	''' <summary>
	''' this function check input .dat file is exist or using by anather thread
	''' </summary>
	Public Function CheckIfFileIsInUse(ByVal sFile As String) As Boolean
		' A missing file is reported as in use.
		If Not System.IO.File.Exists(sFile) Then Return True
		Try
			Dim iFileNumber As Integer = FreeFile()
			' Opening for shared append with write access succeeds only if no other process holds
			' the file exclusively; nothing is written. On success the function falls through and
			' returns the default False.
			FileOpen(iFileNumber, sFile, OpenMode.Append, OpenAccess.Write, OpenShare.Shared)
			FileClose(iFileNumber)
		Catch
			Return True
		End Try
	End Function

	''' <summary>
	''' Find the model index that belongs to a soil index
	''' </summary>
	Function FindModelIndex(ByVal soilIndex As Integer) As Integer

		' Linear search of the model's materials: the first entry with a matching SoilIndex gives
		' its ModelIndex, and no match gives -1.
		Dim aMod As New SeismicOneSoil
		'find model index referring to soil index ditcionary
		For i As Integer = 0 To m_seismicAnalysisModel.SYMENIAMaterials.Count - 1
			aMod = m_seismicAnalysisModel.SYMENIAMaterials(i)
			If aMod.SoilIndex = soilIndex Then
				Return aMod.ModelIndex
			End If
		Next
		Return -1

	End Function

#End Region

End Class
