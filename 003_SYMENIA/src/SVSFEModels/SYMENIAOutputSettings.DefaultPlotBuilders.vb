' Builds the default plot settings stored in a model's output settings: water-volume reports,
' transpiration contours and elevation profiles, single-point history plots and climate plots. The
' point, field and area-volume builders first test the plot type and variable with IsDefaultValid
' against the system dimension and the variables offered for graph reports. Unless told to skip
' validation, they also skip any plot that CheckDefaultPlot reports. They then fill a new
' PLOT_SETTINGS with a unique index, title, group and update method and append it to
' PlotSettingList of the model's OutputSettings. A skipped plot counts as success; callers stop at
' the first builder that returns False, and plots already appended stay in the list.
' AutoAdd_AllSoftware_DefaultPlots runs the per-software default creation for each software listed
' in the model's process details.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSFEModels.BC
Imports SYMENIA.SVSFEModels.ClimateBC

Namespace SVSFEModels

    Partial Public Class SYMENIAOutputSettings

#Region "Optional Plot Settings"
        ''' <summary>
        ''' XmlSerializer writes the list under these element names, and ArrayList carries no
        ''' element type, so only PLOT_SETTINGS items can be written. Renaming either tag changes
        ''' the saved XML layout.
        ''' </summary>
        ' <XmlArray("Plot_Setting_List")> <XmlArrayItem("Plot_Settings", GetType(GeneralDEF.PLOT_SETTINGS))>
        ' Public PlotSettingList As ArrayList
#End Region

#Region "Add Default Plots Methods"

        ''' <summary>
        ''' Adds water-volume report plots under the SVFLUX software ID. Global plots are added when
        ''' arrTrueEntries holds "Water Volumes - Global"; per-region plots are added when it holds
        ''' "Water Volumes - By Region" and the model has more than one region. The initial (Vw0)
        ''' and difference (Vwdiff) plots exist only for transient problems, so steady problems get
        ''' only the "Volume Water" plot. A region or layer argument of -1 selects the whole model.
        ''' </summary>
        Private Shared Function AddVolumesDefaultsSVFLUX(ByVal objSYMENIAModel As Model.LanroRenModel, ByVal arrTrueEntries As ArrayList) As Boolean
            Dim blnErr As Boolean = False

            ' ArrayList.Contains compares the exact entry text, so spacing and case must match
            ' what the caller put in the list.
            If arrTrueEntries.Contains("Water Volumes - Global") Then
                'default initial, global auto volume  
                If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                    ' Exit Function leaves the implicit return value at its default, False, so a
                    ' failed add ends the method with failure and skips every later volume plot;
                    ' plots appended before it remain.
                    If Not AddDefaultAreaVolume(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objSYMENIAModel, GeneralDEF.PLOT_INDEX.REPORT, "Initial Vw", "Vw0", -1, -1, "Water Volumes", True) Then
                        blnErr = True
                        Exit Function
                    End If
                End If
                '
                'default global auto volume  
                If Not AddDefaultAreaVolume(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objSYMENIAModel, GeneralDEF.PLOT_INDEX.REPORT, "Vw", "Volume Water", -1, -1, "Water Volumes", False) Then
                    blnErr = True
                    Exit Function
                End If

                'default global difference auto volume in time  
                If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                    If Not AddDefaultAreaVolume(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objSYMENIAModel, GeneralDEF.PLOT_INDEX.REPORT, "Vwdiff", "Vwdiff", -1, -1, "Water Volumes", False) Then
                        blnErr = True
                        Exit Function
                    End If
                End If
            End If

            ' With a single region only the global set is built; per-region volumes need at least
            ' two regions.
            If objSYMENIAModel.svFEModelDataSource.RegionInfoList.Count > 1 Then
                ' In 3D each region is split further by layer. A plot set is built for each layer
                ' whose soil index is not -1 and which Check_SurfaceAndRegionLimited does not
                ' exclude. Other system types get one set per region.
                If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    For intR = 0 To objSYMENIAModel.svFEModelDataSource.RegionInfoList.Count - 1
                        Dim objOneRegion As OneRegion = objSYMENIAModel.svFEModelDataSource.RegionInfoList(intR)
                        ' Regions with no polygons are skipped, and in 3D a region with no layer
                        ' soil index list is also skipped.
                        If objOneRegion.PolygonList.Count > 0 And Not IsNothing(objOneRegion.RegionLayerSoilIndex) Then
                            For intL = 0 To objOneRegion.RegionLayerSoilIndex.Count - 1
                                If objOneRegion.RegionLayerSoilIndex(intL) <> -1 AndAlso Not Check_SurfaceAndRegionLimited(objSYMENIAModel.svFEModelDataSource, intL, intR, False) Then
                                    If arrTrueEntries.Contains("Water Volumes - By Region") Then
                                        'default initial, regional, layer by layer, auto volume
                                        If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                                            ' Region and layer are passed 1-based (intR + 1, intL
                                            ' + 1). Because + binds tighter than &, a region named
                                            ' "Clay" at intR = 0 with intL = 1 gets the title
                                            ' "Initial Vw Clay L2", region ID 1 and layer 2,
                                            ' grouped under "Clay Water Volumes".
                                            If Not AddDefaultAreaVolume(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objSYMENIAModel, GeneralDEF.PLOT_INDEX.REPORT, "Initial Vw " & objOneRegion.RegionName & " L" & intL + 1, "Vw0", intR + 1, intL + 1, objOneRegion.RegionName & " Water Volumes", True) Then
                                                blnErr = True
                                                Exit Function
                                            End If
                                        End If

                                        'default regional, layer by layer, auto volume
                                        If Not AddDefaultAreaVolume(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objSYMENIAModel, GeneralDEF.PLOT_INDEX.REPORT, "Vw " & objOneRegion.RegionName & " L" & intL + 1, "Volume Water", intR + 1, intL + 1, objOneRegion.RegionName & " Water Volumes", False) Then
                                            blnErr = True
                                            Exit Function
                                        End If

                                        'default regional, layer by layer, difference auto volume in time
                                        If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                                            If Not AddDefaultAreaVolume(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objSYMENIAModel, GeneralDEF.PLOT_INDEX.REPORT, "Vwdiff " & objOneRegion.RegionName & " L" & intL + 1, "Vwdiff", intR + 1, intL + 1, objOneRegion.RegionName & " Water Volumes", False) Then
                                                blnErr = True
                                                Exit Function
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                Else
                    ' In the non-3D branch the layer is -1, so each volume covers the whole
                    ' region, and the titles carry only the region name, such as "Vw Clay".
                    For intR = 0 To objSYMENIAModel.svFEModelDataSource.RegionInfoList.Count - 1
                        Dim objOneRegion As OneRegion = objSYMENIAModel.svFEModelDataSource.RegionInfoList(intR)
                        If objOneRegion.PolygonList.Count > 0 Then
                            If arrTrueEntries.Contains("Water Volumes - By Region") Then
                                'default initial, regional, auto volume
                                If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                                    If Not AddDefaultAreaVolume(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objSYMENIAModel, GeneralDEF.PLOT_INDEX.REPORT, "Initial Vw " & objOneRegion.RegionName, "Vw0", intR + 1, -1, objOneRegion.RegionName & " Water Volumes", True) Then
                                        blnErr = True
                                        Exit Function
                                    End If
                                End If

                                'default regional, auto volume
                                If Not AddDefaultAreaVolume(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objSYMENIAModel, GeneralDEF.PLOT_INDEX.REPORT, "Vw " & objOneRegion.RegionName, "Volume Water", intR + 1, -1, objOneRegion.RegionName & " Water Volumes", False) Then
                                    blnErr = True
                                    Exit Function
                                End If

                                'default regional, difference auto volume in time
                                If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                                    If Not AddDefaultAreaVolume(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objSYMENIAModel, GeneralDEF.PLOT_INDEX.REPORT, "Vwdiff " & objOneRegion.RegionName, "Vwdiff", intR + 1, -1, objOneRegion.RegionName & " Water Volumes", False) Then
                                        blnErr = True
                                        Exit Function
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            ' Reached only when no add failed, so this returns True.
            Return Not blnErr
        End Function

        ''' <summary>
        ''' A default is valid when its plot type suits the system dimension. If the type is also
        ''' offered in the front-end graph/report selection, strVar must appear among the variables
        ''' GetPlotSelectionVariables lists for this software and model. Types outside that
        ''' selection pass on the dimension check alone.
        ''' </summary>
        Private Shared Function IsDefaultValid(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal objSYMENIAModel As Model.LanroRenModel, ByVal intTypeIndex As GeneralDEF.PLOT_INDEX, ByVal strVar As String) As Boolean
            If Not IsTypeIndexValidForSystem(objSYMENIAModel.svFEModelDataSource.SystemType, intTypeIndex) Then Return False

            If Variables.IsTypeIndexValidForSelectionType(intTypeIndex, Variables.VARIABLE_SELECTION_TYPE.FrontEnd_GraphReport) Then
                Dim xStr As New List(Of String)
                Variables.GetPlotSelectionVariables(softwareID, objSYMENIAModel, intTypeIndex, GeneralDEF.PLOT_TYPES.Plot, Variables.VARIABLE_SELECTION_TYPE.FrontEnd_GraphReport, xStr, Nothing, Nothing)
                ' An empty variable list rejects every variable, so a software that offers nothing
                ' for this plot type gets no default of that type.
                If xStr.Count = 0 OrElse Not xStr.Contains(strVar) Then Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' One-dimensional systems, vertical or horizontal, reject surface, contour and vector
        ''' plots. Every other type passes, and in 2D and 3D every type passes.
        ''' </summary>
        Private Shared Function IsTypeIndexValidForSystem(ByVal systemtype As GeneralDEF.SYSTEM_TYPE, ByVal intTypeIndex As GeneralDEF.PLOT_INDEX) As Boolean
            If systemtype = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V OrElse systemtype = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                If intTypeIndex = GeneralDEF.PLOT_INDEX.SURFACE OrElse intTypeIndex = GeneralDEF.PLOT_INDEX.CONTOUR OrElse intTypeIndex = GeneralDEF.PLOT_INDEX.VECTOR Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Adds a default history plot at one point and always returns True, whether it adds the
        ''' plot or skips it. Unless blnSkipValidation is set, the plot is skipped when the default
        ''' is invalid, when the problem is steady state, or when CheckDefaultPlot reports a
        ''' matching AtPoint HISTORY plot for this title and variable.
        ''' </summary>
        Public Shared Function AddDefaultPointPlot(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                               ByRef objSYMENIAModel As Model.LanroRenModel,
                                               ByVal intTypeIndex As GeneralDEF.PLOT_INDEX,
                                               ByVal strTitle As String,
                                               ByVal strVar As String,
                                               ByVal xCoord As Double,
                                               ByVal yCoord As Double,
                                               ByVal zCoord As Double,
                                               ByVal strGroup As String,
                                               Optional blnSkipValidation As Boolean = False) As Boolean
            If Not blnSkipValidation Then
                If Not IsDefaultValid(softwareID, objSYMENIAModel, intTypeIndex, strVar) Then Return True
                ' The CheckDefaultPlot lookup uses HISTORY as its type index rather than
                ' intTypeIndex, so whatever type the caller passes is checked against history
                ' plots.
                If Not objSYMENIAModel.svFEModelDataSource.TransientProblem OrElse CheckDefaultPlot(softwareID, objSYMENIAModel.svFEModelDataSource, GeneralDEF.PLOT_TYPES.AtPoint, GeneralDEF.PLOT_INDEX.HISTORY, strTitle, strVar) Then Return True
            End If

            Dim objPlotSetting As New GeneralDEF.PLOT_SETTINGS
            ' GetUniqueIndexID gives each new settings object its PlotIndex before it is appended.
            objPlotSetting.PlotIndex = objSYMENIAModel.svFEModelDataSource.GetUniqueIndexID
            objPlotSetting.PlotSoftwareID = softwareID
            objPlotSetting.PlotType = GeneralDEF.PLOT_TYPES.AtPoint
            objPlotSetting.TypeIndex = intTypeIndex
            ' Point plots always use DISPLAY. AddDefaultPlot and AddDefaultAreaVolume switch to
            ' DISPLAY_AND_SAVE for steady problems, but a steady problem reaches this line only
            ' when validation is skipped.
            objPlotSetting.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY
            ' The stored title comes from Get_NewPlotTitle, while CheckDefaultPlot above received
            ' the raw strTitle.
            objPlotSetting.Title = objSYMENIAModel.svFEModelDataSource.OutputSettings.Get_NewPlotTitle(strTitle)
            ' An empty group leaves PlotGroup at the value the new PLOT_SETTINGS was built with.
            If strGroup.Length > 0 Then objPlotSetting.PlotGroup = strGroup
            objPlotSetting.Variable = strVar
            Set_DefaultPlotUpdateMethod(objSYMENIAModel.svFEModelDataSource, objPlotSetting)
            objPlotSetting.IsDefault = True


            Dim coord As New Geometry.SIMPLE_3D_POINT_D

            ' Rounding to three places turns 12.34567 into 12.346; Math.Round's default rule sends
            ' an exact midpoint to the even digit.
            Dim xR As Double = Math.Round(xCoord, 3)
            Dim yR As Double = Math.Round(yCoord, 3)
            Dim zR As Double = Math.Round(zCoord, 3)
            coord.X = xR
            coord.Y = yR
            coord.Z = zR

            ' Covers a new PLOT_SETTINGS that comes without a points list, so the Add or index
            ' assignment below has a list to work on.
            If objPlotSetting.HistoryPointsList Is Nothing Then objPlotSetting.HistoryPointsList = New List(Of Geometry.SIMPLE_3D_POINT_D)

            ' In 1D models the across-model coordinate is pinned to GetCenter1D minus half of
            ' GetWidth1D, whatever the caller passed. Y is pinned for horizontal models and X for
            ' vertical ones; a center of 5 and a width of 2 give 4.
            If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                coord.Y = Math.Round(objSYMENIAModel.svFEModelDataSource.GetCenter1D - (objSYMENIAModel.svFEModelDataSource.GetWidth1D / 2), 3)
            ElseIf objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                coord.X = Math.Round(objSYMENIAModel.svFEModelDataSource.GetCenter1D - (objSYMENIAModel.svFEModelDataSource.GetWidth1D / 2), 3)
            End If

            'you change the first point in the list with x,y,z
            If objPlotSetting.HistoryPointsList.Count = 0 Then
                objPlotSetting.HistoryPointsList.Add(coord)
            Else
                objPlotSetting.HistoryPointsList(0) = coord
            End If

            objSYMENIAModel.svFEModelDataSource.OutputSettings.PlotSettingList.Add(objPlotSetting)
            Return True
        End Function

        ''' <summary>
        ''' Adds a default field plot and returns True when it adds the plot or skips it as invalid
        ''' or already matched by CheckDefaultPlot. It returns False only for a 3D contour or vector
        ''' plot whose placement cannot be worked out. str3DCoor chooses that placement: "surfaceN"
        ''' puts a contour on surface N, and "x" or "y" puts the plot on a plane halfway across the
        ''' model.
        ''' </summary>
        Private Shared Function AddDefaultPlot(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                               ByRef objSYMENIAModel As Model.LanroRenModel,
                                               ByVal intTypeIndex As GeneralDEF.PLOT_INDEX,
                                               ByVal strTitle As String,
                                               ByVal strVar As String,
                                               Optional ByVal str3DCoor As String = "",
                                               Optional ByVal intRegionID As Integer = -1,
                                               Optional ByVal strGroup As String = "",
                                               Optional blnMsg As Boolean = True) As Boolean
            ' A skip counts as success, so callers go on to their next default.
            If Not IsDefaultValid(softwareID, objSYMENIAModel, intTypeIndex, strVar) Then Return True
            If CheckDefaultPlot(softwareID, objSYMENIAModel.svFEModelDataSource, GeneralDEF.PLOT_TYPES.Plot, intTypeIndex, strTitle, strVar) Then Return True

            Dim objPlotSetting As New GeneralDEF.PLOT_SETTINGS
            objPlotSetting.PlotIndex = objSYMENIAModel.svFEModelDataSource.GetUniqueIndexID
            objPlotSetting.PlotSoftwareID = softwareID
            objPlotSetting.PlotType = GeneralDEF.PLOT_TYPES.Plot
            objPlotSetting.TypeIndex = intTypeIndex
            ' Transient results are only displayed, while steady-state plots are displayed and
            ' saved.
            If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                objPlotSetting.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY
            Else
                objPlotSetting.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY_AND_SAVE
            End If

            objPlotSetting.Title = objSYMENIAModel.svFEModelDataSource.OutputSettings.Get_NewPlotTitle(strTitle)
            If strGroup <> "" Then objPlotSetting.PlotGroup = strGroup
            objPlotSetting.Variable = strVar
            Set_DefaultPlotUpdateMethod(objSYMENIAModel.svFEModelDataSource, objPlotSetting)
            objPlotSetting.IsDefault = True

            ' Elevation plots in 1D models always span the entire model.
            If intTypeIndex = GeneralDEF.PLOT_INDEX.ELEVATION Then
                If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V OrElse objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                    objPlotSetting.ElevationPlotRangeOption = GeneralDEF.ELEVATIONPLOT_RANGE_OPTIONS.ENTIREMODEL
                End If
            End If

            If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                If intTypeIndex = GeneralDEF.PLOT_INDEX.CONTOUR OrElse intTypeIndex = GeneralDEF.PLOT_INDEX.VECTOR Then
                    ' Mid(str3DCoor, 8) takes the text after the seven letters of "surface", so
                    ' "surface3" sets OnSurface to 3. CInt throws if that remainder is not a
                    ' number. Vector plots never take this branch, even with a "surface" string.
                    If intTypeIndex = GeneralDEF.PLOT_INDEX.CONTOUR AndAlso str3DCoor.StartsWith("surface") Then
                        objPlotSetting.p3DOption = GeneralDEF.SURFACE_3D_OPTIONS.surface
                        objPlotSetting.OnSurface = CInt(Mid(str3DCoor, 8))
                    Else
                        'set the plane coordinate
                        Dim xMin As Double
                        Dim xMax As Double
                        Dim yMin As Double
                        Dim yMax As Double

                        ' The plane sits halfway across the overall geometry extent: "x" gives
                        ' (xMin + xMax) / 2, so 0 and 10 give 5, and "y" uses the Y extent the
                        ' same way. Any other string, including the empty default, returns False
                        ' and nothing is appended; a failed GetAllGeometryMinMax does the same.
                        If GetAllGeometryMinMax(objSYMENIAModel.svFEModelDataSource, xMin, xMax, yMin, yMax) Then
                            objPlotSetting.p3DOption = GeneralDEF.SURFACE_3D_OPTIONS.plane
                            objPlotSetting.Surface_Coordinate = str3DCoor
                            If str3DCoor = "x" Then
                                objPlotSetting.Surface = (xMax + xMin) / 2
                            ElseIf str3DCoor = "y" Then
                                objPlotSetting.Surface = (yMax + yMin) / 2
                            Else
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    End If
                End If
            End If

            ' The default of -1 selects no particular region.
            objPlotSetting.RegionID = intRegionID

            ' Contour, vector, grid-mesh and surface plots are kept out of the include file; every
            ' other type keeps IncludeFile as constructed.
            If objPlotSetting.TypeIndex = GeneralDEF.PLOT_INDEX.CONTOUR OrElse objPlotSetting.TypeIndex = GeneralDEF.PLOT_INDEX.VECTOR OrElse objPlotSetting.TypeIndex = GeneralDEF.PLOT_INDEX.GRID_MESH OrElse objPlotSetting.TypeIndex = GeneralDEF.PLOT_INDEX.SURFACE Then objPlotSetting.IncludeFile = False

            objSYMENIAModel.svFEModelDataSource.OutputSettings.PlotSettingList.Add(objPlotSetting)
            Return True
        End Function

        ''' <summary>
        ''' Adds a Volume_Area plot for a region and layer, where -1 means all. It follows the same
        ''' validity, duplicate and solver-option rules as AddDefaultPlot, adds optional data
        ''' limits, and always returns True, whether it adds the plot or skips it.
        ''' </summary>
        Private Shared Function AddDefaultAreaVolume(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                               ByRef objSYMENIAModel As Model.LanroRenModel,
                                               ByVal intTypeIndex As GeneralDEF.PLOT_INDEX,
                                               ByVal strTitle As String,
                                               ByVal strVar As String,
                                               ByVal intRegionID As Integer,
                                               ByVal intLayer As Integer,
                                               ByVal strGroup As String,
                                               ByVal blnIniVar As Boolean,
                                               Optional ByVal sngMin As Single = Single.MinValue,
                                               Optional ByVal sngMax As Single = Single.MinValue) As Boolean
            If Not IsDefaultValid(softwareID, objSYMENIAModel, intTypeIndex, strVar) Then Return True
            If CheckDefaultPlot(softwareID, objSYMENIAModel.svFEModelDataSource, GeneralDEF.PLOT_TYPES.Volume_Area, intTypeIndex, strTitle, strVar) Then Return True

            Dim objPlotSetting As New GeneralDEF.PLOT_SETTINGS
            objPlotSetting.PlotIndex = objSYMENIAModel.svFEModelDataSource.GetUniqueIndexID
            objPlotSetting.PlotSoftwareID = softwareID
            objPlotSetting.PlotType = GeneralDEF.PLOT_TYPES.Volume_Area
            objPlotSetting.TypeIndex = intTypeIndex
            If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                objPlotSetting.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY
            Else
                objPlotSetting.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY_AND_SAVE
            End If
            objPlotSetting.Title = objSYMENIAModel.svFEModelDataSource.OutputSettings.Get_NewPlotTitle(strTitle)
            If strGroup <> "" Then objPlotSetting.PlotGroup = strGroup
            objPlotSetting.Variable = strVar
            Set_DefaultPlotUpdateMethod(objSYMENIAModel.svFEModelDataSource, objPlotSetting)
            objPlotSetting.IsDefault = True

            objPlotSetting.RegionID = intRegionID
            objPlotSetting.OnLayer = intLayer

            ' Single.MinValue is the marker for "no limit given" on both bounds, so a limit of
            ' exactly Single.MinValue cannot be set. Passing sngMin = 0, for example, sets
            ' MinDataLimit to 0 and leaves MaxDataLimit as constructed.
            If sngMin <> Single.MinValue Then objPlotSetting.MinDataLimit = sngMin
            If sngMax <> Single.MinValue Then objPlotSetting.MaxDataLimit = sngMax

            objSYMENIAModel.svFEModelDataSource.OutputSettings.PlotSettingList.Add(objPlotSetting)
            Return True

        End Function

        ''' <summary>
        ''' Adds plots of Sroot, PLF and PRU plus two whole-model HISTORY area-volume plots, but
        ''' only when HasSVFlux and Check_ClimateSVFLUXPresent both pass. It returns False when
        ''' either check fails or at the first failed add, and plots added before the failure stay
        ''' in place.
        ''' </summary>
        Public Shared Function AddDefaultTranspiration(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal objSYMENIAModel As Model.LanroRenModel) As Boolean
            If Not objSYMENIAModel.svFEModelDataSource.HasSVFlux() Then Return False
            If Not Check_ClimateSVFLUXPresent(objSYMENIAModel.svFEModelDataSource, False, False, True) Then Return False

            'add default plots for transpiration
            If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Active Root Zone", "Sroot", "", -1, "", False) Then Return False
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Plant Limiting Factor", "PLF", "", -1, "", False) Then Return False
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Potential Root Uptake", "PRU", "", -1, "", False) Then Return False
            ElseIf objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Active Root Zone", "Sroot", "", -1, "", False) Then Return False
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Plant Limiting Factor", "PLF", "", -1, "", False) Then Return False
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Potential Root Uptake", "PRU", "", -1, "", False) Then Return False
            ElseIf objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Active Root Zone", "Sroot", "", -1, "", False) Then Return False
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Plant Limiting Factor", "PLF", "", -1, "", False) Then Return False
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Potential Root Uptake", "PRU", "", -1, "", False) Then Return False
            ElseIf objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' In 3D each variable gets two contour planes: "y" places one at mid-Y, titled XZ,
                ' and "x" places one at mid-X, titled YZ, for six plots in all. If the geometry
                ' extent cannot be found, the first of these adds returns False and the method
                ' stops.
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ Active Root Zone", "Sroot", "y", -1, "", False) Then Return False
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ Active Root Zone", "Sroot", "x", -1, "", False) Then Return False
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ Plant Limiting Factor", "PLF", "y", -1, "", False) Then Return False
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ Plant Limiting Factor", "PLF", "x", -1, "", False) Then Return False
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ Potential Root Uptake", "PRU", "y", -1, "", False) Then Return False
                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ Potential Root Uptake", "PRU", "x", -1, "", False) Then Return False
            End If

            'Add default area volume for this transpiration
            If Not AddDefaultAreaVolume(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.HISTORY, "Transpiration Sink", "Transpiration Sink", -1, -1, "", False) Then Return False
            If Not AddDefaultAreaVolume(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.HISTORY, "Total Transpiration Sink", "Total Transpiration Sink", -1, -1, "", False) Then Return False


            Return True
        End Function
        ''' <summary>
        ''' Calls Climate.Generate_DefaultClimatePlots for each surface and region point whose
        ''' SVFLUX boundary condition is climate related, meaning CBC with Index_CBC not -1. 3D
        ''' models loop over every surface; other systems make a single pass with surface index 0
        ''' and no surface object. The method always returns True.
        ''' </summary>
        Private Shared Function AddDefaultClimate(ByVal objSYMENIAModel As Model.LanroRenModel) As Boolean
            Dim intR As Integer
            Dim intP As Integer
            Dim intV As Integer
            Dim objOneSurface As OneSurface = Nothing
            Dim objOneRegion As OneRegion
            Dim objOneRegionPolygon As OneRegionPolygon
            Dim objOneRegionPoint As OneRegionPoint
            Dim intSCount As Integer

            If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                intSCount = objSYMENIAModel.svFEModelDataSource.SurfaceInfoList.Count
            Else
                intSCount = 1 ' first surface
            End If

            For intS As Integer = 0 To intSCount - 1
                If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    objOneSurface = objSYMENIAModel.svFEModelDataSource.SurfaceInfoList(intS)
                End If

                For intR = 0 To objSYMENIAModel.svFEModelDataSource.RegionInfoList.Count - 1
                    objOneRegion = objSYMENIAModel.svFEModelDataSource.RegionInfoList(intR)
                    If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        ' Surface boundary conditions are checked only in 3D, because
                        ' objOneSurface stays Nothing elsewhere; this block has to stay inside the
                        ' 3D test.
                        If Not Check_SurfaceAndRegionLimited(objSYMENIAModel.svFEModelDataSource, intS, intR, True) Then 'if surface is not internal of region (3d only)
                            'check surface to see if it is climate, then default climate for all the surface
                            For Each objSurfaceBC As GeneralDEF.BC_FLUX_HEAT_CHEM In objSYMENIAModel.svFEModelDataSource.GetSurfaceBC(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objOneSurface.SurfaceID, intR)
                                If objSurfaceBC IsNot Nothing AndAlso objSurfaceBC.Index_CBC <> -1 AndAlso (objSurfaceBC.BCType = BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC OrElse objSurfaceBC.BCType = BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC) Then
                                    ' A qualifying surface's plots are keyed by
                                    ' SurfaceBNIndex(intS, intR).
                                    SYMENIA.SVSFEModels.ClimateBC.Climate.Generate_DefaultClimatePlots(objSYMENIAModel, SurfaceBNIndex(intS, intR))
                                End If
                                Exit For
                            Next
                        End If
                    End If

                    ' Points are checked in every system type; outside 3D, intS is 0.
                    If Not Check_SurfaceAndRegionLimited(objSYMENIAModel.svFEModelDataSource, intS, intR, False) Then 'if surface is not internal of region (3d only) - 2d always
                        For intP = 0 To objOneRegion.PolygonList.Count - 1
                            objOneRegionPolygon = objOneRegion.PolygonList(intP)
                            For intV = 0 To objOneRegionPolygon.nVertex - 1
                                objOneRegionPoint = objOneRegionPolygon.pVertex(intV)
                                ' As with surfaces, only the first boundary condition GetPointBC
                                ' returns for each vertex is inspected. A vertex qualifies when
                                ' its own type is CBC or its Cauchy second-type condition is CBC,
                                ' and its plots are keyed by the vertex Key.
                                For Each objPointBC As GeneralDEF.BC_FLUX_HEAT_CHEM In objSYMENIAModel.svFEModelDataSource.GetPointBC(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objOneRegionPoint.Key, intS)
                                    If objPointBC IsNot Nothing AndAlso objPointBC.Index_CBC <> -1 AndAlso (objPointBC.BCType = BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC OrElse objPointBC.CauchyBC.SecondTypeBCs.BCType = BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC) Then
                                        SYMENIA.SVSFEModels.ClimateBC.Climate.Generate_DefaultClimatePlots(objSYMENIAModel, objOneRegionPoint.Key)
                                    End If
                                    Exit For
                                Next
                            Next
                        Next
                        ' Circles contribute only their point0, which is tested the same way as a
                        ' polygon vertex.
                        For intV = 0 To objOneRegion.CircleList.Count - 1
                            objOneRegionPoint = (CType(objOneRegion.CircleList(intV), OneRegionCircle)).point0
                            For Each objPointBC As GeneralDEF.BC_FLUX_HEAT_CHEM In objSYMENIAModel.svFEModelDataSource.GetPointBC(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objOneRegionPoint.Key, intS)
                                If objPointBC IsNot Nothing AndAlso objPointBC.Index_CBC <> -1 AndAlso (objPointBC.BCType = BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC OrElse objPointBC.CauchyBC.SecondTypeBCs.BCType = BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC) Then
                                    SYMENIA.SVSFEModels.ClimateBC.Climate.Generate_DefaultClimatePlots(objSYMENIAModel, objOneRegionPoint.Key)
                                End If
                                Exit For
                            Next
                        Next
                    End If
                Next
            Next

            Return True
        End Function

        ''' <summary>
        ''' Calls AutoAdd_DefaultPlots once for each software listed in ModelProcessDetailsList, in
        ''' the fixed order SVFLUX, CHEMFLUX, SVHEAT, SVAIRFLOW, SVSOLID. blnPlotsAdded is passed by
        ''' reference through every call, so each call starts from the value the previous one left.
        ''' </summary>
        Public Shared Sub AutoAdd_AllSoftware_DefaultPlots(ByVal objSYMENIAModel As Model.LanroRenModel, Optional ByRef blnPlotsAdded As Boolean = False)
            If objSYMENIAModel.svFEModelDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) Then AutoAdd_DefaultPlots(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objSYMENIAModel, blnPlotsAdded)
            If objSYMENIAModel.svFEModelDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX) Then AutoAdd_DefaultPlots(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, objSYMENIAModel, blnPlotsAdded)
            If objSYMENIAModel.svFEModelDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT) Then AutoAdd_DefaultPlots(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, objSYMENIAModel, blnPlotsAdded)
            If objSYMENIAModel.svFEModelDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW) Then AutoAdd_DefaultPlots(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, objSYMENIAModel, blnPlotsAdded)
            If objSYMENIAModel.svFEModelDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID) Then AutoAdd_DefaultPlots(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, objSYMENIAModel, blnPlotsAdded)
        End Sub

#End Region
    End Class
End Namespace
