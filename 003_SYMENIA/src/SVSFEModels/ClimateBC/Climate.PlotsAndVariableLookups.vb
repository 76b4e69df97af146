' Works out which climate-related output plots a model needs, and keeps them in step with its
' climate boundaries (CBCs). The plot list in svDataSource.OutputSettings.PlotSettingList is the
' shared state: the Generate/Add routines append default plots with IDs from GetUniqueIndexID, and
' the Delete routines first collect matching PlotIndex values and then remove them through
' SYMENIAOutputSettings.DeleteOnePlot. Removing a boundary runs in a set order: its plots go
' first, then its BC entries, then any well or tunnel thermosyphon links to it. The climate
' variable catalogue EBCVariableList drives plot generation and the lookup helpers, and every
' helper matches variable names without regard to case.
Imports SYMENIA.Model
Imports SYMENIA.Utility

Namespace SVSFEModels.ClimateBC
    Partial Public Class Climate

        ''' <summary>Get a list containing all of the climate plots associated with the specified Global model.</summary>
        ''' <param name="svDataSource">The global data model.</param>
        ''' <returns>Returns a <see cref="List(Of GeneralDEF.PLOT_SETTINGS)"/> containing the list of climate-based BN output plots.</returns>
        Public Overloads Shared Function GetClimatePlotsApplicableToSVCore(ByVal svDataSource As SYMENIAFrontEndModelSource) As List(Of GeneralDEF.PLOT_SETTINGS)
            ' Builds a new list of plots, with IncludeFile set, that still match the model.
            ' Evaporation plots must map to a CBC through Get_CBCIndexFromBNIndex.
            ' Global_Evaporation plots need no CBC mapping. Plots of any other type are always
            ' left out.
            Dim thePlotList As New List(Of GeneralDEF.PLOT_SETTINGS)
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Determine if the climate variable is being used in a solver or not
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim aPlot As GeneralDEF.PLOT_SETTINGS
            Dim originalSoftwareID As GlobalSettings.SYMENIA_SOFTWARE
            ' Output of Get_CBCIndexFromBNIndex. Only that call's success is used here, not the
            ' index it returns.
            Dim theCBCIndex As Integer

            ' The loop variable is the list element itself, so the list gets the same
            ' PLOT_SETTINGS objects that are in the model, not copies.
            For Each aPlot In svDataSource.OutputSettings.PlotSettingList
                ' Plots with IncludeFile cleared never reach the result, whatever their type.
                If aPlot.IncludeFile Then
                    If aPlot.PlotType = GeneralDEF.PLOT_TYPES.Evaporation Then
                        ' Data summary plots span several variables, so no single variable check
                        ' applies. The CBC lookup for them always uses the SVFLUX software ID,
                        ' whatever the plot's own PlotSoftwareID is.
                        If aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.DATASUMMARY_CUMULATIVE OrElse aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.DATASUMMARY_INSTANTANEOUS Then
                            originalSoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                        Else
                            ' Non-summary plots keep their own software ID for the lookup. They
                            ' are also dropped unless Add_ClimateVariable reports that their
                            ' variable is in use for this data set.
                            originalSoftwareID = aPlot.PlotSoftwareID
                            'get the plot climate variable
                            Dim rEBCVariable As EBC_VARIABLE = GetEBCVar(aPlot.Variable)
                            ' Need to determine if the plot climate variable is being used in the model.
                            If Not Add_ClimateVariable(aPlot.PlotSoftwareID, svDataSource, aPlot.DataSetIndex, rEBCVariable) Then
                                ' Continue For skips both the CBC lookup and the Add, so a plot
                                ' whose variable is not in use is never returned.
                                Continue For
                            End If
                        End If

                        ' A plot is kept only when its DataSetIndex still resolves to a climate
                        ' boundary. Plots whose boundary mapping fails are filtered out here.
                        If GeneralCode.Get_CBCIndexFromBNIndex(originalSoftwareID, svDataSource, aPlot.DataSetIndex, theCBCIndex) Then
                            thePlotList.Add(aPlot)
                        End If
                    ElseIf aPlot.PlotType = GeneralDEF.PLOT_TYPES.Global_Evaporation Then
                        ' This branch is left empty on purpose, so cumulative and instantaneous
                        ' global summaries fall straight through to the Add with no variable
                        ' check.
                        If aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.DATASUMMARY_CUMULATIVE OrElse aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.DATASUMMARY_INSTANTANEOUS Then
                        Else
                            ' This value is not read again in this branch, because global plots
                            ' skip the CBC lookup.
                            originalSoftwareID = aPlot.PlotSoftwareID
                            'get the plot climate variable
                            Dim rEBCVariable As EBC_VARIABLE = GetEBCVar(aPlot.Variable)
                            ' Need to determine if the plot climate variable is being used in the model.
                            If Not Add_ClimateVariable(aPlot.PlotSoftwareID, svDataSource, aPlot.DataSetIndex, rEBCVariable) Then
                                Continue For
                            End If
                        End If

                        ' Global plots are not tied to one boundary, so no Get_CBCIndexFromBNIndex
                        ' check is made before adding.
                        thePlotList.Add(aPlot)

                    End If

                End If
            Next

            ' The result can be empty but never Nothing. An empty PlotSettingList gives an empty
            ' list.
            Return thePlotList
        End Function

        ''' <summary>
        ''' Removes everything tied to one climate boundary index for the given software. Any
        ''' exception is shown to the user in a message box and not rethrown, so the caller goes on
        ''' even if the removal stopped partway.
        ''' </summary>
        Public Shared Sub Remove_CBCIndex_Reference(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal CBCIndex As Integer)
            'This Sub will find and remove any references to the CBC index that exist in this model.
            'This sub will be used when deleting climate boundaries.

            Try
                'Delete applicable climate plots associated with this boundary
                Delete_ClimatePlotsCBCIndex(softwareID, svDataSource, CBCIndex)

                'remove the BC from the current (SV) list of BC's
                For i As Integer = svDataSource.BCs(softwareID).Count - 1 To 0 Step -1
                    ' The loop runs from the end down to 0, so RemoveAt does not shift the items
                    ' not yet checked. Every BC with this Index_CBC is removed, not just the
                    ' first. Plot deletion runs before this loop, while these BC entries still
                    ' exist.
                    If svDataSource.BCs(softwareID).Item(i).Index_CBC = CBCIndex Then
                        ' Removes the entry from the list for this software ID only. Lists for
                        ' other software IDs are left as they are.
                        svDataSource.BCs(softwareID).RemoveAt(i)
                    End If
                Next

                ' Runs last, after plots and BCs are gone, and clears the thermosyphon links in
                ' wells and tunnels.
                Remove_CBCIndex_Reference_WellsTunnels(softwareID, svDataSource, CBCIndex)
            Catch ex As Exception
                ' Shows the full exception text with a translated caption. The user sees it, and
                ' the caller gets no signal of the failure.
                MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("RemoveClimateDatasetReference",), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Detaches wells and tunnels from a removed CBC without deleting them. Both lists are
        ''' changed in place through the object references they hold.
        ''' </summary>
        Public Shared Sub Remove_CBCIndex_Reference_WellsTunnels(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal CBCIndex As Integer)
            'This Sub will find and remove any references to the CBC index that exist in wells and tunnels sections.
            'This sub will be used when deleting climate boundaries.

            Dim aWell As OneWellPump
            ' Forward iteration is fine here, because items are changed but never removed.
            For i As Integer = 0 To svDataSource.WellPumpInfoList.Count - 1
                aWell = CType(svDataSource.WellPumpInfoList.Item(i), OneWellPump)
                ' Every well that points at this CBC is reset, not just the first. -1 is the value
                ' written to mean "no thermosyphon boundary".
                If aWell.ThermosyphonIndex = CBCIndex Then
                    'remove this reference.  Testing for climate boundary is done elsewhere.
                    aWell.ThermosyphonIndex = -1
                End If
            Next

            ' Handles tunnels the same way as wells: a matching ThermosyphonIndex is cleared to
            ' -1.
            Dim aTunnel As OneTunnel
            For i As Integer = 0 To svDataSource.TunnelInfoList.Count - 1
                aTunnel = CType(svDataSource.TunnelInfoList.Item(i), OneTunnel)
                If aTunnel.ThermosyphonIndex = CBCIndex Then
                    'remove this reference.  Testing for climate boundary is done elsewhere.
                    aTunnel.ThermosyphonIndex = -1
                End If
            Next
        End Sub

        ''' <summary>
        ''' Deletes every Global_Evaporation plot, whatever its variable or software ID.
        ''' </summary>
        Public Shared Sub Delete_GlobalClimatePlots(ByVal svDataSource As SYMENIAFrontEndModelSource)

            'Determine the applicable plots known to this output
            Dim aPlot As GeneralDEF.PLOT_SETTINGS
            ' Holds PlotIndex IDs, not list positions. Deleting is left to a second loop so the
            ' list is not changed while the first loop indexes into it.
            Dim plotArrayList As New ArrayList
            Dim j As Integer
            Dim i As Integer
            ' Always equals plotArrayList.Count. The delete loop uses it as its upper bound.
            Dim plotCount As Integer = 0

            'Loop through and add plot indexes to be deleted to an Arraylist
            For i = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
                ' CType throws if an item in the list is not a PLOT_SETTINGS.
                aPlot = CType(svDataSource.OutputSettings.PlotSettingList.Item(i), GeneralDEF.PLOT_SETTINGS)
                If aPlot.PlotType = GeneralDEF.PLOT_TYPES.Global_Evaporation Then
                    plotArrayList.Add(aPlot.PlotIndex)
                    plotCount += 1
                End If
            Next

            'then delete the identified plots
            For j = 0 To plotCount - 1
                ' Each call gets a collected PlotIndex ID. Because IDs are stored rather than
                ' positions, earlier deletions cannot change which plot a later call points to.
                SYMENIAOutputSettings.DeleteOnePlot(svDataSource.OutputSettings.PlotSettingList, CInt(plotArrayList.Item(j)))
            Next
        End Sub


#Region "   Generate Default Climate Plots that are not associated with Boundaries   "

        ''' <summary>
        ''' Default global plots exist only for transient problems. A steady-state model gets none,
        ''' and calling this twice relies on AddGlobalPlots' Contains check for duplicates.
        ''' </summary>
        Public Shared Sub Generate_DefaultGlobalClimatePlots(ByVal svDataSource As SYMENIAFrontEndModelSource)
            If svDataSource.TransientProblem Then
                AddGlobalPlots(svDataSource, "Ta")
                AddGlobalPlots(svDataSource, "RHair")
            End If
        End Sub

        ''' <summary>
        ''' Creates one default SVFLUX Global_Evaporation history plot for the named climate
        ''' variable. Its title comes from that variable's catalogue description, which is "" for an
        ''' unknown name.
        ''' </summary>
        Public Shared Sub AddGlobalPlots(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal varName As String)
            Dim aPlot As New GeneralDEF.PLOT_SETTINGS
            ' Each plot gets a new ID from the data source, so the DeleteOnePlot routines can
            ' target it later.
            aPlot.PlotIndex = svDataSource.GetUniqueIndexID
            aPlot.PlotSoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            aPlot.PlotType = GeneralDEF.PLOT_TYPES.Global_Evaporation
            aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY
            aPlot.Variable = varName ' "Ta"
            aPlot.Title = svDataSource.OutputSettings.Get_NewPlotTitle(GetEBCVariableDescription(varName))
            aPlot.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY
            ' Called after type, software and solver option are set, so the update method it picks
            ' can depend on them.
            SYMENIAOutputSettings.Set_DefaultPlotUpdateMethod(svDataSource, aPlot)
            aPlot.IsDefault = True

            ' Adds the plot only if the list does not already contain it, as judged by the
            ' equality PLOT_SETTINGS defines.
            If Not svDataSource.OutputSettings.PlotSettingList.Contains(aPlot) Then
                svDataSource.OutputSettings.PlotSettingList.Add(aPlot)
            End If
        End Sub

        ''' <summary>
        ''' Adds the soil surface temperature ("Ts") global plot, but only for three-dimensional
        ''' systems. With SVHeat it is added every time. Otherwise it needs at least one qualifying
        ''' boundary.
        ''' </summary>
        Public Shared Sub AddGlobalSoilSurfaceTempPlots(ByVal svDataSource As SYMENIAFrontEndModelSource)
            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                If svDataSource.HasSVHeat Then
                    AddGlobalPlots(svDataSource, "Ts") 'Soil surface temperature
                Else
                    'Only do this if any of the BCs are using the Wilson (1990) approximation option
                    For i As Integer = 0 To svDataSource.GlobalModelSettings.CBCList.Count - 1
                        ' CType throws if CBCList holds anything other than Climate.CBC objects.
                        Dim cbc As Climate.CBC = CType(svDataSource.GlobalModelSettings.CBCList.Item(i), Climate.CBC)
                        ' The applied count is taken for the current GlobalSettings.SoftwareID. A
                        ' CBC that is defined but applied nowhere is ignored.
                        If Climate.Get_SingleAppliedCBCcount(GlobalSettings.SoftwareID, svDataSource, cbc.CBCIndex, False, Nothing) > 0 Then
                            If cbc.IncludeEvap Then
                                If cbc.CBCType = CBC_DATA_TYPE.WILSON_APPROXIMATION Then
                                    ' Exit For stops after the first qualifying CBC, so at most
                                    ' one Ts plot is added per call, even when several boundaries
                                    ' qualify.
                                    AddGlobalPlots(svDataSource, "Ts") 'Soil surface temperature
                                    'Exit the loop
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Runs after a boundary type is set or changed, for the boundary with the given BN index.
        ''' Three-dimensional systems return at once.
        ''' </summary>
        Public Shared Sub Check_DefaultClimatePlots(ByVal objSYMENIAModel As Model.LanroRenModel, ByVal intBNIndex As Integer)
            'When a boundary type is set (or changed), need to determine if there are any exisiting standard output
            'If so, give option to delete them all

            If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                'this is handled
                'by other code
                Exit Sub
            End If


            ' If the boundary already has climate plots, the user chooses. Yes deletes them and
            ' regenerates the defaults. No leaves the existing plots and adds nothing.
            If GeneralCode.Get_BNIndex_Climate_PlotCount(objSYMENIAModel.svFEModelDataSource.OutputSettings.PlotSettingList, intBNIndex) > 0 Then
                If MessageBox.Show(GlobalSettings.Language.Translate("TR_ThereAreGraphsCurrentlySavedForThisClimateBoundary", Nothing, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("TR_CheckDefaultClimateGraphs", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' The plot type deleted matches the one Generate_DefaultClimatePlots creates.
                    ' GP solvers use AtBoundary plots and all other solvers use Evaporation plots,
                    ' so the regeneration that follows does not duplicate them.
                    If objSYMENIAModel.svFEModelDataSource.CurrentSolver = GlobalSettings.SOLVER.GP Then
                        SYMENIAOutputSettings.Delete_PlotsBNIndex(objSYMENIAModel.svFEModelDataSource, intBNIndex, GeneralDEF.PLOT_TYPES.AtBoundary)
                    Else
                        SYMENIAOutputSettings.Delete_PlotsBNIndex(objSYMENIAModel.svFEModelDataSource, intBNIndex, GeneralDEF.PLOT_TYPES.Evaporation)
                    End If
                    ' Regenerates only after the user confirms the delete.
                    Generate_DefaultClimatePlots(objSYMENIAModel, intBNIndex)
                End If
            Else
                ' No existing climate plots for this boundary, so the defaults are created without
                ' asking.
                Generate_DefaultClimatePlots(objSYMENIAModel, intBNIndex)
            End If
        End Sub

        ''' <summary>
        ''' Deletes every plot whose DataSetIndex maps to the given CBC index, whatever the plot's
        ''' variable or type.
        ''' </summary>
        Public Shared Sub Delete_ClimatePlotsCBCIndex(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal intDeleteCBCIndex As Integer)
            'When a Climate Boundary is deleted, any climate related graphs will also need to be deleted.
            Dim aPlot As GeneralDEF.PLOT_SETTINGS
            ' Holds PlotIndex IDs collected in the first pass. Deletion happens in a second pass,
            ' so the list is not changed while it is being indexed.
            Dim plotArrayList As New ArrayList
            Dim j As Integer
            Dim i As Integer
            Dim plotCount As Integer = 0
            ' Output of Get_CBCIndexFromBNIndex for the current plot. It is only compared when the
            ' call returns True.
            Dim theCBCIndex As Integer

            For i = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
                aPlot = CType(svDataSource.OutputSettings.PlotSettingList.Item(i), GeneralDEF.PLOT_SETTINGS)
                'check to see if this plot is based on this climate boundary
                If GeneralCode.Get_CBCIndexFromBNIndex(softwareID, svDataSource, aPlot.DataSetIndex, theCBCIndex) Then
                    ' Plots whose DataSetIndex does not map to any CBC fail the call above and are
                    ' kept.
                    If theCBCIndex = intDeleteCBCIndex Then
                        plotArrayList.Add(aPlot.PlotIndex)
                        plotCount += 1
                    End If
                End If
            Next

            'then delete the identified plots
            For j = 0 To plotCount - 1
                ' Deletes by the saved IDs, so removals earlier in this loop cannot change which
                ' plot later IDs refer to.
                SYMENIAOutputSettings.DeleteOnePlot(svDataSource.OutputSettings.PlotSettingList, CInt(plotArrayList.Item(j)))
            Next
        End Sub

        ''' <summary>
        ''' A narrower form of Delete_ClimatePlotsCBCIndex. For the given CBC it deletes only plots
        ''' of per-boundary variables that Check_ClimateVariable reports as no longer in use. Plots
        ''' of other variable types are always kept.
        ''' </summary>
        Public Shared Sub Delete_ClimatePlotsComponents(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal intDeleteCBCIndex As Integer)
            'When a Climate Boundary is deleted, any climate related graphs will also need to be deleted.
            Dim aPlot As GeneralDEF.PLOT_SETTINGS
            Dim plotArrayList As New ArrayList
            Dim j As Integer
            Dim i As Integer
            Dim plotCount As Integer = 0
            ' Catalogue entry for the plot's variable, found by a case-insensitive name match.
            Dim theVar As EBC_VARIABLE
            Dim theCBCIndex As Integer

            For i = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
                aPlot = CType(svDataSource.OutputSettings.PlotSettingList.Item(i), GeneralDEF.PLOT_SETTINGS)
                'check to see if this plot is based on this climate boundary
                If GeneralCode.Get_CBCIndexFromBNIndex(softwareID, svDataSource, aPlot.DataSetIndex, theCBCIndex) Then
                    If theCBCIndex = intDeleteCBCIndex Then
                        'is the variable still in use?
                        theVar = GetEBCVar(aPlot.Variable)
                        ' Only PER_BOUNARY variables are tested. Other variable types tied to this
                        ' CBC survive.
                        If theVar.Type = EBC_VARIABLE_TYPE.PER_BOUNARY Then
                            ' The CBC index from the mapping is passed on, so the in-use test is
                            ' made against this boundary's current settings.
                            If Not Check_ClimateVariable(softwareID, svDataSource, theCBCIndex, theVar) Then
                                'if this plot is no longer needed, delete it
                                plotArrayList.Add(aPlot.PlotIndex)
                                ' The count always equals plotArrayList.Count, which bounds the
                                ' delete loop below.
                                plotCount += 1
                            End If
                        End If
                    End If
                End If
            Next

            'then delete the identified plots
            For j = 0 To plotCount - 1
                SYMENIAOutputSettings.DeleteOnePlot(svDataSource.OutputSettings.PlotSettingList, CInt(plotArrayList.Item(j)))
            Next
        End Sub

        ''' <summary>
        ''' Creates default plots for the boundary with BN index intBNIndex. A variable gets a plot
        ''' only if all three hold: Add_ClimateVariable accepts it, it is a summary or cumulative
        ''' summary variable, and the problem is transient or the variable is an area integral.
        ''' SVFLUX storage plots and a default transpiration plot are then added.
        ''' </summary>
        Public Shared Sub Generate_DefaultClimatePlots(ByVal objSYMENIAModel As Model.LanroRenModel, ByVal intBNIndex As Integer)
            'Determine which variables are to be output
            'If the variable is set to output, need to see if that variable has already been outputted somewhere
            'If it has not, need to create the default outputs for that variable

            Dim aPlot As GeneralDEF.PLOT_SETTINGS

            ' Walks the whole catalogue in its stored order, so plot IDs and titles are given out
            ' in that order.
            For Each aEBCVariable As EBC_VARIABLE In EBCVariableList
                If Add_ClimateVariable(GlobalSettings.SoftwareID, objSYMENIAModel.svFEModelDataSource, intBNIndex, aEBCVariable) Then
                    If aEBCVariable.IsSummaryPlot OrElse aEBCVariable.IsAccumSummaryPlot Then
                        ' Steady-state problems still get plots for area-integral variables. For
                        ' example, a steady-state, area-integral summary variable gives a REPORT
                        ' plot with DISPLAY_AND_SAVE in group "<BN> Summary".
                        If objSYMENIAModel.svFEModelDataSource.TransientProblem OrElse aEBCVariable.AreaIntegral Then
                            aPlot = New GeneralDEF.PLOT_SETTINGS
                            aPlot.PlotIndex = objSYMENIAModel.svFEModelDataSource.GetUniqueIndexID
                            aPlot.PlotSoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                            ' The plot type follows the solver and matches what
                            ' Check_DefaultClimatePlots deletes: AtBoundary for GP and Evaporation
                            ' for all others.
                            If objSYMENIAModel.svFEModelDataSource.CurrentSolver = GlobalSettings.SOLVER.GP Then
                                aPlot.PlotType = GeneralDEF.PLOT_TYPES.AtBoundary
                            Else
                                aPlot.PlotType = GeneralDEF.PLOT_TYPES.Evaporation
                            End If
                            ' Transient problems get HISTORY plots and steady-state problems get
                            ' REPORT plots.
                            If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                                aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY
                            Else
                                aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.REPORT
                            End If
                            ' Links the plot to this boundary. The Delete routines later map the
                            ' index back to a CBC.
                            aPlot.DataSetIndex = intBNIndex
                            aPlot.Variable = aEBCVariable.Variable
                            aPlot.Title = objSYMENIAModel.svFEModelDataSource.OutputSettings.Get_NewPlotTitle(aEBCVariable.Description)
                            ' When a variable is flagged as both summary types, the instantaneous
                            ' "Summary" group wins because it is tested first.
                            If aEBCVariable.IsSummaryPlot Then
                                ' The group name is the boundary name from Get_BN followed by a
                                ' fixed suffix, which groups plots by boundary.
                                aPlot.PlotGroup = GeneralCode.Get_BN(objSYMENIAModel.svFEModelDataSource, intBNIndex, Nothing) & " Summary"
                            ElseIf aEBCVariable.IsAccumSummaryPlot Then
                                aPlot.PlotGroup = GeneralCode.Get_BN(objSYMENIAModel.svFEModelDataSource, intBNIndex, Nothing) & " Cumulative Summary"
                            End If
                            ' Transient plots are display-only, while steady-state plots are also
                            ' saved.
                            If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                                aPlot.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY
                            Else
                                aPlot.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY_AND_SAVE
                            End If
                            SYMENIAOutputSettings.Set_DefaultPlotUpdateMethod(objSYMENIAModel.svFEModelDataSource, aPlot)
                            aPlot.IsDefault = True

                            ' Duplicate guard based on PLOT_SETTINGS equality, as with
                            ' AddGlobalPlots.
                            If Not objSYMENIAModel.svFEModelDataSource.OutputSettings.PlotSettingList.Contains(aPlot) Then
                                objSYMENIAModel.svFEModelDataSource.OutputSettings.PlotSettingList.Add(aPlot)
                            End If
                        End If
                    End If
                End If
            Next


            'Add the default storage plot
            If objSYMENIAModel.svFEModelDataSource.HasSVFlux Then
                ' The storage plot is model-wide. It is added only if no default SVFLUX "maximum
                ' storage" Volume_Area plot exists yet, so later boundaries do not add another
                ' one, even though its group is named after the first boundary that triggers it.
                If Not Check_DefaultMaximumStoragePlot(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objSYMENIAModel.svFEModelDataSource.OutputSettings.PlotSettingList) Then
                    aPlot = New GeneralDEF.PLOT_SETTINGS
                    aPlot.PlotIndex = objSYMENIAModel.svFEModelDataSource.GetUniqueIndexID
                    aPlot.PlotSoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    aPlot.PlotType = GeneralDEF.PLOT_TYPES.Volume_Area
                    If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                        aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY
                    Else
                        aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.REPORT
                    End If
                    ' This exact text, compared in lower case, is what
                    ' Check_DefaultMaximumStoragePlot looks for, so changing it on one side only
                    ' would let duplicates build up.
                    aPlot.Variable = "Maximum Storage"
                    aPlot.Title = objSYMENIAModel.svFEModelDataSource.OutputSettings.Get_NewPlotTitle("Maximum Storage")
                    aPlot.PlotGroup = GeneralCode.Get_BN(objSYMENIAModel.svFEModelDataSource, intBNIndex, Nothing) & " Storage"
                    If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                        aPlot.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY
                    Else
                        aPlot.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY_AND_SAVE
                    End If
                    SYMENIAOutputSettings.Set_DefaultPlotUpdateMethod(objSYMENIAModel.svFEModelDataSource, aPlot)
                    aPlot.IsDefault = True
                    ' Added directly with no Contains check, because the
                    ' Check_DefaultMaximumStoragePlot call above already rules out a duplicate
                    ' default.
                    objSYMENIAModel.svFEModelDataSource.OutputSettings.PlotSettingList.Add(aPlot)
                End If
            End If

            If objSYMENIAModel.svFEModelDataSource.HasSVFlux Then
                ' Same once-per-model rule as the maximum storage plot, keyed on the default
                ' SVFLUX "volume water" Volume_Area plot.
                If Not Check_DefaultWaterVolumePlot(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objSYMENIAModel.svFEModelDataSource.OutputSettings.PlotSettingList) Then
                    aPlot = New GeneralDEF.PLOT_SETTINGS
                    aPlot.PlotIndex = objSYMENIAModel.svFEModelDataSource.GetUniqueIndexID
                    aPlot.PlotSoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    aPlot.PlotType = GeneralDEF.PLOT_TYPES.Volume_Area
                    If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                        aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY
                    Else
                        aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.REPORT
                    End If
                    ' Must match the "volume water" string in Check_DefaultWaterVolumePlot,
                    ' compared without regard to case. The title "Water Storage" differs from the
                    ' variable name, and the check does not use it.
                    aPlot.Variable = "Volume Water"
                    aPlot.Title = objSYMENIAModel.svFEModelDataSource.OutputSettings.Get_NewPlotTitle("Water Storage")
                    aPlot.PlotGroup = GeneralCode.Get_BN(objSYMENIAModel.svFEModelDataSource, intBNIndex, Nothing) & " Storage"
                    If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                        aPlot.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY
                    Else
                        aPlot.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY_AND_SAVE
                    End If
                    SYMENIAOutputSettings.Set_DefaultPlotUpdateMethod(objSYMENIAModel.svFEModelDataSource, aPlot)
                    aPlot.IsDefault = True
                    ' Added directly, because the Check_DefaultWaterVolumePlot call above rules
                    ' out an existing default.
                    objSYMENIAModel.svFEModelDataSource.OutputSettings.PlotSettingList.Add(aPlot)
                End If
            End If

            ' Called on every run, for SVFLUX, whatever the boundary or whether SVFLUX is present.
            SYMENIAOutputSettings.AddDefaultTranspiration(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objSYMENIAModel)
        End Sub

        ''' <summary>
        ''' Returns True if any plot in the list is a default Volume_Area plot for softwareID whose
        ''' variable is "maximum storage", in any case. User-made plots with IsDefault False are not
        ''' counted.
        ''' </summary>
        Public Shared Function Check_DefaultMaximumStoragePlot(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal plotList As ArrayList) As Boolean
            Dim aPlot As GeneralDEF.PLOT_SETTINGS
            Dim DefaultMaximumStoragePlotFound As Boolean = False

            ' The whole list is scanned even after a match. An empty list gives False.
            For i As Integer = 0 To plotList.Count - 1
                aPlot = DirectCast(plotList.Item(i), GeneralDEF.PLOT_SETTINGS)
                If (aPlot.PlotSoftwareID = softwareID) AndAlso (aPlot.PlotType = GeneralDEF.PLOT_TYPES.Volume_Area) AndAlso (aPlot.Variable.ToLower = "maximum storage") AndAlso (aPlot.IsDefault = True) Then
                    DefaultMaximumStoragePlotFound = True
                End If
            Next
            Return DefaultMaximumStoragePlotFound
        End Function

        ''' <summary>
        ''' Same check as Check_DefaultMaximumStoragePlot, but it matches the variable "volume
        ''' water". An empty list gives False.
        ''' </summary>
        Public Shared Function Check_DefaultWaterVolumePlot(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal plotList As ArrayList) As Boolean
            Dim aPlot As GeneralDEF.PLOT_SETTINGS
            Dim DefaultMaximumStoragePlotFound As Boolean = False

            For i As Integer = 0 To plotList.Count - 1
                aPlot = DirectCast(plotList.Item(i), GeneralDEF.PLOT_SETTINGS)
                If (aPlot.PlotSoftwareID = softwareID) AndAlso (aPlot.PlotType = GeneralDEF.PLOT_TYPES.Volume_Area) AndAlso (aPlot.Variable.ToLower = "volume water") AndAlso (aPlot.IsDefault = True) Then
                    DefaultMaximumStoragePlotFound = True
                End If
            Next
            Return DefaultMaximumStoragePlotFound
        End Function

        Public Shared ReadOnly Property EBCVariableList() As List(Of EBC_VARIABLE)
            Get
                ' Returns the shared backing list itself, so each caller sees, and any change
                ' affects, the single catalogue that all lookups in this class search.
                Return _EBCVariableList
            End Get
        End Property

        ''' <summary>
        ''' Maps lower-cased variable names to catalogue entries for one data-summary kind.
        ''' Cumulative takes IsAccumSummaryPlot variables and instantaneous takes IsSummaryPlot
        ''' variables. Any other type index gives an empty dictionary.
        ''' </summary>
        Public Shared Function GetDataSummaryDictionary(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal theTypeIndex As GeneralDEF.PLOT_INDEX) As Dictionary(Of String, EBC_VARIABLE)
            Dim theDict As Dictionary(Of String, EBC_VARIABLE) = New Dictionary(Of String, EBC_VARIABLE)
            For Each aEBCVar As EBC_VARIABLE In Climate.EBCVariableList
                If (theTypeIndex = GeneralDEF.PLOT_INDEX.DATASUMMARY_CUMULATIVE AndAlso aEBCVar.IsAccumSummaryPlot) OrElse (theTypeIndex = GeneralDEF.PLOT_INDEX.DATASUMMARY_INSTANTANEOUS AndAlso aEBCVar.IsSummaryPlot) Then
                    ' Keys are lower-cased, so two catalogue variables whose names differ only in
                    ' case would make Dictionary.Add throw ArgumentException.
                    theDict.Add(aEBCVar.Variable.ToLower, aEBCVar)
                End If
            Next
            Return theDict
        End Function

        ''' <summary>
        ''' Lists the names of summary variables to report. Cumulative-summary variables are tested
        ''' first, so a variable flagged both ways is judged only by the cumulative rule.
        ''' </summary>
        Public Shared Function GetSummarySVVariables(ByVal svDataSource As SYMENIAFrontEndModelSource) As List(Of String)

            Dim theList As New List(Of String)
            For Each aEBCVar As Climate.EBC_VARIABLE In Climate.EBCVariableList
                If aEBCVar.IsAccumSummaryPlot Then
                    ' AndAlso binds tighter than OrElse. The variable is added if it is "TPRF"
                    ' with a precipitation CBC applied, or, for any variable, if an evaporation
                    ' CBC is applied.
                    If aEBCVar.ShortForm = "TPRF" AndAlso GetAppliedCBCListIncludedPricipitation(svDataSource).Count > 0 OrElse GetAppliedCBCListIncludeEvaporation(svDataSource).Count > 0 Then
                        theList.Add(aEBCVar.Variable)
                    End If
                ElseIf aEBCVar.IsSummaryPlot Then
                    ' The same grouping applies with "PRF". Both applied-CBC lists are rebuilt for
                    ' each catalogue entry checked.
                    If aEBCVar.ShortForm = "PRF" AndAlso GetAppliedCBCListIncludedPricipitation(svDataSource).Count > 0 OrElse GetAppliedCBCListIncludeEvaporation(svDataSource).Count > 0 Then
                        theList.Add(aEBCVar.Variable)
                    End If
                End If
            Next
            Return theList
        End Function


        'Fixed values from spreadsheet sent by client
        Public Shared ReadOnly Property SeepLAIEstimate() As System.Collections.ArrayList
            Get
                ' Dim x(10) gives 11 elements, indices 0 to 10, matching the Jan to Nov labels.
                ' There is no December entry.
                Dim mwLAI(10) As Single
                Dim mwBDW(10) As Single
                Dim mwPFW(10) As Single
                ' New arrays and a new ArrayList are built on each read, so callers may change the
                ' result without affecting later reads.
                Dim LAIvalues As New System.Collections.ArrayList

                mwLAI(0) = 0.33         'Jan
                mwLAI(1) = 1.84         'Feb
                mwLAI(2) = 3            'Mar
                mwLAI(3) = 3            'Apr
                mwLAI(4) = 3            'May
                mwLAI(5) = 3            'Jun
                mwLAI(6) = 3            'Jul
                mwLAI(7) = 2.7          'Aug
                mwLAI(8) = 1.96         'Sep
                mwLAI(9) = 0.96         'Oct
                mwLAI(10) = 0.5         'Nov
                ' The returned ArrayList holds three Single arrays in a fixed order: mwLAI at
                ' index 0, mwBDW at index 1 and mwPFW at index 2. Callers read them by that
                ' position.
                LAIvalues.Add(mwLAI)

                mwBDW(0) = 0.33         'Jan
                mwBDW(1) = 1.2328       'Feb
                mwBDW(2) = 2.01         'Mar
                mwBDW(3) = 2.01         'Apr
                mwBDW(4) = 2.01         'May
                mwBDW(5) = 2.01         'Jun
                mwBDW(6) = 2.01         'Jul
                mwBDW(7) = 1.809        'Aug
                mwBDW(8) = 1.3132       'Sep
                mwBDW(9) = 0.6432       'Oct
                mwBDW(10) = 0.335       'Nov

                LAIvalues.Add(mwBDW)

                mwPFW(0) = 0.165        'Jan
                mwPFW(1) = 0.6072       'Feb
                mwPFW(2) = 0.99         'Mar
                mwPFW(3) = 0.99         'Apr
                mwPFW(4) = 0.99         'May
                mwPFW(5) = 0.99         'Jun
                mwPFW(6) = 0.99         'Jul
                mwPFW(7) = 0.891        'Aug
                mwPFW(8) = 0.6468       'Sep
                mwPFW(9) = 0.3168       'Oct
                mwPFW(10) = 0.165       'Nov

                LAIvalues.Add(mwPFW)

                Return LAIvalues
            End Get
        End Property

        ''' <summary>
        ''' Case-insensitive linear search that returns the first matching entry's Description, or
        ''' "" when no variable matches.
        ''' </summary>
        Public Shared Function GetEBCVariableDescription(ByVal strVariableName As String) As String
            For Each aEBCVariable As EBC_VARIABLE In EBCVariableList
                If aEBCVariable.Variable.ToLower = strVariableName.ToLower Then
                    Return aEBCVariable.Description
                End If
            Next
            Return ""
        End Function

        ''' <summary>
        ''' Returns the catalogue entry itself, not a copy, or Nothing when no name matches. The
        ''' first match wins if names repeat in any case.
        ''' </summary>
        Public Shared Function GetEBCVar(ByVal strVariableName As String) As EBC_VARIABLE
            For Each aEBCVariable As EBC_VARIABLE In EBCVariableList
                If aEBCVariable.Variable.ToLower = strVariableName.ToLower Then
                    Return aEBCVariable
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Same search as GetEBCVariableDescription. It returns UnitType, or "" for an unknown
        ''' name.
        ''' </summary>
        Public Shared Function GetEBCVariableUnitType(ByVal strVariableName As String) As String
            For Each aEBCVariable As EBC_VARIABLE In EBCVariableList
                If aEBCVariable.Variable.ToLower = strVariableName.ToLower Then
                    Return aEBCVariable.UnitType
                End If
            Next
            Return ""
        End Function

        ''' <summary>
        ''' This flag getter and the ones after it have no Return after the loop. By Visual Basic
        ''' rules an unknown name then returns False, the Boolean default, so it cannot be told
        ''' apart from a variable whose flag is False.
        ''' </summary>
        Public Shared Function GetEBCVariablePenman(ByVal strVariableName As String) As Boolean
            For Each aEBCVariable As EBC_VARIABLE In EBCVariableList
                If aEBCVariable.Variable.ToLower = strVariableName.ToLower Then
                    Return aEBCVariable.Penman
                End If
            Next
        End Function

        ''' <summary>
        ''' Returns the entry's Thornthwaite flag. An unknown name gives False.
        ''' </summary>
        Public Shared Function GetEBCVariableThornthwaite(ByVal strVariableName As String) As Boolean
            For Each aEBCVariable As EBC_VARIABLE In EBCVariableList
                If aEBCVariable.Variable.ToLower = strVariableName.ToLower Then
                    Return aEBCVariable.Thornthwaite
                End If
            Next
        End Function

        ''' <summary>
        ''' Returns the entry's ForSVFlux flag. An unknown name gives False.
        ''' </summary>
        Public Shared Function GetEBCVariableSVFlux(ByVal strVariableName As String) As Boolean
            For Each aEBCVariable As EBC_VARIABLE In EBCVariableList
                If aEBCVariable.Variable.ToLower = strVariableName.ToLower Then
                    Return aEBCVariable.ForSVFlux
                End If
            Next
        End Function

        ''' <summary>
        ''' Returns the entry's ForSVHeat flag. An unknown name gives False.
        ''' </summary>
        Public Shared Function GetEBCVariableSVHeat(ByVal strVariableName As String) As Boolean
            For Each aEBCVariable As EBC_VARIABLE In EBCVariableList
                If aEBCVariable.Variable.ToLower = strVariableName.ToLower Then
                    Return aEBCVariable.ForSVHeat
                End If
            Next
        End Function

        ''' <summary>
        ''' Returns the entry's TimeIntegral flag. An unknown name gives False.
        ''' </summary>
        Public Shared Function GetEBCVariableTimeIntegral(ByVal strVariableName As String) As Boolean
            For Each aEBCVariable As EBC_VARIABLE In EBCVariableList
                If aEBCVariable.Variable.ToLower = strVariableName.ToLower Then
                    Return aEBCVariable.TimeIntegral
                End If
            Next
        End Function

        ''' <summary>
        ''' Returns the entry's Rate flag. An unknown name gives False.
        ''' </summary>
        Public Shared Function GetEBCVariableRate(ByVal strVariableName As String) As Boolean
            For Each aEBCVariable As EBC_VARIABLE In EBCVariableList
                If aEBCVariable.Variable.ToLower = strVariableName.ToLower Then
                    Return aEBCVariable.Rate
                End If
            Next
        End Function

        ''' <summary>
        ''' Returns the same AreaIntegral flag that lets Generate_DefaultClimatePlots create plots
        ''' in steady-state problems. An unknown name gives False.
        ''' </summary>
        Public Shared Function GetEBCVariableAreaIntegral(ByVal strVariableName As String) As Boolean
            For Each aEBCVariable As EBC_VARIABLE In EBCVariableList
                If aEBCVariable.Variable.ToLower = strVariableName.ToLower Then
                    Return aEBCVariable.AreaIntegral
                End If
            Next
        End Function

    End Class

End Namespace
