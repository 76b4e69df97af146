' Estimates saturated hydraulic conductivity for a soil by five empirical methods (Hazen,
' Kozeny-Carman, Beyer, Kozeny and Kruger), each writing into its own field of
' oneSoil.SeepSaturatedK. Each Control_ function clears its result field to Nothing before its
' main checks, then validates its inputs, and returns True only after a result has been stored.
' Beyer, Kozeny and Kruger all depend on Calc_EffGrainDia, which reduces the measured grain-size
' points to an effective diameter, and they hand that diameter back through the ByRef De argument.
' Some failure reasons are appended to the shared ErrorMsg list, while null inputs fail without a
' message.
Imports SYMENIA.SVSFEModels.Materials.SVFlux.Permeability
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCC
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials

    Partial Public Class MaterialFittingAndEstimation

        Partial Class SaturatedPermeability


#Region "Calc_ksat_Hazens"

            ''' <summary>
            ''' Controls estimation of ksat using Hazen's method
            ''' </summary>
            ''' <param name="oneSoil"></param>
            ''' <returns>True if successful; false otherwise</returns>
            ''' <remarks></remarks>
            Private Shared Function Control_Hazens_ksat(ByVal oneSoil As OneSoil) As Boolean

                Dim tmpD10 As Double

                ' A null soil, a missing grain-size distribution or missing SVFlux settings return
                ' False without adding an ErrorMsg entry.
                If (oneSoil Is Nothing) Then Return False

                If (oneSoil.GrainsizeDistribution Is Nothing) Then Return False
                If (oneSoil.SoilSettings_SVFlux Is Nothing) Then Return False


                ' Cleared before the constant is checked, so every later False return leaves
                ' Hazens_ksat as Nothing.
                oneSoil.SeepSaturatedK.Hazens_ksat = Nothing
                ' A Nothing or non-positive constant skips both branches and reaches the constant
                ' message at the end.
                If (oneSoil.SeepSaturatedK.Hazens_Constant IsNot Nothing) Then
                    If (oneSoil.SeepSaturatedK.Hazens_Constant > 0) Then

                        ' An invalid D10 returns False with no message, unlike a non-positive D10
                        ' below.
                        If (Not Validator.IsValidDouble(oneSoil.GrainsizeDistribution.D10)) Then Return False

                        tmpD10 = oneSoil.GrainsizeDistribution.D10
                        If (tmpD10 > 0) Then
                            If (oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.METRIC) Then
                                ' ksat = c * D10^2; for example c = 1.0 and D10 = 0.2 gives 1.0 *
                                ' 0.04 = 0.04.
                                oneSoil.SeepSaturatedK.Hazens_ksat = oneSoil.SeepSaturatedK.Hazens_Constant * tmpD10 ^ 2
                            Else
                                ' For imperial soils D10 is divided by 0.03937 before squaring,
                                ' and the product is then passed through ConvertUnits for length
                                ' and narrowed with CSng.
                                oneSoil.SeepSaturatedK.Hazens_ksat = oneSoil.SeepSaturatedK.Hazens_Constant * (tmpD10 / 0.03937F) ^ 2
                                oneSoil.SeepSaturatedK.Hazens_ksat = CSng(GeneralDEF.UNITS.ConvertUnits("length", False, oneSoil.SeepSaturatedK.Hazens_ksat.Value))
                            End If
                            Return True
                        Else
                            ErrorMsg.Add("A valid D10 must be present to perform Hazen's estimation")
                            Return False
                        End If

                    End If
                End If

                ' Reached only when Hazens_Constant is Nothing or not above zero.
                ErrorMsg.Add("A valid c constant must be present to perform Hazen's estimation")

                Return False

            End Function
#End Region


