' Estimates a soil's water characteristic curve (SWCC) with the method the caller picks, and
' stores the results on the soil's per-method estimation objects. Calc_SWCC_ESTIMATION is the
' entry point and hands each estimation type to its own routine. For the Peltatra-Wilson branch, a
' packing porosity is either taken from the soil or predicted by Control_NN, which feeds scaled
' soil properties through the fixed network in nnfire2. That porosity drives a predicted curve,
' which is scored against the measured points. The curve is then normalized so an air-entry value
' and a maximum slope can be read from it. Control_Train_curve instead searches for the porosity
' whose prediction best matches the measured data, and writes it into the same Packing_Porosity
' field.
Imports SYMENIA.APSimFlux
Imports SYMENIA.APSimHeat
Imports SYMENIA.APSimOption
Imports SYMENIA.APSimSoil
Imports SYMENIA.APSimSolute
Imports SYMENIA.CSVM
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels.Contact
Imports SYMENIA.SVSFEModels.Gauss
Imports SYMENIA.SVSFEModels.Gauss.SphereAndEllipsoid
Imports SYMENIA.SYMENIAUtilities


Namespace SVSFEModels.Materials
Partial Public Class MaterialFittingAndEstimation

#Region "Variables"

#End Region


#Region "Methods"


    Partial Public Class SWCCMethods

#Region "Variables"


#End Region



