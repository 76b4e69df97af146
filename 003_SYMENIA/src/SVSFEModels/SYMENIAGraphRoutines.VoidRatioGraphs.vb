' Builds plotting series for two soil graphs: void ratio against effective stress, and saturated
' hydraulic conductivity against void ratio. Each *_Total function picks a data source from a
' model theory or conductivity method. The source is a fitted function sampled between limits from
' the Get_*Limits helpers, lab data arrays stored on the soil, or node values read back from
' solver results. It returns x/y lists, legend text and style codes through ByRef arguments.
' Solver-result points are copied into SolverXList/SolverYList, and later fitted-curve calls
' compare against them for R-squared, so the solver entry must run first for a value to appear.
Imports System.Windows.Forms
Imports NLog
Imports SYMENIA.GeneralFunctions.GeneralFunctions
Namespace SVSFEModels
Partial Public Class SYMENIAGraphRoutines

    ''' <summary>
    ''' Returns the number of points placed in x_values/y_values, or 0 when the selected source has
    ''' no valid data or an exception is caught. The style outputs (nMarker, nLine, nColor,
    ''' nGallery) are plain integer codes passed on to the graph routines. A model theory not listed
    ''' in the Select leaves every ByRef output untouched and returns 0.
    ''' </summary>
    Public Shared Function Digi_VoidRatio_Total(ByVal aSoil As SYMENIA.SVSFEModels.Materials.OneSoil, ByVal theSoilModelType As SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double), ByRef sLegend As String, ByRef nMarker As Integer, ByRef nLine As Integer, ByRef nColor As Integer, ByRef nGallery As Integer, ByVal nPts As Integer, ByVal blnShowMsg As Boolean, ByVal objSYMENIAModel As Model.LanroRenModel, Optional ByRef RSquared As String = "", Optional currentTimestep As Integer = -1, Optional currentStateNumber As Integer = -1, Optional currentRegionIndex As Integer = -1, Optional currentLayerName As String = "", Optional ByRef SolverXList As List(Of Double) = Nothing, Optional ByRef SolverYList As List(Of Double) = Nothing, Optional ByVal intStage As Integer = -1) As Integer

        Try
            ' The unit system is read once here because Digi_VoidRatio needs it to convert its
            ' stress limits for imperial models.
            Dim unitType As GeneralDEF.UNIT_TYPE = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType
            Dim nNumPoints As Integer

            Dim rsq As Double
            Select Case theSoilModelType
                Case SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.POWER_FUNCTION, SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.LOG_FUNCTION, SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.WEIBULLFUNCTION, SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.EXTENDEDPOWERFUNCTION, SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.WEIBULL_THAWSTRAIN_FUNCTION, SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.POWER_THAWSTRAIN_FUNCTION,
                     SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.LOG_THAWSTRAIN_FUNCTION, SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.EXTENDED_POWERTHAWSTRAIN_FUNCTION
                    'chk to see if these values are valid, if so then digitize the curve
                    If aSoil.Check_VoidRatio_SaturatedMethodsParameters(theSoilModelType, False) Then
                        nNumPoints = Digi_VoidRatio(unitType, aSoil, theSoilModelType, nPts, x_values, y_values)
                    End If


                    sLegend = Materials.SVSolid.ModelTheory.GetModelName(theSoilModelType)
                    nMarker = 14
                    nLine = 1
                    nColor = 10
                    nGallery = 0

                    ' R-squared is computed only when an earlier solver-results call filled
                    ' SolverXList. Otherwise RSquared is reset to empty so a stale value from a
                    ' previous series is not shown. Copies of the lists are passed, so the
                    ' calculation cannot reorder or shrink the plotted data.
                    If SolverXList IsNot Nothing AndAlso SolverXList.Count > 0 Then
                        rsq = GeneralCode.RSquared_LabData(x_values.Count,
                                               New List(Of Double)(x_values.ToArray),
                                               New List(Of Double)(y_values.ToArray),
                                               aSoil.SoilSettings_General.VoidRatio,
                                               SolverXList.Count,
                                               New List(Of Double)(SolverXList.ToArray),
                                               New List(Of Double)(SolverYList.ToArray), -1
                                         )
                        ' Formatted to four decimals. For example, 0.98765 becomes "0.9877".
                        RSquared = String.Format("{0:F4}", rsq)
                    Else
                        RSquared = ""
                    End If
                ' Plots values read back from solved nodes. x is the effective-stress variable
                ' named by the model and y is the "vr" node variable. Unlike the other cases,
                ' nGallery is not assigned here and keeps the caller's value.
                Case Materials.SVSolid.MODEL_THEORY.SolverResults_VoidRatiovsStress
                    sLegend = "Solver Results"
                    nMarker = 1 'SmallBox
                    nLine = 5 'continuous spline line
                    nColor = 0 'black
                    Dim sstressName As String = objSYMENIAModel.svFEModelDataSource.GetVerificationEffStressVar
                    Dim sVoidRatioName As String = "vr"
                    ' GetNodesInfo selects the zone for the requested timestep, state, region and
                    ' layer, all -1/empty by default. When it finds nothing, no points are read
                    ' and 0 is returned.
                    Dim zoneInfo As SYMENIA.CalroTec.Geometry.Zoned = GetNodesInfo(objSYMENIAModel.svFEModelDataSource, currentTimestep, currentStateNumber, currentRegionIndex, currentLayerName)
                    If zoneInfo IsNot Nothing Then
                        GetNodesInfoValues(Get_BoundaryNodeHashSet(objSYMENIAModel.svFEModelDataSource, zoneInfo), zoneInfo,
                                                    objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False),
                                                    objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.NumCustomVariableNames,
                                                    objSYMENIAModel.svFEModelDataSource.SystemType,
                                                    objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType,
                                                    objSYMENIAModel.svFEModelDataSource.HasLargeStrain,
                                                    objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.ModelSettings(objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType),
                                                    objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis,
                                                    objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, sstressName, sVoidRatioName,
                                                    x_values, y_values)
                        ' Walking backwards lets RemoveAt drop a pair without shifting indexes
                        ' still to be visited. Removing from both lists together keeps each x
                        ' aligned with its y. Points with zero or negative stress are discarded.
                        For i As Integer = x_values.Count - 1 To 0 Step -1
                            If x_values(i) <= 0 Then
                                x_values.RemoveAt(i)
                                y_values.RemoveAt(i)
                            End If
                        Next
                        nNumPoints = x_values.Count
                        ' Copies are stored rather than the lists themselves, so later edits to
                        ' x_values/y_values by the caller do not change the reference data used
                        ' for R-squared.
                        SolverXList = New List(Of Double)(x_values.ToArray)
                        SolverYList = New List(Of Double)(y_values.ToArray)
                    End If

                Case SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.COMPRESSION


                    'chk to see that compression is defined and has data
                    If aSoil.SoilData IsNot Nothing AndAlso aSoil.SoilData.ComtNet_Normal_Stress IsNot Nothing AndAlso
                        aSoil.SoilData.ComtVoid_Ratio IsNot Nothing AndAlso aSoil.SoilData.ComtNet_Normal_Stress.Count > 0 AndAlso
                        aSoil.SoilData.ComtVoid_Ratio.Count > 0 Then
                        ' AddRange appends to the caller's lists without clearing them, so the
                        ' count returned includes any points already present. The lab stress and
                        ' void-ratio arrays are assumed to be the same length; only x is counted.
                        x_values.AddRange(aSoil.SoilData.ComtNet_Normal_Stress)
                        y_values.AddRange(aSoil.SoilData.ComtVoid_Ratio)
                        sLegend = "Compression Data"
                        nMarker = 3
                        nLine = 5
                        nColor = 10
                        nGallery = 0
                        nNumPoints = x_values.Count
                    End If
                Case SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.COMPRESSIONTHAWSTRAINDATA

                    'chk to see that compression is defined and has data
                    If aSoil.SoilSettings_SVSolid IsNot Nothing AndAlso aSoil.SoilSettings_SVSolid.ThawCompressProp.CompressibilityStressData IsNot Nothing AndAlso
                        aSoil.SoilSettings_SVSolid.ThawCompressProp.CompressibilityVrData IsNot Nothing AndAlso aSoil.SoilSettings_SVSolid.ThawCompressProp.CompressibilityStressData.Count > 0 AndAlso
                        aSoil.SoilSettings_SVSolid.ThawCompressProp.CompressibilityVrData.Count > 0 Then
                        ' Thaw-strain compressibility data is read from the SVSolid settings
                        ' rather than SoilData, but it is handled the same way: appended, styled
                        ' and counted from x.
                        x_values.AddRange(aSoil.SoilSettings_SVSolid.ThawCompressProp.CompressibilityStressData)
                        y_values.AddRange(aSoil.SoilSettings_SVSolid.ThawCompressProp.CompressibilityVrData)
                        sLegend = "Thaw Strain Compression Data"
                        nMarker = 3
                        nLine = 5
                        nColor = 10
                        nGallery = 0
                        nNumPoints = x_values.Count
                    End If
                Case SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.ReboundData

                    'chk to see that rebound is defined and has data
                    If aSoil.SoilData IsNot Nothing AndAlso aSoil.SoilData.RebtNet_Normal_Stress IsNot Nothing AndAlso
                        aSoil.SoilData.RebtVoid_Ratio IsNot Nothing AndAlso aSoil.SoilData.RebtNet_Normal_Stress.Count > 0 AndAlso
                        aSoil.SoilData.RebtVoid_Ratio.Count > 0 Then
                        ' Rebound (unloading) lab data uses the same append-and-style pattern as
                        ' compression data, with its own legend.
                        x_values.AddRange(aSoil.SoilData.RebtNet_Normal_Stress)
                        y_values.AddRange(aSoil.SoilData.RebtVoid_Ratio)
                        sLegend = "Rebound Data"
                        nMarker = 3
                        nLine = 5
                        nColor = 10
                        nGallery = 0
                        nNumPoints = x_values.Count
                    End If
            End Select
            Return nNumPoints
        Catch ex As Exception
            ' Any failure is reported in a message box even when blnShowMsg is False, and the
            ' caller receives 0 points.
            MessageBox.Show(ex.ToString, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Samples CalculateVrfromEffStress at stresses spaced evenly in log space between the limits
    ''' from Get_VoidRatioGraphStressLimits. It returns the number of points kept. x_values and
    ''' y_values are always replaced with new lists, so anything the caller held is discarded. If
    ''' the lower limit exceeds the upper limit, the loop never runs and 0 is returned.
    ''' </summary>
    Public Shared Function Digi_VoidRatio(ByVal unitType As GeneralDEF.UNIT_TYPE, ByVal aSoil As SYMENIA.SVSFEModels.Materials.OneSoil, ByVal theSoilModelType As Materials.SVSolid.MODEL_THEORY, ByVal nPts As Integer, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double)) As Integer
        Dim vrmax As Double = 0.0
        Dim dLim1 As Double
        Dim dLim2 As Double

        Get_VoidRatioGraphStressLimits(theSoilModelType, unitType, aSoil, dLim1, dLim2)

        ' The step is fixed in log space, so each sample multiplies stress by exp(datainc). For
        ' example, dLim1 = 0.001, dLim2 = 1e7 and nPts = 100 give datainc = ln(1e10)/100 ≈ 0.230,
        ' a factor of about 1.26 per step, so nPts + 1 stresses are sampled from dLim1 to dLim2.
        Dim datainc As Double = (System.Math.Log(dLim2) - System.Math.Log(dLim1)) / nPts
        Dim sigma_eff As Double = dLim1
        Dim vr As Double
        x_values = New List(Of Double)
        y_values = New List(Of Double)
        Do While sigma_eff <= dLim2
            vr = aSoil.CalculateVrfromEffStress(theSoilModelType, sigma_eff)
            If vr > vrmax Then vrmax = vr
            ' Void ratios below 0.2 are skipped, so a steep curve can return fewer than nPts + 1
            ' points. The same 0.2 floor is the default minimum in Get_ksatGraphVoidRatioLimits.
            If vr >= 0.2 Then
                x_values.Add(sigma_eff)
                y_values.Add(vr)
            End If
            ' After the step is clamped to dLim2, this exit makes the last sample land exactly on
            ' the upper limit and stops the loop on the next pass. Without it, a clamped value
            ' equal to dLim2 would repeat forever.
            If sigma_eff = dLim2 Then Exit Do
            sigma_eff = System.Math.Exp(System.Math.Log(sigma_eff) + datainc)
            If sigma_eff > dLim2 Then sigma_eff = dLim2
        Loop
        Return x_values.Count

    End Function

    ''' <summary>
    ''' Sets the stress range used to digitize void-ratio curves. The minimum is 0.001. For the four
    ''' thaw-strain models, the maximum is the soil's over-consolidation stress; for every other
    ''' model it is 1e7.
    ''' </summary>
    Public Shared Sub Get_VoidRatioGraphStressLimits(theSoilModelType As Materials.SVSolid.MODEL_THEORY, unittype As GeneralDEF.UNIT_TYPE, aSoil As Materials.OneSoil, ByRef sMin As Double, ByRef sMax As Double)
        sMin = 0.001
        Select Case theSoilModelType
            Case Materials.SVSolid.MODEL_THEORY.POWER_THAWSTRAIN_FUNCTION, Materials.SVSolid.MODEL_THEORY.EXTENDED_POWERTHAWSTRAIN_FUNCTION, Materials.SVSolid.MODEL_THEORY.LOG_THAWSTRAIN_FUNCTION, Materials.SVSolid.MODEL_THEORY.WEIBULL_THAWSTRAIN_FUNCTION
                sMax = aSoil.SoilSettings_SVSolid.ThawCompressProp.OverConsolidateStress.Value
            Case Else
                sMax = 10000000.0
        End Select

        ' For imperial models, both limits pass through ConvertUnits with the "stress" key, so the
        ' sampled range is expressed in the model's own units.
        If unittype = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            sMax = GeneralDEF.UNITS.ConvertUnits("stress", False, sMax)
            sMin = GeneralDEF.UNITS.ConvertUnits("stress", False, sMin)
        End If

    End Sub

#Region "Hydraulic Conductivity vs Vr"
    ''' <summary>
    ''' Builds one graph series per conductivity method in KSatMethodList. Each series is digitized
    ''' through Digi_ksatvsVoidRatio_Total and added with GraphicsServer_Series, then the axes are
    ''' finished. Returns False when nothing was plotted or an exception occurred. RSquared and the
    ''' solver lists are passed ByRef through every iteration, so a solver entry earlier in the list
    ''' supplies reference data to later fitted entries. RSquared ends holding the value written by
    ''' the last method that sets it.
    ''' </summary>
    Public Shared Function Graph_ksatvsVoidRatio(ByVal currentSoil As Materials.OneSoil, ByRef objGraph As SYMENIAGraphSource, ByVal KSatMethodList As List(Of SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD), ByVal blnShowMsg As Boolean, ByVal objSYMENIAModel As Model.LanroRenModel,
                                Optional ByVal intStage As Integer = -1, Optional ByRef RSquared As String = "",
                                 Optional currentTimestep As Integer = -1, Optional currentStateNumber As Integer = -1, Optional currentRegionIndex As Integer = -1, Optional currentLayerName As String = "",
                                Optional ByRef SolverXList As List(Of Double) = Nothing, Optional ByRef SolverYList As List(Of Double) = Nothing) As Boolean

        Dim MyBooleanVariable As Boolean
        Dim nNumPoints As Integer
        Dim nMarker As Integer
        Dim nLine As Integer
        Dim nColor As Integer
        Dim nGallery As Integer
        Dim sUnits As String = ""
        Dim KSatMethod As Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD
        Dim j As Integer, nSeries As Integer = 0

        ' The number of samples per fitted curve comes from the global graph settings, so every
        ' method in the list is digitized at the same resolution.
        Dim nNumDigi_Points As Integer = GRAPH_PROPERTIES.Digitized_Points
        Try

            Dim unitType As GeneralDEF.UNIT_TYPE = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType

            ' The unit label for the y-axis uses the "HC" quantity and the model's time unit. It
            ' is built once and reused in the axis title.
            sUnits = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, "HC", "")

            nSeries = 0

            Dim a_sTitle As String = ""
            Dim aPoints_X As List(Of Double)
            Dim aPoints_Y As List(Of Double)
            Dim aBar_YErr As List(Of Double)

            With currentSoil
                'loop thru all methods 
                For j = 0 To KSatMethodList.Count - 1
                    KSatMethod = KSatMethodList(j)


                    ' Fresh lists are created for each method so one series never inherits
                    ' another's points.
                    aPoints_X = New List(Of Double)
                    aPoints_Y = New List(Of Double)
                    aBar_YErr = New List(Of Double)
                    nNumPoints = Digi_ksatvsVoidRatio_Total(currentSoil, KSatMethod, aPoints_X, aPoints_Y, a_sTitle, nMarker, nLine, nColor, nGallery, nNumDigi_Points, blnShowMsg, objSYMENIAModel, RSquared, currentTimestep, currentStateNumber, currentRegionIndex, currentLayerName, SolverXList, SolverYList, intStage)

                    ' nSeries is overwritten on each pass, so only the value returned for the last
                    ' method in the list decides below whether the graph is finished.
                    nSeries = GraphicsServer_Series(objGraph, nNumPoints, aPoints_X, aPoints_Y, aBar_YErr, False, a_sTitle, nMarker, nLine, nColor, "", 0, 0, 0, nGallery, 1, 2, GeneralDEF.UNIT_TYPE.METRIC)
                Next
            End With

            If nSeries > 0 Then
                ' The title comes from the soil's currently selected conductivity method, not from
                ' each series' method. The x-axis is void ratio and the y-axis is conductivity
                ' with the units found above.
                MyBooleanVariable = Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE,
                        16, Materials.SVFlux.Permeability.GetKSATMethodTitle(currentSoil.SoilSettings_SVFlux.SatConductivityMethod), "Void Ratio",
                        "Hydraulic Conductivity (" & sUnits & ")",
                        "", True, False, True, True,
                        10, 1, 1, 10, 1, 1, 10, 1, 1, 10, "",
                        True, 0.0F, 1.0F, 1, 1,
                        True, 0.0F, 1.0F, 1, 1,
                        True, 0.0F, 1.0F, 1, 1,
                        "0e+0", "General", "General", True, True, True, False, 1)
                Return MyBooleanVariable
            Else
                ' With no series to show, a translated warning appears only when blnShowMsg is
                ' True.
                If (blnShowMsg = True) Then
                    MessageBox.Show(GlobalSettings.Language.Translate("NoDataToGraph"), GlobalSettings.Language.Translate("TR_Graph") & " ksat", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                MyBooleanVariable = False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' MyBooleanVariable defaults to False, so a caught exception also returns False.
        Return MyBooleanVariable
    End Function

    ''' <summary>
    ''' Fills x_values (void ratio) and y_values (conductivity) for one saturated-conductivity
    ''' method and returns the point count. A method not listed in the Select returns 0. The
    ''' void-ratio range from Get_ksatGraphVoidRatioLimits bounds every fitted curve. Solver results
    ''' are read from nodes and copied into SolverXList/SolverYList for later R-squared comparisons.
    ''' </summary>
    Public Shared Function Digi_ksatvsVoidRatio_Total(ByVal aSoil As Materials.OneSoil, ByVal KSatMethod As Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD,
                                                      ByRef x_values As List(Of Double), ByRef y_values As List(Of Double), ByRef sLegend As String, ByRef nMarker As Integer, ByRef nLine As Integer, ByRef nColor As Integer, ByRef nGallery As Integer,
                                                      ByVal nPts As Integer, ByVal blnShowMsg As Boolean, ByVal objSYMENIAModel As Model.LanroRenModel, Optional ByRef RSquared As String = "",
                                                      Optional currentTimestep As Integer = -1, Optional currentStateNumber As Integer = -1, Optional currentRegionIndex As Integer = -1, Optional currentLayerName As String = "",
                                                      Optional ByRef SolverXList As List(Of Double) = Nothing, Optional ByRef SolverYList As List(Of Double) = Nothing, Optional ByVal intStage As Integer = -1) As Integer

        Dim nNumPoints As Integer
        Dim rsq As Double
        Dim ks As Double
        Try

            Dim vrmin As Double
            Dim vrmax As Double
            ' The limits are computed before the Select because every fitted branch below passes
            ' vrmin and vrmax to CalculateKfromVrPts.
            Get_ksatGraphVoidRatioLimits(KSatMethod, aSoil.SoilModelType, aSoil, vrmin, vrmax)
            Select Case KSatMethod
                Case Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.TAYLOR
                    If aSoil.kVoid IsNot Nothing AndAlso aSoil.kVoid.Taylor_Estimation IsNot Nothing Then
                        ' The Taylor curve is built from its coefficient and the soil's initial
                        ' void ratio. If kVoid or its Taylor estimation is missing, the count
                        ' stays 0 but the legend and style are still set.
                        nNumPoints = Digi_Taylor(aSoil.kVoid.Taylor_Estimation.Coefficient, aSoil.SoilSettings_General.VoidRatio, x_values, y_values, aSoil.SoilUnit)
                    End If
                    sLegend = Materials.SVFlux.Permeability.GetKSATMethodTitle(KSatMethod)
                    nMarker = 14
                    nLine = 1
                    nColor = 10
                    nGallery = 0
                Case Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.PowerFunction, Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.DUAL_POWER_FUNCTION, Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.Data_Vs_VoidRatio, Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.ThawedPowerFunction, Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.Thawed_Data_Vs_VoidRatio
                    If KSatMethod = Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.PowerFunction OrElse KSatMethod = Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.Data_Vs_VoidRatio Then
                        ' The consolidation seep settings generate the curve between vrmin and
                        ' vrmax. The lists are reversed in place afterwards, so the plotted order
                        ' is the opposite of the order CalculateKfromVrPts filled them. The 10%
                        ' trimming below scans this reversed order.
                        If aSoil.SoilSettings_Seep_Consolidation.CalculateKfromVrPts(KSatMethod, x_values, y_values, vrmax, aSoil.SoilSettings_Seep_Consolidation.DataPoints, True, vrmin, True, vrmax) Then
                            nNumPoints = x_values.Count
                            x_values.Reverse()
                            y_values.Reverse()
                        End If
                    ElseIf KSatMethod = Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.ThawedPowerFunction OrElse KSatMethod = Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.Thawed_Data_Vs_VoidRatio Then
                        ' Thawed methods take their curve from the thawed permeability power
                        ' function, with the same range and reversal as the unthawed branch.
                        If aSoil.ThawedPermProp.PowerFunction.CalculateKfromVrPts(KSatMethod, x_values, y_values, vrmax, aSoil.ThawedPermProp.PowerFunction.DataPoints, True, vrmin, True, vrmax) Then
                            nNumPoints = x_values.Count
                            x_values.Reverse()
                            y_values.Reverse()
                        End If
                    End If
                    If KSatMethod = Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.PowerFunction Then
                        ' Trimming applies only to consolidation-type materials. For other
                        ' material types, the full generated range is kept.
                        If aSoil.SoilSettings_SVFlux.MaterialType = Materials.SVFlux.SEEP_MATERIAL_TYPE.CONSOLIDATION OrElse aSoil.SoilSettings_SVFlux.MaterialType = Materials.SVFlux.SEEP_MATERIAL_TYPE.UNSAT_CONSOLIDATION Then

                            If (aSoil.Check_VoidRatio_SaturatedMethodsParameters(aSoil.SoilModelType, False)) Then
                                Get_ksatGraphVoidRatioLimits(KSatMethod, aSoil.SoilModelType, aSoil, vrmin, vrmax)
                                If (vrmax > 0) Then
                                    ' ks is used only as a gate: a positive conductivity at vrmax
                                    ' allows trimming. If vrmax is not positive, ks stays 0 and no
                                    ' trimming happens.
                                    ks = aSoil.SoilSettings_Seep_Consolidation.CalculateKfromVr(Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.PowerFunction, vrmax) 'getting the ultimate ks
                                End If
                                If ks > 0 Then
                                    'get rid of values more than 10% above vrmax
                                    Dim startIndex As Integer = -1
                                    ' Finds the first point at or above 110% of vrmax, then
                                    ' removes it and everything after it. For example, vrmax = 2.0
                                    ' gives a cutoff of 2.2; with x = [1.8, 2.0, 2.2, 2.5],
                                    ' startIndex is 2 and the last two pairs are removed. Later
                                    ' points below the cutoff would also be removed, because the
                                    ' tail is cut from the first hit.
                                    For k = 0 To x_values.Count - 1
                                        If x_values(k) >= (vrmax * 1.1) Then
                                            If startIndex = -1 Then
                                                startIndex = k
                                            End If
                                        End If
                                    Next
                                    If startIndex > -1 Then
                                        x_values.RemoveRange(startIndex, x_values.Count - startIndex)
                                        y_values.RemoveRange(startIndex, y_values.Count - startIndex)
                                    End If
                                    nNumPoints = x_values.Count
                                End If
                            End If
                        End If
                    ElseIf KSatMethod = Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.ThawedPowerFunction Then
                        If aSoil.SoilSettings_SVFlux.MaterialType = Materials.SVFlux.SEEP_MATERIAL_TYPE.CONSOLIDATION OrElse aSoil.SoilSettings_SVFlux.MaterialType = Materials.SVFlux.SEEP_MATERIAL_TYPE.UNSAT_CONSOLIDATION Then
                            ' The thawed check validates the thaw-strain counterpart of the soil's
                            ' model theory, not the model theory itself.
                            Dim modeltheory As Materials.SVSolid.MODEL_THEORY = aSoil.GetThawStrainSoilModelType(aSoil.SoilModelType)
                            If (aSoil.Check_VoidRatio_SaturatedMethodsParameters(modeltheory, False)) Then
                                Get_ksatGraphVoidRatioLimits(KSatMethod, aSoil.SoilModelType, aSoil, vrmin, vrmax)
                                If (vrmax > 0) Then
                                    ks = aSoil.ThawedPermProp.PowerFunction.CalculateKfromVr(Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.ThawedPowerFunction, vrmax) 'getting the ultimate ks
                                End If
                                If ks > 0 Then
                                    'get rid of values more than 10% above vrmax
                                    Dim startIndex As Integer = -1
                                    ' Same 110%-of-vrmax tail trim as the unthawed branch, applied
                                    ' to the thawed curve.
                                    For k = 0 To x_values.Count - 1
                                        If x_values(k) >= (vrmax * 1.1) Then
                                            If startIndex = -1 Then
                                                startIndex = k
                                            End If
                                        End If
                                    Next
                                    If startIndex > -1 Then
                                        x_values.RemoveRange(startIndex, x_values.Count - startIndex)
                                        y_values.RemoveRange(startIndex, y_values.Count - startIndex)
                                    End If
                                    nNumPoints = x_values.Count
                                End If
                            End If
                        End If
                    End If

                    ' Lab-data methods get a translated "conductivity vs void ratio" legend. Every
                    ' other method is labelled with its method title.
                    If KSatMethod = Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.Data_Vs_VoidRatio Then
                        sLegend = GlobalSettings.Language.Translate("TR_HydraulicConductivity") & " vs " & GlobalSettings.Language.Translate("TR_VoidRatio")
                    Else
                        sLegend = Materials.SVFlux.Permeability.GetKSATMethodTitle(KSatMethod)
                    End If

                    If KSatMethod = Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.Data_Vs_VoidRatio OrElse KSatMethod = Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.Thawed_Data_Vs_VoidRatio Then
                        nMarker = 11
                        nLine = 5
                    Else
                        nMarker = 14
                        nLine = 1
                    End If
                    nColor = 10
                    nGallery = 0


                    ' Works like the void-ratio R-squared: it is computed from copies and only
                    ' when solver points were captured earlier. Otherwise RSquared is reset to
                    ' empty.
                    If SolverXList IsNot Nothing AndAlso SolverXList.Count > 0 Then
                        rsq = GeneralCode.RSquared_LabData(x_values.Count,
                                        New List(Of Double)(x_values.ToArray),
                                        New List(Of Double)(y_values.ToArray),
                                        aSoil.SoilSettings_General.VoidRatio,
                                        SolverXList.Count,
                                        New List(Of Double)(SolverXList.ToArray),
                                        New List(Of Double)(SolverYList.ToArray), -1
                                        )
                        RSquared = String.Format("{0:F4}", rsq)
                    Else
                        RSquared = ""
                    End If
                ' Reads void ratio and a conductivity component from solved nodes. No points are
                ' filtered here, unlike the stress solver case.
                Case Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.SolverResults_ksatvsVoidRatio
                    sLegend = "Solver Results"
                    nMarker = 1 'SmallBox
                    nLine = 5 'continuous spline line
                    nColor = 0 'black
                    Dim sVoidRatioName As String = "vr"
                    Dim sksatName As String = "k"
                    ' The conductivity component depends on geometry: ky for 2D plan models, kr
                    ' for axisymmetric models, and kx for all other system types.
                    If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                        sksatName = "ky"
                    ElseIf objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                        sksatName = "kr"
                    Else
                        sksatName = "kx"
                    End If
                    Dim zoneInfo As SYMENIA.CalroTec.Geometry.Zoned = GetNodesInfo(objSYMENIAModel.svFEModelDataSource, currentTimestep, currentStateNumber, currentRegionIndex, currentLayerName)
                    If zoneInfo IsNot Nothing Then
                        GetNodesInfoValues(Get_BoundaryNodeHashSet(objSYMENIAModel.svFEModelDataSource, zoneInfo), zoneInfo,
                                                    objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False),
                                                    objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.NumCustomVariableNames,
                                                    objSYMENIAModel.svFEModelDataSource.SystemType,
                                                    objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType,
                                                    objSYMENIAModel.svFEModelDataSource.HasLargeStrain,
                                                    objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.ModelSettings(objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType),
                                                    objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis,
                                                    objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, sVoidRatioName, sksatName,
                                                    x_values, y_values)
                        ' As in the stress case, copies are stored so later fitted-curve calls can
                        ' compare against these points without sharing the plotted lists.
                        nNumPoints = x_values.Count
                        SolverXList = New List(Of Double)(x_values.ToArray)
                        SolverYList = New List(Of Double)(y_values.ToArray)
                    End If

            End Select
            Return nNumPoints
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Sets the void-ratio range for conductivity curves. theSoilModelType is not read; the soil's
    ''' own SoilModelType drives the upper limit.
    ''' </summary>
    Public Shared Sub Get_ksatGraphVoidRatioLimits(ByVal KSatMethod As SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD, ByVal theSoilModelType As Materials.SVSolid.MODEL_THEORY, ByVal aSoil As Materials.OneSoil, ByRef minVr As Double, ByRef maxVr As Double)
        ' The minimum comes from the thawed permeability properties only for the thawed power
        ' function with valid thaw-strain parameters. Otherwise it is fixed at 0.2.
        If KSatMethod = SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.ThawedPowerFunction AndAlso aSoil.Check_VoidRatio_SaturatedMethodsParameters(aSoil.GetThawStrainSoilModelType(aSoil.SoilModelType), False) Then
            minVr = aSoil.ThawedPermProp.MinVr
        Else
            minVr = 0.2
        End If

        If SYMENIA.SVSFEModels.Materials.SVSolid.ModelTheory.IsCompressionMaterial(aSoil.SoilModelType) Then
            ' For compression materials, the maximum is the void ratio predicted at a very small
            ' effective stress, close to the unloaded state. The stress used depends on the model:
            ' 1e-6 for Weibull and extended power models, 0.01 for power models, and 0.1 for log
            ' and any other compression model.
            Dim DeltaEffectStress As Double = 0.1
            If aSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.WEIBULLFUNCTION OrElse aSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.WEIBULL_THAWSTRAIN_FUNCTION Then
                DeltaEffectStress = 0.000001
            ElseIf aSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.EXTENDEDPOWERFUNCTION OrElse aSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.EXTENDED_POWERTHAWSTRAIN_FUNCTION Then
                DeltaEffectStress = 0.000001
            ElseIf aSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.POWER_FUNCTION OrElse aSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.POWER_THAWSTRAIN_FUNCTION Then
                DeltaEffectStress = 0.01
            ElseIf aSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.LOG_FUNCTION OrElse aSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.LOG_THAWSTRAIN_FUNCTION Then
                DeltaEffectStress = 0.1
            End If

            Dim vr As Double = aSoil.CalculateVrfromEffStress(aSoil.SoilModelType, DeltaEffectStress)
            ' The predicted value is accepted only if it lies strictly between minVr and 35. For
            ' example, a prediction of 1.4 with minVr 0.2 becomes maxVr. A prediction of 40, or
            ' one at or below minVr, falls back to the 35 cap.
            If (vr > minVr AndAlso vr < 35.0) Then
                'lets use this point
                maxVr = vr
            Else
                maxVr = 35.0
            End If
        Else
            maxVr = 10 'use 10 because it is an artificial / arbitrary max
        End If
    End Sub

#End Region


End Class
End Namespace
