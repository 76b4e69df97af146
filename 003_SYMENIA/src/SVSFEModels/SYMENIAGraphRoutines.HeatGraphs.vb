' Builds temperature-based graphs of a soil's heat properties (thermal conductivity, unfrozen
' saturation and its slope, unfrozen water content and volumetric heat capacity) and of solver
' results for them. Heat_Graph sends each requested graph type through Heat_Digi_Total, which
' gathers x/y series from one of three sources. These are the soil's lab data, curve helpers that
' sample a method across a temperature range, or Heat_Solver_Data, which reads interior node
' values of one mesh zone in a chosen state. Every series is added to one new SYMENIAGraphSource,
' and axis titles and formats are then picked from the graph types in the list. The optional
' TeList and UsatList travel by reference down this chain, so solver points found for one graph
' type stay in them for later types in the same call, where they switch the marker and feed the
' R-squared fit.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.Materials.SVHeat
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCC
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous

Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry


Namespace SVSFEModels

    Partial Public Class SYMENIAGraphRoutines


#Region "Heat Functions and Subs"
        ''' <summary>
        ''' Returns True only when the last curve in the list added points and one of the axis
        ''' layouts below matched. objGraph is unconditionally replaced with a new graph source, so
        ''' the caller's reference ends up pointing at the graph built here.
        ''' </summary>
        Public Shared Function Heat_Graph(ByVal currentSoil As OneSoil, ByRef objGraph As SYMENIAGraphSource, HeatGraphTypeList As List(Of HEAT_GRAPH_TYPE), blnShowMsg As Boolean, objSYMENIAModel As Model.LanroRenModel, Optional ByRef SWCCRSquared As String = "",
                             Optional ByVal currentTimestep As Integer = -1, Optional ByVal currentStateNumber As Integer = -1,
                             Optional ByVal currentRegionIndex As Integer = -1, Optional ByVal currentLayerName As String = "",
                              Optional ByRef TeList As List(Of Double) = Nothing, Optional ByRef UsatList As List(Of Double) = Nothing) As Boolean

            objGraph = New SYMENIAGraphSource()

            objGraph.SetAxisType(False, True, False)

            'Call subroutine to see if the values have data in which to graph
            Dim blnHasData As Boolean
            Dim NumberofSoilCurves As Integer
            Dim i As Integer = 0
            Dim sReference As String = ""
            Dim nMarker As Integer
            Dim nLine As Integer
            Dim nColor As Integer

            Dim xSeries As List(Of Double)
            With objGraph
                ' Each graph type gets fresh x and y lists. ySeries2 is passed empty, so every
                ' curve is drawn against a single y axis.
                For CurveNum = 0 To HeatGraphTypeList.Count - 1

                    xSeries = New List(Of Double)
                    Dim ySeries As New List(Of Double)
                    Dim ySeries2 As New List(Of Double)

                    ' TeList and UsatList go in by reference. If a solver-result type comes before
                    ' a model-curve type in HeatGraphTypeList, the later curve sees the filled
                    ' lists, so it gets marker 14 and an R-squared against the solver points.
                    NumberofSoilCurves = Heat_Digi_Total(currentSoil, HeatGraphTypeList(CurveNum), xSeries, ySeries, sReference, nMarker, nLine, nColor, blnShowMsg, objSYMENIAModel, SWCCRSquared, currentTimestep, currentStateNumber, currentRegionIndex, currentLayerName, TeList, UsatList)
                    ' i is overwritten on every pass and keeps only the count for the final curve.
                    ' An empty last curve therefore leads to the no-data message even when earlier
                    ' curves had points.
                    i = GraphicsServer_Series(objGraph, NumberofSoilCurves, xSeries, ySeries, ySeries2,
                                         False, sReference, nMarker, nLine, nColor, "", 0, 0, 0, 0, 1, 2, GeneralDEF.UNIT_TYPE.METRIC)
                Next
            End With


            blnHasData = False
            If i > 0 Then
                Dim sVHCUnits As String
                Dim sTimeUnits As String
                sTimeUnits = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, "Temperature", "")
                ' Only one layout is applied, chosen by the first group present in this order:
                ' conductivity, unfrozen saturation, m2i, unfrozen water content, heat capacity. A
                ' list holding only solver-result types matches none of them, so blnHasData stays
                ' False even though series were added.
                If HeatGraphTypeList.Contains(SYMENIAGraphRoutines.HEAT_GRAPH_TYPE.ThermalConductivityData) OrElse HeatGraphTypeList.Contains(SYMENIAGraphRoutines.HEAT_GRAPH_TYPE.ThermalConductivity) Then
                    Dim strKUnits As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, "Conductivity", "")
                    ' Conductivity is the one layout whose y-axis number format is the exponent
                    ' form "0e+0", and whose fourth flag is False; the later layouts use "General"
                    ' and True.
                    blnHasData = Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "",
                            "Temperature (" & sTimeUnits & ")", "Thermal conductivity (" & strKUnits & ")",
                            "Temperature (" & sTimeUnits & ")",
                            False, False, False, False, 10, 1, 1,
                            10, 1, 1,
                            10, 1, 1,
                            10, "",
                            True, -1, 1, 1, 1,
                            True, 0, 1, 1, 1,
                            True, 0, 1, 1, 1,
                            "0.0", "0e+0", "General", True, True, True, False, 1
                            )
                ElseIf HeatGraphTypeList.Contains(SYMENIAGraphRoutines.HEAT_GRAPH_TYPE.UnfrozenSaturationData) OrElse HeatGraphTypeList.Contains(SYMENIAGraphRoutines.HEAT_GRAPH_TYPE.UnfrozenSaturation) Then
                    blnHasData = Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "",
                            "Temperature (" & sTimeUnits & ")", "Unfrozen Saturation",
                            "Temperature (" & sTimeUnits & ")",
                            False, False, False, True, 10, 1, 1,
                            10, 1, 1,
                            10, 1, 1,
                            10, "",
                            True, 0, 1, 1, 1,
                            True, 0, 1, 1, 1,
                            True, 0, 1, 1, 1,
                            "0.0", "General", "General", True, True, True, False, 1)
                ElseIf HeatGraphTypeList.Contains(SYMENIAGraphRoutines.HEAT_GRAPH_TYPE.UnfrozenSaturationm2i) Then
                    ' m2i is the slope of unfrozen saturation against temperature built by
                    ' Fill_Derivative_Array, so its y unit is written as one over the x unit
                    ' string.
                    blnHasData = Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "",
                            "Temperature (" & sTimeUnits & ")", "m2i (" & "1/" & sTimeUnits & ")",
                            "Temperature (" & sTimeUnits & ")",
                            False, False, False, True, 10, 1, 1,
                            10, 1, 1,
                            10, 1, 1,
                            10, "",
                            True, 0, 1, 1, 1,
                            True, 0, 1, 1, 1,
                            True, 0, 1, 1, 1,
                            "0.0", "General", "General", True, True, True, False, 1)
                ElseIf HeatGraphTypeList.Contains(SYMENIAGraphRoutines.HEAT_GRAPH_TYPE.UnfrozenWaterContentData) OrElse HeatGraphTypeList.Contains(SYMENIAGraphRoutines.HEAT_GRAPH_TYPE.UnfrozenWaterContent) Then
                    blnHasData = Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "",
                            "Temperature (" & sTimeUnits & ")", "Unfrozen Water Content",
                            "Temperature (" & sTimeUnits & ")",
                            False, False, False, True, 10, 1, 1,
                            10, 1, 1,
                            10, 1, 1,
                            10, "",
                            True, 0, 1, 1, 1,
                            True, 0, 1, 1, 1,
                            True, 0, 1, 1, 1,
                            "0.0", "General", "General", True, True, True, False, 1)
                ElseIf HeatGraphTypeList.Contains(SYMENIAGraphRoutines.HEAT_GRAPH_TYPE.VHC) Then
                    ' The heat-capacity unit string is looked up only here, so sVHCUnits is set
                    ' only when this layout is chosen.
                    sVHCUnits = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, "vhc", "")
                    blnHasData = Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "",
                            "Temperature (" & sTimeUnits & ")", "Volumetric Heat Capacity (" & sVHCUnits & ")",
                            "Temperature (" & sTimeUnits & ")",
                            False, False, False, True, 10, 1, 1,
                            10, 1, 1,
                            10, 1, 1,
                            10, "",
                            True, 0, 1, 1, 1,
                            True, 0, 1, 1, 1,
                            True, 0, 1, 1, 1,
                            "0.0", "General", "General", True, True, True, False, 1)
                End If

            Else
                ' Reached when the last series had no points; this message is shown whatever
                ' blnShowMsg holds.
                MessageBox.Show(GlobalSettings.Language.Translate("ValidDataNotPresent", Nothing, Nothing, Nothing, Nothing, Nothing), "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                blnHasData = False
            End If

            Return blnHasData

        End Function

        ''' <summary>
        ''' Fills x_values and y_values for one graph type and returns the point count, which is 0
        ''' when the needed source data is absent. sLegend and the style values are set here first
        ''' and may then be overwritten by the helper a case calls. In cases that find no data,
        ''' x_values and y_values keep whatever the caller passed in.
        ''' </summary>
        Public Shared Function Heat_Digi_Total(currentSoil As OneSoil, theHeatGraphType As HEAT_GRAPH_TYPE, ByRef x_values As List(Of Double),
                                               ByRef y_values As List(Of Double), ByRef sLegend As String,
                                               ByRef nMarker As Integer, ByRef nLine As Integer, ByRef nColor As Integer, blnShowMsg As Boolean, objSYMENIAModel As Model.LanroRenModel, Optional ByRef RSquared As String = "",
                                                Optional ByVal currentTimestep As Integer = -1, Optional ByVal currentStateNumber As Integer = -1,
                                                 Optional ByVal currentRegionIndex As Integer = -1, Optional ByVal currentLayerName As String = "",
                              Optional ByRef TeList As List(Of Double) = Nothing, Optional ByRef UsatList As List(Of Double) = Nothing) As Integer
            Dim pointCount As Integer = 0
            Dim j As Integer = 0
            Dim nPoints As Integer = 0
            Dim dRSquared As Double
            ' FitNum is handed to the R-squared fit below. It is set to 2 only in the
            ' ThermalConductivityData case, which is not one of the types that reach that fit, so
            ' it is still 0 there.
            Dim FitNum As Integer = 0
            'just initialization
            nLine = 1
            nColor = 11

            ' Marker 14 marks a model curve drawn while solver points are present in TeList;
            ' otherwise marker 4 is used.
            If (TeList IsNot Nothing) AndAlso TeList.Count > 0 Then
                nMarker = 14
            Else
                nMarker = 4
            End If

            Select Case theHeatGraphType
                Case HEAT_GRAPH_TYPE.ThermalConductivityData
                    ' Without temperature-dependent conductivity the lists stay as passed in.
                    ' pointCount then counts whatever y_values already held, which is 0 for the
                    ' fresh lists from Heat_Graph.
                    If currentSoil.SoilSettings_SVHeat.ThermalCondProperties.DataBasedConductivity.IsChangedWithTemperature Then
                        currentSoil.SoilSettings_SVHeat.ThermalCondProperties.DataBasedConductivity.ToDataList(x_values, y_values)
                    End If
                    pointCount = y_values.Count
                    sLegend = "Thermal Conductivity Data"
                    FitNum = 2
                Case HEAT_GRAPH_TYPE.UnfrozenSaturationData  ' Unfrozen Saturation Data Display
                    If (currentSoil.SoilData.USATUserTemp IsNot Nothing) AndAlso (currentSoil.SoilData.USATWater_Content IsNot Nothing) Then
                        ' New List copies the soil's arrays, so later scaling in other cases never
                        ' alters the stored lab values.
                        x_values = New List(Of Double)(currentSoil.SoilData.USATUserTemp)
                        y_values = New List(Of Double)(currentSoil.SoilData.USATWater_Content)
                        pointCount = x_values.Count
                    End If
                    sLegend = "Unfrozen Saturation Data"
                ' Temperature and saturation are copied into temporary lists because x_values and
                ' y_values receive the derived slope points, not the lab points.
                Case HEAT_GRAPH_TYPE.UnfrozenSaturationm2i
                    Dim temporaryList1 As List(Of Double) = Nothing
                    Dim temporaryList2 As List(Of Double) = Nothing
                    If (currentSoil.SoilData.USATUserTemp IsNot Nothing) AndAlso (currentSoil.SoilData.USATWater_Content IsNot Nothing) Then
                        temporaryList1 = New List(Of Double)(currentSoil.SoilData.USATUserTemp)
                        temporaryList2 = New List(Of Double)(currentSoil.SoilData.USATWater_Content)
                        pointCount = temporaryList1.Count
                    End If

                    If pointCount > 0 Then
                        ' pointCount goes in ByRef and Fill_Derivative_Array resets it, so afterwards it
                        ' holds the number of derivative points (one fewer than the lab points),
                        ' or 0 with a warning when there is only one lab point.
                        Fill_Derivative_Array(temporaryList1, temporaryList2, pointCount, x_values, y_values)
                    End If
                    sLegend = "m2i"
                Case HEAT_GRAPH_TYPE.UnfrozenWaterContentData  ' Unfrozen Water Content Data Display
                    ' Vwc turns each unfrozen saturation into a water content; for example,
                    ' saturation 0.5 with Vwc 0.4 gives 0.2.
                    Dim VolumetricWaterContent As Double = currentSoil.SoilSettings_SVHeat.Vwc.Value
                    If (currentSoil.SoilData.USATUserTemp IsNot Nothing) AndAlso (currentSoil.SoilData.USATWater_Content IsNot Nothing) Then
                        x_values = New List(Of Double)(currentSoil.SoilData.USATUserTemp)
                        y_values = New List(Of Double)(currentSoil.SoilData.USATWater_Content)
                        pointCount = x_values.Count

                        For j = 0 To y_values.Count - 1
                            y_values(j) = y_values(j) * VolumetricWaterContent
                        Next
                    End If
                    sLegend = "Unfrozen Water Content Data"

                Case HEAT_GRAPH_TYPE.ThermalConductivity
                    ' nPoints starts at 0, so Math.Max makes each sampled curve ask for 100
                    ' points.
                    nPoints = Math.Max(nPoints, 100)
                    x_values = New List(Of Double)()
                    y_values = New List(Of Double)()
                    ' The curve helpers set their own legend, marker 14, line and colour,
                    ' replacing the values chosen above. pointCount comes from the list the helper
                    ' left behind.
                    Heat_Conductivity_curve(currentSoil, objSYMENIAModel, x_values, y_values, nPoints, sLegend, nMarker, nLine, nColor)
                    pointCount = x_values.Count
                Case HEAT_GRAPH_TYPE.UnfrozenWaterContent
                    nPoints = Math.Max(nPoints, 100)
                    x_values = New List(Of Double)()
                    y_values = New List(Of Double)()
                    Heat_SFCC_curve(currentSoil, objSYMENIAModel, x_values, y_values, nPoints, sLegend, nMarker, nLine, nColor, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.PW)
                    pointCount = x_values.Count
                Case HEAT_GRAPH_TYPE.VHC
                    nPoints = Math.Max(nPoints, 100)
                    x_values = New List(Of Double)()
                    y_values = New List(Of Double)()
                    Heat_VHC_curve(currentSoil, objSYMENIAModel, x_values, y_values, nPoints, sLegend, nMarker, nLine, nColor)
                    pointCount = x_values.Count

                ' Neither of these two types adds points, so pointCount stays 0 and Heat_Graph
                ' sees an empty series.
                Case HEAT_GRAPH_TYPE.UnfrozenSaturationm2iData
                    '  Do nothing.  No Digitized data
                Case HEAT_GRAPH_TYPE.UnfrozenSaturation
                    '  Do nothing.  No Digitized data
                Case HEAT_GRAPH_TYPE.SolverResults_ThermalConductivity, HEAT_GRAPH_TYPE.SolverResults_VHC, HEAT_GRAPH_TYPE.SolverResults_UnfrozenWaterContent, HEAT_GRAPH_TYPE.SolverResults_UnfrozenSaturation
                    ' Heat_Solver_Data replaces TeList and UsatList by reference. The x and y
                    ' lists are copies of them, so the solver points stay available to curves
                    ' processed later in the same call.
                    pointCount = Heat_Solver_Data(theHeatGraphType, sLegend, nMarker, nLine, nColor, objSYMENIAModel, currentTimestep, currentStateNumber, currentRegionIndex, currentLayerName, TeList, UsatList)
                    If pointCount > 0 Then
                        x_values = New List(Of Double)(TeList)
                        y_values = New List(Of Double)(UsatList)
                    End If
            End Select

            ' R-squared is computed only for the model-curve types and only when the caller
            ' supplied TeList, comparing the sampled curve with the solver or lab points held
            ' there. The result is formatted to four decimals, so 0.912345 becomes "0.9123".
            If theHeatGraphType = HEAT_GRAPH_TYPE.ThermalConductivity OrElse theHeatGraphType = HEAT_GRAPH_TYPE.UnfrozenSaturation OrElse theHeatGraphType = HEAT_GRAPH_TYPE.UnfrozenWaterContent OrElse theHeatGraphType = HEAT_GRAPH_TYPE.VHC Then

                If TeList IsNot Nothing Then
                    dRSquared = GeneralCode.RSquared_LabData(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), currentSoil.SoilSettings_SVHeat.Vwc.Value, TeList.Count, TeList, UsatList, FitNum)
                    RSquared = String.Format("{0:F4}", dRSquared)
                End If
            End If
            Return pointCount
        End Function

        ''' <summary>
        ''' Reads the temperature and one chosen heat variable at each interior node of the selected
        ''' zone. It returns the number of nodes read and replaces TeList and UsatList with aligned
        ''' copies of the values. When the model has no BE mesh source, the lists are left untouched
        ''' and 0 is returned.
        ''' </summary>
        Public Shared Function Heat_Solver_Data(ByVal theHeatGraphType As HEAT_GRAPH_TYPE, ByRef sLegend As String,
                                                ByRef nMarker As Integer, ByRef nLine As Integer, ByRef nColor As Integer, objSYMENIAModel As Model.LanroRenModel,
                                                ByVal currentTimestep As Integer, ByVal currentStateNumber As Integer,
                                                ByVal currentRegionIndex As Integer, ByVal currentLayerName As String,
                                                ByRef TeList As List(Of Double), ByRef UsatList As List(Of Double)) As Integer
            Dim TeList1 As New List(Of Double)
            Dim UsatList1 As New List(Of Double)
            Dim zoneCur As Zoned = Nothing
            Dim nValues As Integer = 0
            ' Solver points always get this legend and style, whatever the caller set before.
            sLegend = "Solver Results"
            nMarker = 1
            nLine = 5
            nColor = 0

            Dim targetregionName As String = ""

            If (objSYMENIAModel.svBEModelDataSource IsNot Nothing) AndAlso (objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource IsNot Nothing) Then
                ' Names are lowercased so the lookups below ignore case. IndexOf gives -1 for a
                ' variable the mesh does not carry.
                Dim lowerMeshVarNames As List(Of String) = Variables.VarListToLower(objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))
                Dim varTeNum As Integer = lowerMeshVarNames.IndexOf("te")
                Dim varKtNumAsec As Integer
                Dim varCNum As Integer
                Dim varUvwcNum As Integer
                Dim varUsatNum As Integer

                Select Case theHeatGraphType
                    ' The conductivity component follows the system type: kty for one-dimensional
                    ' vertical, ktr for axisymmetric, and ktx for all other systems.
                    Case HEAT_GRAPH_TYPE.SolverResults_ThermalConductivity
                        If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                            varKtNumAsec = lowerMeshVarNames.IndexOf("kty")
                        ElseIf objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                            varKtNumAsec = lowerMeshVarNames.IndexOf("ktr")
                        Else
                            varKtNumAsec = lowerMeshVarNames.IndexOf("ktx")
                        End If
                    Case HEAT_GRAPH_TYPE.SolverResults_VHC
                        varTeNum = lowerMeshVarNames.IndexOf("te")
                        varCNum = lowerMeshVarNames.IndexOf("c")
                    Case HEAT_GRAPH_TYPE.SolverResults_UnfrozenWaterContent
                        varTeNum = lowerMeshVarNames.IndexOf("te")
                        varUvwcNum = lowerMeshVarNames.IndexOf("uvwc")
                    Case HEAT_GRAPH_TYPE.SolverResults_UnfrozenSaturation
                        varUsatNum = lowerMeshVarNames.IndexOf("usat")
                End Select

                Dim State As SYMENIAEntities.AcuMeshFEAState
                ' Transient models index FEAStates by the time step; all others use the state
                ' number.
                If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                    State = objSYMENIAModel.svFEModelDataSource.FEAStates(currentTimestep)
                Else
                    State = objSYMENIAModel.svFEModelDataSource.FEAStates(currentStateNumber)
                End If

                If State IsNot Nothing Then
                    ' In three dimensions the zone is found by name: the first zone whose
                    ' RegionLayerName contains both the region name and the layer name.
                    ' String.Contains with an empty string is True, so with the default layer name
                    ' only the region name decides. If no zone matches, zoneCur ends as Nothing.
                    If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        targetregionName = CType(objSYMENIAModel.svFEModelDataSource.RegionInfoList(currentRegionIndex), OneRegion).RegionName
                        For iZone = 0 To State.Collection.Count - 1
                            zoneCur = CType(State.Collection(iZone), SYMENIAEntities.ZoneNode).Zone
                            If zoneCur.RegionLayerName.Contains(targetregionName) AndAlso zoneCur.RegionLayerName.Contains(currentLayerName) Then
                                Exit For
                            Else
                                zoneCur = Nothing
                            End If
                        Next

                    Else
                        ' In other system types the region index is used directly as the zone's
                        ' position in the state collection.
                        zoneCur = CType(State.Collection(currentRegionIndex), SYMENIAEntities.ZoneNode).Zone

                    End If


                End If


                ' Boundary nodes are left out, so nValues counts interior nodes only. With no
                ' matching zone there are no nodes, and nValues stays 0.
                If zoneCur IsNot Nothing Then
                    ' The set is checked against each node's position within the zone, so keys are
                    ' zone-local node indices.
                    Dim BoundaryNodeHashSet As HashSet(Of Integer) = Get_BoundaryNodeHashSet(objSYMENIAModel.svFEModelDataSource, zoneCur)

                    For i As Integer = 0 To zoneCur.NodeCount - 1
                        If Not BoundaryNodeHashSet.Contains(i) Then

                            ' Temperature is added in the same step as the paired value, which
                            ' keeps TeList1 and UsatList1 aligned index by index.
                            TeList1.Add(zoneCur.Datum(i, varTeNum))

                            If theHeatGraphType = HEAT_GRAPH_TYPE.SolverResults_ThermalConductivity Then
                                UsatList1.Add(zoneCur.Datum(i, varKtNumAsec))
                            ElseIf theHeatGraphType = HEAT_GRAPH_TYPE.SolverResults_VHC Then
                                UsatList1.Add(zoneCur.Datum(i, varCNum))
                            ElseIf theHeatGraphType = HEAT_GRAPH_TYPE.SolverResults_UnfrozenWaterContent Then
                                UsatList1.Add(zoneCur.Datum(i, varUvwcNum))
                            ElseIf theHeatGraphType = HEAT_GRAPH_TYPE.SolverResults_UnfrozenSaturation Then
                                UsatList1.Add(zoneCur.Datum(i, varUsatNum))
                            End If
                            nValues += 1
                        End If
                    Next
                End If

                zoneCur = Nothing

                ' New lists are assigned to the ByRef parameters, so the caller's variables point
                ' at fresh lists rather than having their old lists changed.
                TeList = New List(Of Double)(TeList1)
                UsatList = New List(Of Double)(UsatList1)

            End If
            Return nValues
        End Function


        ''' <summary>
        ''' Turns n lab points into n-1 slope points. Each x is the midpoint of two neighbouring
        ''' temperatures, and each y is the change in saturation divided by the change in
        ''' temperature. For temperatures -2 and 0 with saturations 0.2 and 0.6, it adds x -1 and y
        ''' 0.2. x_values and y_values are passed by value but are list references, so the caller's
        ''' lists are cleared and filled; Clear on Nothing would throw. yTemp needs at least as many
        ''' items as xTemp.
        ''' </summary>
        Public Shared Function Fill_Derivative_Array(ByVal xTemp As List(Of Double), ByVal yTemp As List(Of Double), ByRef StoragePoints As Integer, ByVal x_values As List(Of Double), ByVal y_values As List(Of Double)) As Boolean
            Dim Temp1Type As Double
            Dim Temp2Type As Double
            Dim TempWater As Double
            Dim TempWater2 As Double

            ' Counts start from zero and the output lists are emptied, so StoragePoints ends equal
            ' to the number of slope points added.
            StoragePoints = 0
            x_values.Clear()
            y_values.Clear()

            'Scan through user values to determine x values and max number of successive points.
            'these x values will determine the 2nd array y values
            For i As Integer = 0 To xTemp.Count - 2
                Temp1Type = xTemp(i)
                TempWater = yTemp(i)
                StoragePoints += 1
                Temp2Type = xTemp(i + 1)
                TempWater2 = yTemp(i + 1)

                x_values.Add((Temp1Type + Temp2Type) / 2)
                y_values.Add((TempWater2 - TempWater) / (Temp2Type - Temp1Type))
            Next

            ' With zero or one lab point the loop never runs, so the warning is shown, the lists
            ' stay empty and False is returned.
            If StoragePoints = 0 Then
                MessageBox.Show(GlobalSettings.Language.Translate("AllUnfrozenSaturationCurvesMustHaveAtLeastTwoPointsInATransientAnalysis", Nothing, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("Fill_Derivative_Array", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            Return True

        End Function


        ''' <summary>
        ''' Samples unfrozen volumetric water content against temperature using the soil's SFCC
        ''' method, over the te range of the mesh's current state. Returns False when the BE mesh
        ''' source or the soil is missing, or when the method matches no case.
        ''' </summary>
        Public Shared Function Heat_SFCC_curve(currentSoil As OneSoil, objSYMENIAModel As Model.LanroRenModel, ByRef x_values As List(Of Double),
                                               ByRef y_values As List(Of Double), ByVal nPoints As Integer, ByRef sLegend As String,
                                               ByRef nMarker As Integer, ByRef nLine As Integer, ByRef nColor As Integer, sgldensity_water As Double) As Boolean
            Dim objGraph As New SYMENIAGraphSource()
            Dim i As Integer
            Dim varTeNum As Integer
            Dim TeMin As Double
            Dim TeMax As Double

            Dim Tef As Double
            Dim Sl_SM As New ArrayList()

            If (objSYMENIAModel.svBEModelDataSource Is Nothing) OrElse (objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource Is Nothing) Then
                Return False
            End If
            If currentSoil Is Nothing Then
                Return False
            End If
            Dim lowerMeshVarNames As List(Of String) = Variables.VarListToLower(objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))

            varTeNum = lowerMeshVarNames.IndexOf("te")

            Dim CurrentMesh As SYMENIAEntities.AcuMeshFEAState
            ' CurrentState for the current macro layer is one-based, so 1 is subtracted to index
            ' FEAStates.
            CurrentMesh = objSYMENIAModel.svFEModelDataSource.FEAStates(objSYMENIAModel.svBEModelDataSource.CurrentState(objSYMENIAModel.svBEModelDataSource.CurrentMacroLayerName) - 1)

            ' The te range of that state bounds every method below except the lab-data points that
            ' fall inside it.
            TeMax = CurrentMesh.VariableMax(varTeNum)
            TeMin = CurrentMesh.VariableMin(varTeNum)

            'just initialization
            nLine = 1
            nColor = 11
            nMarker = 14

            sLegend = "SFCC Data"


            Select Case currentSoil.SoilSettings_SVHeat.SoilSFCCProperties.SFCCMethod
                Case SFCC_METHOD.None
                    ' Evenly spaced temperatures with zero water content: for TeMin -10, TeMax 10
                    ' and nPoints 100, the interval is 20/99, about 0.202.
                    Dim interval As Double = (TeMax - TeMin) / (nPoints - 1)
                    For j = 0 To nPoints - 1
                        x_values.Add(TeMin + j * interval)
                        y_values.Add(0.0)
                    Next
                    Return True
                Case SFCC_METHOD.LaboratoryData
                    Dim volumetricWaterContent As Double = currentSoil.SoilSettings_SVHeat.Vwc.Value
                    ' The first point uses the lower of the mesh minimum and the first lab
                    ' temperature, so the curve reaches at least the left edge of the mesh range.
                    If TeMin < currentSoil.SoilData.USATUserTemp(0) Then
                        x_values.Add(TeMin)
                    Else
                        x_values.Add(currentSoil.SoilData.USATUserTemp(0))
                    End If

                    ' Lab values are saturations; multiplying by Vwc gives water content.
                    y_values.Add(currentSoil.SoilData.USATWater_Content(0) * volumetricWaterContent)

                    ' Yields exactly nPoints values: the leading point, then lab points 0 to
                    ' Count-1 (so lab point 0 appears twice), then TeMax repeated. For example,
                    ' with 5 lab points and nPoints 100 that is 1 + 5 + 94. The last lab water
                    ' content is carried on to TeMax.
                    For i = 0 To nPoints - 2
                        If (i < currentSoil.SoilData.USATUserTemp.Count) Then
                            x_values.Add(currentSoil.SoilData.USATUserTemp(i))
                            y_values.Add(currentSoil.SoilData.USATWater_Content(i) * volumetricWaterContent)
                        Else
                            x_values.Add(TeMax)
                            y_values.Add(currentSoil.SoilData.USATWater_Content(currentSoil.SoilData.USATUserTemp.Count - 1) * volumetricWaterContent)
                        End If

                    Next
                    Return True

                Case SFCC_METHOD.TiceAndsonFit, SFCC_METHOD.MultiLinearEstimation, SFCC_METHOD.ExponentialFunc
                    ' The soil settings draw the fitted curve over TeMin to TeMax. Only the first
                    ' series of that graph is kept, and it replaces the ByRef x and y lists.
                    Dim sfccGraphSouce As SYMENIAGraphSource = currentSoil.SoilSettings_SVHeat.DrawGraphUVWCData(objSYMENIAModel.svFEModelDataSource, TeMin, TeMax, nPoints, 1, currentSoil)
                    With sfccGraphSouce
                        Sl_SM = .GetSeriesX
                        x_values = SYMENIAUtilities.Miscelllaneous.ConvertArraylistToListD(Sl_SM(0))
                        Sl_SM = .GetSeriesY
                        y_values = SYMENIAUtilities.Miscelllaneous.ConvertArraylistToListD(Sl_SM(0))
                    End With
                    Return True
                Case SFCC_METHOD.EstimatedBySWCC
                    Dim xList As New List(Of Double)
                    Dim yList As New List(Of Double)
                    ' The freezing depression converts each SWCC suction into a temperature below
                    ' the soil's freezing point.
                    Dim freezingDepression As Double = SVHeat.theory.ClapeyronEquation.GetFreezingDepression(objSYMENIAModel.svFEModelDataSource)
                    ' Unfrozen water content is capped at the smaller of the saturated water
                    ' content and Vwc.
                    Dim usatFreeze As Double = Math.Min(currentSoil.SoilSettings_General.satVWC, currentSoil.SoilSettings_SVHeat.Vwc.Value)
                    Seep_Digi_SWCC_Total(currentSoil, currentSoil.SoilSettings_SVHeat.SoilSFCCProperties.SWCCEestimatedSFCC.SwccMethod,
                                         xList, yList,
                                         sLegend, nMarker, nLine, nColor,
                                         -1, CInt(Tef), nPoints,
                                         False, objSYMENIAModel, "", -1, -1, -1, "", Nothing, Nothing, -1, False)

                    ' SWCC points are read from last to index 1, which reverses their order; index
                    ' 0 is not used. Each temperature is the freezing point minus suction divided
                    ' by the freezing depression, so freezing point 0, suction 1000 and depression
                    ' 1250 give -0.8.
                    For i = 0 To xList.Count - 2
                        x_values.Add(currentSoil.SoilSettings_SVHeat.SoilFreezingPoint.Value - xList(xList.Count - 1 - i) / freezingDepression)

                        If (yList(yList.Count - 1 - i) > usatFreeze) Then
                            y_values.Add(usatFreeze)
                        Else
                            y_values.Add(yList(yList.Count - 1 - i))
                        End If
                    Next

                    ' A point at TeMax carries the last water content across to the top of the
                    ' mesh range.
                    x_values.Add(TeMax)
                    y_values.Add(y_values(y_values.Count - 1))

                    ' Padding brings the total to nPoints. For example, 80 SWCC points with
                    ' nPoints 100 give 79 + 1 + 20 = 100 points.
                    If (nPoints > xList.Count) Then
                        For i = 0 To nPoints - xList.Count - 1
                            x_values.Add(TeMax)
                            y_values.Add(y_values(y_values.Count - 1))
                        Next
                    End If
                    Return True
            End Select

            Return False


        End Function

        ''' <summary>
        ''' Samples volumetric heat capacity against temperature through the soil settings'
        ''' heat-capacity graph and copies its first series into x_values and y_values. Returns
        ''' False only when the soil is missing.
        ''' </summary>
        Public Shared Function Heat_VHC_curve(currentSoil As OneSoil, objSYMENIAModel As Model.LanroRenModel, ByRef x_values As List(Of Double),
                                               ByRef y_values As List(Of Double), ByVal nPoints As Integer, ByRef sLegend As String,
                                               ByRef nMarker As Integer, ByRef nLine As Integer, ByRef nColor As Integer) As Boolean

            Dim varTeNum As Integer
            Dim TeMin As Double
            Dim TeMax As Double
            Dim objGraph As New SYMENIAGraphSource()
            Dim Sl_SM As New ArrayList()

            If currentSoil Is Nothing Then
                Return False
            End If

            ' Lab heat-capacity data with more than one point sets the range from its first and
            ' last temperatures, taken in the order they are stored.
            If (currentSoil.SoilSettings_SVHeat.SoilHCProperties.HCMethod = C_FORMULATION.LaboratoryData) AndAlso (currentSoil.SoilData.HCte.Count > 1) Then
                TeMax = currentSoil.SoilData.HCte(currentSoil.SoilData.HCte.Count - 1)
                TeMin = currentSoil.SoilData.HCte(0)
            ElseIf (objSYMENIAModel.svBEModelDataSource IsNot Nothing) AndAlso (objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource IsNot Nothing) Then
                Dim lowerMeshVarNames As List(Of String) = Variables.VarListToLower(objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))
                varTeNum = lowerMeshVarNames.IndexOf("te")

                Dim CurrentMesh As SYMENIAEntities.AcuMeshFEAState
                CurrentMesh = objSYMENIAModel.svFEModelDataSource.FEAStates(objSYMENIAModel.svBEModelDataSource.CurrentState(objSYMENIAModel.svBEModelDataSource.CurrentMacroLayerName) - 1)

                TeMax = CurrentMesh.VariableMax(varTeNum)
                TeMin = CurrentMesh.VariableMin(varTeNum)
            End If


            'just initialization
            nLine = 1
            nColor = 11

            nMarker = 14

            sLegend = "VHC Data"

            With objGraph
                ' objGraph is replaced by the graph the soil settings draw for the chosen range
                ' and point count.
                objGraph = currentSoil.SoilSettings_SVHeat.DrawGraphHeatCapacityData(objSYMENIAModel.svFEModelDataSource, TeMin, TeMax, nPoints, 1, currentSoil)

                ' When the drawn graph has no series, x_values and y_values keep what the caller
                ' passed, which is empty lists from Heat_Digi_Total.
                If objGraph.GetSeriesX.Count > 0 AndAlso objGraph.GetSeriesY.Count > 0 Then
                    Sl_SM = objGraph.GetSeriesX
                    x_values = SYMENIAUtilities.Miscelllaneous.ConvertArraylistToListD(Sl_SM(0))
                    Sl_SM = objGraph.GetSeriesY
                    y_values = SYMENIAUtilities.Miscelllaneous.ConvertArraylistToListD(Sl_SM(0))
                End If

            End With
            ' True is returned even when no points were produced, so Heat_Digi_Total relies on
            ' x_values.Count rather than this result.
            Return True

        End Function

#End Region


    End Class

End Namespace
