Imports Xunit
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SVSFEModels.ClimateBC

''' <summary>
''' Exercises the soil-material calculations: fits and estimates of water retention, conductivity,
''' thermal, unfrozen water, shear, compression, classification, unit conversion and saving. Most
''' tests start from SoilWithPeltatraFit (a fitted Peltatra-Xing curve, saturated VWC 0.4) or
''' SoilWithVolumeMass (which adds matching volume-mass values and an empty grain-size record). Each
''' test then builds the expected result itself, often with FX or FXp, and compares it with what the
''' program computes or draws. Private fitting routines are reached through reflection. Where a
''' message box may open, a Windows Forms timer answers or closes the open forms every 200 ms, and
''' ModelOf supplies a minimal 2D model in the chosen unit system.
''' </summary>
Public Class MaterialsTests

    ''' <summary>
    ''' Gives a soil whose saturated VWC is 0.4 and whose Peltatra-Xing fit is a 10, n 2, m 1, hr
    ''' 3000, the same parameters FX writes out by hand. A test that changes these fields can no
    ''' longer compare against FX without adjusting it.
    ''' </summary>
    Private Shared Function SoilWithPeltatraFit() As OneSoil
        Dim soil As New OneSoil(Guid.NewGuid())
        soil.SoilSettings_General.satVWC = 0.4
        soil.SeepSoilFX = New SWCC.SEEP_SOIL_FX() With {.af = 10.0, .nf = 2.0, .mf = 1.0, .hr = 3000.0}
        Return soil
    End Function

    <Fact>
    Public Sub FittedPeltatraCurveIsReadBackFromTheSoil()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        Dim thetaS, a, n, m, hr As Double
        ' Get_Theta_S reads the saturated VWC, 0.4 here, into thetaS and returns True when it can
        ' be read; every curve value below is scaled by it.
        Assert.True(GeneralCode.Get_Theta_S(soil, False, thetaS))
        ' Find_Param fills a, n, m and hr from the soil's stored fit for the named method and
        ' returns True when they are usable; the NaN test further down expects False once a
        ' parameter is missing.
        Assert.True(GeneralCode.Find_Param(SWCC.SWCC_METHOD.PeltatraAndXing, soil, -1, False, a, n, m, hr))
        ' At ψ = a: θs · C(a) / ln(e + 1)^m, C(a) = 1 − ln(1 + a/hr)/ln(1 + 10^6/hr).
        Dim expected As Double = 0.4 * (1 - Math.Log(1 + 10.0 / 3000.0) / Math.Log(1 + 1000000.0 / 3000.0)) / Math.Log(Math.E + 1)
        ' With a 10 and ψ 10, (ψ/a)^n is 1, so the first factor is 1/ln(e + 1) ≈ 1/1.3133. C(10) =
        ' 1 − ln(1.00333)/ln(334.33) ≈ 1 − 0.00333/5.812 ≈ 0.99943, so the expected value is about
        ' 0.4·0.99943/1.3133 ≈ 0.3044.
        Assert.Equal(expected, GeneralCode.genu_vwc(10.0, a, n, m, hr, 1000000.0, SWCC.SWCC_METHOD.PeltatraAndXing, thetaS), 10)
        ' The same curve as the thermal fit code's own equation.
        Assert.Equal(ThermalHelper.genu_1(10.0, a, n, m, hr) * thetaS, GeneralCode.genu_vwc(10.0, a, n, m, hr, 1000000.0, SWCC.SWCC_METHOD.PeltatraAndXing, thetaS), 12)
    End Sub

    <Fact>
    Public Sub PeltatraWilsonPredictionRunsOnAValidatedGrainSizeFit()
        ' Control_Prediction is private, so it is fetched by reflection. Its arguments go in an
        ' Object array so that values the method writes back into them can be read from args
        ' afterwards.
        Dim predict = GetType(MaterialFittingAndEstimation.SWCCMethods).GetMethod("Control_Prediction", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' Both sources are checked, and each pass builds a fresh soil, so nothing set by the first
        ' pass carries into the second.
        For Each source In {SWCCEstimation.SWCC_ESTIMATION_FW.FW_PTF_SOURCE.Bimodal, SWCCEstimation.SWCC_ESTIMATION_FW.FW_PTF_SOURCE.Unimodal}
            Dim soil As OneSoil = SoilWithVolumeMass()
            With soil.GrainsizeDistribution
                ' The unimodal grain-size parameters, the same numbers passed to Predict_SWCC
                ' below.
                .agr = 0.4 : .ngr = 4 : .mgr = 2 : .hrgr = 0.001 : .Smallest_Particle_Size = 0.000001
                ' The second pore group and the split are filled in both passes, but Predict_SWCC
                ' is given them only when bi is True; the unimodal pass passes zeros in their
                ' place.
                .abi = 0.4 : .nbi = 4 : .mbi = 2 : .jbi = 0.01 : .kbi = 2 : .lbi = 1 : .Bimodal_Split = 0.5 : .hrbi = 0.001
            End With
            soil.SeepSWCCEstimationFW.Packing_Porosity = 0.4
            soil.SeepSWCCEstimationFW.Peltatra_PTF_Source = source
            ' The measured points are the estimate itself at packing porosity 0.4, so its R² is 1.
            Dim psi As New List(Of Double), vwc As New List(Of Double)
            Dim g As GrainsizeDistribution = soil.GrainsizeDistribution, v = soil.SoilSettings_General
            Dim bi As Boolean = source = SWCCEstimation.SWCC_ESTIMATION_FW.FW_PTF_SOURCE.Bimodal
            ' The prediction is run with the record's own numbers (a 0.4, n 4, m 2, hr 0.001,
            ' smallest size 1e-6) and packing porosity 0.4, so its points are what
            ' Control_Prediction should reproduce from the same inputs.
            SWCCEstimation.Predict_SWCC(source, 0.4, 4, 2, If(bi, g.jbi, 0), If(bi, g.kbi, 0), If(bi, g.lbi, 0), If(bi, g.Bimodal_Split, 0), 0.001, 0.000001,
                                        v.SpecificGravity, v.DryDensity.Value, v.TotalDensity.Value, v.Saturation.Value, v.VoidRatio, v.VolumetricWaterContent.Value, 0.4, 50, psi, vwc, soil.SoilUnit)
            ' If all measured water contents were equal, the total sum of squares behind R² would
            ' be zero, so the test first makes sure the predicted points vary.
            Assert.True(vwc.Max() > vwc.Min())
            ' The predicted points become the soil's measured SWCC data, the data
            ' Control_Prediction compares its own estimate against.
            soil.SoilData.VoledUserSuction = psi : soil.SoilData.VoledWater_Content = vwc
            ' args holds the soil, packing porosity 0.4 and two zeros; after the call args(2)
            ' holds a value written back by the method, checked below to be positive.
            Dim args As Object() = {soil, 0.4, 0.0, 0.0}
            ' a message box, if one opens, is answered
            Using answer As New Windows.Forms.Timer With {.Interval = 200}
                ' Each tick sets DialogResult OK on every open form, which closes a form shown
                ' modally, so the fit does not wait on a user.
                AddHandler answer.Tick, Sub() Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToList().ForEach(Sub(f) f.DialogResult = Windows.Forms.DialogResult.OK)
                answer.Start()
                ' The return value is boxed by Invoke, hence CDbl; it must equal 1 to ten decimal
                ' places.
                Assert.Equal(1.0, CDbl(predict.Invoke(Nothing, args)), 10)
            End Using
            Assert.True(CDbl(args(2)) > 0)
        Next
    End Sub

    <Fact>
    Public Sub ConsolidationFitQualityDoesNotDependOnTheInitialVoidRatio()
        ' Curve_Fit_Consol is private and static and is called through reflection; its result flag
        ' is the return value and the fitted r² comes back through the argument array.
        Dim fitConsol = GetType(MaterialFittingAndEstimation.Compression).GetMethod("Curve_Fit_Consol", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim stress As New List(Of Double) From {1, 10, 50, 100, 400, 1000, 4000}
        Dim ratio As New List(Of Double) From {0.98, 0.93, 0.85, 0.72, 0.6, 0.52, 0.38}
        ' r2 runs the fit on a fresh copy of the stresses with the given eo and void ratios and
        ' returns args(7), the slot the method writes the r² into. The stresses are copied for
        ' each call so the first call cannot change what the second call receives.
        Dim r2 = Function(eo As Double, e As List(Of Double)) As Double
                     ' Only eo and the void ratios differ between the two calls; every other
                     ' starting value is held fixed, so any difference in r² would come from eo
                     ' alone.
                     Dim args As Object() = {New List(Of Double)(stress), e, eo, 10.0, 1.0, 1.0, 1000.0, 0.0, 0, GeneralDEF.UNIT_TYPE.METRIC}
                     Assert.True(CBool(fitConsol.Invoke(Nothing, args)))
                     Return CDbl(args(7))
                 End Function
        ' The same normalized points, once with eo 1 and once scaled to eo 2, give the same fit and r².
        Dim r2One As Double = r2(1.0, New List(Of Double)(ratio))
        ' The upper bound below 1 makes sure the points are not fitted exactly, so the equal r²
        ' values in the next check compare two real fits rather than two perfect ones.
        Assert.InRange(r2One, 0.9, 0.99999)
        ' Doubling every void ratio together with eo leaves each e/eo unchanged, for example
        ' 0.93/1 and 1.86/2, so a fit on the normalized data has to return the same r² to ten
        ' places.
        Assert.Equal(r2One, r2(2.0, ratio.ConvertAll(Function(e) 2 * e)), 10)
    End Sub

    <Fact>
    Public Sub BimodalFitOfASplitCurveIsStored()
        Dim soil As OneSoil = SoilWithVolumeMass()
        soil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.PeltatraBimodal
        soil.SeepSoilFB.Source = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL
        soil.SeepSWCCEstimationGeneral.WaterContent_Type = SWCCEstimation.WATER_CONTENT_TYPE.VWC
        ' The gravimetric list is emptied and the water-content type is VWC, so the points given
        ' to the fit are the volumetric ones below.
        soil.SoilData.GravWater_Content = New List(Of Double)
        ' Two Peltatra-Xing pore groups of equal share, with air entries at 1 and 1000 kPa.
        Dim thetaS As Double = soil.SoilSettings_General.satVWC
        ' Seventeen suctions from 0.1 to 10^5 kPa, several per log cycle, cover both air entries
        ' at 1 and 1000 kPa and the fall after each.
        soil.SoilData.VoledUserSuction = New List(Of Double) From {0.1, 0.3, 1, 2, 3, 5, 10, 30, 100, 300, 600, 1000, 2000, 3000, 10000, 30000, 100000}
        ' At 1 kPa the first group is already at FXp ≈ 1/ln(e + 1) ≈ 0.761 while the second, with
        ' (1/1000)^3 negligible, is still about 1, so θ there is about θs·(0.5·0.761 + 0.5·1) ≈
        ' 0.88·θs.
        soil.SoilData.VoledWater_Content = soil.SoilData.VoledUserSuction.ConvertAll(Function(p) thetaS * (0.5 * FXp(p, 1, 3, 1, 3000) + 0.5 * FXp(p, 1000, 3, 1, 3000)))
        ' The fit is asked for with the method set to PeltatraBimodal, and its result is read from
        ' SeepSoilFB, the bimodal record, in the checks that follow.
        Assert.True(MaterialFittingAndEstimation.SWCCMethods.Calc_SWCC_Fit(soil, ModelOf()))
        Assert.True(soil.SeepSoilFB.swcc_fit)
        ' a split between the two groups was found
        Assert.InRange(soil.SeepSoilFB.FBS, 0.1, 0.9)
    End Sub

    <Fact>
    Public Sub ShrinkageSwccKeepsEachGivenSaturationOnce()
        Dim fit As New Shrinkage_SWCC_Fit()
        fit.SetShrinkageParameter(0.5, 0.2, 3, 2.7)
        ' nFitting is private, so reflection sets it to 3, the number of points passed next; all
        ' three lists given to Set_SWCC_Sr have that length.
        GetType(Shrinkage_SWCC_Fit).GetField("nFitting", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(fit, 3)
        fit.Set_SWCC_Sr(New List(Of Double) From {1, 0.8, 0.3}, New List(Of Double) From {1, 100, 10000}, New List(Of Double) From {0.3, 0.2, 0.05})
        ' The saturations come back once each and in the given order, not repeated and not
        ' resorted.
        Assert.Equal({1, 0.8, 0.3}, fit.GetDegreeOfSaturation())
    End Sub

    <Fact>
    Public Sub MissingSaturationOrParametersAreReported()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        Dim a, thetaS As Double
        ' With a NaN a the stored Peltatra-Xing parameters are unusable, so Find_Param must return
        ' False.
        soil.SeepSoilFX.af = Double.NaN
        Assert.False(GeneralCode.Find_Param(SWCC.SWCC_METHOD.PeltatraAndXing, soil, -1, False, a))
        ' This soil's van Genuchten record is left as constructed, and Find_Param reports it as
        ' unusable as well.
        Assert.False(GeneralCode.Find_Param(SWCC.SWCC_METHOD.vanGenuchten, soil, -1, False, a))
        soil.SoilSettings_General = Nothing ' assigning 0 to satVWC stores the 0.5 default
        ' With no general settings there is no saturated VWC to read, so Get_Theta_S returns
        ' False.
        Assert.False(GeneralCode.Get_Theta_S(soil, False, thetaS))
    End Sub

    <Fact>
    Public Sub FitQualityOfAPerfectAndOfAShiftedCurve()
        Dim x As New List(Of Double) From {1, 10, 100, 1000}
        Dim y As New List(Of Double) From {0.4, 0.35, 0.2, 0.1}
        ' The lab points and the curve points are the same lists, so every residual is zero and R²
        ' is 1 to twelve places.
        Assert.Equal(1.0, GeneralCode.RSquared_LabData(4, x, y, 0.4, 4, x, y, -1), 12)
        Dim shifted As List(Of Double) = y.ConvertAll(Function(v) v + 0.01)
        ' Shifting each of the four values by 0.01 gives four squared residuals of 0.0001; the
        ' expected 0.0004 shows the residual is summed, not averaged.
        Assert.Equal(4 * 0.0001, GeneralCode.Squared_Residual(4, 4, x, shifted, x, y, -1), 12)
        ' Between two curve points the curve is read linearly in log10(suction).
        Assert.Equal(0.275, GeneralCode.Squared_Residual(2, 1, New List(Of Double) From {10, 100}, New List(Of Double) From {0.35, 0.2},
                                                         New List(Of Double) From {Math.Sqrt(1000)}, New List(Of Double) From {0}, -1) ^ 0.5, 12)
    End Sub

    <Fact>
    Public Sub VolumeMassRelations()
        ' Gs 2.7, e 0.8: θ 0.3 ↔ w = 0.3·1.8/2.7 = 0.2, S = w·Gs/e = 0.675.
        Dim w As Double = GeneralCode.VWCConvert2GWC(0.3, 2.7, 0.8)
        ' From θ 0.3: w = θ·(1 + e)/Gs = 0.3·1.8/2.7 = 0.2.
        Assert.Equal(0.2, w, 12)
        ' Converting w back must give the starting 0.3, so the two conversions undo each other for
        ' the same Gs and e.
        Assert.Equal(0.3, GeneralCode.GWCConvert2VWC(w, 2.7, 0.8), 12)
        Assert.Equal(0.675, GeneralCode.GWCConvert2Satruation(w, 2.7, 0.8), 12)
    End Sub

    <Fact>
    Public Sub TwoSlopeCompressionRelation()
        ' eo 1.0 up to 10 kPa, Cs 0.05 up to 100 kPa, then Cc 0.4.
        Assert.Equal(1.0, GeneralCode.genu_Two(5, 1.0, 0.4, 0.05, 100, 10), 12)
        ' At 5 kPa, below 10 kPa, e stays at eo 1.0. At 100 kPa the Cs branch has run one log
        ' cycle from 10 kPa: 1.0 − 0.05·log10(100/10) = 0.95.
        Assert.Equal(0.95, GeneralCode.genu_Two(100, 1.0, 0.4, 0.05, 100, 10), 12)
        ' Beyond 100 kPa the Cc branch starts from 0.95: 0.95 − 0.4·log10(1000/100) = 0.55.
        Assert.Equal(0.55, GeneralCode.genu_Two(1000, 1.0, 0.4, 0.05, 100, 10), 12)
    End Sub

    ' Gs 2.7, e 0.8, S 0.75: n = θs = 0.8/1.8, w = S·e/Gs, θ = n·S, ρd = 1500, ρ = ρd(1 + w).
    Private Shared Function SoilWithVolumeMass() As OneSoil
        ' Built on SoilWithPeltatraFit, so the a 10, n 2, m 1, hr 3000 curve stays, but θs becomes
        ' 0.8/1.8 ≈ 0.444 instead of 0.4.
        Dim soil As OneSoil = SoilWithPeltatraFit()
        With soil.SoilSettings_General
            .SpecificGravity = 2.7 : .VoidRatio = 0.8 : .satVWC = 0.8 / 1.8 : .Saturation = 0.75
            ' w = 0.75·0.8/2.7 ≈ 0.2222 and θ = 0.75·0.8/1.8 ≈ 0.3333.
            .WaterContent = 0.75 * 0.8 / 2.7 : .VolumetricWaterContent = 0.75 * 0.8 / 1.8
            ' ρd 1500 is Gs·1000/(1 + e) = 2700/1.8, and ρ = 1500·1.2222 ≈ 1833.3 kg/m³, the bulk
            ' density 1.833 g/cm³ the Vereecken check uses; UnitWeight 18 is set on its own.
            .DryDensity = 1500.0 : .TotalDensity = 1500.0 * (1 + 0.75 * 0.8 / 2.7) : .UnitWeight = 18.0
        End With
        ' A fresh grain-size record under this soil's GUID; tests fill its fields or its GSDataset
        ' themselves.
        soil.GrainsizeDistribution = New GrainsizeDistribution(soil.SoilGUID, "S", GeneralDEF.UNIT_TYPE.METRIC)
        Return soil
    End Function

    ' Peltatra-Xing curve of SoilWithPeltatraFit (a 10, n 2, m 1, hr 3000), normalized.
    Private Shared Function FX(ByVal psi As Double) As Double
        ' The second factor makes FX exactly 0 at 10^6 kPa, where the two logarithms are equal. At
        ' 10 kPa it gives 1/ln(e + 1)·0.99943 ≈ 0.761, at 50 kPa about 0.300.
        Return 1 / Math.Log(Math.E + (psi / 10.0) ^ 2) * (1 - Math.Log(1 + psi / 3000.0) / Math.Log(1 + 1000000.0 / 3000.0))
    End Function

    <Fact>
    Public Sub SwccIsEstimatedFromGrainSizeByVereecken()
        Dim soil As OneSoil = SoilWithVolumeMass()
        With soil.GrainsizeDistribution
            ' These are fractions from 0 to 1, while the expected values below take percentages,
            ' 50 sand, 20 clay and 1 organic.
            .USDA_Percent_Clay = 0.2 : .USDA_Percent_Silt = 0.3 : .USDA_Percent_Sand = 0.5 : .USDA_Percent_Coarse = 0 : .Percent_Organic = 0.01
        End With
        Assert.True(MaterialFittingAndEstimation.SWCCMethods.Calc_SWCC_ESTIMATION(soil, Nothing, SWCCEstimation.SWCC_ESTIMATION.VEREECKEN_PTF))
        ' Vereecken (1989) on sand 50 %, clay 20 %, organic 1 %, bulk density ρ/1000 g/cm³; α from 1/cm to 1/m.
        Dim bd As Double = soil.SoilSettings_General.TotalDensity.Value / 1000
        Dim v = soil.SeepSWCCEstimationV
        ' With bd ≈ 1.833 the exponent is −2.486 + 1.25 − 0.351 − 4.798 − 0.46 ≈ −6.845, so α ≈
        ' 10·0.00107 ≈ 0.0107 1/m.
        Assert.Equal(10 * Math.Exp(-2.486 + 0.025 * 50 - 0.351 * 1 - 2.617 * bd - 0.023 * 20), v.Vereecken_avg.Value, 10)
        ' The exponent is 0.053 − 0.45 − 0.254 + 0.375 = −0.276, so n ≈ 0.759.
        Assert.Equal(Math.Exp(0.053 - 0.009 * 50 - 0.0127 * 20 + 0.00015 * 50 ^ 2), v.Vereecken_nvg.Value, 10)
        Assert.Equal((0.015 + 0.005 * 20 + 0.0139 * 1) / soil.SoilSettings_General.WaterContent.Value, v.Vereecken_Residual_WC.Value, 10)
        Assert.True(v.Vereecken_AEV.Value > 0.01 AndAlso v.Vereecken_AEV.Value < 1000000.0)
    End Sub

    <Fact>
    Public Sub SaturatedConductivityByKozenyCarmanFromThePeltatraCurve()
        Dim soil As OneSoil = SoilWithVolumeMass()
        ' Selecting KOZENY_CARMAN makes SaturatedKsatEstimation store its result in
        ' Kozeny_Carman_ksat, checked below with B 0.5.
        soil.SoilSettings_SVFlux.SatKMethod = Permeability.SEEP_SATURATED_K_METHOD.KOZENY_CARMAN
        soil.SeepSaturatedK.Kozeny_Constant = 0.5
        Assert.True(MaterialFittingAndEstimation.SaturatedPermeability.SaturatedKsatEstimation(soil))
        ' k = B·θ⁴ at 33.3 kPa, θ = FX(33.3)·θs; the current θ of the volume-mass data is 0.75·θs.
        Dim theta As Double = FX(33.3) * soil.SoilSettings_General.satVWC
        ' FX(33.3) ≈ 0.380, so θ ≈ 0.380·0.444 ≈ 0.169 and k ≈ 0.5·0.169⁴ ≈ 4.1e-4. The current θ
        ' 0.333 would give about 6.2e-3, so the check tells the two choices apart.
        Assert.Equal(0.5 * theta ^ 4, soil.SeepSaturatedK.Kozeny_Carman_ksat.Value, 12)
    End Sub

    <Fact>
    Public Sub UnsaturatedConductivityByBrooksAndCoreyMatchesItsLabPoints()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        soil.SoilSettings_SVFlux.permMethod = Permeability.PERM_METHOD.BrooksAndCorey
        soil.SoilSettings_SVFlux.ksatUser = 0.00001
        soil.SeepSoilBC.ac = 5.0 : soil.SeepSoilBC.nc = 0.5 : soil.SeepSoilBC.Residual_VWC = 0.05
        ' kmin is set far below every lab point; the smallest, at 1000 kPa, is 1e-5·0.005^3.5 ≈
        ' 8.8e-14.
        soil.SeepPermeabilityBC.kmin = 1.0E-20
        ' k = ksat·(ψb/ψ)^(2 + 3λ) beyond the air entry value ψb.
        soil.SoilData.HydeUserSuction = New List(Of Double) From {10, 50, 200, 1000}
        ' With ψb 5 and λ 0.5, 2 + 3λ = 3.5, the exponent used here; at 10 kPa the point is
        ' 1e-5·0.5^3.5 ≈ 8.8e-7.
        soil.SoilData.HydeUserConductivity = soil.SoilData.HydeUserSuction.ConvertAll(Function(p) 0.00001 * (5.0 / p) ^ 3.5)
        Dim model As New Model.LanroRenModel
        ' Control_Unsaturated_Permeability takes a model as well as the soil; a bare 2D data
        ' source is all this check gives it.
        model.svFEModelDataSource = New SYMENIAFrontEndModelSource With {.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION}
        Assert.True(MaterialFittingAndEstimation.UnsaturatedPermeability.Control_Unsaturated_Permeability(soil, model))
        Assert.True(soil.SeepPermeabilityBC.Predicted)
        ' Error is read as a fit quality close to 1 here, not as a residual close to 0.
        Assert.InRange(soil.SeepPermeabilityBC.Error, 0.995, 1.0)
    End Sub

    <Fact>
    Public Sub GrainSizeFitGivesDiametersPercentagesAndUscsClass()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        Dim gs As New GrainsizeDistribution(soil.SoilGUID, "S", GeneralDEF.UNIT_TYPE.METRIC) With {
            .Grainsize_Stats = "Unimodal", .DataType = "Measured", .hrgr = 0.00001, .Smallest_Particle_Size = 0.00001}
        ' Points of a uniform sand on the unimodal curve a 0.4 mm, n 4, m 2.
        For Each d As Double In {0.075, 0.1, 0.15, 0.2, 0.3, 0.4, 0.6, 1.0, 2.0}
            ' Each passing fraction comes from genu_g with the very parameters the fit should
            ' recover, so the fitted curve can be checked point by point to two decimals.
            gs.GSDataset.Add(New GrainsizeData(soil.SoilGUID, "S") With {.DataType = "Measured", .ParticleDiameter = d,
                             .PercentPassing = GrainsizeDistribution.genu_g(d, 0.4, 4, 2, 0.00001, 0.00001)})
        Next
        soil.GrainsizeDistribution = gs
        ' CalcGrainsize fits the points and fills D10, D60, Cu and the USCS fractions read below.
        Assert.True(SequenceCalculation.CalcGrainsize(soil, GeneralDEF.UNIT_TYPE.METRIC))
        Dim fit As Func(Of Double, Double) = Function(d) GrainsizeDistribution.genu_g(d, gs.agr, gs.ngr, gs.mgr, gs.hrgr, gs.Smallest_Particle_Size)
        For Each p In gs.GSDataset
            Assert.Equal(p.PercentPassing, fit(p.ParticleDiameter), 2)
        Next
        ' D10 and D60 are checked by feeding them back through the fitted curve, which must pass
        ' 10 % and 60 % there.
        Assert.Equal(0.1, fit(gs.D10), 2)
        Assert.Equal(0.6, fit(gs.D60), 2)
        Assert.Equal(gs.D60 / gs.D10, gs.Cu, 6)
        ' Clay, silt and sand together are everything finer than 4.75 mm, so their sum must equal
        ' the curve at 4.75 mm; whatever is left is gravel.
        Assert.Equal(fit(4.75), gs.USCS_Percent_Clay + gs.USCS_Percent_Silt + gs.USCS_Percent_Sand, 5)
        ' Fines under 5 %, no gravel, Cu under 6: poorly graded sand.
        Assert.True(fit(0.075) < 0.05 AndAlso gs.Cu < 6)
        soil.TextureStandard = "USCS"
        ' Plastic and liquid limits are supplied because classification reads them, though for
        ' this sand the name follows from the grading checked above.
        soil.Classification = New Classification(soil.SoilGUID, "S") With {.Plastic_Limit = 0.2, .Liquid_Limit = 0.3}
        Assert.True(SequenceCalculation.CalcClassification(soil))
        Assert.Equal("Poorly graded sand", soil.Classification.USCS_Texture)
    End Sub

    <Fact>
    Public Sub MohrCoulombFitAndUnsaturatedShearStrength()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        soil.aSlopeSoil = New SVSFEModels.EvneRa.Common.Slope_Soil()
        soil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.PeltatraAndXing
        ' Saturated boxes on τ = 10 + σ·tan 30°; then one box at 50 kPa suction on Vanapalli's
        ' τ = c' + σ·tanφ' + ψ·Θ^κ·tanφ' with κ = 1 and Θ the Peltatra curve.
        Dim t30 As Double = Math.Tan(Math.PI / 6)
        soil.SoilData.directShearData = New List(Of SVSFEModels.EvneRa.Common.DirectShear_Experimental)
        ' All three boxes lie on one straight line, so the regression is exact and φ' 30° and c'
        ' 10 come back to eight places.
        For Each sn As Double In {50, 100, 200}
            soil.SoilData.directShearData.Add(New SVSFEModels.EvneRa.Common.DirectShear_Experimental With {.Shear_Box_Specimen_ID = "B" & sn, .Normal_Stress = sn, .Shear_Stress = 10 + sn * t30})
        Next
        Assert.True(MaterialFittingAndEstimation.ShearStrength.Control_MorhCoulomb(soil))
        Assert.Equal(30.0, soil.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai, 8)
        Assert.Equal(10.0, soil.aSlopeSoil.MaterialStrength.MorhCoulomb.C, 8)

        ' Net normal stress 150 − 50 = 100 carries tanφ', and the suction term uses FX(50) ≈ 0.300
        ' as Θ: τ ≈ 10 + 57.735 + 50·0.300·0.577 ≈ 76.40 kPa.
        soil.SoilData.directShearData = New List(Of SVSFEModels.EvneRa.Common.DirectShear_Experimental) From {
            New SVSFEModels.EvneRa.Common.DirectShear_Experimental With {.Shear_Box_Specimen_ID = "U", .Normal_Stress = 150,
                .Pore_Air_Pressure = 50, .Shear_Stress = 10 + 100 * t30 + 50 * FX(50) * t30}}
        ' The shear-box parameters are set to the saturated fit with κ 1, so the prediction for
        ' the single unsaturated box uses exactly the c', φ' and κ that generated it.
        With soil.aSlopeSoil.ShearBox
            .Shear_Effective_Angle = 30 : .Shear_Effective_Cohesion = 10 : .Shear_Parameter = 1
        End With
        Assert.True(MaterialFittingAndEstimation.ShearStrength.Control_Shear(soil, GeneralDEF.FITTING_ESTIMATION_NAME.SHEAR_UNSAT))
        ' An error of 0 to eight places means the stored parameters reproduce the box's τ of about
        ' 76.40 kPa.
        Assert.Equal(0.0, soil.aSlopeSoil.ShearBox.Shear_Unsat_Error, 8)
    End Sub

    <Fact>
    Public Sub ShearStrengthAgainstSuctionGraphFollowsThePeltatraCurve()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        soil.aSlopeSoil = New SVSFEModels.EvneRa.Common.Slope_Soil()
        soil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.PeltatraAndXing
        With soil.aSlopeSoil.ShearBox
            .Shear_Effective_Angle = 30 : .Shear_Effective_Cohesion = 10 : .Shear_Parameter = 1
        End With
        Dim data As New SYMENIAGraphDataD()
        ' The first argument is the net normal stress, 100 kPa, the same 100 as in the expected
        ' formula below.
        SVSFEModels.EvneRa.Common.ShearHelper.Digi_ShearSuction(100, soil, data, New SYMENIA.View.SYMENIAGraphTemplate(), Nothing)
        ' τ = c' + σ·tanφ' + ψ·Θ^κ·tanφ' with Θ the Peltatra curve (0 at 10^6 kPa), κ = 1.
        Dim x As List(Of Double) = data.GetASeriesX(0), y As List(Of Double) = data.GetASeriesY(0)
        Assert.True(x.Count > 10)
        ' The graph must run to 10^6 kPa, where FX is 0 and τ falls back to c' + σ·tanφ' = 10 +
        ' 57.735 = 67.735.
        Assert.Equal(1000000.0, x(x.Count - 1), 6)
        For i As Integer = 0 To x.Count - 1
            ' Each y is checked at its own x, so the test does not depend on how the points are
            ' spaced.
            Assert.Equal(10 + (100 + x(i) * FX(x(i))) * Math.Tan(Math.PI / 6), y(i), 6)
        Next
    End Sub

    <Fact>
    Public Sub JohansenThermalConductivityMatchesItsLabPoints()
        Dim soil As OneSoil = SoilWithVolumeMass()
        soil.Thermal = New Thermal(soil.SoilGUID, "S") With {.Quartz_Content = 0.5, .Soil_State = "Natural", .Soil_Gradation = "Fine"}
        ' Johansen: λs = 7.7^q·2^(1−q), λsat = 0.57^n·λs^(1−n), λdry = (0.137ρd + 64.7)/(2700 − 0.947ρd),
        ' λ = (λsat − λdry)(log10 Sr + 1) + λdry, Sr the Peltatra curve.
        Dim n As Double = 0.8 / 1.8
        ' With n 0.444, λs = 7.7^0.5·2^0.5 ≈ 3.924 and λsat = 0.57^0.444·3.924^0.556 ≈ 0.779·2.137
        ' ≈ 1.665.
        Dim lSat As Double = 0.57 ^ n * (7.7 ^ 0.5 * 2 ^ 0.5) ^ (1 - n)
        ' λdry = (205.5 + 64.7)/(2700 − 1420.5) = 270.2/1279.5 ≈ 0.211.
        Dim lDry As Double = (0.137 * 1500 + 64.7) / (2700 - 0.947 * 1500)
        soil.SoilData.theeSuction = New List(Of Double) From {0.1, 1, 3, 10, 30}
        ' At 30 kPa FX ≈ 0.406, so log10 Sr + 1 ≈ 0.608 and λ ≈ 1.454·0.608 + 0.211 ≈ 1.10; all
        ' five lab points keep that factor positive.
        soil.SoilData.theeThermal_Conductivity = soil.SoilData.theeSuction.ConvertAll(Function(p) (lSat - lDry) * (Math.Log10(FX(p)) + 1) + lDry)
        MaterialFittingAndEstimation.Thermal.Control_Thermal(soil)
        Assert.True(soil.Thermal.Johansen_Predicted)
        Assert.InRange(soil.Thermal.Johansen_Error, 0.999, 1.0)
        Dim x As New List(Of Double), y As New List(Of Double)
        ' The curve runs to 10^6 kPa and the count of its points comes back.
        Assert.Equal(ThermalHelper.Digi_Thermal(10, 2, 1, 3000, x, y, soil), x.Count)
        Assert.True(x.Count > 50)
        Assert.Equal(1000000.0, x(x.Count - 1), 6)
        ' The last point, at 10^6 kPa where FX is 0, must be λdry ≈ 0.211 itself.
        Assert.Equal(lDry, y(y.Count - 1), 9)
        For i As Integer = 0 To x.Count - 1
            ' Below Sr 0.1, log10 Sr + 1 is negative and the plain formula would give less than
            ' λdry, so only points with FX of at least 0.1 are compared with it.
            If FX(x(i)) < 0.1 Then Continue For
            Assert.Equal((lSat - lDry) * (Math.Log10(FX(x(i))) + 1) + lDry, y(i), 9)
        Next
        ' Quartz content 0.2 still takes the base 3 of other minerals: λs = 7.7^0.2·3^0.8.
        soil.Thermal.Quartz_Content = 0.2
        Dim lS As Double
        ThermalHelper.Calc_Thermal(lSat, lS, lDry, soil)
        ' 7.7^0.2·3^0.8 ≈ 1.504·2.408 ≈ 3.62, against 3.92 for quartz 0.5 with base 2.
        Assert.Equal(7.7 ^ 0.2 * 3 ^ 0.8, lS, 12)
    End Sub

    <Fact>
    Public Sub KozenyAndZamarinEffectiveDiameterTakeTheFinestFractionOverTheFinestSize()
        Dim soil As OneSoil = SoilWithVolumeMass()
        soil.GrainsizeDistribution.DataType = "Measured" : soil.GrainsizeDistribution.Grainsize_Stats = "Data"
        ' Four sieve points: 5 % passes 0.075 mm, 30 % passes 0.3 mm, 50 % passes 2 mm and all
        ' passes 4.75 mm.
        Dim d() As Double = {0.075, 0.3, 2.0, 4.75}, w() As Double = {0.05, 0.3, 0.5, 1.0}
        For i As Integer = 0 To 3
            soil.GrainsizeDistribution.GSDataset.Add(New GrainsizeData(soil.SoilGUID, "S") With {.DataType = "Measured", .ParticleDiameter = d(i), .PercentPassing = w(i)})
        Next
        ' 1/De = Σ ΔW·(1/d(i−1) + 1/d(i))/2 + 3/2·W1/d1, d1 the finest size: De 0.274 mm.
        Dim n As Double = 0.8 / 1.8, newB As Double = 0.59035626 - 0.021360228 + 0.000025638215 - 0.0000036569639 - 0.000000040382952
        soil.SoilSettings_SVFlux.SatKMethod = Permeability.SEEP_SATURATED_K_METHOD.KOZENY
        Assert.True(MaterialFittingAndEstimation.SaturatedPermeability.SaturatedKsatEstimation(soil))
        ' The three steps give 0.25·(13.333 + 3.333)/2 ≈ 2.083, 0.2·(3.333 + 0.5)/2 ≈ 0.383 and
        ' 0.5·(0.5 + 0.2105)/2 ≈ 0.178; the finest term is 1.5·0.05/0.075 = 1.0, so 1/De ≈ 3.644
        ' and De ≈ 0.2744 mm.
        Assert.Equal(0.2744, soil.SeepSaturatedK.de, 4)
        ' With n 0.444, n³/(1 − n)² = 0.0878/0.3086 ≈ 0.284; the expected value uses the stored
        ' de, so only the formula around it is checked here.
        Assert.Equal(7.94 * n ^ 3 / (1 - n) ^ 2 * newB * soil.SeepSaturatedK.de ^ 2 / 100, soil.SeepSaturatedK.Kozeny_ksat.Value, 12)
        ' Zamarin: ΔW·ln(d(i)/d(i−1))/(d(i) − d(i−1)) per step, the same finest term; the grain-size statistics agree.
        Dim z As Double = 0.25 * Math.Log(4) / 0.225 + 0.2 * Math.Log(2 / 0.3) / 1.7 + 0.5 * Math.Log(4.75 / 2) / 2.75 + 1.5 * 0.05 / 0.075
        soil.SoilSettings_SVFlux.SatKMethod = Permeability.SEEP_SATURATED_K_METHOD.ZAMARIN
        Assert.True(MaterialFittingAndEstimation.SaturatedPermeability.SaturatedKsatEstimation(soil))
        ' The four terms are about 1.540, 0.223, 0.157 and 1.0, so 1/De ≈ 2.921 and De ≈ 0.342 mm,
        ' larger than the Kozeny 0.274 mm.
        Assert.Equal(1 / z, soil.SeepSaturatedK.de, 9)
        Assert.True(MaterialFittingAndEstimation.GrainsizeDistributionMethods.CalPercentagesAndStats(soil.GrainsizeDistribution, GeneralDEF.UNIT_TYPE.METRIC))
        ' CalPercentagesAndStats must store the same Zamarin diameter as the effective grain
        ' diameter, to six places.
        Assert.Equal(1 / z, soil.GrainsizeDistribution.Effective_Grain_Diameter, 6)
    End Sub

    <Fact>
    Public Sub ShrinkageFitVanGenuchtenConductivityStartsAtKsat()
        Dim soil As OneSoil = SoilWithVolumeMass()
        soil.Shrinkage = New Shrinkage(soil.SoilGUID, "S")
        With soil.Shrinkage.Shrinkage_Hyperbolic_Fit
            .Ash = 0.5 : .Bsh = 0.2 : .Csh = 3
        End With
        soil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.vanGenuchten
        ' Gravimetric water contents on a van Genuchten curve a 0.01, n 2, m 0.5 from 0.75·0.8/2.7.
        soil.SoilData.VoledUserSuction = New List(Of Double) From {1, 3, 10, 30, 100, 300, 1000, 3000, 10000}
        ' 0.6/2.7 ≈ 0.222 is the gravimetric water content at S 0.75 and e 0.8 (0.75·0.8/2.7);
        ' here it is the saturated start of the curve.
        soil.SoilData.GravWater_Content = soil.SoilData.VoledUserSuction.ConvertAll(Function(p) 0.6 / 2.7 / (1 + (0.01 * p) ^ 2) ^ 0.5)
        ' The volumetric list is emptied, so the fit is given only gravimetric points.
        soil.SoilData.VoledWater_Content = New List(Of Double)
        Dim fit As New Shrinkage_SWCC_Fit()
        fit.SetSoil(soil, ModelOf())
        Assert.True(fit.GetIsFitting())
        Dim s As List(Of Double) = fit.GetSoilSuctionHydrau(), k As List(Of Double) = fit.GetHydrauConductivity()
        ' The conductivity curve must start at a suction just above 0.01 kPa, well below the first
        ' lab suction of 1 kPa.
        Assert.InRange(s(0), 0.01, 0.011)
        ' The first conductivity must be within 0.1 % of 1, the start the test name calls Ksat.
        Assert.InRange(k(0), 0.999, 1.0)
    End Sub

    <Fact>
    Public Sub UnfrozenWaterContentByBlackMatchesItsLabPoints()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        soil.UnfrozenWaterContent = New UnfrozenWaterContent(soil.SoilGUID, "S") With {.Unfrozen_Parameter = 1110}
        ' The Black PTF record is created only when the new UnfrozenWaterContent does not already
        ' hold one.
        If soil.UnfrozenWaterContent.Unfrozen_Black_PTF Is Nothing Then soil.UnfrozenWaterContent.Unfrozen_Black_PTF = New UnfrozenWaterBlack()
        soil.UnfrozenWaterContent.Unfrozen_Black_PTF.Unfrozen_Fit_Type = SWCC.SWCC_METHOD.PeltatraAndXing
        ' Black (1957): ice at T below 0 °C holds the water of suction ψ = −1110·T kPa.
        Dim temps As New List(Of Double) From {-0.01, -0.05, -0.2, -1, -5}
        soil.SoilData.frocTemperature = temps : soil.SoilData.frowTemperature = temps
        ' −0.01 °C maps to ψ 11.1 kPa, where θ ≈ 0.4·0.727 ≈ 0.291, and −5 °C to 5550 kPa, where θ
        ' ≈ 0.4·0.065 ≈ 0.026.
        soil.SoilData.frocUnfrozen_VWC = temps.ConvertAll(Function(t) 0.4 * FX(-1110 * t))
        soil.SoilData.frowUnfrozen_VWC = soil.SoilData.frocUnfrozen_VWC
        Assert.True(MaterialFittingAndEstimation.Unfrozen.Control_Unfrozen_Estimation(soil))
        ' The estimated cooling curve must reproduce the points with a fit quality of at least
        ' 0.99.
        Assert.InRange(soil.UnfrozenWaterContent.Unfrozen_Black_PTF.Unfrozen_Estimated_Cooling_Error, 0.99, 1.0)
    End Sub

    <Fact>
    Public Sub CloudSaveStatementsOfASoilLoadBackAsItsGeneralInfo()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        ' The soil name contains single quotes, so the round trip also exercises how quotes are
        ' escaped in the SQL and unescaped below.
        soil.SoilID = "S-1" : soil.SoilName = "Till 'A'" : soil.Author = "Lee" : soil.YearPublished = 2001 : soil.PrjGUID = Guid.NewGuid()
        ' The save returns SQL statements as strings; the first is expected to be the insert into
        ' SV5_SoilSampleInfo, and some statement must name SWCC and carry the soil's GUID.
        Dim sql As List(Of String) = soil.SaveOneMaterialToSVCloud(False, New RenleLor5.SV5OneProject With {.Project_GUID = soil.PrjGUID, .Project_ID = "P-1"})
        Assert.Contains(sql, Function(s) s.Contains("SWCC") AndAlso s.Contains(soil.SoilGUID.ToString()))
        ' The sample row read back as the online database gives it: "s.Column" → value.
        Dim m = Text.RegularExpressions.Regex.Match(sql(0), "SV5_SoilSampleInfo\s*\((.*?)\)\s*VALUES\s*\((.*)\)\s*;")
        Dim cols As String() = m.Groups(1).Value.Split(","c)
        ' A value is either a quoted string, in which backslash escapes such as \' stay inside the
        ' match, or a run of characters with no comma or whitespace.
        Dim vals = Text.RegularExpressions.Regex.Matches(m.Groups(2).Value, "'((?:\\.|[^'\\])*)'|[^,\s]+")
        ' Equal counts show that the split lines up each value with its column.
        Assert.Equal(cols.Length, vals.Count)
        ' The row starts with s.Saturated set to "0"; a column of that name in the insert would
        ' overwrite it in the loop below.
        Dim row As New Dictionary(Of String, String) From {{"s.Saturated", "0"}}
        For i As Integer = 0 To cols.Length - 1
            ' Quoted values are unescaped, \' to ' and \\ to \, so the name comes back as typed;
            ' unquoted tokens are kept as written.
            row("s." & cols(i).Trim()) = If(vals(i).Groups(1).Success, vals(i).Groups(1).Value.Replace("\'", "'").Replace("\\", "\"), vals(i).Value)
        Next
        Dim back As New OneSoil(soil.SoilGUID)
        back.LoadOneMaterialGeneralInfoFromCloud(row)
        Assert.Equal(soil.SoilName, back.SoilName)
        Assert.Equal(soil.SoilID, back.SoilID)
        Assert.Equal(soil.PrjGUID, back.PrjGUID)
        Assert.Equal(2001, back.YearPublished)
        Assert.Equal("Lee", back.Author)
    End Sub

    ' Peltatra-Xing curve with its own parameters, reaching 0 at hmax (the equation written out).
    Private Shared Function FXp(ByVal psi As Double, a As Double, n As Double, m As Double, hr As Double, Optional hmax As Double = 1000000.0) As Double
        ' With hmax left at 10^6 and a 10, n 2, m 1, hr 3000 this is exactly FX; a different hmax
        ' lets the imperial tests end the curve at 10^6 kPa expressed in psf.
        Return (1 / Math.Log(Math.E + (psi / a) ^ n)) ^ m * (1 - Math.Log(1 + psi / hr) / Math.Log(1 + hmax / hr))
    End Function

    ''' <summary>
    ''' Each call makes a new 2D model, so tests share no settings; the unit type is the only thing
    ''' callers choose.
    ''' </summary>
    Private Shared Function ModelOf(Optional unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC) As Model.LanroRenModel
        Dim model As New Model.LanroRenModel
        model.svFEModelDataSource = New SYMENIAFrontEndModelSource With {.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION}
        model.svFEModelDataSource.GlobalModelSettings.UnitType = unitType
        Return model
    End Function

    <Fact>
    Public Sub AirEntryConstructionsFollowTheSteepestTangent()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        soil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.PeltatraAndXing
        soil.SeepSoilFX.Residual_VWC = 0.05
        ' By hand, θ = 0.4·FX in log10 ψ is steepest at ψ = 14.67 kPa (−0.325 per cycle); its tangent meets
        ' θs = 0.4 at 5.157 kPa and the residual line θ = 0 (the curve's end at 10^6 kPa) at 87.75 kPa.
        soil.SeepSoilFX.AEV = 5.157
        Dim x As New List(Of Double), y As New List(Of Double)
        ' With AEV_Construction_VWC the lists receive the construction lines, a horizontal line at
        ' θs and the tangent, rather than the curve itself.
        SYMENIAGraphRoutines.Seep_Digi_SWCC_Total(soil, SWCC.SWCC_METHOD.AEV_Construction_VWC, x, y, "", 0, 0, 0, 0, 0, 300, False, ModelOf())
        ' The first two points are the horizontal line at θs 0.4, which ends at the AEV 5.157 kPa.
        Assert.Equal({0.4, 0.4}, {y(0), y(1)})
        Assert.Equal(5.157, x(1), 6)
        ' The first point whose θ is exactly 0 is taken as where the tangent reaches the line θ =
        ' 0.
        Dim atZero As Integer = y.FindIndex(Function(v) v = 0)
        ' From 0.4 at log10 5.157 ≈ 0.712, a fall of 0.325 per cycle reaches 0 after 0.4/0.325 ≈
        ' 1.231 cycles, at 10^1.943 ≈ 87.7 kPa.
        Assert.InRange(x(atZero), 87.75 * 0.98, 87.75 * 1.02)
        ' The line goes on to the residual water content 0.05 at 10^(log 5.157 + 0.35/0.4·log(87.75/5.157)) = 61.58 kPa.
        Assert.InRange(x(y.IndexOf(0.05)), 61.58 * 0.98, 61.58 * 1.02)

        ' Torres estimate (D10 0.1 mm: a 9.468, n 5.13, m 0.760, hr 100): Max_Slope is that tangent's slope
        ' on the reduced curve, the steepest −dFX/dlog10 ψ, found here on a fine grid.
        Dim fx As OneSoil = SoilWithPeltatraFit()
        ' The Torres estimate runs on a fresh soil and overwrites its a, n, m and hr with the
        ' estimated ones, which the slope search below reads back.
        Assert.True(MaterialFittingAndEstimation.SWCCMethods.Control_Peltatra_Torres(fx, ModelOf(), ""))
        Dim p = fx.SeepSoilFX, steepest As Double = 0
        For i As Integer = 0 To 80000
            Dim l As Double = -2 + 8 * i / 80000.0
            ' A central difference over ±1e-5 in log10 ψ, taken at 80,001 points from 10^-2 to
            ' 10^6 kPa, one every 1e-4 of a log cycle; the largest fall of FXp per cycle is kept.
            steepest = Math.Max(steepest, (FXp(10 ^ (l - 0.00001), p.af, p.nf, p.mf, p.hr) - FXp(10 ^ (l + 0.00001), p.af, p.nf, p.mf, p.hr)) / 0.00002)
        Next
        ' The stored Max_Slope must be within 1 % of the slope found on that grid.
        Assert.InRange(p.Max_Slope, steepest * 0.99, steepest * 1.01)
    End Sub

    <Fact>
    Public Sub PeltatraXingPermeabilityMatchesItsIntegral()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        Dim x As New List(Of Double), k As New List(Of Double)
        ' The first argument is ksat 1e-5, the same factor that multiplies the ratio of integrals
        ' below.
        SYMENIAGraphRoutines.Digi_PermFX(0.00001, False, 0, soil, GeneralDEF.UNIT_TYPE.METRIC, 300, False, -1, False, False, x, k)
        ' Fredlund, Xing and Huang: kr(ψ) = ∫ψ..b (θ(y) − θ(ψ))/y²·θ'(y) dy over ∫ (θ(y) − θs)/y²·θ'(y) dy from the
        ' curve's first suction, integrated here by Simpson's rule in ln y.
        Dim theta As Func(Of Double, Double) = Function(p) 0.4 * FX(p)
        Dim integral As Func(Of Double, Double, Double) =
            Function(lo, t0)
                ' Simpson's rule needs an even number of intervals, so ln y from ln lo to ln 10^6
                ' is cut into 4000 steps of width h.
                Dim a As Double = Math.Log(lo), h As Double = (Math.Log(1000000.0) - a) / 4000, sum As Double = 0
                For j As Integer = 0 To 4000
                    Dim yv As Double = Math.Exp(a + j * h)
                    ' dθ/dy is a central difference with a relative step of 1e-6 at each node.
                    Dim dTheta As Double = (theta(yv * 1.000001) - theta(yv * 0.999999)) / (0.000002 * yv)
                    ' The weights run 1, 4, 2, 4, …, 4, 1; the trailing factor yv is dy = y·d(ln
                    ' y), which turns the integral over y into one over ln y.
                    sum += If(j = 0 OrElse j = 4000, 1, If(j Mod 2 = 1, 4, 2)) * (theta(yv) - t0) / yv ^ 2 * dTheta * yv
                Next
                Return sum * h / 3
            End Function
        For Each psi As Double In {10.0, 100.0, 1000.0}
            ' The plotted point nearest ψ in log scale is used, so the expected value is computed
            ' at the exact x the graph drew, not at 10, 100 or 1000 themselves.
            Dim i As Integer = Enumerable.Range(0, x.Count).OrderBy(Function(j) Math.Abs(Math.Log(x(j) / psi))).First()
            ' Both integrals end at 10^6 kPa, where FX is 0; the numerator starts at the point's
            ' own suction and the denominator at the graph's first one.
            Dim expected As Double = 0.00001 * integral(x(i), theta(x(i))) / integral(x(0), 0.4)
            Assert.InRange(k(i), expected * 0.99, expected * 1.01)
        Next
    End Sub

    <Fact>
    Public Sub ImperialSoilCurvesFollowTheirOwnEquations()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        soil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL
        ' a 200 psf, with hr taken from the program's own imperial constant rather than written
        ' here.
        soil.SeepSoilFX.af = 200 : soil.SeepSoilFX.hr = ThermalHelper.THERM_HR_IMPERIAL
        soil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.PeltatraAndXing
        Dim x As New List(Of Double), y As New List(Of Double)
        SYMENIAGraphRoutines.Seep_Digi_SWCC_Total(soil, SWCC.SWCC_METHOD.PeltatraAndXing, x, y, "", 0, 0, 0, 0, 0, 100, False, ModelOf(GeneralDEF.UNIT_TYPE.IMPERIAL))
        Assert.Equal(100, x.Count)
        For i As Integer = 0 To x.Count - 1
            ' Each point is 0.4 times genu_1 in imperial units with the same parameters, to ten
            ' places.
            Assert.Equal(0.4 * ThermalHelper.genu_1(x(i), 200, 2, 1, ThermalHelper.THERM_HR_IMPERIAL, GeneralDEF.UNIT_TYPE.IMPERIAL), y(i), 10)
        Next
        ' Bimodal W 0.6 of (200 psf, 3, 1) and 0.4 of (20000 psf, 2, 1), both ending at 10^6 kPa in psf.
        With soil.SeepSoilFB
            .afb = 200 : .nfb = 3 : .mfb = 1 : .jfb = 20000 : .kfb = 2 : .lfb = 1 : .FBS = 0.6
        End With
        SYMENIAGraphRoutines.Seep_Digi_SWCC_Total(soil, SWCC.SWCC_METHOD.PeltatraBimodal, x, y, "", 0, 0, 0, 0, 0, 100, False, ModelOf(GeneralDEF.UNIT_TYPE.IMPERIAL))
        ' 20.885 psf per kPa puts 10^6 kPa at 2.0885e7 psf; 62655 in the expected curve is
        ' 3000·20.885, hr in psf.
        Dim hmax As Double = 1000000.0 * 20.885
        For i As Integer = 0 To x.Count - 1
            Assert.Equal(0.4 * (0.6 * FXp(x(i), 200, 3, 1, 62655, hmax) + 0.4 * FXp(x(i), 20000, 2, 1, 62655, hmax)), y(i), 5)
        Next
        ' Torres estimate of an imperial soil: its wilting point is its curve at 1500 kPa = 31327.5 psf.
        Assert.True(MaterialFittingAndEstimation.SWCCMethods.Control_Peltatra_Torres(soil, ModelOf(GeneralDEF.UNIT_TYPE.IMPERIAL), ""))
        Dim p = soil.SeepSoilFX
        ' The wilting point is the estimated curve at 1500·20.885 = 31327.5 psf, ending at the
        ' same hmax, to four places.
        Assert.Equal(0.4 * FXp(31327.5, p.af, p.nf, p.mf, p.hr, hmax), p.Wilting_point, 4)
    End Sub

    <Fact>
    Public Sub JohansenConductivityOfGitiranaBimodalAndLinearSoils()
        Dim soil As OneSoil = SoilWithVolumeMass()
        soil.Thermal = New Thermal(soil.SoilGUID, "S") With {.Quartz_Content = 0.5, .Soil_State = "Natural", .Soil_Gradation = "Fine"}
        Dim n As Double = 0.8 / 1.8
        Dim lSat As Double = 0.57 ^ n * (7.7 ^ 0.5 * 2 ^ 0.5) ^ (1 - n)
        Dim lDry As Double = (0.137 * 1500 + 64.7) / (2700 - 0.947 * 1500)
        soil.SeepSoilGF.Yb = 5 : soil.SeepSoilGF.agg = 0.02 : soil.SeepSoilGF.Yres = 500 : soil.SeepSoilGF.Sres = 0.1
        With soil.SeepSoilFB
            .afb = 2 : .nfb = 3 : .mfb = 1 : .jfb = 200 : .kfb = 2 : .lfb = 1 : .FBS = 0.6
        End With
        ' Linear: lab points (1, 0.40), (100, 0.20), (10^4, 0.05), straight in log10 ψ between them.
        soil.SoilData.VoledUserSuction = New List(Of Double) From {100, 1, 10000}
        soil.SoilData.VoledWater_Content = New List(Of Double) From {0.2, 0.4, 0.05}
        Dim thetaS As Double = soil.SoilSettings_General.satVWC
        ' θ falls from 0.4 to 0.2 over two cycles (−0.1 per cycle), then to 0.05 over two more
        ' (−0.075 per cycle); dividing by θs 0.444 makes it a reduced curve, for example 0.2/0.444
        ' ≈ 0.45 at 100 kPa.
        Dim linear As Func(Of Double, Double) = Function(p) If(p <= 1, 0.4, If(p <= 100, 0.4 - 0.1 * Math.Log10(p), If(p <= 10000, 0.2 - 0.075 * (Math.Log10(p) - 2), 0.05))) / thetaS
        Dim reduced As New Dictionary(Of SWCC.SWCC_METHOD, Func(Of Double, Double)) From {
            {SWCC.SWCC_METHOD.GitiranaAndPeltatra, Function(p) GeneralCode.genu_15_vwc(p, 5, 0.02, 500, 0.1, 1)},
            {SWCC.SWCC_METHOD.PeltatraBimodal, Function(p) 0.6 * FXp(p, 2, 3, 1, 3000) + 0.4 * FXp(p, 200, 2, 1, 3000)},
            {SWCC.SWCC_METHOD.Linear, linear}}
        For Each curve In reduced
            ' Johansen_Fit_Type is switched together with the curve, so Find_Param and
            ' Digi_Thermal work on the same method in each pass.
            soil.Thermal.Johansen_Fit_Type = curve.Key
            Dim p1, p2, p3, p4 As Double
            ' The first four parameters Find_Param returns for the method are passed straight on
            ' to Digi_Thermal.
            Assert.True(GeneralCode.Find_Param(curve.Key, soil, -1, False, p1, p2, p3, p4))
            Dim x As New List(Of Double), y As New List(Of Double)
            Assert.True(ThermalHelper.Digi_Thermal(p1, p2, p3, p4, x, y, soil) > 10)
            Dim checkedPoints As Integer = 0
            For i As Integer = 0 To x.Count - 1
                If curve.Value(x(i)) < 0.1 Then Continue For
                Assert.Equal((lSat - lDry) * (Math.Log10(curve.Value(x(i))) + 1) + lDry, y(i), 6)
                checkedPoints += 1
            Next
            ' At least eleven points must be compared, so a curve that drops under 0.1 almost at
            ' once cannot pass by skipping every point; the message names the failing method.
            Assert.True(checkedPoints > 10, curve.Key.ToString())
        Next
        ' The Johansen PTF graph of the Linear soil draws.
        Assert.True(ThermalHelper.Digi_Thermal_Total(soil, New SYMENIAGraphDataD(), New SYMENIA.View.SYMENIAGraphTemplate(), Nothing, ThermalHelper.THERMAL_GRAPH.JOHANSEN_PTF) > 10)
    End Sub

    <Fact>
    Public Sub CrushedSoilJohansenCurveFallsToTheCrushedRockDryConductivity()
        Dim soil As OneSoil = SoilWithVolumeMass()
        ' The dry conductivity of the crushed soil is expected to depend on this 0.4:
        ' 0.039·0.4^−2.2 ≈ 0.039·7.51 ≈ 0.293.
        soil.SoilSettings_General.satVWC = 0.4
        soil.Thermal = New Thermal(soil.SoilGUID, "S") With {.Quartz_Content = 0.5, .Soil_State = "Crushed", .Soil_Gradation = "Fine"}
        Dim lSat, lS, lDry As Double
        ThermalHelper.Calc_Thermal(lSat, lS, lDry, soil)
        Assert.Equal(0.039 * 0.4 ^ -2.2, lDry, 9)
        Dim x As New List(Of Double), y As New List(Of Double)
        ' With the much smaller a of 0.1 the curve falls from its first point on, yet that first
        ' point must still equal λsat to two places.
        ThermalHelper.Digi_Thermal(0.1, 2, 1, 3000, x, y, soil)
        Assert.Equal(lSat, y(0), 2)
        ' The end value must lie between λdry and half of λsat.
        Assert.InRange(y(y.Count - 1), lDry, 0.5 * lSat)
        For i As Integer = 1 To y.Count - 1
            ' Each value may exceed the one before by at most 1e-9, so the curve never rises.
            Assert.True(y(i) <= y(i - 1) + 0.000000001)
        Next
    End Sub

    <Fact>
    Public Sub LeongAndRahardjoConductivityOfGardnerLinearAndBimodalSoils()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        soil.SeepSoilG.ag = 0.01 : soil.SeepSoilG.ng = 2 : soil.SeepSoilG.Residual_VWC = 0.05
        ' p 3 is the exponent in ksat·Se^p that the expected values use.
        soil.SeepPermeabilityLeong.p = 3
        ' Leong and Rahardjo from the soil's curve of the given method: every point is ksat·Se(ψ)^p.
        Dim check As Action(Of SWCC.SWCC_METHOD, Func(Of Double, Double), Integer) =
            Sub(method, se, places)
                Dim x As New List(Of Double), k As New List(Of Double)
                Dim legend As String = "", marker, line, color, gallery As Integer
                ' ksat 0.001 is the factor in the expected values, and more than ten points must
                ' be drawn for each method.
                Assert.True(SYMENIAGraphRoutines.Seep_Digi_Perm_Total(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, soil, Permeability.PERM_METHOD.LeongAndRahardjo, method,
                                                                     0.001, False, 0, x, k, legend, marker, line, color, gallery, 100, False, ModelOf().svFEModelDataSource) > 10)
                For i As Integer = 0 To x.Count - 1
                    Assert.Equal(0.001 * se(x(i)) ^ 3, k(i), places)
                Next
            End Sub
        ' θ = θr + (θs − θr)/(1 + a·ψ^n), so Se = 1/(1 + a·ψ^n).
        check(SWCC.SWCC_METHOD.Gardner, Function(p) 1 / (1 + 0.01 * p ^ 2), 12)
        ' Linear: θ through the lab points (1, 0.40), (100, 0.20), (10^4, 0.05), straight in log10 ψ; θr 0.02.
        soil.SoilData.VoledUserSuction = New List(Of Double) From {100, 1, 10000}
        soil.SoilData.VoledWater_Content = New List(Of Double) From {0.2, 0.4, 0.05}
        soil.SeepSoilL.Residual_VWC = 0.02
        ' θr 0.02 is the Linear record's own residual, so Se = (θ − 0.02)/(0.4 − 0.02); this curve
        ' is compared to nine places rather than twelve.
        check(SWCC.SWCC_METHOD.Linear, Function(p) (If(p <= 100, 0.4 - 0.1 * Math.Log10(p), 0.2 - 0.075 * (Math.Log10(p) - 2)) - 0.02) / 0.38, 9)
        ' Bimodal: θ = θs·(W·F(a1, n1, m1) + (1 − W)·F(a2, n2, m2)), hr 3000; θr 0.
        With soil.SeepSoilFB
            ' With a residual of 0, Se is the reduced bimodal curve itself.
            .afb = 2 : .nfb = 3 : .mfb = 1 : .jfb = 200 : .kfb = 2 : .lfb = 1 : .FBS = 0.6 : .Residual_VWC = 0
        End With
        check(SWCC.SWCC_METHOD.PeltatraBimodal, Function(p) 0.6 * FXp(p, 2, 3, 1, 3000) + 0.4 * FXp(p, 200, 2, 1, 3000), 12)
    End Sub

    <Fact>
    Public Sub BlackUnfrozenCurveOfAVanGenuchtenSoilKeepsItsResidual()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        soil.SeepSoilVG.avg = 0.1 : soil.SeepSoilVG.nvg = 2 : soil.SeepSoilVG.mvg = 0.5 : soil.SeepSoilVG.Residual_VWC = 0.05
        soil.UnfrozenWaterContent = New UnfrozenWaterContent(soil.SoilGUID, "S") With {.Unfrozen_Parameter = 1110}
        If soil.UnfrozenWaterContent.Unfrozen_Black_PTF Is Nothing Then soil.UnfrozenWaterContent.Unfrozen_Black_PTF = New UnfrozenWaterBlack()
        soil.UnfrozenWaterContent.Unfrozen_Black_PTF.Unfrozen_Fit_Type = SWCC.SWCC_METHOD.vanGenuchten
        ' θ = θr + (θs − θr)/(1 + (a·1110|T|)^n)^m with θr 0.05.
        Dim temps As New List(Of Double) From {-0.01, -0.05, -0.2, -1, -5}
        soil.SoilData.frocTemperature = temps : soil.SoilData.frowTemperature = temps
        ' At −0.01 °C, (0.111)² ≈ 0.0123 gives θ ≈ 0.05 + 0.35/1.006 ≈ 0.398; at −5 °C ψ is 5550
        ' kPa and θ ≈ 0.05 + 0.35/555 ≈ 0.0506, still above θr.
        soil.SoilData.frocUnfrozen_VWC = temps.ConvertAll(Function(t) 0.05 + 0.35 / (1 + (0.1 * 1110 * -t) ^ 2) ^ 0.5)
        soil.SoilData.frowUnfrozen_VWC = soil.SoilData.frocUnfrozen_VWC
        Assert.True(MaterialFittingAndEstimation.Unfrozen.Control_Unfrozen_Estimation(soil))
        ' A fit quality of at least 0.999 is required here, stricter than the 0.99 of the
        ' Peltatra-Xing case.
        Assert.InRange(soil.UnfrozenWaterContent.Unfrozen_Black_PTF.Unfrozen_Estimated_Cooling_Error, 0.999, 1.0)
    End Sub

    <Fact>
    Public Sub RawlsEstimateGivesAirEntryAndSlope()
        Dim soil As OneSoil = SoilWithVolumeMass()
        With soil.GrainsizeDistribution
            .USDA_Percent_Clay = 0.2 : .USDA_Percent_Silt = 0.3 : .USDA_Percent_Sand = 0.5 : .USDA_Percent_Coarse = 0 : .Percent_Organic = 0.01
        End With
        Assert.True(MaterialFittingAndEstimation.SWCCMethods.Calc_SWCC_ESTIMATION(soil, Nothing, SWCCEstimation.SWCC_ESTIMATION.RAWLS_PTF))
        Dim r = soil.SeepSWCCEstimationR
        ' Brooks and Corey from Rawls and Brakensiek: the reduced curve is 1 up to hb and falls at
        ' (1 − θr)·λ·ln 10 per log cycle just beyond it, so the tangent gives the AEV hb and that slope.
        Dim hb As Double = r.Rawls_Bubbling_Press.Value, lambda As Double = r.Rawls_Lambda.Value
        Dim pSand As Double = 50, pClay As Double = 20, por As Double = soil.SoilSettings_General.satVWC
        ' With porosity θs ≈ 0.444 the terms sum to θr ≈ 0.067.
        Dim thetaR As Double = -0.018 + 0.0009 * pSand + 0.005 * pClay + 0.029 * por - 0.0002 * pClay ^ 2 - 0.001 * pSand * por - 0.0002 * pClay ^ 2 * por ^ 2 + 0.0003 * pClay ^ 2 * por - 0.002 * por ^ 2 * pClay
        ' The AEV from the tangent construction must lie within 2 % of the bubbling pressure hb.
        Assert.InRange(r.Rawls_AEV.Value, hb * 0.98, hb * 1.02)
        ' The upper bound is the slope just beyond hb; a stored slope up to 10 % below it passes,
        ' while one above it fails.
        Assert.InRange(r.Rawls_Max_Slope.Value, (1 - thetaR) * lambda * Math.Log(10) * 0.9, (1 - thetaR) * lambda * Math.Log(10))
    End Sub

    <Fact>
    Public Sub PredictedDiffusionCurveRunsOverTheWholeSuctionRangeLikeItsTwin()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        Dim x As New List(Of Double), y As New List(Of Double)
        ' Digi_Diffu returns its point count, 301, and its last suction must be exactly 10^6 kPa.
        Assert.Equal(301, DiffusionHelper.Digi_Diffu(soil, 0.4, 10, 2, 1, x, y))
        Assert.Equal(1000000.0, x.Last())
        ' The predicted variant returns one point more, 302, and must also end at exactly 10^6
        ' kPa.
        Assert.Equal(302, DiffusionHelper.Digi_Diffu_Predict(soil, 0.4, 0.05, 10, 2, 1, 3000, 2, 0.1, 0.00001, SWCC.SWCC_METHOD.PeltatraAndXing, x, y))
        Assert.Equal(1000000.0, x.Last())
    End Sub

    ' Read from "Data": P200 = silt + clay, P40 = P200 + sand/2, P10 = P200 + sand.
    Private Shared Function AASHTOGroup(silt As Double, clay As Double, sand As Double, ll As Double, pl As Double) As String
        ' Only the liquid and plastic limits are set on the classification; the percentages come
        ' from the grain-size record built next.
        Dim soil As New OneSoil(Guid.NewGuid()) With {.Classification = New Classification() With {.Liquid_Limit = ll, .Plastic_Limit = pl}}
        soil.GrainsizeDistribution = New GrainsizeDistribution() With {.Grainsize_Stats = "Data", .AASHTO_Percent_Silt = silt,
            .AASHTO_Percent_Clay = clay, .AASHTO_Percent_Sand = sand, .AASHTO_Percent_Coarse = 1 - silt - clay - sand}
        MaterialFittingAndEstimation.ClassificationMethods.AASHTO_Classify(soil)
        Return soil.Classification.AASHTO_SoilGroup
    End Function

    <Fact>
    Public Sub AASHTOGroupIsTheFirstMatchOfTheTable()
        ' Both silty-clay cases have P200 0.7, so only LL and PI separate the groups.
        Assert.Equal("A-5", AASHTOGroup(0.4, 0.3, 0.3, 0.45, 0.37)) ' LL 0.45, PI 0.08
        Assert.Equal("A-7-6", AASHTOGroup(0.4, 0.3, 0.3, 0.5, 0.25)) ' LL 0.5, PI 0.25
        ' The coarse share is 1 − 0.03 − 0.02 − 0.3 = 0.65, and LL equal to PL makes PI 0.
        Assert.Equal("A-1a", AASHTOGroup(0.03, 0.02, 0.3, 0.2, 0.2)) ' P10 0.35, P40 0.2, P200 0.05, PI 0
        ' Sand 0.95 leaves no coarse fraction, so P10 is 1.0.
        Assert.Equal("A-3", AASHTOGroup(0.03, 0.02, 0.95, 0.2, 0.2)) ' P40 0.525, P200 0.05
    End Sub

    <Fact>
    Public Sub VereeckenAlphaIsTheSameInImperialUnitsAndDrawsTheEstimatedCurve()
        Dim metric As OneSoil = SoilWithVolumeMass(), imperial As OneSoil = SoilWithVolumeMass()
        imperial.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL
        ' Dividing by 16.0185 turns the kg/m³ densities into lb/ft³, the factor that makes 1500
        ' kg/m³ the 93.6 lb/ft³ of the later volume-mass test, so both soils hold the same
        ' physical densities.
        imperial.SoilSettings_General.TotalDensity /= 16.01849937438965 : imperial.SoilSettings_General.DryDensity /= 16.01849937438965
        For Each soil In {metric, imperial}
            With soil.GrainsizeDistribution
                .USDA_Percent_Clay = 0.2 : .USDA_Percent_Silt = 0.3 : .USDA_Percent_Sand = 0.5 : .USDA_Percent_Coarse = 0 : .Percent_Organic = 0.01
            End With
            Assert.True(MaterialFittingAndEstimation.SWCCMethods.Calc_SWCC_ESTIMATION(soil, Nothing, SWCCEstimation.SWCC_ESTIMATION.VEREECKEN_PTF))
        Next
        Dim v = metric.SeepSWCCEstimationV
        ' The imperial alpha is stored in 1/psf.
        Assert.Equal(1.0, GeneralDEF.UNITS.ConvertUnits("inversestress", True, imperial.SeepSWCCEstimationV.Vereecken_avg.Value) / v.Vereecken_avg.Value, 5)
        ' The estimated curve is the van Genuchten curve of that alpha (soil density 1833 kg/m3).
        Dim x As New List(Of Double), y As New List(Of Double), xv As New List(Of Double), yv As New List(Of Double)
        ' The estimated curve is drawn in GWC units and must have more than ten points.
        Assert.True(SWCCEstimation.Digi_SWCC_ESTIMATION(metric, SWCCEstimation.SWCC_ESTIMATION.VEREECKEN_PTF, x, y, "GWC") > 10)
        ' Drawing the van Genuchten curve directly from the stored α, n, m 1 and residual,
        ' starting from the soil's water content, must give exactly the same y list.
        SWCCEstimation.Digi_SWCC(metric.SoilSettings_General.WaterContent.Value, v.Vereecken_avg.Value, v.Vereecken_nvg.Value, 1, v.Vereecken_Residual_WC.Value,
                                 SWCC.SWCC_METHOD.vanGenuchten, xv, yv, GeneralDEF.UNIT_TYPE.METRIC)
        Assert.Equal(yv, y)
    End Sub

    <Fact>
    Public Sub TailingsMineralSpecificGravityUsesThatOfTheBitumen()
        Dim soil As New OneSoil(Guid.NewGuid())
        With soil.SoilSettings_General
            .SpecificGravity = 2.6 : .VoidRatio = 0.8 : .satVWC = 0.8 / 1.8 : .WaterContent = 0.25 : .Saturation = 0.25 * 2.6 / 0.8 : .SolidContent = 0.8
        End With
        ' The bitumen content 0.05 and the specific gravity Gs 2.6 of the soil are the inputs the
        ' mineral specific gravity formula below uses.
        Dim tailings As New Bitumen() With {.isBitumenContent = True, .BitumenContent = 0.05, .isSandFineRatio = True, .SandFineRatio = 4,
            .isSpecificGravitySand = True, .SpecificGravitySand = 2.65, .isSpecificGravityFine = True, .SpecificGravityFine = 2.7, .isTotalMass = True, .TotalMass = 1000}
        tailings.CalculateTailings(soil)
        Assert.True(tailings.calSuccessTailings)
        ' Gm = 1 / ((b/(1 - b) + 1)/Gs - b/((1 - b)·Gb)) with Gb 1.8401: between its sand 2.65 and fines 2.7.
        Assert.Equal(1.8401, tailings.SpecificGravityBitumen, 4)
        ' With b 0.05, Gs 2.6 and Gb 1.8401: 1.0526/2.6 − 0.0526/1.8401 ≈ 0.4049 − 0.0286 =
        ' 0.3763, so Gm ≈ 2.6578.
        Assert.Equal(2.6578, tailings.SpecificGravityMineral, 4)
    End Sub

    <Fact>
    Public Sub EvaporationConstructionWithNoResidualWaterContentEndsAtTheLastFittedPoint()
        ' The AEV construction above, as Evap_Construction of a curve entered by hand (no refit), no residual VWC.
        Dim soil As OneSoil = SoilWithPeltatraFit()
        soil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.PeltatraAndXing
        soil.SeepSoilFX.AEV = 5.157
        soil.SeepSoilFX.Source = SWCCEstimation.SWCC_ESTIMATION.USER_INPUT
        Dim x As New List(Of Double), y As New List(Of Double)
        ' A failure is shown in a message box; this timer closes it so the test fails rather than waits.
        Using closer As New Windows.Forms.Timer With {.Interval = 200}
            ' Close is called on every open form at each tick.
            AddHandler closer.Tick, Sub() Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToList().ForEach(Sub(f) f.Close())
            closer.Start()
            SYMENIAGraphRoutines.Seep_Digi_SWCC_Total(soil, SWCC.SWCC_METHOD.Evap_Construction, x, y, "", 0, 0, 0, 0, 0, 300, False, ModelOf())
        End Using
        ' x and y must stay paired whatever point the construction stops at.
        Assert.Equal(x.Count, y.Count)
        ' The line ends where it meets the curve's last water content, about 0 at 87.75 kPa.
        Assert.InRange(x.Last(), 87.75 * 0.98, 87.75 * 1.02)
        ' θ at the end is 0 to three places, because the curve's last water content, at 10^6 kPa,
        ' is 0.4·FX(10^6) = 0.
        Assert.Equal(0.0, y.Last(), 3)
    End Sub

    <Fact>
    Public Sub AirEntryLinesAndCurveEndsFollowTheSoilsOwnFit()
        ' The Peltatra AEV line of a Brooks-Corey soil stands at its AEV 10, not at the Burdine fit's 99.
        Dim soil As OneSoil = SoilWithPeltatraFit()
        soil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.BrooksAndCorey
        soil.SeepSoilBC.AEV = 10 : soil.SeepSoilB.AEV = 99
        Dim x As New List(Of Double), y As New List(Of Double), legend As String = "", n1, n2, n3, n4 As Integer
        ' Two points are returned, both at x = 10, a vertical line at the Brooks-Corey AEV.
        Assert.Equal(2, SYMENIAGraphRoutines.Seep_Digi_Perm_Total(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, soil, Permeability.PERM_METHOD.PeltatraAEV_Vertical, SWCC.SWCC_METHOD.BrooksAndCorey,
                                                                0.00001, False, 0.0000000001, x, y, legend, n1, n2, n3, n4, 100, False, ModelOf().svFEModelDataSource))
        Assert.Equal({10.0, 10.0}, x)
        ' Gardner a 0.01, n 2, θs 0.4, θr 0.05: the AEV construction ends on the curve at 10^6 kPa, θ = θr + (θs − θr)/(1 + a·10^12).
        soil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.Gardner
        soil.SeepSoilG.ag = 0.01 : soil.SeepSoilG.ng = 2 : soil.SeepSoilG.Residual_VWC = 0.05 : soil.SeepSoilG.AEV = 3
        SYMENIAGraphRoutines.Seep_Digi_SWCC_Total(soil, SWCC.SWCC_METHOD.AEV_Construction_VWC, x, y, "", 0, 0, 0, 0, 0, 300, False, ModelOf())
        Assert.Equal(1000000.0, x.Last(), 3)
        ' 0.01·10^12 = 10^10, so θ = 0.05 + 0.35/(1 + 10^10) ≈ 0.05 + 3.5e-11.
        Assert.Equal(0.05 + 0.35 / (1 + 0.01 * 1000000000000.0), y.Last(), 9)
        ' The two-point equation curve of an imperial model ends at 10^6 kPa = 2.088·10^7 psf.
        soil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.Peltatra2PointMethod
        With soil.SeepSoilF2PM
            .AEV = 100 : .ResidualSat = 0.1 : .ResidualSuction = 10000 : .Write_Option = WRITEOPTION.EQUATION
        End With
        SYMENIAGraphRoutines.Seep_Digi_SWCC_Total(soil, SWCC.SWCC_METHOD.Peltatra2PointMethod, x, y, "", 0, 0, 0, 0, 0, 300, False, ModelOf(GeneralDEF.UNIT_TYPE.IMPERIAL))
        ' The tuple comparison is exact, so both the last suction and the final θ of 0 must match
        ' bit for bit.
        Assert.Equal((20880000.0, 0.0), (x.Last(), y.Last()))
    End Sub

    <Fact>
    Public Sub VoidRatioCurveTakesNPtsStepsFromItsLowerStressLimit()
        ' e = 2·σ^-0.01 stays above 0.2 from 0.001 to 10^7 kPa: 100 steps give 101 points.
        Dim soil As OneSoil = SoilWithPeltatraFit()
        ' At 10^7 kPa, e = 2·10^−0.07 ≈ 1.70, far above 0.2; Lim_p 0.001 is where the curve
        ' starts.
        soil.SoilSettings_SD_Power_Function = New SVSolid.SOIL_SD_Power_Equation With {.Ap = 2, .Bp = -0.01, .Lim_p = 0.001}
        Dim x As New List(Of Double), y As New List(Of Double), legend As String = "", n1, n2, n3, n4 As Integer
        ' 100 steps from 10^-3 to 10^7 kPa give 101 points with both ends included, and the count
        ' is the return value.
        Assert.Equal(101, SYMENIAGraphRoutines.Digi_VoidRatio_Total(soil, SVSolid.MODEL_THEORY.POWER_FUNCTION, x, y, legend, n1, n2, n3, n4, 100, False, ModelOf()))
        Assert.Equal((0.001, 10000000.0), (x.First(), x.Last()))
    End Sub

    <Fact>
    Public Sub LabUnfrozenWaterContentCurveKeepsItsLastLabPoint()
        ' A results file whose temperatures run from -10 to 5 °C.
        Dim dat As String = IO.Path.Combine(IO.Path.GetTempPath(), "sfcc_" & Guid.NewGuid().ToString("N") & ".dat")
        ' A minimal results file: three nodes with temperatures −10, 5 and 0 °C and one triangle.
        IO.File.WriteAllLines(dat, {"TITLE = ""frost""", "VARIABLES = ""x"" ""y"" ""te""", "ZONE T=""Region 1"", N=3, E=1, ZONETYPE=FETRIANGLE, DATAPACKING=POINT", "0 0 -10", "1 0 5", "0 1 0", "1 2 3"})
        Dim model As Model.LanroRenModel = ModelOf()
        model.svFEModelDataSource.ExternalUserEntities1 = New SYMENIAEntities.EntityCollection
        ' ReadDataFile must return True once the file is read into the model's data source.
        Assert.True(New SVSBEMesh.BEMeshDataFileLoader(model).ReadDataFile(model.svFEModelDataSource, dat, New List(Of String), False))
        model.svBEModelDataSource.CurrentMacroLayerName = SVSCAD.CADMacroLayers.MACRO_LAYER_TYPE.BE_DATA
        model.svBEModelDataSource.CurrentState(0) = 1
        ' Lab unfrozen saturation 0.1 at -5 °C up to 1 at 0 °C, of a VWC of 0.4.
        Dim soil As OneSoil = SoilWithPeltatraFit()
        ' The heat settings are built with the VWC 0.4 that the lab saturations below are
        ' fractions of.
        soil.SoilSettings_SVHeat = New SVHeat.SOIL_SVHEAT(0.4)
        soil.SoilSettings_SVHeat.SoilSFCCProperties.SFCCMethod = SVHeat.SFCC_METHOD.LaboratoryData
        soil.SoilData.USATUserTemp = New List(Of Double) From {-5, -2, 0}
        soil.SoilData.USATWater_Content = New List(Of Double) From {0.1, 0.5, 1}
        Dim x As New List(Of Double), y As New List(Of Double), legend As String = "", n1, n2, n3 As Integer
        Assert.True(SYMENIAGraphRoutines.Heat_SFCC_curve(soil, model, x, y, 100, legend, n1, n2, n3, 9.81))
        Assert.Equal(100, x.Count)
        Assert.Contains(0.0, x)
        ' At 0 °C the saturation is 1, so the unfrozen VWC is 1·0.4 = 0.4.
        Assert.Equal(0.4, y(x.IndexOf(0.0)), 9)
        ' The curve must run on to 5 °C, the top temperature in the results file, and still hold
        ' 0.4 there.
        Assert.Equal((5.0, 0.4), (x.Last(), y.Last()))
    End Sub

    <Fact>
    Public Sub AASHTOGroupIndexFollowsTheGroupIndexFormula()
        ' P200 0.50, LL 0.45, PI 0.15: (50 − 35)(0.2 + 0.005·5) + 0.01(50 − 15)(15 − 10) = 5.125, stored as 5.
        Dim soil As New OneSoil(Guid.NewGuid()) With {.Classification = New Classification() With {.Liquid_Limit = 0.45, .Plastic_Limit = 0.3}}
        ' P200 = silt + clay = 0.5 and PI = 0.45 − 0.3 = 0.15, the values the group index formula
        ' uses.
        soil.GrainsizeDistribution = New GrainsizeDistribution() With {.Grainsize_Stats = "Data", .AASHTO_Percent_Silt = 0.3,
            .AASHTO_Percent_Clay = 0.2, .AASHTO_Percent_Sand = 0.3, .AASHTO_Percent_Coarse = 0.2}
        MaterialFittingAndEstimation.ClassificationMethods.AASHTO_Classify(soil)
        Assert.Equal(5, soil.Classification.AASHTO_GroupIndex)
    End Sub

    <Fact>
    Public Sub RawlsBrooksCoreyLambdaOfASand()
        ' Rawls and Brakensiek: sand 90 %, clay 5 %, porosity 0.40 give λ = 0.5227.
        Dim hb, lambda, thetaR As Double
        ' Sand and clay go in as fractions, 0.9 and 0.05, and hb, λ and θr come back through the
        ' ByRef arguments.
        Assert.True(SWCCEstimation.Digi_Rawls(0.9, 0.05, 0.4, hb, lambda, thetaR, GeneralDEF.UNIT_TYPE.METRIC))
        Assert.Equal(0.5227, lambda, 4)
    End Sub

    <Fact>
    Public Sub LoadingASoilKeepsItsRawls1983KsatAndFillsTheMissing1993One()
        Dim ds As SYMENIAFrontEndModelSource = ModelOf().svFEModelDataSource
        Dim soil As OneSoil = SoilWithPeltatraFit()
        soil.SeepSaturatedK.Rawls_1983_ksat = 0.000025
        ' Validation must leave the 1983 ksat that was set as it is and fill the missing 1993 one
        ' with the default minimum conductivity for the model's unit type and time unit.
        ds.SYMENIAValidate_Materials_One(soil)
        Assert.Equal(0.000025, soil.SeepSaturatedK.Rawls_1983_ksat.Value, 12)
        Assert.Equal(Permeability.DefaultkMin(ds.GlobalModelSettings.UnitType, ds.GlobalModelSettings.UnitS.time), soil.SeepSaturatedK.Rawls_1993_ksat.Value, 15)
    End Sub

    <Fact>
    Public Sub PredictedDiffusionWithNoResidualWaterContentFollowsTheNormalisedCurve()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        Dim x As New List(Of Double), y As New List(Of Double)
        ' The residual water content argument is 0, so the normalised curve Θ is FX itself.
        DiffusionHelper.Digi_Diffu_Predict(soil, 0.4, 0, 10, 2, 1, 3000, 2, 0.1, 0.00001, SWCC.SWCC_METHOD.PeltatraAndXing, x, y)
        ' De = (Θ^p + (1 − Θ)·Cf)·Ds, Θ = θ/θs the Peltatra curve: Ds at the wet end.
        Assert.Equal(0.00001, y(0), 8)
        For i As Integer = 0 To x.Count - 1
            ' Points beyond 3000 kPa are not checked; below it, at 10 kPa for example, FX ≈ 0.761
            ' gives (0.579 + 0.0239)·1e-5 ≈ 6.03e-6.
            If x(i) < 3000 Then Assert.Equal((FX(x(i)) ^ 2 + (1 - FX(x(i))) * 0.1) * 0.00001, y(i), 12)
        Next
    End Sub

    <Fact>
    Public Sub TailingsFineSpecificGravityOfAMetricSoilUsesItsDensities()
        Dim soil As New OneSoil(Guid.NewGuid())
        With soil.SoilSettings_General
            .SpecificGravity = 2.6 : .VoidRatio = 0.8 : .satVWC = 0.8 / 1.8 : .WaterContent = 0.25 : .Saturation = 0.25 * 2.6 / 0.8 : .SolidContent = 0.8
            ' ρd = 2600/1.8 ≈ 1444 kg/m³, and ρ adds the water content 0.25, 1.25 times that.
            .DryDensity = 2600 / 1.8 : .TotalDensity = 2600 / 1.8 * 1.25
        End With
        ' Key 12ac: b, f, Gsd and Gb given; Gf fills the solid volume left by sand and bitumen.
        Dim tailings As New Bitumen() With {.isBitumenContent = True, .BitumenContent = 0.05, .isFineContent = True, .FineContent = 0.15,
            .isSpecificGravitySand = True, .SpecificGravitySand = 2.65, .isSpecificGravityBitumen = True, .SpecificGravityBitumen = 1.8401}
        tailings.CalculateTailings(soil)
        Assert.True(tailings.calSuccessTailings)
        ' Gf must come out as 2.7 and Gm as the 2.6578 of the earlier tailings test, so the two
        ' sets of inputs describe the same material.
        Assert.Equal(2.7, tailings.SpecificGravityFine, 3)
        Assert.Equal(2.6578, tailings.SpecificGravityMineral, 4)
    End Sub

    <Fact>
    Public Sub AASHTOPercentagesOfMeasuredPointsTakeTheAASHTOBreaks()
        Dim soil As OneSoil = SoilWithVolumeMass()
        soil.GrainsizeDistribution.DataType = "Measured" : soil.GrainsizeDistribution.Grainsize_Stats = "Data"
        ' Points on F = (log10 d + 3)/5.5, d in mm: clay passes 0.002 mm, the #10 sieve is 2 mm.
        Dim F As Func(Of Double, Double) = Function(d) (Math.Log10(d) + 3) / 5.5
        For Each d As Double In {0.001, 0.0015, 0.003, 0.01, 0.075, 0.3, 1.0, 3.0, 10.0, 100.0}
            soil.GrainsizeDistribution.GSDataset.Add(New GrainsizeData(soil.SoilGUID, "S") With {.DataType = "Measured", .ParticleDiameter = d, .PercentPassing = F(d)})
        Next
        Assert.True(SequenceCalculation.CalcGrainsize(soil, GeneralDEF.UNIT_TYPE.METRIC))
        ' F(0.002) ≈ 0.0547 lies between the 0.0015 and 0.003 mm points; since F is straight in
        ' log d, interpolation in log d hits it exactly, to four places.
        Assert.Equal(F(0.002), soil.GrainsizeDistribution.AASHTO_Percent_Clay, 4)
        ' F(2) ≈ 0.600, between the 1 and 3 mm points; the #10 value is read through a new
        ' Classification object.
        Assert.Equal(F(2.0), New Classification().AASHTO_Pass10(soil.GrainsizeDistribution), 4)
    End Sub

    <Fact>
    Public Sub UnfrozenWarmingFitOfTheBlackWarmingEstimateFitsLikeTheCoolingOne()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        soil.UnfrozenWaterContent = New UnfrozenWaterContent(soil.SoilGUID, "S") With {.Unfrozen_Parameter = 1110}
        soil.UnfrozenWaterContent.Unfrozen_Black_PTF.Unfrozen_Fit_Type = SWCC.SWCC_METHOD.PeltatraAndXing
        ' Cooling and warming fits each take their points from the matching Black estimate rather
        ' than from lab data.
        soil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.Cooling_Data_Source = UnfrozenWaterContent.UNFROZEN_SOURCE.BLACK_COOLING_PTF
        soil.UnfrozenWaterContent.Unfrozen_Warming_Fit.Warming_Data_Source = UnfrozenWaterContent.UNFROZEN_SOURCE.BLACK_WARMING_PTF
        For Each method In {SVHeat.SFCC_METHOD.COOLING_FIT, SVHeat.SFCC_METHOD.WARMING_FIT}
            soil.UnfrozenWaterContent.Unfrozen_Fit_Method = method
            ' The message names the method that failed.
            Assert.True(MaterialFittingAndEstimation.Unfrozen.Control_Unfrozen_Fit(soil), method.ToString())
        Next
        Assert.True(soil.UnfrozenWaterContent.Unfrozen_Warming_Fit.Warming_Fit)
    End Sub

    <Fact>
    Public Sub PresetKsatIsGivenInTheModelUnitsAndTime()
        ' Yolo light clay: 1.23e-7 m/s, in an imperial model in days 1.23e-7 × 3.28084 × 86400 ft/day.
        For Each m In {(GeneralDEF.UNIT_TYPE.IMPERIAL, "day", 0.000000123 * 3.28084 * 86400), (GeneralDEF.UNIT_TYPE.METRIC, "s", 0.000000123)}
            Dim soil As OneSoil = SoilWithPeltatraFit()
            soil.SeepSoilFX.Source = SWCCEstimation.SWCC_ESTIMATION.YOLO
            Dim ds As SYMENIAFrontEndModelSource = ModelOf(m.Item1).svFEModelDataSource
            ds.GlobalModelSettings.UnitS.time = m.Item2
            SWCCEstimation.SetSWCCFXPresetFittingValues(soil, ds)
            ' The ratio to the expected ksat must be 1 to five places in both the imperial day and
            ' metric second cases.
            Assert.Equal(1.0, soil.SoilSettings_SVFlux.ksatUser / m.Item3, 5)
        Next
    End Sub

    <Fact>
    Public Sub AirConductivityFromIntrinsicPermeabilityIsTheSameInEitherUnitSystem()
        ' Ka = g·k·ρa/μa for air at 20 °C = 68 °F (ρa = 1000·0.02896·101.325/(8.3144·293.15) kg/m³, μa 1.81e-5 Pa·s), k 1e-12 m².
        Dim ka As New List(Of Double)
        For Each unit In {GeneralDEF.UNIT_TYPE.METRIC, GeneralDEF.UNIT_TYPE.IMPERIAL}
            Dim src As SYMENIAFrontEndModelSource = ModelOf(unit).svFEModelDataSource
            src.GlobalModelSettings.AirFlowModelSettings = New SVSFEModels.SVAirFlow.AirFlowModelSettings()
            Dim fluid = src.GlobalModelSettings.AirFlowModelSettings.FluidMaterialProperties
            ' The properties are entered in metric and converted to the model's unit, the same way
            ' in both passes; in the metric pass the conversion is metric to metric.
            fluid.AtmPressure = 101.325F : fluid.MolecularWeight = 0.02896F : fluid.ViscosityProperties.FluidViscosityConstant = 0.0000181F
            fluid.ConvertUnit(GeneralDEF.UNIT_TYPE.METRIC, "s", unit, "s")
            Dim air As New SVAirFlow.AirConductivityProperties With {.AirPermMethod = SVAirFlow.AIR_PERM_METHOD.Intrinsic, .IntrinsicPerm = 0.000000000001}
            air.ConvertUnit(GeneralDEF.UNIT_TYPE.METRIC, "s", unit, "s")
            ' The air temperature is given in the model's own unit, 20 °C or 68 °F.
            ka.Add(air.CalcuMetricAirConductivityWithIntrinsicPerm(src, If(unit = GeneralDEF.UNIT_TYPE.METRIC, 20.0, 68.0), 0, "S"))
        Next
        ' ρa = 2934.4/2437.4 ≈ 1.204 kg/m³, so Ka = 9.81·1e-12·1.204/1.81e-5 ≈ 6.52e-7.
        Assert.Equal(6.52E-7, ka(0), 9)
        ' The imperial result must equal the metric one to two decimal places of their ratio.
        Assert.Equal(1.0, ka(1) / ka(0), 2)
        ' A change of time unit alone leaves the permeability, an area, as it is.
        Dim perDay As New SVAirFlow.AirConductivityProperties With {.IntrinsicPerm = 0.000000000001}
        perDay.ConvertUnit(GeneralDEF.UNIT_TYPE.METRIC, "s", GeneralDEF.UNIT_TYPE.METRIC, "day")
        ' Only the time unit changed, so the intrinsic permeability must be exactly the value it
        ' had.
        Assert.Equal(0.000000000001, perDay.IntrinsicPerm.Value)
    End Sub

    <Fact>
    Public Sub BrooksCoreyMualemAirRelativePermeability()
        ' Mualem on the Brooks-Corey curve: kra = (1 - Se)^0.5·(1 - Se^((1 + n)/n))², here n 4, Se 0.5.
        Dim air As New SVAirFlow.AirConductivityProperties With {.AirRelativePermMethod = SVAirFlow.AIR_RELATIVE_PERM_METHOD.BrooksCorey_Mualem}
        air.RelativePermBC.FittingParamN = 4
        ' 0.5^1.25 ≈ 0.4204, so (1 − 0.4204)² ≈ 0.3359 and 0.7071·0.3359 ≈ 0.2375, the value
        ' checked next to four places.
        Assert.Equal(0.5 ^ 0.5 * (1 - 0.5 ^ 1.25) ^ 2, air.CalcuRelativePerm(0.5, 0), 12)
        Assert.Equal(0.2375, air.CalcuRelativePerm(0.5, 0), 4)
    End Sub

    <Fact>
    Public Sub GasEffectiveDiffusionByAachibWithItsTortuosityOptions()
        Dim src As SYMENIAFrontEndModelSource = ModelOf().svFEModelDataSource
        src.GlobalModelSettings.ChemModelSettings = New SVSFEModels.ChemFlux.ChemModelSettings()
        ' Both diffusivities come from Single literals, so after the CSng stores below the stored
        ' and expected values are the same number.
        Dim da As Double = 0.000018F, dw As Double = 0.0000000022F
        src.GlobalModelSettings.ChemModelSettings.GasDiffusion.GasDeAir = CSng(da)
        src.GlobalModelSettings.ChemModelSettings.GasDiffusion.GasDeWater = CSng(dw)
        ' Aachib (2004): De = (Da·(n - θ)^pa + H·Dw·θ^pw)/n², p(x) = 1.201x³ - 1.515x² + 0.987x + 3.119; n 0.4, θ 0.1, H 0.03.
        Dim p As Func(Of Double, Double) = Function(x) 1.201 * x ^ 3 - 1.515 * x ^ 2 + 0.987 * x + 3.119
        Dim gas As New SVFluid.GasDiffusionProperties With {.GasDeMethod = SVFluid.GAS_DE_METHOD.MMQ_Aachib04}
        Dim de As Double = gas.CalcEffectiveDiffusionCoeff(src, 0.4, 0.1).Value
        ' n − θ = 0.3 gives p(0.3) ≈ 0.0324 − 0.1364 + 0.2961 + 3.119 ≈ 3.311 and 0.3^3.311 ≈
        ' 0.0186; divided by n² 0.16 that is about 0.116, and the water term is negligible.
        Assert.Equal((da * 0.3 ^ p(0.3) + 0.03F * dw * 0.1 ^ p(0.1)) / 0.16 / da, de / da, 10)
        Assert.Equal(0.11602, de / da, 5)
        ' Exponents typed as plain numbers give the result of the same Constant exponents.
        gas.GasDe_Aach04.TortusotyMethod = SVFluid.TORTUOSITY_METHOD.Expression
        ' Both exponents are typed as the text 3.4.
        gas.GasDe_Aach04.gasPaExpr = "3.4" : gas.GasDe_Aach04.gasPwExpr = "3.4"
        Dim byExpression As Double = gas.CalcEffectiveDiffusionCoeff(src, 0.4, 0.1).Value
        gas.GasDe_Aach04.TortusotyMethod = SVFluid.TORTUOSITY_METHOD.Constant
        Assert.Equal(gas.CalcEffectiveDiffusionCoeff(src, 0.4, 0.1).Value, byExpression)
        ' 1.8e-5·0.3^3.4/0.16 ≈ 1.8e-5·0.01668/0.16 ≈ 1.877e-6; the water term adds almost
        ' nothing.
        Assert.Equal(1.877E-6, byExpression, 9)
        ' A De expression converted from per second to per day is scaled as a whole.
        gas.DeExpr = "1e-6+2e-6"
        gas.ConvertUnit(GeneralDEF.UNIT_TYPE.METRIC, "s", GeneralDEF.UNIT_TYPE.METRIC, "day")
        ' Each term is multiplied by 86400, so (1e-6 + 2e-6)·86400 = 0.2592; DataTable.Compute
        ' evaluates the resulting expression text.
        Assert.Equal(0.2592, CDbl(New DataTable().Compute(gas.DeExpr, "")), 10)
    End Sub

    <Fact>
    Public Sub GasDiffusionPreviewTakesTheSaturatedWaterContentAsPorosity()
        Dim src As SYMENIAFrontEndModelSource = ModelOf().svFEModelDataSource
        src.GlobalModelSettings.ChemModelSettings = New SVSFEModels.ChemFlux.ChemModelSettings()
        src.GlobalModelSettings.ChemModelSettings.GasDiffusion.GasDeAir = 1
        Dim chem As New SVChem.SOIL_CHEMFLUX()
        chem.GasDiffusionProp.GasDeMethod = SVFluid.GAS_DE_METHOD.MQ_Millington61
        ' Millington-Quirk De = Da·(n - θ)^(10/3)/n², n 0.4, against saturation θ/n: it falls as the soil wets.
        Dim points = chem.PreviewGasEffectiveDiffusionCoefficient(src, 0.4)
        ' Key 25 is saturation in percent, so θ = 0.25·0.4 = 0.1 and De = 0.3^(10/3)/0.16 ≈ 0.113
        ' with Da 1.
        Assert.Equal(25.0, points(0).KeyValue, 9)
        Assert.Equal(0.11297, points(0).VarValue, 5)
        For Each pt In points
            ' KeyValue/250 turns percent saturation back into θ with n 0.4.
            Assert.Equal((0.4 - pt.KeyValue / 250) ^ (10 / 3) / 0.16, pt.VarValue, 9)
        Next
        Assert.True(points.Last().VarValue < points(0).VarValue)
    End Sub

    <Fact>
    Public Sub StressDeformationFunctionsKeepTheirOwnSettingsAndNeedSVFlux()
        Dim soil As New OneSoil(Guid.NewGuid())
        soil.SoilSettings_SD_Logarithmic_Function = New SVSolid.SOIL_SD_Logarithmic_Function With {.Alog = -0.1, .Lim_p = 5}
        soil.SoilModelType = SVSolid.MODEL_THEORY.POWER_FUNCTION
        ' From the log function A and the limit carry over; the message box asking for B is closed by the timer.
        Using closer As New Windows.Forms.Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub() Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().ToList().ForEach(Sub(f) f.Close())
            closer.Start()
            ' Switching to the log function copies A and the limit into the power function's
            ' settings.
            SVSolid.SOIL_SVSOLID.ChangeDataType(SVSolid.MODEL_THEORY.LOG_FUNCTION, soil)
        End Using
        Assert.Equal(-0.1, soil.SoilSettings_SD_Power_Function.Ap)
        Assert.Equal(5.0, soil.SoilSettings_SD_Power_Function.Lim_p)
        ' The extended power function needs SVFlux as its power, log and Weibull siblings do.
        For Each theory In {SVSolid.MODEL_THEORY.POWER_FUNCTION, SVSolid.MODEL_THEORY.LOG_FUNCTION, SVSolid.MODEL_THEORY.WEIBULLFUNCTION, SVSolid.MODEL_THEORY.EXTENDEDPOWERFUNCTION}
            ' The message names the theory that failed.
            Assert.True(SVSolid.ModelTheory.ModelTheoryRequiresSVFlux(theory), theory.ToString())
        Next
    End Sub

    <Fact>
    Public Sub TiedFrozenHeatCapacityAndConstantConductivityTakeTheUnfrozenValue()
        Dim material As New SVHeat.SOIL_SVHEAT()
        ' Tied, the frozen heat capacity is the unfrozen one, whether it is missing or stale; -5 ° is on the frozen side.
        Dim hc As New SVHeat.ConstantHC With {.UnfrozenSoilVHC = 2000000.0, .IsEqualToUnforzenValue = True}
        Assert.Equal(New Double?() {2000000.0, 2000000.0}, hc.SimulatedSWAGEFunction(material, -5))
        ' A frozen value set later is ignored while the tie is on.
        hc.FrozenSoilVHC = 1500000.0
        Assert.Equal(New Double?() {2000000.0, 2000000.0}, hc.SimulatedSWAGEFunction(material, -5))
        ' The constant conductivity is the None method ("TR_Constant").
        Dim tc As New SVHeat.ThermalConductivityProperties With {.CondMethod = SVHeat.COND_METHOD.None}
        tc.ConstantConduct.UnfrozenLamba = 2 : tc.ConstantConduct.IsEqualUnfrozenAndFrozenLamba = True
        Assert.Equal(New Double?() {2.0, 2.0}, tc.CalculateThermalConductivity(ModelOf().svFEModelDataSource, material, 20, 0.3, 0.4))
    End Sub

    <Fact>
    Public Sub HeatParametersConvertBetweenUnitSystemsAndBack()
        Dim metric As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC, imperial As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.IMPERIAL
        ' A per-degree coefficient takes the interval ratio 1.8 °F/°C, and no temperature factor when only the time unit changes.
        Dim lin As New SVHeat.LinearTempDependentConductivity With {.RefTemperature = 20, .RefConductivity = 2, .LinearCoef = 0.01}
        lin.ConvertUnit(metric, "s", imperial, "s")
        ' In metric the coefficient is 0.01/2 = 0.005 of the reference per °C; per °F it is
        ' 0.005/1.8.
        Assert.Equal(0.005 / 1.8, lin.LinearCoef.Value / lin.RefConductivity.Value, 8)
        lin.ConvertUnit(imperial, "s", metric, "s")
        ' Converting back returns the coefficient to 0.01, to six places.
        Assert.Equal(0.01, lin.LinearCoef.Value, 6)
        lin.ConvertUnit(metric, "s", metric, "day")
        ' Changing only the time unit leaves the relative coefficient at 0.005.
        Assert.Equal(0.005, lin.LinearCoef.Value / lin.RefConductivity.Value, 8)
        ' Snow (Yen 1965) A is converted from the old units to the new: 2.86 W/(m·K) is 0.000459 imperial.
        Dim yen As New SVHeat.SnowThermalConductivity_Yen1965 With {.ParamA = 2.86}
        Dim src As SYMENIAFrontEndModelSource = ModelOf().svFEModelDataSource
        yen.ConvertUnit(src, metric, "s", imperial, "s")
        ' 2.86 W/(m·K) must become 0.000459 in imperial units, and converting back must return
        ' 2.86 to three places.
        Assert.Equal(0.000459, yen.ParamA.Value, 6)
        yen.ConvertUnit(src, imperial, "s", metric, "s")
        Assert.Equal(2.86, yen.ParamA.Value, 3)
    End Sub

    <Fact>
    Public Sub ShrinkageFitPeltatraConductivityIsKsatUpToTheAirEntryValue()
        Dim soil As OneSoil = SoilWithVolumeMass()
        soil.Shrinkage = New Shrinkage(soil.SoilGUID, "S")
        With soil.Shrinkage.Shrinkage_Hyperbolic_Fit
            .Ash = 0.5 : .Bsh = 0.2 : .Csh = 3
        End With
        soil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.PeltatraAndXing
        soil.SoilData.VoledUserSuction = New List(Of Double) From {1, 3, 10, 30, 100, 300, 1000, 3000, 10000}
        ' The gravimetric points are 0.222·FX(ψ), the Peltatra curve the fit should recover.
        soil.SoilData.GravWater_Content = soil.SoilData.VoledUserSuction.ConvertAll(Function(p) 0.6 / 2.7 * FX(p))
        soil.SoilData.VoledWater_Content = New List(Of Double)
        ' Ksat is set on the fit itself, the value its conductivity curve starts from.
        Dim fit As New Shrinkage_SWCC_Fit() With {.Ksat = 0.0000005}
        fit.SetSoil(soil, ModelOf())
        Assert.True(fit.GetIsFitting())
        ' The first two points, the first suction and the air-entry value, are Ksat; beyond, Ksat·kr.
        Dim k As List(Of Double) = fit.GetHydrauConductivity()
        Assert.Equal({0.0000005, 0.0000005}, {k(0), k(1)})
        ' Every conductivity must lie between 0 and Ksat.
        Assert.All(k, Sub(v) Assert.InRange(v, 0, 0.0000005))
    End Sub

    <Fact>
    Public Sub JohansenGraphEstimatesTheQuartzContentAfreshEachTime()
        Dim soil As OneSoil = SoilWithVolumeMass()
        soil.Thermal = New Thermal(soil.SoilGUID, "S") With {.Quartz_Content = 0.5, .Soil_State = "Natural", .Soil_Gradation = "Fine", .Johansen_Fit_Type = SWCC.SWCC_METHOD.PeltatraAndXing}
        With soil.GrainsizeDistribution
            .Grainsize_Stats = "Unimodal" : .Unimodal_Fit = True : .agr = 0.4 : .ngr = 4 : .mgr = 2 : .hrgr = 0.001 : .Smallest_Particle_Size = 0.000001
        End With
        ' The estimate weights table fractions of at most 0.875 by the grain-size curve; a second graph gives the same.
        Dim quartz As New List(Of Double)
        For i As Integer = 1 To 2
            ' Each pass draws the Johansen PTF graph, which is expected to estimate the quartz
            ' content again and store it.
            Assert.True(ThermalHelper.Digi_Thermal_Total(soil, New SYMENIAGraphDataD(), New SYMENIA.View.SYMENIAGraphTemplate(), Nothing, ThermalHelper.THERMAL_GRAPH.JOHANSEN_PTF) > 10)
            quartz.Add(soil.Thermal.Quartz_Content)
        Next
        Assert.InRange(quartz(0), 0.05, 0.875)
        ' Exact equality of the two stored values shows the second graph's estimate does not build
        ' on the first one's result.
        Assert.Equal(quartz(0), quartz(1))
    End Sub

    <Fact>
    Public Sub ViscousFlowFactorTakesTheThermalExpansionOfWater()
        Dim src As SYMENIAFrontEndModelSource = ModelOf().svFEModelDataSource
        ' PW 1000 is the water density the ratio below is based on.
        src.GlobalModelSettings.ModelSettings.PW = 1000
        src.GlobalModelSettings.FluxModelSettings = New SVSFEModels.SVFlux.SVFluxModelSettings()
        With src.GlobalModelSettings.FluxModelSettings
            .ApplyViscousFlow = True
            .FluidMaterialProperties.ViscosityProperties.WaterNormalViscosity = 0.001F
            .FluidMaterialProperties.ViscosityProperties.FluidViscosityConstant = 0.001F
        End With
        ' Constant viscosity, so at 30 °C the factor is the density ratio 1 - 2.07e-4·(30 - 4).
        Assert.Equal(0.99462, New SVFlux.SOIL_SVFLUX().GetKsatViscousRecuctionFactor(src, 30), 5)
    End Sub

    <Fact>
    Public Sub UnfrozenCoolingFitFitsTheLabPointsTheUserEntered()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        soil.UnfrozenWaterContent = New UnfrozenWaterContent(soil.SoilGUID, "S") With {.Unfrozen_Parameter = 1110}
        soil.UnfrozenWaterContent.Unfrozen_Fit_Method = SVHeat.SFCC_METHOD.COOLING_FIT
        soil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.Cooling_Data_Source = UnfrozenWaterContent.UNFROZEN_SOURCE.USER_INPUT
        ' Cooling lab points on the curve a 20, n 1.5, m 1 (hr 180, the fit's own).
        soil.SoilData.frocTemperature = New List(Of Double) From {-0.05, -0.1, -0.2, -0.5, -1, -2, -5, -10}
        ' The lab points come from genu_f with Black's 1110 and θs 0.4, so a fit to them can
        ' reproduce them almost exactly.
        soil.SoilData.frocUnfrozen_VWC = soil.SoilData.frocTemperature.ConvertAll(Function(t) UnfrozenFit.genu_f(t, 1110, 0.4, 20, 1.5, 1, 180, GeneralDEF.UNIT_TYPE.METRIC))
        Assert.True(MaterialFittingAndEstimation.Unfrozen.Control_Unfrozen_Fit(soil))
        Assert.True(soil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.Cooling_Fit)
        ' The cooling fit must reach a fit quality of at least 0.99.
        Assert.InRange(soil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.Cooling_Fit_Error, 0.99, 1.0)
    End Sub

    <Fact>
    Public Sub MohrCoulombFitOfASingleShearBoxStoresNoAngle()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        soil.aSlopeSoil = New SVSFEModels.EvneRa.Common.Slope_Soil()
        soil.SoilData.directShearData = New List(Of SVSFEModels.EvneRa.Common.DirectShear_Experimental) From {
            New SVSFEModels.EvneRa.Common.DirectShear_Experimental With {.Shear_Box_Specimen_ID = "B", .Normal_Stress = 100, .Shear_Stress = 70}}
        ' One point gives no line, so no friction angle or cohesion is fitted.
        Assert.False(MaterialFittingAndEstimation.ShearStrength.Control_MorhCoulomb(soil))
        ' Even after the failed fit, the stored angle is a number, not NaN.
        Assert.False(Double.IsNaN(soil.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai))
    End Sub

    <Fact>
    Public Sub UscsNamesAFineSoilWithJustUnder30PercentCoarse()
        Dim soil As New OneSoil(Guid.NewGuid()) With {.Classification = New Classification() With {.Liquid_Limit = 0.3, .Plastic_Limit = 0.15}}
        ' Fines are 0.705 (clay 0.3 + silt 0.405), LL 0.3 and PI 0.15.
        soil.GrainsizeDistribution = New GrainsizeDistribution() With {.USCS_Percent_Clay = 0.3, .USCS_Percent_Silt = 0.405, .USCS_Percent_Sand = 0.295,
            .D10 = 0.001, .D30 = 0.005, .D60 = 0.05}
        ' 29.5 % sand: under 30 %, so "with sand".
        MaterialFittingAndEstimation.ClassificationMethods.USCS_Classify(soil)
        Assert.Equal("Lean clay with sand", soil.Classification.USCS_Texture)
    End Sub

    <Fact>
    Public Sub SoilValuesSavedWithADecimalPointReadTheSameUnderACommaCulture()
        Dim saved As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' de-DE uses a comma as its decimal separator, so parsing "0.65" with the current
            ' culture would not give 0.65.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Dim general As New SOIL_GENERAL() With {.VoidRatioFromSVM = "0.65", .satVWCFromSVM = "0.45"}
            Assert.Equal(0.65, general.VoidRatio, 10)
            Assert.Equal(0.45, general.satVWC, 10)
            ' The text form keeps its decimal point.
            Assert.Equal("0.65", general.VoidRatioFromSVM)
        Finally
            ' The thread's culture is restored even if an assertion fails, so later tests run
            ' under the culture they started with.
            Threading.Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub JordanSnowSFCCSlopeIsTheDerivativeOfItsCurve()
        Dim material As New SVHeat.SOIL_SVHEAT() With {.SoilFreezingPoint = 0, .PhaseEndTemperature = -1}
        Dim sfcc As New SVHeat.JordarnFitSnowSFCC With {.ParamA = 100}
        ' At -0.01 ° the curve 1/(1 + (A·T)²) is 0.5, so its slope -2A²T/(1 + (A·T)²)² is 50.
        Assert.Equal(0.5, sfcc.PreviewUVWC(material, -0.01, 0.6, 0.6), 10)
        ' With A 100 and T −0.01, A²T = −100 and 1 + (AT)² = 2, so −2·(−100)/2² = 50.
        Assert.Equal(50.0, sfcc.PreviewM2I(material, -0.01, 0.6, 0.6), 6)
    End Sub

    <Fact>
    Public Sub FractalTranslateTakesEachDropFromTheLastKeptPoint()
        Dim d As New List(Of Double) From {1.0, 0.5, 0.25, 0.125}
        Dim passing As New List(Of Double) From {100.0, 80.0, 50.0, 20.0}
        ' Four points give three segments, the return value.
        Assert.Equal(3, SWCCEstimation.Fractal_Translate(4, d, passing))
        ' The segments are 1-0.5, 0.5-0.25 and 0.25-0.125, with drops of 20, 30 and 30 percent.
        Assert.Equal({0.75, 0.375, 0.1875}, d.GetRange(0, 3))
        Dim weight As Func(Of Double, Double) = Function(x) 2.3561924999999997 * (x / 2.0) ^ 3.0 * 2.65E-06
        ' passing(2) holds the sum over the three segments of each drop divided by the weight at
        ' that segment's midpoint.
        Assert.Equal(20 / weight(0.75) + 30 / weight(0.375) + 30 / weight(0.1875), passing(2), 6)
    End Sub

    <Fact>
    Public Sub ViscosityDataFileWithABlankLineIsReadWhole()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "visc_" & Guid.NewGuid().ToString("N") & ".txt")
        ' A blank line separates the two data rows.
        IO.File.WriteAllLines(file, {"temperature(C) viscosity(Pa*s)", "0 0.0018", "", "20 0.001"})
        Dim props As New SVFluid.Viscosity.FluidViscosityProperties()
        Assert.True(props.ReadData(file, False))
        ' Both rows, 0 and 20 °C, must be read in spite of the blank line.
        Assert.Equal({0.0, 20.0}, props.FluidViscosityData.Select(Function(r) r.KeyValue))
    End Sub

    <Fact>
    Public Sub ChemicalComponentsAreDictionaryKeysByIDWhateverTheirName()
        Dim stored As New SVChem.SOIL_SVCHEM_FEHMCOMP With {.CompID = 3, .CompName = "Na"}
        Dim renamed As New SVChem.SOIL_SVCHEM_FEHMCOMP With {.CompID = 3, .CompName = "Sodium"}
        Dim material As New SVChem.SOIL_SVCHEM_FEHM()
        material.FehmTrxnComp_Dict.Add(stored, 0.5)
        ' The key is matched by CompID 3 although its name differs.
        Assert.Equal(0.5, material.FehmTrxnComp_Dict(renamed))
        ' A dictionary built with ComponentComponentComparer also finds the renamed component.
        Dim complexes As New Dictionary(Of SVChem.SOIL_SVCHEM_FEHMCOMP, Integer)(New SVChem.SOIL_SVCHEM_FEHMCOMP.ComponentComponentComparer()) From {{stored, 1}}
        Assert.True(complexes.ContainsKey(renamed))
        Dim reaction As New SVChem.FehmReaction.SOIL_SVCHEM_FEHM_RXN3()
        reaction.Reactant_Dict.Add(stored, 1)
        reaction.Product_Dict.Add(stored, 2)
        ' Reactant and product dictionaries also match by ID.
        Assert.True(reaction.Reactant_Dict.ContainsKey(renamed) AndAlso reaction.Product_Dict.ContainsKey(renamed))
    End Sub

    <Fact>
    Public Sub ImperialVolumeMassKeepsTheEnteredDryDensityAndShowsSolidsInPercent()
        Dim soil As OneSoil = SoilWithVolumeMass()
        soil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL
        Dim dryDensity As Double = 1500.0 / 16.01849937438965
        soil.SoilSettings_General.DryDensity = dryDensity
        soil.SoilSettings_General.SelectedSaturation = True : soil.SoilSettings_General.SelectedDryDensity = True : soil.SoilSettings_General.SelectedSpecificGravity = True
        VolumeMassCalculator.CalculateVolumeMass(soil)
        ' Case 157 converts the dry density to kg/m3 and back; e = 2.7·1000/1500 - 1 = 0.8, solids 2.7/(0.8 + 2.7).
        Assert.Equal(dryDensity, soil.SoilSettings_General.DryDensity.Value, 9)
        Dim summary As String = VolumeMassCalculator.VMCtoTXT(soil)
        ' 1500/16.0185 ≈ 93.64, shown as 93.6 lb/ft³; solids 2.7/3.5 ≈ 0.7714 shows as 77.14 %.
        Assert.Contains("Dry Density = 93.6 lb/ft³", summary)
        Assert.Contains("Solids Content = 77.14 %", summary)
    End Sub

    <Fact>
    Public Sub HyperbolicShrinkageCurveRunsToTheLargestLabVoidRatio()
        Dim soil As OneSoil = SoilWithVolumeMass()
        soil.HasVolumeMass = True
        soil.Shrinkage = New Shrinkage(soil.SoilGUID, "S")
        With soil.Shrinkage.Shrinkage_Hyperbolic_Fit
            .Ash = 0.5 : .Bsh = 0.2 : .Csh = 3
        End With
        ' Lab points out of order: the wettest point, w 0.6 and e 2.0, lies in the middle.
        soil.SoilData.shreGWC = New List(Of Double) From {0.1, 0.6, 0.3}
        ' The largest void ratio, 2.0, is not the last entry, so the end of the curve depends on
        ' finding it in the list rather than on taking the last point.
        soil.SoilData.shreVoid_Ratio = New List(Of Double) From {0.5, 2.0, 0.9}
        Dim x As New List(Of Double), y As New List(Of Double)
        Assert.True(ShrinkageHelper.Digi_Shrink_Total(soil, Shrinkage.SHRINKAGE_TYPE.HYPERBOLIC, x, y, "", "", ""))
        ' The curve ends at the water content e/Gs = 2.0/2.7 of that point, in percent.
        Assert.Equal(200.0 / 2.7, x.Last(), 9)
    End Sub

    <Fact>
    Public Sub LaboratoryStorageData_IsScaledPerLog10CycleLikeTheFittedCurves()
        Dim soil As New OneSoil(Guid.NewGuid())
        soil.SoilData.VoledUserSuction = New List(Of Double) From {10.0, 100.0}
        soil.SoilData.VoledWater_Content = New List(Of Double) From {0.4, 0.31}
        Dim x As New List(Of Double), y As New List(Of Double)
        ' The two lab points give a slope of (0.4 − 0.31)/(100 − 10) = 0.001 per kPa; ψ·ln 10
        ' turns a slope per kPa into one per log10 cycle, 0.001·55·2.3026 ≈ 0.1266.
        SYMENIAGraphRoutines.Seep_Digi_Storage_Total(ModelOf().svFEModelDataSource, soil, SWCC.SWCC_METHOD.LaboratoryData, 0, x, y, "", 0, 0, 0, 0, True, 100, False)
        ' Slope 0.001 per kPa at the mean suction of 55 kPa, per log10 cycle: 0.001 * 55 * ln 10.
        Assert.Equal(0.001 * 55 * Math.Log(10), y(0), 6)
    End Sub

    <Fact>
    Public Sub NegativeSuctionSectionInLogModeRunsUpToTheMinimumSuction()
        Dim soil As New OneSoil(Guid.NewGuid())
        Dim x As New List(Of Double), y As New List(Of Double)
        Dim nNeg As Integer
        ' From -100 toward -0.1 in 9 log steps, the last negative point is one step short of -0.1.
        SYMENIAGraphRoutines.Digi_m2wNegSuction(SWCC.SWCC_METHOD.LaboratoryData, soil, -100, 0.1, True, True, 100, nNeg, x, y, False)
        ' From 10^2 to 10^-1 is three log cycles, so each of the nine steps is a third of a cycle,
        ' and one step short of −0.1 is −10^−0.667 ≈ −0.215.
        Assert.InRange(x(x.Count - 2), -1.0, -0.1)
        x.Clear()
        y.Clear()
        SYMENIAGraphRoutines.Digi_vwcNegSuction(SWCC.SWCC_METHOD.None, soil, -100, 0.1, True, True, 100, nNeg, x, y, False)
        ' Here the last point itself must be negative, between −1 and −0.1.
        Assert.InRange(x.Last(), -1.0, -0.1)
    End Sub

    <Fact>
    Public Sub CopyConstructorsCopyAdsorptionDiffusionAndTailingsRecords()
        Dim id As Guid = Guid.NewGuid()
        Dim ads As New Adsorption(New Adsorption(id, "A-1") With {.c = 2.5, .Adsorption_Temperature = 15})
        ' Each copy keeps the GUID, the ID and the values of the record it was made from.
        Assert.Equal((id, "A-1", 2.5, 15.0), (ads.SoilGUID, ads.Soil_ID, ads.c, ads.Adsorption_Temperature))
        Dim dif As New Diffusion(New Diffusion(id, "D-1") With {.Cf = 0.3, .Ds = 0.00002})
        Assert.Equal((id, "D-1", 0.3, 0.00002), (dif.SoilGUID, dif.Soil_ID, dif.Cf, dif.Ds))
        Dim tail As New Bitumen(New Bitumen(id, "B-1") With {.isBitumenContent = True, .BitumenContent = 0.05})
        Assert.Equal((id, "B-1", True, 0.05), (tail.SoilGUID, tail.SoilID, tail.isBitumenContent, tail.BitumenContent))
    End Sub

    <Fact>
    Public Sub GszMaterial_TakesTheKSatEstimatedForItsOwnKFunction()
        Dim xml As New Xml.XmlDocument
        ' Only the second K function carries an estimated KSat; the clay uses the first.
        xml.LoadXml("<GSIData><Functions><Material><Hydraulic><KFns>" &
            "<KFn><ID>3</ID><Name>Clay K</Name></KFn>" &
            "<KFn><ID>4</ID><Name>Sand K</Name><Estimate>(EstMethod=PeltatraXing,HydKSat=0.002)</Estimate></KFn>" &
            "</KFns></Hydraulic></Material></Functions>" &
            "<Materials><Material><ID>1</ID><Name>Clay</Name><Hydraulic KFnNum=""3""/></Material></Materials></GSIData>")
        ' The document holds a single material, so Single returns its soil and fails if there were
        ' more or none.
        Dim gsi = New SVSGSIModels.Materials.GSISoilExtractor(xml).ExtractToGSISoils(New List(Of String)).Single()
        ' KFnNum 3 selects Clay K, which has no Estimate, so its KSat is 0 although the other
        ' function carries 0.002.
        Assert.Equal(("Clay K", 0.0), (gsi.HydKFn.Name, gsi.HdyKSat))
    End Sub
End Class
