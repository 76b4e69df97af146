' Builds, finds and describes the plot and output-file records (PLOT_SETTINGS) held in
' PlotSettingList, and derives from them the expression strings, legends, labels and units that
' plots need. FluxHistoryVar composes a flux, tunnel or well history variable and its legend from
' the plot's target, using Get_ProcessString and RestrictRegionLayerVarSyntax for parts of the
' name. Get_VarUnitType picks a unit type for each plot kind, and GetUnits_ForPlot_ByType turns it
' into units. The Add routines give each new default record an index from GetUniqueIndexID and
' append it to the list; some of them first create OutputSettings or the list when these are
' Nothing. Adding and resetting an AcuMesh record both go through GenerateOutputPlotTitle,
' Set_DefaultAcuMeshVars and Default_OutPutFileTimes, so both paths set the same defaults.
Imports System.Xml.Serialization
Imports SYMENIA.CommonSubroutines
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels.GeneralDEF.EVAPORATION_VARIABLE
Imports SYMENIA.GlobalSettings
Imports SYMENIA.GlobalSettings.SOLVER
Imports SYMENIA.GlobalSettings.SYMENIA_SOFTWARE
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels.ClimateBC
Imports SYMENIA.SVSFEModels.TableSetting
Imports SYMENIA.SVSFEModels.DataTimeSeriesModel
Imports SYMENIA.GlobalSettings.TimeSeries_Type

Namespace SVSFEModels
Partial Public Class SYMENIAOutputSettings

