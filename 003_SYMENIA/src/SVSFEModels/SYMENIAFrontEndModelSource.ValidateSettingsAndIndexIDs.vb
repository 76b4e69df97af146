' Brings a loaded model's settings into a consistent state before they are used. The plot subs
' walk OutputSettings.PlotSettingList backwards and remove entries that do not fit the current
' solver, system type, transient flag and loaded products; the net percolation sub also trims flux
' sections. The climate and model-setting subs fill missing constants from metric defaults
' converted to the model's units. They also re-convert imperial or non-day values that still equal
' the raw default, and turn legacy fields into their current form. The index ID subs register
' entity and template keys above 99999 through SYMENIAValidate_InsertIndexID, and use
' GetUniqueIndexID for tunnels, wells and flux sections without a valid ID and, on request, for
' duplicate entity keys.
Option Strict Off
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports System.Xml.Schema

Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels.SYMENIAFileIO
Imports SYMENIA.SVSFEModels.Boundary
Imports SYMENIA.SVSFEModels.BusinessRules

Imports SYMENIA.SVSFEModels.RunoffBC.Runoff
Imports SYMENIA.SVSFEModels.ClimateBC.Climate
Imports SYMENIA.SVSFEModels.SinkBC.Drain
Imports SYMENIA.SVSFEModels.SinkBC.Seep
Imports SYMENIA.SVSFEModels.RiverBC.River
Imports SYMENIA.SVSFEModels.ReservoirBC.Reservoir
Imports SYMENIA.SVSFEModels.General.SoilandRock
Imports SYMENIA.Utility.XML

Imports NLog

Namespace SVSFEModels
    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

