' Estimates water-retention curves for a soil from its index properties through several estimation
' routines, each writing its results onto its own estimation object held by the soil. Each routine
' follows much the same path: read volume-mass properties from SWCCEstimation.Get_VolumeMass,
' check the grain-size or classification inputs it needs, digitize a predicted curve, then score
' it against measured suction and water-content points as 1 − residual/ssTot. All but the Gupta
' routine then pass a normalized curve to Determine_AirEntry_Generic to get an air-entry suction
' and maximum slope. The Sub routines clear their output fields first and set their Predicted flag
' only once digitizing has gone far enough. Control_Prediction differs: it returns the score and
' passes the air-entry value and slope back through ByRef arguments instead of storing them.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials

    Partial Public Class MaterialFittingAndEstimation

        Partial Public Class SWCCMethods
            ''' <summary>
            ''' estimates AEV, Slope, and SSestimation based on control material
            ''' </summary>
            ''' <param name="oneSoil">soil to be predicted</param>
            ''' <param name="AEV">reference to AEV</param>
            ''' <param name="Slope">reference to Slope</param>
            Private Shared Function Control_Prediction(ByVal oneSoil As OneSoil, ByRef voidFactor As Double, ByRef AEV As Double, ByRef Slope As Double) As Double
                ' Returns -1 for a missing soil or estimation object. The same code is used below
                ' for missing or unvalidated grain-size data, absent SoilData and too few measured
                ' points. Missing volume-mass or packing-porosity inputs, or a PTF source that is
                ' neither Unimodal nor Bimodal, return 0 instead, so the two failure groups get
                ' different codes.
                If oneSoil Is Nothing OrElse oneSoil.SeepSWCCEstimationFW Is Nothing Then Return -1.0 ' incorrectly called
                Dim Data_Count_Original As Integer
                Dim Squared_Original As Double

                Dim param_a, param_n, param_m, param_hr, smallest_particle As Double
                Dim param_j, param_k, param_l, bimodal_split As Double
                Dim is_fit As Boolean
                Dim Data_Count_Predicted As Integer

                ' The predicted lists are filled by Predict_SWCC. The original lists receive the
                ' measured values through AddRange, so later work on them does not change the
                ' soil's own lists.
                Dim VWC_Predicted As New List(Of Double)
                Dim Suctions_Predicted As New List(Of Double)
                Dim Suctions_Original As New List(Of Double)
                Dim VWC_Original As New List(Of Double)

                Dim rVoid_Ratio As Double
                Dim rVWC As Double
                Dim rSaturation As Double
                Dim rDry_Density As Double
                Dim rGrav As Double
                Dim rTotal_Density As Double
                Dim rUnit_Weight As Double
                Dim rWater_Content As Double
                Dim rPorosity As Double
                Dim ssTot As Double
                Dim aevSuction, aevVWC, lineIntercept, maxSlope As Double
                ' get the volume mass
                Dim dict As Dictionary(Of String, Double) = SWCCEstimation.Get_VolumeMass(oneSoil, False)
                ' A Nothing dictionary stops the prediction with a message and a return of 0
                ' rather than -1.
                If dict Is Nothing Then
                    MsgBox("Missing Volume-Mass parameters", MsgBoxStyle.Information)
                    Return 0
                End If
                ' Every key read here must be present, because the Dictionary indexer throws
                ' KeyNotFoundException for an absent key.
                rSaturation = dict("saturation")
                rVWC = dict("volumetricwatercontent")
                rPorosity = dict("porosity")
                rVoid_Ratio = dict("voidratio")
                rWater_Content = dict("watercontent")
                rDry_Density = dict("drydensity")
                rTotal_Density = dict("totaldensity")
                rUnit_Weight = dict("unitweight")
                rGrav = dict("specificgravity")

                ' get suggestion for void ratio
                If oneSoil.SeepSWCCEstimationFW.Packing_Porosity Is Nothing OrElse Not Validator.IsValidDouble(oneSoil.SeepSWCCEstimationFW.Packing_Porosity.Value) Then
                    MsgBox("Parameters necessary for prediction are missing", MsgBoxStyle.OkOnly)
                    Return 0
                End If
                ' voidFactor is ByRef. A zero or negative value asks Control_NN for a suggestion,
                ' and that suggestion is written back to the caller. A positive value is used as
                ' given. The packing-porosity check above runs first, so a suggestion is only
                ' sought once that input exists.
                If voidFactor <= 0 Then
                    voidFactor = Control_NN(oneSoil).Value
                End If
                ' The PTF source chooses which fitted grain-size parameter set feeds the
                ' prediction. Unimodal uses agr, ngr, mgr and hrgr. Bimodal uses abi, nbi and mbi
                ' plus jbi, kbi, lbi and the bimodal split. In the unimodal case param_j, param_k,
                ' param_l and bimodal_split keep their default of 0 when passed to Predict_SWCC.
                If oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Source = SWCCEstimation.SWCC_ESTIMATION_FW.FW_PTF_SOURCE.Unimodal Then
                    ' Grain-size data that is missing or not validated for the chosen fit returns
                    ' -1 without a message, unlike the packing-porosity case.
                    If (oneSoil.GrainsizeDistribution Is Nothing) Then Return -1
                    If (oneSoil.GrainsizeDistribution.IsUnimodalValidated = False) Then Return -1
                    param_a = oneSoil.GrainsizeDistribution.agr
                    param_n = oneSoil.GrainsizeDistribution.ngr
                    param_m = oneSoil.GrainsizeDistribution.mgr
                    param_hr = oneSoil.GrainsizeDistribution.hrgr
                    smallest_particle = oneSoil.GrainsizeDistribution.Smallest_Particle_Size
                    is_fit = True
                ElseIf oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Source = SWCCEstimation.SWCC_ESTIMATION_FW.FW_PTF_SOURCE.Bimodal Then
                    If (oneSoil.GrainsizeDistribution Is Nothing) Then Return -1
                    If (oneSoil.GrainsizeDistribution.IsBimodalValidated = False) Then Return -1
                    param_a = oneSoil.GrainsizeDistribution.abi
                    param_n = oneSoil.GrainsizeDistribution.nbi
                    param_m = oneSoil.GrainsizeDistribution.mbi
                    param_j = oneSoil.GrainsizeDistribution.jbi
                    param_k = oneSoil.GrainsizeDistribution.kbi
                    param_l = oneSoil.GrainsizeDistribution.lbi
                    bimodal_split = oneSoil.GrainsizeDistribution.Bimodal_Split
                    param_hr = oneSoil.GrainsizeDistribution.hrbi
                    smallest_particle = oneSoil.GrainsizeDistribution.Smallest_Particle_Size
                    is_fit = True
                End If
                ' is_fit stays False only when the PTF source matched neither branch, which leads
                ' to the message and the final return of 0.
                If (is_fit = True) Then

                    ' Predict_SWCC fills Suctions_Predicted and VWC_Predicted and returns how many
                    ' points it produced. That count, rather than the list lengths, is what the
                    ' residual and air-entry steps below receive.
                    Data_Count_Predicted = SWCCEstimation.Predict_SWCC(oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Source, param_a, param_n, param_m, param_j, param_k, param_l, bimodal_split, param_hr, smallest_particle, rGrav, rDry_Density, rTotal_Density, rSaturation, rVoid_Ratio, rVWC, voidFactor, 50, Suctions_Predicted, VWC_Predicted, oneSoil.SoilUnit)
                    ' Measured data is only required after the prediction has run. Without
                    ' SoilData the result is -1 and AEV and Slope are left as the caller passed
                    ' them.
                    If oneSoil.SoilData Is Nothing Then Return -1
                    Suctions_Original.AddRange(oneSoil.SoilData.VoledUserSuction)
                    VWC_Original.AddRange(oneSoil.SoilData.VoledWater_Content)
                    ' Suction and water-content lists of different lengths cannot be paired point
                    ' by point. The count is therefore forced to 0, which the next guard turns
                    ' into -1.
                    If Suctions_Original.Count = VWC_Original.Count Then
                        Data_Count_Original = Suctions_Original.Count
                    Else
                        Data_Count_Original = 0
                    End If

                    ' Calculate squared residuals
                    If Data_Count_Original <= 2 Then Return -1
                    If (Data_Count_Original > 0) Then
                        ' The score is only computed when CalcSStot gives a positive value.
                        ' Otherwise Squared_Original keeps its default 0, and that 0 is returned
                        ' as the result.
                        ssTot = CalcSStot(VWC_Original, -1)
                        If (ssTot > 0) Then
                            ' Squared_Residual receives the predicted count and curve first and
                            ' the measured count and curve second. The trailing -1 matches the one
                            ' given to CalcSStot.
                            Squared_Original = Squared_Residual(Data_Count_Predicted, Data_Count_Original, Suctions_Predicted, VWC_Predicted, Suctions_Original, VWC_Original, -1)
                            ' Turns the residual into a coefficient of determination. A residual
                            ' of 0.02 with ssTot 0.08 gives 1 − 0.02/0.08 = 0.75, a perfect match
                            ' gives 1, and a residual larger than ssTot gives a negative score.
                            Squared_Original = (1 - Squared_Original / ssTot)
                        End If
                    End If
                    ' Air entry needs more than two predicted points. It runs after scoring, so
                    ' whatever Normalize does to VWC_Predicted cannot reach the fit measure. The
                    ' other routines get the same separation by normalizing a copy.
                    If (Data_Count_Predicted > 2) Then
                        If Normalize(VWC_Predicted, rWater_Content) Then
                            Dim temp_point As New SIMPLE_2D_POINT_D
                            ' AEV and Slope are only overwritten when an air-entry point is found.
                            ' Otherwise the caller's incoming values survive, so an unchanged
                            ' value does not by itself show the estimate succeeded.
                            If Determine_AirEntry_Generic(Data_Count_Predicted, Suctions_Predicted, VWC_Predicted, aevSuction, aevVWC, lineIntercept, maxSlope, temp_point) Then
                                AEV = aevSuction
                                Slope = maxSlope
                            End If
                        End If
                    End If

                    ' A completed prediction returns Squared_Original, which is still 0 if ssTot
                    ' was not positive.
                    Return Squared_Original
                Else
                    MsgBox("Grain-size distribution must first be fit with an equation", MsgBoxStyle.OkOnly)
                End If


                Return 0

            End Function

            ''' <summary>
            ''' Builds a curve from the soil's grain-size dataset with Digi_SWCCAryaGS. It scores
            ''' the curve into Arya_Error and derives Arya_AEV and Arya_Max_Slope from it, storing
            ''' everything on SeepSWCCEstimationAP rather than returning it.
            ''' </summary>
            Private Shared Sub SWCCEstimationAPEstimation(oneSoil As OneSoil)
                If oneSoil Is Nothing OrElse oneSoil.SeepSWCCEstimationAP Is Nothing Then Return 'incorrectly called
                Dim SWCC_Experimental As New List(Of Double)
                Dim WC_Experimental As New List(Of Double)
                Dim ArySWCC_Digitized As New List(Of Double)
                Dim AryWC_Digitized As New List(Of Double)
                Dim ssTot As Double
                Dim SquaredResidual As Double
                Dim DataCount As Integer
                Dim AryDataCount As Integer

                ' reset estimate
                oneSoil.SeepSWCCEstimationAP.Arya_AEV = Nothing
                oneSoil.SeepSWCCEstimationAP.Arya_Max_Slope = Nothing
                oneSoil.SeepSWCCEstimationAP.Arya_Error = Nothing
                oneSoil.SeepSWCCEstimationAP.Arya_Predicted = False

                ' assign values if necessary
                If oneSoil Is Nothing Then Return
                ' A Nothing volume-mass dictionary ends the run silently, with the fields as just
                ' cleared.
                Dim dict As Dictionary(Of String, Double) = SWCCEstimation.Get_VolumeMass(oneSoil, False)
                If dict Is Nothing Then Return

                Dim rSaturation = dict("saturation")
                Dim rVoid_Ratio = dict("voidratio")
                Dim rWat_Cont = dict("watercontent")
                Dim rDry_Density = dict("drydensity")
                Dim rGrav = dict("specificgravity")

                ' see if Arya can be modeled with existing grain-size distribution extracted from PTF
                If oneSoil.GrainsizeDistribution.GSDataset IsNot Nothing AndAlso oneSoil.GrainsizeDistribution.GSDataset.Count > 3 Then
                    ' The default alpha is written back to the soil, so later runs reuse it. An
                    ' alpha that already has a value is left as it is.
                    If oneSoil.SeepSWCCEstimationAP.Arya_Alpha Is Nothing Then
                        oneSoil.SeepSWCCEstimationAP.Arya_Alpha = 1.285 'set to average
                    End If
                    ' Digi_SWCCAryaGS fills the digitized suction and water-content lists and
                    ' returns their point count. That count is passed on to the residual and
                    ' air-entry steps.
                    Dim ArySWCC_DigitizedCount = SWCCEstimation.Digi_SWCCAryaGS(oneSoil, oneSoil.SeepSWCCEstimationAP.Arya_Alpha.Value, rVoid_Ratio, rDry_Density, rGrav, rSaturation, ArySWCC_Digitized, AryWC_Digitized)

                    ' Get experimental data (SWCC_Experimental)
                    DataCount = SWCCEstimation.Get_SWCC_Experimental(oneSoil, SWCC_Experimental, WC_Experimental)
                    ' Scoring needs more than two measured points. With fewer, Arya_Error stays
                    ' Nothing, but the curve and air entry are still produced. The residual call
                    ' is given SWCC_Experimental.Count rather than DataCount.
                    If DataCount > 2 Then
                        AryDataCount = SWCC_Experimental.Count
                        ssTot = CalcSStot(WC_Experimental, -1)
                        If (ssTot > 0) Then
                            SquaredResidual = Squared_Residual(ArySWCC_DigitizedCount, AryDataCount, ArySWCC_Digitized, AryWC_Digitized, SWCC_Experimental, WC_Experimental, -1)
                            SquaredResidual = (1 - SquaredResidual / ssTot)
                            oneSoil.SeepSWCCEstimationAP.Arya_Error = SquaredResidual
                        End If
                    Else
                        oneSoil.SeepSWCCEstimationAP.Arya_Error = Nothing
                    End If

                    ' Air entry works on a copy of the digitized water contents, so
                    ' AryWC_Digitized, the list scored above, is not the list handed to Normalize.
                    Dim newAryWC_Digitized = New List(Of Double)(AryWC_Digitized)
                    If ArySWCC_DigitizedCount > 2 Then
                        ' Normalization uses the water content from the volume-mass dictionary. A
                        ' False result leaves Arya_AEV and Arya_Max_Slope as Nothing from the
                        ' reset.
                        If Normalize(ArySWCC_DigitizedCount, newAryWC_Digitized, rWat_Cont) Then
                            Dim temp_point As New SIMPLE_2D_POINT_D
                            Dim aevSuction, aevVWC As Double
                            Dim lineIntercept, maxSlope As Double
                            If Determine_AirEntry_Generic(ArySWCC_DigitizedCount, ArySWCC_Digitized, newAryWC_Digitized, aevSuction, aevVWC, lineIntercept, maxSlope, temp_point) Then
                                oneSoil.SeepSWCCEstimationAP.Arya_AEV = aevSuction
                                oneSoil.SeepSWCCEstimationAP.Arya_Max_Slope = maxSlope
                            Else
                                oneSoil.SeepSWCCEstimationAP.Arya_AEV = Nothing
                                oneSoil.SeepSWCCEstimationAP.Arya_Max_Slope = Nothing
                            End If
                        End If
                    End If
                    ' Arya_Predicted is set once a curve was built, even if it had too few points
                    ' for air entry or there was no measured data to score against.
                    oneSoil.SeepSWCCEstimationAP.Arya_Predicted = True
                Else
                    ErrorMsg.Add(GlobalSettings.Language.Translate("TR_MoreThan3GrainsizeData", Nothing, Nothing, Nothing, Nothing, Nothing))
                End If
            End Sub

            ''' <summary>
            ''' based on Aubertin 2003
            ''' </summary>
            Private Shared Sub SWCCEstimationAEstimation(oneSoil As OneSoil)
                ' Results go to SeepSWCCEstimationA. The outputs are cleared first so that any
                ' early return, including the dictionary check, leaves them empty with
                ' Aubertin_Predicted False.
                If oneSoil Is Nothing OrElse oneSoil.SeepSWCCEstimationA Is Nothing Then Return 'not called correctly
                Dim SWCC_Experimental As New List(Of Double)
                Dim WC_Experimental As New List(Of Double)
                Dim ssTot As Double
                Dim SquaredResidual As Double
                Dim DataCount As Integer
                Dim AubDataCount As Integer

                ' reset estimate
                oneSoil.SeepSWCCEstimationA.Aubertin_AEV = Nothing
                oneSoil.SeepSWCCEstimationA.Aubertin_Error = Nothing
                oneSoil.SeepSWCCEstimationA.Aubertin_Max_Slope = Nothing
                oneSoil.SeepSWCCEstimationA.Aubertin_Predicted = False

                Dim AubSWCC_Digitized As New List(Of Double)
                Dim AubWC_Digitized As New List(Of Double)
                ' assign values if necessary
                If oneSoil Is Nothing Then Return
                Dim dict As Dictionary(Of String, Double) = SWCCEstimation.Get_VolumeMass(oneSoil, False)
                If dict Is Nothing Then Return

                Dim rPorosity = dict("porosity")
                Dim rVoid_Ratio = dict("voidratio")
                Dim rDry_Density = dict("drydensity")


                Dim validPredict = False
                Dim rD10 As Double
                Dim rD60 As Double
                Dim rLL As Double
                ' see if Aubertin can be modeled with valid values of D10 and D60 and Liquid Limit
                If oneSoil.SeepSWCCEstimationA.Aubertin_Method = SWCCEstimation.SWCC_ESTIMATION_A.AUBERTIN_METHOD_TYPE.AUBERTIN_FOR_GRANULAR_MATERIALS Then
                    If (oneSoil.GrainsizeDistribution.IsDiameterValidated) Then
                        rD10 = oneSoil.GrainsizeDistribution.D10
                        rD60 = oneSoil.GrainsizeDistribution.D60
                        validPredict = True
                    End If
                ElseIf oneSoil.SeepSWCCEstimationA.Aubertin_Method = SWCCEstimation.SWCC_ESTIMATION_A.AUBERTIN_METHOD_TYPE.AUBERTIN_FOR_PLASTIC_MATERIALS Then
                    If oneSoil.Classification.Validated Then
                        rLL = oneSoil.Classification.Liquid_Limit.Value
                        validPredict = True
                    End If
                End If

                If validPredict Then
                    Dim AEV As Double
                    Dim param_a_aub As Double
                    Dim param_b_aub As Double
                    Dim param_m_aub As Double
                    Dim plasticity_index As Double
                    Dim residual_suction As Double
                    Dim residual_vwc As Double
                    Dim AubSWCCCount As Integer
                    ' Digi_Aubertin supplies the AEV, the curve parameters, residual suction,
                    ' residual water content and plasticity index through its arguments. Only when
                    ' it returns True does Digi_SWCC_Aubertin digitize the curve and return its
                    ' point count.
                    If SWCCEstimation.Digi_Aubertin(oneSoil.SeepSWCCEstimationA.Aubertin_Method, rPorosity, rDry_Density, rVoid_Ratio, rLL, rD10, rD60, AEV, param_a_aub, param_m_aub, residual_suction, residual_vwc, plasticity_index, param_b_aub, oneSoil.SoilUnit) Then
                        AubSWCCCount = SWCCEstimation.Digi_SWCC_Aubertin(oneSoil.SeepSWCCEstimationA.Aubertin_Method, residual_suction, residual_vwc, plasticity_index, AEV, param_a_aub, param_b_aub, param_m_aub, rPorosity, rDry_Density, AubSWCC_Digitized, AubWC_Digitized, oneSoil.SoilUnit)

                        ' Get experimental data (SWCC_Experimental)
                        DataCount = SWCCEstimation.Get_SWCC_Experimental(oneSoil, SWCC_Experimental, WC_Experimental)
                        ' Fewer than three measured points leave Aubertin_Error Nothing. Otherwise
                        ' the 1 − residual/ssTot score is stored when ssTot is positive.
                        If DataCount > 2 Then
                            AubDataCount = SWCC_Experimental.Count
                            ssTot = CalcSStot(WC_Experimental, -1)
                            If (ssTot > 0) Then
                                SquaredResidual = Squared_Residual(AubSWCCCount, AubDataCount, AubSWCC_Digitized, AubWC_Digitized, SWCC_Experimental, WC_Experimental, -1)
                                SquaredResidual = (1 - SquaredResidual / ssTot)
                                oneSoil.SeepSWCCEstimationA.Aubertin_Error = SquaredResidual
                            End If
                        Else
                            oneSoil.SeepSWCCEstimationA.Aubertin_Error = Nothing
                        End If

                        Dim newAubWC_Digitized = New List(Of Double)(AubWC_Digitized)
                        If AubSWCCCount > 2 Then
                            ' Unlike the other routines, normalization here uses satVWC from the
                            ' soil's general settings rather than the volume-mass water content.
                            If Normalize(AubSWCCCount, newAubWC_Digitized, oneSoil.SoilSettings_General.satVWC) Then
                                Dim temp_point As New SIMPLE_2D_POINT_D
                                Dim aevSuction, aevVWC As Double
                                Dim lineIntercept, maxSlope As Double
                                If Determine_AirEntry_Generic(AubSWCCCount, AubSWCC_Digitized, newAubWC_Digitized, aevSuction, aevVWC, lineIntercept, maxSlope, temp_point) Then
                                    oneSoil.SeepSWCCEstimationA.Aubertin_AEV = aevSuction
                                    oneSoil.SeepSWCCEstimationA.Aubertin_Max_Slope = maxSlope
                                Else
                                    oneSoil.SeepSWCCEstimationA.Aubertin_AEV = Nothing
                                    oneSoil.SeepSWCCEstimationA.Aubertin_Max_Slope = Nothing
                                End If
                            End If

                        End If
                        ' Aubertin_Predicted becomes True whenever Digi_Aubertin succeeded,
                        ' whatever the outcome of the error and air-entry steps.
                        oneSoil.SeepSWCCEstimationA.Aubertin_Predicted = True
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Produces only a curve and its fit score. Gupta_Error and Gupta_Predicted are its
            ''' only outputs, and no air-entry value or slope is derived.
            ''' </summary>
            Private Shared Sub SWCCEstimationGLEstimation(oneSoil As OneSoil)
                If oneSoil Is Nothing OrElse oneSoil.SeepSWCCEstimationGL Is Nothing Then Return 'incorrectly called
                Dim list_v As New List(Of Double)
                Dim SWCC_Experimental As New List(Of Double)
                Dim WC_Experimental As New List(Of Double)
                Dim GuptaWC_Digitized As New List(Of Double)
                Dim GuptaSWCC_Digitized As New List(Of Double)
                Dim SquaredResidual As Double
                Dim GuptDataCount As Integer
                Dim DataCount_Original As Integer

                ' reset estimate
                oneSoil.SeepSWCCEstimationGL.Gupta_Error = Nothing
                oneSoil.SeepSWCCEstimationGL.Gupta_Predicted = False

                If oneSoil Is Nothing Then Return
                Dim dict As Dictionary(Of String, Double) = SWCCEstimation.Get_VolumeMass(oneSoil, False)
                If dict Is Nothing Then Return

                ' Unit weight is the only volume-mass value passed to Digi_SWCCGupta.
                Dim rUnit_Weight = dict("unitweight")


                Dim rClayPercent As Double
                Dim rSiltPercent As Double
                Dim rOMC As Double
                ' see if Gupta can be modeled with valid grariaon values
                If (oneSoil.GrainsizeDistribution.IsUSDAPercentageValidated) Then
                    rClayPercent = oneSoil.GrainsizeDistribution.USDA_Percent_Clay
                    rSiltPercent = oneSoil.GrainsizeDistribution.USDA_Percent_Silt
                    Dim rSandPercent = oneSoil.GrainsizeDistribution.USDA_Percent_Sand
                    Dim rCoarsePercent = oneSoil.GrainsizeDistribution.USDA_Percent_Coarse
                    rOMC = oneSoil.GrainsizeDistribution.Percent_Organic
                    Dim GuptaSWCCCount = SWCCEstimation.Digi_SWCCGupta(rSandPercent, rSiltPercent, rClayPercent, rOMC, rUnit_Weight, GuptaSWCC_Digitized, GuptaWC_Digitized)
                    ' Success is judged only by the digitized point count. A zero count leaves
                    ' Gupta_Predicted False and skips scoring.
                    oneSoil.SeepSWCCEstimationGL.Gupta_Predicted = GuptaSWCCCount > 0
                    If oneSoil.SeepSWCCEstimationGL.Gupta_Predicted Then
                        DataCount_Original = SWCCEstimation.Get_SWCC_Experimental(oneSoil, SWCC_Experimental, WC_Experimental)
                        ' Scoring needs more than two measured points and a positive CalcSStot
                        ' result, held here in slot. The stored value is the same 1 −
                        ' residual/slot score.
                        If DataCount_Original > 2 Then
                            GuptDataCount = SWCC_Experimental.Count
                            Dim slot = CalcSStot(WC_Experimental, -1)
                            If (slot > 0) Then
                                SquaredResidual = Squared_Residual(GuptaSWCCCount, GuptDataCount, GuptaSWCC_Digitized, GuptaWC_Digitized, SWCC_Experimental, WC_Experimental, -1)
                                SquaredResidual = (1 - SquaredResidual / slot)
                                oneSoil.SeepSWCCEstimationGL.Gupta_Error = SquaredResidual
                            End If
                        Else
                            oneSoil.SeepSWCCEstimationGL.Gupta_Error = Nothing
                        End If
                    End If
                Else
                    ErrorMsg.Add(GlobalSettings.Language.Translate("TR_USDAPercentageValidated", Nothing, Nothing, Nothing, Nothing, Nothing))
                End If
            End Sub

            ''' <summary>
            ''' Fits a BrooksAndCorey-method curve from sand and clay percentages and porosity. It
            ''' stores the bubbling pressure, lambda, fit score, air-entry value and maximum slope
            ''' on SeepSWCCEstimationR.
            ''' </summary>
            Private Shared Sub SWCCEstimationREstimation(oneSoil As OneSoil)
                If oneSoil Is Nothing OrElse oneSoil.SeepSWCCEstimationR Is Nothing Then Return 'incorrectly called
                Dim SWCC_Experimental As New List(Of Double)
                Dim WC_Experimental As New List(Of Double)
                Dim ssTot As Double
                Dim SquaredResidual As Double
                Dim DataCount As Integer
                Dim RawlsDataCount As Integer

                ' reset estimate
                oneSoil.SeepSWCCEstimationR.Rawls_AEV = Nothing
                oneSoil.SeepSWCCEstimationR.Rawls_Bubbling_Press = Nothing
                oneSoil.SeepSWCCEstimationR.Rawls_Error = Nothing
                oneSoil.SeepSWCCEstimationR.Rawls_Lambda = Nothing
                oneSoil.SeepSWCCEstimationR.Rawls_Max_Slope = Nothing
                oneSoil.SeepSWCCEstimationR.Rawls_Predicted = False

                Dim RawlsSWCC_Digitized As New List(Of Double)
                Dim RawlsWC_Digitized As New List(Of Double)

                ' assign values if necessary
                If oneSoil Is Nothing Then Return
                Dim dict As Dictionary(Of String, Double) = SWCCEstimation.Get_VolumeMass(oneSoil, False)
                If dict Is Nothing Then Return

                Dim rPorosity = dict("porosity")

                Dim rWater_Cont As Double = dict("watercontent")
                Dim rBubbling_Pressure As Double
                Dim rLambda As Double
                Dim rResidual_VWC As Double
                ' see if Rawls can be modeled with valid percentages of grain-size
                If (oneSoil.GrainsizeDistribution.IsUSDAPercentageValidated) Then
                    Dim rSand_Percent = oneSoil.GrainsizeDistribution.USDA_Percent_Sand
                    Dim rClay_Percent = oneSoil.GrainsizeDistribution.USDA_Percent_Clay

                    ' Digi_Rawls supplies the bubbling pressure, lambda and residual water
                    ' content. Only when it returns True are these digitized by Digi_SWCC with the
                    ' BrooksAndCorey method.
                    If SWCCEstimation.Digi_Rawls(rSand_Percent, rClay_Percent, rPorosity, rBubbling_Pressure, rLambda, rResidual_VWC, oneSoil.SoilUnit) Then
                        Dim RawlsSWCC_DigitizedCount = SWCCEstimation.Digi_SWCC(rWater_Cont, rBubbling_Pressure, rLambda, rResidual_VWC, Nothing, SWCC.SWCC_METHOD.BrooksAndCorey, RawlsSWCC_Digitized, RawlsWC_Digitized, oneSoil.SoilUnit)
                        ' Bubbling pressure and lambda are stored only when the curve has points.
                        ' Scoring and Rawls_Predicted below still run even when the count is zero.
                        If RawlsSWCC_DigitizedCount > 0 Then
                            oneSoil.SeepSWCCEstimationR.Rawls_Bubbling_Press = rBubbling_Pressure
                            oneSoil.SeepSWCCEstimationR.Rawls_Lambda = rLambda
                        End If

                        ' Get experimental data (SWCC_Experimental)
                        DataCount = SWCCEstimation.Get_SWCC_Experimental(oneSoil, SWCC_Experimental, WC_Experimental)
                        ' Fewer than three measured points leave Rawls_Error Nothing. A
                        ' non-positive ssTot also leaves it unset.
                        If DataCount > 2 Then
                            RawlsDataCount = SWCC_Experimental.Count
                            ssTot = CalcSStot(WC_Experimental, -1)
                            If (ssTot > 0) Then
                                SquaredResidual = Squared_Residual(RawlsSWCC_DigitizedCount, RawlsDataCount, RawlsSWCC_Digitized, RawlsWC_Digitized, SWCC_Experimental, WC_Experimental, -1)
                                SquaredResidual = (1 - SquaredResidual / ssTot)
                                oneSoil.SeepSWCCEstimationR.Rawls_Error = SquaredResidual
                            End If
                        Else
                            oneSoil.SeepSWCCEstimationR.Rawls_Error = Nothing
                        End If

                        Dim newRawlsWC_Digitized = New List(Of Double)(RawlsWC_Digitized)
                        If RawlsSWCC_DigitizedCount > 2 Then
                            ' Normalization uses a copy of the digitized water contents and the
                            ' volume-mass water content. A False result, or no air-entry point,
                            ' leaves Rawls_AEV and Rawls_Max_Slope Nothing.
                            If Normalize(RawlsSWCC_DigitizedCount, newRawlsWC_Digitized, rWater_Cont) Then

                                Dim temp_point As New SIMPLE_2D_POINT_D
                                Dim aevSuction, aevVWC As Double
                                Dim lineIntercept, maxSlope As Double
                                If Determine_AirEntry_Generic(RawlsSWCC_DigitizedCount, RawlsSWCC_Digitized, newRawlsWC_Digitized, aevSuction, aevVWC, lineIntercept, maxSlope, temp_point) Then
                                    oneSoil.SeepSWCCEstimationR.Rawls_AEV = aevSuction
                                    oneSoil.SeepSWCCEstimationR.Rawls_Max_Slope = maxSlope
                                Else
                                    oneSoil.SeepSWCCEstimationR.Rawls_AEV = Nothing
                                    oneSoil.SeepSWCCEstimationR.Rawls_Max_Slope = Nothing
                                End If
                            End If
                        End If
                        ' Set whenever Digi_Rawls succeeded, even if the digitized curve was
                        ' empty.
                        oneSoil.SeepSWCCEstimationR.Rawls_Predicted = True
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Fits a vanGenuchten-method curve from USDA coarse, sand, silt and clay percentages
            ''' and organic content. It stores the parameters, residual water content, fit score,
            ''' air-entry value and slope on SeepSWCCEstimationS.
            ''' </summary>
            Private Shared Sub SWCCEstimationSEstimation(oneSoil As OneSoil)
                If oneSoil Is Nothing OrElse oneSoil.SeepSWCCEstimationS Is Nothing Then Return 'incorrectly called
                Dim SWCC_Experimental As New List(Of Double)
                Dim WC_Experimental As New List(Of Double)
                Dim ssTot As Double
                Dim SquaredResidual As Double
                Dim DataCount As Integer
                Dim ScheinDataCount As Integer
                Dim ScheinSWCC_Digitized As New List(Of Double)
                Dim ScheinVWC_Digitized As New List(Of Double)
                Dim param_mvg As Double
                Dim residual_wc, param_avg, param_nvg As Double

                ' reset estimate
                oneSoil.SeepSWCCEstimationS.Scheinost_AEV = Nothing
                oneSoil.SeepSWCCEstimationS.Scheinost_avg = Nothing
                oneSoil.SeepSWCCEstimationS.Scheinost_Error = Nothing
                oneSoil.SeepSWCCEstimationS.Scheinost_Max_Slope = Nothing
                oneSoil.SeepSWCCEstimationS.Scheinost_mvg = Nothing
                oneSoil.SeepSWCCEstimationS.Scheinost_nvg = Nothing
                oneSoil.SeepSWCCEstimationS.Scheinost_Predicted = False
                oneSoil.SeepSWCCEstimationS.Scheinost_Residual_WC = Nothing

                ' assign values if necessary
                If oneSoil Is Nothing Then Return
                Dim dict As Dictionary(Of String, Double) = SWCCEstimation.Get_VolumeMass(oneSoil, False)
                If dict Is Nothing Then Return


                Dim rWater_Cont = dict("watercontent")

                Dim rClay_Percent As Double
                Dim rSand_Percent As Double
                Dim rSilt_Percent As Double
                Dim rOMC As Double

                ' see if Scheinost can be modeled with valid grain-size
                If Not oneSoil.GrainsizeDistribution Is Nothing Then
                    If (oneSoil.GrainsizeDistribution.IsUSDAPercentageValidated) Then
                        rClay_Percent = oneSoil.GrainsizeDistribution.USDA_Percent_Clay
                        rSand_Percent = oneSoil.GrainsizeDistribution.USDA_Percent_Sand
                        rSilt_Percent = oneSoil.GrainsizeDistribution.USDA_Percent_Silt
                        Dim rCoarsePercent = oneSoil.GrainsizeDistribution.USDA_Percent_Coarse
                        rOMC = oneSoil.GrainsizeDistribution.Percent_Organic
                        If SWCCEstimation.Digi_Scheinost(rCoarsePercent, rSand_Percent, rSilt_Percent, rClay_Percent, rOMC, residual_wc, param_avg, param_nvg, param_mvg) Then
                            ' The residual water content from Digi_Scheinost is divided by the
                            ' volume-mass water content, and that ratio is what gets digitized and
                            ' stored. For example, 0.05 with a water content of 0.40 becomes
                            ' 0.125. A water content of 0 gives Infinity or NaN under Double
                            ' division rather than an exception.
                            residual_wc = residual_wc / rWater_Cont
                            Dim ScheinSWCC_DigitizedCount = SWCCEstimation.Digi_SWCC(rWater_Cont, param_avg, param_nvg, param_mvg, residual_wc, SWCC.SWCC_METHOD.vanGenuchten, ScheinSWCC_Digitized, ScheinVWC_Digitized, oneSoil.SoilUnit)
                            ' The parameters are kept only for a non-empty curve. Scoring and
                            ' Scheinost_Predicted still proceed when the count is zero.
                            If ScheinSWCC_DigitizedCount > 0 Then
                                ' save for use when computing error
                                oneSoil.SeepSWCCEstimationS.Scheinost_avg = param_avg
                                oneSoil.SeepSWCCEstimationS.Scheinost_nvg = param_nvg
                                oneSoil.SeepSWCCEstimationS.Scheinost_mvg = param_mvg
                                oneSoil.SeepSWCCEstimationS.Scheinost_Residual_WC = residual_wc
                            End If

                            ' Get experimental data (SWCC_Experimental)
                            DataCount = SWCCEstimation.Get_SWCC_Experimental(oneSoil, SWCC_Experimental, WC_Experimental)
                            ' Needs more than two measured points and a positive ssTot, the same
                            ' as the other routines. Otherwise Scheinost_Error stays Nothing.
                            If DataCount > 2 Then
                                ScheinDataCount = SWCC_Experimental.Count
                                ssTot = CalcSStot(WC_Experimental, -1)
                                If (ssTot > 0) Then
                                    SquaredResidual = Squared_Residual(ScheinSWCC_DigitizedCount, ScheinDataCount, ScheinSWCC_Digitized, ScheinVWC_Digitized, SWCC_Experimental, WC_Experimental, -1)
                                    SquaredResidual = (1 - SquaredResidual / ssTot)
                                    oneSoil.SeepSWCCEstimationS.Scheinost_Error = SquaredResidual
                                End If
                            Else
                                oneSoil.SeepSWCCEstimationS.Scheinost_Error = Nothing
                            End If

                            Dim newScheinVWC_Digitized = New List(Of Double)(ScheinVWC_Digitized)
                            If ScheinSWCC_DigitizedCount > 2 Then
                                ' Air entry uses a copy of the digitized water contents,
                                ' normalized with the same water content used in the residual
                                ' division above.
                                If Normalize(ScheinSWCC_DigitizedCount, newScheinVWC_Digitized, rWater_Cont) Then

                                    Dim temp_point As New SIMPLE_2D_POINT_D
                                    Dim aevSuction, aevVWC As Double
                                    Dim lineIntercept, maxSlope As Double
                                    If Determine_AirEntry_Generic(ScheinSWCC_DigitizedCount, ScheinSWCC_Digitized, newScheinVWC_Digitized, aevSuction, aevVWC, lineIntercept, maxSlope, temp_point) Then
                                        oneSoil.SeepSWCCEstimationS.Scheinost_AEV = aevSuction
                                        oneSoil.SeepSWCCEstimationS.Scheinost_Max_Slope = maxSlope
                                    Else
                                        oneSoil.SeepSWCCEstimationS.Scheinost_AEV = Nothing
                                        oneSoil.SeepSWCCEstimationS.Scheinost_Max_Slope = Nothing

                                    End If
                                End If
                            End If
                            ' Set whenever Digi_Scheinost succeeded, whether or not the error and
                            ' air-entry values could be found.
                            oneSoil.SeepSWCCEstimationS.Scheinost_Predicted = True
                        End If

                    End If
                End If

            End Sub


        End Class

    End Class


End Namespace
