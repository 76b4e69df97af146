' Validation steps for the model's slope limits, stage times, plot list, soil defaults, Kulhawy
' contour and mesh settings, each of which repairs or fills in model data in place. The time steps
' have an order: SYMENIAValidate_ModelTimes sets steady-state stage durations first, then fills
' model times only if the end time is still not positive. The plot step walks
' OutputSettings.PlotSettingList from its end, dropping plots that the current solver, dimension
' or active software list cannot use. It normalises time options and software IDs on the plots
' that remain. Most steps branch on CurrentSolver(), TransientProblem and SystemType, so changing
' any of these changes what is kept.
Option Explicit On
Option Strict On

Imports System
Imports System.Xml.Serialization
Imports System.Collections
Imports System.Linq
Imports System.Collections.Generic
Imports SYMENIA.SVSFEModels.Calculations
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports System.IO
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.Materials.SVHeat
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SVSFEModels.Southern_Thailand_Earthquake_2010.Source_Models
Imports SYMENIA.SVSFEModels.EvneRa.S2D
Imports SYMENIA.SVSFEModels.EvneRa.S3D
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.SVSolid
Imports SYMENIA.View

Imports SYMENIA.SVSFEModels.General
Imports SYMENIA.SVSFEModels.Materials.PropertyIDFolderClasses
Imports SYMENIA.SVSFEModels.MeshGenerator
Imports SYMENIA.SVSFEModels.MeshGenerator.SoilLayerMesh
Imports SYMENIA.SVSFEModels.SVSolid.Model
Imports SYMENIA.SVSFEModels.SVSeep.Seep2DClass
Imports SYMENIA.GlobalSettings

Namespace SVSFEModels
    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIA.SVSFEModels.SYMENIADataSource