#Region "Private Validation Subs"
        ''' <summary>
        ''' Removes the flux section at this position of the output settings' list, and with
        ''' blnDeletePlots the plots drawn for it. Without it the plots stay until the plot
        ''' validation drops the ones whose section is gone.
        ''' </summary>
        Private Shared Sub DeleteOneFluxSection(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal index As Integer, ByVal blnDeletePlots As Boolean)
            ' The section is read before RemoveAt so that its FluxSectionID is still known when
            ' matching plots are searched for below.
            Dim aFluxSection As OneFluxSection = DirectCast(svDataSource.OutputSettings.FluxSectionList(index), OneFluxSection)
            svDataSource.OutputSettings.FluxSectionList.RemoveAt(index)
            If Not blnDeletePlots OrElse svDataSource.OutputSettings.PlotSettingList Is Nothing Then Return
            ' The loop runs backwards so that RemoveAt on index i does not shift plots not yet
            ' checked. Only Flux_Section plots whose DataSetIndex equals the removed section's ID
            ' are removed; plots of other types that share the number are left alone.
            For i As Integer = svDataSource.OutputSettings.PlotSettingList.Count - 1 To 0 Step -1
                Dim aPlot As GeneralDEF.PLOT_SETTINGS = svDataSource.OutputSettings.PlotSettingList(i)
                If aPlot.PlotType = GeneralDEF.PLOT_TYPES.Flux_Section AndAlso aPlot.DataSetIndex = aFluxSection.FluxSectionID Then svDataSource.OutputSettings.PlotSettingList.RemoveAt(i)
            Next
        End Sub

        ''' <summary>
        ''' Trims net percolation flux sections first and then, unless
        ''' Has1DGeneralConsolidationLargeStrain is true, removes boundary flux and flux section
        ''' plots whose variable does not fit the section type. It ends by calling
        ''' GetOneNetPercolation with True. Sections are removed before plots so that a plot left
        ''' pointing at a deleted section is caught by the orphan check further down.
        ''' </summary>
        Private Sub SYMENIAValidate_NetPercolation()
            If Not IsNothing(OutputSettings.FluxSectionList) AndAlso OutputSettings.FluxSectionList.Count > 0 Then
                Dim NetPerCount As Integer = 0
                ' In an axisymmetric model, deletion stops once MaxNetPerCount - 1 net percolation
                ' sections have been removed, counting from the end of the list. For example, a
                ' maximum of 3 with four such sections deletes the last two and keeps the first
                ' two; a maximum of 1 or less deletes none. In every other system type, each net
                ' percolation section is deleted.
                Dim MaxNetPerCount As Integer = OutputSettings.GetNetPercolationnCount()
                'Remove extra Net Percolation
                For iCount = (OutputSettings.FluxSectionList.Count - 1) To 0 Step -1
                    'Check Actual Transient Flux Section
                    If DirectCast(OutputSettings.FluxSectionList(iCount), OneFluxSection).FluxType = OneFluxSection.FluxSectionType.NetPercolation Then
                        If SystemType <> GeneralDEF.SYSTEM_TYPE.AXISMMETRIC OrElse NetPerCount < (MaxNetPerCount - 1) Then
                            NetPerCount += 1
                            ' False keeps the plots of the deleted section for now; the plot loop
                            ' below removes them because GetOneFluxSection no longer finds their
                            ' section.
                            DeleteOneFluxSection(Me, iCount, False)
                        End If
                    End If
                Next

            End If

            ' When this check is true, the plot pruning and the GetOneNetPercolation call are both
            ' skipped, and only the section trimming above has taken effect.
            If Has1DGeneralConsolidationLargeStrain() = False Then 'Consolidation Large Strain Adds the netpercolation automatically
                'Remove Unrelated Net Percolation Plot Fine
                If Not OutputSettings.PlotSettingList Is Nothing Then 'Has Plots
                    Dim onePlot As GeneralDEF.PLOT_SETTINGS
                    For ichildPLot = OutputSettings.PlotSettingList.Count - 1 To 0 Step -1
                        onePlot = OutputSettings.PlotSettingList(ichildPLot)
                        ' Boundary flux plots with variable "19" or "20" are removed outright.
                        ' Continue For skips the flux section check for a plot that is already
                        ' gone.
                        If onePlot.Variable = "19" OrElse onePlot.Variable = "20" Then
                            If onePlot.PlotType = GeneralDEF.PLOT_TYPES.Boundary_Flux Then
                                OutputSettings.PlotSettingList.RemoveAt(ichildPLot)
                                Continue For
                            End If
                        End If
                        'Check Actual Flux Section
                        If onePlot.PlotType = GeneralDEF.PLOT_TYPES.Flux_Section Then
                            Dim oneFluxSection As OneFluxSection = Nothing
                            ' oneFluxSection starts as Nothing, so a DataSetIndex that
                            ' GetOneFluxSection does not resolve leaves it Nothing, and the plot
                            ' is removed as orphaned.
                            GetOneFluxSection(Me, onePlot.DataSetIndex, oneFluxSection)
                            ' A plot is removed in three cases: it has no section; its section is
                            ' net percolation but its variable is not "19", "20" or "np"; or its
                            ' section is a plain flux section and its variable is "19" or "20".
                            ' For example, a Flux section plotted with "np" stays, while a
                            ' NetPercolation section plotted with any other variable goes.
                            If IsNothing(oneFluxSection) OrElse (oneFluxSection.FluxType = OneFluxSection.FluxSectionType.NetPercolation AndAlso onePlot.Variable <> "19" AndAlso onePlot.Variable <> "20" AndAlso onePlot.Variable <> "np") _
                                OrElse (oneFluxSection.FluxType = OneFluxSection.FluxSectionType.Flux AndAlso (onePlot.Variable = "19" OrElse onePlot.Variable = "20")) Then
                                OutputSettings.PlotSettingList.RemoveAt(ichildPLot)
                                Continue For
                            End If
                        End If
                    Next 'Remove Unrelate Plots
                End If
                OutputSettings.GetOneNetPercolation(Me, True) 'Get NetPerc flux section
            End If
        End Sub

        ''' <summary>
        ''' Balance summary graphs survive only in SVFlux models without general consolidation. A
        ''' steady-state model also loses its cumulative graph, and report entries are always
        ''' removed. Surviving graphs in transient models have their time fields normalised.
        ''' </summary>
        Private Sub SYMENIAValidate_BalanceSummaryPlot()
            If Not OutputSettings.PlotSettingList Is Nothing Then 'Has Plot for balance summary
                Dim oneplot As GeneralDEF.PLOT_SETTINGS = Nothing
                For Iplot = OutputSettings.PlotSettingList.Count - 1 To 0 Step -1
                    oneplot = OutputSettings.PlotSettingList.Item(Iplot)

                    'Remove Balance Summary Flux Section if it is not a thermal model, steady state,both
                    '  or Flux-Only Model with general consolidation and not transormation with general consolidation
                    '  ->Sum of boundary flux with general consolidation and not tranforamtion is giving a wrong result when consolidation is on.
                    If oneplot.TypeIndex = PLOT_INDEX.BALANCESUMMARY_CUMULATIVE_GRAPH OrElse oneplot.TypeIndex = PLOT_INDEX.BALANCESUMMARY_INSTANTANEOUS_GRAPH Then
                        ' The instantaneous graph of a steady-state model passes this test and
                        ' matches neither branch, so it is kept and its time fields are left as
                        ' stored.
                        If (HasSVFlux() = False OrElse HasGeneralConsolidation() = True) OrElse (TransientProblem = False AndAlso (oneplot.TypeIndex = PLOT_INDEX.BALANCESUMMARY_CUMULATIVE_GRAPH OrElse oneplot.TypeIndex = PLOT_INDEX.BALANCESUMMARY_CUMULATIVE_REPORT)) Then
                            OutputSettings.PlotSettingList.RemoveAt(Iplot)
                        ElseIf TransientProblem = True Then
                            ' Transient graphs are forced to MODEL_STARTANDEND_TIMES. A negative
                            ' start becomes 0, a non-positive end becomes the model end time, and
                            ' a non-positive increment becomes a tenth of the span. For example,
                            ' start -5, end 0, model end 100 and increment 0 give start 0, end 100
                            ' and increment 10.
                            If oneplot.TimeOption <> TIME_OPTIONS.MODEL_STARTANDEND_TIMES Then
                                oneplot.TimeOption = TIME_OPTIONS.MODEL_STARTANDEND_TIMES
                            End If
                            If oneplot.StartTime < 0 Then
                                oneplot.StartTime = 0
                            End If
                            If oneplot.EndTime <= 0 Then
                                oneplot.EndTime = GlobalModelSettings.ModelSettings.EndTime
                            End If
                            If oneplot.TimeIncrement <= 0 Then
                                ' This runs after start and end are corrected, so the tenth is
                                ' taken of the repaired span rather than of the stored one.
                                oneplot.TimeIncrement = (oneplot.EndTime - oneplot.StartTime) / 10
                            End If
                        End If
                    ElseIf oneplot.TypeIndex = PLOT_INDEX.BALANCESUMMARY_CUMULATIVE_REPORT OrElse oneplot.TypeIndex = PLOT_INDEX.BALANCESUMMARY_INSTANTANEOUS_REPORT Then
                        'Remove other plot for report
                        OutputSettings.PlotSettingList.RemoveAt(Iplot)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Volume area plots are checked only under the GP solver; other solvers leave them
        ''' untouched. With SVFlux and no general consolidation, only the five listed variables
        ''' stay; otherwise every volume area plot is removed.
        ''' </summary>
        Private Sub SYMENIAValidate_VolumePlot()
            'Volume Soil
            If CurrentSolver() = GlobalSettings.SOLVER.GP AndAlso Not OutputSettings.PlotSettingList Is Nothing Then 'Has Plot for boundary
                For ichildPLot = OutputSettings.PlotSettingList.Count - 1 To 0 Step -1
                    Dim onePlot As GeneralDEF.PLOT_SETTINGS = OutputSettings.PlotSettingList(ichildPLot)
                    If onePlot.PlotType = GeneralDEF.PLOT_TYPES.Volume_Area Then
                        If HasSVFlux() AndAlso Not HasGeneralConsolidation() Then
                            Select Case onePlot.Variable
                                ' An empty case keeps the plot; only variables outside this list
                                ' fall through to the removal.
                                Case "Volume Water", "Volume", "Sat", "Vwdiff", "Maximum Storage"
                                Case Else                                'Remove
                                    OutputSettings.PlotSettingList.RemoveAt(ichildPLot)
                            End Select
                        Else
                            OutputSettings.PlotSettingList.RemoveAt(ichildPLot)
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Data summary graphs are kept only for transient axisymmetric SVFlux models. For such
        ''' models with a positive end time, both the cumulative and the instantaneous record are
        ''' then made present and refreshed.
        ''' </summary>
        Private Sub SYMENIAValidate_DataSummaryPlot()
            If Not OutputSettings.PlotSettingList Is Nothing Then 'Has Plots
                Dim oneplot As GeneralDEF.PLOT_SETTINGS = Nothing
                For Iplot = OutputSettings.PlotSettingList.Count - 1 To 0 Step -1
                    oneplot = OutputSettings.PlotSettingList.Item(Iplot)

                    'Remove Data Summary Plot Graph if is not a thermal model or Flux-Only Model
                    If oneplot.TypeIndex = PLOT_INDEX.DATASUMMARY_CUMULATIVE OrElse oneplot.TypeIndex = PLOT_INDEX.DATASUMMARY_INSTANTANEOUS Then
                        ' Any one failing condition removes the plot. For example, a transient
                        ' axisymmetric model without SVFlux, or a steady-state axisymmetric SVFlux
                        ' model, loses both data summary graphs.
                        If (SystemType <> GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) OrElse (TransientProblem = False OrElse HasSVFlux() = False) Then
                            OutputSettings.PlotSettingList.RemoveAt(Iplot)
                        End If
                    End If
                Next Iplot

            End If
            ' The extra EndTime > 0 test means an eligible model with a zero end time keeps the
            ' records that survived the filter above, but they are neither added nor updated.
            If SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso TransientProblem = True AndAlso HasSVFlux() = True AndAlso GlobalModelSettings.ModelSettings.EndTime > 0 Then
                ' Add runs only when Get finds no record, so repeated validation does not create
                ' duplicates; Update runs either way, so an existing record is refreshed too.
                If IsNothing(SYMENIAOutputSettings.Get_DataSummaryRecord(Me, PLOT_INDEX.DATASUMMARY_CUMULATIVE)) Then
                    SYMENIAOutputSettings.Add_DataSummaryRecord(Me, PLOT_INDEX.DATASUMMARY_CUMULATIVE)
                End If
                SYMENIAOutputSettings.Update_DataSummaryRecord(Me, PLOT_INDEX.DATASUMMARY_CUMULATIVE)

                If IsNothing(SYMENIAOutputSettings.Get_DataSummaryRecord(Me, PLOT_INDEX.DATASUMMARY_INSTANTANEOUS)) Then
                    SYMENIAOutputSettings.Add_DataSummaryRecord(Me, PLOT_INDEX.DATASUMMARY_INSTANTANEOUS)
                End If
                SYMENIAOutputSettings.Update_DataSummaryRecord(Me, PLOT_INDEX.DATASUMMARY_INSTANTANEOUS)
            End If

        End Sub
        ''' <summary>
        ''' Runs SYMENIAValidate_ClimateOptions_One on each CBC in list order; a missing or empty
        ''' CBCList does nothing.
        ''' </summary>
        Private Sub SYMENIAValidate_ClimateOptions()
            If Not IsNothing(GlobalModelSettings.CBCList) AndAlso GlobalModelSettings.CBCList.Count > 0 Then
                Dim oneCBC As SYMENIA.SVSFEModels.ClimateBC.Climate.CBC = Nothing
                For ICBC = 0 To GlobalModelSettings.CBCList.Count - 1
                    oneCBC = GlobalModelSettings.CBCList.Item(ICBC)
                    SYMENIAValidate_ClimateOptions_One(oneCBC)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Normalises one climate boundary in a fixed order: interpolation and correction options
        ''' by time unit, RO correction by system type, snow cover defaults, the link to
        ''' GlobalModelSettings, crust constants, Penman solar radiation, convection and
        ''' thermosyphon defaults. Most defaults follow one rule: Nothing gets the default in the
        ''' model's units. In imperial or non-metric-time models, a value still equal to the raw
        ''' metric or per-day default is converted as well.
        ''' </summary>
        Public Sub SYMENIAValidate_ClimateOptions_One(ByRef aCBC As SYMENIA.SVSFEModels.ClimateBC.Climate.CBC)
            'CT

            If GlobalModelSettings.UnitS.time <> "day" Then
                ' Sine and smooth cosine interpolation are kept only when the model time unit is
                ' "day"; under any other unit, CT, RHA and QN fall back to CONSTANT and the
                ' correction option becomes NONE.
                If aCBC.CTType = SVSFEModels.ClimateBC.Climate.INTERPOLATION_METHOD.SIN_FUNCTION OrElse aCBC.CTType = SVSFEModels.ClimateBC.Climate.INTERPOLATION_METHOD.SMOOTH_COS_FUNCTION Then
                    aCBC.CTType = SVSFEModels.ClimateBC.Climate.INTERPOLATION_METHOD.CONSTANT
                End If

                If aCBC.RHAType = SVSFEModels.ClimateBC.Climate.INTERPOLATION_METHOD.SIN_FUNCTION OrElse aCBC.RHAType = SVSFEModels.ClimateBC.Climate.INTERPOLATION_METHOD.SMOOTH_COS_FUNCTION Then
                    aCBC.RHAType = SVSFEModels.ClimateBC.Climate.INTERPOLATION_METHOD.CONSTANT
                End If
                If aCBC.QNType = SVSFEModels.ClimateBC.Climate.INTERPOLATION_METHOD.SIN_FUNCTION OrElse aCBC.QNType = SVSFEModels.ClimateBC.Climate.INTERPOLATION_METHOD.SMOOTH_COS_FUNCTION Then
                    aCBC.QNType = SVSFEModels.ClimateBC.Climate.INTERPOLATION_METHOD.CONSTANT
                End If

                'Correction Option
                aCBC.CorrectionOption = SYMENIA.SVSFEModels.ClimateBC.Climate.FBC_CORRECTION_OPTIONS.NONE

            ElseIf GlobalModelSettings.UnitS.time = "day" Then
                ' In day units, a linear FBC with no correction is given GLOBAL_SPECIFICATION.
                ' Other FBC types and any correction already chosen are left unchanged.
                If aCBC.FBCType = SVSFEModels.ClimateBC.Climate.INTERPOLATION_METHOD.LINEAR AndAlso aCBC.CorrectionOption = SYMENIA.SVSFEModels.ClimateBC.Climate.FBC_CORRECTION_OPTIONS.NONE Then
                    'Correction Option
                    aCBC.CorrectionOption = SYMENIA.SVSFEModels.ClimateBC.Climate.FBC_CORRECTION_OPTIONS.GLOBAL_SPECIFICATION
                End If
            End If

            ' CALCULATEDGRADIENT is kept only in axisymmetric models; in any other system type it
            ' is replaced by GITIRANA2005.
            If aCBC.ROCorrectionOption = SVSFEModels.ClimateBC.Climate.RO_CORRECTION_OPTIONS.CALCULATEDGRADIENT AndAlso SystemType <> GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                aCBC.ROCorrectionOption = SVSFEModels.ClimateBC.Climate.RO_CORRECTION_OPTIONS.GITIRANA2005
            End If

            If Not IsNothing(aCBC.SnowCover) Then
                ' In a metric model, only a missing value becomes 2.0. In an imperial model, a
                ' missing value or one still exactly 2.0 becomes ConvertUnits("temperature",
                ' False, 2.0), so the raw metric default is not read as an imperial temperature.
                ' The same pattern repeats for the other snow temperatures and densities below.
                If aCBC.SnowCover.MinRainTemperature Is Nothing OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso aCBC.SnowCover.MinRainTemperature.Value = 2.0) Then
                    If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                        aCBC.SnowCover.MinRainTemperature = UNITS.ConvertUnits("temperature", False, 2.0)
                    Else
                        aCBC.SnowCover.MinRainTemperature = 2.0
                    End If
                End If

                If aCBC.SnowCover.MaxSnowTemperature Is Nothing OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso aCBC.SnowCover.MaxSnowTemperature = 0) Then
                    If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                        aCBC.SnowCover.MaxSnowTemperature = UNITS.ConvertUnits("temperature", False, 0.0)
                    Else
                        aCBC.SnowCover.MaxSnowTemperature = 0.0
                    End If
                End If

                ' Only a missing depth is filled; unlike the temperatures, a stored 0.003 in an
                ' imperial model is not converted again.
                If aCBC.SnowCover.MinSnowDepth Is Nothing Then
                    If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                        aCBC.SnowCover.MinSnowDepth = UNITS.ConvertUnits("length", False, 0.003)
                    Else
                        aCBC.SnowCover.MinSnowDepth = 0.003
                    End If
                End If

                ' IsSWEThresholdValid decides validity; an invalid threshold is set to 0.00001 as
                ' is, with no unit conversion.
                If Not aCBC.SnowCover.IsSWEThresholdValid() Then 'not valid
                    aCBC.SnowCover.SWEThreshold = 0.00001
                End If

                ' Snow cover is switched off in steady-state models, but its properties are still
                ' defaulted so that they are ready if the model becomes transient.
                If TransientProblem = False Then
                    If aCBC.SnowCover.IsApplied = True Then
                        aCBC.SnowCover.IsApplied = False
                    End If
                End If

                'SIndegree Melt
                If Not IsNothing(aCBC.SnowCover) AndAlso Not IsNothing(aCBC.SnowCover.MeltingProperties) AndAlso Not IsNothing(aCBC.SnowCover.MeltingProperties.DegreeDaySnowMelt) Then
                    ' Melt temperature follows the imperial rule. The melt factors are per-day
                    ' defaults that ConvertUnitsWithTime converts from "day" to the model time
                    ' unit, and a stored raw per-day default in a non-day model is converted
                    ' again.
                    If aCBC.SnowCover.MeltingProperties.DegreeDaySnowMelt.MinMeltTemperature Is Nothing OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso aCBC.SnowCover.MeltingProperties.DegreeDaySnowMelt.MinMeltTemperature.Value = 0.0F) Then
                        'FORCE Change the temp
                        If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                            aCBC.SnowCover.MeltingProperties.DegreeDaySnowMelt.MinMeltTemperature = UNITS.ConvertUnits("temperature", False, 0.0F)
                        Else
                            aCBC.SnowCover.MeltingProperties.DegreeDaySnowMelt.MinMeltTemperature = 0.0F
                        End If
                    End If
                    If aCBC.SnowCover.MeltingProperties.DegreeDaySnowMelt.MeltingFactorConstant Is Nothing OrElse ("day" <> GlobalModelSettings.UnitS.time AndAlso aCBC.SnowCover.MeltingProperties.DegreeDaySnowMelt.MeltingFactorConstant.Value = 0.0025F) Then
                        aCBC.SnowCover.MeltingProperties.DegreeDaySnowMelt.MeltingFactorConstant = UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "meltfactor", 1, GlobalModelSettings.UnitType, "day", GlobalModelSettings.UnitS.time, 0.0025F, "", "")
                    End If
                    ' Only a missing minimum is filled here; a stored raw 0.001 is not
                    ' re-converted, unlike the constant and the maximum factor.
                    If aCBC.SnowCover.MeltingProperties.DegreeDaySnowMelt.MinMeltFactorInYear Is Nothing Then
                        aCBC.SnowCover.MeltingProperties.DegreeDaySnowMelt.MinMeltFactorInYear = UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "meltfactor", 1, GlobalModelSettings.UnitType, "day", GlobalModelSettings.UnitS.time, 0.001F, "", "")
                    End If
                    If aCBC.SnowCover.MeltingProperties.DegreeDaySnowMelt.MaxMeltFactorInYear Is Nothing OrElse ("day" <> GlobalModelSettings.UnitS.time AndAlso aCBC.SnowCover.MeltingProperties.DegreeDaySnowMelt.MaxMeltFactorInYear.Value = 0.003F) Then
                        aCBC.SnowCover.MeltingProperties.DegreeDaySnowMelt.MaxMeltFactorInYear = UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "meltfactor", 1, GlobalModelSettings.UnitType, "day", GlobalModelSettings.UnitS.time, 0.003F, "", "")
                    End If
                End If

                'New snow density
                If Not IsNothing(aCBC.SnowCover) AndAlso Not IsNothing(aCBC.SnowCover.CompactionProperties) Then
                    ' Snow density constant: a missing value becomes 300, and an imperial model
                    ' still holding the raw 300 gets it converted with the "density" category.
                    If aCBC.SnowCover.CompactionProperties.SnowDensityConstant Is Nothing OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso aCBC.SnowCover.CompactionProperties.SnowDensityConstant.Value = 300.0) Then
                        If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                            aCBC.SnowCover.CompactionProperties.SnowDensityConstant = UNITS.ConvertUnits("density", False, 300.0)
                        Else
                            aCBC.SnowCover.CompactionProperties.SnowDensityConstant = 300.0
                        End If
                    End If
                End If

                'New snow density method
                If Not IsNothing(aCBC.SnowCover) AndAlso Not IsNothing(aCBC.SnowCover.CompactionProperties) AndAlso Not IsNothing(aCBC.SnowCover.CompactionProperties.NewSnowDensity) Then
                    ' Only the minimum new snow density is defaulted here, using the same
                    ' missing-or-raw-imperial rule with 50.
                    If aCBC.SnowCover.CompactionProperties.NewSnowDensity.MinNewSnowDensity Is Nothing OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso aCBC.SnowCover.CompactionProperties.NewSnowDensity.MinNewSnowDensity.Value = 50.0) Then
                        If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                            aCBC.SnowCover.CompactionProperties.NewSnowDensity.MinNewSnowDensity = UNITS.ConvertUnits("density", False, 50.0)
                        Else
                            aCBC.SnowCover.CompactionProperties.NewSnowDensity.MinNewSnowDensity = 50.0
                        End If
                    End If
                End If

                If Not IsNothing(aCBC.SnowCover) AndAlso Not IsNothing(aCBC.SnowCover.ThermalConductivtyProperties) AndAlso Not IsNothing(aCBC.SnowCover.ThermalConductivtyProperties.ThermalConductivityYenEquation) Then
                    If aCBC.SnowCover.ThermalConductivtyProperties.ThermalConductivityYenEquation.ParamA Is Nothing Then
                        ' ParamA is a per-second default converted through the SVHEAT unit tables
                        ' into the model time unit. It is filled only when missing, so any stored
                        ' value is kept as is.
                        aCBC.SnowCover.ThermalConductivtyProperties.ThermalConductivityYenEquation.ParamA = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", 1, GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, 2.86, "", "")
                    End If
                    If aCBC.SnowCover.ThermalConductivtyProperties.ThermalConductivityConstant Is Nothing Then
                        ' A missing constant conductivity is filled by
                        ' SetConstantThermalConductivity, which is given the whole model rather
                        ' than a single value.
                        aCBC.SnowCover.ThermalConductivtyProperties.SetConstantThermalConductivity(Me)
                    End If

                End If

                'Thawing melting range
                If Not IsNothing(aCBC.SnowCover) AndAlso Not IsNothing(aCBC.SnowCover.CompactionProperties) AndAlso Not IsNothing(aCBC.SnowCover.CompactionProperties.LinearModelJansson1998) Then
                    ' The three Jansson 1998 parameters (100, 200 and 500) each follow the
                    ' missing-or-raw-imperial density rule independently, so one can be converted
                    ' while another is left untouched.
                    If aCBC.SnowCover.CompactionProperties.LinearModelJansson1998.MinSnowDensity Is Nothing OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso aCBC.SnowCover.CompactionProperties.LinearModelJansson1998.MinSnowDensity.Value = 100.0F) Then
                        If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                            aCBC.SnowCover.CompactionProperties.LinearModelJansson1998.MinSnowDensity = UNITS.ConvertUnits("density", False, 100.0F)
                        Else
                            aCBC.SnowCover.CompactionProperties.LinearModelJansson1998.MinSnowDensity = 100.0F
                        End If
                    End If
                    If aCBC.SnowCover.CompactionProperties.LinearModelJansson1998.ParamA Is Nothing OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso aCBC.SnowCover.CompactionProperties.LinearModelJansson1998.ParamA.Value = 200.0F) Then
                        If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                            aCBC.SnowCover.CompactionProperties.LinearModelJansson1998.ParamA = UNITS.ConvertUnits("density", False, 200.0F)
                        Else
                            aCBC.SnowCover.CompactionProperties.LinearModelJansson1998.ParamA = 200.0F
                        End If
                    End If
                    If aCBC.SnowCover.CompactionProperties.LinearModelJansson1998.ParamB Is Nothing OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso aCBC.SnowCover.CompactionProperties.LinearModelJansson1998.ParamB.Value = 500.0F) Then
                        If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                            aCBC.SnowCover.CompactionProperties.LinearModelJansson1998.ParamB = UNITS.ConvertUnits("density", False, 500.0F)
                        Else
                            aCBC.SnowCover.CompactionProperties.LinearModelJansson1998.ParamB = 500.0F
                        End If
                    End If
                End If

            End If 'snow cover

            'Set up to the model settings
            aCBC.ModelSettings = GlobalModelSettings

            'physical crust option
            If Not IsNothing(aCBC.Crust) Then
                ' Both crust values are overwritten on every validation, not only when missing.
                ' One is a per-day precipitation threshold and the other one day, each converted
                ' to the model's time unit, so earlier stored values never survive.
                If Not IsNothing(aCBC.Crust.PhysicalCrust) Then
                    'preciptation resolved issue for crust cumulative precipitation
                    aCBC.Crust.PhysicalCrust.MinPreciResolvedCrust = SYMENIA.SVSFEModels.GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "velocity", 1, GlobalModelSettings.UnitType, "day", GlobalModelSettings.UnitS.time, 0.0005F, "", "") 'in /day

                    'Crust Block Complete Time 
                    aCBC.Crust.PhysicalCrust.CrustCompleteTime = GeneralDEF.UNITS.ConvertTime("day", GlobalModelSettings.UnitS.time, 1.0F)
                End If
            End If

            'Solar Radiation
            If Not IsNothing(aCBC.EBCPenman) Then ' climate boundary penman
                If aCBC.EBCPenman.SolarRad Is Nothing Then
                    ' Solar radiation defaults to a per-day value converted through the SVHEAT
                    ' unit tables, and only when no value is stored.
                    aCBC.EBCPenman.SolarRad = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "radiation", 1, GlobalModelSettings.UnitType, "day", GlobalModelSettings.UnitS.time, 20.0F, "", "")
                End If
            End If

            'Convection constant
            If Not IsNothing(aCBC.ConvectionBC) Then
                ' A coefficient never set (zero), or one equal to the raw per-second default in a
                ' model not using seconds, is set to the default converted from a per-second value.
                If aCBC.ConvectionBC.ConvectionCoefficientConst = 0 OrElse ("s" <> GlobalModelSettings.UnitS.time AndAlso aCBC.ConvectionBC.ConvectionCoefficientConst = ConvectionBoundary.DEFAULTCONVECTIONCOEFFICIENT) Then
                    aCBC.ConvectionBC.ConvectionCoefficientConst = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "convection", 1, GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, ConvectionBoundary.DEFAULTCONVECTIONCOEFFICIENT, "", "")
                End If
            End If

            'Default RadiatorSize and Air Temp
            If Not IsNothing(aCBC.ThermoSyphonProp) Then
                ' The maximum air temperature follows the missing-or-raw-imperial rule with 0. The
                ' radiator size is filled only when missing, converted with the "area" category in
                ' imperial models.
                If aCBC.ThermoSyphonProp.MaxAirTemperature Is Nothing OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso aCBC.ThermoSyphonProp.MaxAirTemperature.Value = 0.0F) Then
                    If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                        aCBC.ThermoSyphonProp.MaxAirTemperature = UNITS.ConvertUnits("temperature", False, 0.0F)
                    Else
                        aCBC.ThermoSyphonProp.MaxAirTemperature = 0.0F
                    End If
                End If
                If aCBC.ThermoSyphonProp.RadiatorSize Is Nothing Then
                    If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                        aCBC.ThermoSyphonProp.RadiatorSize = UNITS.ConvertUnits("area", False, 6.5)
                    Else
                        aCBC.ThermoSyphonProp.RadiatorSize = 6.5
                    End If
                End If

                'Default for GS2004 Option
                If Not IsNothing(aCBC.ThermoSyphonProp.AFIPerformance) Then
                    ' ParamA and ParamB are per-second defaults. In any model whose time unit is
                    ' not "s", a stored value still equal to the raw default is converted, and a
                    ' missing one is always filled.
                    If aCBC.ThermoSyphonProp.AFIPerformance.ParamA Is Nothing OrElse ("s" <> GlobalModelSettings.UnitS.time AndAlso aCBC.ThermoSyphonProp.AFIPerformance.ParamA.Value = 2.54F) Then
                        aCBC.ThermoSyphonProp.AFIPerformance.ParamA = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "convection", 1, GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, 2.54F, "", "")
                    End If
                    If aCBC.ThermoSyphonProp.AFIPerformance.ParamB Is Nothing OrElse ("s" <> GlobalModelSettings.UnitS.time AndAlso aCBC.ThermoSyphonProp.AFIPerformance.ParamB.Value = 4.0F) Then
                        aCBC.ThermoSyphonProp.AFIPerformance.ParamB = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "convection", 1, GlobalModelSettings.UnitType, "s", GlobalModelSettings.UnitS.time, 4.0F, "", "")
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Repairs the global model settings. It clamps the model date and defaults WaterLf,
        ''' VaporLv, PW and G0. Where HasEvneRa is true in an uncoupled model, it clears the stage
        ''' list and forces a steady state, then calls CleanRegionStage. RegionSticky is copied from
        ''' the model options under its own guard, so it runs even when ModelSettings is missing.
        ''' </summary>
        Public Sub SYMENIAValidate_SYMENIAModelSettings()
            If Not IsNothing(GlobalModelSettings) AndAlso Not IsNothing(GlobalModelSettings.ModelSettings) Then
                ' DateTimePicker rejects values outside its MinimumDateTime to MaximumDateTime
                ' range, so an out-of-range date is replaced with the current time rather than
                ' kept.
                If GlobalModelSettings.ModelSettings.ModelDate < System.Windows.Forms.DateTimePicker.MinimumDateTime OrElse GlobalModelSettings.ModelSettings.ModelDate > System.Windows.Forms.DateTimePicker.MaximumDateTime Then
                    GlobalModelSettings.ModelSettings.ModelDate = DateTime.Now
                End If
                ' WaterLf and VaporLv both use the "heatfusion" category. In imperial models, a
                ' missing value or the raw metric default is converted; in metric models, only a
                ' missing value is filled.
                If GlobalModelSettings.ModelSettings.WaterLf Is Nothing OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso GlobalModelSettings.ModelSettings.WaterLf.Value = 334000000.0F) Then
                    If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                        GlobalModelSettings.ModelSettings.WaterLf = UNITS.ConvertUnits("heatfusion", False, 334000000.0F)
                    Else
                        GlobalModelSettings.ModelSettings.WaterLf = 334000000.0F
                    End If
                End If
                If GlobalModelSettings.ModelSettings.VaporLv Is Nothing OrElse (GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL AndAlso GlobalModelSettings.ModelSettings.VaporLv.Value = 2500000000.0F) Then
                    If GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                        GlobalModelSettings.ModelSettings.VaporLv = UNITS.ConvertUnits("heatfusion", False, 2500000000.0F)
                    Else
                        GlobalModelSettings.ModelSettings.VaporLv = 2500000000.0F
                    End If
                End If

                'Default
                If GlobalModelSettings.ModelSettings.IsPWValid() = False Then
                    ' IsPWValid and IsG0Valid decide; an invalid value is replaced by the
                    ' unit-system default, not converted from the old one.
                    GlobalModelSettings.ModelSettings.PW = GeneralDEF.UNITS.GetDEFWaterDensity(GlobalModelSettings.UnitType)
                End If
                If GlobalModelSettings.ModelSettings.IsG0Valid() = False Then
                    GlobalModelSettings.ModelSettings.G0 = GeneralDEF.UNITS.GetDEFGravity(GlobalModelSettings.UnitType)
                End If

                ' Where HasEvneRa is true and the model is not coupled, the staged loading list is
                ' dropped. A transient model becomes steady state, and the selected PWP iterations
                ' of the slope object matching the system type are cleared, 3D or otherwise. An
                ' already steady model keeps its iteration selections.
                If HasEvneRa() = True AndAlso IsCoupledModel() = False Then
                    'Clean the stage list Staged Loading
                    GlobalModelSettings.StageInfoList = Nothing

                    If TransientProblem = True Then
                        TransientProblem = False
                        If SystemType <> SYSTEM_TYPE.THREE_DIMMENSION Then
                            If slpSlope2D IsNot Nothing Then
                                slpSlope2D.IterationsSelected_PWP.Clear()
                            End If
                        Else
                            If slpSlope3D IsNot Nothing Then
                                slpSlope3D.IterationsSelected_PWP.Clear()
                            End If
                        End If
                    End If
                End If

                ' CleanRegionStage runs whenever model settings exist, after the stage list may
                ' have been set to Nothing above.
                Me.CleanRegionStage()

            End If

            If Not IsNothing(GlobalModelSettings) AndAlso Not IsNothing(GlobalModelSettings.ModelOptions) Then
                ' When ModelOptions is missing, RegionSticky keeps whatever value it already had.
                RegionSticky = GlobalModelSettings.ModelOptions.StickyPoint
            End If

        End Sub

#End Region

#Region "Legacy option and index ID validation"

        ''' <summary>
        ''' A legacy "lump" value read from an older file becomes the water storage lumping flag.
        ''' </summary>
        Private Sub SYMENIAValidate_Lump()
            With GlobalModelSettings.ModelSettings
                ' Clearing IsLumpLegacyValid after the copy means a later validation does not
                ' overwrite a lumpM2W changed since loading.
                If .IsLumpLegacyValid Then
                    .lumpM2W = .GetLumpLegacy
                    .IsLumpLegacyValid = False
                End If
            End With
        End Sub

        ''' <summary>
        ''' A legacy RESOLVE text becomes the resolve variable of the current product.
        ''' </summary>
        Private Sub SYMENIAValidate_RESOLVE()
            With GlobalModelSettings.SelectData
                ' The legacy flag is cleared even when the legacy text is empty, so empty text
                ' creates no ResolveVar but still counts as handled.
                If .IsRESOLVELegacyValid Then
                    If Not String.IsNullOrEmpty(.GetRESOLVELegacy) Then
                        Dim rv As New ResolveVar
                        ' The new ResolveVar is tagged with the running software's ID before
                        ' UpdateResolveVar receives it.
                        rv.ApplicationID = GlobalSettings.SoftwareID
                        rv.clc = .GetRESOLVELegacy
                        .UpdateResolveVar(rv)
                    End If
                    .IsRESOLVELegacyValid = False
                End If
            End With
        End Sub

        ''' <summary>
        ''' Speed and stability are alternatives: when both or neither are set, speed wins.
        ''' </summary>
        Private Sub SYMENIAValidate_PREFER()
            With GlobalModelSettings.SelectData
                ' Only a state with exactly one of the two flags set is left unchanged.
                If .PREFER_SPEED = .PREFER_STABILITY Then
                    .PREFER_SPEED = True
                    .PREFER_STABILITY = False
                End If
            End With
        End Sub

        ''' <summary>
        ''' Node and cell limits are deprecated outside 1D models (see Reset_FEMMeshOptions).
        ''' </summary>
        Private Sub SYMENIAValidate_CELL_LIMIT()
            ' Both limits become -1 in every system type other than ONE_DIMENSION_H and
            ' ONE_DIMENSION_V, whatever was stored.
            If SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                GlobalModelSettings.SelectData.CELL_LIMIT = -1
                GlobalModelSettings.SelectData.NODELIMIT = -1
            End If
        End Sub

        ''' <summary>
        ''' Files that never set AUTOMERGEDIST get the default of their system type: automatic
        ''' merge distance everywhere except 3D.
        ''' </summary>
        Private Sub SYMENIAValidate_AUTOMERGEDIST()
            With GlobalModelSettings.SelectData
                If Not .IsAUTOMERGEDISTSet Then
                    .AUTOMERGEDIST = SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                    ' Setting the flag makes this a one-time default, so a value chosen later is
                    ' not reset by the next validation.
                    .IsAUTOMERGEDISTSet = True
                End If
            End With
        End Sub

        ''' <summary>
        ''' ThresholdorRange is 0 (threshold) or 1 (range); anything else goes back to threshold.
        ''' </summary>
        Private Sub SYMENIAValidate_THRESHOLD()
            ' For example, 2 or -1 becomes 0, while 0 and 1 are kept.
            If GlobalModelSettings.SelectData.ThresholdorRange <> 0 AndAlso GlobalModelSettings.SelectData.ThresholdorRange <> 1 Then
                GlobalModelSettings.SelectData.ThresholdorRange = 0
            End If
        End Sub

        ''' <summary>
        ''' A tunnel without a valid ID gets a unique one.
        ''' </summary>
        Private Sub SYMENIAValidate_TunnelOptions()
            ' A missing list does nothing; IsValidID decides, and new IDs are drawn from
            ' GetUniqueIndexID in list order.
            If TunnelInfoList Is Nothing Then Return
            For Each oTunnel As OneTunnel In TunnelInfoList
                If Not oTunnel.IsValidID() Then oTunnel.TunnelID = GetUniqueIndexID()
            Next
        End Sub

        ''' <summary>
        ''' A well without a valid ID gets a unique one.
        ''' </summary>
        Private Sub SYMENIAValidate_WellOptions()
            If WellPumpInfoList Is Nothing Then Return
            For Each oWell As OneWellPump In WellPumpInfoList
                If Not oWell.IsValidID() Then oWell.WellPumpID = GetUniqueIndexID()
            Next
        End Sub

        ''' <summary>
        ''' A flux section without a valid ID gets a unique one.
        ''' </summary>
        Private Sub SYMENIAValidate_FluxSections()
            ' Both OutputSettings and its section list may be missing, and either case does
            ' nothing.
            If OutputSettings Is Nothing OrElse OutputSettings.FluxSectionList Is Nothing Then Return
            For Each oFluxSection As OneFluxSection In OutputSettings.FluxSectionList
                If Not oFluxSection.IsValidID() Then oFluxSection.FluxSectionID = GetUniqueIndexID()
            Next
        End Sub

        ''' <summary>
        ''' Registers the entity keys above 99999 in the key table. A key already taken gets a new
        ''' unique one when fixDuplicates is set.
        ''' </summary>
        Private Sub SYMENIAValidate_IndexIDs(fixDuplicates As Boolean)
            ' UserEntities is registered first, so when a key appears in both collections, the
            ' UserEntities entity keeps it and the external one is treated as the duplicate.
            SYMENIAValidate_IndexIDsFromCollection(UserEntities, fixDuplicates)
            SYMENIAValidate_IndexIDsFromCollection(ExternalUserEntities1, fixDuplicates)
        End Sub

        Private Sub SYMENIAValidate_IndexIDsFromCollection(collection As SYMENIA.SYMENIAEntities.EntityCollection, fixDuplicates As Boolean)
            If collection Is Nothing Then Return
            For i As Integer = 0 To collection.Count - 1
                ' Keys of 99999 or less are neither registered nor changed. Because of AndAlso, a
                ' key above that is registered even when fixDuplicates is False, and only a failed
                ' insert with fixDuplicates set gets a new key. For example, with two entities
                ' keyed 100005, the first is registered and the second gets GetUniqueIndexID.
                If collection(i).Key > 99999 AndAlso Not SYMENIAValidate_InsertIndexID(collection(i).Key) AndAlso fixDuplicates Then
                    collection(i).Key = GetUniqueIndexID()
                End If
                If TypeOf collection(i) Is SYMENIA.SYMENIAEntities.GroupingEntity Then
                    ' Grouping entities are recursed into after their own key is handled, so
                    ' nested children are registered depth-first in collection order.
                    SYMENIAValidate_IndexIDsFromCollection(CType(collection(i), SYMENIA.SYMENIAEntities.GroupingEntity).Collection, fixDuplicates)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Reserves the keys of the model's view templates so new entity keys never take them.
        ''' </summary>
        Public Sub SYMENIAValidate_TemplateIndexIDs(viewTemplate As SYMENIA.View.LanroRenTemplate)
            If viewTemplate Is Nothing Then Return
            For Each t As SYMENIA.View.TemplateBase In viewTemplate.AllPointViewTemplates
                ' The insert result is not used, so template keys are only reserved and never
                ' reassigned; point templates are registered before font templates.
                If t.Key > 99999 Then SYMENIAValidate_InsertIndexID(t.Key)
            Next
            For Each t As SYMENIA.View.TemplateBase In viewTemplate.AllFontViewTemplates
                If t.Key > 99999 Then SYMENIAValidate_InsertIndexID(t.Key)
            Next
        End Sub

#End Region

    End Class
End Namespace