#Region "Calc_ksat_KozenyCarman"

            ''' <summary>
            ''' Controls estimation of ksat using a curve-fitting function
            ''' </summary>
            ''' <param name="oneSoil"></param>
            ''' <returns>True if successful; false otherwise</returns>
            ''' <remarks></remarks>
            Private Shared Function Control_KozenyCarman(ByVal oneSoil As OneSoil) As Boolean

                Dim part1 As Double
                Dim part2 As Double
                Dim part3 As Double
                Dim part4 As Double

                If (oneSoil Is Nothing) Then Return False

                If (oneSoil.GrainsizeDistribution Is Nothing) Then Return False
                If (oneSoil.GrainsizeDistribution.GSDataset Is Nothing) Then Return False
                If (oneSoil.SoilSettings_SVFlux Is Nothing) Then Return False

                oneSoil.SeepSaturatedK.Kozeny_Carman_ksat = Nothing

                ' Find_Param supplies the Peltatra and Xing parameters in part1 to part4; if it
                ' fails, the function returns False without a message.
                If (Find_Param(SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, oneSoil, -1, False, part1, part2, part3, part4, 0, 0, 0, 0, 0, 0, 0, 0, 0)) Then
                    ' A failed volume-mass validation also ends in the final False with no
                    ' message.
                    If VolumeMassCalculator.VolumeMessCalcValidated(oneSoil) Then
                        ' ua starts at 33.3 and atm at 1,000,000; imperial soils multiply ua by
                        ' 20.885 and pass atm through ConvertUnits for stress.
                        Dim ua As Double = 33.3
                        Dim thetasatV As Double = oneSoil.SoilSettings_General.satVWC
                        Dim atm As Double = 1000.0 * 1000.0
                        If (oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL) Then
                            ua = ua * 20.885F
                            atm = GeneralDEF.UNITS.ConvertUnits("stress", False, atm)
                        End If

                        Dim theta_passing As Double
                        ' genu_1 is given the Peltatra and Xing parameters found above, and its
                        ' result is scaled by the saturated volumetric water content.
                        theta_passing = genu_1(ua, part1, part2, part3, part4, atm) * thetasatV
                        ' A non-positive water content selects the SWCC-fit message; a positive
                        ' one with a Nothing or non-positive Kozeny_Constant selects the constant
                        ' message.
                        If (theta_passing > 0) Then
                            If (oneSoil.SeepSaturatedK.Kozeny_Constant IsNot Nothing) Then
                                If (oneSoil.SeepSaturatedK.Kozeny_Constant > 0) Then
                                    ' ksat = B * theta^4; for example B = 10 and theta_passing =
                                    ' 0.3 gives 10 * 0.0081 = 0.081.
                                    oneSoil.SeepSaturatedK.Kozeny_Carman_ksat = oneSoil.SeepSaturatedK.Kozeny_Constant * theta_passing ^ 4
                                    Return True
                                End If
                            End If

                            ErrorMsg.Add("A valid Kozeny constant (B) must be present to perform the Kozeny-Carman estimation")

                        Else
                            ErrorMsg.Add("A Peltatra and Xing fit of the SWCC must be present to perform the Kozeny-Carman estimation")
                        End If
                    End If

                End If

                Return False

            End Function
#End Region


