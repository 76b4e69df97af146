' Builds chart series for soil phase-relationship plots. Each getXGraphData method clears the
' supplied template and data store, adds the sample's own point, then adds a family of
' constant-saturation curves plotted against water content. The dry-density plot also adds curves
' for a stepped range of fixed densities. The constructor copies values from a OneSoil, scales
' fractions to percent and calls Initialize, which sets axis titles and then runs setMargin to
' derive the ranges the curves are drawn over. Every graph method reads only the fields set at
' construction.
Imports SYMENIA.View.SYMENIAGraphTemplate
Namespace SVSFEModels.Materials
Public Class VMGraphs
    Public Shared Density_of_water As Single = 1000
    ''' <summary>
    ''' Water density for this soil's unit system, read by the dry-density curves,
    ''' getWaterContentSat and the dry-density axis in setMargin.
    ''' </summary>
    Private InstanceDensityOfWater As Single = 1000

    Public Saturation As Single
    Public VWC As Single
    ''' <summary>
    ''' Porosity and water content are held in percent because the constructor multiplies them by
    ''' 100; void ratio and densities keep their source scale.
    ''' </summary>
    Public Porosity As Single
    Public VoidRatio As Single
    Public WaterContent As Single
    Public DryDensity As Single
    Public SpecificGravity As Single
    Public TotalDensity As Single
    Public TotalUnitWeight As Single

    ''' <summary>
    ''' Axis titles, filled in by Initialize.
    ''' </summary>
    Public NmWaterContent As String
    Public NmDryDensity As String
    Public NmPorosity As String
    Public NmVoidRatio As String

    ''' <summary>
    ''' Axis ranges computed by setMargin; water contents are in percent and densities are in the
    ''' soil's own unit.
    ''' </summary>
    Public MaxWaterContent As Single
    Public MinWaterContent As Single
    Public MaxDryDensity As Single
    Public MinDryDensity As Single
    Public MaxPorosity As Single
    Public MinPorosity As Single
    Public MaxVoidRatio As Single
    Public MinVoidRatio As Single


    ''' <summary>
    ''' Bitumen-mix values, which keep their zero default unless the soil has validated bitumen
    ''' data. Contents are in percent; ratios and specific gravities are stored as given.
    ''' </summary>
    Public FineVoidRatio As Single
    Public FineContent As Single
    Public SandContent As Single
    Public FineBitumenVoidRatio As Single
    Public SandFineRatio As Single
    Public FineBitumenContent As Single
    Public SpecificGravityWater As Single
    Public SpecificGravityFineBitumen As Single
    Public SpecificGravityFine As Single

    Public MaxFineContent As Single
    Public MinFineContent As Single
    Public MaxSandContent As Single
    Public MinSandContent As Single

    Public MaxSandFineRatio As Single

    Public MinSandFineRatio As Single

    Public NmFineContent As String
    Public NmSandContent As String
    Public NmSandFineRatio As String

    Dim CurrentSoil As OneSoil

    ''' <summary>
    ''' Colours for the six constant-saturation curves (S = 100, 80, 60, 40, 20 and 5%). They are
    ''' indexed with Mod, so any extra curve wraps to the start.
    ''' </summary>
    Dim colorMap1 As SERIES_COLOR_SOURCE() = {SERIES_COLOR_SOURCE.FORCE_RED, SERIES_COLOR_SOURCE.FORCE_ORANGE, SERIES_COLOR_SOURCE.FORCE_GREEN, SERIES_COLOR_SOURCE.FORCE_DARK_RED, SERIES_COLOR_SOURCE.FORCE_BLUE, SERIES_COLOR_SOURCE.FORCE_DARK_BLUE}
    ''' <summary>
    ''' Colours for the fixed-density curves of the dry-density plot. The last colour appears twice,
    ''' and Mod wraps the index once more than six curves are drawn.
    ''' </summary>
    Dim colorMap2 As SERIES_COLOR_SOURCE() = {SERIES_COLOR_SOURCE.FORCE_BLACK, SERIES_COLOR_SOURCE.FORCE_MIDNIGHT_BLUE, SERIES_COLOR_SOURCE.FORCE_DARK_GOLDENROD, SERIES_COLOR_SOURCE.FORCE_DARK_KHAKI, SERIES_COLOR_SOURCE.FORCE_TAN, SERIES_COLOR_SOURCE.FORCE_TAN}

    Sub New(aSoil As OneSoil)
        ' Set before Initialize, which scales the dry-density axis by it. The Shared field is
        ' still updated, but this instance's curves use their own copy.
        InstanceDensityOfWater = GeneralDEF.UNITS.GetDEFWaterDensity(aSoil.SoilUnit)
        Density_of_water = InstanceDensityOfWater
        CurrentSoil = aSoil

        Saturation = aSoil.SoilSettings_General.Saturation
        VWC = aSoil.SoilSettings_General.VolumetricWaterContent

        ' Porosity comes from the saturated volumetric water content, scaled to percent to match
        ' the 0–100 porosity axis.
        Porosity = aSoil.SoilSettings_General.satVWC * 100
        VoidRatio = aSoil.SoilSettings_General.VoidRatio
        WaterContent = aSoil.SoilSettings_General.WaterContent * 100
        DryDensity = aSoil.SoilSettings_General.DryDensity
        SpecificGravity = aSoil.SoilSettings_General.SpecificGravity
        TotalDensity = aSoil.SoilSettings_General.TotalDensity
        TotalUnitWeight = aSoil.SoilSettings_General.UnitWeight

        ' AndAlso stops at the first failed test, so a missing Bitumen object is never read.
        If (aSoil.Bitumen IsNot Nothing) AndAlso (aSoil.Bitumen.Validated = True) Then
            FineVoidRatio = Convert.ToSingle(aSoil.Bitumen.FineVoidRatio)
            FineContent = 100.0F * Convert.ToSingle(aSoil.Bitumen.FineContent)
            SandContent = 100.0F * Convert.ToSingle(aSoil.Bitumen.SandContent)
            FineBitumenVoidRatio = Convert.ToSingle(aSoil.Bitumen.FineBitumenVoidRatio)
            SpecificGravityFineBitumen = Convert.ToSingle(aSoil.Bitumen.SpecificGravityFineBitumen)
            SandFineRatio = Convert.ToSingle(aSoil.Bitumen.SandFineRatio)
            FineBitumenContent = 100.0F * Convert.ToSingle(aSoil.Bitumen.FineBitumenContent)
            SpecificGravityWater = Convert.ToSingle(aSoil.Bitumen.SpecificGravityWater)
            SpecificGravityFine = Convert.ToSingle(aSoil.Bitumen.SpecificGravityFine)
        End If
        ' Must come last, because setMargin inside Initialize reads every field assigned above.
        Initialize()
    End Sub

    Sub Initialize()
        NmWaterContent = "Water content, w (%)"

        ' Any unit other than METRIC gets the lb/ft³ title.
        If (CurrentSoil.SoilUnit = GeneralDEF.UNIT_TYPE.METRIC) Then
            NmDryDensity = "Dry density, ρd (kg/m³)"
        Else : NmDryDensity = "Dry density, ρd (lb/ft³)"
        End If

        NmPorosity = "Porosity, n"

        NmVoidRatio = "Void ratio, e"

        NmFineContent = "Fine content, f (%)"
        NmSandContent = "Sand content, sd (%)"

        NmSandFineRatio = "Sand fine ratio, SFR (%)"
        setMargin()
    End Sub


    ''' <summary>
    ''' Plots dry density against water content. It draws the soil point, six constant-saturation
    ''' curves ρd = Gs·S·ρw/(S + Gs·w), then curves for fixed densities stepped down from
    ''' MaxDryDensity. Example: Gs = 2.65, ρw = 1000, S = 1 and w = 0.20 give 2650/1.53 ≈ 1732.
    ''' </summary>
    Public Sub getDensityGraphData(ByVal theChartTemplate As View.SYMENIAGraphTemplate, ByVal theChartData As SYMENIAGraphDataD)
        Try
            If theChartTemplate Is Nothing Then Return
            ' Both the template and the data store are cleared first. Every series below is then
            ' added as data, definition and label in that order, which keeps the two in step.
            theChartTemplate.ClearSeries()
            theChartData.clear()

            Dim w, rhod, slope, s, w1, rhod1 As Single
            Dim xVals As New List(Of Double)
            Dim yVals As New List(Of Double)
            Dim lIdx As Integer = 0

            Dim cT As Integer = 100

            w = WaterContent
            rhod = DryDensity

            xVals.Add(w)
            yVals.Add(rhod)

            theChartData.AddASeries(xVals, yVals)
            theChartTemplate.AddSeriesDefinition(171, 398, SERIES_DISPLAY_TYPE.POINTS, SERIES_COLOR_SOURCE.FORCE_RED)
            theChartTemplate.AddSeriesLabel("Soil", SERIES_LABEL_LOCATION.HEAD, True)

            ' Saturation steps through 100, 80, 60, 40, 20 and 0. The zero step is drawn with
            ' slope 0.05 and labelled S = 5%, so S + Gs·w never becomes 0/0 at w = 0.
            s = 100

            Do
                '################ Constant Saturation
                xVals = New List(Of Double)
                yVals = New List(Of Double)

                If s = 0 Then
                    slope = 0.05
                Else : slope = s / 100
                End If

                ' A Single loop stepping 0.1 percent gives about ten points per percent, roughly
                ' 501 for a 0–50 range. Accumulated rounding can shift or drop the last point.
                For w1 = MinWaterContent To MaxWaterContent Step 0.1
                    xVals.Add(w1)
                    w = w1 / 100
                    rhod1 = SpecificGravity * slope * InstanceDensityOfWater / (slope + SpecificGravity * w)
                    yVals.Add(rhod1)
                Next w1

                theChartData.AddASeries(xVals, yVals)
                theChartTemplate.AddSeriesDefinition(171, 400, SERIES_DISPLAY_TYPE.LINE, colorMap1(lIdx Mod colorMap1.Length))
                theChartTemplate.AddSeriesLabel("S = " & CInt(slope * 100) & "%", SERIES_LABEL_LOCATION.HEAD, True)
                lIdx = lIdx + 1

                s = s - 20
            Loop While s >= 0

            '########################### Constant Porosity
            lIdx = 0
            ' Spacing between the fixed-density curves: 300 in metric, scaled by the same density
            ' factor setMargin uses for imperial soils.
            Dim units_term As Single = 300.0F
            If CurrentSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                units_term *= 62.473E-3F 'density conversion value
            End If
            ' Walks down from one step below MaxDryDensity and stops before passing MinDryDensity.
            ' Example: Max 2700 and Min 700 give curves at 2400, 2100, 1800, 1500, 1200 and 900.
            For rhod = MaxDryDensity - units_term To MinDryDensity Step -units_term
                Dim wSat, dW, wMax As Single
                xVals = New List(Of Double)
                yVals = New List(Of Double)

                ' wSat is the water content, as a fraction, at which this density is reached at
                ' full saturation. The curve is cut there when wSat falls inside the plotted
                ' range; otherwise it spans the whole axis. Either way the range is split into cT
                ' = 100 intervals.
                wSat = getWaterContentSat(rhod)
                If wSat > 0 AndAlso wSat < MaxWaterContent / 100 Then
                    dW = (wSat * 100 - MinWaterContent) / cT
                    wMax = wSat * 100
                Else
                    dW = (MaxWaterContent - MinWaterContent) / cT
                    wMax = MaxWaterContent
                End If

                For w = MinWaterContent To wMax Step dW

                    w1 = w / 100
                    ' s is reused here as the y value: the fixed loop density divided by (1 + w).
                    ' Example: 2100 at w = 0.20 gives 1750.
                    s = rhod / (w1 + 1)

                    xVals.Add(w)
                    yVals.Add(s)

                Next w

                theChartData.AddASeries(xVals, yVals)
                theChartTemplate.AddSeriesDefinition(124, 400, SERIES_DISPLAY_TYPE.LINE, colorMap2(lIdx Mod colorMap2.Length))
                theChartTemplate.AddSeriesLabel("pt =" & FormatNumber(rhod, 1), SERIES_LABEL_LOCATION.HEAD, True)

                lIdx = lIdx + 1
            Next rhod

        Catch ex As Exception
            ' Any failure is shown to the user and the method returns; series added before the
            ' failure stay on the chart.
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("TR_Help", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Plots porosity in percent from n = Gs·w/(S + Gs·w), written as 100/(S/(Gs·w) + 1). Example:
    ''' Gs = 2.65, w = 0.20 and S = 1 give 100/(1/0.53 + 1) ≈ 34.6%.
    ''' </summary>
    Public Sub getPorosityGraphData(ByVal theChartTemplate As View.SYMENIAGraphTemplate, ByVal theChartData As SYMENIAGraphDataD)
        Try
            If theChartTemplate Is Nothing Then Return
            theChartTemplate.ClearSeries()
            theChartData.clear()

            Dim w, soilPorosity, slope, s, w1, porosity1 As Single
            Dim xVals As New List(Of Double)
            Dim yVals As New List(Of Double)
            Dim lIdx As Integer = 0

            w = WaterContent
            soilPorosity = Porosity

            xVals.Add(w)
            yVals.Add(soilPorosity)

            theChartData.AddASeries(xVals, yVals)
            theChartTemplate.AddSeriesDefinition(171, 398, SERIES_DISPLAY_TYPE.POINTS, SERIES_COLOR_SOURCE.FORCE_RED)
            theChartTemplate.AddSeriesLabel("Soil", SERIES_LABEL_LOCATION.HEAD, True)

            s = 100

            Do
                '################ Constant Saturation
                xVals = New List(Of Double)
                yVals = New List(Of Double)

                If s = 0 Then
                    slope = 0.05
                Else : slope = s / 100
                End If

                For w1 = MinWaterContent To MaxWaterContent Step 0.1
                    xVals.Add(w1)
                    w = w1 / 100
                    ' At w = 0 the inner Single division gives infinity rather than throwing, so
                    ' the first point is 0%.
                    porosity1 = 100 / (slope / (SpecificGravity * w) + 1)
                    yVals.Add(porosity1)
                Next w1

                theChartData.AddASeries(xVals, yVals)
                theChartTemplate.AddSeriesDefinition(171, 400, SERIES_DISPLAY_TYPE.LINE, colorMap1(lIdx Mod colorMap1.Length))
                theChartTemplate.AddSeriesLabel("S = " & CInt(slope * 100) & "%", SERIES_LABEL_LOCATION.HEAD, True)
                lIdx = lIdx + 1

                s = s - 20
            Loop While s >= 0

        Catch ex As Exception
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("TR_Help", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Plots void ratio from e = Gs·w/S, evaluated left to right as (Gs/S)·w. Example: Gs = 2.65, w
    ''' = 0.20 and S = 0.6 give ≈ 0.883.
    ''' </summary>
    Public Sub getVoidRatioGraphData(ByVal theChartTemplate As View.SYMENIAGraphTemplate, ByVal theChartData As SYMENIAGraphDataD)
        Try
            If theChartTemplate Is Nothing Then Return
            theChartTemplate.ClearSeries()
            theChartData.clear()

            Dim w, soilVoidRatio, slope, s, w1, voidRatio1 As Single
            Dim xVals As New List(Of Double)
            Dim yVals As New List(Of Double)
            Dim lIdx As Integer = 0

            w = WaterContent
            soilVoidRatio = VoidRatio

            xVals.Add(w)
            yVals.Add(soilVoidRatio)

            theChartData.AddASeries(xVals, yVals)
            theChartTemplate.AddSeriesDefinition(171, 398, SERIES_DISPLAY_TYPE.POINTS, SERIES_COLOR_SOURCE.FORCE_RED)
            theChartTemplate.AddSeriesLabel("Soil", SERIES_LABEL_LOCATION.HEAD, True)

            s = 100

            Do
                '################ Constant Saturation
                xVals = New List(Of Double)
                yVals = New List(Of Double)

                If s = 0 Then
                    slope = 0.05
                Else : slope = s / 100
                End If

                For w1 = MinWaterContent To MaxWaterContent Step 0.1
                    xVals.Add(w1)
                    w = w1 / 100
                    voidRatio1 = SpecificGravity / slope * w
                    yVals.Add(voidRatio1)
                Next w1

                theChartData.AddASeries(xVals, yVals)
                theChartTemplate.AddSeriesDefinition(171, 400, SERIES_DISPLAY_TYPE.LINE, colorMap1(lIdx Mod colorMap1.Length))
                theChartTemplate.AddSeriesLabel("S = " & CInt(slope * 100) & "%", SERIES_LABEL_LOCATION.HEAD, True)
                lIdx = lIdx + 1

                s = s - 20
            Loop While s >= 0

        Catch ex As Exception
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("TR_Help", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Plots fine content in percent from f = w·Gf/(ef·Gw·S), using the bitumen-mix fields. The
    ''' values rise with water content and fall with saturation.
    ''' </summary>
    Public Sub getFineContentGraphData(ByVal theChartTemplate As View.SYMENIAGraphTemplate, ByVal theChartData As SYMENIAGraphDataD)
        Try
            If theChartTemplate Is Nothing Then Return
            theChartTemplate.ClearSeries()
            theChartData.clear()

            Dim w, soilFineContent, slope, s, w1, fineContent1, efine, gw, Gf As Single
            Dim xVals As New List(Of Double)
            Dim yVals As New List(Of Double)
            Dim lIdx As Integer = 0

            efine = FineVoidRatio
            gw = SpecificGravityWater
            Gf = SpecificGravityFine

            w = WaterContent
            soilFineContent = FineContent

            xVals.Add(w)
            yVals.Add(soilFineContent)

            theChartData.AddASeries(xVals, yVals)
            theChartTemplate.AddSeriesDefinition(171, 398, SERIES_DISPLAY_TYPE.POINTS, SERIES_COLOR_SOURCE.FORCE_RED)
            theChartTemplate.AddSeriesLabel("Soil", SERIES_LABEL_LOCATION.HEAD, True)

            s = 100

            Do
                '################ Constant Saturation
                xVals = New List(Of Double)
                yVals = New List(Of Double)

                If s = 0 Then
                    slope = 0.05
                Else : slope = s / 100
                End If

                For w1 = MinWaterContent To MaxWaterContent Step 0.1
                    xVals.Add(w1)
                    w = w1 / 100
                    fineContent1 = (w * Gf / (efine * gw * slope))
                    yVals.Add(100 * fineContent1)
                Next w1

                theChartData.AddASeries(xVals, yVals)
                theChartTemplate.AddSeriesDefinition(171, 400, SERIES_DISPLAY_TYPE.LINE, colorMap1(lIdx Mod colorMap1.Length))
                theChartTemplate.AddSeriesLabel("S = " & CInt(slope * 100) & "%", SERIES_LABEL_LOCATION.HEAD, True)
                lIdx = lIdx + 1

                s = s - 20
            Loop While s >= 0

        Catch ex As Exception
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("TR_Help", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Plots sand content in percent from sd = 1 − Gbf·w/(ebf·Gw·S). Example: Gbf = 2, w = 0.1, ebf
    ''' = 1, Gw = 1 and S = 1 give 1 − 0.2, which is 80%.
    ''' </summary>
    Public Sub getSandContentGraphData(ByVal theChartTemplate As View.SYMENIAGraphTemplate, ByVal theChartData As SYMENIAGraphDataD)
        Try
            If theChartTemplate Is Nothing Then Return
            theChartTemplate.ClearSeries()
            theChartData.clear()

            Dim w, soilSandContent, slope, s, w1, sandContent1, ebf, gw, Gbf As Single
            Dim xVals As New List(Of Double)
            Dim yVals As New List(Of Double)
            Dim lIdx As Integer = 0

            ebf = FineBitumenVoidRatio
            gw = SpecificGravityWater
            Gbf = SpecificGravityFineBitumen

            w = WaterContent
            soilSandContent = SandContent

            xVals.Add(w)
            yVals.Add(soilSandContent)

            theChartData.AddASeries(xVals, yVals)
            theChartTemplate.AddSeriesDefinition(171, 398, SERIES_DISPLAY_TYPE.POINTS, SERIES_COLOR_SOURCE.FORCE_RED)
            theChartTemplate.AddSeriesLabel("Soil", SERIES_LABEL_LOCATION.HEAD, True)

            s = 100

            Do
                '################ Constant Saturation
                xVals = New List(Of Double)
                yVals = New List(Of Double)

                If s = 0 Then
                    slope = 0.05
                Else : slope = s / 100
                End If

                For w1 = MinWaterContent To MaxWaterContent Step 0.1
                    xVals.Add(w1)
                    w = w1 / 100
                    sandContent1 = 1 - (Gbf * w / (ebf * gw * slope))
                    yVals.Add(100 * sandContent1)
                Next w1

                theChartData.AddASeries(xVals, yVals)
                theChartTemplate.AddSeriesDefinition(171, 400, SERIES_DISPLAY_TYPE.LINE, colorMap1(lIdx Mod colorMap1.Length))
                theChartTemplate.AddSeriesLabel("S = " & CInt(slope * 100) & "%", SERIES_LABEL_LOCATION.HEAD, True)
                lIdx = lIdx + 1

                s = s - 20
            Loop While s >= 0

        Catch ex As Exception
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("TR_Help", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Plots the sand-fine ratio in percent, SFR = 100·(1/x − 1), where x is 1 minus the sand
    ''' fraction.
    ''' </summary>
    Public Sub getSFRGraphData(ByVal theChartTemplate As View.SYMENIAGraphTemplate, ByVal theChartData As SYMENIAGraphDataD)
        Try
            If theChartTemplate Is Nothing Then Return
            theChartTemplate.ClearSeries()
            theChartData.clear()

            Dim w, sFR, slope, s, w1, sFR1, ebf, gw, Gbf, sd1 As Single
            Dim xVals As New List(Of Double)
            Dim yVals As New List(Of Double)
            Dim lIdx As Integer = 0

            ebf = FineBitumenVoidRatio
            gw = SpecificGravityWater
            Gbf = SpecificGravityFineBitumen

            w = WaterContent
            ' For the soil point, SandContent 80% gives x = 0.2 and SFR = 100·(5 − 1) = 400%.
            sFR = 100.0F * ((1.0F / (1 - SandContent / 100.0F)) - 1.0F)

            xVals.Add(w)
            yVals.Add(sFR)

            theChartData.AddASeries(xVals, yVals)
            theChartTemplate.AddSeriesDefinition(171, 398, SERIES_DISPLAY_TYPE.POINTS, SERIES_COLOR_SOURCE.FORCE_RED)
            theChartTemplate.AddSeriesLabel("Soil", SERIES_LABEL_LOCATION.HEAD, True)

            s = 100

            Do
                '################ Constant Saturation
                xVals = New List(Of Double)
                yVals = New List(Of Double)

                If s = 0 Then
                    slope = 0.05
                Else : slope = s / 100
                End If

                For w1 = MinWaterContent To MaxWaterContent Step 0.1
                    xVals.Add(w1)
                    w = w1 / 100
                    ' sd1 is the same term that getSandContentGraphData subtracts from 1, so the
                    ' curves and the soil point share one x. At w = 0, sd1 is 0 when the bitumen
                    ' values are nonzero, and 1/sd1 becomes positive infinity.
                    sd1 = Gbf * w / (ebf * gw * slope)
                    sFR1 = 100.0F * ((1.0F / sd1) - 1.0F)
                    yVals.Add(sFR1)
                Next w1

                theChartData.AddASeries(xVals, yVals)
                theChartTemplate.AddSeriesDefinition(171, 400, SERIES_DISPLAY_TYPE.LINE, colorMap1(lIdx Mod colorMap1.Length))
                theChartTemplate.AddSeriesLabel("S = " & CInt(slope * 100) & "%", SERIES_LABEL_LOCATION.HEAD, True)
                lIdx = lIdx + 1

                s = s - 20
            Loop While s >= 0

        Catch ex As Exception
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("TR_Help", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the water content as a fraction, not a percent, so the caller multiplies by 100
    ''' before comparing. Example: Gs = 2.65, ρw = 1000 and thePt = 2000 give 650/2650 ≈ 0.245.
    ''' </summary>
    Private Function getWaterContentSat(ByVal thePt As Single) As Single
        Dim retValue As Single = 0
        Try
            ' Saturated total density solved for water content: ρsat = ρw(Gs + Gs·w)/(1 + Gs·w).
            ' At thePt = InstanceDensityOfWater the Single division yields infinity or NaN instead of
            ' throwing. The Catch then does not fire, and the caller's range test sends the curve
            ' to the full-range branch.
            retValue = (SpecificGravity * InstanceDensityOfWater - thePt) / (SpecificGravity * (thePt - InstanceDensityOfWater))
        Catch ex As Exception
            MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("TR_Help", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Derives the plot ranges from values the constructor filled in: WaterContent,
    ''' SpecificGravity, DryDensity, VoidRatio and the bitumen fields.
    ''' </summary>
    Private Sub setMargin()
        ''###################### Set Maximum and Minimum Water Contents #############################
        MinWaterContent = 0
        ' Rounds water content up to the next 10% and adds 20, with a floor of 50%. Above 100 the
        ' window is held to 60 points wide. Examples: 23% gives 0–50, and 95% gives a top of 120
        ' and so 60–120.
        Dim tempValue As Single = WaterContent / 10
        tempValue = Math.Ceiling(tempValue)
        MaxWaterContent = tempValue * 10 + 20
        If MaxWaterContent < 50 Then MaxWaterContent = 50
        If MaxWaterContent > 100 Then MinWaterContent = MaxWaterContent - 60

        ''##############################  Set Minimum and Maximum Dry Densities ##########################
        tempValue = SpecificGravity * 10
        tempValue = Math.Ceiling(tempValue)
        MaxDryDensity = tempValue * InstanceDensityOfWater / 10
        Dim delta_rhod As Single
        Dim delta_rhod_max, delta_rhod_min As Single
        delta_rhod_max = 1800 'kg
        delta_rhod_min = 2000 'kg
        delta_rhod = 700 'kg

        ' Same imperial factor as the fixed-density step in getDensityGraphData.
        If CurrentSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            delta_rhod_max *= 62.473E-3F
            delta_rhod_min *= 62.473E-3F
            delta_rhod *= 62.473E-3F
        End If

        ' Dense soils, above the top minus 1800, keep the Gs-based top and get a bottom 2000 below
        ' it, floored at 0. Looser soils get a top 700 above their own density and a bottom of 0.
        ' Example with a top of 2700: ρd = 1600 gives 700–2700, and ρd = 800 gives 0–1500.
        If DryDensity > MaxDryDensity - delta_rhod_max Then
            MinDryDensity = MaxDryDensity - delta_rhod_min
            If MinDryDensity < 0 Then MinDryDensity = 0
        Else
            MaxDryDensity = DryDensity + delta_rhod
            MinDryDensity = 0
        End If

        '############################## Fine Content, Sand Content and Sand Fine Ratio ########################
        Dim ef, Gf, gw, ebf, Gbf As Single
        ef = FineVoidRatio
        Gf = SpecificGravityFine
        gw = SpecificGravityWater
        ebf = FineBitumenVoidRatio
        Gbf = SpecificGravityFineBitumen

        ' The fine-content range follows the curve extremes: the smallest value at the lowest
        ' water content with S = 1, and the largest at the highest water content with S = 0.05,
        ' matching the 5% curve.
        MinFineContent = 100 * (MinWaterContent / 100) * Gf / (ef * gw * (1))
        If MinFineContent < 0 Then MinFineContent = 0

        MaxFineContent = 100 * Convert.ToSingle((MaxWaterContent / 100) * Gf / (ef * gw * (0.05)))

        ' Sand content runs the other way: its minimum comes from the highest water content at S =
        ' 0.05, and its maximum from the lowest at S = 1.
        MinSandContent = 100 * Convert.ToSingle(1 - (Gbf * (MaxWaterContent / 100) / (ebf * gw * (0.05))))
        If MinSandContent < 0 Then MinSandContent = 0

        MaxSandContent = 100 * Convert.ToSingle(1 - (Gbf * (MinWaterContent / 100) / (ebf * gw * (1))))

        Dim SCorigen As Single = MinSandContent
        Dim maxSC As Single = MaxSandContent

        ' With MinWaterContent = 0 the maximum sand content is exactly 100, which would make 1 −
        ' maxSC/100 zero. Backing off to 95 gives a finite SFR of 100·(1/0.05 − 1) = 1900.
        If MaxSandContent >= 100 Then maxSC = MaxSandContent - 5
        MaxSandFineRatio = 100 * ((1 / (1 - maxSC / 100)) - 1)

        ' The lower SFR bound comes from the minimum sand content and is clamped at 0.
        MinSandFineRatio = 100 * ((1 / (1 - SCorigen / 100)) - 1)
        If MinSandFineRatio < 0 Then MinSandFineRatio = 0

        ' ###################################################

        MinPorosity = 0
        MaxPorosity = 100
        MinVoidRatio = 0
        ' The void-ratio axis runs to the rounded-up void ratio plus 1 and spans at most 2.
        ' Example: 0.7 gives 0–2, and 2.3 gives 2–4.
        tempValue = VoidRatio
        tempValue = Math.Ceiling(tempValue)
        MaxVoidRatio = tempValue + 1
        If MaxVoidRatio > 2 Then MinVoidRatio = MaxVoidRatio - 2
    End Sub
End Class
End Namespace
