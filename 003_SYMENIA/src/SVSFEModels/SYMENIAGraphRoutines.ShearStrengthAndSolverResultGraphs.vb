' Builds soil-property graphs for result views. SWCC_Shear_Strength samples suction on a log scale
' between fit-estimation limits and evaluates a hyperbolic shear strength curve at each point. It
' sends the X/Y lists to GraphicsServer_Series and then formats the axes with
' Graph_Finish_Specific. Each ini* routine first checks that the needed result variables exist in
' the mesh variable list. It then builds an ordered method list that starts with the
' solver-results curve and adds a comparison curve second. Finally it delegates to
' Seep_Graph_SWCC, Seep_Graph_Perm, Heat_Graph or Graph_VoidRatio, passing the ByRef graph source
' and RSquared straight through.
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels.Materials

Namespace SVSFEModels
Partial Public Class SYMENIAGraphRoutines
    ''' <summary>
    ''' Returns True only when a series was built and Graph_Finish_Specific reports success. When
    ''' the data step fails, or any exception is raised inside the Try, it returns False, because
    ''' bGraphValid is only assigned at the two branches below.
    ''' </summary>
    Public Shared Function SWCC_Shear_Strength(ByVal currentSoil As Materials.OneSoil, ByRef objGraph As SYMENIAGraphSource,
                                         ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean

        Dim bGraphValid As Boolean
        Dim iStartUnits As GeneralDEF.UNIT_TYPE
        Dim SoilProperty_Default_english_minimum As Double, SoilProperty_Default_english_maximum As Double, dblFitLimit As Double
        Dim strGraphTitle As String
        Dim strSuctionCaption As String = ""
        Dim intModelIndex As Integer = 0
        Dim snewUnit As GeneralDEF.UNIT_TYPE = iStartUnits
        Dim soil_local As SYMENIA.SVSFEModels.Materials.OneSoil = currentSoil
        Dim intCount1 As Integer, NumberOfPoints As Integer
        Dim intNumberOfSets As Integer, intNumberOfSeries As Integer, intPointsPerSeries As Integer, intSymbolType As Integer
        Dim CapProducedVolume_X1 As ArrayList, CapProducedVolume_Y1 As ArrayList, CapProducedVolume_Z1 As ArrayList
        Dim UseLogScale As Boolean
        Dim dblValue As Double, increment As Double
        Dim a_local As Double, b_local As Double, c_local As Double
        Dim shearStrength As Double
        Dim bLogScaleLimits As Boolean = True
        ' Runs before the Try, so an exception from the limits lookup propagates to the caller
        ' instead of showing a message box. The method index 0 is cast to SWCC_METHOD. The
        ' minimum, maximum, fit limit and log flag all come back from this call, and the sampling
        ' loop below depends on them.
        GeneralCode.Get_FitEstimationLimits(CType(intModelIndex, Materials.SVFlux.SWCC.SWCC_METHOD), snewUnit, soil_local, SoilProperty_Default_english_minimum, SoilProperty_Default_english_maximum, dblFitLimit, bLogScaleLimits)
        Try
            ' Without a data source, iStartUnits keeps its default and the caption stays empty, so
            ' the axis titles read "Suction ()".
            If (svDataSource IsNot Nothing) Then
                iStartUnits = svDataSource.GlobalModelSettings.UnitType
                strSuctionCaption = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, iStartUnits, svDataSource.GlobalModelSettings.UnitS.time, "Stress", "")
            End If
            UseLogScale = True
            ' The limits are converted only for imperial models; metric models use the values
            ' exactly as returned. The data is still passed to GraphicsServer_Series as METRIC.
            If (svDataSource IsNot Nothing AndAlso svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL) Then
                SoilProperty_Default_english_minimum = GeneralDEF.UNITS.ConvertUnits("stress", False, SoilProperty_Default_english_minimum)
                SoilProperty_Default_english_maximum = GeneralDEF.UNITS.ConvertUnits("stress", False, SoilProperty_Default_english_maximum)
            End If

            ' Sets how many steps the range is split into. The loop below normally yields
            ' NumberOfPoints + 1 samples, because both ends are plotted.
            NumberOfPoints = GRAPH_PROPERTIES.Digitized_Points
            ' UseLogScale is set to True just above, so the linear branch is never taken here. The
            ' increment is a step in natural log. For example, with min 1, max 1,000,000 and 100
            ' points, it is 13.8155 / 100 ≈ 0.138, so each sample is about 1.148 times the
            ' previous one.
            If (UseLogScale) Then
                'space out the points one log cycle
                increment = (Math.Log(SoilProperty_Default_english_maximum) - Math.Log(SoilProperty_Default_english_minimum)) / NumberOfPoints
            Else
                increment = (SoilProperty_Default_english_maximum - SoilProperty_Default_english_minimum) / NumberOfPoints
            End If

            ' These are the three coefficients of the nonlinear unsaturated strength curve
            ' evaluated in the loop. They are read from the soil's slope-strength settings, not
            ' from the SVFlux settings.
            a_local = currentSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.a
            b_local = currentSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.b
            c_local = currentSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c

            dblValue = SoilProperty_Default_english_minimum
            intCount1 = 0
            CapProducedVolume_X1 = New ArrayList() ' Suction
            CapProducedVolume_Y1 = New ArrayList() 'Shear Strength
            ' The Z list is sent to the graph server empty, so only the X/Y pairs are drawn.
            CapProducedVolume_Z1 = New ArrayList() 'empty for now- on a different plot
            ' Walks from the minimum up to and including the maximum. The clamp at the bottom of
            ' the loop forces the last sample to equal the maximum exactly, and the equality test
            ' then exits after that point is stored. Example: min 1, max 1000, 3 points gives the
            ' samples 1, 10, 100, 1000. If rounding leaves the third step just below 1000, one
            ' extra point clamped to 1000 is added.
            While (dblValue <= SoilProperty_Default_english_maximum)
                ' Computes c + s / (a + b·s). With a = 2, b = 0.02, c = 10 and s = 100, this gives
                ' 10 + 100 / 4 = 35. As s grows, the value approaches c + 1/b, which is 60 here. A
                ' zero denominator yields an infinite Double rather than an exception.
                shearStrength = c_local + (dblValue) / (a_local + b_local * (dblValue))

                CapProducedVolume_X1.Add(dblValue)
                CapProducedVolume_Y1.Add(shearStrength)
                ' Counts the stored pairs and is passed to the graph server as the series length.
                ' It always matches the size of both lists.
                intCount1 = intCount1 + 1
                If (dblValue = SoilProperty_Default_english_maximum) Then
                    Exit While
                End If
                ' In log mode the next value is exp(ln(s) + increment). If the minimum were zero,
                ' ln gives −Infinity and the increment is +Infinity, so the next value becomes
                ' NaN. That fails both the clamp test and the loop test, which leaves a single
                ' plotted point.
                If (UseLogScale) Then
                    dblValue = Math.Exp(Math.Log(dblValue) + increment)
                Else
                    dblValue = dblValue + increment
                End If
                If (dblValue > SoilProperty_Default_english_maximum) Then dblValue = SoilProperty_Default_english_maximum
            End While

            strGraphTitle = "Shear Strength"
            ' These sizing values, and the literal arguments that follow, are passed to
            ' GraphicsServer_Series unchanged. Exactly one series is drawn.
            intNumberOfSets = 14
            intNumberOfSeries = 1
            intPointsPerSeries = 10
            intSymbolType = 0
            ' A result greater than zero means the series was accepted. Any other result leads to
            ' the no-data message and a False return.
            If (GraphicsServer_Series(objGraph, intCount1, CapProducedVolume_X1, CapProducedVolume_Y1, CapProducedVolume_Z1, False,
                                   strGraphTitle, intNumberOfSets, intNumberOfSeries, intPointsPerSeries, "",
                                   0, 0, 0, intSymbolType, 1, 2, GeneralDEF.UNIT_TYPE.METRIC) > 0) Then
                ' Formats the finished graph using the pressure-range axis type. It uses the
                ' suction caption for the axis titles, and its Boolean result becomes this
                ' function's return value.
                bGraphValid = Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.STANDARD_PRESSURE_RANGE, 16, "",
                                                    "Suction (" & strSuctionCaption & ")",
                                                "Shear Strength", "Suction (" & strSuctionCaption & ")",
                                                True, True, False, True, 10, 1, 1, 10, 1, 1,
                                                10, 1, 1, 10, "", True, 0.0F, 1.0F, 1, 1,
                                                True, 0.0F, 1.0F, 1, 1, True, 0.0F, 1.0F, 1, 1, "0e+0", "General", "General", True, True, True, False, 1)
            Else
                ' The message text and title come from the language table. The fixed text "Shear
                ' Strength" is appended to the translated title.
                System.Windows.Forms.MessageBox.Show(GlobalSettings.Language.Translate("NoDataToGraph", Nothing, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("TR_Graph", Nothing, Nothing, Nothing, Nothing, Nothing) & "Shear Strength", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                bGraphValid = False
            End If
        Catch ex As Exception
            ' Shows the full exception text to the user. The function then returns False, because
            ' bGraphValid was not set before the failure.
            System.Windows.Forms.MessageBox.Show(ex.ToString(), "", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

        Return bGraphValid
    End Function

    'Axisymmetrical Change
    Public Shared Sub iniGraphSVFlux_SWCCNegative(ByVal theModel As SYMENIA.Model.LanroRenModel, ByVal currentStateNumber As Integer, ByVal currentTimestep As Integer, ByVal currentRegionIndex As Integer,
                                                  ByVal strLayer As String,
                                                  ByVal currentSoil As SVSFEModels.Materials.OneSoil, ByVal intStage As Integer,
                                                  ByRef theGraphSource As SYMENIAGraphSource, ByRef RSquared As String)
        ' Draws nothing unless both "vwc" and "uw" are available for this model's system type and
        ' analysis options. In that case the ByRef graph source and RSquared are left untouched.
        If (Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "vwc", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "uw", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))) Then

            ' Order matters: the solver-results curve is added first and the comparison curve
            ' second.
            Dim methodList As New List(Of Materials.SVFlux.SWCC.SWCC_METHOD)
            methodList.Add(Materials.SVFlux.SWCC.SWCC_METHOD.SolverResults_PositiveSuction)
            ' Laboratory-data soils are compared against the interpolated laboratory curve instead
            ' of the raw method. Otherwise, for FEHM, stage 1 is checked for a head initial
            ' condition, and every other case uses the soil's own SWCC method.
            If (currentSoil.SoilSettings_SVFlux.swccMethod = Materials.SVFlux.SWCC.SWCC_METHOD.LaboratoryData) Then
                methodList.Add(Materials.SVFlux.SWCC.SWCC_METHOD.InterpolatedLaboratoryData)
            ElseIf (theModel.SelectedSolver = GlobalSettings.SOLVER.FEHM) Then
                If intStage = 1 Then
                    Dim initialCondition = theModel.svFEModelDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1)

                    ' When stage 1 has no head initial condition, a dedicated NONEIC_FEHM curve
                    ' replaces the soil's method. With any other initial condition type, the
                    ' soil's method is used.
                    If (initialCondition.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE) Then
                        methodList.Add(Materials.SVFlux.SWCC.SWCC_METHOD.NONEIC_FEHM)
                    Else
                        methodList.Add(currentSoil.SoilSettings_SVFlux.swccMethod)
                    End If
                Else
                    methodList.Add(currentSoil.SoilSettings_SVFlux.swccMethod)
                End If
            Else
                methodList.Add(currentSoil.SoilSettings_SVFlux.swccMethod)
            End If
            ' The two empty lists and the fixed "0" and False arguments are the same as in the
            ' positive-suction routine. Only the method list and the last argument, True here,
            ' differ.
            Seep_Graph_SWCC(currentSoil, theGraphSource, methodList, "0", False, theModel, intStage, RSquared, currentTimestep, currentStateNumber, currentRegionIndex, strLayer, New List(Of Double), New List(Of Double), True)
        End If
    End Sub

    'Axisymmetrical Change
    Public Shared Sub iniGraphSVFlux_SWCCPositive(ByVal theModel As SYMENIA.Model.LanroRenModel, ByVal currentStateNumber As Integer, ByVal currentTimestep As Integer, ByVal currentRegionIndex As Integer,
                                                  ByVal strLayer As String,
                                                  ByVal currentSoil As SVSFEModels.Materials.OneSoil, ByVal intStage As Integer,
                                                  ByRef theGraphSource As SYMENIAGraphSource, ByRef RSquared As String)
        ' Uses the same "vwc" and "uw" check as the routine above. The comparison curve here is
        ' always the negative-suction fit, whatever SWCC method the soil uses, and the last
        ' argument to Seep_Graph_SWCC is False.
        If (Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "vwc", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "uw", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))) Then
            Dim methodList As New List(Of Materials.SVFlux.SWCC.SWCC_METHOD)
            methodList.Add(Materials.SVFlux.SWCC.SWCC_METHOD.SolverResults_NegativeSuction)
            methodList.Add(Materials.SVFlux.SWCC.SWCC_METHOD.Fit_NegativeSuction)
            Seep_Graph_SWCC(currentSoil, theGraphSource, methodList, "0", False, theModel, intStage, RSquared, currentTimestep, currentStateNumber, currentRegionIndex, strLayer, New List(Of Double), New List(Of Double), False)
        End If
    End Sub

    'Axisymmetrical Change
    Public Shared Sub iniGraphSVFlux_kNegative(ByVal theModel As SYMENIA.Model.LanroRenModel, ByVal currentStateNumber As Integer, ByVal currentTimestep As Integer, ByVal currentRegionIndex As Integer,
                                               ByVal strLayer As String,
                                               ByVal currentSoil As SVSFEModels.Materials.OneSoil, ByVal intStage As Integer,
                                               ByRef theGraphSource As SYMENIAGraphSource, ByRef RSquared As String)
        ' AndAlso binds tighter than OrElse, so the test reads as (non-axisymmetric and "kx") or
        ' (axisymmetric and "ky") or (axisymmetric and "kr" and "uw"). Only the "kr" path also
        ' requires "uw".
        If (theModel.svFEModelDataSource.SystemType <> SYSTEM_TYPE.AXISMMETRIC) AndAlso (theModel.svFEModelDataSource.SystemType <> SYSTEM_TYPE.AXISMMETRIC) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "kx", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) OrElse
            ((theModel.svFEModelDataSource.SystemType = SYSTEM_TYPE.AXISMMETRIC) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "ky", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) OrElse
            (theModel.svFEModelDataSource.SystemType = SYSTEM_TYPE.AXISMMETRIC) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "kr", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "uw", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))) Then
            ' The two lists are index-aligned: entry i of permMethodList pairs with entry i of
            ' swccMethodList. The solver curve gets SWCC None, while the second curve uses the
            ' soil's own permeability and SWCC methods.
            Dim permMethodList As New List(Of Materials.SVFlux.Permeability.PERM_METHOD)
            Dim swccMethodList As New List(Of Materials.SVFlux.SWCC.SWCC_METHOD)
            permMethodList.Add(Materials.SVFlux.Permeability.PERM_METHOD.SolverResults_PositiveSuction)
            swccMethodList.Add(Materials.SVFlux.SWCC.SWCC_METHOD.None)
            permMethodList.Add(currentSoil.SoilSettings_SVFlux.permMethod)
            swccMethodList.Add(currentSoil.SoilSettings_SVFlux.swccMethod)
            ' Both lists must keep the same length when entries are added, since the callee
            ' receives them side by side. The last argument is True here and False in the positive
            ' routine.
            Seep_Graph_Perm(GlobalSettings.SYMENIA_SOFTWARE.SVFlux, currentSoil, theGraphSource, permMethodList, swccMethodList, False, theModel, intStage, True, RSquared, currentTimestep, currentStateNumber, currentRegionIndex, strLayer, New List(Of Double), New List(Of Double), True)
        End If
    End Sub

    'Axisymmetrical Change
    Public Shared Sub iniGraphSVFlux_kPositive(ByVal theModel As SYMENIA.Model.LanroRenModel, ByVal currentStateNumber As Integer, ByVal currentTimestep As Integer, ByVal currentRegionIndex As Integer,
                                               ByVal strLayer As String,
                                               ByVal currentSoil As SVSFEModels.Materials.OneSoil, ByVal intStage As Integer,
                                               ByRef theGraphSource As SYMENIAGraphSource, ByRef RSquared As String)
        ' Uses the same availability test as the routine above. Non-axisymmetric models need "kx";
        ' axisymmetric models need "ky", or both "kr" and "uw".
        If (theModel.svFEModelDataSource.SystemType <> SYSTEM_TYPE.AXISMMETRIC) AndAlso (theModel.svFEModelDataSource.SystemType <> SYSTEM_TYPE.AXISMMETRIC) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "kx", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) OrElse
            ((theModel.svFEModelDataSource.SystemType = SYSTEM_TYPE.AXISMMETRIC) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "ky", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) OrElse
            (theModel.svFEModelDataSource.SystemType = SYSTEM_TYPE.AXISMMETRIC) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "kr", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "uw", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))) Then
            Dim permMethodList As New List(Of Materials.SVFlux.Permeability.PERM_METHOD)
            Dim swccMethodList As New List(Of Materials.SVFlux.SWCC.SWCC_METHOD)
            ' Both curves are fixed, negative-suction solver results and the negative-suction fit,
            ' and each is paired with SWCC None. The soil's own permeability method is not used
            ' here.
            permMethodList.Add(Materials.SVFlux.Permeability.PERM_METHOD.SolverResults_NegativeSuction)
            swccMethodList.Add(Materials.SVFlux.SWCC.SWCC_METHOD.None)
            permMethodList.Add(Materials.SVFlux.Permeability.PERM_METHOD.Fit_NegativeSuction)
            swccMethodList.Add(Materials.SVFlux.SWCC.SWCC_METHOD.None)
            Seep_Graph_Perm(GlobalSettings.SYMENIA_SOFTWARE.SVFlux, currentSoil, theGraphSource, permMethodList, swccMethodList, False, theModel, intStage, True, RSquared, currentTimestep, currentStateNumber, currentRegionIndex, strLayer, New List(Of Double), New List(Of Double), False)
        End If
    End Sub

    ''' <summary>
    ''' The heat routines accept intStage but do not pass it to Heat_Graph. The stage therefore has
    ''' no effect on these graphs.
    ''' </summary>
    Public Shared Sub iniGraphSVHeat_USAT(ByVal theModel As SYMENIA.Model.LanroRenModel, ByVal currentStateNumber As Integer, ByVal currentTimestep As Integer, ByVal currentRegionIndex As Integer,
                                          ByVal strLayer As String,
                                          ByVal currentSoil As SVSFEModels.Materials.OneSoil, ByVal intStage As Integer,
                                          ByRef theGraphSource As SYMENIAGraphSource, ByRef RSquared As String)
        ' Requires both "Te" and "usat". The solver unfrozen-saturation curve is drawn first, then
        ' the computed unfrozen-saturation curve.
        If (Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "Te", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "usat", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))) Then

            Dim methodList As New List(Of HEAT_GRAPH_TYPE)
            methodList.Add(HEAT_GRAPH_TYPE.SolverResults_UnfrozenSaturation)
            methodList.Add(HEAT_GRAPH_TYPE.UnfrozenSaturation)
            Heat_Graph(currentSoil, theGraphSource, methodList, False, theModel, RSquared, currentTimestep, currentStateNumber, currentRegionIndex, strLayer, New List(Of Double), New List(Of Double))
        End If
    End Sub

    Public Shared Sub iniGraphSVHeat_K(ByVal theModel As SYMENIA.Model.LanroRenModel, ByVal currentStateNumber As Integer, ByVal currentTimestep As Integer, ByVal currentRegionIndex As Integer,
                                       ByVal strLayer As String,
                                       ByVal currentSoil As SVSFEModels.Materials.OneSoil, ByVal intStage As Integer,
                                       ByRef theGraphSource As SYMENIAGraphSource, ByRef RSquared As String)
        ' Uses the same grouping as the permeability test: (non-axisymmetric and "ktx") or
        ' (axisymmetric and "kty") or (axisymmetric and "ktr" and "Te").
        If (theModel.svFEModelDataSource.SystemType <> SYSTEM_TYPE.AXISMMETRIC) AndAlso (theModel.svFEModelDataSource.SystemType <> SYSTEM_TYPE.AXISMMETRIC) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "ktx", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) OrElse
            ((theModel.svFEModelDataSource.SystemType = SYSTEM_TYPE.AXISMMETRIC) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "kty", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) OrElse
            (theModel.svFEModelDataSource.SystemType = SYSTEM_TYPE.AXISMMETRIC) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "ktr", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "Te", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))) Then

            ' The solver thermal-conductivity curve comes first and the computed
            ' thermal-conductivity curve second, following the same order as the other heat
            ' graphs.
            Dim methodList As New List(Of HEAT_GRAPH_TYPE)
            methodList.Add(HEAT_GRAPH_TYPE.SolverResults_ThermalConductivity)
            methodList.Add(HEAT_GRAPH_TYPE.ThermalConductivity)
            Heat_Graph(currentSoil, theGraphSource, methodList, False, theModel, RSquared, currentTimestep, currentStateNumber, currentRegionIndex, strLayer, New List(Of Double), New List(Of Double))
        End If
    End Sub

    Public Shared Sub iniGraphSVHeat_UVWC(ByVal theModel As SYMENIA.Model.LanroRenModel, ByVal currentStateNumber As Integer, ByVal currentTimestep As Integer, ByVal currentRegionIndex As Integer,
                                          ByVal strLayer As String,
                                          ByVal currentSoil As SVSFEModels.Materials.OneSoil, ByVal intStage As Integer,
                                          ByRef theGraphSource As SYMENIAGraphSource, ByRef RSquared As String)
        ' Requires both "Te" and "uvwc" before pairing the solver unfrozen water content with the
        ' computed curve.
        If (Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "Te", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "uvwc", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))) Then
            Dim methodList As New List(Of HEAT_GRAPH_TYPE)
            methodList.Add(HEAT_GRAPH_TYPE.SolverResults_UnfrozenWaterContent)
            methodList.Add(HEAT_GRAPH_TYPE.UnfrozenWaterContent)
            Heat_Graph(currentSoil, theGraphSource, methodList, False, theModel, RSquared, currentTimestep, currentStateNumber, currentRegionIndex, strLayer, New List(Of Double), New List(Of Double))
        End If
    End Sub

    Public Shared Sub iniGraphSVHeat_VHC(ByVal theModel As SYMENIA.Model.LanroRenModel, ByVal currentStateNumber As Integer, ByVal currentTimestep As Integer, ByVal currentRegionIndex As Integer,
                                         ByVal strLayer As String,
                                         ByVal currentSoil As SVSFEModels.Materials.OneSoil, ByVal intStage As Integer,
                                         ByRef theGraphSource As SYMENIAGraphSource, ByRef RSquared As String)
        ' Requires both "Te" and "c" before pairing the solver volumetric heat capacity with the
        ' computed curve.
        If (Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "Te", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "c", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))) Then
            Dim methodList As New List(Of HEAT_GRAPH_TYPE)
            methodList.Add(HEAT_GRAPH_TYPE.SolverResults_VHC)
            methodList.Add(HEAT_GRAPH_TYPE.VHC)
            Heat_Graph(currentSoil, theGraphSource, methodList, False, theModel, RSquared, currentTimestep, currentStateNumber, currentRegionIndex, strLayer, New List(Of Double), New List(Of Double))
        End If
    End Sub


    ''' <summary>
    ''' Unlike the heat routines, this one passes intStage on to Graph_VoidRatio.
    ''' </summary>
    Public Shared Sub iniGraphConsolidation_VR(ByVal theModel As SYMENIA.Model.LanroRenModel, ByVal currentStateNumber As Integer, ByVal currentTimestep As Integer, ByVal currentRegionIndex As Integer,
                                               ByVal strLayer As String,
                                               ByVal currentSoil As SVSFEModels.Materials.OneSoil, ByVal intStage As Integer,
                                               ByRef theGraphSource As SYMENIAGraphSource, ByRef RSquared As String)
        ' The second required variable is not a fixed name. It is whatever name
        ' GetVerificationEffStressVar returns for this model, so the check follows the model's
        ' effective-stress variable.
        If (Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "vr", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), theModel.svFEModelDataSource.GetVerificationEffStressVar(), theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))) Then
            Dim methodList As New List(Of Materials.SVSolid.MODEL_THEORY)
            methodList.Add(Materials.SVSolid.MODEL_THEORY.SolverResults_VoidRatiovsStress)
            ' The comparison curve follows the soil's model type, and the solver
            ' void-ratio-versus-stress results are drawn ahead of it.
            methodList.Add(currentSoil.SoilModelType)
            Graph_VoidRatio(currentSoil, theGraphSource, methodList, False, theModel, intStage, RSquared, currentTimestep, currentStateNumber, currentRegionIndex, strLayer, New List(Of Double), New List(Of Double))
        End If
    End Sub

End Class
End Namespace