#Region "    Plots                       "

    ''' <summary>
    ''' XmlSerializer writes this list as element "Plot_Setting_List" with "Plot_Settings" items.
    ''' Renaming either stops saved files from loading, and items must be PLOT_SETTINGS.
    ''' </summary>
    ' <XmlArray("Plot_Setting_List")>
    ' <XmlArrayItem("Plot_Settings", GetType(PLOT_SETTINGS))>
    ' Public PlotSettingList As ArrayList

    ''' <summary>
    ''' The process prefix of a history variable, as FluxHistoryVar's strProcess carries it: the
    ''' software's name, then the process number where one is given (ChemFlux passes 3), then "_".
    ''' </summary>
    Private Shared Function Get_ProcessString(ByVal softwareID As SYMENIA_SOFTWARE, Optional ByVal process As Integer = 0) As String
        ' Example: for a software whose name GetSoftwareName gives as N, process 3 yields "N3_"
        ' and the default 0 yields "N_"; a negative process number is treated the same as 0.
        Return GlobalSettings.GetSoftwareName(softwareID) & If(process > 0, process.ToString(), "") & "_"
    End Function

    ''' <summary>
    ''' Returns the history variable expression for a flux, tunnel or well plot and fills strLegend
    ''' with its description. For flux sections, boundaries and surfaces, strProcess is placed
    ''' before aVar.Syntax, while tunnels and wells build their own prefix from the plot's software.
    ''' When a flux section plot names no existing section, it returns "" and leaves strLegend
    ''' untouched. Any other plot type leaves the expression empty, so the legend only gets the
    ''' units suffix added to what was passed in.
    ''' </summary>
    Public Shared Function FluxHistoryVar(ByVal objSYMENIAModel As LanroRenModel, ByVal aPlot As PLOT_SETTINGS, ByVal aVar As FLUX_SECTION_VARIABLE, ByVal strProcess As String, Optional ByVal strUnits As String = "", Optional ByRef strLegend As String = "") As String

        Dim strVar As String = ""
        Dim aRegion As OneRegion

        Dim strFluxSectionID As String
        Dim strFluxSectionLabel As String
        If aPlot.PlotType = PLOT_TYPES.Flux_Section Then
            Dim aFluxSection As OneFluxSection = Nothing
            ' DataSetIndex selects the flux section; an unknown index returns here, before the
            ' units suffix is added to the legend.
            If GetOneFluxSection(objSYMENIAModel.svFEModelDataSource, aPlot.DataSetIndex, aFluxSection) = False Then Return ""
            strFluxSectionLabel = objSYMENIAModel.svFEModelDataSource.ArtWorks.ArtTexts.ItemByKey(aFluxSection.FluxSectionLabelID).Caption

            ' A flux section with no caption is named by its numeric ID, so the variable and the
            ' legend always have a name part.
            If strFluxSectionLabel = "" Then
                strFluxSectionID = aFluxSection.FluxSectionID.ToString
            Else
                strFluxSectionID = strFluxSectionLabel
            End If
            ' RestrictRegionLayerVarSyntax may leave out the region depending on the system type,
            ' but the legend below lists the layer and region whenever they are set. The legend
            ' can therefore name a region that the variable does not carry.
            strVar = strProcess & aVar.Syntax & NameNonLetterDigitReplace(strFluxSectionID) & RestrictRegionLayerVarSyntax(objSYMENIAModel, aPlot)
            strLegend = strVar & " - " & strProcess & Get_FluxVariableDescription(aVar, False) & " for flux section '" & strFluxSectionID & "'"
            If aPlot.OnLayer <> -1 Then
                strLegend = strLegend & " for layer " & aPlot.OnLayer
            End If
            If aPlot.RegionID <> -1 Then
                strLegend = strLegend & " for region " & objSYMENIAModel.svFEModelDataSource.GetRegionName(aPlot.RegionID)
            End If
        ElseIf aPlot.PlotType = PLOT_TYPES.Boundary_Flux Then
            ' The boundary name is used to find its region and, after NameNonLetterDigitReplace,
            ' as the name part of the variable.
            Dim strBN As String = Get_BN(objSYMENIAModel.svFEModelDataSource, aPlot.DataSetIndex)

            '2011-07-15
            Dim aReturnedPoint As OneRegionPoint = Nothing
            aRegion = Get_RegionFromBN(objSYMENIAModel.svFEModelDataSource, strBN, aReturnedPoint)

            strVar = strProcess & aVar.Syntax & NameNonLetterDigitReplace(strBN)
            strLegend = strVar & " - " & strProcess & Get_FluxVariableDescription(aVar, False) & " for boundary '" & strBN & "'"

            ' The layer is added here as "_" plus the number, with no "L" marker, unlike the flux
            ' section and surface forms.
            If aPlot.OnLayer <> -1 Then
                strVar = strVar & "_" & aPlot.OnLayer.ToString
                strLegend = strLegend & " for layer " & aPlot.OnLayer
            End If
            ' When the plot names no region, the region found for the boundary is written into
            ' aPlot.RegionID, so the next check adds that region to both the variable and the
            ' legend.
            If aPlot.RegionID = -1 Then
                aPlot.RegionID = aRegion.RegionID
            End If
            If aPlot.RegionID <> -1 Then
                strVar = strVar & "_" & NameNonLetterDigitReplace(objSYMENIAModel.svFEModelDataSource.GetRegionName(aPlot.RegionID))
                strLegend = strLegend & " for region " & objSYMENIAModel.svFEModelDataSource.GetRegionName(aPlot.RegionID)
            End If
        ElseIf aPlot.PlotType = PLOT_TYPES.Flux_Surface Then
            ' The surface number is added as it is, without NameNonLetterDigitReplace.
            strVar = strProcess & aVar.Syntax & aPlot.OnSurface
            strLegend = strVar & " - " & strProcess & Get_FluxVariableDescription(aVar, False) & " for surface " & aPlot.OnSurface
            ' A region takes precedence over a boundary entity. Both are written after "_R_": the
            ' region by its numeric ID, the entity by its name, and both are called a region in
            ' the legend.
            If aPlot.RegionID <> -1 Then
                strVar = strVar & "_R_" & aPlot.RegionID
                ' RegionInfoList is indexed from zero while region IDs start at one, hence the
                ' minus one.
                aRegion = objSYMENIAModel.svFEModelDataSource.RegionInfoList(aPlot.RegionID - 1)
                strLegend = strLegend & " for region " & objSYMENIAModel.svFEModelDataSource.GetRegionName(aPlot.RegionID)
            ElseIf aPlot.BoundaryID <> -1 Then
                strVar = strVar & "_R_" & NameNonLetterDigitReplace(objSYMENIAModel.svFEModelDataSource.EntityFromKey(aPlot.BoundaryID).Name)
                strLegend = strLegend & " for region " & objSYMENIAModel.svFEModelDataSource.EntityFromKey(aPlot.BoundaryID).Name
            End If
            ' Only the variable gets the layer, as "_L_" plus the number; a surface legend does
            ' not mention it.
            If aPlot.OnLayer <> -1 Then
                strVar = strVar & "_L_" & aPlot.OnLayer
            End If
        ElseIf aPlot.PlotType = PLOT_TYPES.Tunnel Then
            Dim aTunnel As OneTunnel = objSYMENIAModel.svFEModelDataSource.Get_OneTunnel(aPlot.DataSetIndex)

            ' Tunnel and well variables take their prefix from the plot's own software rather than
            ' from strProcess, with ChemFlux using process 3. The legend still begins with
            ' strProcess.
            If aPlot.PlotSoftwareID = SYMENIA_SOFTWARE.CHEMFLUX Then
                strVar = Get_ProcessString(aPlot.PlotSoftwareID, 3) & aVar.Syntax & "Qtunnel_" & NameNonLetterDigitReplace(aTunnel.TunnelName)
            Else
                strVar = Get_ProcessString(aPlot.PlotSoftwareID) & aVar.Syntax & "Qtunnel_" & NameNonLetterDigitReplace(aTunnel.TunnelName)
            End If

            ' Tunnels and wells pass True to Get_FluxVariableDescription, where flux sections,
            ' boundaries and surfaces pass False.
            strLegend = strVar & " - " & strProcess & Get_FluxVariableDescription(aVar, True) & " for tunnel '" & aTunnel.TunnelName & "'"
            If aPlot.OnLayer <> -1 Then
                strLegend = strLegend & " for layer " & aPlot.OnLayer
            End If
            If aPlot.RegionID <> -1 Then
                strLegend = strLegend & " for region " & objSYMENIAModel.svFEModelDataSource.GetRegionName(aPlot.RegionID)
            End If
        ElseIf aPlot.PlotType = PLOT_TYPES.Well Then
            ' Follows the tunnel pattern, using "Qwell_" and the well pump name.
            Dim aWell As OneWellPump = objSYMENIAModel.svFEModelDataSource.Get_OneWell(aPlot.DataSetIndex)

            If aPlot.PlotSoftwareID = SYMENIA_SOFTWARE.CHEMFLUX Then
                strVar = Get_ProcessString(aPlot.PlotSoftwareID, 3) & aVar.Syntax & "Qwell_" & NameNonLetterDigitReplace(aWell.WellPumpName)
            Else
                strVar = Get_ProcessString(aPlot.PlotSoftwareID) & aVar.Syntax & "Qwell_" & NameNonLetterDigitReplace(aWell.WellPumpName)
            End If

            strLegend = strVar & " - " & strProcess & Get_FluxVariableDescription(aVar, True) & " for well '" & aWell.WellPumpName & "'"
            If aPlot.OnLayer <> -1 Then
                strLegend = strLegend & " for layer " & aPlot.OnLayer
            End If
            If aPlot.RegionID <> -1 Then
                strLegend = strLegend & " for region " & objSYMENIAModel.svFEModelDataSource.GetRegionName(aPlot.RegionID)
            End If
        End If

        ' Units go at the end of every legend, after the layer and region parts; an empty strUnits
        ' leaves " ()".
        strLegend = strLegend & " (" & strUnits & ")"

        '2009-04-21
        If aPlot.MultiplicationFactor <> 1.0 Then
            ' The invariant culture keeps the decimal point a period whatever the user's locale.
            ' Example: factor 0.5 and variable V give "(0.5)*(V)". Only the returned expression is
            ' scaled, not the legend.
            strVar = "(" & aPlot.MultiplicationFactor.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")*(" & strVar & ")"
        End If

        Return strVar

    End Function

    ''' <summary>
    ''' Builds the layer and region suffix of a flux section variable name. Example: layer 2 with no
    ''' region gives "_L2". Layer 2 with region R, in a system type other than THREE_DIMMENSION,
    ''' ONE_DIMENSION_H or NULL, gives "_L2_" followed by R after NameNonLetterDigitReplace.
    ''' </summary>
    Public Shared Function RestrictRegionLayerVarSyntax(ByVal objSYMENIAModel As LanroRenModel, ByVal aPlot As PLOT_SETTINGS) As String
        Dim strVar As String = ""

        If aPlot.OnLayer <> -1 Then
            strVar = strVar & "_L" & aPlot.OnLayer
        End If
        ' ONE_DIMENSION_H and NULL systems never get a region suffix; in THREE_DIMMENSION a region
        ' is added only together with a layer.
        If aPlot.RegionID <> -1 AndAlso objSYMENIAModel.svFEModelDataSource.SystemType <> SYSTEM_TYPE.ONE_DIMENSION_H AndAlso objSYMENIAModel.svFEModelDataSource.SystemType <> SYSTEM_TYPE.NULL Then
            If objSYMENIAModel.svFEModelDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION Then
                If aPlot.OnLayer <> -1 Then
                    strVar = strVar & "_" & NameNonLetterDigitReplace(objSYMENIAModel.svFEModelDataSource.GetRegionName(aPlot.RegionID))
                End If
            Else
                strVar = strVar & "_" & NameNonLetterDigitReplace(objSYMENIAModel.svFEModelDataSource.GetRegionName(aPlot.RegionID))
            End If
        End If

        Return strVar

    End Function

    ''' <summary>
    ''' Builds the tail of an argument list. Each part starts with a comma and is quoted, and the
    ''' closing parenthesis is always added, so the caller must already have written the opening
    ''' part. Example: layer 3 and no region give ,"Layer 3"); with neither set, only ")" is
    ''' returned.
    ''' </summary>
    Public Shared Function RestrictRegionLayerSyntax(ByVal objSYMENIAModel As LanroRenModel, ByVal aPlot As PLOT_SETTINGS) As String
        Dim strVar As String = ""

        If aPlot.OnLayer <> -1 Then
            strVar = strVar & ",""Layer " & aPlot.OnLayer & """"
        End If
        ' Unlike RestrictRegionLayerVarSyntax, the region is added for every system type except
        ' THREE_DIMMENSION, including ONE_DIMENSION_H and NULL. The name is quoted as it is, not
        ' passed through NameNonLetterDigitReplace.
        If aPlot.RegionID <> -1 Then
            If objSYMENIAModel.svFEModelDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION Then
                If aPlot.OnLayer <> -1 Then
                    strVar = strVar & ",""" & objSYMENIAModel.svFEModelDataSource.GetRegionName(aPlot.RegionID) & """"
                End If
            Else
                strVar = strVar & ",""" & objSYMENIAModel.svFEModelDataSource.GetRegionName(aPlot.RegionID) & """"
            End If
        End If
        strVar = strVar & ")"

        Return strVar

    End Function

    ''' <summary>
    ''' Gives the display text for a plot type; any value not listed yields "". Some labels differ
    ''' from the enum names: for example, Evaporation shows as "Climate" and Balance as "Water
    ''' Balance".
    ''' </summary>
    Public Shared Function Get_PlotTypeDescription(PlotType As GeneralDEF.PLOT_TYPES) As String

        Select Case PlotType
            Case GeneralDEF.PLOT_TYPES.NONE : Return "None"
            Case GeneralDEF.PLOT_TYPES.Output_File : Return "Output File"
            Case GeneralDEF.PLOT_TYPES.Plot : Return "Plot"
            Case GeneralDEF.PLOT_TYPES.AtPoint : Return "Point"
            Case GeneralDEF.PLOT_TYPES.AtGroundSurface : Return "Ground Surface"
            Case GeneralDEF.PLOT_TYPES.AtBoundary : Return "Boundary"
            Case GeneralDEF.PLOT_TYPES.MinMax : Return "Min/Max"
            Case GeneralDEF.PLOT_TYPES.Piezometer : Return "Piezometer"
            Case GeneralDEF.PLOT_TYPES.Flux_Section : Return "Flux Section"
            Case GeneralDEF.PLOT_TYPES.Flux_Surface : Return "Surface Flux"
            Case GeneralDEF.PLOT_TYPES.Boundary_Flux : Return "Boundary Flux"
            Case GeneralDEF.PLOT_TYPES.Volume_Area : Return "Volume/Area"
            Case GeneralDEF.PLOT_TYPES.Balance : Return "Water Balance"
            Case GeneralDEF.PLOT_TYPES.NaturalBC_Data : Return "Flux Boundary Data"
            Case GeneralDEF.PLOT_TYPES.Evaporation : Return "Climate"
            Case GeneralDEF.PLOT_TYPES.Global_Evaporation : Return "Global Climate"
            Case GeneralDEF.PLOT_TYPES.Problem_Properties : Return "Model Properties"
            Case GeneralDEF.PLOT_TYPES.VariableLegend : Return "Plot Variable Legend"
            Case GeneralDEF.PLOT_TYPES.ValueBC_Data : Return "Boundary Data"
            Case GeneralDEF.PLOT_TYPES.Review_Boundary : Return "Review Boundary"
            Case GeneralDEF.PLOT_TYPES.Tunnel : Return "Tunnel"
            Case GeneralDEF.PLOT_TYPES.Well : Return "Well"
            Case PLOT_TYPES.Energy : Return "Energy"
            Case PLOT_TYPES.SRFVSMTD : Return "FOS vs. Trial"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Gives the display text for a min/max option; values not listed yield "".
    ''' </summary>
    Public Shared Function Get_MinMaxOptionDescription(MinMaxOption As GeneralDEF.MINMAX_OPTIONS) As String

        Select Case MinMaxOption
            Case GeneralDEF.MINMAX_OPTIONS.MAXIMUM : Return "Maximum"
            Case GeneralDEF.MINMAX_OPTIONS.MINIMUM : Return "Minimum"
            Case GeneralDEF.MINMAX_OPTIONS.MAXIMUM_LOCATION : Return "Maximum Location"
            Case GeneralDEF.MINMAX_OPTIONS.MINIMUM_LOCATION : Return "Minimum Location"
            Case GeneralDEF.MINMAX_OPTIONS.MAXIMUM_TIME : Return "Maximum Over Time"
            Case GeneralDEF.MINMAX_OPTIONS.MINIMUM_TIME : Return "Minimum Over Time"
            Case GeneralDEF.MINMAX_OPTIONS.MAXIMUM_WHEN : Return "Time of Maximum"
            Case GeneralDEF.MINMAX_OPTIONS.MINIMUM_WHEN : Return "Time of Minimum"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns the unit type key of a plot's variable, which GetUnits_ForPlot_ByType turns into
    ''' units. The branches are tested in order, so a tunnel or well plot with an ELEVATION index
    ''' takes the variable unit type from the first branch and never reaches the flux branch. A Plot
    ''' with any other index, or any plot type not named here, yields "".
    ''' </summary>
    Public Shared Function Get_VarUnitType(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                           ByVal FluxSectionVariableList As ArrayList,
                                           ByVal aPlot As GeneralDEF.PLOT_SETTINGS) As String

        If aPlot.PlotType = PLOT_TYPES.AtPoint _
        Or aPlot.PlotType = PLOT_TYPES.AtGroundSurface _
        Or aPlot.PlotType = PLOT_TYPES.Volume_Area _
        Or (aPlot.PlotType = PLOT_TYPES.Plot _
            AndAlso aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.ELEVATION) _
        Or aPlot.PlotType = PLOT_TYPES.Piezometer _
        Or (aPlot.PlotType = PLOT_TYPES.Tunnel _
            AndAlso aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.ELEVATION) _
        Or (aPlot.PlotType = PLOT_TYPES.Well _
            AndAlso aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.ELEVATION) Then
            Return Variables.GetVariableUnitType(softwareID, aPlot.Variable)
        ElseIf aPlot.PlotType = PLOT_TYPES.Evaporation _
            Or aPlot.PlotType = PLOT_TYPES.Global_Evaporation Then
            Return ClimateBC.Climate.GetEBCVar(aPlot.Variable).UnitType
        ElseIf aPlot.PlotType = PLOT_TYPES.Flux_Section _
            Or aPlot.PlotType = PLOT_TYPES.Flux_Surface _
            Or aPlot.PlotType = PLOT_TYPES.Boundary_Flux _
            Or aPlot.PlotType = PLOT_TYPES.Tunnel _
            Or aPlot.PlotType = PLOT_TYPES.Well Then
            ' A REPORT index returns "none" without reading aPlot.Variable.
            If aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.REPORT Then
                Return "none"
            Else
                ' For flux section variables, Variable is converted with CInt before the list
                ' lookup; for well variables, it is passed unchanged.
                If aPlot.IsWellVar = False Then
                    Return GetOneFluxSectionVariable(FluxSectionVariableList, CInt(aPlot.Variable)).UnitType
                Else
                    Return WellVariables.GetWellVariable(aPlot.Variable).UnitType
                End If
            End If
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Chooses how to find the units of a plot. History flux plots go through Get_VarUnitType,
    ''' climate plots ask ClimateBC, and FOS vs. trial plots get "". Everything else, including flux
    ''' plots that are not HISTORY, uses the unit type of the plot's variable. For history plots the
    ''' unit type is found with GlobalSettings.SoftwareID, while GetUnits receives the plot's own
    ''' PlotSoftwareID.
    ''' </summary>
    Public Shared Function GetUnits_ForPlot_ByType(ByVal svDatasource As SYMENIAFrontEndModelSource, ByVal aPlot As GeneralDEF.PLOT_SETTINGS) As String
        If (aPlot.PlotType = PLOT_TYPES.Flux_Section AndAlso aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY) _
                OrElse (aPlot.PlotType = PLOT_TYPES.Boundary_Flux AndAlso aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY) _
                OrElse (aPlot.PlotType = PLOT_TYPES.Tunnel AndAlso aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY) _
                OrElse (aPlot.PlotType = PLOT_TYPES.Well AndAlso aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY) Then
            Return GeneralDEF.UNITS.GetUnits(aPlot.PlotSoftwareID, svDatasource.GlobalModelSettings.UnitType,
                                         svDatasource.GlobalModelSettings.UnitS.time,
                                         Get_VarUnitType(GlobalSettings.SoftwareID, svDatasource.OutputSettings.FluxSectionVariableList, aPlot), "")
        ElseIf aPlot.PlotType = PLOT_TYPES.Flux_Surface AndAlso aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.HISTORY Then
            Return GeneralDEF.UNITS.GetUnits(aPlot.PlotSoftwareID, svDatasource.GlobalModelSettings.UnitType,
                                         svDatasource.GlobalModelSettings.UnitS.time,
                                         Get_VarUnitType(GlobalSettings.SoftwareID, svDatasource.OutputSettings.FluxSectionVariableList, aPlot), "")
        ElseIf aPlot.PlotType = PLOT_TYPES.Evaporation OrElse aPlot.PlotType = PLOT_TYPES.Global_Evaporation Then
            Return GeneralDEF.UNITS.GetUnits(aPlot.PlotSoftwareID, svDatasource.GlobalModelSettings.UnitType,
                                         svDatasource.GlobalModelSettings.UnitS.time,
                                                 ClimateBC.Climate.GetEBCVariableUnitType(aPlot.Variable), "")
        ElseIf aPlot.PlotType = PLOT_TYPES.SRFVSMTD Then
            Return ""
        Else
            Return GeneralDEF.UNITS.GetUnits(aPlot.PlotSoftwareID, svDatasource.GlobalModelSettings.UnitType,
                                         svDatasource.GlobalModelSettings.UnitS.time,
                                         Variables.GetVariableUnitType(aPlot.PlotSoftwareID, aPlot.Variable), "")
        End If
    End Function


