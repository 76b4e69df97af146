' Estimates a soil's saturated hydraulic conductivity from index properties using seven empirical
' correlations. Each correlation is a private shared function that takes a OneSoil, writes one
' result field on its SeepSaturatedK object, and returns True only when that result is positive.
' Every function follows the same order: it returns False if a sub-object is missing, resets its
' result field to Nothing, validates its inputs (adding messages to the shared ErrorMsg list),
' evaluates its formula, then scales the value and, depending on SoilUnit, passes it through
' UNITS.ConvertUnits. Any failure jumps to the ExitProperly label, which returns False.
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels.GeneralCode
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.Materials.SVFlux.Permeability

Namespace SVSFEModels.Materials

    Partial Public Class MaterialFittingAndEstimation

        Partial Public Class SaturatedPermeability

#Region "Rawls"
            ''' <summary>
            ''' Rawls 1993 estimate from USDA clay and silt percentages and porosity (satVWC). The
            ''' formula gives an air-entry term PsiM and a pore-size term lambda, then combines them
            ''' into Rawls_1993_ksat.
            ''' </summary>
            Private Shared Function Control_Rawls1993(ByVal oneSoil As OneSoil) As Boolean
                Dim Clay As Double, Silt As Double, satVWC As Double, SilLn As Double, CL As Double
                Dim TempParam As Double, phi As Double, lambda As Double, PsiM As Double, KsatInch As Double, temp_u_dry_kg_m3 As Double

                ' These early returns happen before the result field is reset, so any earlier
                ' Rawls_1993_ksat value survives them.
                If oneSoil Is Nothing Then
                    Return False
                End If
                If oneSoil.GrainsizeDistribution Is Nothing Then
                    Return False
                End If
                If oneSoil.SoilSettings_SVFlux Is Nothing Then
                    Return False
                End If
                ' From here on, every failure path leaves the field as Nothing unless a value has
                ' already been computed.
                oneSoil.SeepSaturatedK.Rawls_1993_ksat = Nothing

                ' Both percentages must pass IsValidDouble, even though the message talks about
                ' either one. The later positivity test needs only one of them to be above zero.
                If Validator.IsValidDouble(oneSoil.GrainsizeDistribution.USDA_Percent_Silt) = False OrElse Validator.IsValidDouble(oneSoil.GrainsizeDistribution.USDA_Percent_Clay) = False Then
                    ErrorMsg.Add("Either USDA % clay or USDA % silt must be present to estimate Rawls 1993 ksat")
                    GoTo ExitProperly
                End If

                satVWC = oneSoil.SoilSettings_General.satVWC
                Silt = oneSoil.GrainsizeDistribution.USDA_Percent_Silt
                Clay = oneSoil.GrainsizeDistribution.USDA_Percent_Clay

                If Not (satVWC > 0.0R) Then
                    ErrorMsg.Add("Porosity must be present")
                    GoTo ExitProperly
                End If
                If Not (Silt > 0.0R OrElse Clay > 0.0R) Then
                    ErrorMsg.Add("Either USDA % clay or USDA % silt must be present to estimate Rawls 1993 ksat")
                    GoTo ExitProperly
                End If

                ' Clamps non-positive inputs to zero so that a missing fraction drops out of the
                ' polynomials. phi is already known to be positive at this point, so its clamp
                ' never changes anything.
                CL = IIf(Clay > 0.0R, Clay, 0)
                SilLn = IIf(Silt > 0.0R, Silt, 0)
                phi = IIf(satVWC > 0.0R, satVWC, 0)

                'Calculate grouped parameters
                TempParam = Math.Exp(5.34 +
                                0.185 * CL -
                                2.484 * phi -
                                0.002 * CL ^ 2 -
                                0.044 * SilLn * phi -
                                0.617 * CL * phi +
                                0.001 * SilLn ^ 2 * phi ^ 2 -
                                0.009 * CL ^ 2 * phi ^ 2 -
                                0.00001 * SilLn ^ 2 * CL +
                                0.009 * CL ^ 2 * phi -
                                0.0007 * SilLn ^ 2 * phi +
                                0.5 * phi ^ 2 * CL)
                ' Lambda is the exponential of a second polynomial in silt, clay and porosity. It
                ' only matters later through the term (2 - lambda).
                lambda = Math.Exp(-0.784 +
                             0.018 * SilLn -
                             1.062 * phi -
                             0.00005 * SilLn ^ 2 -
                             0.003 * CL ^ 2 +
                             1.111 * phi ^ 2 -
                             0.031 * SilLn * phi +
                             0.0003 * SilLn ^ 2 * phi ^ 2 -
                             0.006 * CL ^ 2 * phi ^ 2 -
                             0.000002 * CL ^ 2 -
                             0.008 * CL ^ 2 * phi -
                             0.007 * CL * phi ^ 2)
                ' PsiM has to be taken from TempParam here, because the next two assignments reuse
                ' TempParam for a different quantity.
                PsiM = 0.148 / TempParam
                ' In spite of its name, this variable only holds the exponent 4/3 applied to phi
                ' below.
                temp_u_dry_kg_m3 = 4.0 / 3.0
                ' If lambda is above 2, this base is negative and raising it to 5.34 gives NaN.
                ' The positivity test then fails and the function returns False with NaN left in
                ' the field.
                TempParam = 2.0 - lambda

                TempParam = 1.86 * TempParam ^ 5.34
                ' Combines the terms as 44100000 * phi^(4/3) / (1.86*(2-lambda)^5.34)^2 * PsiM^2.
                ' The result is then multiplied by the fixed factor 0.0000027777778.
                KsatInch = 44100000.0 * (phi ^ temp_u_dry_kg_m3 / TempParam ^ 2) * PsiM ^ 2
                oneSoil.SeepSaturatedK.Rawls_1993_ksat = KsatInch * 0.0000027777778
                If oneSoil.SeepSaturatedK.Rawls_1993_ksat > 0.0R Then
                    ' Only imperial soils are converted. Metric soils keep the scaled value as it
                    ' is.
                    If oneSoil.SoilUnit = UNIT_TYPE.IMPERIAL Then
                        oneSoil.SeepSaturatedK.Rawls_1993_ksat = UNITS.ConvertUnits("length", False, oneSoil.SeepSaturatedK.Rawls_1993_ksat.Value)
                    End If
                    Return True
                End If

ExitProperly:
                Return False
            End Function

#End Region

#Region "Chapuis"
            ''' <summary>
            ''' Chapuis estimate from D10 and void ratio e: k = 2.4622 * (D10^2 * e^3 / (1 +
            ''' e))^0.7825, divided by 100. For example, with D10 = 0.1 and e = 0.5 the base is
            ''' 0.01*0.125/1.5 = 0.000833, which gives k ≈ 0.00958 and a stored value of about
            ''' 0.0000958.
            ''' </summary>
            Private Shared Function Control_Chapuis(ByVal oneSoil As OneSoil) As Boolean
                Dim D10 As Double, VoidRatio As Double

                If oneSoil Is Nothing Then
                    Return False
                End If
                If oneSoil.GrainsizeDistribution Is Nothing Then
                    Return False
                End If
                If oneSoil.GrainsizeDistribution.GSDataset Is Nothing Then
                    Return False
                End If
                If oneSoil.SoilSettings_SVFlux Is Nothing Then
                    Return False
                End If
                oneSoil.SeepSaturatedK.k_Chapuis = Nothing

                ' A soil whose diameters or volume-mass relations are not validated fails silently
                ' here: nothing is added to ErrorMsg.
                If oneSoil.GrainsizeDistribution.IsDiameterValidated = False OrElse VolumeMassCalculator.VolumeMessCalcValidated(oneSoil) = False Then
                    GoTo ExitProperly
                End If

                D10 = oneSoil.GrainsizeDistribution.D10
                VoidRatio = oneSoil.SoilSettings_General.VoidRatio

                If Not (D10 > 0.0R) Then
                    ErrorMsg.Add("D10 must be present")
                    GoTo ExitProperly
                End If
                If Not (VoidRatio > 0.0R) Then
                    ErrorMsg.Add("Void ratio must be present")
                    GoTo ExitProperly
                End If

                If oneSoil.SoilUnit = UNIT_TYPE.METRIC Then
                    oneSoil.SeepSaturatedK.k_Chapuis = 2.4622 * ((D10 ^ 2 * VoidRatio ^ 3 / (1.0R + VoidRatio)) ^ 0.7825)
                    oneSoil.SeepSaturatedK.k_Chapuis = oneSoil.SeepSaturatedK.k_Chapuis / 100.0R
                Else
                    ' For imperial soils, D10 is divided by 0.03937 before the same formula is
                    ' applied. The result is then divided by 100 and passed to ConvertUnits.
                    oneSoil.SeepSaturatedK.k_Chapuis = 2.4622 * (((D10 / 0.03937!) ^ 2 * VoidRatio ^ 3 / (1.0R + VoidRatio)) ^ 0.7825)
                    oneSoil.SeepSaturatedK.k_Chapuis = UNITS.ConvertUnits("length", False, oneSoil.SeepSaturatedK.k_Chapuis.Value / 100.0R)
                End If
                ' A zero result gives False but stays stored in k_Chapuis, not Nothing.
                If oneSoil.SeepSaturatedK.k_Chapuis > 0.0R Then Return True

ExitProperly:
                Return False
            End Function

#End Region

#Region "NAVFAC"
            ''' <summary>
            ''' NAVFAC estimate: k = 10^(1.291e - 0.6435) * D10^(10^(0.5504 - 0.2937e)), divided by
            ''' 100. With e = 0.5 the multiplier is about 1.005 and the exponent about 2.53. So D10
            ''' = 0.1 gives about 0.00295, stored as about 0.0000295.
            ''' </summary>
            Private Shared Function Control_NAVFAC(ByVal oneSoil As OneSoil) As Boolean
                Dim D10 As Double, VoidRatio As Double

                If oneSoil Is Nothing Then
                    Return False
                End If
                If oneSoil.GrainsizeDistribution Is Nothing Then
                    Return False
                End If
                If oneSoil.GrainsizeDistribution.GSDataset Is Nothing Then
                    Return False
                End If
                If oneSoil.SoilSettings_SVFlux Is Nothing Then
                    Return False
                End If
                oneSoil.SeepSaturatedK.k_NAVFAC = Nothing

                ' Uses the same silent validation gate as Chapuis, so both methods accept and
                ' reject the same soils.
                If oneSoil.GrainsizeDistribution.IsDiameterValidated = False OrElse VolumeMassCalculator.VolumeMessCalcValidated(oneSoil) = False Then
                    GoTo ExitProperly
                End If

                D10 = oneSoil.GrainsizeDistribution.D10
                VoidRatio = oneSoil.SoilSettings_General.VoidRatio

                If Not (D10 > 0.0R) Then
                    ErrorMsg.Add("D10 must be present")
                    GoTo ExitProperly
                End If
                If Not (VoidRatio > 0.0R) Then
                    ErrorMsg.Add("Void ratio must be present")
                    GoTo ExitProperly
                End If

                If oneSoil.SoilUnit = UNIT_TYPE.METRIC Then
                    oneSoil.SeepSaturatedK.k_NAVFAC = 10 ^ (1.291 * VoidRatio - 0.6435) * D10 ^ (10 ^ (0.5504 - 0.2937 * VoidRatio))
                    oneSoil.SeepSaturatedK.k_NAVFAC = oneSoil.SeepSaturatedK.k_NAVFAC / 100.0R
                Else
                    ' For imperial soils, D10 is divided by 0.03937 both inside the power and
                    ' before ConvertUnits, in the same way as Chapuis.
                    oneSoil.SeepSaturatedK.k_NAVFAC = 10 ^ (1.291 * VoidRatio - 0.6435) * (D10 / 0.03937!) ^ (10 ^ (0.5504 - 0.2937 * VoidRatio))
                    oneSoil.SeepSaturatedK.k_NAVFAC = UNITS.ConvertUnits("length", False, oneSoil.SeepSaturatedK.k_NAVFAC.Value / 100.0R)
                End If
                If oneSoil.SeepSaturatedK.k_NAVFAC > 0.0R Then Return True