#Region "SVCore Structure"
        ''' <summary>
        ''' Each ArrayList item is written as an SYMENIA_SOFTWARE element named
        ''' ModelProcessDetailsList inside ModelProcessDetails_List.
        ''' </summary>
        ' <XmlArray("ModelProcessDetails_List"), XmlArrayItem(GetType(GlobalSettings.SYMENIA_SOFTWARE), ElementName:="ModelProcessDetailsList")>
        ' Public ModelProcessDetailsList As ArrayList
        ''' <summary>
        ''' The running flag is not written to or read from the XML file.
        ''' </summary>
        ' <XmlIgnore>
        ' Public SlopeSolverIsRunning As Boolean
#End Region


        'end of module variables


#Region "SVFEModel Validate"


        ''' <summary>
        ''' Hands the soil and view template to UpdateSoilPaletteColor, which sets the soil's
        ''' palette colour.
        ''' </summary>
        Private Sub SYMENIAValidate_MaterialColors_One(ByRef aSoil As OneSoil, viewTemplate As LanroRenTemplate)
            UpdateSoilPaletteColor(aSoil, viewTemplate)
        End Sub

        Private Function IsPseudoCouplingSVSolidAndHeat() As Boolean
            ' True only when an SVSolid model includes thaw strain but has no SVHeat model to
            ' supply temperatures.
            Return HasSVSolid() AndAlso GlobalModelSettings.SolidModelSettings.IncludeThawStrain AndAlso Not HasSVHeat()
        End Function

        Private Sub SYMENIAValidate_IsPseudoCouplingSVSolidAndHeat(ByRef aSoil As OneSoil)
            If IsPseudoCouplingSVSolidAndHeat() Then
                If aSoil IsNot Nothing Then
                    ' Both thawed-permeability defaults are created together, and only when
                    ' PermReduction is missing; a soil that already has a PermReduction keeps its
                    ' TiceFittingSFCC unchanged, even if that is empty.
                    If aSoil.ThawedPermProp.PermReduction Is Nothing Then
                        'add a default setting
                        aSoil.ThawedPermProp.PermReduction = New JamePermReduction
                        aSoil.ThawedPermProp.TiceFittingSFCC = New TiceAnderSonFitSFCC
                    End If
                End If
            End If
        End Sub

        Private Sub SYMENIAValidate_SlopeLimits()

            ' Shared slope-limit data is checked first; the 3D limits are checked separately
            ' below.
            SYMENIA.SVSFEModels.EvneRa.Common.SlopeLimit.ValidateSlopeLimitData(Me, False)

            If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso slpSlope3D IsNot Nothing Then
                ' When the 3D slope limits fail validation, they are replaced by the initial 3D
                ' limits built from this model.
                If Not SYMENIA.SVSFEModels.EvneRa.Common.SlopeLimit.ValidateSlopeLimitData_3D(slpSlope3D.SlopeLimit, False) Then
                    SYMENIA.SVSFEModels.EvneRa.Common.SlopeLimit.Set_Initial_SlopeLimit_3D(Me)
                End If
            End If

            If slpSlope2D IsNot Nothing Then
                If slpSlope2D.SlipSurfaceEntryLine IsNot Nothing Then
                    ' A negative LineTemplate means no template was assigned, so the fixed default
                    ' entry-line template key is applied; the exit line below gets its own default
                    ' key.
                    If slpSlope2D.SlipSurfaceEntryLine.LineTemplate < 0 Then slpSlope2D.SlipSurfaceEntryLine.LineTemplate = 398
                End If
                If slpSlope2D.SlipSurfaceExitLine IsNot Nothing Then
                    If slpSlope2D.SlipSurfaceExitLine.LineTemplate < 0 Then slpSlope2D.SlipSurfaceExitLine.LineTemplate = 397
                End If

                If slpSlope2D.CenterRadiusGrid IsNot Nothing Then
                    If slpSlope2D.CenterRadiusGrid.RadiusGrid IsNot Nothing Then
                        'set to 1 so it doesn't get added in validate
                        slpSlope2D.CenterRadiusGrid.RadiusGrid.XIncreasement = 1
                    End If
                End If
            End If

            If slpSlope3D IsNot Nothing Then
                If slpSlope3D.EntryAndExit IsNot Nothing Then
                    ' The 3D entry and exit lines get the same default template keys as the 2D
                    ' lines above.
                    If slpSlope3D.EntryAndExit.SlipSurfaceEntryLine.LineTemplate < 0 Then slpSlope3D.EntryAndExit.SlipSurfaceEntryLine.LineTemplate = 398
                    If slpSlope3D.EntryAndExit.SlipSurfaceExitLine.LineTemplate < 0 Then slpSlope3D.EntryAndExit.SlipSurfaceExitLine.LineTemplate = 397
                    ' Increments are recalculated before the curvature default is checked, so the
                    ' curvature list does not take part in that calculation.
                    slpSlope3D.EntryAndExit.CalculateIncrements()
                    ' Because of the null-conditional, a missing Curvatures list gives Nothing,
                    ' which VB treats as False; only an existing empty list is replaced by the
                    ' single default curvature 2.
                    If slpSlope3D.EntryAndExit.Curvatures?.IsNullOrEmpty Then
                        slpSlope3D.EntryAndExit.Curvatures = New List(Of Single) From {2}
                    End If
                End If


            End If
            If slpSlope3D IsNot Nothing Then
                If slpSlope3D.Centergrid IsNot Nothing Then
                    ' The centre grid follows the same rule as the entry and exit grid: increments
                    ' first, then a default curvature of 2 only for an existing empty list.
                    slpSlope3D.Centergrid.CalculateIncrements()
                    If slpSlope3D.Centergrid.Curvatures?.IsNullOrEmpty Then
                        slpSlope3D.Centergrid.Curvatures = New List(Of Single) From {2}
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Gives every stage of a steady-state GP model a unit duration, so the model end time
        ''' equals the stage count; for example, three stages give StartTime 0 and EndTime 3.
        ''' </summary>
        Public Sub SetSteadyStateStageDuration()
            If CurrentSolver() <> GlobalSettings.SOLVER.GP Then Return 'only for solid and heat
            If TransientProblem Then Return 'only for steady state solver

            GlobalModelSettings.ModelSettings.StartTime = 0
            If Not IsNothing(GlobalModelSettings.StageInfoList) AndAlso GlobalModelSettings.StageInfoList.Count > 0 Then
                For x As Integer = 0 To GlobalModelSettings.StageInfoList.Count - 1
                    Dim aStageInfo As GeneralDEF.MODEL_STAGE_SETTINGs = GlobalModelSettings.StageInfoList(x)
                    aStageInfo.Duration = 1

                    ' A stage is flagged steady only for a flux model without a solid model; any
                    ' model with SVSolid steps through its unit stages as non-steady.
                    If HasSVFlux() AndAlso Not HasSVSolid() Then
                        aStageInfo.bSteady = True
                    Else
                        aStageInfo.bSteady = False
                    End If

                    ' The edited stage is stored back into StageInfoList so that the change is
                    ' kept.
                    GlobalModelSettings.StageInfoList(x) = aStageInfo
                Next
                GlobalModelSettings.ModelSettings.EndTime = GlobalModelSettings.StageInfoList.Count
            Else
                ' With no stages, the model still gets a single unit of time, from 0 to 1.
                GlobalModelSettings.ModelSettings.EndTime = 1
            End If

        End Sub

        ''' <summary>
        ''' For a transient GP model, marks every stage as non-steady and lets each stage set its
        ''' own default time increments from this model.
        ''' </summary>
        Public Sub SetTransientStateStagebSteady()

            If CurrentSolver() <> GlobalSettings.SOLVER.GP Then Return 'only for solid and heat
            If Not TransientProblem Then Return     'only for transient solver

            If IsNothing(GlobalModelSettings.StageInfoList) OrElse GlobalModelSettings.StageInfoList.Count <= 0 Then Return

            Dim bHasLinearElasticMatOnly3 As Boolean = HasLinearElasticMaterialsOnly()
            For x As Integer = 0 To GlobalModelSettings.StageInfoList.Count - 1
                Dim aStageInfo As GeneralDEF.MODEL_STAGE_SETTINGs = GlobalModelSettings.StageInfoList(x)
                aStageInfo.bSteady = False
                aStageInfo.SetDefaultTimeIncrements(Me)
                GlobalModelSettings.StageInfoList(x) = aStageInfo
            Next
        End Sub

        ''' <summary>
        ''' Fills model times only when the end time is not yet positive; a model that already has a
        ''' positive end time keeps its times.
        ''' </summary>
        Private Sub SetDefaultSVCoreModelTime()

            If CurrentSolver() <> GlobalSettings.SOLVER.GP Then Return 'only for solid and heat
            If GlobalModelSettings.ModelSettings.EndTime > 0 Then Return 'end time is OK

            If IsNothing(GlobalModelSettings.StageInfoList) Then Return     'no stages 

            If TransientProblem Then

                ' Duration starts at 1.0 and is passed to Get_StageTimes for the last stage with
                ' start 0.0; the value it holds afterwards becomes the model end time.
                Dim Duration = 1.0
                GlobalModelSettings.Get_StageTimes(GlobalModelSettings.StageInfoList.Count - 1, 0.0, Duration)

                GlobalModelSettings.ModelSettings.StartTime = 0.0 'force to 0
                GlobalModelSettings.ModelSettings.EndTime = CSng(Duration) 'the same as end time for last stage
                ' The maximum time step equals the full model duration, so a single step may cover
                ' the whole run.
                GlobalModelSettings.ModelSettings.MaximumTimeStep = CSng(Duration)

            Else
                GlobalModelSettings.ModelSettings.MaximumTimeStep = 1 'always one

            End If
        End Sub

        ''' <summary>
        ''' The order matters: for a steady GP model, the first call leaves EndTime positive (the
        ''' stage count, or 1), so the second call then returns without changes and only fills times
        ''' for transient models whose end time is still 0 or less.
        ''' </summary>
        Private Sub SYMENIAValidate_ModelTimes()

            'SetSteadyStateStageDuration
            SetSteadyStateStageDuration()

            'Set SV Model Times if they are 0
            SetDefaultSVCoreModelTime()

        End Sub

        ''' <summary>
        ''' Gives history plots a default time range for transient models whose start and end times
        ''' are set (not -1) and where end is later than start.
        ''' </summary>
        Private Sub SYMENIAValidate_HistoryPlot_TIMEOPTION()

            Dim i As Integer

            'Validated with model start/end time  
            Dim pItem As GeneralDEF.PLOT_SETTINGS = Nothing
            If TransientProblem Then
                'setup start, end and increment time
                If ( _
                  Not IsNothing(GlobalModelSettings) AndAlso Not IsNothing(GlobalModelSettings.ModelSettings) AndAlso _
                  GlobalModelSettings.ModelSettings.StartTime <> -1 AndAlso _
                  GlobalModelSettings.ModelSettings.EndTime <> -1 AndAlso _
                  GlobalModelSettings.ModelSettings.EndTime > GlobalModelSettings.ModelSettings.StartTime AndAlso _
                  Not IsNothing(OutputSettings) AndAlso Not IsNothing(OutputSettings.PlotSettingList) AndAlso _
                  OutputSettings.PlotSettingList.Count > 0) Then
                    'Setup start, end, and increment time for history plot data
                    For i = 0 To OutputSettings.PlotSettingList.Count - 1
                        pItem = CType(OutputSettings.PlotSettingList(i), GeneralDEF.PLOT_SETTINGS)
                        ' IsHistoryTimeSet is set once defaults are applied, so later validations
                        ' do not overwrite times the user has since changed.
                        If pItem.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY AndAlso Not pItem.IsHistoryTimeSet Then
                            pItem.TimeOption = GeneralDEF.TIME_OPTIONS.START_INCREMENT_END_TIMES
                            pItem.StartTime = GlobalModelSettings.ModelSettings.StartTime
                            pItem.EndTime = GlobalModelSettings.ModelSettings.EndTime
                            ' Ten equal steps span the model time; for example, start 0 and end
                            ' 100 give an increment of 10.
                            pItem.TimeIncrement = (GlobalModelSettings.ModelSettings.EndTime - GlobalModelSettings.ModelSettings.StartTime) / 10.0 '10 increments
                            pItem.IsHistoryTimeSet = True

                            OutputSettings.PlotSettingList(i) = pItem
                        End If
                    Next

                End If
            End If

        End Sub

        ''' <summary>
        ''' Runs once over every plot; each check either removes the plot and moves on, or adjusts
        ''' it and keeps checking.
        ''' </summary>
        Private Sub SYMENIAValidate_PLOTS()

            Dim i As Integer

            Dim pItem As GeneralDEF.PLOT_SETTINGS = Nothing

            If IsNothing(OutputSettings) OrElse IsNothing(OutputSettings.PlotSettingList) OrElse OutputSettings.PlotSettingList.Count <= 0 Then Return

            ' Walking backward keeps the indices of plots not yet visited valid when RemoveAt
            ' shifts later items down.
            For i = OutputSettings.PlotSettingList.Count - 1 To 0 Step -1
                pItem = CType(OutputSettings.PlotSettingList(i), GeneralDEF.PLOT_SETTINGS)

                ' Snow-related plots are removed in every model; the match ignores case.
                If (pItem.Variable.ToLower = "snowfall cumulative" OrElse pItem.Variable.ToLower = "snowmelting cumulative" OrElse _
                 pItem.Variable.ToLower = "snow coverage") Then
                    OutputSettings.PlotSettingList.RemoveAt(i)
                    Continue For
                End If

                'SVCore will not accept a csv output file which is not related to any of bn_ or cbc_
                If pItem.PlotType = GeneralDEF.PLOT_TYPES.Evaporation AndAlso pItem.PlotSoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.NULL Then
                    Dim cbcIndex As Integer = -1
                    ' An evaporation plot tied to a software ID is kept only if its boundary
                    ' data-set index maps to a CBC index.
                    If GeneralCode.Get_CBCIndexFromBNIndex(pItem.PlotSoftwareID, Me, pItem.DataSetIndex, cbcIndex) = False Then
                        OutputSettings.PlotSettingList.RemoveAt(i)
                        Continue For
                    End If
                End If


                'SVHeat Variables - change any space between variables to underscore

                'SVCore output variable should be same as element Key, space can't be recognised in SVCore; already modified in element manager.
                If HasSVHeat() Then

                    ' Exact, case-insensitive names are rewritten without the space; for example,
                    ' "Stored Energy0" becomes "storedenergy0".
                    If pItem.Variable.ToLower = "stored energy" Then
                        pItem.Variable = "storedenergy"
                    ElseIf pItem.Variable.ToLower = "stored energy0" Then
                        pItem.Variable = "storedenergy0"
                    ElseIf pItem.Variable.ToLower = "total energy" Then
                        pItem.Variable = "totalenergy"
                    End If

                    ' Strings.Replace with start 1, count -1 and text comparison replaces every
                    ' occurrence whatever its case, so "stored energy0" inside the list also
                    ' becomes "storedenergy0".
                    If pItem.OutputVarListSVHeat.ToLower.Contains("stored energy") Then pItem.OutputVarListSVHeat = Microsoft.VisualBasic.Strings.Replace(pItem.OutputVarListSVHeat, "stored energy", "storedenergy", 1, -1, Microsoft.VisualBasic.CompareMethod.Text)
                    If pItem.OutputVarListSVHeat.ToLower.Contains("total energy") Then pItem.OutputVarListSVHeat = Microsoft.VisualBasic.Strings.Replace(pItem.OutputVarListSVHeat, "total energy", "totalenergy", 1, -1, Microsoft.VisualBasic.CompareMethod.Text)

                End If


                'Set section and monitor for nodes
                If CurrentSolver() = GlobalSettings.SOLVER.GP Then
                    ' For the GP solver, section plotting and monitoring are switched on for every
                    ' plot that reaches this point.
                    pItem.PlotSection = True
                    pItem.MonitorSection = True
                End If

                'Update TIME OPTION
                If pItem.TimeOption = GeneralDEF.TIME_OPTIONS.START_INCREMENT_END_TIMES Then
                    ' A range plot with no end time (-1 or 0) becomes a single-time plot; for
                    ' example, with a model running 0 to 100, a start of 0 gives MODEL_START, a
                    ' start of 100 gives MODEL_END, and a start of 50 gives ONE_TIME.
                    If pItem.EndTime = -1 OrElse pItem.EndTime = 0 Then
                        If pItem.StartTime = GlobalModelSettings.ModelSettings.StartTime Then
                            pItem.TimeOption = GeneralDEF.TIME_OPTIONS.MODEL_START
                        ElseIf pItem.StartTime = GlobalModelSettings.ModelSettings.EndTime Then
                            pItem.TimeOption = GeneralDEF.TIME_OPTIONS.MODEL_END
                        Else
                            pItem.TimeOption = GeneralDEF.TIME_OPTIONS.ONE_TIME
                        End If
                        pItem.TimeIncrement = -1
                        pItem.EndTime = -1

                        OutputSettings.PlotSettingList(i) = pItem
                    End If
                End If

                'Reset time options of Problem_Properties, VariableLegend plots
                If pItem.PlotType = GeneralDEF.PLOT_TYPES.VariableLegend OrElse pItem.PlotType = GeneralDEF.PLOT_TYPES.Problem_Properties Then
                    ' Legend and problem-property plots are always drawn once, at time 0, whatever
                    ' option was stored.
                    pItem.TimeOption = GeneralDEF.TIME_OPTIONS.MODEL_START
                    pItem.StartTime = 0
                    pItem.TimeIncrement = -1
                    pItem.EndTime = -1

                    OutputSettings.PlotSettingList(i) = pItem
                End If

                'Time options - Invalid PLOT NODE/ELEMENT PLOTS and Time option mismatch
                If CurrentSolver() = GlobalSettings.SOLVER.GP AndAlso TransientProblem Then
                    ' In a transient GP model, ground-surface plots and mesh-file outputs cannot
                    ' use a start-increment-end range, so they switch to the model start and end
                    ' times.
                    If pItem.PlotType = GeneralDEF.PLOT_TYPES.AtGroundSurface OrElse pItem.TypeIndex = GeneralDEF.PLOT_INDEX.ACUMESH_FILE Then
                        If pItem.TimeOption = GeneralDEF.TIME_OPTIONS.START_INCREMENT_END_TIMES Then
                            pItem.TimeOption = GeneralDEF.TIME_OPTIONS.MODEL_STARTANDEND_TIMES
                        End If
                    End If
                End If

                ' In a steady GP model, any plot not set to a start-increment-end range is given
                ' the model start and end times.
                If CurrentSolver() = GlobalSettings.SOLVER.GP AndAlso Not TransientProblem AndAlso pItem.TimeOption <> GeneralDEF.TIME_OPTIONS.START_INCREMENT_END_TIMES Then
                    pItem.TimeOption = GeneralDEF.TIME_OPTIONS.MODEL_STARTANDEND_TIMES
                End If

                'Assign SYMENIA_Software plotid of NULL
                'Assign SYMENIA_Software to plotid when it's not assigned ie null, like for VariableLegend plot   
                If pItem.PlotSoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.NULL AndAlso Not ModelProcessDetailsList.Contains(pItem.PlotSoftwareID) Then
                    OutputSettings.PlotSettingList.RemoveAt(i)
                    Continue For
                Else
                    ' Plots without a variable name are removed unless they are output-file, none
                    ' or SRFVSMTD types, or grid-mesh, data-summary or balance-summary kinds,
                    ' which need no variable.
                    If pItem.PlotType <> GeneralDEF.PLOT_TYPES.Output_File AndAlso pItem.PlotType <> GeneralDEF.PLOT_TYPES.NONE AndAlso _
                      pItem.PlotType <> GeneralDEF.PLOT_TYPES.SRFVSMTD AndAlso
                      pItem.Variable.Length < 1 AndAlso _
                      pItem.TypeIndex <> GeneralDEF.PLOT_INDEX.GRID_MESH AndAlso _
                      pItem.TypeIndex <> GeneralDEF.PLOT_INDEX.DATASUMMARY_CUMULATIVE AndAlso _
                      pItem.TypeIndex <> GeneralDEF.PLOT_INDEX.DATASUMMARY_INSTANTANEOUS AndAlso _
                      pItem.TypeIndex <> GeneralDEF.PLOT_INDEX.BALANCESUMMARY_CUMULATIVE_GRAPH AndAlso _
                      pItem.TypeIndex <> GeneralDEF.PLOT_INDEX.BALANCESUMMARY_CUMULATIVE_REPORT AndAlso _
                      pItem.TypeIndex <> GeneralDEF.PLOT_INDEX.BALANCESUMMARY_INSTANTANEOUS_GRAPH AndAlso _
                      pItem.TypeIndex <> GeneralDEF.PLOT_INDEX.BALANCESUMMARY_INSTANTANEOUS_REPORT Then
                        OutputSettings.PlotSettingList.RemoveAt(i)
                        Continue For
                    End If

                    'Assign SYMENIA_Software to plotid when it's not assigned ie null, like for VariableLegend plot 
                    If (pItem.PlotType <> GeneralDEF.PLOT_TYPES.Problem_Properties AndAlso pItem.PlotType <> GeneralDEF.PLOT_TYPES.VariableLegend AndAlso pItem.PlotType <> GeneralDEF.PLOT_TYPES.SRFVSMTD AndAlso _
                      pItem.TypeIndex <> GeneralDEF.PLOT_INDEX.ACUMESH_FILE AndAlso _
                      pItem.TypeIndex <> GeneralDEF.PLOT_INDEX.DATASUMMARY_CUMULATIVE AndAlso _
                      pItem.TypeIndex <> GeneralDEF.PLOT_INDEX.DATASUMMARY_INSTANTANEOUS AndAlso _
                      pItem.TypeIndex <> GeneralDEF.PLOT_INDEX.BALANCESUMMARY_CUMULATIVE_GRAPH AndAlso _
                      pItem.TypeIndex <> GeneralDEF.PLOT_INDEX.BALANCESUMMARY_CUMULATIVE_REPORT AndAlso _
                      pItem.TypeIndex <> GeneralDEF.PLOT_INDEX.BALANCESUMMARY_INSTANTANEOUS_GRAPH AndAlso _
                      pItem.TypeIndex <> GeneralDEF.PLOT_INDEX.BALANCESUMMARY_INSTANTANEOUS_REPORT) AndAlso _
                      pItem.PlotSoftwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL Then
                        ' ModelProcessDetailsList is read as the list of active software; its
                        ' first entry becomes the owner of an unassigned plot.
                        pItem.PlotSoftwareID = CType(ModelProcessDetailsList(0), GlobalSettings.SYMENIA_SOFTWARE)
                        OutputSettings.PlotSettingList(i) = pItem
                    End If

                    'Reassign SYMENIA_Software back to NULL for VariableLegend plot
                    If pItem.PlotType = GeneralDEF.PLOT_TYPES.Problem_Properties OrElse pItem.PlotType = GeneralDEF.PLOT_TYPES.VariableLegend OrElse pItem.PlotType = GeneralDEF.PLOT_TYPES.SRFVSMTD OrElse _
                      pItem.TypeIndex = GeneralDEF.PLOT_INDEX.ACUMESH_FILE OrElse _
                      pItem.TypeIndex = GeneralDEF.PLOT_INDEX.DATASUMMARY_CUMULATIVE OrElse _
                      pItem.TypeIndex = GeneralDEF.PLOT_INDEX.DATASUMMARY_INSTANTANEOUS OrElse _
                      pItem.TypeIndex = GeneralDEF.PLOT_INDEX.BALANCESUMMARY_CUMULATIVE_GRAPH OrElse _
                      pItem.TypeIndex = GeneralDEF.PLOT_INDEX.BALANCESUMMARY_CUMULATIVE_REPORT OrElse _
                      pItem.TypeIndex = GeneralDEF.PLOT_INDEX.BALANCESUMMARY_INSTANTANEOUS_GRAPH OrElse _
                      pItem.TypeIndex = GeneralDEF.PLOT_INDEX.BALANCESUMMARY_INSTANTANEOUS_REPORT Then
                        If pItem.PlotSoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.NULL Then
                            pItem.PlotSoftwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL
                            OutputSettings.PlotSettingList(i) = pItem
                        End If
                    End If

                    'Remove EvneRa plot of 2D only not running 
                    If pItem.PlotIndex = 3 AndAlso SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso CurrentSolver() <> GlobalSettings.SOLVER.GP Then
                        OutputSettings.PlotSettingList.RemoveAt(i)
                        Continue For
                    End If

                    'Flux Section plots must be removed from VisualPlot and OutputFile when flux section type = net percolation
                    If Not pItem.PlotSoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX AndAlso pItem.PlotType = GeneralDEF.PLOT_TYPES.Flux_Section Then
                        If Not IsNothing(OutputSettings.FluxSectionList) AndAlso OutputSettings.FluxSectionList.Count > 0 Then
                            Dim aFluxSection As OneFluxSection = Nothing
                            GeneralCode.GetOneFluxSection(Me, pItem.DataSetIndex, aFluxSection)

                            '[Net Percolation, Flux Across A Section, Material Flux Across Section]  
                            If Not aFluxSection Is Nothing AndAlso aFluxSection.FluxType = OneFluxSection.FluxSectionType.NetPercolation Then
                                OutputSettings.PlotSettingList.RemoveAt(i)
                                Continue For
                            End If
                        End If
                    End If

                    'Remove unused Flux variables from history plot
                    If pItem.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY Then
                        If pItem.PlotType = GeneralDEF.PLOT_TYPES.Flux_Section OrElse pItem.PlotType = GeneralDEF.PLOT_TYPES.Boundary_Flux OrElse pItem.PlotType = GeneralDEF.PLOT_TYPES.Flux_Surface Then

                            ' For these history plot types, Variable holds the numeric index of a
                            ' flux-section variable, not a name.
                            Dim myIndex As Integer = CInt(pItem.Variable)
                            'Check if variable is valid in this model, if not delete the variable
                            Dim OneVariable As SYMENIAOutputSettings.FLUX_SECTION_VARIABLE = SYMENIAOutputSettings.GetOneFluxSectionVariable(OutputSettings.FluxSectionVariableList, myIndex)
                            ' The variable is looked up in FluxSectionVariableList, and the plot
                            ' is dropped if that variable does not apply to this model.
                            If Not SYMENIAOutputSettings.IsFluxVariableValidForModel(Me, OneVariable) Then
                                OutputSettings.PlotSettingList.RemoveAt(i)
                                Continue For
                            End If
                        End If

                    End If


                    'Remove SYMENIA_Report data type from EvneRa or other solvers
                    If pItem.TypeIndex = GeneralDEF.PLOT_INDEX.REPORT Then
                        ' Report plots are kept only for the GP solver.
                        If CurrentSolver() <> GlobalSettings.SOLVER.GP Then
                            OutputSettings.PlotSettingList.RemoveAt(i)
                            Continue For
                        End If
                    End If

                    'SVSIE should only have one history point ID, all others should be removed.
                    If pItem.HistoryPointsList IsNot Nothing AndAlso pItem.HistoryPointsList.Count > 1 Then
                        ' Only the first history point is kept; a list of three points, for
                        ' example, is cut to its first.
                        pItem.HistoryPointsList.RemoveRange(1, pItem.HistoryPointsList.Count - 1)
                    End If

                    'Assign Nothing to plot group for non SVSIE plots
                    If Not IsNothing(pItem.PlotGroup) AndAlso Not CurrentSolver() = GlobalSettings.SOLVER.GP Then
                        pItem.PlotGroup = Nothing
                    End If

                    'Remove unused boundary constraint index 
                    If pItem.PlotType = GeneralDEF.PLOT_TYPES.Boundary_Flux AndAlso pItem.DataSetIndex = 0 Then
                        OutputSettings.PlotSettingList.RemoveAt(i)
                        Continue For
                    End If

                    'Remove Evaporation for 3D model
                    If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso pItem.PlotType = GeneralDEF.PLOT_TYPES.Evaporation Then
                        ' In 3D, evaporation plots are checked again against the CBC mapping,
                        ' whether or not they carry a software ID.
                        Dim cbcIndex As Integer = 0
                        If GeneralCode.Get_CBCIndexFromBNIndex(pItem.PlotSoftwareID, Me, pItem.DataSetIndex, cbcIndex) = False Then
                            OutputSettings.PlotSettingList.RemoveAt(i)
                            Continue For
                        End If
                    End If


                    ' Review-boundary plots are kept only for the GP solver.
                    If Not CurrentSolver() = GlobalSettings.SOLVER.GP AndAlso pItem.PlotType = GeneralDEF.PLOT_TYPES.Review_Boundary Then
                        OutputSettings.PlotSettingList.RemoveAt(i)
                        Continue For
                    End If

                    If pItem.PlotType = GeneralDEF.PLOT_TYPES.Output_File Then 'Output file plot
                        ' For a steady FEHM model, an output-file plot is set to a single time at
                        ' 0, and the model end time is also set to -1, so this changes global
                        ' model settings as well as the plot.
                        If CurrentSolver() = GlobalSettings.SOLVER.FEHM AndAlso Not TransientProblem Then
                            pItem.StartTime = 0
                            pItem.TimeIncrement = -1
                            pItem.EndTime = -1

                            GlobalModelSettings.ModelSettings.StartTime = 0
                            GlobalModelSettings.ModelSettings.EndTime = -1
                        End If
                    End If

                End If
            Next i

            ' After the loop, invalid variables are removed from output-file plots in a separate
            ' pass over the remaining list.
            GeneralCode.Remove_OutputFileInvalidVariables(Me, Nothing)

        End Sub


        ''' <summary>
        ''' Applies a default contour template and, when the stress results can be loaded, checks
        ''' that the selected Kulhawy variable exists in them.
        ''' </summary>
        Private Sub SYMENIAValidate_Kulhawy(viewTemplate As SYMENIA.View.LanroRenTemplate)
            If GlobalModelSettings.SlopeAnalysisSettings Is Nothing OrElse GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting Is Nothing Then Return

            With GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting

                'Template could be set by loading Ui File.
                'If loading from Ui or with simulation the default ui, template should not be set here. If loading Dat file with empty ui, then default value is desired.
                If .ContourTemplateKey = 400 Then
                    'KulhawyContourSetting is new
                    'or has not been set templateKey by either loading ui or simulation for v9 or before v9
                    .ContourTemplateKey = 394
                End If
            End With

            'initial variable if not available.
            With GlobalModelSettings.SlopeAnalysisSettings.KulhawyContourSetting
                ' Nothing more is done without variable names or with an index outside 0 to Count
                ' - 1; for example, index 5 with three names returns here.
                If .VariableNames Is Nothing OrElse .VariableIndex = -1 OrElse .VariableIndex > .VariableNames.Count - 1 Then Return

                Dim varName As String = .VariableNames(.VariableIndex)
                Dim aModel As New Model.LanroRenModel
                ' The stress initial condition is fetched with -1 for both extra arguments; its
                ' loaded DAT structure supplies the variable names checked below.
                Dim ICFile As SYMENIAInitialConditions.INITIAL_CONDITIONS = InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_Stress, -1, -1)

                ' The stress file is read only while no slope solver is running; if loading fails,
                ' the current contour variable is kept as it is.
                If SlopeSolverIsRunning = False AndAlso EvneRa.S2D.SlopeUtils.LoadStressFile_DAT_ForEVNERA(Me, viewTemplate, ICFile, False, False, False, 0) Then 'else we could just load header too
                    'initial this variable name 
                    If ICFile.DATFileStructure_Stress.arrVariableNames IsNot Nothing Then
                        ' When the selected name is missing from the file, the setting is rebuilt
                        ' from the file's variable names and states, with the result file's last
                        ' write time, and then given its default variable.
                        If ICFile.DATFileStructure_Stress.arrVariableNames.ToList.IndexOf(varName) = -1 Then 'reset to default variabe name 
                            .Initialize(Me.SystemType, ICFile.DATFileStructure_Stress.arrVariableNames, ICFile.DATFileStructure_Stress.AllStatesList, File.GetLastWriteTime(Me.GlobalModelSettings.Result_Files_Path & ICFile.ICFile_New))
                            .SetDefaultVariable(Me.SystemType)
                        End If
                    End If
                End If
            End With
        End Sub

        Private Sub SYMENIAValidate_GeoProMeshSettings()
            ' Mesh generator settings are cleared for every solver except GP, FEHM and SEISMIC.
            If CurrentSolver() <> GlobalSettings.SOLVER.GP AndAlso CurrentSolver() <> GlobalSettings.SOLVER.FEHM AndAlso CurrentSolver() <> GlobalSettings.SOLVER.SEISMIC Then
                If Not GlobalModelSettings.GeoProMeshSettings Is Nothing Then GlobalModelSettings.GeoProMeshSettings = Nothing
            End If

            'SVSOLIDHEAT Analysis could be changed to 2D from 3D.
            If GlobalModelSettings.GeoProMeshSettings IsNot Nothing AndAlso SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' Rounding to 9 places before comparing keeps the stored single-precision 0.001F
                ' from counting as larger than 0.001, so only real larger values such as 0.005 are
                ' reduced to 0.001.
                If Math.Round(GlobalModelSettings.GeoProMeshSettings.coordTorelance, 9) > 0.001 Then
                    GlobalModelSettings.GeoProMeshSettings.coordTorelance = 0.001F
                End If
            End If
        End Sub

        Private Sub SYMENIAValidate_EVNERA3D_OldSearchMethods()
            ' Older 3D search-method settings are converted only for 3D EvneRa models that have
            ' slope analysis settings.
            If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso HasEvneRa() AndAlso GlobalModelSettings.SlopeAnalysisSettings IsNot Nothing Then
                SYMENIA.SVSFEModels.EvneRa.Common.Constant.ConvertOld3DSearchMethods(GlobalModelSettings.SlopeAnalysisSettings)
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Public entry point that runs the index-ID validation with its flag set to True, which
        ''' the method name ties to repairing duplicate IDs.
        ''' </summary>
        Public Sub ValidateAndFixDuplicateIndexIDs()
            SYMENIAValidate_IndexIDs(True)
        End Sub
    End Class
End Namespace