#Region "Calc_ksat_Beyer"

            ''' <summary>
            ''' Controls estimation of ksat using Beyer's method
            ''' </summary>
            ''' <param name="oneSoil"></param>
            ''' <param name="De">Effective grain-size diameter</param>
            ''' <returns>True if successful; false otherwise</returns>
            ''' <remarks></remarks>
            Private Shared Function Control_Beyer(ByVal oneSoil As OneSoil, ByRef De As Double) As Boolean

                Dim D10 As Double
                Dim D60 As Double

                If (oneSoil Is Nothing) Then Return False

                If (oneSoil.GrainsizeDistribution Is Nothing) Then Return False
                If (oneSoil.GrainsizeDistribution.GSDataset Is Nothing) Then Return False
                If (oneSoil.SoilSettings_SVFlux Is Nothing) Then Return False


                oneSoil.SeepSaturatedK.Beyer_ksat = Nothing

                ' When the diameters are not validated, the only outcome is the D10 / D60 message
                ' and False.
                If (oneSoil.GrainsizeDistribution.IsDiameterValidated) Then

                    D10 = oneSoil.GrainsizeDistribution.D10
                    D60 = oneSoil.GrainsizeDistribution.D60

                    ' Uses the KOZENY branch of Calc_EffGrainDia; a non-positive De (0 or -1)
                    ' skips the formula and reaches the final False with no message.
                    De = Calc_EffGrainDia(oneSoil, SEEP_SATURATED_K_METHOD.KOZENY)
                    If (De > 0) Then

                        ' ksat = 0.0045 * log10(500 / U) * De^2 with U = D60 / D10; for example
                        ' D10 = 0.1, D60 = 0.5 gives U = 5 and log10(100) = 2, so with De = 0.2
                        ' the result is 0.0045 * 2 * 0.04 = 0.00036.
                        oneSoil.SeepSaturatedK.Beyer_ksat = 0.0045 * Math.Log10(500 / (D60 / D10)) * De ^ 2

                        ' The formula has already used De in the diameter unit produced by
                        ' Calc_EffGrainDia; only the value returned to the caller is multiplied by
                        ' 0.03937.
                        If (oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL) Then
                            oneSoil.SeepSaturatedK.Beyer_ksat = CSng(GeneralDEF.UNITS.ConvertUnits("length", False, oneSoil.SeepSaturatedK.Beyer_ksat.Value))
                            De = De * 0.03937F
                        End If

                        ' U of 500 or more makes the logarithm zero or negative; the value stays
                        ' stored but the function returns False with a message.
                        If (oneSoil.SeepSaturatedK.Beyer_ksat > 0) Then
                            Return True
                        Else
                            ErrorMsg.Add("Invalid result calculated")
                            Return False
                        End If

                    End If

                Else
                    ErrorMsg.Add("D10 / D60 must be present")
                    Return False
                End If

                ' Reached when the effective diameter is not positive.
                Return False

            End Function
#End Region


#Region "Calc_ksat_Kozeny"

            ''' <summary>
            ''' Controls estimation of ksat using Kozeny's method
            ''' </summary>
            ''' <param name="oneSoil"></param>
            ''' <param name="De">Effective grain-size diameter</param>
            ''' <returns>True if successful; false otherwise</returns>
            ''' <remarks></remarks>
            Private Shared Function Control_Kozenyksat(ByVal oneSoil As OneSoil, ByRef De As Double) As Boolean

                Dim newB As Double
                ' With eval_hd at -1 the polynomial below evaluates to about 0.569018 (0.59035626
                ' - 0.021360228 + 0.000025638215 - 0.0000036569639 - 0.000000040382952).
                Dim eval_hd As Integer = -1


                If (oneSoil Is Nothing) Then Return False

                If (oneSoil.GrainsizeDistribution Is Nothing) Then Return False
                If (oneSoil.GrainsizeDistribution.GSDataset Is Nothing) Then Return False
                If (oneSoil.SoilSettings_SVFlux Is Nothing) Then Return False

                oneSoil.SeepSaturatedK.Kozeny_ksat = Nothing

                ' A non-positive satVWC adds the porosity message and returns False.
                If (oneSoil.SoilSettings_General.satVWC > 0) Then
                    De = Calc_EffGrainDia(oneSoil, SEEP_SATURATED_K_METHOD.KOZENY)
                    If (De > 0) Then
                        newB = 0.59035626 + 0.021360228 * eval_hd + 0.000025638215 * eval_hd ^ 2 + 0.0000036569639 * eval_hd ^ 3 - 0.000000040382952 * eval_hd ^ 4

                        ' ksat = 7.94 * n^3 / (1 - n)^2 * B * De^2; for example n = 0.4, B ≈ 0.569
                        ' and De = 0.1 give 7.94 * 0.064 / 0.36 ≈ 1.4116, times 0.569 ≈ 0.8032,
                        ' times 0.01 ≈ 0.008032.
                        oneSoil.SeepSaturatedK.Kozeny_ksat = 7.94 * oneSoil.SoilSettings_General.satVWC ^ 3 / ((1.0 - oneSoil.SoilSettings_General.satVWC) ^ 2) * newB * De ^ 2

                        ' Continuing the example, dividing by 100 leaves about 0.00008032.
                        oneSoil.SeepSaturatedK.Kozeny_ksat = oneSoil.SeepSaturatedK.Kozeny_ksat / 100.0

                        ' Only a positive result is unit-converted and reported; otherwise the
                        ' value stays stored and False is returned without a message.
                        If (oneSoil.SeepSaturatedK.Kozeny_ksat > 0) Then
                            If (oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL) Then
                                oneSoil.SeepSaturatedK.Kozeny_ksat = GeneralDEF.UNITS.ConvertUnits("length", False, oneSoil.SeepSaturatedK.Kozeny_ksat.Value)
                                De = De * 0.03937F
                            End If
                            Return True
                        End If

                    End If
                Else
                    ErrorMsg.Add("Porosity must be present")
                End If

                Return False

            End Function