ExitProperly:
                Return False
            End Function

#End Region

#Region "FairHatch"
            ''' <summary>
            ''' Fair-Hatch estimate from porosity, a sand shape factor, and a specific-surface sum L
            ''' built from the measured sieve points. The measurement unit is fixed by the local
            ''' constant 9.807.
            ''' </summary>
            Private Shared Function Control_FairHatch(ByVal oneSoil As OneSoil) As Boolean
                Dim SaturatedMC As Double
                Dim Sn As Double, L As Double, G2 As Double
                Dim m As Integer
                Dim tempgrndwaterdensity As Single = 9.807

                If oneSoil Is Nothing Then
                    Return False
                End If
                If oneSoil.GrainsizeDistribution Is Nothing Then
                    Return False
                End If
                If oneSoil.GrainsizeDistribution.GSDataset Is Nothing Then
                    Return False
                End If
                If oneSoil.SoilSettings_SVFlux Is Nothing Then
                    Return False
                End If
                oneSoil.SeepSaturatedK.FairHatch_ksat = Nothing

                ' Unlike Chapuis and NAVFAC, this method does not require IsDiameterValidated. It
                ' reads the raw measured grain-size points instead of D10.
                If VolumeMassCalculator.VolumeMessCalcValidated(oneSoil) = False Then
                    GoTo ExitProperly
                End If

                SaturatedMC = oneSoil.SoilSettings_General.satVWC
                ' GetValueOrDefault turns a missing shape factor into 0, which fails the 6.0 to
                ' 7.7 range test with the same message as an out-of-range value.
                Sn = oneSoil.SeepSaturatedK.FairHatch_SandShapeF.GetValueOrDefault()
                If Not (Sn >= 6.0R AndAlso Sn <= 7.7R) Then
                    ErrorMsg.Add("A valid Sand Shape Factor must be present. Values between 6.0 and 7.7 are allowed.")
                    GoTo ExitProperly
                End If
                If Not (SaturatedMC > 0.0R) Then
                    ErrorMsg.Add("Porosity must be present.")
                    GoTo ExitProperly
                End If

                Dim AllDiameters As New List(Of Double)
                Dim AllPercentPassings As New List(Of Double)
                For Each OneGS As GrainsizeData In oneSoil.GrainsizeDistribution.GetMeasuredGrainsizeData
                    AllDiameters.Add(OneGS.ParticleDiameter)
                    AllPercentPassings.Add(OneGS.PercentPassing)
                Next

                ' Imperial diameters are rescaled in place by DataUnitConvert before the sum, so L
                ' is always built from one diameter scale.
                If oneSoil.SoilUnit = UNIT_TYPE.IMPERIAL Then
                    DataUnitConvert(AllDiameters, 25.40005111694336)
                End If

                L = 0.0R
                ' L adds |dP| divided by the mean diameter for each adjacent pair of points. For
                ' example, points (1.0, 100) and (0.5, 60) give 40/0.75 ≈ 53.3. A single point
                ' contributes P/D. An empty list is reported as missing sieve data.
                If AllDiameters.Count > 1 Then
                    For m = 0 To AllDiameters.Count - 2
                        G2 = Math.Abs(AllPercentPassings(m + 1) - AllPercentPassings(m)) / ((AllDiameters(m) + AllDiameters(m + 1)) / 2)
                        L = L + G2
                    Next m
                ElseIf AllDiameters.Count = 1 Then
                    L = AllPercentPassings(0) / AllDiameters(0)
                Else
                    ErrorMsg.Add("Grainsize Sieve Percent Passing information must be entered.")
                    GoTo ExitProperly
                End If
                ' L is zero when every percent passing is the same. Leaving at this point keeps
                ' the formula from dividing by zero.
                If L = 0 Then GoTo ExitProperly

                ' Porosity n enters as n^3/(1-n)^2. The shape factor is divided by 100 and
                ' multiplied by 5L, and the inverse of that product squared is applied. A larger L
                ' or Sn therefore lowers ksat.
                oneSoil.SeepSaturatedK.FairHatch_ksat = 0.00914 * tempgrndwaterdensity / 0.99733 * (SaturatedMC ^ 3 / (1 - SaturatedMC) ^ 2) * (1.0R / (5.0R * (oneSoil.SeepSaturatedK.FairHatch_SandShapeF / 100.0R) * L) ^ 2)
                oneSoil.SeepSaturatedK.FairHatch_ksat = oneSoil.SeepSaturatedK.FairHatch_ksat * 100.0R 'convert to cm/s
                If oneSoil.SeepSaturatedK.FairHatch_ksat > 0.0R Then
                    If oneSoil.SoilUnit = UNIT_TYPE.IMPERIAL Then
                        oneSoil.SeepSaturatedK.FairHatch_ksat = UNITS.ConvertUnits("length", False, oneSoil.SeepSaturatedK.FairHatch_ksat.Value)
                    End If
                    Return True
                End If

ExitProperly:
                Return False
            End Function

#End Region

#Region "Zamarin"
            ''' <summary>
            ''' Zamarin estimate based on an equivalent grain diameter. De is a ByRef output that
            ''' carries the diameter from Calc_EffGrainDia back to the caller, even when the
            ''' function fails after computing it.
            ''' </summary>
            Private Shared Function Control_Zamarin(ByVal oneSoil As OneSoil, ByRef De As Double) As Boolean
                Dim SaturatedMC As Double
                Dim BC As Double	'capillary correction factor
                Dim AC As Double  'coefficient for the ksat of capillary water
                ' Fixed at -1, so the fourth-order polynomial for AC always evaluates to about
                ' 0.5690.
                Dim tempZamarain As Integer = -1

                If oneSoil Is Nothing Then
                    Return False
                End If
                If oneSoil.GrainsizeDistribution Is Nothing Then
                    Return False
                End If
                If oneSoil.GrainsizeDistribution.GSDataset Is Nothing Then
                    Return False
                End If
                If oneSoil.SoilSettings_SVFlux Is Nothing Then
                    Return False
                End If
                oneSoil.SeepSaturatedK.Zamarin_ksat = Nothing

                If VolumeMassCalculator.VolumeMessCalcValidated(oneSoil) = False Then
                    GoTo ExitProperly
                End If

                SaturatedMC = oneSoil.SoilSettings_General.satVWC
                If Not (SaturatedMC > 0.0R) Then
                    ErrorMsg.Add("Porosity must be present")
                    GoTo ExitProperly
                End If

                ' Calc_EffGrainDia is called with the ZAMARIN method. A non-positive diameter ends
                ' the function without adding a message.
                De = Calc_EffGrainDia(oneSoil, SEEP_SATURATED_K_METHOD.ZAMARIN)					'Call calculation of the equivalent grain diameter
                If Not (De > 0.0R) Then GoTo ExitProperly
                ' At n = 0.4, BC ≈ 0.715/1.570 ≈ 0.456. The numerator turns negative once n
                ' exceeds about 0.724, which makes ksat negative, so the function returns False.
                BC = (1.598456 - 2.208714 * SaturatedMC) / (1.0R + 0.731356 * SaturatedMC + 1.731565 * SaturatedMC ^ 2) 'Capillary correction factor from graph linearization

                'Calculate grouped parameters
                AC = 0.59035626 + 0.021360228 * tempZamarain + 0.000025638215 * tempZamarain ^ 2 + 0.0000036569639 * tempZamarain ^ 3 - 0.000000040382952 * tempZamarain ^ 4

                'Calculate ksat value
                oneSoil.SeepSaturatedK.Zamarin_ksat = 8.07 * SaturatedMC ^ 3 / (1.0R - SaturatedMC) ^ 2 * BC * AC * De ^ 2
                ' Divided by 100 for both unit systems. Only imperial soils then go through
                ' ConvertUnits.
                oneSoil.SeepSaturatedK.Zamarin_ksat = oneSoil.SeepSaturatedK.Zamarin_ksat / 100.0R
                If oneSoil.SeepSaturatedK.Zamarin_ksat > 0.0R Then
                    If oneSoil.SoilUnit = UNIT_TYPE.IMPERIAL Then
                        oneSoil.SeepSaturatedK.Zamarin_ksat = UNITS.ConvertUnits("length", False, oneSoil.SeepSaturatedK.Zamarin_ksat.Value)
                        ' De is multiplied by 0.03937 only on imperial success, so on failure the
                        ' caller sees the value Calc_EffGrainDia returned, unchanged.
                        De = De * 0.03937!
                    End If
                    Return True
                End If