#End Region


#Region "    AcuMesh DAT File Outputs"

    ''' <summary>
    ''' Create default model properties plot settings.
    ''' </summary>
    ''' <param name="svDatasource"></param>
    Public Shared Sub AddModelPlot(ByRef svDatasource As SYMENIAFrontEndModelSource)

        ' Only FlexPDE gets this record; with any other solver the data source is left unchanged,
        ' even when OutputSettings is missing.
        If svDatasource.CurrentSolver <> SOLVER.FlexPDE Then Exit Sub

        ' OutputSettings and its list are created on demand, so this can run on a new data source.
        If svDatasource.OutputSettings Is Nothing Then
            svDatasource.OutputSettings = New SYMENIAOutputSettings()
        End If
        If svDatasource.OutputSettings.PlotSettingList Is Nothing Then
            svDatasource.OutputSettings.PlotSettingList = New ArrayList()
        End If

        Dim aPlot As PLOT_SETTINGS = New PLOT_SETTINGS()
        aPlot.PlotIndex = svDatasource.GetUniqueIndexID()
        aPlot.PlotSoftwareID = SYMENIA_SOFTWARE.NULL
        aPlot.PlotType = PLOT_TYPES.Problem_Properties
        aPlot.TypeIndex = PLOT_INDEX.REPORT

        ' A transient model only displays the properties plot, while a steady one also saves it.
        If svDatasource.TransientProblem = True Then
            aPlot.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY
        Else
            aPlot.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY_AND_SAVE
        End If
        aPlot.IncludeFile = False

        aPlot.Title = svDatasource.OutputSettings.Get_NewPlotTitle("Model Properties")
        aPlot.Variable = "Model Properties"
        aPlot.TimeOption = GeneralDEF.TIME_OPTIONS.MODEL_START
        aPlot.IsDefault = True
        ' No existing Problem_Properties record is looked for, so each call appends another one.
        svDatasource.OutputSettings.PlotSettingList.Add(aPlot)

    End Sub

    ''' <summary>
    ''' Create default plot variable legend settings.
    ''' </summary>
    ''' <param name="svDatasource"></param>
    Public Shared Sub AddVarLegendPlot(ByRef svDatasource As SYMENIAFrontEndModelSource)

        ' Uses the same solver guard, on-demand creation and display/save choice as AddModelPlot,
        ' but for the variable legend record.
        If svDatasource.CurrentSolver <> SOLVER.FlexPDE Then Exit Sub

        If svDatasource.OutputSettings Is Nothing Then
            svDatasource.OutputSettings = New SYMENIAOutputSettings()
        End If
        If svDatasource.OutputSettings.PlotSettingList Is Nothing Then
            svDatasource.OutputSettings.PlotSettingList = New ArrayList()
        End If


        Dim aPlot As PLOT_SETTINGS = New PLOT_SETTINGS()
        aPlot.PlotIndex = svDatasource.GetUniqueIndexID()
        aPlot.PlotSoftwareID = SYMENIA_SOFTWARE.NULL
        aPlot.PlotType = PLOT_TYPES.VariableLegend
        aPlot.TypeIndex = PLOT_INDEX.REPORT

        If svDatasource.TransientProblem = True Then
            aPlot.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY
        Else
            aPlot.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY_AND_SAVE
        End If
        aPlot.IncludeFile = False

        aPlot.Title = svDatasource.OutputSettings.Get_NewPlotTitle("Plot Variable Legend")
        aPlot.Variable = "Plot Variable Legend"
        aPlot.TimeOption = GeneralDEF.TIME_OPTIONS.MODEL_START
        aPlot.IsDefault = True
        ' As with AddModelPlot, calling this again appends another legend record.
        svDatasource.OutputSettings.PlotSettingList.Add(aPlot)

    End Sub

    ''' <summary>
    ''' Get FOS vs. Trial definition
    ''' </summary>
    ''' <param name="svDataSource"></param>
    ''' <returns></returns>
    Public Shared Function Get_SRFVSMTDRecord(ByRef svDataSource As SYMENIAFrontEndModelSource) As GeneralDEF.PLOT_SETTINGS
        ' Returns the FOS vs. trial record, creating one if none exists. OutputSettings and its
        ' PlotSettingList must already exist, because neither is created here.
        Dim i As Integer
        Dim aPlot As GeneralDEF.PLOT_SETTINGS = Nothing

        'Check if FOS vs. trial record exists
        For i = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
            aPlot = svDataSource.OutputSettings.PlotSettingList.Item(i)
            ' Records are matched by TypeIndex alone, and the first match is returned.
            If aPlot.TypeIndex = PLOT_INDEX.SRFVSMTD Then 'FOS vs. trial record exists
                Return aPlot
            End If
        Next
        'If it doesn't exist
        Add_SRFVSMTDRecord(svDataSource)
        ' Add_SRFVSMTDRecord appends to the end of the list, so the last item is the record it has
        ' just created.
        Return svDataSource.OutputSettings.PlotSettingList.Item(svDataSource.OutputSettings.PlotSettingList.Count - 1)

    End Function

    ''' <summary>
    ''' Create a default FOS vs. Trial output record
    ''' </summary>
    ''' <param name="svDataSource"></param>
    Public Shared Function Add_SRFVSMTDRecord(ByRef svDataSource As SYMENIAFrontEndModelSource) As Boolean

        ' Builds a FOS vs. trial record with WriteOutputFile set and a translated title. Any
        ' exception is shown in a message box and returns False instead of propagating.
        Try

            Dim aPlot As PLOT_SETTINGS = New PLOT_SETTINGS
            aPlot.PlotIndex = svDataSource.GetUniqueIndexID()
            aPlot.PlotSoftwareID = SYMENIA_SOFTWARE.NULL
            aPlot.PlotType = PLOT_TYPES.SRFVSMTD
            aPlot.TypeIndex = PLOT_INDEX.SRFVSMTD
            aPlot.WriteOutputFile = True
            aPlot.Title = Language.Translate("TR_FOSymeniaTrial")
            aPlot.IsDefault = True
            svDataSource.OutputSettings.PlotSettingList.Add(aPlot)

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.ToString, Language.Translate("TR_FOSymeniaTrial"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Get accumesh record
    ''' </summary>
    ''' <returns></returns>
    Public Function Get_AcuMeshRecord() As GeneralDEF.PLOT_SETTINGS

        ' Returns Nothing when the list is missing or has no match. A record must have both
        ' TypeIndex ACUMESH_FILE and PlotType Output_File, and the first such record is returned.
        If PlotSettingList Is Nothing Then Return Nothing

        For Each aPlot As GeneralDEF.PLOT_SETTINGS In PlotSettingList
            If (aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.ACUMESH_FILE AndAlso aPlot.PlotType = PLOT_TYPES.Output_File) Then
                Return aPlot
            End If
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Is there any accumesh output file defined?
    ''' </summary>
    ''' <param name="svDataSource"></param>
    ''' <param name="strFileName"></param>
    ''' <returns></returns>
    Public Shared Function Check_AcuMeshDAT(ByVal svDataSource As SYMENIAFrontEndModelSource, Optional ByRef strFileName As String = "") As Boolean

        ' strFileName is set only when an AcuMesh record exists, has WriteOutputFile set, and has
        ' a title that is not empty after FileNameChrReplace; it then becomes that title plus
        ' ".dat". OutputSettings must not be Nothing here.
        Dim aPlot As GeneralDEF.PLOT_SETTINGS = svDataSource.OutputSettings.Get_AcuMeshRecord()
        If IsNothing(aPlot) = False AndAlso aPlot.WriteOutputFile = True Then 'Found it
            Dim strtitle As String = FileNameChrReplace(aPlot.Title)
            If strtitle <> "" Then
                strFileName = strtitle & ".dat"
            End If
        End If

        ' The result depends only on strFileName, so a non-empty name passed in gives True even
        ' when no AcuMesh record qualifies.
        If strFileName = "" Then Return False

        Return True

    End Function


    ''' <summary>
    ''' Generate output plot title.
    ''' </summary>
    ''' <param name="ModelProcessDetailsList"></param>
    ''' <returns></returns>
    Public Shared Function GenerateOutputPlotTitle(ModelProcessDetailsList As ArrayList) As String
        ' Example: a list holding two processes whose names are A and B gives "ABResults", since
        ' names are joined in list order with no separator. Nothing or an empty list gives
        ' "ACUMESHInput".
        Dim strTitle As String = String.Empty

        If ModelProcessDetailsList IsNot Nothing Then
            ' Each entry must convert to a SYMENIA_SOFTWARE value, since the For Each casts it to
            ' that type.
            For Each aProcessID As GlobalSettings.SYMENIA_SOFTWARE In ModelProcessDetailsList
                strTitle = strTitle & GetSoftwareName(aProcessID)
            Next
        End If

        If strTitle <> String.Empty Then   ' if this has been entered then solver has been run
            strTitle = strTitle & "Results"
        Else
            strTitle = "ACUMESHInput"
        End If

        Return strTitle

    End Function

    ''' <summary>
    ''' Get AcuMesh plot title.
    ''' </summary>
    ''' <param name="svDataSource"></param>
    ''' <returns></returns>
    Public Shared Function GetAcumeshDATPlotTitle(ByVal svDataSource As SYMENIAFrontEndModelSource) As String
        Dim strTitle As String = ""

        ' Returns "" instead of throwing when any link in this chain is missing.
        If svDataSource Is Nothing OrElse svDataSource.OutputSettings Is Nothing OrElse svDataSource.OutputSettings.PlotSettingList Is Nothing Then
            Return strTitle
        End If

        For Each aPlot As GeneralDEF.PLOT_SETTINGS In svDataSource.OutputSettings.PlotSettingList
            If aPlot Is Nothing Then Continue For
            ' The loop does not stop at a match, so with several AcuMesh records this returns the
            ' title of the last one, whereas Get_AcuMeshRecord returns the first.
            If aPlot.PlotType = PLOT_TYPES.Output_File AndAlso aPlot.TypeIndex = PLOT_INDEX.ACUMESH_FILE Then
                strTitle = aPlot.Title
            End If
        Next

        Return strTitle
    End Function

    ''' <summary>
    ''' Add an AcuMesh dat output file.
    ''' </summary>
    ''' <param name="svDataSource"></param>
    ''' <returns></returns>
    Public Shared Function Add_AcuMeshDAT(ByRef svDataSource As SYMENIAFrontEndModelSource) As Boolean
        Dim strTitle As String = String.Empty
        Dim aPlot As GeneralDEF.PLOT_SETTINGS

        ' Appends a new AcuMesh output record with default settings without looking for an
        ' existing one. Any exception is shown in a message box and returns False.
        Try

            strTitle = GenerateOutputPlotTitle(svDataSource.ModelProcessDetailsList)

            aPlot = New PLOT_SETTINGS
            aPlot.PlotIndex = svDataSource.GetUniqueIndexID()
            aPlot.PlotSoftwareID = SYMENIA_SOFTWARE.NULL
            aPlot.PlotType = PLOT_TYPES.Output_File
            aPlot.TypeIndex = PLOT_INDEX.ACUMESH_FILE

            aPlot.WriteOutputFile = True
            ' The name is derived from the process-based base title. svDataSource.OutputSettings
            ' must already exist, because it is used here before the list check below.
            aPlot.Title = svDataSource.OutputSettings.Get_NewOutputFileName(strTitle)

            ' set default variables
            Set_DefaultAcuMeshVars(svDataSource, aPlot)

            ' set default times
            Default_OutPutFileTimes(svDataSource, aPlot)

            aPlot.IsDefault = True

            ' A missing or empty list is replaced by a new one just before the add, so in that
            ' case the new record becomes the list's only item.
            If svDataSource.OutputSettings.PlotSettingList Is Nothing OrElse svDataSource.OutputSettings.PlotSettingList.Count = 0 Then
                svDataSource.OutputSettings.PlotSettingList = New ArrayList
            End If

            svDataSource.OutputSettings.PlotSettingList.Add(aPlot)

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.ToString, Language.Translate("AddAcuMeshDAT"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Default times of an output file: from model start to end in tenths of the span for a
    ''' transient model (the end time when the span is not positive), the model end for a steady one.
    ''' </summary>
    Public Shared Sub Default_OutPutFileTimes(ByVal svDataSource As SYMENIAFrontEndModelSource, ByRef aPlot As PLOT_SETTINGS)
        ' A transient model gets a start, an end and a step. A steady model only gets the
        ' MODEL_END option, and StartTime, EndTime and TimeIncrement keep whatever values they
        ' had.
        If svDataSource.TransientProblem Then
            aPlot.TimeOption = TIME_OPTIONS.MODEL_STARTANDEND_TIMES
            aPlot.StartTime = svDataSource.GlobalModelSettings.ModelSettings.StartTime
            aPlot.EndTime = svDataSource.GlobalModelSettings.ModelSettings.EndTime
            ' Example: start 0 and end 25 give a step of 2.5. Start 0 and end 0.00001 round to 0,
            ' so the step falls back to the end time, 0.00001; an end before the start gives a
            ' negative step and falls back the same way.
            aPlot.TimeIncrement = Math.Round((aPlot.EndTime - aPlot.StartTime) / 10, 4)
            If aPlot.TimeIncrement <= 0 Then aPlot.TimeIncrement = aPlot.EndTime
        Else
            aPlot.TimeOption = TIME_OPTIONS.MODEL_END
        End If
    End Sub

    ''' <summary>
    ''' Restores an existing AcuMesh record to the defaults Add_AcuMeshDAT gives a new one, keeping
    ''' its PlotIndex, PlotType and TypeIndex. Any exception is shown in a message box and returns
    ''' False.
    ''' </summary>
    Public Shared Function Reset_AcuMeshDAT(ByVal svDataSource As SYMENIAFrontEndModelSource, ByRef aPlot As PLOT_SETTINGS) As Boolean
        Dim strTitle As String = String.Empty

        Try

            strTitle = GenerateOutputPlotTitle(svDataSource.ModelProcessDetailsList)

            aPlot.WriteOutputFile = True
            ' The title is cleared before a new one is requested, so the record has no old title
            ' while Get_NewOutputFileName runs.
            aPlot.Title = ""
            aPlot.Title = svDataSource.OutputSettings.Get_NewOutputFileName(strTitle)

            ' set default variables
            Set_DefaultAcuMeshVars(svDataSource, aPlot)

            ' set default times
            Default_OutPutFileTimes(svDataSource, aPlot)

            aPlot.IsDefault = True

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.ToString, Language.Translate("AddAcuMeshDAT"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

#End Region

End Class
End Namespace