#Region "Estimations SWCC"

        ''' <summary>
        ''' Returns True only when the chosen method needs no computation, or when its routine sets
        ''' that method's predicted flag. Each estimation method reads and writes its own sub-object
        ''' on oneSoil, so the caller must create that sub-object before asking for the method.
        ''' </summary>
        Public Shared Function Calc_SWCC_ESTIMATION(ByVal oneSoil As OneSoil, ByRef objSYMENIAModel As LanroRenModel, ByVal EsitmationType As SVFlux.SWCCEstimation.SWCC_ESTIMATION) As Boolean

            '-- check the inputs
            If oneSoil Is Nothing Then
                ' A missing soil is reported as failure rather than raising an error.
                Return False
            End If


            ' Each pedotransfer branch follows one pattern: when the matching sub-object exists,
            ' run its estimation, then return the flag that the estimation left on that same
            ' sub-object. When the sub-object is Nothing, the Case falls out of the Select and
            ' reaches the final Return False.
            Select Case EsitmationType
                ' Experimental data is used as entered, so there is nothing to estimate and the
                ' request counts as successful.
                Case SVFlux.SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL
                    Return True
                Case SVFlux.SWCCEstimation.SWCC_ESTIMATION.ARYA_AND_PARIS_PTF
                    ' The flag returned below is read after the estimation has run, so it reflects
                    ' this run and not an earlier one.
                    If oneSoil.SeepSWCCEstimationAP IsNot Nothing Then
                        SWCCEstimationAPEstimation(oneSoil)
                        Return oneSoil.SeepSWCCEstimationAP.Arya_Predicted
                    End If
                Case SVFlux.SWCCEstimation.SWCC_ESTIMATION.AUBERTIN_PTF
                    If oneSoil.SeepSWCCEstimationA IsNot Nothing Then
                        SWCCEstimationAEstimation(oneSoil)
                        Return oneSoil.SeepSWCCEstimationA.Aubertin_Predicted
                    End If
                Case SVFlux.SWCCEstimation.SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
                    ' The Peltatra-Wilson routine clears Peltatra_PTF_Predict before it validates
                    ' anything, so any early exit inside it makes this branch return False.
                    If oneSoil.SeepSWCCEstimationFW IsNot Nothing Then

                        SWCCEstimationFWEstimation(oneSoil)
                        Return oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Predict

                    End If
                Case SVFlux.SWCCEstimation.SWCC_ESTIMATION.GUPTA_AND_LARSON_PTF
                    If oneSoil.SeepSWCCEstimationGL IsNot Nothing Then
                        SWCCEstimationGLEstimation(oneSoil)
                        Return oneSoil.SeepSWCCEstimationGL.Gupta_Predicted
                    End If
                Case SVFlux.SWCCEstimation.SWCC_ESTIMATION.RAWLS_PTF
                    If oneSoil.SeepSWCCEstimationR IsNot Nothing Then
                        SWCCEstimationREstimation(oneSoil)
                        Return oneSoil.SeepSWCCEstimationR.Rawls_Predicted
                    End If
                Case SVFlux.SWCCEstimation.SWCC_ESTIMATION.SCHEINOST_PTF
                    If oneSoil.SeepSWCCEstimationS IsNot Nothing Then
                        SWCCEstimationSEstimation(oneSoil)
                        Return oneSoil.SeepSWCCEstimationS.Scheinost_Predicted
                    End If
                Case SVFlux.SWCCEstimation.SWCC_ESTIMATION.TYLER_PTF
                    If oneSoil.SeepSWCCEstimationT IsNot Nothing Then
                        SWCCEstimationTEstimation(oneSoil)
                        Return oneSoil.SeepSWCCEstimationT.Tyler_Predicted
                    End If
                ' Neither this branch nor the Torres branch returns inside its Case, so after
                ' Control_Peltatra_Zapata or Control_Peltatra_Torres runs, execution reaches the
                ' final Return False. Both calls are made only when SeepSoilFX exists, and both
                ' pass an empty string as the third argument.
                Case SVFlux.SWCCEstimation.SWCC_ESTIMATION.ZAPATA
                    If oneSoil.SeepSoilFX IsNot Nothing Then
                        Control_Peltatra_Zapata(oneSoil, objSYMENIAModel, "")
                    End If
                Case SVFlux.SWCCEstimation.SWCC_ESTIMATION.TORRES
                    If oneSoil.SeepSoilFX IsNot Nothing Then
                        Control_Peltatra_Torres(oneSoil, objSYMENIAModel, "")
                    End If
                Case SVFlux.SWCCEstimation.SWCC_ESTIMATION.USER_INPUT
                    Return True
                Case SVFlux.SWCCEstimation.SWCC_ESTIMATION.VEREECKEN_PTF
                    If oneSoil.SeepSWCCEstimationV IsNot Nothing Then
                        SWCCEstimationVEstimation(oneSoil)
                        Return oneSoil.SeepSWCCEstimationV.Vereecken_Predicted
                    End If
                ' These named curve sets, like user input, need no estimation here and are
                ' accepted as they are.
                Case SVFlux.SWCCEstimation.SWCC_ESTIMATION.TOUCHET, SVFlux.SWCCEstimation.SWCC_ESTIMATION.COLUMBIA, SVFlux.SWCCEstimation.SWCC_ESTIMATION.YOLO, SVFlux.SWCCEstimation.SWCC_ESTIMATION.GUELPH, SVFlux.SWCCEstimation.SWCC_ESTIMATION.GUELPH_WETTING, SVFlux.SWCCEstimation.SWCC_ESTIMATION.SUPERSITION
                    Return True
                Case Else
                    Return False
            End Select

            ' Reached when a branch's required sub-object is missing, and after the Zapata and
            ' Torres branches.
            Return False

        End Function

        ''' <summary>
        ''' Runs the Peltatra-Wilson estimate. The chain is: volume-mass properties and packing
        ''' porosity, then grain-size curve parameters, then a predicted curve, then a fit score
        ''' against the measured points, then an air-entry value from the normalized curve. Results
        ''' go only to SeepSWCCEstimationFW. Peltatra_PTF_Predict ends up True only when every stage
        ''' succeeds.
        ''' </summary>
        Private Shared Sub SWCCEstimationFWEstimation(ByVal oneSoil As OneSoil)

            If oneSoil Is Nothing Then
                Exit Sub
            End If
            If oneSoil.SeepSWCCEstimationFW Is Nothing Then
                Exit Sub
            End If


            '----------------------------------------------------------------------------------------

            Dim a_Small As Double
            Dim n_Small As Double
            Dim m_Small As Double
            Dim h_Small As Double

            Dim bi_Split As Double
            Dim sum_Small_Percent As Double
            Dim sum_Large_Percent As Double
            Dim sum_Small_Log_Percent As Double

            Dim D15 As Double

            Dim Grav_Specific As Double
            Dim Dry_Dens As Double
            Dim Tot_Dens As Double
            Dim Sat As Double
            Dim Void_Rat As Double
            Dim VWC As Double
            Dim Water_Content As Double
            Dim Packing_Porosity As Double

            Dim Predicted_AEV As Double
            Dim Predicted_Exponent As Double
            Dim Predicted_maxSlope As Double
            Dim AirEntry_Fit_Error As Double

            Dim Error_Squared_minimum As Double
            Dim Sum_of_Squares_Original As Double

            Dim Volumetric_Water_Content As New List(Of Double)
            Dim Suction_Suction As New List(Of Double)

            Dim Number_of_Fitted_Points As Integer

            Dim soil_data_suction As New List(Of Double)
            Dim soil_data_water_content As New List(Of Double)

            Dim fit_suction As List(Of Double)


            ' The outputs are cleared first, so any later Exit Sub leaves Predict False and no
            ' stale air-entry value, slope or error from an earlier run.
            oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_AEV = Nothing
            oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Error = Nothing
            oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Max_Slope = Nothing
            oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Predict = False

            If oneSoil IsNot Nothing Then
                If oneSoil.HasVolumeMass Then
                    ' Every volume-mass property read below is used only after
                    ' VolumeMessCalcValidated accepts the soil. Without volume-mass data nothing
                    ' further is computed, and the outputs stay cleared.
                    If VolumeMassCalculator.VolumeMessCalcValidated(oneSoil) Then

                        Grav_Specific = oneSoil.SoilSettings_General.SpecificGravity
                        Dry_Dens = oneSoil.SoilSettings_General.DryDensity
                        Tot_Dens = oneSoil.SoilSettings_General.TotalDensity
                        Sat = oneSoil.SoilSettings_General.Saturation
                        Void_Rat = oneSoil.SoilSettings_General.VoidRatio
                        VWC = oneSoil.SoilSettings_General.VolumetricWaterContent
                        Water_Content = oneSoil.SoilSettings_General.WaterContent


                        ' An existing porosity is kept as it is, so a value written by
                        ' Control_Train_curve or by an earlier run takes priority over a fresh
                        ' network prediction.
                        If Not oneSoil.SeepSWCCEstimationFW.Packing_Porosity Is Nothing Then

                        Else
                            ' The network result is cached on the soil. When the network cannot
                            ' run (it returns Nothing), the estimate stops with Predict still
                            ' False.
                            oneSoil.SeepSWCCEstimationFW.Packing_Porosity = Control_NN(oneSoil)
                            If oneSoil.SeepSWCCEstimationFW.Packing_Porosity Is Nothing Then
                                Exit Sub
                            End If
                        End If
                        Packing_Porosity = oneSoil.SeepSWCCEstimationFW.Packing_Porosity

                        ' The grain-size source picks which fitted parameter set describes the
                        ' particle curve. Each source needs its own validated fit, otherwise the
                        ' estimate stops.
                        If oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Source = SVFlux.SWCCEstimation.SWCC_ESTIMATION_FW.FW_PTF_SOURCE.Unimodal Then

                            If (oneSoil.GrainsizeDistribution Is Nothing OrElse oneSoil.GrainsizeDistribution.IsUnimodalValidated = False) Then
                                Exit Sub
                            End If
                            ' The unimodal path leaves bi_Split and the three sum values at their
                            ' Double default of zero when they are passed to Predict_SWCC. For a
                            ' source that is neither unimodal nor bimodal, every shape parameter
                            ' stays zero.
                            a_Small = oneSoil.GrainsizeDistribution.agr
                            n_Small = oneSoil.GrainsizeDistribution.ngr
                            m_Small = oneSoil.GrainsizeDistribution.mgr
                            h_Small = oneSoil.GrainsizeDistribution.hrgr
                            D15 = oneSoil.GrainsizeDistribution.Smallest_Particle_Size

                        ElseIf oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Source = SVFlux.SWCCEstimation.SWCC_ESTIMATION_FW.FW_PTF_SOURCE.Bimodal Then

                            If (oneSoil.GrainsizeDistribution Is Nothing OrElse oneSoil.GrainsizeDistribution.IsBimodalValidated = False) Then
                                Exit Sub
                            End If
                            ' The bimodal fit adds the split point and the three sums (small,
                            ' small-log and large percentages) to the shape parameters.
                            a_Small = oneSoil.GrainsizeDistribution.abi
                            n_Small = oneSoil.GrainsizeDistribution.nbi
                            m_Small = oneSoil.GrainsizeDistribution.mbi
                            sum_Small_Percent = oneSoil.GrainsizeDistribution.jbi
                            sum_Small_Log_Percent = oneSoil.GrainsizeDistribution.kbi
                            sum_Large_Percent = oneSoil.GrainsizeDistribution.lbi
                            bi_Split = oneSoil.GrainsizeDistribution.Bimodal_Split
                            h_Small = oneSoil.GrainsizeDistribution.hrbi
                            D15 = oneSoil.GrainsizeDistribution.Smallest_Particle_Size

                        End If

                        ' Predict_SWCC fills Suction_Suction and Volumetric_Water_Content with the
                        ' predicted curve. Its return value is used as the number of predicted
                        ' points in every later call, so the lists and that count must stay
                        ' paired.
                        Number_of_Fitted_Points = SVFlux.SWCCEstimation.Predict_SWCC(oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Source,
                                                  a_Small, n_Small, m_Small, sum_Small_Percent, sum_Small_Log_Percent, sum_Large_Percent, bi_Split, h_Small, D15,
                                                  Grav_Specific, Dry_Dens, Tot_Dens, Sat, Void_Rat, VWC, Packing_Porosity,
                                                  50,
                                                  Suction_Suction, Volumetric_Water_Content, oneSoil.SoilUnit)

                        ' Without measured data there is nothing to score or normalize against, so
                        ' the estimate ends with Predict False.
                        If oneSoil.SoilData IsNot Nothing Then

                            ' Missing measured lists are replaced with empty ones, so the AddRange
                            ' calls below never receive Nothing, which List.AddRange would reject.
                            If oneSoil.SoilData.VoledUserSuction Is Nothing Then
                                oneSoil.SoilData.VoledUserSuction = New List(Of Double)()
                            End If
                            If oneSoil.SoilData.VoledWater_Content Is Nothing Then
                                oneSoil.SoilData.VoledWater_Content = New List(Of Double)()
                            End If
                            If oneSoil.SoilData.VoledUserSaturation Is Nothing Then
                                oneSoil.SoilData.VoledUserSaturation = New List(Of Double)()
                            End If

                            soil_data_suction.AddRange(oneSoil.SoilData.VoledUserSuction)
                            soil_data_water_content.AddRange(oneSoil.SoilData.VoledWater_Content)

                            '-- check that the matrix order matches
                            Dim count_NdX_NdY As Integer = 0
                            ' The measured suctions and water contents are paired by index. When
                            ' their lengths differ, a count of zero is passed on instead of a
                            ' partial count.
                            If (soil_data_suction.Count = soil_data_water_content.Count) Then
                                count_NdX_NdY = soil_data_suction.Count
                            End If

                            ' SStot is the total sum of squares of the measured water contents. It
                            ' is zero for fewer than two points or for identical values, and in
                            ' that case no fit score is stored.
                            Sum_of_Squares_Original = GeneralCode.CalcSStot(soil_data_water_content, -1)

                            If Sum_of_Squares_Original > 0.0# Then
                                ' The stored error is a coefficient of determination, 1 -
                                ' SSres/SStot. For example, residuals summing to 0.02 against an
                                ' SStot of 0.1 give 1 - 0.2 = 0.8, and a perfect fit gives 1.
                                Error_Squared_minimum = GeneralCode.Squared_Residual(Number_of_Fitted_Points, count_NdX_NdY, Suction_Suction, Volumetric_Water_Content, soil_data_suction, soil_data_water_content, -1)
                                'the minimum is sum of squares erorr from 1
                                Error_Squared_minimum = 1.0# - Error_Squared_minimum / Sum_of_Squares_Original
                                oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Error = Error_Squared_minimum
                            End If

                            ' normalize the curve so that any fit to data is good
                            fit_suction = New List(Of Double)(Volumetric_Water_Content)

                            ' The normalization works on a copy, so Volumetric_Water_Content keeps
                            ' the raw predicted values. Normalizing is attempted only when there
                            ' are more than two predicted points.
                            If (Number_of_Fitted_Points > 2) Then
                                ' The curve is normalized against the soil's gravimetric water
                                ' content before the air-entry search. When normalization fails,
                                ' the outputs stay as they were cleared at the start, apart from
                                ' any fit error already stored.
                                If GeneralCode.Normalize(Number_of_Fitted_Points, fit_suction, Water_Content) Then

                                    ' On success, the air-entry value and the maximum slope from
                                    ' the normalized curve are stored, and Predict is set. The
                                    ' fitted exponent and AirEntry_Fit_Error are computed but not
                                    ' kept.
                                    If GeneralCode.Determine_AirEntry_Generic(Number_of_Fitted_Points, Suction_Suction, fit_suction, Predicted_AEV, Predicted_Exponent, AirEntry_Fit_Error, Predicted_maxSlope, Nothing) Then
                                        oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_AEV = Predicted_AEV
                                        oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Max_Slope = Predicted_maxSlope
                                        oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Predict = True
                                        Exit Sub
                                    Else
                                        ' On failure the fit error stored above is kept, but the
                                        ' air-entry results are cleared again, so callers see
                                        ' Predict False together with a possibly valid error.
                                        oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_AEV = Nothing
                                        oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Max_Slope = Nothing
                                        oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Predict = False
                                    End If

                                End If
                            End If

                        End If

                    End If

                End If

            End If

        End Sub

        ''' <summary>
        ''' Predicts packing porosity from grain-size percentages, characteristic diameters and
        ''' volume-mass properties, using the network in nnfire2. It returns Nothing unless every
        ''' required input is present and passes Validator.IsValidDouble. A successful result always
        ''' lies between 0.3 and 0.9, because nnfire2 clamps its output to that range.
        ''' </summary>
        Private Shared Function Control_NN(ByVal oneSoil As OneSoil) As Double?


            ' Slots 1 to 13 carry the network inputs and slot 1 of the output carries the result.
            ' Slot 0 is never used.
            Dim nn_input_array(13) As Double
            Dim nn_output_array(13) As Double


            If oneSoil Is Nothing Then
                Return Nothing
            End If
            If oneSoil.GrainsizeDistribution Is Nothing Then
                Return Nothing
            End If
            If oneSoil.SoilSettings_General Is Nothing Then
                Return Nothing
            End If


            ' The nested checks mean the network runs only when the USDA percentages and diameters
            ' are validated, and saturated VWC, water content, specific gravity and dry density
            ' all hold valid values.
            If oneSoil.GrainsizeDistribution.IsUSDAPercentageValidated() AndAlso oneSoil.GrainsizeDistribution.IsDiameterValidated() Then
                If Validator.IsValidDouble(oneSoil.SoilSettings_General.satVWC) Then
                    If oneSoil.SoilSettings_General.WaterContent.HasValue Then
                        If Validator.IsValidDouble(oneSoil.SoilSettings_General.WaterContent.Value) Then
                            If Validator.IsValidDouble(oneSoil.SoilSettings_General.SpecificGravity) Then
                                If oneSoil.SoilSettings_General.DryDensity.HasValue Then
                                    If Validator.IsValidDouble(oneSoil.SoilSettings_General.DryDensity.Value) Then

                                        nn_input_array(1) = oneSoil.GrainsizeDistribution.USDA_Percent_Clay
                                        nn_input_array(2) = oneSoil.GrainsizeDistribution.USDA_Percent_Silt
                                        nn_input_array(3) = oneSoil.GrainsizeDistribution.USDA_Percent_Sand
                                        nn_input_array(4) = oneSoil.GrainsizeDistribution.USDA_Percent_Coarse

                                        '-- change from inches to mm
                                        If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                                            ' The characteristic diameters enter as base-10
                                            ' logarithms in millimetres. A diameter of 1 mm gives
                                            ' 0, and 0.01 mm gives -2. Very small diameters are
                                            ' later held at each input's lower clamp in nnfire2.
                                            nn_input_array(5) = Math.Log10(oneSoil.GrainsizeDistribution.D10 * 25.4)
                                            nn_input_array(6) = Math.Log10(oneSoil.GrainsizeDistribution.D20 * 25.4)
                                            nn_input_array(7) = Math.Log10(oneSoil.GrainsizeDistribution.D30 * 25.4)
                                            nn_input_array(8) = Math.Log10(oneSoil.GrainsizeDistribution.D50 * 25.4)
                                            nn_input_array(9) = Math.Log10(oneSoil.GrainsizeDistribution.D60 * 25.4)
                                        Else
                                            nn_input_array(5) = Math.Log10(oneSoil.GrainsizeDistribution.D10)
                                            nn_input_array(6) = Math.Log10(oneSoil.GrainsizeDistribution.D20)
                                            nn_input_array(7) = Math.Log10(oneSoil.GrainsizeDistribution.D30)
                                            nn_input_array(8) = Math.Log10(oneSoil.GrainsizeDistribution.D50)
                                            nn_input_array(9) = Math.Log10(oneSoil.GrainsizeDistribution.D60)
                                        End If

                                        nn_input_array(10) = oneSoil.SoilSettings_General.satVWC
                                        nn_input_array(11) = oneSoil.SoilSettings_General.WaterContent
                                        ' The FRED_A slot carries dry density. For imperial soils
                                        ' the value is overwritten just below with the scaled one,
                                        ' so the network always sees a single unit system.
                                        nn_input_array(FRED_A) = oneSoil.SoilSettings_General.DryDensity
                                        If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                                            ' Imperial dry density is multiplied by this fixed
                                            ' factor, in the same way as the diameter conversion
                                            ' above, before the network's clamping range is
                                            ' applied.
                                            nn_input_array(FRED_A) = oneSoil.SoilSettings_General.DryDensity * 16.01849937438965
                                        End If
                                        nn_input_array(13) = oneSoil.SoilSettings_General.SpecificGravity

                                        ' Arrays are reference types, so nnfire2 rescales
                                        ' nn_input_array in place even though the parameter is
                                        ' ByVal. The array is not reused after this call.
                                        nnfire2(nn_input_array, nn_output_array)

                                        Return nn_output_array(1)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Any failed check along the chain ends here, and Control_NN's caller treats Nothing
            ' as "cannot estimate".
            Return Nothing

        End Function

        ''' <summary>
        ''' A fixed feed-forward network with thirteen inputs, six sigmoid hidden units and one
        ''' sigmoid output. Each input is first clamped to its own range and then mapped linearly
        ''' onto -1 to 1. Each hidden unit adds a bias to a weighted sum of the scaled inputs. The
        ''' output unit does the same over the hidden units, and its result is rescaled into 0.3 to
        ''' 0.9. The inputs are overwritten with their scaled values.
        ''' </summary>
        Private Shared Sub nnfire2(ByVal inarray() As Double, ByRef outarray() As Double)

            Dim hid(7) As Double
            Dim sum As Double

            ' Each input uses the same two steps: clamp to [low, high], then compute 2*(x -
            ' low)/(high - low) - 1. For this input, 0 maps to -1, 0.7552013 maps to 1, and
            ' anything outside the range is first pulled back to the nearer bound.
            If (inarray(1) < 0.0#) Then
                inarray(1) = 0.0#
            End If
            If (inarray(1) > 0.7552013) Then
                inarray(1) = 0.7552013
            End If
            inarray(1) = 2.0# * inarray(1) / 0.7552013 - 1.0#
            If (inarray(2) < 5.09004E-13) Then
                inarray(2) = 5.09004E-13
            End If
            If (inarray(2) > 0.8686444) Then
                inarray(2) = 0.8686444
            End If
            inarray(2) = 2.0# * (inarray(2) - 5.09004E-13) / 0.8686444 - 1.0#
            If (inarray(3) < 6.819918E-06) Then
                inarray(3) = 6.819918E-06
            End If
            If (inarray(3) > 0.9999206) Then
                inarray(3) = 0.9999206
            End If
            ' The divisor here is the range width, high minus low, as for every input whose lower
            ' bound is not zero.
            inarray(3) = 2.0# * (inarray(3) - 6.819918E-06) / 0.9999138 - 1.0#
            If (inarray(4) < 0.0#) Then
                inarray(4) = 0.0#
            End If
            If (inarray(4) > 0.9999925) Then
                inarray(4) = 0.9999925
            End If
            inarray(4) = 2.0# * inarray(4) / 0.9999925 - 1.0#
            If (inarray(5) < -5.003599) Then
                inarray(5) = -5.003599
            End If
            If (inarray(5) > 0.6958926) Then
                inarray(5) = 0.6958926
            End If
            ' Subtracting a negative lower bound shifts the logarithmic diameters up to start at
            ' zero. A log diameter of -5.003599 therefore maps to -1, and 0.6958926 maps to 1.
            inarray(5) = 2.0# * (inarray(5) - -5.003599) / 5.699492 - 1.0#
            If (inarray(6) < -4.903466) Then
                inarray(6) = -4.903466
            End If
            If (inarray(6) > 0.9958051) Then
                inarray(6) = 0.9958051
            End If
            inarray(6) = 2.0# * (inarray(6) - -4.903466) / 5.899271 - 1.0#
            If (inarray(7) < -4.842247) Then
                inarray(7) = -4.842247
            End If
            If (inarray(7) > 1.234197) Then
                inarray(7) = 1.234197
            End If
            inarray(7) = 2.0# * (inarray(7) - -4.842247) / 6.076444 - 1.0#
            If (inarray(8) < -4.664505) Then
                inarray(8) = -4.664505
            End If
            If (inarray(8) > 1.600072) Then
                inarray(8) = 1.600072
            End If
            inarray(8) = 2.0# * (inarray(8) - -4.664505) / 6.264577 - 1.0#
            If (inarray(9) < -4.506821) Then
                inarray(9) = -4.506821
            End If
            If (inarray(9) > 1.725128) Then
                inarray(9) = 1.725128
            End If
            inarray(9) = 2.0# * (inarray(9) - -4.506821) / 6.231949 - 1.0#
            If (inarray(10) < 0.2) Then
                inarray(10) = 0.2
            End If
            If (inarray(10) > 0.915) Then
                inarray(10) = 0.915
            End If
            ' Worked example: a saturated VWC of 0.5 gives 2*(0.5 - 0.2)/0.715 - 1 ≈ -0.161, and
            ' any value below 0.2 maps to -1.
            inarray(10) = 2.0# * (inarray(10) - 0.2) / 0.715 - 1.0#
            If (inarray(11) < 0.06315804) Then
                inarray(11) = 0.06315804
            End If
            If (inarray(11) > 2.009364) Then
                inarray(11) = 2.009364
            End If
            inarray(11) = 2.0# * (inarray(11) - 0.06315804) / 1.946206 - 1.0#
            If (inarray(FRED_A) < 221.8499) Then
                inarray(FRED_A) = 221.8499
            End If
            If (inarray(FRED_A) > 2176.0#) Then
                inarray(FRED_A) = 2176.0#
            End If
            inarray(FRED_A) = 2.0# * (inarray(FRED_A) - 221.8499) / 1954.15 - 1.0#
            If (inarray(13) < 2.20339) Then
                inarray(13) = 2.20339
            End If
            If (inarray(13) > 3.69) Then
                inarray(13) = 3.69
            End If
            inarray(13) = 2.0# * (inarray(13) - 2.20339) / 1.48661 - 1.0#
            ' The first hidden unit starts from its bias, adds each scaled input times its weight,
            ' and applies the logistic function. The next five units repeat this with their own
            ' bias and weights.
            sum = -0.6005017
            sum = sum + inarray(1) * -1.825431
            sum = sum + inarray(2) * 2.13642
            sum = sum + inarray(3) * 0.6855312
            sum = sum + inarray(4) * -0.5581439
            sum = sum + inarray(5) * -3.707844
            sum = sum + inarray(6) * -0.448972
            sum = sum + inarray(7) * 0.8734457
            sum = sum + inarray(8) * -1.047003
            sum = sum + inarray(9) * -1.511256
            sum = sum + inarray(10) * 1.282001
            sum = sum + inarray(11) * -2.471305
            sum = sum + inarray(FRED_A) * 0.1992367
            sum = sum + inarray(13) * 6.818434
            ' The logistic function keeps each hidden activation strictly between 0 and 1,
            ' whatever the size of the sum.
            hid(1) = 1.0# / (1.0# + Math.Exp(-sum))
            sum = 8.160432
            sum = sum + inarray(1) * -4.224539
            sum = sum + inarray(2) * 2.546525
            sum = sum + inarray(3) * -10.31517
            sum = sum + inarray(4) * -1.653942
            sum = sum + inarray(5) * -7.446328
            sum = sum + inarray(6) * -2.123332
            sum = sum + inarray(7) * 0.9530323
            sum = sum + inarray(8) * 2.978765
            sum = sum + inarray(9) * 3.647537
            sum = sum + inarray(10) * 1.703536
            sum = sum + inarray(11) * -4.164615
            sum = sum + inarray(FRED_A) * -1.456352
            sum = sum + inarray(13) * -0.2281373
            hid(2) = 1.0# / (1.0# + Math.Exp(-sum))
            sum = 1.000592
            sum = sum + inarray(1) * -0.5927011
            sum = sum + inarray(2) * -2.37931
            sum = sum + inarray(3) * 0.9060889
            sum = sum + inarray(4) * -1.766686
            sum = sum + inarray(5) * 0.03110654
            sum = sum + inarray(6) * 0.1987283
            sum = sum + inarray(7) * 0.2248941
            sum = sum + inarray(8) * 0.2658775
            sum = sum + inarray(9) * -1.487275
            sum = sum + inarray(10) * 2.222446
            sum = sum + inarray(11) * -0.7671273
            sum = sum + inarray(FRED_A) * 0.464825
            sum = sum + inarray(13) * 2.533747
            hid(3) = 1.0# / (1.0# + Math.Exp(-sum))
            sum = 2.176946
            sum = sum + inarray(1) * -0.581582
            sum = sum + inarray(2) * -3.7961
            sum = sum + inarray(3) * 1.671324
            sum = sum + inarray(4) * -1.253947
            sum = sum + inarray(5) * -0.09332037
            sum = sum + inarray(6) * -0.03967838
            sum = sum + inarray(7) * 1.443275
            sum = sum + inarray(8) * -0.5394908
            sum = sum + inarray(9) * 0.2302618
            sum = sum + inarray(10) * -1.18616
            sum = sum + inarray(11) * -0.3417147
            sum = sum + inarray(FRED_A) * 1.505993
            sum = sum + inarray(13) * 1.98504
            hid(4) = 1.0# / (1.0# + Math.Exp(-sum))
            sum = -0.3217069
            sum = sum + inarray(1) * 0.154504
            sum = sum + inarray(2) * -2.869432
            sum = sum + inarray(3) * 0.8172139
            sum = sum + inarray(4) * 0.299039
            sum = sum + inarray(5) * 0.5085043
            sum = sum + inarray(6) * 2.019084
            sum = sum + inarray(7) * -0.1606445
            sum = sum + inarray(8) * 1.389416
            sum = sum + inarray(9) * -0.3743315
            sum = sum + inarray(10) * 3.323834
            sum = sum + inarray(11) * -1.069048
            sum = sum + inarray(FRED_A) * -1.906604
            sum = sum + inarray(13) * 1.215255
            hid(5) = 1.0# / (1.0# + Math.Exp(-sum))
            sum = 0.2380192
            sum = sum + inarray(1) * -0.02471547
            sum = sum + inarray(2) * 1.556733
            sum = sum + inarray(3) * -2.950153
            sum = sum + inarray(4) * -0.7269888
            sum = sum + inarray(5) * -1.135103
            sum = sum + inarray(6) * -0.9154828
            sum = sum + inarray(7) * 0.1995066
            sum = sum + inarray(8) * 1.228293
            sum = sum + inarray(9) * 1.055289
            sum = sum + inarray(10) * 1.372117
            sum = sum + inarray(11) * -0.5993127
            sum = sum + inarray(FRED_A) * 1.522177
            sum = sum + inarray(13) * 1.095703
            hid(6) = 1.0# / (1.0# + Math.Exp(-sum))
            ' The output unit combines the six hidden activations the same way, with its own bias
            ' and weights.
            sum = 3.724076
            sum = sum + hid(1) * -0.9728565
            sum = sum + hid(2) * -6.439394
            sum = sum + hid(3) * 2.154257
            sum = sum + hid(4) * -1.380107
            sum = sum + hid(5) * 1.720251
            sum = sum + hid(6) * 2.259807
            outarray(1) = 1.0# / (1.0# + Math.Exp(-sum))
            ' A raw output of 0.1 maps to 0.3, 0.5 maps to 0.6, and 0.9 maps to 0.9. Raw values
            ' outside 0.1 to 0.9 would fall outside the target range, which the clamps below
            ' correct.
            outarray(1) = 0.6 * (outarray(1) - 0.1) / 0.8 + 0.3
            ' After the clamps, the porosity passed back to Control_NN lies in 0.3 to 0.9.
            If (outarray(1) < 0.3) Then
                outarray(1) = 0.3
            End If
            If (outarray(1) > 0.9) Then
                outarray(1) = 0.9
            End If

        End Sub

        ''' <summary>
        ''' Searches for the packing porosity whose predicted curve best matches the measured
        ''' points. Control_Prediction scores each candidate porosity. The chosen porosity, with its
        ''' air-entry value, maximum slope and final score, is written to SeepSWCCEstimationFW. It
        ''' returns False when measured data or validated volume-mass data is missing.
        ''' </summary>
        Private Shared Function Control_Train_curve(ByVal oneSoil As OneSoil) As Boolean

            Dim Sat_Calc As Double
            Dim VWC_Curve_Calc As Double
            Dim VWC_Calc As Double
            Dim VR_Calc As Double
            Dim WC_Calc As Double
            Dim DD_Calc As Double
            Dim TD_Calc As Double
            Dim UW_Calc As Double
            Dim Grav_Calc As Double

            Dim Por_A As Double
            Dim Por_M As Double
            Dim Por_H As Double
            Dim Por_L As Double
            Dim Por_Step_Start As Single
            Dim Por_Tolerance As Single
            Dim Por_Step As Double

            Dim Por, Por_Old, Por_Step_Old As Double

            Dim Por_good As Boolean

            Dim AEVp As Double
            Dim MAXSlope As Double

            Dim Error_Squared As Double
            Dim Error_Squared_minimum As Double
            Dim Final_Error As Double

            Dim i As Integer

            Dim soil_data_suction As List(Of Double)
            Dim soil_data_water_content As List(Of Double)


            ' The estimation object must already exist, because every result of the search is
            ' written into it.
            If oneSoil Is Nothing OrElse oneSoil.SeepSWCCEstimationFW Is Nothing Then
                Return False
            End If

            Static muv(4, 2) As Double

            ' Fixed search limits. The upper bound never exceeds 0.95 and the lower bound never
            ' drops below 0.251. The search starts with a step of 0.1 and stops once the step
            ' falls to 0.001 or less.
            Por_A = 0.95
            Por_M = 0.251
            Por_Step_Start = 0.1
            Por_Tolerance = 0.001

            soil_data_suction = New List(Of Double)()
            soil_data_water_content = New List(Of Double)()

            If oneSoil.SoilData Is Nothing Then
                Return False
            End If

            If oneSoil.SoilData.VoledUserSuction IsNot Nothing Then
                soil_data_suction.AddRange(oneSoil.SoilData.VoledUserSuction)
            End If
            If oneSoil.SoilData.VoledWater_Content IsNot Nothing Then
                soil_data_water_content.AddRange(oneSoil.SoilData.VoledWater_Content)
            End If
            ' Besides returning False, this adds a message to the shared
            ' MaterialFittingAndEstimation.ErrorMsg list, so the caller can report why the fit did
            ' not run.
            If soil_data_suction.Count = 0 Then
                MaterialFittingAndEstimation.ErrorMsg.Add("No experimental points on the soil-water characteristic curve were detected.")
                Return False
            End If
            ' Exit Function in a Boolean function returns the default False, so an unvalidated
            ' soil is treated as a failed fit.
            If VolumeMassCalculator.VolumeMessCalcValidated(oneSoil) = False Then
                Exit Function
            End If

            Sat_Calc = oneSoil.SoilSettings_General.Saturation
            VWC_Curve_Calc = oneSoil.SoilSettings_General.VolumetricWaterContent
            VWC_Calc = oneSoil.SoilSettings_General.satVWC
            VR_Calc = oneSoil.SoilSettings_General.VoidRatio
            WC_Calc = oneSoil.SoilSettings_General.WaterContent
            DD_Calc = oneSoil.SoilSettings_General.DryDensity
            TD_Calc = oneSoil.SoilSettings_General.TotalDensity
            UW_Calc = oneSoil.SoilSettings_General.UnitWeight
            Grav_Calc = oneSoil.SoilSettings_General.SpecificGravity

            'estimation using pore relationships
            Dim Por_pp As Double

            ' The search window is 90% to 130% of saturated VWC, limited by the fixed bounds. For
            ' example, satVWC 0.4 gives 0.36 to 0.52, while satVWC 0.2 gives a lower bound of
            ' 0.18, which is raised to 0.251, and an upper bound of 0.26.
            Por_L = VWC_Calc * 0.9
            If Por_L < Por_M Then : Por_L = Por_M : End If
            Por_H = VWC_Calc * 1.3

            If Por_H > Por_A Then : Por_H = Por_A : End If
            Por_pp = (Por_L + Por_H) / 2

            ' The lower bound is scored first. An exact zero there returns True at once, without
            ' writing any porosity or results to the soil.
            Error_Squared = Control_Prediction(oneSoil, Por_L, AEVp, MAXSlope)
            Error_Squared_minimum = Error_Squared
            If Error_Squared = 0.0# Then
                Return True
            End If

            'sign change algorythm starts here
            Por_Step = Por_Step_Start
            ' Por_Step and Por_Step_Old are kept equal at every step, so each reversal sets both
            ' to the same halved, sign-flipped value.
            Por_Step_Old = Por_Step
            Por_good = False

            Por = Por_L

            i = 0

            ' Each reversal halves the step: 0.1, 0.05, 0.025 and so on. After seven reversals the
            ' step is about 0.00078, which is within the tolerance, so the loop ends.
            Do While Math.Abs(Por_Step) > Por_Tolerance
                i = i + 1
                Por_Old = Por
                Por = Por + Por_Step

                Por_Step = Por_Step_Old
                ' Landing past a bound for the second time in a row restores the previous porosity
                ' and ends the search. The first time, the porosity is held at the bound, and
                ' Por_good forces a reversal below.
                If Por > Por_H And Por_good = True Then
                    Por = Por_Old
                    Exit Do
                End If
                ' Por_good marks that this step was clamped to a bound. The next comparison then
                ' reverses direction even if the error improved.
                If Por > Por_H Then
                    Por_good = True
                    Por = Por_H
                ElseIf Por < Por_L And Por_good = True Then
                    Por = Por_Old
                    Exit Do
                ElseIf Por < Por_L Then
                    Por_good = True
                    Por = Por_L
                ElseIf Por < Por_M Then
                    Por_good = True
                    Por = Por_L
                End If
                ' Each candidate is scored with Control_Prediction. An exact zero score ends the
                ' search at this porosity.
                Error_Squared = Control_Prediction(oneSoil, Por, AEVp, MAXSlope)
                If Error_Squared = 0.0# Then
                    Exit Do
                End If
                'if the error gets worse, change direction
                If (Error_Squared_minimum < Error_Squared) Or Por_good = True Then
                    'change the signs in deltaP & deltaP0
                    Por_Step_Old = -Por_Step * 0.5
                    Por_Step = -Por_Step * 0.5
                    Por_good = False
                End If


                ' Despite its name, Error_Squared_minimum is overwritten on every pass, so it
                ' holds the previous step's score. Each reversal decision therefore compares
                ' neighbouring steps and not the best score seen so far.
                Error_Squared_minimum = Error_Squared

            Loop

            ' Writing the porosity here means later Peltatra-Wilson estimates reuse it instead of
            ' running the network again.
            oneSoil.SeepSWCCEstimationFW.Packing_Porosity = Por
            ' The chosen porosity is scored once more, so the stored air-entry value, slope and
            ' error belong to Por itself and not to the last probed candidate, which may have been
            ' rejected.
            Final_Error = Control_Prediction(oneSoil, Por, AEVp, MAXSlope)
            oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_AEV = AEVp
            oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Max_Slope = MAXSlope

            ' Unlike the Peltatra-Wilson estimate, this stores the Control_Prediction score
            ' directly, without converting it to 1 - SSres/SStot.
            oneSoil.SeepSWCCEstimationFW.Peltatra_PTF_Error = Final_Error

            ' Peltatra_PTF_Predict is not changed here, so success is reported only through the
            ' return value.
            Return True

        End Function


#End Region

    End Class

#End Region

End Class
End Namespace