ExitProperly:
                Return False
            End Function

#End Region

#Region "USBR"
            ''' <summary>
            ''' USBR estimate from D20 alone: k = 0.36 * D20^2.3 / 100. For example, D20 = 0.2 gives
            ''' 0.36*0.0247 ≈ 0.00889, stored as about 0.0000889.
            ''' </summary>
            Private Shared Function Control_USBR(ByVal oneSoil As OneSoil) As Boolean
                Dim tempD20 As Double
                If oneSoil Is Nothing Then
                    Return False
                End If
                If oneSoil.GrainsizeDistribution Is Nothing Then
                    Return False
                End If
                If oneSoil.GrainsizeDistribution.GSDataset Is Nothing Then
                    Return False
                End If
                If oneSoil.SoilSettings_SVFlux Is Nothing Then
                    Return False
                End If
                oneSoil.SeepSaturatedK.USBR_ksat = Nothing

                ' Only the diameter validation is required here. No void ratio or porosity is
                ' used, so the volume-mass check is skipped.
                If oneSoil.GrainsizeDistribution.IsDiameterValidated = False Then
                    GoTo ExitProperly
                End If

                tempD20 = oneSoil.GrainsizeDistribution.D20

                If Not (tempD20 > 0.0R) Then
                    ErrorMsg.Add("D20 must be present")
                    GoTo ExitProperly
                End If

                If oneSoil.SoilUnit = UNIT_TYPE.METRIC Then
                    oneSoil.SeepSaturatedK.USBR_ksat = 0.36 * tempD20 ^ 2.3
                    oneSoil.SeepSaturatedK.USBR_ksat = oneSoil.SeepSaturatedK.USBR_ksat / 100.0R
                Else
                    ' As in the other diameter methods, imperial D20 is divided by 0.03937 before
                    ' the power and the result goes through ConvertUnits.
                    oneSoil.SeepSaturatedK.USBR_ksat = 0.36 * (tempD20 / 0.03937!) ^ 2.3
                    oneSoil.SeepSaturatedK.USBR_ksat = UNITS.ConvertUnits("length", False, oneSoil.SeepSaturatedK.USBR_ksat.Value / 100.0R)
                End If
                If oneSoil.SeepSaturatedK.USBR_ksat > 0.0R Then Return True