#End Region


#Region "Calc_ksatKruger"

            ''' <summary>
            ''' Controls estimation of ksat using Kruger's method
            ''' </summary>
            ''' <param name="oneSoil"></param>
            ''' <param name="De">Effective grain-size diameter</param>
            ''' <returns>True if successful; false otherwise</returns>
            ''' <remarks></remarks>
            Private Shared Function Control_Krugerksat(ByVal oneSoil As OneSoil, ByRef De As Double) As Boolean

                If (oneSoil Is Nothing) Then Return False

                If (oneSoil.GrainsizeDistribution Is Nothing) Then Return False
                If (oneSoil.GrainsizeDistribution.GSDataset Is Nothing) Then Return False
                If (oneSoil.SoilSettings_SVFlux Is Nothing) Then Return False

                oneSoil.SeepSaturatedK.Kruger_ksat = Nothing

                If (oneSoil.SoilSettings_General.satVWC > 0) Then
                    De = Calc_EffGrainDia(oneSoil, SEEP_SATURATED_K_METHOD.KRUGER)
                    If (De > 0) Then
                        ' ksat = 240 * n / (1 - n)^2 * De^2, then scaled by 0.00001157407; for
                        ' example n = 0.4 and De = 0.1 give 266.67 * 0.01 = 2.6667, then about
                        ' 0.00003086.
                        oneSoil.SeepSaturatedK.Kruger_ksat = 240 * oneSoil.SoilSettings_General.satVWC / ((1 - oneSoil.SoilSettings_General.satVWC) ^ 2) * De ^ 2
                        oneSoil.SeepSaturatedK.Kruger_ksat = oneSoil.SeepSaturatedK.Kruger_ksat * 0.00001157407

                        ' As in Kozeny, only a positive result is converted, and De is rescaled
                        ' for imperial soils.
                        If (oneSoil.SeepSaturatedK.Kruger_ksat > 0) Then
                            If (oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL) Then
                                oneSoil.SeepSaturatedK.Kruger_ksat = GeneralDEF.UNITS.ConvertUnits("length", False, oneSoil.SeepSaturatedK.Kruger_ksat.Value)
                                De = De * 0.03937F
                            End If
                            Return True
                        End If

                    End If
                Else
                    ErrorMsg.Add("Porosity must be present")
                End If

                Return False

            End Function
#End Region


#Region "Calc_EffGrainDia"

            ''' <summary>
            ''' Calculates the effective grain-size diameter
            ''' </summary>
            ''' <param name="oneSoil"></param>
            ''' <param name="nType"></param>
            ''' <returns></returns>
            ''' <remarks>Returns -1 if the effective grain-size diameter cannot be calculated</remarks>
            Private Shared Function Calc_EffGrainDia(ByVal oneSoil As OneSoil, ByVal nType As SEEP_SATURATED_K_METHOD) As Double

                Dim arrApproxDiameter As New List(Of Double)
                Dim arrApproxPassing As New List(Of Double)
                Dim nSize As Integer
                Dim dSum As Double
                Dim delta_diam_arh As Double, j As Integer


                ' Returns 0 here rather than -1; every caller shown requires De > 0, so it treats
                ' both values as failure.
                If (oneSoil.GrainsizeDistribution Is Nothing) Then
                    Return 0
                End If

                ' With no dataset nSize stays 0, so the method ends with the grain-size message
                ' and -1.
                If (oneSoil.GrainsizeDistribution.GSDataset Is Nothing) Then
                    nSize = 0
                Else
                    ' Builds parallel lists from the measured points, so index i of each list
                    ' refers to the same point.
                    For Each oneData As GrainsizeData In oneSoil.GrainsizeDistribution.GetMeasuredGrainsizeData
                        arrApproxDiameter.Add(oneData.ParticleDiameter)
                        arrApproxPassing.Add(oneData.PercentPassing)
                    Next

                    nSize = arrApproxDiameter.Count

                End If

                ' Both lists go to the ascending sort; the loops below read index 0 as the
                ' smallest diameter.
                Algorithms.Bubble_Sort_Ascending_ForDoubleList(arrApproxDiameter.Count, arrApproxDiameter, arrApproxPassing)

                If (oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL) Then
                    ' Imperial diameters are multiplied by 25.400051 before any sum, and the
                    ' callers multiply the returned De by 0.03937.
                    GeneralCode.DataUnitConvert(arrApproxDiameter, 25.400051F)
                End If

                If (nSize > 0) Then
                    Select Case nType
                        Case SEEP_SATURATED_K_METHOD.KOZENY
                            dSum = 0
                            ' KOZENY sums each passing increment divided by the harmonic mean of
                            ' its two diameters, skipping intervals whose lower diameter is not
                            ' positive; for example 0.1 and 0.2 give 1 / (0.5 * (10 + 5)) ≈
                            ' 0.1333.
                            For i As Integer = 1 To nSize - 1
                                If (arrApproxDiameter(i - 1) > 0.0) Then
                                    delta_diam_arh = 1.0 / (0.5 * (1.0 / arrApproxDiameter(i) + 1.0 / arrApproxDiameter(i - 1)))
                                    dSum = dSum + (arrApproxPassing(i) - arrApproxPassing(i - 1)) / delta_diam_arh
                                End If
                            Next i

                            ' Adds 1.5 times the passing at the finest size divided by the finest
                            ' diameter.
                            dSum = dSum + 1.5 * arrApproxPassing(0) / arrApproxDiameter(0)

                            ' The inverse of the accumulated sum is returned directly as the
                            ' effective diameter.
                            Return 1.0 / dSum

                        Case SEEP_SATURATED_K_METHOD.KRUGER
                            dSum = 0
                            For j = 1 To nSize - 1
                                ' KRUGER divides each passing increment by the arithmetic mean of
                                ' its two diameters; for example 0.1 and 0.2 give a factor of 2 /
                                ' 0.3 ≈ 6.667.
                                If (arrApproxDiameter(j) + arrApproxDiameter(j - 1) > 0.0) Then
                                    dSum = dSum + (arrApproxPassing(j) - arrApproxPassing(j - 1)) * 2.0 / (arrApproxDiameter(j) + arrApproxDiameter(j - 1))
                                End If
                            Next j

                            ' A non-positive sum leaves the Select Case and returns -1.
                            If (dSum > 0.0) Then
                                Return 1.0 / dSum
                            End If

                        Case SEEP_SATURATED_K_METHOD.ZAMARIN

                            dSum = 0
                            ' ZAMARIN weights the slope of passing against diameter in each
                            ' interval by ln(d(j) / d(j-1)); an interval with two equal diameters
                            ' adds zero.
                            For j = 1 To nSize - 1
                                Dim grainsize_slope_arh As Double = 0.0

                                If (arrApproxDiameter(j - 1) > 0.0) Then
                                    If (arrApproxDiameter(j) - arrApproxDiameter(j - 1) <> 0) Then
                                        grainsize_slope_arh = (arrApproxPassing(j) - arrApproxPassing(j - 1)) / (arrApproxDiameter(j) - arrApproxDiameter(j - 1))
                                    End If
                                    dSum = dSum + grainsize_slope_arh * Math.Log(arrApproxDiameter(j) / arrApproxDiameter(j - 1))
                                End If
                            Next j

                            ' Adds the same finest-size term as the KOZENY branch.
                            dSum = dSum + 1.5 * arrApproxPassing(0) / arrApproxDiameter(0)

                            If (dSum > 0.0) Then
                                Return 1.0 / dSum
                            End If

                    End Select
                Else
                    ErrorMsg.Add("A grain-size distribution must be present")
                End If

                ' -1 signals that no effective diameter was found; a method value other than the
                ' three handled also ends here.
                Return -1

            End Function
#End Region


        End Class

    End Class

End Namespace
