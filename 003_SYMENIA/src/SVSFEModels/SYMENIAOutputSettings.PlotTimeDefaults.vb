' Supplies default time settings for plots. GetTimeOptionsList picks which time options a solver
' and plot type offer. Set_DefaultPlotUpdateMethod fills a plot's time option, start, end and
' increment from the model settings for transient problems, then always calls
' Set_DefaultIncludeStageTimes, which can switch on stage times for GP plots. CheckDefaultPlot
' looks for an existing default plot in the output settings list.
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SVSFEModels

	' <Serializable>
	Partial Public Class SYMENIAOutputSettings

		' <XmlArray("Plot_Setting_List")>
		' <XmlArrayItem("Plot_Settings", GetType(PLOT_SETTINGS))>
		' Public PlotSettingList As ArrayList

		''' <summary>
		''' Start-and-end times is always offered; start, end and one-time are dropped for GP and
		''' for PRINOTEC history plots. Increment and cycle options are PRINOTEC only.
		''' </summary>
		Public Shared Function GetTimeOptionsList(ByVal theSolver As GlobalSettings.SOLVER, ByVal theTypeIndex As PLOT_INDEX, Optional blnMultipleUpdate As Boolean = False) As List(Of TIME_OPTIONS)

			Dim theTimeList As New List(Of TIME_OPTIONS)
			Dim blnDefault As Boolean = True

			' Example: GP with any plot type yields only start-and-end; PRINOTEC history yields
			' start-and-end, increment and cycle.
			Select Case theSolver

				Case GlobalSettings.SOLVER.PRINOTEC
					If theTypeIndex = PLOT_INDEX.HISTORY Then
						blnDefault = False
					End If
				Case GlobalSettings.SOLVER.GP
					blnDefault = False
			End Select

			theTimeList.Add(TIME_OPTIONS.MODEL_STARTANDEND_TIMES)
			If blnDefault Then
				theTimeList.Add(TIME_OPTIONS.MODEL_START)
			End If
			If blnDefault Then
				theTimeList.Add(TIME_OPTIONS.MODEL_END)
			End If
			If blnDefault Then
				theTimeList.Add(TIME_OPTIONS.ONE_TIME)
			End If
			If theSolver = GlobalSettings.SOLVER.PRINOTEC Then
				theTimeList.Add(TIME_OPTIONS.START_INCREMENT_END_TIMES)
			End If
			If theSolver = GlobalSettings.SOLVER.PRINOTEC Then
				theTimeList.Add(TIME_OPTIONS.CYCLE)
			End If

			' NONE is only ever appended last, after every solver-specific option.
			If blnMultipleUpdate Then theTimeList.Add(TIME_OPTIONS.NONE)

			Return theTimeList

		End Function


		Public Shared Sub Set_DefaultPlotUpdateMethod(ByVal svDataSource As SYMENIAFrontEndModelSource, ByRef aPlot As PLOT_SETTINGS)

			If svDataSource.TransientProblem Then

				' A variable reported as initial gets only a start time; any other variable gets
				' the full model time span.
				Dim blnIsInitial As Boolean = Variables.GetVariableIsInitial(aPlot.PlotSoftwareID, aPlot.Variable)
				If Not blnIsInitial Then
					aPlot.TimeOption = TIME_OPTIONS.MODEL_STARTANDEND_TIMES
					aPlot.StartTime = svDataSource.GlobalModelSettings.ModelSettings.StartTime
					aPlot.EndTime = svDataSource.GlobalModelSettings.ModelSettings.EndTime

					Dim timeIncrement As Double = -1.0
					' The span is split into ten steps, or five for pseudo-3D solid models,
					' rounded to 4 decimals: start 0 and end 100 give 10, or 20 for pseudo-3D.
					timeIncrement = Math.Round((aPlot.EndTime - aPlot.StartTime) / 10, 4)
					If Not svDataSource.GlobalModelSettings?.SolidModelSettings Is Nothing AndAlso svDataSource.GlobalModelSettings.SolidModelSettings.Pseudo3DAnalysis Then
						timeIncrement = Math.Round((aPlot.EndTime - aPlot.StartTime) / 5, 4)
					End If
					' A zero or negative span would give a non-positive step, so the end time is
					' used as the increment instead.
					If timeIncrement <= 0 Then
						timeIncrement = aPlot.EndTime
					End If
					aPlot.TimeIncrement = timeIncrement
				Else
					aPlot.TimeOption = TIME_OPTIONS.MODEL_START
					aPlot.StartTime = svDataSource.GlobalModelSettings.ModelSettings.StartTime
					aPlot.EndTime = -1.0
					aPlot.TimeIncrement = -1.0
				End If

				If svDataSource.TransientProblem Then
					If aPlot.TypeIndex = PLOT_INDEX.HISTORY Then
						aPlot.IsHistoryTimeSet = True
					End If
				End If

			End If

			' Runs whether or not the problem is transient; non-transient problems leave the plot
			' unchanged there.
			Set_DefaultIncludeStageTimes(svDataSource, aPlot)

		End Sub

		Public Shared Sub Set_DefaultIncludeStageTimes(ByVal svDataSource As SYMENIAFrontEndModelSource, ByRef aPlot As PLOT_SETTINGS)
			If svDataSource.TransientProblem Then
				If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.GP Then
					If aPlot.PlotType = PLOT_TYPES.AtGroundSurface OrElse aPlot.HasStartIncEndTimesOption() Then
						' Only ever sets True; plots that fail these tests keep whatever value
						' they already had.
						aPlot.IncludeStageTimes = True
					End If
				End If
			End If
		End Sub

		Private Shared Function CheckDefaultPlot(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal PlotType As PLOT_TYPES, ByVal intTypeIndex As PLOT_INDEX, ByVal strTitle As String, ByVal strVar As String) As Boolean

			Dim theSettings As PLOT_SETTINGS = Nothing

			For intSettings As Integer = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1

				theSettings = CType(svDataSource.OutputSettings.PlotSettingList(intSettings), PLOT_SETTINGS)

				' True is returned on the first default entry matching type, index, variable and
				' title; an empty list returns False.
				If theSettings.IsDefault Then
					If theSettings.PlotType = PlotType AndAlso
					theSettings.TypeIndex = intTypeIndex AndAlso
					theSettings.Variable = strVar AndAlso
					theSettings.Title = strTitle Then
						Return True
					End If
				End If

			Next

			Return False

		End Function

	End Class

End Namespace
