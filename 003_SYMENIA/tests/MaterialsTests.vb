Imports Xunit
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SVSFEModels.ClimateBC

Public Class MaterialsTests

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
        Assert.True(GeneralCode.Get_Theta_S(soil, False, thetaS))
        Assert.True(GeneralCode.Find_Param(SWCC.SWCC_METHOD.PeltatraAndXing, soil, -1, False, a, n, m, hr))
        ' At ψ = a: θs · C(a) / ln(e + 1)^m, C(a) = 1 − ln(1 + a/hr)/ln(1 + 10^6/hr).
        Dim expected As Double = 0.4 * (1 - Math.Log(1 + 10.0 / 3000.0) / Math.Log(1 + 1000000.0 / 3000.0)) / Math.Log(Math.E + 1)
        Assert.Equal(expected, GeneralCode.genu_vwc(10.0, a, n, m, hr, 1000000.0, SWCC.SWCC_METHOD.PeltatraAndXing, thetaS), 10)
        ' The same curve as the thermal fit code's own equation.
        Assert.Equal(ThermalHelper.genu_1(10.0, a, n, m, hr) * thetaS, GeneralCode.genu_vwc(10.0, a, n, m, hr, 1000000.0, SWCC.SWCC_METHOD.PeltatraAndXing, thetaS), 12)
    End Sub

    <Fact>
    Public Sub MissingSaturationOrParametersAreReported()
        Dim soil As OneSoil = SoilWithPeltatraFit()
        Dim a, thetaS As Double
        soil.SeepSoilFX.af = Double.NaN
        Assert.False(GeneralCode.Find_Param(SWCC.SWCC_METHOD.PeltatraAndXing, soil, -1, False, a))
        Assert.False(GeneralCode.Find_Param(SWCC.SWCC_METHOD.vanGenuchten, soil, -1, False, a))
        soil.SoilSettings_General = Nothing ' assigning 0 to satVWC stores the 0.5 default
        Assert.False(GeneralCode.Get_Theta_S(soil, False, thetaS))
    End Sub

    <Fact>
    Public Sub FitQualityOfAPerfectAndOfAShiftedCurve()
        Dim x As New List(Of Double) From {1, 10, 100, 1000}
        Dim y As New List(Of Double) From {0.4, 0.35, 0.2, 0.1}
        Assert.Equal(1.0, GeneralCode.RSquared_LabData(4, x, y, 0.4, 4, x, y, -1), 12)
        Dim shifted As List(Of Double) = y.ConvertAll(Function(v) v + 0.01)
        Assert.Equal(4 * 0.0001, GeneralCode.Squared_Residual(4, 4, x, shifted, x, y, -1), 12)
        ' Between two curve points the curve is read linearly in log10(suction).
        Assert.Equal(0.275, GeneralCode.Squared_Residual(2, 1, New List(Of Double) From {10, 100}, New List(Of Double) From {0.35, 0.2},
                                                         New List(Of Double) From {Math.Sqrt(1000)}, New List(Of Double) From {0}, -1) ^ 0.5, 12)
    End Sub

    <Fact>
    Public Sub VolumeMassRelations()
        ' Gs 2.7, e 0.8: θ 0.3 ↔ w = 0.3·1.8/2.7 = 0.2, S = w·Gs/e = 0.675.
        Dim w As Double = GeneralCode.VWCConvert2GWC(0.3, 2.7, 0.8)
        Assert.Equal(0.2, w, 12)
        Assert.Equal(0.3, GeneralCode.GWCConvert2VWC(w, 2.7, 0.8), 12)
        Assert.Equal(0.675, GeneralCode.GWCConvert2Satruation(w, 2.7, 0.8), 12)
    End Sub

    <Fact>
    Public Sub TwoSlopeCompressionRelation()
        ' eo 1.0 up to 10 kPa, Cs 0.05 up to 100 kPa, then Cc 0.4.
        Assert.Equal(1.0, GeneralCode.genu_Two(5, 1.0, 0.4, 0.05, 100, 10), 12)
        Assert.Equal(0.95, GeneralCode.genu_Two(100, 1.0, 0.4, 0.05, 100, 10), 12)
        Assert.Equal(0.55, GeneralCode.genu_Two(1000, 1.0, 0.4, 0.05, 100, 10), 12)
    End Sub

    <Fact>
    Public Sub ThermalDataSourceNamesIncludeTheLabDataSourceOfTheFit()
        Dim th As New Thermal(Guid.NewGuid(), "S1")
        Assert.Equal(Thermal.PELTATRA_FIT_SOURCE.EXPERIMENTAL, th.Thermal_Data_Source)
        Assert.Equal("Laboratory Data", ThermalHelper.GetThermalSourceName(Thermal.PELTATRA_FIT_SOURCE.USER))
        Assert.Equal("Johansen PTF", ThermalHelper.GetThermalMethodTitle(Thermal.THERMAL_METHOD.JOHANSEN))
    End Sub

    <Fact>
    Public Sub ClimateSeriesElementsExposeTheirTime()
        Dim record As New Climate.FBC_DATA With {.time = 2.0, .flux = 0.5F}
        Dim element As Climate.ClimateTimeSeriesElementBasic = record
        Assert.Equal(2.0, element.ElementTime)
        Assert.Equal("(2, 0.5)", New Climate.ClimateTimeSeriesElementBasicFormatter().Format(record))
    End Sub
End Class