ExitProperly:
                Return False
            End Function

#End Region

#Region "Terzaghi"
            ''' <summary>
            ''' Terzaghi estimate: k = 200 * e^2 * D10^2 / 100. For example, e = 0.5 and D10 = 0.1
            ''' give 200*0.25*0.01 = 0.5, stored as 0.005.
            ''' </summary>
            Private Shared Function Control_Terzaghi(ByVal oneSoil As OneSoil) As Boolean
                Dim tempD10 As Double
                Dim tempVoidRatio As Double
                If oneSoil Is Nothing Then
                    Return False
                End If
                If oneSoil.GrainsizeDistribution Is Nothing Then
                    Return False
                End If
                If oneSoil.SoilSettings_SVFlux Is Nothing Then
                    Return False
                End If
                oneSoil.SeepSaturatedK.Terzaghi_ksat = Nothing

                ' Unlike the other D10 methods, this one checks only IsValidDouble. It does not
                ' require GSDataset or IsDiameterValidated, and an invalid value returns without a
                ' message.
                If Validator.IsValidDouble(oneSoil.GrainsizeDistribution.D10) = False OrElse Validator.IsValidDouble(oneSoil.SoilSettings_General.VoidRatio) = False Then
                    Return False
                End If
                tempD10 = oneSoil.GrainsizeDistribution.D10
                tempVoidRatio = oneSoil.SoilSettings_General.VoidRatio

                If Not (tempD10 > 0.0R) Then
                    ErrorMsg.Add("D10 must be present")
                    GoTo ExitProperly
                End If
                If Not (tempVoidRatio > 0.0R) Then
                    ErrorMsg.Add("Void ratio must be present")
                    GoTo ExitProperly
                End If

                If oneSoil.SoilUnit = UNIT_TYPE.METRIC Then
                    oneSoil.SeepSaturatedK.Terzaghi_ksat = 200.0R * tempVoidRatio ^ 2 * tempD10 ^ 2
                    oneSoil.SeepSaturatedK.Terzaghi_ksat = oneSoil.SeepSaturatedK.Terzaghi_ksat / 100.0R
                Else
                    ' Imperial D10 is divided by 0.03937 before squaring, and the result goes
                    ' through ConvertUnits after the division by 100.
                    oneSoil.SeepSaturatedK.Terzaghi_ksat = 200.0R * tempVoidRatio ^ 2 * (tempD10 / 0.03937!) ^ 2
                    oneSoil.SeepSaturatedK.Terzaghi_ksat = UNITS.ConvertUnits("length", False, oneSoil.SeepSaturatedK.Terzaghi_ksat.Value / 100.0R)
                End If
                ' A zero product gives False but stays stored in Terzaghi_ksat.
                If oneSoil.SeepSaturatedK.Terzaghi_ksat > 0.0R Then Return True

ExitProperly:
                Return False
            End Function

#End Region

        End Class

    End Class

End Namespace
