' Estimates saturated hydraulic conductivity (ksat) and soil-water characteristic curve (SWCC)
' parameters for one soil, using its grain-size distribution and volume-mass properties.
' SaturatedKsatEstimation reads the soil's selected method and dispatches to one Control_ routine.
' Each routine checks its inputs, clears its own result field on SeepSaturatedK, computes a value
' and returns True only when that value is usable. The two SWCC routines work the same way: they
' clear their result object, build a curve, score it against any measured SWCC, and locate the
' air-entry value. Failure messages collect in the shared ErrorMsg list.
Imports DotSpatial.Projections
Imports ExcelDataReader
Imports NLog
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.Materials.SVFlux.Permeability
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCC
Imports SYMENIA.SYMENIAUtilities


Namespace SVSFEModels.Materials


    Partial Public Class MaterialFittingAndEstimation


        ''' <summary>
        ''' Saturated Hydraulic Coefficient Estimation
        ''' </summary>
        Partial Public Class SaturatedPermeability

            ''' <summary>
            ''' Returns True only when the chosen method wrote a result. The Constant method counts
            ''' as success without computing anything. Methods that need a user-supplied constant
            ''' fall through to the final False when that constant is missing or not positive.
            ''' </summary>
            Public Shared Function SaturatedKsatEstimation(ByVal oneSoil As OneSoil) As Boolean
                ' Creates the result holder on first use, so the Control_ routines below can write
                ' into it without null checks.
                If oneSoil.SeepSaturatedK Is Nothing Then oneSoil.SeepSaturatedK = New SEEP_SATURATED_K()
                ' The effective diameter is reset before dispatch, so the Zamarin, Kruger, Kozeny
                ' and Beyer routines always receive 0 as their diameter argument from this method.
                oneSoil.SeepSaturatedK.de = 0

                ' ErrorMsg is shared, so only messages from this run remain for the caller to
                ' read.
                ErrorMsg.Clear()
                Select Case oneSoil.SoilSettings_SVFlux.SatKMethod
                    Case SEEP_SATURATED_K_METHOD.Constant
                        ' A constant ksat is entered by the user, so there is nothing to estimate.
                        Return True
                    Case SEEP_SATURATED_K_METHOD.INVERSE
                        Return Control_Inverse(oneSoil)
                    Case SEEP_SATURATED_K_METHOD.SLICHTER
                        Return Control_Slichter(oneSoil)
                    Case SEEP_SATURATED_K_METHOD.RAWLS_1983
                        Return Control_Rawls1983(oneSoil)
                    Case SEEP_SATURATED_K_METHOD.RAWLS_1993
                        Return Control_Rawls1993(oneSoil)
                    Case SEEP_SATURATED_K_METHOD.CHAPUIS
                        Return Control_Chapuis(oneSoil)
                    Case SEEP_SATURATED_K_METHOD.NAVFAC
                        Return Control_NAVFAC(oneSoil)
                    Case SEEP_SATURATED_K_METHOD.FAIR_HATCH
                        ' Fair-Hatch runs only with a positive sand shape factor. With no factor,
                        ' or a factor of 0 or less, the Select ends and the method returns False.
                        If oneSoil.SeepSaturatedK IsNot Nothing AndAlso oneSoil.SeepSaturatedK.FairHatch_SandShapeF.HasValue AndAlso oneSoil.SeepSaturatedK.FairHatch_SandShapeF > 0 Then
                            Return Control_FairHatch(oneSoil)
                        End If
                    Case SEEP_SATURATED_K_METHOD.ZAMARIN
                        Return Control_Zamarin(oneSoil, oneSoil.SeepSaturatedK.de)
                    Case SEEP_SATURATED_K_METHOD.USBR
                        Return Control_USBR(oneSoil)
                    Case SEEP_SATURATED_K_METHOD.TERZAGHI
                        Return Control_Terzaghi(oneSoil)
                    Case SEEP_SATURATED_K_METHOD.KRUGER
                        Return Control_Krugerksat(oneSoil, oneSoil.SeepSaturatedK.de)
                    Case SEEP_SATURATED_K_METHOD.KOZENY
                        Return Control_Kozenyksat(oneSoil, oneSoil.SeepSaturatedK.de)
                    Case SEEP_SATURATED_K_METHOD.KOZENY_CARMAN
                        If oneSoil.SeepSaturatedK IsNot Nothing AndAlso oneSoil.SeepSaturatedK.Kozeny_Constant.HasValue AndAlso oneSoil.SeepSaturatedK.Kozeny_Constant > 0 Then
                            Return Control_KozenyCarman(oneSoil)
                        End If
                    Case SEEP_SATURATED_K_METHOD.HAZEN
                        If oneSoil.SeepSaturatedK IsNot Nothing AndAlso oneSoil.SeepSaturatedK.Hazens_Constant.HasValue AndAlso oneSoil.SeepSaturatedK.Hazens_Constant > 0 Then
                            Return Control_Hazens_ksat(oneSoil)
                        End If
                    Case SEEP_SATURATED_K_METHOD.BEYER
                        Return Control_Beyer(oneSoil, oneSoil.SeepSaturatedK.de)
                    Case Else
                        'do nothing
                End Select
                ' Reached by unknown methods and by the guarded cases whose constant check failed.
                Return False
            End Function

            ''' <summary>
            ''' Fits ksat by comparing the soil's measured grain-size curve with a digitised
            ''' permeability curve. The average vertical distance between the two curves is a log10
            ''' value, which is raised back to a conductivity. It needs measured grain-size data,
            ''' valid volume-mass data and a valid air-entry value.
            ''' </summary>
            Private Shared Function Control_Inverse(ByVal oneSoil As OneSoil) As Boolean
                If oneSoil Is Nothing Then Return False
                If oneSoil.GrainsizeDistribution Is Nothing Then Return False
                If oneSoil.GrainsizeDistribution.GSDataset Is Nothing Then Return False
                If oneSoil.SoilSettings_SVFlux Is Nothing Then Return False
                ' Clears the previous result before any check that can fail, so a failed run
                ' leaves Nothing rather than an outdated value.
                oneSoil.SeepSaturatedK.Inverse_ksat = Nothing

                Dim psie As Double
                Dim n As Double
                Dim a As Double
                Dim m As Double
                Dim D1007 As Double
                Dim D1008 As Double
                Dim D1009 As Double
                Dim D1010 As Double
                Dim D1011 As Double
                Dim D1012 As Double
                Dim D1013 As Double
                Dim D1014 As Double
                Dim D1015 As Double
                Dim rHeight As Double

                Dim D1016 As Double
                Dim Ldiameter As New List(Of Double)
                Dim Ppassing As New List(Of Double)


                ' An empty dataset skips the whole fit and returns False.
                If oneSoil.GrainsizeDistribution.GSDataset.Count > 0 Then
                    For Each el In oneSoil.GrainsizeDistribution.GetMeasuredGrainsizeData
                        Ldiameter.Add(el.ParticleDiameter)
                        Ppassing.Add(el.PercentPassing)
                    Next
                    ' Imperial diameters are scaled by about 25.4 to millimetres, the same unit
                    ' the comparison curve uses.
                    If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then GeneralCode.DataUnitConvert(Ldiameter, 25.40005111694336)

                    ' Find_Param must succeed before the fit continues. Its outputs fill the local
                    ' parameter variables.
                    If GeneralCode.Find_Param(2, oneSoil, -1, False, psie, n, a, m, D1007, D1008, D1009, D1010, D1011, D1012, D1013, D1014, D1015) Then
                        If VolumeMassCalculator.VolumeMessCalcValidated(oneSoil) Then

                            ' Get_VolumeMass returns a keyed dictionary of derived properties. A
                            ' Nothing result skips the water-content read.
                            Dim dict_VolMass = SVSFEModels.Materials.SVFlux.SWCCEstimation.Get_VolumeMass(oneSoil, False)
                            If dict_VolMass Is Nothing = False Then D1016 = dict_VolMass.Item("watercontent")

                            'check if AEV exsists otherwise do not run prediction method
                            If oneSoil.SeepSoilFX.IsAEVValid = False Then
                                ' Without a valid air-entry value the permeability curve cannot be
                                ' digitised, so the method stops here with a translated message
                                ' naming the soil.
                                ErrorMsg.Add(GlobalSettings.Language.Translate("TR_MissingPeltatraAEVValue'{param1}'", oneSoil.SoilName, Nothing, Nothing, Nothing, Nothing) & "'!")
                                Return False
                            End If

                            Dim VecX As New List(Of Double)
                            Dim VecY As New List(Of Double)
                            Dim fxAEV = oneSoil.SeepSoilFX.AEV
                            rHeight = 1
                            Dim numPtssc As Integer = 0
                            Dim dbsuctionMin As Double = 0
                            Dim dbsuctionMax As Double = 0
                            Dim mininumSuctionStartPoint As Integer
                            ' Digitising runs only when the suction range for the unit system is
                            ' available. Otherwise numPtssc stays 0 and the method returns False.
                            If SV5_Graph_Properties.Get_SuctionMinMax(oneSoil.SoilUnit, dbsuctionMin, dbsuctionMax, False, mininumSuctionStartPoint) Then
                                ' Fills VecX and VecY with the permeability curve and returns the
                                ' point count.
                                numPtssc = SYMENIAGraphRoutines.Digi_PermFX(rHeight, True, 0.0000000000000000000000001, oneSoil, oneSoil.SoilUnit, mininumSuctionStartPoint,
                                                                        False, -1, False, False, VecX, VecY)
                            End If


                            If numPtssc > 0 Then
                                ' The distance is in log10 units. A result of -5, for example,
                                ' gives 10 ^ -5 = 1e-5 on the next line.
                                Dim inverseKsat = GeneralCode.Average_Vertical_Dist(VecX, VecY, Ldiameter, Ppassing, 1)
                                oneSoil.SeepSaturatedK.Inverse_ksat = 10 ^ inverseKsat
                                Return True
                            End If
                        End If
                    End If
                End If

                Return False
            End Function

            ''' <summary>
            ''' Slichter estimate from porosity (saturated volumetric water content) and D10:
            ''' 98.314839 * porosity ^ 3.2808 * D10², divided by 100. Example for metric input:
            ''' porosity 0.4 gives 0.4 ^ 3.2808 ≈ 0.0495, and with D10 0.1 the result is 98.31 *
            ''' 0.0495 * 0.01 / 100 ≈ 4.9e-4.
            ''' </summary>
            Private Shared Function Control_Slichter(ByVal oneSoil As OneSoil) As Boolean
                If oneSoil Is Nothing Then Return False
                If oneSoil.GrainsizeDistribution Is Nothing Then Return False
                If oneSoil.GrainsizeDistribution.GSDataset Is Nothing Then Return False
                If oneSoil.SoilSettings_SVFlux Is Nothing Then Return False
                ' Cleared first, so that any failed path below leaves no earlier value behind.
                oneSoil.SeepSaturatedK.Slichter_ksat = Nothing

                Dim porosity As Double
                Dim d10 As Double

                'calculate using D10
                If oneSoil.GrainsizeDistribution.IsDiameterValidated AndAlso VolumeMassCalculator.VolumeMessCalcValidated(oneSoil) Then
                    ' Runs only when the diameters and volume-mass data are validated. If not, no
                    ' message is added and the method returns False.
                    porosity = oneSoil.SoilSettings_General.satVWC
                    d10 = oneSoil.GrainsizeDistribution.D10
                    If d10 > 0 Then
                        If porosity > 0 Then
                            If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.METRIC Then
                                ' The metric branch uses D10 as stored.
                                oneSoil.SeepSaturatedK.Slichter_ksat = 98.314839 * porosity ^ 3.2808399200439453 * d10 ^ 2
                                oneSoil.SeepSaturatedK.Slichter_ksat /= 100
                            Else
                                'd10 must convert to millimetres
                                oneSoil.SeepSaturatedK.Slichter_ksat = 98.314839 * porosity ^ 3.2808399200439453 * (d10 / 0.03937000036239624) ^ 2
                                ' The imperial branch divides D10 by 0.03937 (inches per
                                ' millimetre) to get millimetres. After the same /100 scaling, the
                                ' next line converts the result back through the length
                                ' conversion.
                                oneSoil.SeepSaturatedK.Slichter_ksat /= 100
                                oneSoil.SeepSaturatedK.Slichter_ksat = GeneralDEF.UNITS.ConvertUnits("length", False, oneSoil.SeepSaturatedK.Slichter_ksat.Value)
                            End If
                            ' A zero or negative result is rejected without a message.
                            If oneSoil.SeepSaturatedK.Slichter_ksat > 0 Then
                                Return True
                            End If
                        Else
                            ErrorMsg.Add("Porosity must be present")
                        End If
                    Else
                        ErrorMsg.Add("D10 must be present")
                    End If
                End If
                Return False
            End Function

            ''' <summary>
            ''' Rawls 1983 regression in sand percentage, clay percentage and porosity. The
            ''' exponential of a polynomial is scaled to m/s. Both USDA percentages must be valid
            ''' numbers, and porosity must be positive.
            ''' </summary>
            Private Shared Function Control_Rawls1983(ByVal oneSoil As OneSoil) As Boolean
                If oneSoil Is Nothing Then Return False
                If oneSoil.GrainsizeDistribution Is Nothing Then Return False
                If oneSoil.SoilSettings_SVFlux Is Nothing Then Return False
                ' Reset before the calculation so a rejected input leaves Nothing.
                oneSoil.SeepSaturatedK.Rawls_1983_ksat = Nothing

                Dim ksatBmax As Double
                Dim vcFsilt As Double
                Dim vcFsand As Double
                Dim vcForgm As Double
                Dim porosity As Double
                Dim sandFrac As Double
                Dim clayFrac As Double

                If Validator.IsValidDouble(oneSoil.GrainsizeDistribution.USDA_Percent_Sand) AndAlso
                    Validator.IsValidDouble(oneSoil.GrainsizeDistribution.USDA_Percent_Clay) Then
                    porosity = oneSoil.SoilSettings_General.satVWC
                    sandFrac = oneSoil.GrainsizeDistribution.USDA_Percent_Sand
                    clayFrac = oneSoil.GrainsizeDistribution.USDA_Percent_Clay

                    If porosity > 0 Then
                        ' Either the sand or the clay percentage must be above zero.
                        If sandFrac > 0 OrElse clayFrac > 0 Then
                            ' Negative percentages are clamped to 0 before they enter the
                            ' polynomial. One of the two percentages is already known to be
                            ' positive.
                            vcFsilt = IIf(clayFrac > 0, clayFrac, 0)
                            vcFsand = IIf(sandFrac > 0, sandFrac, 0)
                            vcForgm = IIf(porosity > 0, porosity, 0)

                            ' Math.Exp keeps ksatBmax positive for any finite polynomial. A very
                            ' large exponent overflows to infinity, and a very negative one
                            ' underflows toward 0.
                            ksatBmax = Math.Exp(19.52348 * vcForgm - 8.96847 - 0.028212 * vcFsilt + 0.00018107 * vcFsand ^ 2 - 0.0094125 * vcFsilt ^ 2 -
                                        8.395215 * vcForgm ^ 2 + 0.077718 * vcFsand * vcForgm - 0.00298 * vcFsand ^ 2 * vcForgm ^ 2 - 0.019492 * vcFsilt ^ 2 * vcForgm ^ 2 +
                                        0.0000173 * vcFsand ^ 2 * vcFsilt + 0.02733 * vcFsilt ^ 2 * vcForgm + 0.001434 * vcFsand ^ 2 * vcForgm - 0.0000035 * vcFsilt ^ 2 * vcFsand)
                            ' 0.00000277777778 is 1/360000, the factor from cm/h to m/s. For
                            ' example, 1 cm/h gives 2.78e-6 m/s.
                            oneSoil.SeepSaturatedK.Rawls_1983_ksat = ksatBmax * 0.00000277777778 'Convert to m/s
                            If oneSoil.SeepSaturatedK.Rawls_1983_ksat > 0 Then
                                ' Only imperial soils are converted. Metric soils keep the m/s
                                ' value.
                                If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                                    oneSoil.SeepSaturatedK.Rawls_1983_ksat = GeneralDEF.UNITS.ConvertUnits("length", False, oneSoil.SeepSaturatedK.Rawls_1983_ksat.Value)
                                End If
                                Return True
                            End If
                        Else
                            ErrorMsg.Add("Either USDA % clay or USDA % silt must be present to estimate Rawls 1983 ksat")
                        End If
                    Else
                        ErrorMsg.Add("Porosity must be present")
                    End If
                End If
                Return False
            End Function


        End Class


        Partial Public Class SWCCMethods

            ''' <summary>
            ''' Predicts a wetting SWCC from the unimodal grain-size fit, using an Arya-type
            ''' digitisation with a Tyler alpha. It then scores the curve against any measured SWCC
            ''' as 1 - SSres/SStot, and finds the air-entry value and maximum slope on a normalised
            ''' copy of the curve.
            ''' </summary>
            Private Shared Sub SWCCEstimationTEstimation(ByVal oneSoil As OneSoil)
                If oneSoil Is Nothing Then Return
                If oneSoil.SeepSWCCEstimationT Is Nothing Then Return
                Dim specificGravity As Double
                Dim dbc As Double 'initial volumetric water content
                Dim dbce As Double
                Dim dWaterContent As Double
                Dim voidRatio As Double 'Void ratio
                '1 Tyler Vec parameters for wetting curve
                Dim Soils1TylerWVec_x As New Generic.List(Of Double)
                Dim Soils1TylerWVec_y As New Generic.List(Of Double)

                Dim geometricStandardDeviation As Double
                Dim valueN As Double 'fitting parameter
                Dim d1002 As Double
                Dim dbLpS As Double
                Dim Tyler_Alpha As Double
                Dim hrGeometricMeanDiameter As Double
                Dim numPtssc As Integer

                Dim squaredResiduals As Double
                Dim xExp As New Generic.List(Of Double)
                Dim yExp As New Generic.List(Of Double)
                Dim numberofDataPoints As Integer
                Dim Total_SS As Double

                Dim IsSuccess As Boolean
                Dim Tyler_AEV As Double
                Dim Tyler_M As Double
                Dim Tyler_N As Double
                Dim Tyler_MaxSlope As Double

                ' All outputs are cleared and Predicted is set False first. Every early Return
                ' therefore leaves the object marked as not predicted.
                oneSoil.SeepSWCCEstimationT.Tyler_AEV = Nothing
                oneSoil.SeepSWCCEstimationT.Tyler_Alpha = Nothing
                oneSoil.SeepSWCCEstimationT.Tyler_Error = Nothing
                oneSoil.SeepSWCCEstimationT.Tyler_Max_Slope = Nothing
                oneSoil.SeepSWCCEstimationT.Tyler_Predicted = False

                Dim dictyWC As Dictionary(Of String, Double)
                ' The volume-mass dictionary supplies void ratio, densities, saturation, specific
                ' gravity and water content. When it is Nothing, the routine returns with outputs
                ' cleared.
                dictyWC = SVSFEModels.Materials.SVFlux.SWCCEstimation.Get_VolumeMass(oneSoil, False)
                If dictyWC Is Nothing = False Then
                    voidRatio = dictyWC.Item("voidratio")
                    dWaterContent = dictyWC.Item("totaldensity")
                    dbc = dictyWC.Item("drydensity") '"dbc ======initial volumetric water content
                    dbce = dictyWC.Item("saturation")
                    specificGravity = dictyWC.Item("specificgravity")
                    dbLpS = dictyWC.Item("watercontent")
                Else
                    Return
                End If


                Dim D1006 As Double

                'NOTE! Only unimodal curves are possible at the moment

                If oneSoil.GrainsizeDistribution.IsUnimodalValidated Then

                    ' The unimodal fit parameters are read only after IsUnimodalValidated. Bimodal
                    ' grain-size data produce no prediction.
                    geometricStandardDeviation = oneSoil.GrainsizeDistribution.agr
                    valueN = oneSoil.GrainsizeDistribution.ngr
                    hrGeometricMeanDiameter = oneSoil.GrainsizeDistribution.mgr
                    d1002 = oneSoil.GrainsizeDistribution.hrgr

                    ' A non-positive alpha skips everything below, so Tyler_Predicted stays False.
                    Tyler_Alpha = SVSFEModels.Materials.SVFlux.SWCCEstimation.Tyler_Alpha(oneSoil)
                    D1006 = oneSoil.GrainsizeDistribution.Smallest_Particle_Size
                    If Tyler_Alpha > 0 Then
                        ' Fills the wetting-curve vectors and returns the number of points. Alpha
                        ' is stored only when at least one point was produced.
                        numPtssc = SVSFEModels.Materials.SVFlux.SWCCEstimation.Digi_SWCCArya(50, Tyler_Alpha, geometricStandardDeviation, valueN, hrGeometricMeanDiameter, d1002,
                                                                                             D1006, voidRatio, dbc, specificGravity, dbce, Soils1TylerWVec_x, Soils1TylerWVec_y, oneSoil.SoilUnit)
                        If numPtssc > 0 Then
                            oneSoil.SeepSWCCEstimationT.Tyler_Alpha = Tyler_Alpha
                        End If

                        'If experimental SWCC exsists then we can calculate the error
                        If SVSFEModels.Materials.SVFlux.SWCCEstimation.Get_SWCC_Experimental(oneSoil, xExp, yExp) > 2 Then
                            ' More than 2 measured points are required to score the fit. With 2 or
                            ' fewer, the error is left as Nothing.
                            numberofDataPoints = xExp.Count
                            ' A total sum of squares of 0 (all measured values equal) would divide
                            ' by zero, so no score is stored in that case.
                            Total_SS = GeneralCode.CalcSStot(yExp, -1)
                            If Total_SS > 0 Then
                                squaredResiduals = GeneralCode.Squared_Residual(numPtssc, numberofDataPoints, Soils1TylerWVec_x, Soils1TylerWVec_y, xExp, yExp, -1)
                                ' Coefficient of determination: residual sum 0.02 with total sum
                                ' 0.5 gives 1 - 0.04 = 0.96. A poor fit can score below 0.
                                squaredResiduals = 1 - (squaredResiduals / Total_SS)

                                oneSoil.SeepSWCCEstimationT.Tyler_Error = squaredResiduals
                            End If
                        Else
                            oneSoil.SeepSWCCEstimationT.Tyler_Error = Nothing
                        End If

                        'check normalisation 
                        Dim Tyler_w As New List(Of Double)(Soils1TylerWVec_y)
                        ' A copy is normalised by the water content. The original vector is left
                        ' unchanged. At least 3 points are needed, and Normalize must succeed
                        ' before the air-entry search runs.
                        If (numPtssc > 2) AndAlso GeneralCode.Normalize(numPtssc, Tyler_w, dbLpS) Then

                            ' Determine_AirEntry_Generic returns the air-entry value and maximum
                            ' slope through its ByRef arguments. Only those two are stored.
                            IsSuccess = GeneralCode.Determine_AirEntry_Generic(numPtssc, Soils1TylerWVec_x, Tyler_w, Tyler_AEV, Tyler_M, Tyler_N, Tyler_MaxSlope, New SIMPLE_2D_POINT_D())

                            If (IsSuccess) Then
                                oneSoil.SeepSWCCEstimationT.Tyler_AEV = Tyler_AEV
                                oneSoil.SeepSWCCEstimationT.Tyler_Max_Slope = Tyler_MaxSlope
                            Else
                                oneSoil.SeepSWCCEstimationT.Tyler_AEV = Nothing
                                oneSoil.SeepSWCCEstimationT.Tyler_Max_Slope = Nothing
                            End If
                        End If
                        ' Marks the prediction as done once alpha is positive, even when no points
                        ' were produced or no air-entry value was found.
                        oneSoil.SeepSWCCEstimationT.Tyler_Predicted = True

                    End If
                End If
            End Sub


            ''' <summary>
            ''' Predicts a van Genuchten SWCC from the Vereecken regression on USDA sand and clay
            ''' percentages, organic content and total density. It digitises the curve, scores it
            ''' against measured data, and finds the air-entry value on a normalised copy.
            ''' </summary>
            Private Shared Sub SWCCEstimationVEstimation(oneSoil As OneSoil)
                If oneSoil Is Nothing Then Return
                If oneSoil.SeepSWCCEstimationV Is Nothing Then Return
                Dim waterContent As Double
                Dim dWaterContent As Double
                Dim clayContent As Double
                Dim OrganicContent As Double
                Dim bins As Double
                Dim dbalphaD As Double
                Dim dbNd As Double
                '1 for drying curve
                Dim Soils1DVec_x As New Generic.List(Of Double)
                Dim Soils1DVec_y As New Generic.List(Of Double)
                Dim xExp As New Generic.List(Of Double)
                Dim yExp As New Generic.List(Of Double)
                Dim numPtssc As Integer
                Dim numberofDataPoints As Integer
                Dim Total_SS As Double
                Dim squaredResiduals As Double


                Dim Vereecken_AEV As Double
                Dim Vereecken_M As Double
                Dim Vereecken_N As Double
                Dim Vereecken_MaxSlope As Double

                ' Clears every output and sets Predicted to False, so an early exit leaves no mix
                ' of old and new parameters.
                oneSoil.SeepSWCCEstimationV.Vereecken_AEV = Nothing
                oneSoil.SeepSWCCEstimationV.Vereecken_avg = Nothing
                oneSoil.SeepSWCCEstimationV.Vereecken_Error = Nothing
                oneSoil.SeepSWCCEstimationV.Vereecken_Max_Slope = Nothing
                oneSoil.SeepSWCCEstimationV.Vereecken_mvg = Nothing
                oneSoil.SeepSWCCEstimationV.Vereecken_nvg = Nothing
                oneSoil.SeepSWCCEstimationV.Vereecken_Predicted = False
                oneSoil.SeepSWCCEstimationV.Vereecken_Residual_WC = Nothing

                Dim dictyWC As Dictionary(Of String, Double)
                ' Only total density and water content are taken from the volume-mass dictionary.
                ' A Nothing dictionary ends the routine with outputs cleared.
                dictyWC = SVSFEModels.Materials.SVFlux.SWCCEstimation.Get_VolumeMass(oneSoil, False)
                If dictyWC Is Nothing = False Then
                    dWaterContent = dictyWC.Item("totaldensity")
                    waterContent = dictyWC.Item("watercontent")
                Else
                    Return
                End If

                ' Requires validated USDA percentages. Otherwise nothing is predicted.
                If oneSoil.GrainsizeDistribution.IsUSDAPercentageValidated Then

                    clayContent = oneSoil.GrainsizeDistribution.USDA_Percent_Clay
                    Dim sandContent = oneSoil.GrainsizeDistribution.USDA_Percent_Sand
                    OrganicContent = oneSoil.GrainsizeDistribution.Percent_Organic

                    ' Digi_Vereecken returns alpha, n and a residual water content through ByRef
                    ' arguments. Nothing below runs when it reports failure.
                    If SVSFEModels.Materials.SVFlux.SWCCEstimation.Digi_Vereecken(sandContent, clayContent, dWaterContent, OrganicContent, dbalphaD, dbNd, bins, oneSoil.SoilUnit) Then
                        ' The residual becomes a fraction of the saturated water content. For
                        ' example, 0.05 / 0.4 = 0.125.
                        bins = bins / waterContent
                        ' Digitised with m fixed at 1 and the normalised residual, in the soil's
                        ' own unit system, before any alpha conversion.
                        numPtssc = SVSFEModels.Materials.SVFlux.SWCCEstimation.Digi_SWCC(waterContent, dbalphaD, dbNd, 1, bins, SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten,
                                                                                              Soils1DVec_x, Soils1DVec_y, oneSoil.SoilUnit)
                        If numPtssc > 0 Then
                            ' The imperial alpha is converted for storage only after the curve has
                            ' been built with the unconverted value.
                            If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                                dbalphaD = GeneralDEF.UNITS.ConvertUnits("inversestress", False, dbalphaD)
                            End If

                            oneSoil.SeepSWCCEstimationV.Vereecken_avg = dbalphaD
                            oneSoil.SeepSWCCEstimationV.Vereecken_nvg = dbNd
                            ' m is stored as the same constant 1 that was used to digitise the
                            ' curve.
                            oneSoil.SeepSWCCEstimationV.Vereecken_mvg = 1
                            oneSoil.SeepSWCCEstimationV.Vereecken_Residual_WC = bins
                        End If

                        'If experimental SWCC exists then calculate the error
                        If SVSFEModels.Materials.SVFlux.SWCCEstimation.Get_SWCC_Experimental(oneSoil, xExp, yExp) > 2 Then
                            ' As for Tyler, the score needs more than 2 measured points and a
                            ' positive total sum of squares. An R² of 1 means a perfect match.
                            numberofDataPoints = xExp.Count
                            Total_SS = GeneralCode.CalcSStot(yExp, -1)

                            If Total_SS > 0 Then
                                squaredResiduals = GeneralCode.Squared_Residual(numPtssc, numberofDataPoints, Soils1DVec_x, Soils1DVec_y, xExp, yExp, -1)
                                squaredResiduals = 1 - (squaredResiduals / Total_SS)
                                oneSoil.SeepSWCCEstimationV.Vereecken_Error = squaredResiduals
                            End If
                        Else
                            oneSoil.SeepSWCCEstimationV.Vereecken_Error = Nothing
                        End If
                        'check normalisation

                        Dim Vereecken_w As New List(Of Double)(Soils1DVec_y)
                        ' Normalising a copy keeps the stored curve vectors in water-content
                        ' units. The air-entry search needs at least 3 points.
                        If (numPtssc > 2) AndAlso GeneralCode.Normalize(numPtssc, Vereecken_w, waterContent) Then
                            Dim _IsSuccess = GeneralCode.Determine_AirEntry_Generic(numPtssc, Soils1DVec_x, Vereecken_w, Vereecken_AEV, Vereecken_M, Vereecken_N, Vereecken_MaxSlope, New SIMPLE_2D_POINT_D())

                            If (_IsSuccess) Then
                                oneSoil.SeepSWCCEstimationV.Vereecken_AEV = Vereecken_AEV
                                oneSoil.SeepSWCCEstimationV.Vereecken_Max_Slope = Vereecken_MaxSlope
                            Else
                                oneSoil.SeepSWCCEstimationV.Vereecken_AEV = Nothing
                                oneSoil.SeepSWCCEstimationV.Vereecken_Max_Slope = Nothing
                            End If
                        End If

                        ' Set once the Vereecken regression succeeds, even if no curve points or
                        ' air-entry value resulted.
                        oneSoil.SeepSWCCEstimationV.Vereecken_Predicted = True 'Update the status of prediction
                    End If
                End If
            End Sub

        End Class

    End Class

End Namespace
