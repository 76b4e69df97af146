Imports System.Math
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.Materials.SVFlux

Namespace SVSFEModels
    ''' <summary>
    ''' Shared helper functions of the model library: SWCC equations and their parameter
    ''' derivatives, fit statistics (R², residuals), water content conversions, material checks
    ''' and the material database calls. Written from the calls made to it; the equations follow
    ''' the fitting code beside them (ThermalHelper.genu_1, GrainsizeDistribution.genu_g).
    ''' </summary>
    Public Module GeneralCode

        Private Const E_CONST As Double = 2.71828182846
        ''' <summary>Step used by the numerical parameter derivatives.</summary>
        Private Const DERIV_STEP As Double = 0.000001

#Region "SWCC parameters of a soil"

        ''' <summary>
        ''' Saturated volumetric water content of the soil (SOIL_GENERAL.satVWC). False when it is
        ''' missing or not positive.
        ''' </summary>
        Public Function Get_Theta_S(ByVal aSoil As OneSoil, ByVal blnShowMsg As Boolean, ByRef thetaS As Double) As Boolean
            thetaS = 0
            If aSoil Is Nothing OrElse aSoil.SoilSettings_General Is Nothing Then Return False
            Dim value As Double = aSoil.SoilSettings_General.satVWC
            If Not Validator.IsValidDouble(value) OrElse value <= 0 Then
                If blnShowMsg Then
                    MessageBox.Show(GlobalSettings.Language.Translate("Saturated vwc must be present in Material Properties dialog!", Nothing, Nothing, Nothing, Nothing, Nothing), aSoil.SoilName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return False
            End If
            thetaS = value
            Return True
        End Function

        ''' <summary>
        ''' Residual volumetric water content stored with the SWCC of the given method. A method
        ''' without a stored residual gives 0. False when the method's settings are missing.
        ''' </summary>
        Public Function Get_ResidualVWC(ByVal theswccMethod As SWCC.SWCC_METHOD, ByVal aSoil As OneSoil, ByVal blnStage As Boolean, ByVal intStage As Integer, ByVal blnShowMsg As Boolean, ByRef residualVWC As Double) As Boolean
            residualVWC = 0
            If aSoil Is Nothing Then Return False
            Dim value As Double = Double.NaN
            Select Case theswccMethod
                Case SWCC.SWCC_METHOD.PeltatraAndXing
                    If aSoil.SeepSoilFX Is Nothing Then Return False
                    value = aSoil.SeepSoilFX.Residual_VWC
                Case SWCC.SWCC_METHOD.vanGenuchten
                    If aSoil.SeepSoilVG Is Nothing Then Return False
                    value = aSoil.SeepSoilVG.Residual_VWC
                Case SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                    If aSoil.SeepSoilVGM Is Nothing Then Return False
                    value = aSoil.SeepSoilVGM.Residual_VWC
                Case SWCC.SWCC_METHOD.Gardner
                    If aSoil.SeepSoilG Is Nothing Then Return False
                    value = aSoil.SeepSoilG.Residual_VWC
                Case SWCC.SWCC_METHOD.BrooksAndCorey
                    If aSoil.SeepSoilBC Is Nothing Then Return False
                    value = aSoil.SeepSoilBC.Residual_VWC
                Case SWCC.SWCC_METHOD.Burdine
                    If aSoil.SeepSoilB Is Nothing Then Return False
                    value = aSoil.SeepSoilB.Residual_VWC
                Case SWCC.SWCC_METHOD.GitiranaAndPeltatra
                    If aSoil.SeepSoilGF Is Nothing Then Return False
                    value = aSoil.SeepSoilGF.Residual_VWC
                Case SWCC.SWCC_METHOD.PeltatraBimodal
                    If aSoil.SeepSoilFB Is Nothing Then Return False
                    value = aSoil.SeepSoilFB.Residual_VWC
                Case SWCC.SWCC_METHOD.Linear
                    If aSoil.SeepSoilL Is Nothing Then Return False
                    value = aSoil.SeepSoilL.Residual_VWC
                Case SWCC.SWCC_METHOD.vanGenuchten_FEHM
                    If aSoil.SeepSoilVGFEHM Is Nothing Then Return False
                    value = aSoil.SeepSoilVGFEHM.Res_Liq_Sat * aSoil.SoilSettings_General.satVWC
                Case SWCC.SWCC_METHOD.Corey_FEHM
                    If aSoil.SeepSoilCoreyFEHM Is Nothing Then Return False
                    value = aSoil.SeepSoilCoreyFEHM.Res_Liq_Sat * aSoil.SoilSettings_General.satVWC
                Case Else
                    value = 0
            End Select
            If Validator.IsValidDouble(value) Then residualVWC = value
            Return True
        End Function

        ''' <summary>
        ''' Fitted SWCC parameters of the given method in the order the equations take them:
        ''' Peltatra and Xing a, n, m, hr, then 0 up to p12, the suction where the correction
        ''' factor reaches 0 (the graph's maximum suction, genu_shear's hmax); van Genuchten a, n, m
        ''' (FEHM van Genuchten alpha, n, 1 − 1/n, as Get_VG_FEHM);
        ''' van Genuchten-Mualem a, n; Gardner a, n; Brooks and Corey AEV, lambda; Burdine a, n;
        ''' Gitirana and Peltatra psi_b, a, psi_res, S_res; two-point AEV, AEV saturation, residual
        ''' saturation, residual suction; bimodal a1, n1, m1, a2, n2, m2 (jfb, kfb, lfb), the
        ''' weight W (FBS) and hr, as SWCC_Bi and Curve_Slope_BI take them. False when a needed
        ''' parameter is missing.
        ''' </summary>
        Public Function Find_Param(ByVal theswccMethod As SWCC.SWCC_METHOD, ByVal aSoil As OneSoil, ByVal intStage As Integer, ByVal blnShowMsg As Boolean,
                                   ByRef p1 As Double, Optional ByRef p2 As Double = 0, Optional ByRef p3 As Double = 0, Optional ByRef p4 As Double = 0,
                                   Optional ByRef p5 As Double = 0, Optional ByRef p6 As Double = 0, Optional ByRef p7 As Double = 0, Optional ByRef p8 As Double = 0,
                                   Optional ByRef p9 As Double = 0, Optional ByRef p10 As Double = 0, Optional ByRef p11 As Double = 0, Optional ByRef p12 As Double = 0,
                                   Optional ByRef p13 As Double = 0) As Boolean
            If aSoil Is Nothing Then Return False
            Dim values As Double() = Nothing
            Select Case theswccMethod
                Case SWCC.SWCC_METHOD.PeltatraAndXing
                    If aSoil.SeepSoilFX IsNot Nothing Then
                        Dim minSuction, maxSuction As Double
                        Get_FitEstimationLimits(theswccMethod, aSoil.SoilUnit, aSoil, minSuction, maxSuction)
                        values = {aSoil.SeepSoilFX.af, aSoil.SeepSoilFX.nf, aSoil.SeepSoilFX.mf, aSoil.SeepSoilFX.hr, 0, 0, 0, 0, 0, 0, 0, maxSuction}
                    End If
                Case SWCC.SWCC_METHOD.vanGenuchten
                    If aSoil.SeepSoilVG IsNot Nothing Then values = {aSoil.SeepSoilVG.avg, aSoil.SeepSoilVG.nvg, aSoil.SeepSoilVG.mvg}
                Case SWCC.SWCC_METHOD.vanGenuchten_FEHM
                    If aSoil.SeepSoilVGFEHM IsNot Nothing Then values = {aSoil.SeepSoilVGFEHM.avg, aSoil.SeepSoilVGFEHM.nvg, 1 - 1 / aSoil.SeepSoilVGFEHM.nvg}
                Case SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                    If aSoil.SeepSoilVGM IsNot Nothing Then values = {aSoil.SeepSoilVGM.am, aSoil.SeepSoilVGM.nm}
                Case SWCC.SWCC_METHOD.Gardner
                    If aSoil.SeepSoilG IsNot Nothing Then values = {aSoil.SeepSoilG.ag, aSoil.SeepSoilG.ng}
                Case SWCC.SWCC_METHOD.BrooksAndCorey
                    If aSoil.SeepSoilBC IsNot Nothing Then values = {aSoil.SeepSoilBC.ac, aSoil.SeepSoilBC.nc}
                Case SWCC.SWCC_METHOD.Burdine
                    If aSoil.SeepSoilB IsNot Nothing Then values = {aSoil.SeepSoilB.ab, aSoil.SeepSoilB.nb}
                Case SWCC.SWCC_METHOD.GitiranaAndPeltatra
                    If aSoil.SeepSoilGF IsNot Nothing Then values = {aSoil.SeepSoilGF.Yb, aSoil.SeepSoilGF.agg, aSoil.SeepSoilGF.Yres, aSoil.SeepSoilGF.Sres}
                Case SWCC.SWCC_METHOD.Peltatra2PointMethod
                    If aSoil.SeepSoilF2PM IsNot Nothing Then values = {aSoil.SeepSoilF2PM.AEV, aSoil.SeepSoilF2PM.AEVSaturation, aSoil.SeepSoilF2PM.ResidualSat, aSoil.SeepSoilF2PM.ResidualSuction}
                Case SWCC.SWCC_METHOD.Linear
                    ' The curve runs through the laboratory points: no fit parameters.
                    If aSoil.SeepSoilL IsNot Nothing Then values = New Double() {}
                Case SWCC.SWCC_METHOD.PeltatraBimodal
                    If aSoil.SeepSoilFB IsNot Nothing Then
                        Dim hr As Double = If(aSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL, ThermalHelper.THERM_HR_IMPERIAL, ThermalHelper.THERM_HR)
                        values = {aSoil.SeepSoilFB.afb, aSoil.SeepSoilFB.nfb, aSoil.SeepSoilFB.mfb, aSoil.SeepSoilFB.jfb, aSoil.SeepSoilFB.kfb, aSoil.SeepSoilFB.lfb, aSoil.SeepSoilFB.FBS, hr}
                    End If
            End Select
            If values Is Nothing Then
                If blnShowMsg Then
                    MessageBox.Show(GlobalSettings.Language.Translate("WrongCurveIndex", Nothing, Nothing, Nothing, Nothing, Nothing), "Find_Param", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return False
            End If
            For Each v As Double In values
                If Not Validator.IsValidDouble(v) Then
                    If blnShowMsg Then
                        MessageBox.Show(GlobalSettings.Language.Translate("SWCC fit parameters are missing for {param1}", aSoil.SoilName, Nothing, Nothing, Nothing, Nothing), "Find_Param", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    Return False
                End If
            Next
            Dim all As Double() = New Double(12) {}
            Array.Copy(values, all, values.Length)
            p1 = all(0) : p2 = all(1) : p3 = all(2) : p4 = all(3) : p5 = all(4) : p6 = all(5) : p7 = all(6)
            p8 = all(7) : p9 = all(8) : p10 = all(9) : p11 = all(10) : p12 = all(11) : p13 = all(12)
            Return True
        End Function

        ''' <summary>
        ''' Suction cut-off stored with the soil's SWCC (the method given, or the soil's own method
        ''' when None is given). Double.MinValue when there is none.
        ''' </summary>
        Public Function Get_SuctionCutoff(ByVal theswccMethod As SWCC.SWCC_METHOD, ByVal aSoil As OneSoil) As Double
            If aSoil Is Nothing Then Return Double.MinValue
            Dim method As SWCC.SWCC_METHOD = theswccMethod
            If method = SWCC.SWCC_METHOD.None AndAlso aSoil.SoilSettings_SVFlux IsNot Nothing Then method = aSoil.SoilSettings_SVFlux.swccMethod
            Select Case method
                Case SWCC.SWCC_METHOD.PeltatraAndXing : If aSoil.SeepSoilFX IsNot Nothing Then Return aSoil.SeepSoilFX.Suction_Cutoff
                Case SWCC.SWCC_METHOD.vanGenuchten : If aSoil.SeepSoilVG IsNot Nothing Then Return aSoil.SeepSoilVG.Suction_Cutoff
                Case SWCC.SWCC_METHOD.vanGenuchtenAndMualem : If aSoil.SeepSoilVGM IsNot Nothing Then Return aSoil.SeepSoilVGM.Suction_Cutoff
                Case SWCC.SWCC_METHOD.Gardner : If aSoil.SeepSoilG IsNot Nothing Then Return aSoil.SeepSoilG.Suction_Cutoff
                Case SWCC.SWCC_METHOD.BrooksAndCorey : If aSoil.SeepSoilBC IsNot Nothing Then Return aSoil.SeepSoilBC.Suction_Cutoff
                Case SWCC.SWCC_METHOD.Burdine : If aSoil.SeepSoilB IsNot Nothing Then Return aSoil.SeepSoilB.Suction_Cutoff
                Case SWCC.SWCC_METHOD.GitiranaAndPeltatra : If aSoil.SeepSoilGF IsNot Nothing Then Return aSoil.SeepSoilGF.Suction_Cutoff
                Case SWCC.SWCC_METHOD.PeltatraBimodal : If aSoil.SeepSoilFB IsNot Nothing Then Return aSoil.SeepSoilFB.Suction_Cutoff
                Case SWCC.SWCC_METHOD.Linear : If aSoil.SeepSoilL IsNot Nothing Then Return aSoil.SeepSoilL.Suction_Cutoff
                Case SWCC.SWCC_METHOD.Peltatra2PointMethod : If aSoil.SeepSoilF2PM IsNot Nothing Then Return aSoil.SeepSoilF2PM.SatSuction
            End Select
            Return Double.MinValue
        End Function

        ''' <summary>
        ''' Suction range used to digitize fitted and estimated curves: the graph's minimum and
        ''' maximum suction, its negative minimum and its log flag (SYMENIAGraphRoutines
        ''' GRAPH_PROPERTIES), converted to imperial stress units for imperial soils.
        ''' </summary>
        Public Sub Get_FitEstimationLimits(ByVal theswccMethod As SWCC.SWCC_METHOD, ByVal unitType As GeneralDEF.UNIT_TYPE, ByVal aSoil As OneSoil,
                                           ByRef minSuction As Double, ByRef maxSuction As Double,
                                           Optional ByRef negMinSuction As Double = 0, Optional ByRef isLog As Boolean = True)
            minSuction = SYMENIAGraphRoutines.GRAPH_PROPERTIES.Suction_Min
            maxSuction = SYMENIAGraphRoutines.GRAPH_PROPERTIES.Suction_Max
            negMinSuction = SYMENIAGraphRoutines.GRAPH_PROPERTIES.Suction_negMin
            isLog = SYMENIAGraphRoutines.GRAPH_PROPERTIES.Suction_Log
            If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                minSuction = GeneralDEF.UNITS.ConvertUnits("stress", False, minSuction)
                maxSuction = GeneralDEF.UNITS.ConvertUnits("stress", False, maxSuction)
                negMinSuction = GeneralDEF.UNITS.ConvertUnits("stress", False, negMinSuction)
            End If
        End Sub

        ''' <summary>
        ''' FEHM constant SWCC (SEEP_SOIL_CONSTANT_FEHM): saturated VWC of the soil, liquid and vapour
        ''' relative permeabilities and the suction at zero saturation (Cap_Pres_Zero_Sat, MPa; in
        ''' kPa when blnkPa, as SWCCHelper reads the Corey model). False when one is missing.
        ''' </summary>
        Public Function Get_ConstantFEHM(ByVal aSoil As OneSoil, ByVal blnShowMsg As Boolean, ByVal intStage As Integer, ByVal blnkPa As Boolean,
                                         ByRef Sat_VWC As Double, ByRef Res_Liq_Sat As Double, ByRef vgSucPpa As Double, ByRef Res_Vap_Sat As Double) As Boolean
            If aSoil Is Nothing OrElse aSoil.SeepSoilConstantFEHM Is Nothing OrElse Not Get_Theta_S(aSoil, blnShowMsg, Sat_VWC) Then Return False
            Dim p = aSoil.SeepSoilConstantFEHM
            Res_Liq_Sat = p.Liq_Rel_Perm : Res_Vap_Sat = p.Vapor_Rel_Perm : vgSucPpa = If(blnkPa, 1000, 1) * p.Cap_Pres_Zero_Sat
            Return Validator.IsValidDouble(Res_Liq_Sat) AndAlso Validator.IsValidDouble(Res_Vap_Sat) AndAlso Validator.IsValidDouble(vgSucPpa)
        End Function

        ''' <summary>FEHM linear SWCC (SEEP_SOIL_LIN_FEHM), with the same outputs as Get_ConstantFEHM.</summary>
        Public Function Get_LinearFEHM(ByVal aSoil As OneSoil, ByVal blnShowMsg As Boolean, ByVal intStage As Integer, ByVal blnkPa As Boolean,
                                       ByRef Sat_VWC As Double, ByRef Res_Liq_Sat As Double, ByRef vgSucPpa As Double, ByRef Res_Vap_Sat As Double) As Boolean
            If aSoil Is Nothing OrElse aSoil.SeepSoilLinFEHM Is Nothing OrElse Not Get_Theta_S(aSoil, blnShowMsg, Sat_VWC) Then Return False
            Dim p = aSoil.SeepSoilLinFEHM
            Res_Liq_Sat = p.Res_Liq_Sat : Res_Vap_Sat = p.Res_Vapor_Sat : vgSucPpa = If(blnkPa, 1000, 1) * p.Cap_Pres_Zero_Sat
            Return Validator.IsValidDouble(Res_Liq_Sat) AndAlso Validator.IsValidDouble(Res_Vap_Sat) AndAlso Validator.IsValidDouble(vgSucPpa)
        End Function

        ''' <summary>FEHM van Genuchten SWCC (SEEP_SOIL_VG_FEHM): alpha, n, m = 1 − 1/n and the residual liquid saturation.</summary>
        Public Function Get_VG_FEHM(ByVal aSoil As OneSoil, ByVal blnShowMsg As Boolean, ByVal intStage As Integer, ByVal blnkPa As Boolean,
                                    ByRef alphaM As Double, ByRef n As Double, ByRef m As Double, ByRef Res_Liq_Sat As Double) As Boolean
            If aSoil Is Nothing OrElse aSoil.SeepSoilVGFEHM Is Nothing Then Return False
            Dim p = aSoil.SeepSoilVGFEHM
            alphaM = p.avg : n = p.nvg : Res_Liq_Sat = p.Res_Liq_Sat
            If Not (Validator.IsValidDouble(alphaM) AndAlso Validator.IsValidDouble(n) AndAlso Validator.IsValidDouble(Res_Liq_Sat)) OrElse n <= 1 Then Return False
            m = 1 - 1 / n
            Return True
        End Function

#End Region

#Region "SWCC equations"

        ''' <summary>
        ''' Peltatra and Xing reduced water content with the correction factor going to 0 at hmax:
        ''' 1/ln(e + (ms/a)^n)^m × (1 - ln(1 + ms/hr)/ln(1 + hmax/hr)).
        ''' </summary>
        Public Function genu_1(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, ByVal hmax As Double) As Double
            Dim X As Double = 0
            Dim Y As Double = 0
            If a > 0 Then X = (1.0 / Log(E_CONST + (ms / a) ^ N)) ^ m
            If hr > 0 Then Y = 1 - Log(1 + ms / hr) / Log(1 + hmax / hr)
            Return X * Y
        End Function

        ''' <summary>van Genuchten: θr + (θs − θr)/(1 + (a·ψ)^n)^m.</summary>
        Public Function genu_2_vwc(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal thetaR As Double, ByVal thetaS As Double) As Double
            Return thetaR + (thetaS - thetaR) / (1 + (a * Abs(ms)) ^ N) ^ m
        End Function

        ''' <summary>van Genuchten with Mualem's m = 1 − 1/n.</summary>
        Public Function genu_3_vwc(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal thetaR As Double, ByVal thetaS As Double) As Double
            Return genu_2_vwc(ms, a, N, 1 - 1 / N, thetaR, thetaS)
        End Function

        ''' <summary>van Genuchten with Burdine's m = 1 − 2/n.</summary>
        Public Function genu_4_vwc(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal thetaR As Double, ByVal thetaS As Double) As Double
            Return genu_2_vwc(ms, a, N, 1 - 2 / N, thetaR, thetaS)
        End Function

        ''' <summary>Gardner: θr + (θs − θr)/(1 + a·ψ^n).</summary>
        Public Function genu_5_vwc(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal thetaR As Double, ByVal thetaS As Double) As Double
            Return thetaR + (thetaS - thetaR) / (1 + a * Abs(ms) ^ N)
        End Function

        ''' <summary>Brooks and Corey: θs up to the air entry value hb, then θr + (θs − θr)(hb/ψ)^λ.</summary>
        Public Function genu_12_vwc(ByVal ms As Double, ByVal hb As Double, ByVal lambda As Double, ByVal thetaR As Double, ByVal thetaS As Double) As Double
            If ms <= hb Then Return thetaS
            Return thetaR + (thetaS - thetaR) * (hb / ms) ^ lambda
        End Function

        ''' <summary>Peltatra and Xing volumetric water content: θs × genu_1.</summary>
        Public Function genu_1_vwc(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, ByVal hmax As Double, ByVal thetaS As Double) As Double
            Return thetaS * genu_1(ms, a, N, m, hr, hmax)
        End Function

        ''' <summary>
        ''' Gitirana and Peltatra unimodal equation: degree of saturation from the two hyperbolas
        ''' through the air entry point (psi_b, 1) and the residual point (psi_res, S_res), joined
        ''' with the curvature parameter a; times θs.
        ''' </summary>
        Public Function genu_15_vwc(ByVal ms As Double, ByVal psiB As Double, ByVal a As Double, ByVal psiRes As Double, ByVal sRes As Double, ByVal thetaS As Double) As Double
            If ms <= 0 OrElse psiB <= 0 OrElse psiRes <= psiB Then Return thetaS
            Dim x As Double = Log(ms)
            Dim xb As Double = Log(psiB)
            Dim xr As Double = Log(psiRes)
            Dim xmax As Double = Log(1000000.0)
            Dim theta1 As Double = Atan((1 - sRes) / (xr - xb))
            Dim theta2 As Double = Atan(sRes / (xmax - xr))
            ' D: desaturation line through (psi_b, 1) and (psi_res, S_res); R: residual line to 0 at 10^6.
            Dim D As Double = 1 - Tan(theta1) * (x - xb)
            Dim R As Double = sRes - Tan(theta2) * (x - xr)
            ' Hyperbolas joining 1 with D, and D with R, with curvature a.
            Dim s1 As Double = 0.5 * (1 + D) - 0.5 * Sqrt((1 - D) ^ 2 + a * a)
            Dim s2 As Double = 0.5 * (D + R) + 0.5 * Sqrt((D - R) ^ 2 + a * a)
            Dim s As Double = (s1 - s2) / (1 + (ms / Sqrt(psiB * psiRes)) ^ 4) + s2
            If s > 1 Then s = 1
            If s < 0 Then s = 0
            Return thetaS * s
        End Function

        ''' <summary>
        ''' Volumetric water content by SWCC method; the parameters are those Find_Param gives,
        ''' followed by θr (or hr and hmax for Peltatra and Xing, and for the bimodal curve's first
        ''' sub-curve, which its callers use to normalize SWCC_Bi).
        ''' </summary>
        Public Function genu_vwc(ByVal ms As Double, ByVal p1 As Double, ByVal p2 As Double, ByVal p3 As Double, ByVal p4 As Double, ByVal p5 As Double, ByVal theswccMethod As SWCC.SWCC_METHOD, ByVal thetaS As Double) As Double
            Select Case theswccMethod
                Case SWCC.SWCC_METHOD.PeltatraAndXing, SWCC.SWCC_METHOD.PeltatraBimodal
                    Return genu_1_vwc(ms, p1, p2, p3, p4, p5, thetaS)
                Case SWCC.SWCC_METHOD.vanGenuchten
                    Return genu_2_vwc(ms, p1, p2, p3, p4, thetaS)
                Case SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                    Return genu_3_vwc(ms, p1, p2, p3, thetaS)
                Case SWCC.SWCC_METHOD.Burdine
                    Return genu_4_vwc(ms, p1, p2, p3, thetaS)
                Case SWCC.SWCC_METHOD.Gardner
                    Return genu_5_vwc(ms, p1, p2, p3, thetaS)
                Case SWCC.SWCC_METHOD.BrooksAndCorey
                    Return genu_12_vwc(ms, p1, p2, p3, thetaS)
                Case SWCC.SWCC_METHOD.GitiranaAndPeltatra
                    Return genu_15_vwc(ms, p1, p2, p3, p4, thetaS)
                Case Else
                    Return 0
            End Select
        End Function

        ''' <summary>
        ''' Bimodal Peltatra water content: θs × (W·F(a1,n1,m1) + (1 − W)·F(a2,n2,m2)) × C(hr),
        ''' C reaching 0 at 10^6 kPa in the given units.
        ''' </summary>
        Public Function SWCC_Bi(ByVal ms As Double, ByVal thetaS As Double, ByVal W As Double, ByVal a1 As Double, ByVal n1 As Double, ByVal m1 As Double,
                                ByVal a2 As Double, ByVal n2 As Double, ByVal m2 As Double, ByVal hr As Double, Optional ByVal unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC) As Double
            Dim hmax As Double = If(unitType = GeneralDEF.UNIT_TYPE.IMPERIAL, GeneralDEF.UNITS.ConvertUnits("stress", False, 1000000.0), 1000000.0)
            Dim f1 As Double = genu_1(ms, a1, n1, m1, hr, hmax)
            Dim f2 As Double = genu_1(ms, a2, n2, m2, hr, hmax)
            Return thetaS * (W * f1 + (1 - W) * f2)
        End Function

        ''' <summary>
        ''' Reduced (normalized) water content used by the SWCC curve fits, by method. p4 is hr and
        ''' p5 the suction at zero water content for Peltatra and Xing; for the other methods p4 is
        ''' the reduced residual water content. Gitirana and Peltatra takes the parameters in
        ''' Find_Param's order. With the soil given, the bimodal curve is the soil's own (SWCC_Bi)
        ''' and the linear curve the one through its laboratory points (Digi_SWCC_Linear); without
        ''' it, the bimodal fit's sub-curve a, n, m, hr, hmax.
        ''' </summary>
        Public Function genu(ByVal ms As Double, ByVal p1 As Double, ByVal p2 As Double, ByVal p3 As Double, ByVal p4 As Double, ByVal p5 As Double, ByVal theswccMethod As SWCC.SWCC_METHOD,
                             Optional ByVal aSoil As OneSoil = Nothing) As Double
            Select Case theswccMethod
                Case SWCC.SWCC_METHOD.PeltatraAndXing, SWCC.SWCC_METHOD.PEF
                    Return genu_1(ms, p1, p2, p3, p4, p5)
                Case SWCC.SWCC_METHOD.vanGenuchten
                    Return genu_2_vwc(ms, p1, p2, p3, p4, 1)
                Case SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                    Return genu_3_vwc(ms, p1, p2, p4, 1)
                Case SWCC.SWCC_METHOD.Burdine
                    Return genu_4_vwc(ms, p1, p2, p4, 1)
                Case SWCC.SWCC_METHOD.Gardner
                    Return genu_5_vwc(ms, p1, p2, p4, 1)
                Case SWCC.SWCC_METHOD.BrooksAndCorey
                    Return genu_12(ms, p1, p2, p3)
                Case SWCC.SWCC_METHOD.GitiranaAndPeltatra
                    Return genu_15(ms, p1, p3, p4, p2)
                Case SWCC.SWCC_METHOD.PeltatraBimodal
                    Dim a1, n1, m1, a2, n2, m2, W, hr As Double
                    If aSoil IsNot Nothing AndAlso Find_Param(theswccMethod, aSoil, -1, False, a1, n1, m1, a2, n2, m2, W, hr) Then Return SWCC_Bi(ms, 1, W, a1, n1, m1, a2, n2, m2, hr, aSoil.SoilUnit)
                    Return genu_1(ms, p1, p2, p3, p4, p5)
                Case SWCC.SWCC_METHOD.Linear
                    If aSoil IsNot Nothing AndAlso aSoil.SoilData IsNot Nothing AndAlso aSoil.SoilData.VoledUserSuction IsNot Nothing AndAlso aSoil.SoilData.VoledWater_Content IsNot Nothing AndAlso aSoil.SoilSettings_General.satVWC > 0 Then
                        Dim x As List(Of Double) = Nothing, y As List(Of Double) = Nothing
                        Dim n As Integer = SYMENIAGraphRoutines.Digi_SWCC_Linear(aSoil, aSoil.SoilData.VoledUserSuction, aSoil.SoilData.VoledWater_Content, x, y)
                        Return InterpolateOnCurve(n, x, y, ms, True) / aSoil.SoilSettings_General.satVWC
                    End If
            End Select
            MessageBox.Show(GlobalSettings.Language.Translate("WrongCurveIndex", Nothing, Nothing, Nothing, Nothing, Nothing), "genu", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return 0
        End Function

        ''' <summary>Negative derivative of genu with respect to p1 (the fit moves against it).</summary>
        Public Function pa(ByVal ms As Double, ByVal p1 As Double, ByVal p2 As Double, ByVal p3 As Double, ByVal p4 As Double, ByVal p5 As Double, ByVal theswccMethod As SWCC.SWCC_METHOD) As Double
            Return -Deriv(Function(v) genu(ms, v, p2, p3, p4, p5, theswccMethod), p1)
        End Function

        ''' <summary>Negative derivative of genu with respect to p2.</summary>
        Public Function pn(ByVal ms As Double, ByVal p1 As Double, ByVal p2 As Double, ByVal p3 As Double, ByVal p4 As Double, ByVal p5 As Double, ByVal theswccMethod As SWCC.SWCC_METHOD) As Double
            Return -Deriv(Function(v) genu(ms, p1, v, p3, p4, p5, theswccMethod), p2)
        End Function

        ''' <summary>Negative derivative of genu with respect to p3.</summary>
        Public Function pm(ByVal ms As Double, ByVal p1 As Double, ByVal p2 As Double, ByVal p3 As Double, ByVal p4 As Double, ByVal p5 As Double, ByVal theswccMethod As SWCC.SWCC_METHOD) As Double
            Return -Deriv(Function(v) genu(ms, p1, p2, v, p4, p5, theswccMethod), p3)
        End Function

        ''' <summary>Central difference of f at x with a step relative to x.</summary>
        Private Function Deriv(ByVal f As Func(Of Double, Double), ByVal x As Double) As Double
            Dim h As Double = DERIV_STEP * Max(Abs(x), 0.000001)
            Return (f(x + h) - f(x - h)) / (2 * h)
        End Function

        ''' <summary>
        ''' Reduced Brooks and Corey curve fitted by Curve_Fit_12: 1 up to the air entry value a,
        ''' then m + (1 − m)(a/ψ)^N, m being the reduced residual water content.
        ''' </summary>
        Public Function genu_12(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double) As Double
            If ms <= a Then Return 1.0
            Return m + (1 - m) * (a / ms) ^ N
        End Function

        Public Function pa_12(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double) As Double
            If ms <= a Then Return 0
            Return -(1 - m) * N * (a / ms) ^ (N - 1) / ms
        End Function

        Public Function pn_12(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double) As Double
            If ms <= a Then Return 0
            Return -(1 - m) * (a / ms) ^ N * Log(a / ms)
        End Function

        Public Function pm_12(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double) As Double
            If ms <= a Then Return 0
            Return -(1 - (a / ms) ^ N)
        End Function

        ''' <summary>Normalized compression curve e/eo: the Peltatra form in stress (ThermalHelper.genu_1).</summary>
        Public Function genu_c(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, Optional ByVal unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC) As Double
            Return ThermalHelper.genu_1(ms, a, N, m, hr, unitType)
        End Function

        Public Function pa_c(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, Optional ByVal unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC) As Double
            Return ThermalHelper.pa_1(ms, a, N, m, hr, unitType)
        End Function

        Public Function pn_c(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, Optional ByVal unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC) As Double
            Return ThermalHelper.pn_1(ms, a, N, m, hr, unitType)
        End Function

        Public Function pm_c(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, Optional ByVal unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC) As Double
            Return ThermalHelper.pm_1(ms, a, N, m, hr, unitType)
        End Function

        ''' <summary>Normalized diffusion curve: the Peltatra form in suction (ThermalHelper.genu_1).</summary>
        Public Function genu_d(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double) As Double
            Return ThermalHelper.genu_1(ms, a, N, m, hr)
        End Function

        Public Function pa_d(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double) As Double
            Return ThermalHelper.pa_1(ms, a, N, m, hr)
        End Function

        Public Function pn_d(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double) As Double
            Return ThermalHelper.pn_1(ms, a, N, m, hr)
        End Function

        Public Function pm_d(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double) As Double
            Return ThermalHelper.pm_1(ms, a, N, m, hr)
        End Function

        ''' <summary>Grain-size distribution fit (GrainsizeDistribution.genu_g).</summary>
        Public Function genu_g(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, ByVal sGs As Double) As Double
            Return GrainsizeDistribution.genu_g(ms, a, N, m, hr, sGs)
        End Function

        ''' <summary>Bimodal grain-size distribution fit (GrainsizeDistribution.genu_bi).</summary>
        Public Function genu_bi(ByVal ms As Double, ByVal W As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal j As Double, ByVal K As Double, ByVal l As Double, ByVal hr As Double, ByVal sGs As Double) As Double
            Return GrainsizeDistribution.genu_bi(ms, W, a, N, m, j, K, l, hr, sGs)
        End Function

        ''' <summary>
        ''' Two-slope compression: eo up to the start stress PS, the recompression slope Cs up to
        ''' the preconsolidation stress PP, the compression slope Cc beyond it (log10 of stress).
        ''' </summary>
        Public Function genu_Two(ByVal stress As Double, ByVal eo As Double, ByVal Cc As Double, ByVal Cs As Double, ByVal PP As Double, ByVal PS As Double) As Double
            If stress <= PS Then Return eo
            If stress <= PP Then Return eo - Cs * Log10(stress / PS)
            Return eo - Cs * Log10(PP / PS) - Cc * Log10(stress / PP)
        End Function

        ''' <summary>
        ''' Shrinkage curve (Peltatra 2002): void ratio at gravimetric water content w,
        ''' e = a·(w^c/b^c + 1)^(1/c) with b = a/(Gs/S).
        ''' </summary>
        Public Function genu_sh(ByVal w As Double, ByVal a As Double, ByVal c As Double, ByVal S As Double, ByVal Gs As Double) As Double
            Dim b As Double = a / (Gs / S)
            Return a * ((w ^ c) / (b ^ c) + 1) ^ (1 / c)
        End Function

        ''' <summary>Weibull compression curve e = A − B·exp(−E·σ^F).</summary>
        Public Function genu_weibull(ByVal stress As Double, ByVal A As Double, ByVal B As Double, ByVal E As Double, ByVal F As Double) As Double
            Return A - B * Exp(-E * stress ^ F)
        End Function

        Public Function pa_wb(ByVal stress As Double, ByVal A As Double, ByVal B As Double, ByVal E As Double, ByVal F As Double) As Double
            Return 1.0
        End Function

        Public Function pb_wb(ByVal stress As Double, ByVal A As Double, ByVal B As Double, ByVal E As Double, ByVal F As Double) As Double
            Return -Exp(-E * stress ^ F)
        End Function

        Public Function pe_wb(ByVal stress As Double, ByVal A As Double, ByVal B As Double, ByVal E As Double, ByVal F As Double) As Double
            Return B * stress ^ F * Exp(-E * stress ^ F)
        End Function

        Public Function pf_wb(ByVal stress As Double, ByVal A As Double, ByVal B As Double, ByVal E As Double, ByVal F As Double) As Double
            If stress <= 0 Then Return 0
            Return B * E * stress ^ F * Log(stress) * Exp(-E * stress ^ F)
        End Function

        ''' <summary>Extended power function e = a·(σ + z)^b.</summary>
        Public Function genu_extended_power(ByVal stress As Double, ByVal z As Double, ByVal a As Double, ByVal b As Double) As Double
            Return a * (stress + z) ^ b
        End Function

        Public Function pa_epf(ByVal stress As Double, ByVal z As Double, ByVal a As Double, ByVal b As Double) As Double
            Return (stress + z) ^ b
        End Function

        Public Function pb_epf(ByVal stress As Double, ByVal z As Double, ByVal a As Double, ByVal b As Double) As Double
            Return a * (stress + z) ^ b * Log(stress + z)
        End Function

#End Region

#Region "SWCC slopes (water storage)"

        ''' <summary>Slope −dθ/dψ of the Peltatra and Xing curve.</summary>
        Public Function Curve_1_Slope(ByVal ms As Double, ByVal thetaS As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, ByVal hmax As Double) As Double
            Return -Deriv(Function(v) genu_1_vwc(v, a, N, m, hr, hmax, thetaS), ms)
        End Function

        Public Function Curve_2_Slope(ByVal ms As Double, ByVal thetaS As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal thetaR As Double) As Double
            Return -Deriv(Function(v) genu_2_vwc(v, a, N, m, thetaR, thetaS), ms)
        End Function

        Public Function Curve_3_Slope(ByVal ms As Double, ByVal thetaS As Double, ByVal a As Double, ByVal N As Double, ByVal thetaR As Double) As Double
            Return -Deriv(Function(v) genu_3_vwc(v, a, N, thetaR, thetaS), ms)
        End Function

        Public Function Curve_4_Slope(ByVal ms As Double, ByVal thetaS As Double, ByVal a As Double, ByVal N As Double, ByVal thetaR As Double) As Double
            Return -Deriv(Function(v) genu_4_vwc(v, a, N, thetaR, thetaS), ms)
        End Function

        Public Function Curve_5_Slope(ByVal ms As Double, ByVal thetaS As Double, ByVal a As Double, ByVal N As Double, ByVal thetaR As Double) As Double
            Return -Deriv(Function(v) genu_5_vwc(v, a, N, thetaR, thetaS), ms)
        End Function

        Public Function Curve_6_Slope(ByVal ms As Double, ByVal thetaS As Double, ByVal hb As Double, ByVal lambda As Double, ByVal thetaR As Double) As Double
            Return -Deriv(Function(v) genu_12_vwc(v, hb, lambda, thetaR, thetaS), ms)
        End Function

        ''' <summary>Slope of the Gitirana and Peltatra degree of saturation.</summary>
        Public Function Curve_8_Slope(ByVal ms As Double, ByVal psiB As Double, ByVal a As Double, ByVal psiRes As Double, ByVal sRes As Double) As Double
            Return -Deriv(Function(v) genu_15_vwc(v, psiB, a, psiRes, sRes, 1.0), ms)
        End Function

        Public Function Curve_Slope_BI(ByVal ms As Double, ByVal thetaS As Double, ByVal W As Double, ByVal a1 As Double, ByVal n1 As Double, ByVal m1 As Double, ByVal a2 As Double, ByVal n2 As Double, ByVal m2 As Double, Optional ByVal unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC) As Double
            Dim hr As Double = If(unitType = GeneralDEF.UNIT_TYPE.IMPERIAL, ThermalHelper.THERM_HR_IMPERIAL, ThermalHelper.THERM_HR)
            Return -Deriv(Function(v) SWCC_Bi(v, thetaS, W, a1, n1, m1, a2, n2, m2, hr, unitType), ms)
        End Function

#End Region

#Region "Statistics"

        ''' <summary>
        ''' Total sum of squares Σ(y − ȳ)² over the first n values (all values when n is −1 or
        ''' larger than the list).
        ''' </summary>
        Public Function CalcSStot(ByVal y As IList(Of Double), ByVal n As Integer) As Double
            If y Is Nothing Then Return 0
            Dim cnt As Integer = If(n < 0 OrElse n > y.Count, y.Count, n)
            If cnt = 0 Then Return 0
            Dim mean As Double = 0
            For i As Integer = 0 To cnt - 1
                mean += y(i)
            Next
            mean /= cnt
            Dim ss As Double = 0
            For i As Integer = 0 To cnt - 1
                ss += (y(i) - mean) ^ 2
            Next
            Return ss
        End Function

        ''' <summary>
        ''' Sum of squared differences between the measured points and the fitted curve (first
        ''' nFit points, x ascending or descending), the curve read at each measured x by linear
        ''' interpolation in log10(x). scaleFlag 1 compares log10 of the values (conductivities),
        ''' 0 interpolates in x itself, −1 compares the values as they are.
        ''' </summary>
        Public Function Squared_Residual(ByVal nFit As Integer, ByVal nData As Integer, ByVal xFit As IList(Of Double), ByVal yFit As IList(Of Double),
                                         ByVal xData As IList(Of Double), ByVal yData As IList(Of Double), ByVal scaleFlag As Integer) As Double
            Dim sum As Double = 0
            Dim nF As Integer = Min(nFit, Min(xFit.Count, yFit.Count))
            Dim nD As Integer = Min(nData, Min(xData.Count, yData.Count))
            For i As Integer = 0 To nD - 1
                Dim yCurve As Double = InterpolateOnCurve(nF, xFit, yFit, xData(i), scaleFlag <> 0)
                Dim yMeas As Double = yData(i)
                If scaleFlag = 1 Then
                    yCurve = Log10(yCurve)
                    yMeas = Log10(yMeas)
                End If
                sum += (yMeas - yCurve) ^ 2
            Next
            Return sum
        End Function

        ''' <summary>Value of the curve (x, y) at x0, linear in x or in log10(x); clamped to the ends.</summary>
        Private Function InterpolateOnCurve(ByVal n As Integer, ByVal x As IList(Of Double), ByVal y As IList(Of Double), ByVal x0 As Double, ByVal useLog As Boolean) As Double
            If n <= 0 Then Return 0
            If n = 1 Then Return y(0)
            Dim ascending As Boolean = x(n - 1) >= x(0)
            Dim first As Integer = If(ascending, 0, n - 1)
            Dim last As Integer = If(ascending, n - 1, 0)
            If x0 <= x(first) Then Return y(first)
            If x0 >= x(last) Then Return y(last)
            For i As Integer = 0 To n - 2
                Dim xa As Double = x(i)
                Dim xb As Double = x(i + 1)
                If (x0 - xa) * (x0 - xb) <= 0 AndAlso xa <> xb Then
                    If useLog AndAlso xa > 0 AndAlso xb > 0 AndAlso x0 > 0 Then
                        Return InterpolateLinear(y(i), y(i + 1), Log10(xa), Log10(xb), Log10(x0))
                    End If
                    Return InterpolateLinear(y(i), y(i + 1), xa, xb, x0)
                End If
            Next
            Return y(last)
        End Function

        ''' <summary>
        ''' Coefficient of determination of a digitized curve against laboratory points:
        ''' 1 − SSres/SStot. Values above yMax (the saturated value) are left out of both sums.
        ''' scaleFlag as in Squared_Residual.
        ''' </summary>
        Public Function RSquared_LabData(ByVal nFit As Integer, ByVal xFit As List(Of Double), ByVal yFit As List(Of Double), ByVal yMax As Double,
                                         ByVal nData As Integer, ByVal xData As List(Of Double), ByVal yData As List(Of Double), ByVal scaleFlag As Integer) As Double
            Dim xd As New List(Of Double)
            Dim yd As New List(Of Double)
            For i As Integer = 0 To Min(nData, Min(xData.Count, yData.Count)) - 1
                If Validator.IsValidDouble(yMax) AndAlso yMax > 0 AndAlso yData(i) > yMax Then Continue For
                xd.Add(xData(i))
                yd.Add(yData(i))
            Next
            Dim ssTot As Double = CalcSStot(If(scaleFlag = 1, yd.ConvertAll(Function(v) Log10(v)), yd), -1)
            If ssTot <= 0 Then Return 0
            Dim ssRes As Double = Squared_Residual(nFit, xd.Count, xFit, yFit, xd, yd, scaleFlag)
            Return 1 - ssRes / ssTot
        End Function

        ''' <summary>Straight-line interpolation of y at x between (x1, y1) and (x2, y2).</summary>
        Public Function InterpolateLinear(ByVal y1 As Double, ByVal y2 As Double, ByVal x1 As Double, ByVal x2 As Double, ByVal x As Double) As Double
            If x2 = x1 Then Return y1
            Return y1 + (y2 - y1) * (x - x1) / (x2 - x1)
        End Function

        ''' <summary>Least-squares line through the first N points; returns the sum of squared residuals.</summary>
        Public Function Regress(ByVal x_values As List(Of Double), ByVal y_values As List(Of Double), ByVal N As Integer, ByRef Slope As Double, ByRef yIntercept As Double) As Double
            Return MaterialFittingAndEstimation.Compression.Regress(x_values, y_values, N, Slope, yIntercept)
        End Function

        ''' <summary>
        ''' Intersection (x, y) of the lines y = b1 − s1·x and y = b2 − s2·x. False when they are
        ''' parallel.
        ''' </summary>
        Public Function Intercept(ByVal s1 As Double, ByVal b1 As Double, ByVal s2 As Double, ByVal b2 As Double, ByRef x As Double, ByRef y As Double) As Boolean
            If s1 = s2 Then Return False
            x = (b1 - b2) / (s1 - s2)
            y = b1 - s1 * x
            Return True
        End Function

#End Region

#Region "List helpers"

        ''' <summary>Divides every value by divisor; False when divisor is 0.</summary>
        Public Function Normalize(ByRef values As List(Of Double), ByVal divisor As Double) As Boolean
            If values Is Nothing OrElse divisor = 0 Then Return False
            For i As Integer = 0 To values.Count - 1
                values(i) = values(i) / divisor
            Next
            Return True
        End Function

        ''' <summary>Divides the first n values by divisor; False when divisor is 0.</summary>
        Public Function Normalize(ByVal n As Integer, ByRef values As List(Of Double), ByVal divisor As Double) As Boolean
            If values Is Nothing OrElse divisor = 0 Then Return False
            For i As Integer = 0 To Min(n, values.Count) - 1
                values(i) = values(i) / divisor
            Next
            Return True
        End Function

        ''' <summary>Rescales the first n values from the range [yMin, yMax] to [0, 1].</summary>
        Public Function Normalize_Min(ByVal n As Integer, ByRef values As List(Of Double), ByVal yMin As Double, ByVal yMax As Double) As Boolean
            If values Is Nothing OrElse yMax = yMin Then Return False
            For i As Integer = 0 To Min(n, values.Count) - 1
                values(i) = (values(i) - yMin) / (yMax - yMin)
            Next
            Return True
        End Function

        ''' <summary>Smallest and largest of the first n values.</summary>
        Public Sub Array_Range(ByVal n As Integer, ByVal values As List(Of Double), ByRef yMin As Double, ByRef yMax As Double)
            yMin = Double.MaxValue
            yMax = Double.MinValue
            For i As Integer = 0 To Min(n, values.Count) - 1
                If values(i) < yMin Then yMin = values(i)
                If values(i) > yMax Then yMax = values(i)
            Next
        End Sub

        ''' <summary>Replaces xTo/yTo with count points of xFrom/yFrom starting at start.</summary>
        Public Sub List_Transfer(ByRef xTo As List(Of Double), ByRef yTo As List(Of Double), ByVal xFrom As List(Of Double), ByVal yFrom As List(Of Double), ByVal start As Integer, ByVal count As Integer)
            If xTo Is Nothing Then xTo = New List(Of Double) Else xTo.Clear()
            If yTo Is Nothing Then yTo = New List(Of Double) Else yTo.Clear()
            For i As Integer = start To Min(start + count, Min(xFrom.Count, yFrom.Count)) - 1
                xTo.Add(xFrom(i))
                yTo.Add(yFrom(i))
            Next
        End Sub

        ''' <summary>Multiplies every value by factor (unit conversion of a data list).</summary>
        Public Sub DataUnitConvert(ByRef values As List(Of Double), ByVal factor As Double)
            If values Is Nothing Then Exit Sub
            For i As Integer = 0 To values.Count - 1
                values(i) = values(i) * factor
            Next
        End Sub

        ''' <summary>
        ''' Replaces the first n x values by their log10. False (nothing changed) when one of them
        ''' is not positive.
        ''' </summary>
        Public Function Log_DoubleList(ByVal n As Integer, ByRef x As List(Of Double), ByVal y As List(Of Double)) As Boolean
            Dim cnt As Integer = Min(n, x.Count)
            For i As Integer = 0 To cnt - 1
                If x(i) <= 0 Then Return False
            Next
            For i As Integer = 0 To cnt - 1
                x(i) = Log10(x(i))
            Next
            Return True
        End Function

#End Region

#Region "Water content conversions"

        ''' <summary>Gravimetric water content w = θ(1 + e)/Gs.</summary>
        Public Function VWCConvert2GWC(ByVal vwc As Double, ByVal Gs As Double, ByVal voidRatio As Double) As Double
            If Gs = 0 Then Return 0
            Return vwc * (1 + voidRatio) / Gs
        End Function

        ''' <summary>Volumetric water content θ = w·Gs/(1 + e).</summary>
        Public Function GWCConvert2VWC(ByVal gwc As Double, ByVal Gs As Double, ByVal voidRatio As Double) As Double
            Return gwc * Gs / (1 + voidRatio)
        End Function

        ''' <summary>Degree of saturation S = w·Gs/e.</summary>
        Public Function GWCConvert2Satruation(ByVal gwc As Double, ByVal Gs As Double, ByVal voidRatio As Double) As Double
            If voidRatio = 0 Then Return 0
            Return gwc * Gs / voidRatio
        End Function

        ''' <summary>Surface tension of water at Temp °C (AdsorptionHelper).</summary>
        Public Function Surface_Tension(ByVal Temp As Double) As Double
            Return AdsorptionHelper.Surface_Tension(Temp)
        End Function

#End Region


#Region "Fits and fit quality"

        ''' <summary>
        ''' Air entry construction on a digitized curve (x suction, y water content): the tangent
        ''' at the steepest point in log10(suction) meets the saturated line y(max) at the air entry
        ''' value and the residual line y(min) at the residual suction; IntersectPoint is that
        ''' residual point, the tangent's other end. False with fewer than 3 points or a flat curve.
        ''' </summary>
        Public Function Determine_AirEntry_Generic(ByVal n As Integer, ByVal x As List(Of Double), ByVal y As List(Of Double), ByRef AEV As Double,
                                                   ByRef residualSuction As Double, ByRef residualVWC As Double, ByRef maxSlope As Double,
                                                   Optional ByRef IntersectPoint As CalroTec.Geometry.SIMPLE_2D_POINT_D = Nothing) As Boolean
            Dim cnt As Integer = Min(n, Min(x.Count, y.Count))
            If cnt < 3 Then Return False
            Dim yMax As Double = Double.MinValue
            Dim yMin As Double = Double.MaxValue
            For i As Integer = 0 To cnt - 1
                yMax = Max(yMax, y(i))
                yMin = Min(yMin, y(i))
            Next
            Dim best As Integer = -1
            Dim bestSlope As Double = 0
            For i As Integer = 0 To cnt - 2
                If x(i) <= 0 OrElse x(i + 1) <= 0 OrElse x(i) = x(i + 1) Then Continue For
                Dim s As Double = (y(i + 1) - y(i)) / (Log10(x(i + 1)) - Log10(x(i)))
                If Abs(s) > Abs(bestSlope) Then
                    bestSlope = s
                    best = i
                End If
            Next
            If best < 0 OrElse bestSlope = 0 Then Return False
            Dim x0 As Double = (Log10(x(best)) + Log10(x(best + 1))) / 2
            Dim y0 As Double = (y(best) + y(best + 1)) / 2
            AEV = 10 ^ (x0 + (yMax - y0) / bestSlope)
            residualSuction = 10 ^ (x0 + (yMin - y0) / bestSlope)
            residualVWC = yMin
            maxSlope = Abs(bestSlope)
            IntersectPoint = New CalroTec.Geometry.SIMPLE_2D_POINT_D()
            IntersectPoint.X = residualSuction
            IntersectPoint.Y = residualVWC
            Return True
        End Function

        ''' <summary>
        ''' Sum of squared differences between the bimodal Peltatra curve (hr, weight W) and the
        ''' first n measured points.
        ''' </summary>
        Public Function Bimodal_SWCC_Error(ByVal n As Integer, ByVal wc As List(Of Double), ByVal ms As List(Of Double), ByVal thetaS As Double,
                                           ByVal afb As Double, ByVal nfb As Double, ByVal mfb As Double, ByVal jfb As Double, ByVal kfb As Double, ByVal lfb As Double,
                                           ByVal hr As Double, ByVal W As Double) As Double
            Dim sum As Double = 0
            For i As Integer = 0 To Min(n, Min(wc.Count, ms.Count)) - 1
                sum += (wc(i) - SWCC_Bi(ms(i), thetaS, W, afb, nfb, mfb, jfb, kfb, lfb, hr)) ^ 2
            Next
            Return sum
        End Function

        ''' <summary>
        ''' Mean vertical distance in log10(y) between the curve (x2, y2) and the curve (x1, y1),
        ''' taken at the points of curve 2 inside the x range of curve 1 (x in log10 when
        ''' scaleFlag is 1). 0 when no point overlaps.
        ''' </summary>
        Public Function Average_Vertical_Dist(ByVal x1 As List(Of Double), ByVal y1 As List(Of Double), ByVal x2 As List(Of Double), ByVal y2 As List(Of Double), ByVal scaleFlag As Integer) As Double
            If x1 Is Nothing OrElse x1.Count = 0 OrElse x2 Is Nothing Then Return 0
            Dim sum As Double = 0
            Dim cnt As Integer = 0
            Dim lo As Double = Min(x1(0), x1(x1.Count - 1))
            Dim hi As Double = Max(x1(0), x1(x1.Count - 1))
            For i As Integer = 0 To Min(x2.Count, y2.Count) - 1
                If x2(i) < lo OrElse x2(i) > hi OrElse y2(i) <= 0 Then Continue For
                Dim yc As Double = InterpolateOnCurve(Min(x1.Count, y1.Count), x1, y1, x2(i), scaleFlag = 1)
                If yc <= 0 Then Continue For
                sum += Log10(y2(i)) - Log10(yc)
                cnt += 1
            Next
            If cnt = 0 Then Return 0
            Return sum / cnt
        End Function

        ''' <summary>
        ''' Fits Gardner's permeability function k = ksat/(1 + a·(ψ/(ρw·g))^n) to n points
        ''' (suction, k) on log10(k) (Levenberg-Marquardt), starting from (a0, n0); a is kept at or
        ''' above aMin. SSE is the final sum of squared log10 residuals.
        ''' </summary>
        Public Sub Curve_Fit_GardnerPerm(ByVal n As Integer, ByVal suction As List(Of Double), ByVal k As List(Of Double), ByVal ksat As Double,
                                         ByVal a0 As Double, ByVal n0 As Double, ByVal aMin As Double, ByVal maxIterations As Integer,
                                         ByVal pw As Double, ByVal g As Double, ByRef aga As Double, ByRef nga As Double, ByRef SSE As Double)
            Dim cnt As Integer = Min(n, Min(suction.Count, k.Count))
            Dim gamma As Double = If(pw * g > 0, pw * g, 1)
            Dim model As Func(Of Double, Double, Double, Double) = Function(psi, a, nn) Log10(ksat / (1 + a * (psi / gamma) ^ nn))
            Dim sumSq As Func(Of Double, Double, Double) =
                Function(a, nn)
                    Dim s As Double = 0
                    For i As Integer = 0 To cnt - 1
                        If k(i) > 0 Then s += (Log10(k(i)) - model(suction(i), a, nn)) ^ 2
                    Next
                    Return s
                End Function
            Dim pa As Double = Max(a0, aMin)
            Dim pn As Double = n0
            Dim cur As Double = sumSq(pa, pn)
            Dim lambda As Double = 0.001
            For iter As Integer = 1 To maxIterations
                Dim jtj00 As Double = 0, jtj01 As Double = 0, jtj11 As Double = 0, jtr0 As Double = 0, jtr1 As Double = 0
                For i As Integer = 0 To cnt - 1
                    If k(i) <= 0 Then Continue For
                    Dim r As Double = Log10(k(i)) - model(suction(i), pa, pn)
                    Dim ha As Double = pa * 0.000001
                    Dim hn As Double = Max(Abs(pn), 1) * 0.000001
                    Dim da As Double = (model(suction(i), pa + ha, pn) - model(suction(i), pa - ha, pn)) / (2 * ha)
                    Dim dn As Double = (model(suction(i), pa, pn + hn) - model(suction(i), pa, pn - hn)) / (2 * hn)
                    jtj00 += da * da : jtj01 += da * dn : jtj11 += dn * dn
                    jtr0 += da * r : jtr1 += dn * r
                Next
                Dim a00 As Double = jtj00 * (1 + lambda)
                Dim a11 As Double = jtj11 * (1 + lambda)
                Dim det As Double = a00 * a11 - jtj01 * jtj01
                If det = 0 Then Exit For
                Dim newA As Double = Max(pa + (a11 * jtr0 - jtj01 * jtr1) / det, aMin)
                Dim newN As Double = pn + (a00 * jtr1 - jtj01 * jtr0) / det
                Dim trial As Double = sumSq(newA, newN)
                If trial < cur Then
                    Dim gain As Double = cur - trial
                    pa = newA : pn = newN : cur = trial
                    lambda /= 10
                    If gain < 0.000000001 Then Exit For
                Else
                    lambda *= 10
                    If lambda > 10000000000.0 Then Exit For
                End If
            Next
            aga = pa
            nga = pn
            SSE = cur
        End Sub

        ''' <summary>
        ''' Shear strength of an unsaturated soil (Vanapalli): c' + σn·tanφ' + ψ·Θ^κ·tanφ', Θ
        ''' being the normalized water content of the soil's SWCC at suction ψ.
        ''' </summary>
        Public Function genu_shear(ByVal normalStress As Double, ByVal cohesion As Double, ByVal frictionAngle As Double, ByVal suction As Double, ByVal kappa As Double,
                                   ByVal p1 As Double, ByVal p2 As Double, ByVal p3 As Double, ByVal p4 As Double, ByVal p5 As Double,
                                   ByVal theswccMethod As SWCC.SWCC_METHOD, ByVal thetaS As Double) As Double
            Dim tanPhi As Double = Tan(frictionAngle * PI / 180.0)
            Dim theta As Double = 1.0
            If theswccMethod = SWCC.SWCC_METHOD.PeltatraAndXing Then
                theta = genu_1(suction, p1, p2, p3, p4, p5)
            ElseIf thetaS > 0 Then
                theta = genu_vwc(suction, p1, p2, p3, p4, p5, theswccMethod, thetaS) / thetaS
            End If
            Return cohesion + normalStress * tanPhi + suction * theta ^ kappa * tanPhi
        End Function

        ''' <summary>
        ''' Resamples the first n sorted points (x, y) into GRAPH_PROPERTIES.Digitized_Points
        ''' points joined by straight lines, in x ("LINLIN") or in log10(x) (otherwise, when all x
        ''' are positive). Returns the new point count.
        ''' </summary>
        Public Function Seep_Linear(ByVal unitType As GeneralDEF.UNIT_TYPE, ByVal n As Integer, ByRef x As List(Of Double), ByRef y As List(Of Double), Optional ByVal mode As String = "LOGLIN") As Integer
            Dim cnt As Integer = Min(n, Min(x.Count, y.Count))
            If cnt < 2 Then Return cnt
            Dim useLog As Boolean = (mode <> "LINLIN") AndAlso x(0) > 0
            Dim nPts As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.Digitized_Points
            Dim xs As New List(Of Double)
            Dim ys As New List(Of Double)
            Dim xa As Double = If(useLog, Log10(x(0)), x(0))
            Dim xb As Double = If(useLog, Log10(x(cnt - 1)), x(cnt - 1))
            For i As Integer = 0 To nPts
                Dim xr As Double = If(useLog, 10 ^ (xa + (xb - xa) * i / nPts), xa + (xb - xa) * i / nPts)
                If i = nPts Then xr = x(cnt - 1)
                xs.Add(xr)
                ys.Add(InterpolateOnCurve(cnt, x, y, xr, useLog))
            Next
            x = xs
            y = ys
            Return xs.Count
        End Function

        ''' <summary>
        ''' Stores Peltatra and Xing fit results on the soil's SeepSoilFX; with blnSet False the
        ''' numeric fields are reset to Double.MinValue and the fit flag cleared.
        ''' </summary>
        Public Sub Put_Peltatra(ByVal blnSet As Boolean, ByVal af As Double, ByVal nf As Double, ByVal mf As Double, ByVal hr As Double, ByVal vwc As Double, ByVal sngError As Double,
                                ByVal blnFit As Boolean, ByVal nIterations As Integer, ByVal AEV As Double, ByVal maxSlope As Double, ByRef aSoil As OneSoil)
            If aSoil Is Nothing OrElse aSoil.SeepSoilFX Is Nothing Then Exit Sub
            If blnSet = True Then
                aSoil.SeepSoilFX.af = af
                aSoil.SeepSoilFX.nf = nf
                aSoil.SeepSoilFX.mf = mf
                aSoil.SeepSoilFX.hr = hr
                aSoil.SeepSoilFX.Residual_VWC = vwc
                aSoil.SeepSoilFX.error = sngError
                aSoil.SeepSoilFX.AEV = AEV
                aSoil.SeepSoilFX.swcc_fit = blnFit
                aSoil.SeepSoilFX.Max_Slope = maxSlope
            Else
                aSoil.SeepSoilFX.af = Double.MinValue
                aSoil.SeepSoilFX.nf = Double.MinValue
                aSoil.SeepSoilFX.mf = Double.MinValue
                aSoil.SeepSoilFX.hr = Double.MinValue
                aSoil.SeepSoilFX.Residual_VWC = Double.MinValue
                aSoil.SeepSoilFX.error = Double.MinValue
                aSoil.SeepSoilFX.AEV = Double.MinValue
                aSoil.SeepSoilFX.swcc_fit = False
                aSoil.SeepSoilFX.Max_Slope = Double.MinValue
            End If
        End Sub

        ''' <summary>
        ''' R² of the soil's SWCC of the given method against its laboratory points (suction,
        ''' volumetric water content); NaN when there are no points or parameters.
        ''' </summary>
        Private Function RSquaredSWCC(ByVal theswccMethod As SWCC.SWCC_METHOD, ByVal aSoil As OneSoil) As Double
            If aSoil.SoilData Is Nothing OrElse aSoil.SoilData.VoledUserSuction Is Nothing OrElse aSoil.SoilData.VoledWater_Content Is Nothing Then Return Double.NaN
            Dim thetaS, thetaR As Double
            Dim p(12) As Double
            If Not Get_Theta_S(aSoil, False, thetaS) Then Return Double.NaN
            If Not Find_Param(theswccMethod, aSoil, -1, False, p(0), p(1), p(2), p(3), p(4), p(5), p(6), p(7), p(8), p(9), p(10), p(11), p(12)) Then Return Double.NaN
            Get_ResidualVWC(theswccMethod, aSoil, False, 0, False, thetaR)
            Dim hmax As Double = If(aSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL, GeneralDEF.UNITS.ConvertUnits("stress", False, 1000000.0), 1000000.0)
            Dim yMeas As New List(Of Double)
            Dim ssRes As Double = 0
            For i As Integer = 0 To Min(aSoil.SoilData.VoledUserSuction.Count, aSoil.SoilData.VoledWater_Content.Count) - 1
                Dim psi As Double = aSoil.SoilData.VoledUserSuction(i)
                Dim calc As Double
                Select Case theswccMethod
                    Case SWCC.SWCC_METHOD.PeltatraAndXing : calc = genu_1_vwc(psi, p(0), p(1), p(2), p(3), hmax, thetaS)
                    Case SWCC.SWCC_METHOD.vanGenuchten : calc = genu_2_vwc(psi, p(0), p(1), p(2), thetaR, thetaS)
                    Case SWCC.SWCC_METHOD.PeltatraBimodal : calc = SWCC_Bi(psi, thetaS, p(6), p(0), p(1), p(2), p(3), p(4), p(5), p(7), aSoil.SoilUnit)
                    Case SWCC.SWCC_METHOD.GitiranaAndPeltatra : calc = genu_15_vwc(psi, p(0), p(1), p(2), p(3), thetaS)
                    Case Else : calc = genu_vwc(psi, p(0), p(1), thetaR, 0, 0, theswccMethod, thetaS)
                End Select
                yMeas.Add(aSoil.SoilData.VoledWater_Content(i))
                ssRes += (aSoil.SoilData.VoledWater_Content(i) - calc) ^ 2
            Next
            Dim ssTot As Double = CalcSStot(yMeas, -1)
            If ssTot <= 0 Then Return Double.NaN
            Return 1 - ssRes / ssTot
        End Function

        ''' <summary>Stores the R² of the Brooks and Corey curve against the lab points as its error.</summary>
        Public Sub UpdateRSquaredSWCCBC(ByVal aSoil As OneSoil)
            If aSoil Is Nothing OrElse aSoil.SeepSoilBC Is Nothing Then Exit Sub
            Dim r2 As Double = RSquaredSWCC(SWCC.SWCC_METHOD.BrooksAndCorey, aSoil)
            If Validator.IsValidDouble(r2) Then aSoil.SeepSoilBC.error = r2
        End Sub

        ''' <summary>Stores the R² against the lab points as the error of every fitted SWCC of the soil.</summary>
        Public Sub UpdateALLRSquared(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As OneSoil, ByVal blnShowMsg As Boolean)
            If aSoil Is Nothing Then Exit Sub
            Dim r2 As Double
            r2 = RSquaredSWCC(SWCC.SWCC_METHOD.PeltatraAndXing, aSoil) : If Validator.IsValidDouble(r2) Then aSoil.SeepSoilFX.error = r2
            r2 = RSquaredSWCC(SWCC.SWCC_METHOD.vanGenuchten, aSoil) : If Validator.IsValidDouble(r2) Then aSoil.SeepSoilVG.error = r2
            r2 = RSquaredSWCC(SWCC.SWCC_METHOD.vanGenuchtenAndMualem, aSoil) : If Validator.IsValidDouble(r2) Then aSoil.SeepSoilVGM.error = r2
            r2 = RSquaredSWCC(SWCC.SWCC_METHOD.Gardner, aSoil) : If Validator.IsValidDouble(r2) Then aSoil.SeepSoilG.error = r2
            r2 = RSquaredSWCC(SWCC.SWCC_METHOD.Burdine, aSoil) : If Validator.IsValidDouble(r2) Then aSoil.SeepSoilB.error = r2
            r2 = RSquaredSWCC(SWCC.SWCC_METHOD.GitiranaAndPeltatra, aSoil) : If Validator.IsValidDouble(r2) Then aSoil.SeepSoilGF.error = r2
            r2 = RSquaredSWCC(SWCC.SWCC_METHOD.PeltatraBimodal, aSoil) : If Validator.IsValidDouble(r2) Then aSoil.SeepSoilFB.error = r2
            UpdateRSquaredSWCCBC(aSoil)
        End Sub

        ''' <summary>
        ''' R² of the two-slope compression curve (eo at 1 kPa, Cs, Cc, swelling and
        ''' preconsolidation pressures) against the oedometer points, stored as Two_Slope_Error.
        ''' </summary>
        Public Sub Calculate_R_Squared(ByVal oneSoil As OneSoil)
            If oneSoil Is Nothing OrElse oneSoil.SoilSettings_SD_NE Is Nothing OrElse oneSoil.Compression Is Nothing Then Exit Sub
            Dim xs As New List(Of Double)
            Dim ys As New List(Of Double)
            CompressionHelper.Get_Compression_ExperimentalData(xs, ys, oneSoil, "")
            If xs.Count = 0 Then Exit Sub
            Dim ne As Materials.SVSolid.SOIL_SD_NE = oneSoil.SoilSettings_SD_NE
            Dim eo As Double = If(oneSoil.Compression.IsVoidRatio1kPaValid, oneSoil.Compression.Void_Ratio_1kPa, ys(0))
            Dim ssRes As Double = 0
            For i As Integer = 0 To Min(xs.Count, ys.Count) - 1
                ssRes += (ys(i) - genu_Two(xs(i), eo, ne.CompressionIndex, ne.Swelling_Index, ne.Preconsolidation_Pressure, ne.Swelling_Pressure)) ^ 2
            Next
            Dim ssTot As Double = CalcSStot(ys, -1)
            If ssTot > 0 Then ne.Two_Slope_Error = 1 - ssRes / ssTot
        End Sub

#End Region

#Region "Soils of a model"

        ''' <summary>The soil of the list with the given GUID, or Nothing.</summary>
        Public Function GetOneSoil(ByVal soilList As IEnumerable, ByVal soilGUID As Guid) As OneSoil
            If soilList Is Nothing Then Return Nothing
            For Each s As OneSoil In soilList
                If s IsNot Nothing AndAlso s.SoilGUID = soilGUID Then Return s
            Next
            Return Nothing
        End Function

#End Region

#Region "Material database"

        Private Function RunSQL(ByVal statements As IEnumerable(Of String)) As Boolean
            Dim ok As Boolean = True
            For Each sql As String In statements
                If Not String.IsNullOrEmpty(sql) Then ok = RenleLor5.DBController.Instance().DBModify(sql) AndAlso ok
            Next
            Return ok
        End Function

        ''' <summary>
        ''' Reads the first row of a query into "alias.Column" keys and hands it to the soil's
        ''' loader (OneSoil.LoadOneMaterialGeneralInfoFromCloud), keeping the soil's
        ''' classification, which that loader always rebuilds.
        ''' </summary>
        Private Function LoadSection(ByVal aSoil As OneSoil, ByVal prefix As String, ByVal table As DataTable) As Boolean
            If table Is Nothing OrElse table.Rows.Count = 0 Then Return False
            Dim dict As New Dictionary(Of String, String)
            For Each col As DataColumn In table.Columns
                Dim v As Object = table.Rows(0)(col)
                dict(prefix & "." & col.ColumnName) = If(v Is Nothing OrElse IsDBNull(v), Nothing, Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
            Next
            If Not dict.ContainsKey(prefix & ".SoilGUID") Then dict(prefix & ".SoilGUID") = aSoil.SoilGUID.ToString()
            Dim keep As Classification = aSoil.Classification
            aSoil.LoadOneMaterialGeneralInfoFromCloud(dict)
            aSoil.Classification = keep
            Return True
        End Function

        Public Function GetMaterialSWCCFromDB(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing Then Return False
            Return LoadSection(aSoil, "sw", RenleLor5.DBController.Instance().DBSelect(RenleLor5.SQLprovider.getSWCC(aSoil.SoilGUID)))
        End Function

        Public Function GetMaterialSaturatedPermeabliltyFromDB(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing Then Return False
            Return LoadSection(aSoil, "k", RenleLor5.DBController.Instance().DBSelect(RenleLor5.SQLprovider.GetSaturatedPermeability(aSoil.SoilGUID)))
        End Function

        Public Function GetMaterialPermFromDB(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing Then Return False
            Return LoadSection(aSoil, "p", RenleLor5.DBController.Instance().GetUnSaturatedPermeability(aSoil.SoilGUID))
        End Function

        ''' <summary>Lab SWCC points (suction, volumetric and gravimetric water content) into SoilData.</summary>
        Public Function GetMaterialSWCCLabDataFromDB(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing Then Return False
            If aSoil.SoilData Is Nothing Then aSoil.SoilData = New Soil_Data()
            aSoil.SoilData.VoledUserSuction = New List(Of Double)
            aSoil.SoilData.VoledWater_Content = New List(Of Double)
            aSoil.SoilData.GravWater_Content = New List(Of Double)
            aSoil.SoilData.VoledUserSaturation = New List(Of Double)
            Dim dataT As DataTable = RenleLor5.DBController.Instance().DBSelect(RenleLor5.SQLprovider.getSWCCLabData(aSoil.SoilGUID, False))
            If dataT Is Nothing Then Return False
            For Each row As DataRow In dataT.Rows
                aSoil.SoilData.VoledUserSuction.Add(RenleLor5.DBController.convertDBDouble(row("voledSuction")))
                aSoil.SoilData.VoledWater_Content.Add(RenleLor5.DBController.convertDBDouble(row("voledWater_Content")))
                aSoil.SoilData.GravWater_Content.Add(RenleLor5.DBController.convertDBDouble(row("gravWater_Content")))
                aSoil.SoilData.VoledUserSaturation.Add(0)
            Next
            Return True
        End Function

        ''' <summary>Lab permeability points (suction, conductivity) into SoilData.</summary>
        Public Function GetMaterialPermLabDataFromDB(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing Then Return False
            If aSoil.SoilData Is Nothing Then aSoil.SoilData = New Soil_Data()
            aSoil.SoilData.HydeUserSuction = New List(Of Double)
            aSoil.SoilData.HydeUserConductivity = New List(Of Double)
            Dim dataT As DataTable = RenleLor5.DBController.Instance().DBSelect(RenleLor5.SQLprovider.getPermLabData(aSoil.SoilGUID, False))
            If dataT Is Nothing Then Return False
            For Each row As DataRow In dataT.Rows
                aSoil.SoilData.HydeUserSuction.Add(RenleLor5.DBController.convertDBDouble(row("hydeSuction")))
                aSoil.SoilData.HydeUserConductivity.Add(RenleLor5.DBController.convertDBDouble(row("hydeConductivity")))
            Next
            Return True
        End Function

        ''' <summary>
        ''' SWCC settings, every fitted SWCC and every estimation of the soil, the statements
        ''' OneSoil.SaveOneMaterialToSVCloud builds, run on the local database.
        ''' </summary>
        Public Function InsertMaterialSWCCIntoDB(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing Then Return False
            Dim sql As New List(Of String)
            With aSoil
                sql.Add(RenleLor5.SQLprovider.InsertSWCC(aSoil, False))
                If .SeepSWCCEstimationGeneral IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCbase(aSoil, False))
                If .SeepSoilFX IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCFX(.SeepSoilFX, .SoilGUID, False))
                If .SeepSoilF2PM IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCF2P(.SeepSoilF2PM, .SoilGUID, False))
                If .SeepSoilFB IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCFB(.SeepSoilFB, .SoilGUID, False))
                If .SeepSoilVG IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCVG(.SeepSoilVG, .SoilGUID, False))
                If .SeepSoilB IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCB(.SeepSoilB, .SoilGUID, False))
                If .SeepSoilVGM IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCVGM(.SeepSoilVGM, .SoilGUID, False))
                If .SeepSoilG IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCG(.SeepSoilG, .SoilGUID, False))
                If .SeepSoilBC IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCBC(.SeepSoilBC, .SoilGUID, False))
                If .SeepSoilGF IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCGF(.SeepSoilGF, .SoilGUID, False))
                If .SeepSWCCEstimationFW IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationFW(.SeepSWCCEstimationFW, .SoilGUID, False))
                If .SeepSWCCEstimationGL IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationGL(.SeepSWCCEstimationGL, .SoilGUID, False))
                If .SeepSWCCEstimationAP IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationAP(.SeepSWCCEstimationAP, .SoilGUID, False))
                If .SeepSWCCEstimationS IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationS(.SeepSWCCEstimationS, .SoilGUID, False))
                If .SeepSWCCEstimationR IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationR(.SeepSWCCEstimationR, .SoilGUID, False))
                If .SeepSWCCEstimationV IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationV(.SeepSWCCEstimationV, .SoilGUID, False))
                If .SeepSWCCEstimationT IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationT(.SeepSWCCEstimationT, .SoilGUID, False))
                If .SeepSWCCEstimationA IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationA(.SeepSWCCEstimationA, .SoilGUID, False))
            End With
            Return RunSQL(sql)
        End Function

        Public Function InsertMaterialSaturatedPermeabliltyIntoDB(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing OrElse aSoil.SeepSaturatedK Is Nothing Then Return False
            Return RunSQL({RenleLor5.SQLprovider.InsertSaturatedPermeability(aSoil, False), RenleLor5.SQLprovider.UpdatedSaturatedKsat(aSoil, False)})
        End Function

        Public Function InsertMaterialPermIntoDB(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing OrElse aSoil.SoilSettings_SVFlux Is Nothing Then Return False
            Dim sql As New List(Of String)
            With aSoil
                sql.Add(RenleLor5.SQLprovider.InsertUnSaturatedKsat(aSoil, False))
                If .SeepPermeabilityBC IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdatePermBC(aSoil, False))
                If .SeepPermeabilityCamp IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdatePermCamp(aSoil, False))
                If .SeepPermeabilityFX IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdatePermFX(aSoil, False))
                If .SeepPermeabilityG IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdatePermG(aSoil, False))
                If .SeepPermeabilityKunze IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdatePermKunze(aSoil, False))
                If .SeepPermeabilityLeong IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdatePermLeong(aSoil, False))
                If .SeepPermeabilityM IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdatePermM(aSoil, False))
                If .SeepPermeabilityMcamp IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdatePermMCamp(aSoil, False))
                If .SeepPermeabilityVG IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdatePermVG(aSoil, False))
                If .SeepPermeabilityF2PM IsNot Nothing Then sql.Add(RenleLor5.SQLprovider.UpdatePermF2P(aSoil, False))
            End With
            Return RunSQL(sql)
        End Function

        Public Function InsertMaterialSWCCLabDataIntoDB(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing OrElse aSoil.SoilData Is Nothing OrElse aSoil.SoilData.VoledUserSuction Is Nothing Then Return False
            Dim sql As New List(Of String) From {RenleLor5.SQLprovider.DeleteSWCCLabDataSet(aSoil.SoilGUID, False)}
            Dim useGWC As Boolean = aSoil.SeepSWCCEstimationGeneral IsNot Nothing AndAlso aSoil.SeepSWCCEstimationGeneral.WaterContent_Type = SWCCEstimation.WATER_CONTENT_TYPE.GWC
            With aSoil.SoilData
                For i As Integer = 0 To .VoledUserSuction.Count - 1
                    If useGWC Then
                        sql.Add(RenleLor5.SQLprovider.insertSWCCLabDataGWC(aSoil.SoilGUID, aSoil.SoilID, .VoledUserSuction(i), .GravWater_Content(i), False))
                    Else
                        sql.Add(RenleLor5.SQLprovider.insertSWCCLabDataVWC(aSoil.SoilGUID, aSoil.SoilID, .VoledUserSuction(i), .VoledWater_Content(i), False))
                    End If
                Next
            End With
            Return RunSQL(sql)
        End Function

        Public Function InsertMaterialPermLabDataIntoDB(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing OrElse aSoil.SoilData Is Nothing OrElse aSoil.SoilData.HydeUserSuction Is Nothing OrElse aSoil.SoilData.HydeUserConductivity Is Nothing Then Return False
            Dim sql As New List(Of String) From {RenleLor5.SQLprovider.DeletePermLabDataSet(aSoil.SoilGUID, False)}
            For i As Integer = 0 To aSoil.SoilData.HydeUserSuction.Count - 1
                sql.Add(RenleLor5.SQLprovider.insertPermLabData(aSoil.SoilGUID, aSoil.SoilID, aSoil.SoilData.HydeUserSuction(i), aSoil.SoilData.HydeUserConductivity(i), False))
            Next
            Return RunSQL(sql)
        End Function

#End Region


#Region "Regions, surfaces and names of a model"

        ''' <summary>
        ''' True when the region takes no part in the given 3D surface: neither the layer above
        ''' (surfaceIndex − 1) nor the layer below (surfaceIndex) of the region is present
        ''' (OneRegion.LimitedLayers). Regions without layer limits take part everywhere.
        ''' </summary>
        Public Function Check_SurfaceAndRegionLimited(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal surfaceIndex As Integer, ByVal regionIndex As Integer, ByVal blnSurfaceBC As Boolean) As Boolean
            If svDataSource Is Nothing OrElse regionIndex < 0 OrElse regionIndex >= svDataSource.RegionInfoList.Count Then Return False
            Dim aRegion As OneRegion = CType(svDataSource.RegionInfoList(regionIndex), OneRegion)
            If aRegion.LimitedLayers Is Nothing OrElse aRegion.LimitedLayers.Count = 0 Then Return False
            Dim above As Boolean = surfaceIndex - 1 >= 0 AndAlso surfaceIndex - 1 < aRegion.LimitedLayers.Count AndAlso aRegion.LimitedLayers(surfaceIndex - 1)
            Dim below As Boolean = surfaceIndex >= 0 AndAlso surfaceIndex < aRegion.LimitedLayers.Count AndAlso aRegion.LimitedLayers(surfaceIndex)
            Return Not (above OrElse below)
        End Function

        ''' <summary>
        ''' Plot data set key (DataSetIndex) of a 3D surface boundary, one per surface and region pair;
        ''' negative so that it never equals a boundary point key.
        ''' </summary>
        Public Function SurfaceBNIndex(ByVal surfaceIndex As Integer, ByVal regionIndex As Integer) As Integer
            Return -((surfaceIndex + 1) * 10000 + regionIndex)
        End Function

        ''' <summary>
        ''' True when the feature is limited away from the given 3D surface
        ''' (OneFeature.LimitedSurfaces holds False for it). Features without limits are on every
        ''' surface.
        ''' </summary>
        Public Function Check_SurfaceAndFeatureLimited(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal surfaceIndex As Integer, ByVal aFeature As OneFeature, ByVal blnShowMsg As Boolean, ByVal blnSurface As Boolean) As Boolean
            If aFeature Is Nothing OrElse aFeature.LimitedSurfaces Is Nothing Then Return False
            If surfaceIndex < 0 OrElse surfaceIndex >= aFeature.LimitedSurfaces.Count Then Return False
            Return Not CBool(aFeature.LimitedSurfaces(surfaceIndex))
        End Function

        ''' <summary>
        ''' Soil key in force for the region layer at the stage (the last stage up to it that sets
        ''' a soil; all stages when stageIndex is −1); soilIndex when no stage sets one.
        ''' </summary>
        Public Function RegionLayerStageSoilIndex(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal regionIndex As Integer, ByVal layerIndex As Integer, ByVal soilIndex As Integer,
                                                  Optional ByVal stageIndex As Integer = -1, Optional ByVal blnAllStages As Boolean = False) As Integer
            If svDataSource Is Nothing OrElse regionIndex < 0 OrElse regionIndex >= svDataSource.RegionInfoList.Count Then Return soilIndex
            Dim aRegion As OneRegion = CType(svDataSource.RegionInfoList(regionIndex), OneRegion)
            Dim layer As Integer = Math.Max(layerIndex, 0)
            If aRegion.LayerStageSettings Is Nothing OrElse aRegion.LayerStageSettings.Count <= layer OrElse aRegion.LayerStageSettings(layer) Is Nothing Then Return soilIndex
            Dim stages As List(Of GeneralDEF.REGION_STAGE_SETTINGS) = aRegion.LayerStageSettings(layer)
            Dim last As Integer = If(stageIndex < 0, stages.Count - 1, Math.Min(stageIndex, stages.Count - 1))
            Dim result As Integer = soilIndex
            For i As Integer = 0 To last
                If stages(i) IsNot Nothing AndAlso stages(i).soilIndex <> -1 Then result = stages(i).soilIndex
            Next
            Return result
        End Function

        ''' <summary>
        ''' True when the region layer exists at the stage (OneRegion.StageExists); with stageIndex
        ''' −1, when it exists at any stage.
        ''' </summary>
        Public Function RegionStageIncluded(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal regionIndex As Integer, ByVal layerIndex As Integer, Optional ByVal stageIndex As Integer = -1) As Boolean
            If svDataSource Is Nothing OrElse regionIndex < 0 OrElse regionIndex >= svDataSource.RegionInfoList.Count Then Return False
            Dim aRegion As OneRegion = CType(svDataSource.RegionInfoList(regionIndex), OneRegion)
            Dim is3D As Boolean = svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
            Dim layer As Integer = Math.Max(layerIndex, 0)
            If stageIndex >= 0 Then Return aRegion.StageExists(is3D, layer, stageIndex)
            If aRegion.LayerStageSettings Is Nothing OrElse aRegion.LayerStageSettings.Count <= layer OrElse aRegion.LayerStageSettings(layer) Is Nothing Then Return aRegion.StageExists(is3D, layer, 0)
            For s As Integer = 0 To aRegion.LayerStageSettings(layer).Count - 1
                If aRegion.StageExists(is3D, layer, s) Then Return True
            Next
            Return False
        End Function

        ''' <summary>True when a region of the list (any layer, any stage) uses the soil.</summary>
        Public Function Check_OneSoilUsed(ByVal soilIndex As Integer, ByVal regionList As IList, ByVal surfaceList As IList, ByVal systemType As GeneralDEF.SYSTEM_TYPE) As Boolean
            If regionList Is Nothing Then Return False
            For Each aRegion As OneRegion In regionList
                If systemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If aRegion.RegionLayerSoilIndex IsNot Nothing AndAlso aRegion.RegionLayerSoilIndex.Contains(soilIndex) Then Return True
                ElseIf aRegion.RegionSoilIndex = soilIndex Then
                    Return True
                End If
                If aRegion.LayerStageSettings IsNot Nothing Then
                    For Each stages As List(Of GeneralDEF.REGION_STAGE_SETTINGS) In aRegion.LayerStageSettings
                        If stages Is Nothing Then Continue For
                        For Each st As GeneralDEF.REGION_STAGE_SETTINGS In stages
                            If st IsNot Nothing AndAlso st.soilIndex = soilIndex Then Return True
                        Next
                    Next
                End If
            Next
            Return False
        End Function

        ''' <summary>Replaces every character that is not a letter or digit with "_".</summary>
        Public Function NameNonLetterDigitReplace(ByVal name As String) As String
            If name Is Nothing Then Return ""
            Dim chars As Char() = name.ToCharArray()
            For i As Integer = 0 To chars.Length - 1
                If Not Char.IsLetterOrDigit(chars(i)) Then chars(i) = "_"c
            Next
            Return New String(chars)
        End Function

        ''' <summary>Replaces characters not allowed in file names with "_".</summary>
        Public Function FileNameChrReplace(ByVal name As String) As String
            If name Is Nothing Then Return ""
            Dim result As String = name
            For Each c As Char In IO.Path.GetInvalidFileNameChars().Concat({"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c})
                result = result.Replace(c, "_"c)
            Next
            Return result
        End Function

        ''' <summary>Files of the folder matching any of the patterns separated by "|".</summary>
        Public Function getFilesWithMultipleSearchPatterns(ByVal path As String, ByVal searchPatterns As String, ByVal searchOption As IO.SearchOption) As String()
            Dim files As New List(Of String)
            If Not IO.Directory.Exists(path) Then Return files.ToArray()
            For Each pattern As String In searchPatterns.Split("|"c)
                If pattern.Trim() = "" Then Continue For
                For Each f As String In IO.Directory.GetFiles(path, pattern.Trim(), searchOption)
                    If Not files.Contains(f) Then files.Add(f)
                Next
            Next
            Return files.ToArray()
        End Function

        ''' <summary>
        ''' Name of a system type (SVSFEModelSettings keywords), also the folder name of models of
        ''' that type in a project.
        ''' </summary>
        Public Function GetSytemTypeStr(ByVal systemType As GeneralDEF.SYSTEM_TYPE, Optional ByVal blnTranslate As Boolean = True, Optional ByVal language As Object = Nothing) As String
            Dim result As String
            Select Case systemType
                Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V : result = "1D Vertical"
                Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H : result = "1D Horizontal"
                Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION : result = "2D"
                Case GeneralDEF.SYSTEM_TYPE.PLAN_2D : result = "2D Plan"
                Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC : result = "Axisymmetric"
                Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION : result = "3D"
                Case Else : result = ""
            End Select
            If blnTranslate AndAlso result <> "" Then result = GlobalSettings.Language.Translate(result, Nothing, Nothing, Nothing, Nothing, Nothing)
            Return result
        End Function

        ''' <summary>"Transient" or "Steady-State" (folder name of models of that kind in a project).</summary>
        Public Function GetModelType(ByVal blnTransient As Boolean, Optional ByVal blnFolderName As Boolean = False, Optional ByVal language As Object = Nothing) As String
            Return If(blnTransient, "Transient", "Steady-State")
        End Function

        ''' <summary>The flux section of the output settings with the given ID, or Nothing.</summary>
        Public Function GetOneFluxSection(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal fluxSectionID As Integer, ByRef aFluxSection As OneFluxSection) As Boolean
            aFluxSection = Nothing
            If svDataSource Is Nothing OrElse svDataSource.OutputSettings Is Nothing OrElse svDataSource.OutputSettings.FluxSectionList Is Nothing Then Return False
            For Each fs As OneFluxSection In svDataSource.OutputSettings.FluxSectionList
                If fs.IsValidID() AndAlso fs.FluxSectionID = fluxSectionID Then
                    aFluxSection = fs
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>Soils used by the regions of the model (any layer, any stage).</summary>
        Private Function RegionSoils(ByVal svDataSource As SYMENIAFrontEndModelSource) As List(Of OneSoil)
            Dim soils As New List(Of OneSoil)
            Dim is3D As Boolean = svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
            For r As Integer = 0 To svDataSource.RegionInfoList.Count - 1
                Dim aRegion As OneRegion = CType(svDataSource.RegionInfoList(r), OneRegion)
                Dim nLayers As Integer = If(is3D, aRegion.RegionLayerSoilIndex.Count, 1)
                For layer As Integer = 0 To nLayers - 1
                    Dim baseSoil As Integer = If(is3D, aRegion.RegionLayerSoilIndex(layer), aRegion.RegionSoilIndex)
                    Dim s As OneSoil = svDataSource.SoilByKey(RegionLayerStageSoilIndex(svDataSource, r, layer, baseSoil))
                    If s IsNot Nothing AndAlso Not soils.Contains(s) Then soils.Add(s)
                Next
            Next
            Return soils
        End Function

        ''' <summary>True when every region soil has a saturated volumetric water content.</summary>
        Public Function Check_SatVWCPresent(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Return RegionSoils(svDataSource).TrueForAll(Function(s) s.SoilSettings_General IsNot Nothing AndAlso s.SoilSettings_General.IssatVWCValid())
        End Function

        ''' <summary>True when every region soil has a specific gravity.</summary>
        Public Function Check_GsPresent(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Return RegionSoils(svDataSource).TrueForAll(Function(s) s.SoilSettings_General IsNot Nothing AndAlso s.SoilSettings_General.IsSpecificGravityValid())
        End Function

        ''' <summary>True when every region soil has a void ratio.</summary>
        Public Function Check_VRPresent(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Return RegionSoils(svDataSource).TrueForAll(Function(s) s.SoilSettings_General IsNot Nothing AndAlso s.SoilSettings_General.IsVoidRatioValid())
        End Function

        ''' <summary>True when every region soil has an SWCC method with its parameters.</summary>
        Public Function Check_AllRegionSoilsHaveSWCC(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Return RegionSoils(svDataSource).TrueForAll(Function(s) s.SoilSettings_SVFlux IsNot Nothing AndAlso s.SoilSettings_SVFlux.swccMethod <> SWCC.SWCC_METHOD.None)
        End Function

#End Region


#Region "SWCC points from fitted parameters"

        ''' <summary>
        ''' Digitized Peltatra and Xing curve (log-spaced suctions from 0.01 to sig, the suction
        ''' where it reaches 0, in the caller's units) for the tangent constructions.
        ''' </summary>
        Private Sub DigitizeFX(ByVal a As Double, ByVal n As Double, ByVal m As Double, ByVal hr As Double, ByVal sig As Double, ByVal xs As List(Of Double), ByVal ys As List(Of Double))
            For i As Integer = 0 To 400
                Dim psi As Double = 10 ^ (-2 + (Log10(sig) + 2) * i / 400)
                xs.Add(psi)
                ys.Add(genu_1(psi, a, n, m, hr, sig))
            Next
        End Sub

        ''' <summary>Residual volumetric water content of a Peltatra and Xing curve (tangent construction).</summary>
        Public Function Determine_Theta_r(ByVal satVWC As Double, ByVal a As Double, ByVal n As Double, ByVal m As Double, ByVal hr As Double, ByVal sig As Double, Optional ByVal title As String = "") As Double
            Dim xs As New List(Of Double), ys As New List(Of Double)
            DigitizeFX(a, n, m, hr, sig, xs, ys)
            Dim aev, resSuction, resVWC, slope As Double
            If Not Determine_AirEntry_Generic(xs.Count, xs, ys, aev, resSuction, resVWC, slope) Then Return 0
            Return satVWC * genu_1(resSuction, a, n, m, hr, sig)
        End Function

        ''' <summary>
        ''' Air entry value of a Peltatra and Xing curve (tangent construction); mseopt receives
        ''' the tangent's slope (reduced water content per log10 cycle), sngError the reduced
        ''' residual water content and nPts the number of points digitized.
        ''' </summary>
        Public Function Determine_AirEntry(ByVal a As Double, ByVal n As Double, ByVal m As Double, ByVal hr As Double, ByVal sig As Double,
                                           Optional ByRef mseopt As Double = 0, Optional ByRef sngError As Double = 0, Optional ByRef nPts As Integer = 0,
                                           Optional ByVal aSoil As OneSoil = Nothing, Optional ByVal title As String = "") As Double
            Dim xs As New List(Of Double), ys As New List(Of Double)
            DigitizeFX(a, n, m, hr, sig, xs, ys)
            nPts = xs.Count
            Dim aev, resSuction, resVWC, slope As Double
            If Not Determine_AirEntry_Generic(xs.Count, xs, ys, aev, resSuction, resVWC, slope) Then Return 0
            mseopt = slope
            sngError = resVWC
            Return aev
        End Function

        ''' <summary>
        ''' Volumetric water content of a Peltatra and Xing curve reaching 0 at sig, at 1500 kPa
        ''' (wilting point; in psf for imperial units).
        ''' </summary>
        Public Function Determine_WiltingPoint(ByVal satVWC As Double, ByVal a As Double, ByVal n As Double, ByVal m As Double, ByVal hr As Double, ByVal sig As Double,
                                               Optional ByVal unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC) As Double
            Dim wp As Double = If(unitType = GeneralDEF.UNIT_TYPE.IMPERIAL, GeneralDEF.UNITS.ConvertUnits("stress", False, 1500.0), 1500.0)
            Return satVWC * genu_1(wp, a, n, m, hr, sig)
        End Function

        ''' <summary>Reduced Gitirana and Peltatra curve (psi_b, psi_res, S_res, a) fitted by Curve_Fit_15.</summary>
        Public Function genu_15(ByVal ms As Double, ByVal Yb As Double, ByVal Yres As Double, ByVal Sres As Double, ByVal agg As Double) As Double
            Return genu_15_vwc(ms, Yb, agg, Yres, Sres, 1.0)
        End Function

        Private Function Step15(ByVal p As Double, ByVal h As Double) As Double
            If h <> 0 AndAlso Not Double.IsNaN(h) Then Return h
            Return DERIV_STEP * Max(Abs(p), 0.000001)
        End Function

        ''' <summary>Negative forward difference of genu_15 in psi_b with step h.</summary>
        Public Function pYb(ByVal ms As Double, ByVal Yb As Double, ByVal Yres As Double, ByVal Sres As Double, ByVal agg As Double, ByVal h As Double) As Double
            Dim d As Double = Step15(Yb, h)
            Return -(genu_15(ms, Yb + d, Yres, Sres, agg) - genu_15(ms, Yb, Yres, Sres, agg)) / d
        End Function

        Public Function pYres(ByVal ms As Double, ByVal Yb As Double, ByVal Yres As Double, ByVal Sres As Double, ByVal agg As Double, ByVal h As Double) As Double
            Dim d As Double = Step15(Yres, h)
            Return -(genu_15(ms, Yb, Yres + d, Sres, agg) - genu_15(ms, Yb, Yres, Sres, agg)) / d
        End Function

        Public Function pSres(ByVal ms As Double, ByVal Yb As Double, ByVal Yres As Double, ByVal Sres As Double, ByVal agg As Double, ByVal h As Double) As Double
            Dim d As Double = Step15(Sres, h)
            Return -(genu_15(ms, Yb, Yres, Sres + d, agg) - genu_15(ms, Yb, Yres, Sres, agg)) / d
        End Function

        Public Function pagg(ByVal ms As Double, ByVal Yb As Double, ByVal Yres As Double, ByVal Sres As Double, ByVal agg As Double, ByVal h As Double) As Double
            Dim d As Double = Step15(agg, h)
            Return -(genu_15(ms, Yb, Yres, Sres, agg + d) - genu_15(ms, Yb, Yres, Sres, agg)) / d
        End Function

        ''' <summary>Stores the R² of the van Genuchten curve against the lab points as its error.</summary>
        Public Sub UpdateRSquaredSWCCVG(ByVal aSoil As OneSoil)
            If aSoil Is Nothing OrElse aSoil.SeepSoilVG Is Nothing Then Exit Sub
            Dim r2 As Double = RSquaredSWCC(SWCC.SWCC_METHOD.vanGenuchten, aSoil)
            If Validator.IsValidDouble(r2) Then aSoil.SeepSoilVG.error = r2
        End Sub

        ''' <summary>Stores the R² of the van Genuchten-Mualem curve against the lab points as its error.</summary>
        Public Sub UpdateRSquaredSWCCVGM(ByVal aSoil As OneSoil)
            If aSoil Is Nothing OrElse aSoil.SeepSoilVGM Is Nothing Then Exit Sub
            Dim r2 As Double = RSquaredSWCC(SWCC.SWCC_METHOD.vanGenuchtenAndMualem, aSoil)
            If Validator.IsValidDouble(r2) Then aSoil.SeepSoilVGM.error = r2
        End Sub

        ''' <summary>Stores the R² of the Gardner curve against the lab points as its error.</summary>
        Public Sub UpdateRSquaredSWCCG(ByVal aSoil As OneSoil)
            If aSoil Is Nothing OrElse aSoil.SeepSoilG Is Nothing Then Exit Sub
            Dim r2 As Double = RSquaredSWCC(SWCC.SWCC_METHOD.Gardner, aSoil)
            If Validator.IsValidDouble(r2) Then aSoil.SeepSoilG.error = r2
        End Sub

#End Region


#Region "Plots"

        ''' <summary>
        ''' Number of climate plots (Evaporation or AtBoundary, the types the default climate plots
        ''' use) of the boundary with the given index.
        ''' </summary>
        Public Function Get_BNIndex_Climate_PlotCount(ByVal plotList As IList, ByVal intBNIndex As Integer) As Integer
            If plotList Is Nothing Then Return 0
            Dim count As Integer = 0
            For Each aPlot As GeneralDEF.PLOT_SETTINGS In plotList
                If aPlot.DataSetIndex = intBNIndex AndAlso (aPlot.PlotType = GeneralDEF.PLOT_TYPES.Evaporation OrElse aPlot.PlotType = GeneralDEF.PLOT_TYPES.AtBoundary) Then count += 1
            Next
            Return count
        End Function

#End Region


#Region "Boundary nodes (BN index = region point key)"

        ''' <summary>Boundary name of the point with the given key (mesh point settings), or "".</summary>
        Public Function Get_BN(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal intBNIndex As Integer, Optional ByVal language As Object = Nothing) As String
            If svDataSource Is Nothing Then Return ""
            Dim mesh = svDataSource.GlobalModelSettings.FlexPDEMeshSettings
            If mesh Is Nothing OrElse Not mesh.PointHasBoundaryName(intBNIndex) Then Return ""
            Return mesh.AllPointSettings.ItemByKey(intBNIndex).BoundaryName
        End Function

        ''' <summary>The first region with a polygon point carrying the boundary name, or Nothing.</summary>
        Public Function Get_RegionFromBN(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal bnName As String, Optional ByVal language As Object = Nothing) As OneRegion
            If svDataSource Is Nothing OrElse String.IsNullOrEmpty(bnName) Then Return Nothing
            For Each aRegion As OneRegion In svDataSource.RegionInfoList
                For Each aPolygon As OneRegionPolygon In aRegion.PolygonList
                    For i As Integer = 0 To aPolygon.nVertex - 1
                        If Get_BN(svDataSource, aPolygon.pVertex(i).Key) = bnName Then Return aRegion
                    Next
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Climate data set index of the climate BC on the boundary node (on any surface in 3D).
        ''' False when no climate BC is applied there.
        ''' </summary>
        Public Function Get_CBCIndexFromBNIndex(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal intBNIndex As Integer, ByRef intCBCIndex As Integer) As Boolean
            intCBCIndex = -1
            If svDataSource Is Nothing Then Return False
            Dim nSurface As Integer = If(svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, svDataSource.SurfaceInfoList.Count, 1)
            For zz As Integer = 0 To nSurface - 1
                For Each BC As GeneralDEF.BC_FLUX_HEAT_CHEM In svDataSource.GetPointBC(softwareID, intBNIndex, zz)
                    If BC IsNot Nothing AndAlso BC.Index_CBC <> -1 Then
                        intCBCIndex = BC.Index_CBC
                        Return True
                    End If
                Next
            Next
            Return False
        End Function

#End Region


        ''' <summary>
        ''' Number of ChemFlux BCs of type FEHM_Injection_ChemFlux that inject the soil with this
        ''' key (BC_FLUX_HEAT_CHEM.MaterialID, read by GetMaterialName).
        ''' </summary>
        Public Function ChemFluxWR_BCUsageCount(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal soilKey As Integer) As Integer
            Dim bcList = svDataSource.BCs(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX)
            If bcList Is Nothing Then Return 0
            Return bcList.Where(Function(bc) bc IsNot Nothing AndAlso bc.MaterialID = soilKey AndAlso
                                    bc.BCUserType(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX) = SVSBCSettings.USER_BC_TYPE.FEHM_Injection_ChemFlux).Count()
        End Function

        ''' <summary>
        ''' True when a climate data set applied to a boundary (Climate.Get_SingleAppliedCBCcount,
        ''' SVFlux) includes evaporation (when blnEvap) and transpiration (when blnET).
        ''' </summary>
        Public Function Check_ClimateSVFLUXPresent(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal blnShowMsg As Boolean, ByVal blnEvap As Boolean, ByVal blnET As Boolean) As Boolean
            If svDataSource Is Nothing OrElse svDataSource.GlobalModelSettings.CBCList Is Nothing Then Return False
            For Each cbc As ClimateBC.Climate.CBC In svDataSource.GlobalModelSettings.CBCList
                If (Not blnEvap OrElse cbc.IncludeEvap) AndAlso (Not blnET OrElse cbc.IncludeET) AndAlso
                   ClimateBC.Climate.Get_SingleAppliedCBCcount(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, cbc.CBCIndex) > 0 Then Return True
            Next
            Return False
        End Function

        ''' <summary>True when the model shows a water table line (SYMENIAFrontEndModelSource.Has_WaterTableLine).</summary>
        Public Function ShowWaterTableLine(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Return svDataSource IsNot Nothing AndAlso svDataSource.Has_WaterTableLine()
        End Function

        ''' <summary>
        ''' True when water table / piezometric line number index (1-based) is applied to a region layer
        ''' in the current stage (REGION_STAGE_SETTINGS at StageIndexSelected); always True without stages.
        ''' </summary>
        Public Function IsWaterTableDisplayInCurrentStage(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal index As Integer, ByVal lineType As GeneralDEF.PIEZOLINE_TYPE) As Boolean
            If svDataSource.GlobalModelSettings.TotalStages() = 0 Then Return True
            Dim stageIndex As Integer = svDataSource.GlobalModelSettings.StageIndexSelected
            For Each rgn As OneRegion In svDataSource.RegionInfoList
                If rgn.LayerStageSettings Is Nothing Then Continue For
                For Each layerStages As List(Of GeneralDEF.REGION_STAGE_SETTINGS) In rgn.LayerStageSettings
                    If layerStages Is Nothing OrElse stageIndex >= layerStages.Count Then Continue For
                    If If(lineType = GeneralDEF.PIEZOLINE_TYPE.PIEZO_LINE, layerStages(stageIndex).piezoTableNum, layerStages(stageIndex).waterTableNum) = index Then Return True
                Next
            Next
            Return False
        End Function


        ''' <summary>True when every region soil has an SVHeat volumetric water content.</summary>
        Public Function Heat_CheckVWCPresent(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Return RegionSoils(svDataSource).TrueForAll(Function(s) s.SoilSettings_SVHeat IsNot Nothing AndAlso s.SoilSettings_SVHeat.Vwc.HasValue)
        End Function

        ''' <summary>True when every region soil has an unfrozen water (SFCC) method.</summary>
        Public Function Check_AllRegionSoilsHaveUSAT(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Return RegionSoils(svDataSource).TrueForAll(Function(s) s.SoilSettings_SVHeat IsNot Nothing AndAlso s.SoilSettings_SVHeat.SoilSFCCProperties IsNot Nothing AndAlso
                                                            s.SoilSettings_SVHeat.SoilSFCCProperties.SFCCMethod <> Materials.SVHeat.SFCC_METHOD.None)
        End Function

        ''' <summary>True when every region soil has a volumetric heat capacity formulation (type not 0).</summary>
        Public Function Check_AllRegionSoilsHaveVHC(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Return RegionSoils(svDataSource).TrueForAll(Function(s) s.SoilSettings_SVHeat IsNot Nothing AndAlso s.SoilSettings_SVHeat.SoilHCProperties IsNot Nothing AndAlso
                                                            CInt(s.SoilSettings_SVHeat.SoilHCProperties.HCMethod) <> 0)
        End Function

        ''' <summary>True when the heat capacity type of every region soil is not 0.</summary>
        Public Function Check_HCTypeNot0(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Return Check_AllRegionSoilsHaveVHC(svDataSource)
        End Function

        ''' <summary>True when every region soil has a specific gravity (air flow variables).</summary>
        Public Function Check_AirGsPresent(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Return Check_GsPresent(svDataSource)
        End Function


        ''' <summary>
        ''' True when a flux section of the model carries this name (the caption of its label,
        ''' FluxSectionLabelID), so region and boundary names stay apart from flux section names.
        ''' </summary>
        Public Function Check_FSNamePresent(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal strName As String) As Boolean
            If svDataSource Is Nothing OrElse svDataSource.OutputSettings Is Nothing OrElse svDataSource.OutputSettings.FluxSectionList Is Nothing OrElse
               svDataSource.ArtWorks Is Nothing OrElse svDataSource.ArtWorks.ArtTexts Is Nothing Then Return False
            Dim labelIDs As New List(Of Integer)
            For Each fs As OneFluxSection In svDataSource.OutputSettings.FluxSectionList
                labelIDs.Add(fs.FluxSectionLabelID)
            Next
            ' ArtTexts.ItemByKey would add a missing label, so the labels are searched instead.
            For Each art As SYMENIAArtWork.CADArtText In svDataSource.ArtWorks.ArtTexts
                If labelIDs.Contains(art.Key) AndAlso art.Caption = strName Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Drops from the variable lists of the output file plots (all of them when onePlot is
        ''' Nothing) the variables not valid for the model (Variables.IsValid_ForPlotTypeIndex). Only
        ''' the lists of the modules the model has are checked.
        ''' </summary>
        Public Sub Remove_OutputFileInvalidVariables(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal onePlot As GeneralDEF.PLOT_SETTINGS)
            If svDataSource Is Nothing OrElse svDataSource.OutputSettings Is Nothing OrElse svDataSource.OutputSettings.PlotSettingList Is Nothing Then Return
            For Each aPlot As GeneralDEF.PLOT_SETTINGS In svDataSource.OutputSettings.PlotSettingList
                If aPlot.PlotType <> GeneralDEF.PLOT_TYPES.Output_File OrElse (onePlot IsNot Nothing AndAlso aPlot IsNot onePlot) Then Continue For
                If svDataSource.HasSVFlux() Then aPlot.OutputVarListSVFlux = ValidOutputVariables(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, aPlot, aPlot.OutputVarListSVFlux)
                If svDataSource.HasChemFlux() Then aPlot.OutputVarListChemFlux = ValidOutputVariables(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, aPlot, aPlot.OutputVarListChemFlux)
                If svDataSource.HasSVHeat() Then aPlot.OutputVarListSVHeat = ValidOutputVariables(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, aPlot, aPlot.OutputVarListSVHeat)
                If svDataSource.HasSVAirFlow() Then aPlot.OutputVarListSVAirFlow = ValidOutputVariables(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, svDataSource, aPlot, aPlot.OutputVarListSVAirFlow)
                If svDataSource.HasSVSolid() Then aPlot.OutputVarListSVSolid = ValidOutputVariables(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, svDataSource, aPlot, aPlot.OutputVarListSVSolid)
                If svDataSource.HasSVSeismic() Then aPlot.OutputVarListSVSeismic = ValidOutputVariables(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, svDataSource, aPlot, aPlot.OutputVarListSVSeismic)
            Next
        End Sub

        ''' <summary>The comma separated names of strVars that are valid for the plot, in their order.</summary>
        Private Function ValidOutputVariables(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aPlot As GeneralDEF.PLOT_SETTINGS, ByVal strVars As String) As String
            If String.IsNullOrEmpty(strVars) Then Return strVars
            Return String.Join(",", strVars.Split(","c).Where(Function(v) v <> "" AndAlso Variables.IsValid_ForPlotTypeIndex(softwareID, svDataSource, aPlot.TypeIndex, aPlot.PlotType, v)))
        End Function

        ''' <summary>
        ''' Puts the region polygons of a 1D model on the strip of the 1D display (GetCenter1D ±
        ''' GetWidth1D / 2 across the model axis: X for a vertical, Y for a horizontal model). A vertex
        ''' keeps its side of the polygon's middle.
        ''' </summary>
        Public Sub Update1DModelCoord(ByVal svDataSource As SYMENIAFrontEndModelSource)
            If svDataSource Is Nothing OrElse svDataSource.RegionInfoList Is Nothing Then Return
            Dim blnV As Boolean = svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
            If Not blnV AndAlso svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then Return
            Dim low As Double = Math.Round(svDataSource.GetCenter1D() - svDataSource.GetWidth1D() / 2, 9)
            Dim high As Double = Math.Round(svDataSource.GetCenter1D() + svDataSource.GetWidth1D() / 2, 9)
            For Each aRegion As OneRegion In svDataSource.RegionInfoList
                If aRegion Is Nothing OrElse aRegion.PolygonList Is Nothing Then Continue For
                For Each poly As OneRegionPolygon In aRegion.PolygonList
                    If poly Is Nothing OrElse poly.pVertex Is Nothing OrElse poly.pVertex.Length = 0 Then Continue For
                    Dim across As Double() = poly.pVertex.Select(Function(v) If(blnV, v.X, v.Y)).ToArray()
                    Dim middle As Double = (across.Min() + across.Max()) / 2
                    For Each p As OneRegionPoint In poly.pVertex
                        Dim value As Double = If(If(blnV, p.X, p.Y) <= middle, low, high)
                        If blnV Then p.X = value Else p.Y = value
                    Next
                Next
            Next
        End Sub

        ''' <summary>
        ''' Stretches the flux section lines of a 1D model across the 1D strip (first vertex at the
        ''' low side, last at the high side), then lets net percolation sections follow the ground
        ''' surface (OneFluxSection.UpdateNetPercolationCoordinate).
        ''' </summary>
        Public Sub Update1DModelFluxLines(ByVal svDataSource As SYMENIAFrontEndModelSource)
            If svDataSource Is Nothing OrElse svDataSource.OutputSettings Is Nothing OrElse svDataSource.OutputSettings.FluxSectionList Is Nothing Then Return
            Dim blnV As Boolean = svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
            If Not blnV AndAlso svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then Return
            Dim low As Double = Math.Round(svDataSource.GetCenter1D() - svDataSource.GetWidth1D() / 2, 9)
            Dim high As Double = Math.Round(svDataSource.GetCenter1D() + svDataSource.GetWidth1D() / 2, 9)
            For Each fs As OneFluxSection In svDataSource.OutputSettings.FluxSectionList
                If fs.Polyline IsNot Nothing AndAlso fs.Polyline.pVertex IsNot Nothing AndAlso fs.Polyline.pVertex.Length >= 2 Then
                    Dim first As OneRegionPoint = fs.Polyline.pVertex(0)
                    Dim last As OneRegionPoint = fs.Polyline.pVertex(fs.Polyline.pVertex.Length - 1)
                    If blnV Then
                        first.X = low : last.X = high
                    Else
                        first.Y = low : last.Y = high
                    End If
                End If
                fs.UpdateNetPercolationCoordinate(svDataSource)
            Next
        End Sub

        ''' <summary>
        ''' Fills the GP solver time increments and iteration count with the stage defaults
        ''' (MODEL_STAGE_SETTINGs.SetDefaultTimeIncrements) for the model end time, and marks them set.
        ''' </summary>
        Public Sub SetDefaultTimeConvergenceSettings(ByVal svDataSource As SYMENIAFrontEndModelSource)
            Dim gp As SVSGPSolverSettings = svDataSource.GlobalModelSettings.GPSolverSettings
            If gp Is Nothing Then Return
            Dim blnTransient As Boolean = svDataSource.TransientProblem
            Dim duration As Double = 1.0
            If blnTransient AndAlso svDataSource.GlobalModelSettings.ModelSettings.EndTime > 0 Then duration = svDataSource.GlobalModelSettings.ModelSettings.EndTime
            Dim defaults As New GeneralDEF.MODEL_STAGE_SETTINGs()
            defaults.bSteady = svDataSource.HasSVFlux() AndAlso Not svDataSource.HasSVSolid() AndAlso Not blnTransient
            defaults.SetDefaultTimeIncrements(duration, blnTransient, svDataSource.HasSVSolid(), svDataSource.HasSVFlux(), svDataSource.HasSSR(), False)
            gp.InitialTimeIncrement = defaults.timeIncr
            gp.MinimumTimeIncrement = defaults.timeMin
            gp.MaximumTimeIncrement = defaults.timeMax
            gp.MaximumIteration = defaults.nIteration
            gp.TimeIncrementsSet = True
        End Sub

        ''' <summary>Number of plots of the software in the model's plot list.</summary>
        Public Function Get_PlotDefaultCount(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource) As Integer
            If svDataSource Is Nothing OrElse svDataSource.OutputSettings Is Nothing OrElse svDataSource.OutputSettings.PlotSettingList Is Nothing Then Return 0
            Return svDataSource.OutputSettings.PlotSettingList.Cast(Of GeneralDEF.PLOT_SETTINGS)().Count(Function(p) p.PlotSoftwareID = softwareID)
        End Function

        ''' <summary>
        ''' True when an SVFlux BC of the model is an excess pore-water pressure BC (constant,
        ''' expression or data) included in the stage intStage (any stage when below 0).
        ''' </summary>
        Public Function Check_ExcessPWPBCPresent(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal blnShowMsg As Boolean, ByVal intStage As Integer) As Boolean
            Dim bcList = svDataSource.BCs(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX)
            If bcList Is Nothing Then Return False
            Dim excess As SVSBCSettings.USER_BC_TYPE() = {SVSBCSettings.USER_BC_TYPE.Excess_Pore_Pressure_Constant, SVSBCSettings.USER_BC_TYPE.Excess_Pore_Pressure_Expression, SVSBCSettings.USER_BC_TYPE.Excess_Pore_Pressure_Data}
            For Each bc As GeneralDEF.BC_FLUX_HEAT_CHEM In bcList
                If bc Is Nothing OrElse Not excess.Contains(bc(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX)) Then Continue For
                Dim stages As List(Of Boolean) = bc.IncludeInStagesList
                If intStage < 0 OrElse intStage >= stages.Count OrElse stages(intStage) Then
                    If blnShowMsg Then MessageBox.Show(GlobalSettings.Language.Translate("An excess pore-water pressure boundary condition is present.", Nothing, Nothing, Nothing, Nothing, Nothing), "SVFlux", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Step numbers 1 to n of the plot's output, one for each requested output time
        ''' (PLOT_SETTINGS.RequestedTimeList); the result files of a plot are numbered by them.
        ''' </summary>
        Public Sub Get_StepArray(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel, ByVal aPlot As GeneralDEF.PLOT_SETTINGS, ByRef stepArray As ArrayList)
            If stepArray Is Nothing Then stepArray = New ArrayList
            stepArray.Clear()
            If objSYMENIAModel Is Nothing OrElse aPlot Is Nothing Then Return
            Dim n As Integer = aPlot.RequestedTimeList(objSYMENIAModel.svFEModelDataSource).Count
            For i As Integer = 1 To n
                stepArray.Add(i)
            Next
        End Sub

        ''' <summary>
        ''' Zero based column of the plot in the text file of its plot group (plots of one group
        ''' write one file, in list order); 0 for a plot without a group, −1 when not in the list.
        ''' </summary>
        Public Function Get_ColumnIndexGroupPlot(ByVal plotList As ArrayList, ByVal aPlot As GeneralDEF.PLOT_SETTINGS, ByVal svDataSource As SYMENIAFrontEndModelSource) As Integer
            If plotList Is Nothing OrElse aPlot Is Nothing OrElse Not plotList.Contains(aPlot) Then Return -1
            If String.IsNullOrEmpty(aPlot.PlotGroup) Then Return 0
            Dim column As Integer = 0
            For Each p As GeneralDEF.PLOT_SETTINGS In plotList
                If p Is aPlot Then Exit For
                If p.PlotGroup = aPlot.PlotGroup Then column += 1
            Next
            Return column
        End Function

        ''' <summary>
        ''' Completes a soil made with New OneSoil(svDataSource): the seepage settings of its SVFlux
        ''' material type, the SVSolid and SVSeismic objects of the modules the model has.
        ''' </summary>
        Public Function NewSoilSetup(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As OneSoil) As Boolean
            If svDataSource Is Nothing OrElse aSoil Is Nothing Then Return False
            If aSoil.SoilSettings_SVFlux IsNot Nothing Then aSoil.InitilizeSoil_SVFluxObject()
            If svDataSource.HasSVSolid() Then aSoil.InitilizeSoil_SolidObject()
            If svDataSource.HasSVSeismic() Then aSoil.InitilizeSoil_SeismicObject()
            Return True
        End Function

        ''' <summary>
        ''' Adds to files the input files the model's initial conditions import (absolute path, else
        ''' in the model folder, else in the source files folder) that exist. The model file itself
        ''' (and its .svt) the caller adds.
        ''' </summary>
        Public Sub Get_ICFilesForEmail(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal modelFolder As String, ByRef files As ArrayList)
            If files Is Nothing Then files = New ArrayList
            If svDataSource Is Nothing OrElse svDataSource.InitialConditionSettings Is Nothing Then Return
            For Each theIC As SYMENIAInitialConditions.INITIAL_CONDITIONS In svDataSource.InitialConditionSettings.InitialConditionList
                If theIC Is Nothing OrElse Not SYMENIAInitialConditions.ICTypeRequiresInputFile(theIC.ICType) Then Continue For
                Dim candidates As New List(Of String)
                If Not String.IsNullOrEmpty(theIC.ICAbsolutePath) Then candidates.Add(theIC.ICAbsolutePath)
                If Not String.IsNullOrEmpty(theIC.ICFile_New) Then
                    candidates.Add(IO.Path.Combine(modelFolder, theIC.ICFile_New))
                    candidates.Add(svDataSource.GlobalModelSettings.Source_Files_Path & theIC.ICFile_New)
                End If
                Dim found As String = candidates.FirstOrDefault(Function(f) IO.File.Exists(f))
                If found IsNot Nothing AndAlso Not files.Contains(found) Then files.Add(found)
            Next
        End Sub

        ''' <summary>
        ''' True when the input file needs relinking: its copy in the result files folder
        ''' (Result_Files_Path &amp; strLocalFile) is missing, or the original file it was copied from is
        ''' newer than the copy. Tells the user where to relink unless blnBatchRun or not blnShowMsg.
        ''' </summary>
        Public Function NeedToReLink(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal strOriginalFile As String, ByVal strLocalFile As String, ByVal strFileDescription As String,
                                     ByVal strDialogLocation As String, ByVal blnBatchRun As Boolean, ByVal blnShowMsg As Boolean) As Boolean
            If String.IsNullOrEmpty(strLocalFile) Then Return False
            Dim localPath As String = svDataSource.GlobalModelSettings.Result_Files_Path & strLocalFile
            Dim strMsg As String = ""
            If Not IO.File.Exists(localPath) Then
                strMsg = "TR_LocalInputFileHasBeenRemoved"
            ElseIf Not String.IsNullOrEmpty(strOriginalFile) AndAlso IO.File.Exists(strOriginalFile) AndAlso
                   IO.File.GetLastWriteTime(strOriginalFile) > IO.File.GetLastWriteTime(localPath) Then
                strMsg = "TR_OriginalInputFileHasBeenModifiedRelinkItNow"
            Else
                Return False
            End If
            If blnShowMsg AndAlso Not blnBatchRun Then
                MessageBox.Show(GlobalSettings.Language.Translate(strMsg) & Environment.NewLine & Environment.NewLine & localPath & Environment.NewLine & Environment.NewLine &
                                strFileDescription & ": " & strDialogLocation, "Project: " & svDataSource.ProjectID & " Model: " & svDataSource.ModelID & " Check Input File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return True
        End Function

        ''' <summary>
        ''' True when the header of the TRN or TBL file (the lines up to its "data" line) names the
        ''' variable strVariable (case ignored). Says so when it does not and blnShowMsg is set.
        ''' </summary>
        Public Function CheckInputFileVariableandUnitsTRNorTBL(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal strFile As String, ByVal strFilter As String, ByVal strVariable As String,
                                                               ByVal blnShowMsg As Boolean, ByVal blnCheckUnits As Boolean) As Boolean
            Dim blnFound As Boolean = False
            If IO.File.Exists(strFile) Then
                Using reader As New IO.StreamReader(strFile)
                    Do While reader.Peek() > -1 AndAlso Not blnFound
                        Dim strLine As String = reader.ReadLine().Trim()
                        Dim tokens As String() = strLine.Split(New Char() {" "c, ControlChars.Tab, ","c, "="c, "{"c, "}"c, "("c, ")"c, """"c, "'"c, ":"c}, StringSplitOptions.RemoveEmptyEntries)
                        blnFound = tokens.Any(Function(t) String.Equals(t, strVariable, StringComparison.OrdinalIgnoreCase))
                        If tokens.Length > 0 AndAlso tokens(0).ToLower() = "data" Then Exit Do
                    Loop
                End Using
            End If
            If Not blnFound AndAlso blnShowMsg Then
                MessageBox.Show(GlobalSettings.Language.Translate("TheVariable'{param1}'IsNotAvailableForThisModel{param2}", strVariable, " (" & strFile & ")"), strFilter, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Return blnFound
        End Function

        ''' <summary>
        ''' True when every unsaturated region soil (SVFlux material type UNSATURATED) has an SWCC
        ''' method and a saturated volumetric water content.
        ''' </summary>
        Public Function Check_UnsatSoilsWithCompleteData(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Return RegionSoils(svDataSource).TrueForAll(Function(s) s.SoilSettings_SVFlux Is Nothing OrElse s.SoilSettings_SVFlux.MaterialType <> SEEP_MATERIAL_TYPE.UNSATURATED OrElse
                                                            (s.SoilSettings_SVFlux.swccMethod <> SWCC.SWCC_METHOD.None AndAlso s.SoilSettings_General IsNot Nothing AndAlso s.SoilSettings_General.IssatVWCValid()))
        End Function

        ''' <summary>
        ''' A new region with no material (soil index −1): in 3D one layer per pair of surfaces of
        ''' surfaceList, each present; under the model's water table when the model has one.
        ''' </summary>
        Public Function CreateOneNewRegion(ByVal regionID As Integer, ByVal regionName As String, ByVal systemType As GeneralDEF.SYSTEM_TYPE, ByVal surfaceList As IList,
                                           ByVal processList As ArrayList, ByVal waterTableList As ArrayList) As OneRegion
            Dim oRegion As New OneRegion
            oRegion.RegionID = regionID
            oRegion.RegionName = regionName
            oRegion.RegionSoilIndex = -1
            If systemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Dim nLayers As Integer = If(surfaceList Is Nothing, 1, Math.Max(1, surfaceList.Count - 1))
                oRegion.RegionLayerSoilIndex = Enumerable.Repeat(-1, nLayers).ToList()
                oRegion.LimitedLayers = Enumerable.Repeat(True, nLayers).ToList()
            End If
            If waterTableList IsNot Nothing AndAlso waterTableList.Count > 0 Then oRegion.SetWaterPiezoType(GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE)
            Return oRegion
        End Function

        ''' <summary>
        ''' Converts the model in place as createAs names. Only THREED_VERTICALSLICE_TO_2D is done: the
        ''' regions are cut by ColumnSlicer along the vertical plane whose plan trace is
        ''' y = slope * x + intercept (the SOLROTOR child's plane when there is one, so the 2D
        ''' coordinates match its local transform) and replace the region list, and the 2D geometry
        ''' is rebuilt from them. The cut uses NumSliceColumns columns when slicing by columns and
        ''' otherwise only the region crossings.
        ''' </summary>
        Public Sub Convert_SystemType(ByVal model As SYMENIA.Model.LanroRenModel, ByVal createAs As GeneralDEF.CREATEAS, ByVal slope As Double, ByVal intercept As Double,
                                      ByVal newDimension As Integer, ByVal ptIn As ArrayList, ByVal outputPath As String, ByVal sliceByColumns As Boolean, ByVal inPlace As Boolean)
            If createAs <> GeneralDEF.CREATEAS.THREED_VERTICALSLICE_TO_2D Then Return
            Dim ds As SYMENIAFrontEndModelSource = model.svFEModelDataSource
            Dim plane As New SYMENIA.CalroTec.Geometry.Plane3d(New SYMENIA.CalroTec.Geometry.Vector3d(0, intercept, 0), New SYMENIA.CalroTec.Geometry.Vector3d(-slope, 1, 0).Normalize())
            If ds.SolrotorChildInfo IsNot Nothing Then plane = ds.SolrotorChildInfo.Plane
            Dim numColumns As Integer = If(sliceByColumns AndAlso ds.GlobalModelSettings.SolrotorSettings IsNot Nothing, ds.GlobalModelSettings.SolrotorSettings.NumSliceColumns, 1)
            Dim regions = New SYMENIA.CalroTec.Algorithms.ColumnSlicer(ds, plane, numColumns).CalculateRegions()
            ds.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
            ds.RegionInfoList = New ArrayList(regions)
            ' the 2D model gets its own slope data, as a new 2D model does
            If ds.slpSlope2D Is Nothing Then ds.slpSlope2D = New EvneRa.S2D.Model.Slope2D()
            ds.RecalculateGeometry()
        End Sub

        ''' <summary>The CREATEAS conversion from one system type to another; NONE when there is none.</summary>
        Public Function GetCreateAsOption(ByVal theOldSystem As GeneralDEF.SYSTEM_TYPE, ByVal theNewSystem As GeneralDEF.SYSTEM_TYPE) As GeneralDEF.CREATEAS
            Dim V As GeneralDEF.SYSTEM_TYPE = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
            Dim H As GeneralDEF.SYSTEM_TYPE = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
            Dim D2 As GeneralDEF.SYSTEM_TYPE = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
            Dim AX As GeneralDEF.SYSTEM_TYPE = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
            Dim PL As GeneralDEF.SYSTEM_TYPE = GeneralDEF.SYSTEM_TYPE.PLAN_2D
            Dim D3 As GeneralDEF.SYSTEM_TYPE = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
            Dim table As New List(Of Tuple(Of GeneralDEF.SYSTEM_TYPE, GeneralDEF.SYSTEM_TYPE, GeneralDEF.CREATEAS)) From {
                Tuple.Create(V, D2, GeneralDEF.CREATEAS.ONEDVERTICAL_TO_2D), Tuple.Create(H, D2, GeneralDEF.CREATEAS.ONEDHORIZONTAL_TO_2D),
                Tuple.Create(V, AX, GeneralDEF.CREATEAS.ONEDVERTICAL_TO_AXISYMMETRIC), Tuple.Create(H, AX, GeneralDEF.CREATEAS.ONEDHORIZONTAL_TO_AXISYMMETRIC),
                Tuple.Create(H, PL, GeneralDEF.CREATEAS.ONEDHORIZONTAL_TO_PLAN), Tuple.Create(H, D3, GeneralDEF.CREATEAS.ONEDHORIZONTAL_TO_3D),
                Tuple.Create(V, D3, GeneralDEF.CREATEAS.ONEDVERTICAL_TO_3D), Tuple.Create(D2, D3, GeneralDEF.CREATEAS.TWOD_TO_3D),
                Tuple.Create(AX, D3, GeneralDEF.CREATEAS.AXISYMMETRIC_TO_3D), Tuple.Create(PL, D3, GeneralDEF.CREATEAS.PLAN_TO_3D),
                Tuple.Create(D3, D2, GeneralDEF.CREATEAS.THREED_VERTICALSLICE_TO_2D), Tuple.Create(D3, PL, GeneralDEF.CREATEAS.THREED_HORIZONTALSLICE_TO_PLAN),
                Tuple.Create(D3, AX, GeneralDEF.CREATEAS.THREED_TO_AXISYMMETRIC), Tuple.Create(D3, V, GeneralDEF.CREATEAS.THREED_TO_1DVERTICAL),
                Tuple.Create(D3, H, GeneralDEF.CREATEAS.THREED_TO_1DHORIZONTAL), Tuple.Create(AX, V, GeneralDEF.CREATEAS.AXISYMMETRIC_TO_1DVERTICAL),
                Tuple.Create(AX, H, GeneralDEF.CREATEAS.AXISYMMETRIC_TO_1DHORIZONTAL), Tuple.Create(PL, H, GeneralDEF.CREATEAS.PLAN_TO_1DHORIZONTAL),
                Tuple.Create(D2, H, GeneralDEF.CREATEAS.TWOD_TO_1DHORIZONTAL), Tuple.Create(D2, V, GeneralDEF.CREATEAS.TWOD_TO_1DVERTICAL),
                Tuple.Create(D2, AX, GeneralDEF.CREATEAS.TWOD_TO_AXISYMMETRIC), Tuple.Create(AX, D2, GeneralDEF.CREATEAS.AXISYMMETRIC_TO_2D)}
            For Each t In table
                If t.Item1 = theOldSystem AndAlso t.Item2 = theNewSystem Then Return t.Item3
            Next
            Return GeneralDEF.CREATEAS.NONE
        End Function

    End Module
End Namespace
