' Fits a soil-water characteristic curve to a soil's measured suction and gravimetric water
' content, pairs it with a hyperbolic shrinkage curve that gives void ratio from water content,
' and derives volumetric water content, degree of saturation, an inflection point, an air-entry
' value and a hydraulic conductivity curve. SetSoil is the entry point: it loads the shrinkage
' parameters and data, prepends a saturated point at minSuction to the soil, runs the material
' solver, samples the fitted curve through the graph routine and converts each sample with
' Set_SWCC_GWC. DetAEV must run before DetKr, because several conductivity methods use the
' air-entry suction it stores. Fitted results live in parallel private lists indexed 0 to nFitting
' - 1, which the interpolation and difference helpers walk on the assumption that suction rises
' with index.
Option Strict On
Imports Newtonsoft.Json
Imports SYMENIA.CommonTools
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SYMENIAUtilities
Namespace SVSFEModels.Materials
Public Class Shrinkage_SWCC_Fit
    ''' <summary>
    ''' Set by SetSoil to the soil passed in and then replaced by the soil the material solver
    ''' returns; DetAEV and DetKr read the fitted method and its parameters from it.
    ''' </summary>
    Public curSoil As OneSoil
    Dim curEstimationSource As SVFlux.SWCCEstimation.SWCC_ESTIMATION

#Region " Preset parameters "
    ''' <summary>
    ''' Serves as the Newton tolerance, as the near-zero threshold for b and c, as the relative step
    ''' of Diff_1rd, and inverted (1e5) as the scale on the second differences built by Diff_2nd.
    ''' </summary>
    Private Const minNumber As Double = 0.00001
    Private Const defaultGs As Double = 2.83
    ''' <summary>
    ''' A log10 suction, so the inflection search starts at a suction of 100 when no sign change of
    ''' the second derivative is found.
    ''' </summary>
    Private Const iniGuess As Double = 2.0
    ''' <summary>
    ''' Suction at which the correction factor in CalculateKr_Cambell reaches zero, leaving
    ''' conductivity at Kmin.
    ''' </summary>
    Private Const maxSuction As Double = 1000000.0
    ''' <summary>
    ''' Used both as the suction of the saturated point prepended before fitting and as the
    ''' replacement for non-positive suctions in the conductivity routines.
    ''' </summary>
    Private Const minSuction As Double = 0.01
    Private Const default_Kmin As Double = 0.00000000000001
#End Region
#Region " Input parameters "
    Public SoilData As UnsatConTempSoilData = New UnsatConTempSoilData
#End Region


#Region " Output parameters "
    ''' <summary>
    ''' Fitted-curve results, filled index by index up to nFitting; SoilSuctionHydrau and
    ''' HydrauConductivity get their own length from whichever conductivity routine filled them.
    ''' </summary>
    Private SoilSuction As New List(Of Double)
    Private Log10SoilSuction As New List(Of Double)
    Private SoilSuctionHydrau As New List(Of Double)
    Private HydrauConductivity As New List(Of Double)
    Private VoidRatio As New List(Of Double)
    Private WaterContentG As New List(Of Double)
    Private WaterContentV As New List(Of Double)
    Private DegreeOfSaturation As New List(Of Double)
    Private DegreeOfSaturation100 As New List(Of Double)
    ''' <summary>
    ''' Unscaled second differences written by Diff_2nd as a side effect, beside the scaled list it
    ''' returns.
    ''' </summary>
    Private dd_Saturation As New List(Of Double)
    ''' <summary>
    ''' Holds the user's measured points and the values DoCalValueSoilData derives from them, kept
    ''' apart from the fitted-curve lists.
    ''' </summary>
    Public Class UnsatConTempSoilData
        Public WaterContentG As List(Of Double) = New List(Of Double)
        Public WaterContentV As List(Of Double) = New List(Of Double)
        Public SoilSuction As List(Of Double) = New List(Of Double)
        Public Log10SoilSuction As List(Of Double) = New List(Of Double)
        Public DegreeOfSaturation As List(Of Double) = New List(Of Double)
        Public VoidRatio As List(Of Double) = New List(Of Double)

    End Class
    Public Property InflectPoint2D As New SVCommon.Geometry.SIMPLE_2D_POINT_D
    Public Property AEV As New SVCommon.Geometry.SIMPLE_2D_POINT_D
    ''' <summary>
    ''' nData counts measured points and nFitting counts fitted samples; loops over the fitted lists
    ''' run to nFitting rather than to a list's Count, so it must not exceed the lists' length when
    ''' they run.
    ''' </summary>
    Private nData As Integer
    Private nFitting As Integer
    ''' <summary>
    ''' With the default of 1.0 every conductivity result is relative to saturated conductivity.
    ''' </summary>
    Public Property Ksat As Double = 1.0
    Public Property Kmin As Double = default_Kmin
    Public Property inputFlag As Boolean = False
    ''' <summary>
    ''' True when the Newton search in DetAEV ended within tolerance.
    ''' </summary>
    Public Property inflecPointFlag As Boolean = False
    Private isFitting As Boolean
#End Region


#Region " Swelling shrinkage parameters "
    ''' <summary>
    ''' These give the void ratio e = a·((w/b)^c + 1)^(1/c) for gravimetric water content w: at w =
    ''' 0 it equals a, and for large w it approaches a·w/b.
    ''' </summary>
    Private ash As Double = 0.487       'a for volumetric deformation
    Private bsh As Double = 0.159       'b for volumetric deformation
    Private csh As Double = 4.422       'c for volumetric deformation

    ''' <summary>
    ''' Defaults only: CalculateKr_Cambell and CalculateKr_LeongAndRahardjo take arguments of the
    ''' same names, which hide these fields inside them.
    ''' </summary>
    Private af As Double = 17.2        'a for hydraulic conductivity
    Private nf As Double = 0.871        'n for hydraulic conductivity
    Private mf As Double = 0.77        'm for hydraulic conductivity
    Private hr As Double = 922.0      'hr for hydraulic conductivity
#End Region

    Private Gs As Double = defaultGs
    Private e0 As Double = 2.631        'Initial void ratio (for GWC = 0 or suction = 0)
    Private Sr As Double = 0.926        'Initial degree of saturation (for GWC = 0 or suction = 0)
    Private sGWC As Double = 0.0        'Initial gravimetric water content (for GWC or suction = 0)
    ''' <summary>
    ''' Read from the fit only for the bimodal method; DetAEV then accepts inflection candidates
    ''' only at suctions below it.
    ''' </summary>
    Private JFB As Double = 0.0

    Public Sub New()
        nData = 0
        nFitting = 0
        inputFlag = False
        inflecPointFlag = False

        isFitting = False

        SoilSuction.Clear()
        WaterContentG.Clear()
        WaterContentV.Clear()
        VoidRatio.Clear()
        DegreeOfSaturation.Clear()
        DegreeOfSaturation100.Clear()
        Log10SoilSuction.Clear()
        dd_Saturation.Clear()
    End Sub
    ''' <summary>
    ''' b and c are divisors in the void ratio formula (w/b and the exponent 1/c), so a magnitude at
    ''' or below minNumber clears inputFlag, which blocks the conversions in DoCalValueSoilData,
    ''' Set_SWCC_GWC and Set_SWCC_Sr.
    ''' </summary>
    Public Sub SetShrinkageParameter(a As Double, b As Double, c As Double, GsInput As Double)
        ash = a
        bsh = b
        csh = c
        Gs = GsInput
        If Math.Abs(bsh) <= minNumber Or Math.Abs(csh) <= minNumber Then
            inputFlag = False
        Else
            inputFlag = True
        End If
    End Sub

    ''' <summary>
    ''' The shrinkage block is checked first, but the data block then overwrites inputFlag, so
    ''' whether the fit runs depends only on whether SoilType.SoilData exists; with data and no
    ''' shrinkage block the default a, b, c, Gs, e0 and Sr stay in use.
    ''' </summary>
    Public Sub SetSoil(SoilType As OneSoil, ByRef theModel As SYMENIA.Model.LanroRenModel)
        curSoil = SoilType
        If SoilType.Shrinkage IsNot Nothing Then
            ash = SoilType.Shrinkage.Shrinkage_Hyperbolic_Fit.Ash
            bsh = SoilType.Shrinkage.Shrinkage_Hyperbolic_Fit.Bsh
            csh = SoilType.Shrinkage.Shrinkage_Hyperbolic_Fit.Csh
            Gs = SoilType.SoilSettings_General.SpecificGravity
            e0 = SoilType.SoilSettings_General.VoidRatio
            Sr = Convert.ToDouble(SoilType.SoilSettings_General.Saturation)
            inputFlag = True
        Else
            inputFlag = False
        End If

        If SoilType.SoilData IsNot Nothing Then
            SoilData.WaterContentG.Clear()
            SoilData.WaterContentG.AddRange(SoilType.SoilData.GravWater_Content)
            SoilData.SoilSuction.Clear()
            SoilData.SoilSuction.AddRange(SoilType.SoilData.VoledUserSuction)
            ' nData must be set before DoCalValueSoilData, which loops to it.
            nData = SoilData.SoilSuction.Count
            ' Runs while inputFlag still holds the result of the shrinkage check above, so
            ' measured values are converted only when a shrinkage block was read.
            DoCalValueSoilData()
            inputFlag = True
        Else
            inputFlag = False
        End If


        If inputFlag Then
            DoCalShrinkageCurvesOld(SoilType, theModel)
        End If
    End Sub
    ''' <summary>
    ''' Converts each measured point through the shrinkage curve. With the defaults and w = 0.159: e
    ''' = 0.487·2^(1/4.422) ≈ 0.570, volumetric content 0.159·2.83/1.570·100 ≈ 28.7, and saturation
    ''' 1.570·28.7/0.570 ≈ 79.0, equal to 100·w·Gs/e, so the last two values are in percent.
    ''' </summary>
    Private Sub DoCalValueSoilData()
        If (SoilData.WaterContentG.Count > 0) AndAlso inputFlag AndAlso (SoilData.WaterContentG.Count = SoilData.SoilSuction.Count) Then
            For i As Integer = 0 To nData - 1
                SoilData.VoidRatio.Add(ash * (((SoilData.WaterContentG(i) / bsh) ^ csh + 1) ^ (1 / csh)))
                SoilData.WaterContentV.Add(SoilData.WaterContentG(i) * Gs / (1 + SoilData.VoidRatio(i)) * 100)
                SoilData.DegreeOfSaturation.Add((1 + SoilData.VoidRatio(i)) * SoilData.WaterContentV(i) / SoilData.VoidRatio(i))
                ' Suctions must be positive for a finite logarithm.
                SoilData.Log10SoilSuction.Add(Math.Log10(SoilData.SoilSuction(i)))
            Next
            inputFlag = True
        Else
            inputFlag = False
        End If
    End Sub

    ''' <summary>
    ''' Fits the curve on the caller's soil using gravimetric water content, then rebuilds the
    ''' fitted lists, the air-entry point and conductivity from samples of that fit.
    ''' </summary>
    Private Sub DoCalShrinkageCurvesOld(ByRef OneSoil As OneSoil, ByRef themodel As SYMENIA.Model.LanroRenModel)

        ' Saturated gravimetric content from S·e = w·Gs; the defaults give 0.926·2.631/2.83 ≈
        ' 0.861.
        sGWC = Sr * e0 / Gs
        ' The gravimetric values go into the soil's volumetric-content slots, and the Insert calls
        ' below prepend the point (minSuction, sGWC) to anchor the fit at saturation; they edit
        ' the passed soil's own lists in place.
        OneSoil.SoilData.VoledWater_Content.Clear()
        OneSoil.SoilData.VoledWater_Content.AddRange(SoilData.WaterContentG)
        OneSoil.SoilSettings_General.satVWC = sGWC
        OneSoil.SoilData.VoledUserSuction.Insert(0, minSuction)
        OneSoil.SoilData.VoledWater_Content.Insert(0, sGWC)
        OneSoil.SeepSWCCEstimationGeneral.WaterContent_Type = SVFlux.SWCCEstimation.WATER_CONTENT_TYPE.VWC
        ' The solver's returned soil replaces curSoil, and the model's material list is refreshed
        ' with it before sampling.
        curSoil = SYMENIAMaterialSolver.ExecuteMaterialSolver(themodel, OneSoil, GeneralDEF.FITTING_ESTIMATION_NAME.SWCC_FIT, True)

        SYMENIAMaterialSolver.UpdateModelMaterialList(themodel, curSoil)

        If curSoil.SoilSettings_SVFlux.swccMethod = SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal Then
            JFB = curSoil.SeepSoilFB.jfb
        End If

        Dim GraphSource As New SYMENIAGraphSource
        Dim solverModel As SYMENIA.Model.LanroRenModel = themodel
        Dim FittingYList As New List(Of Double)
        Dim FittingXList As New List(Of Double)
        Dim swccMethodList As New List(Of SWCC.SWCC_METHOD)
        swccMethodList.Add(OneSoil.SoilSettings_SVFlux.swccMethod)

        isFitting = False

        ' The graph routine samples the fitted curve: series 0 gives suction as X and water
        ' content as Y, and isFitting follows the success of this call.
        If SYMENIAGraphRoutines.Seep_Graph_SWCC(curSoil, GraphSource, swccMethodList, "0", True, solverModel, -1, "", -1, -1, -1, "", Nothing, Nothing, False) Then
            If GraphSource.NumberOfSeries > 0 Then
                FittingYList.Clear()
                FittingYList.AddRange(Miscelllaneous.ConvertArraylistToListD(CType(GraphSource.SeriesY(0), ArrayList)))
                FittingXList.Clear()
                FittingXList.AddRange(Miscelllaneous.ConvertArraylistToListD(CType(GraphSource.SeriesX(0), ArrayList)))
                ' The first sample is dropped from both lists so they stay paired, and nFitting
                ' counts what remains; it must be set before Set_SWCC_GWC, which loops to it.
                FittingYList.RemoveAt(0)
                FittingXList.RemoveAt(0)

                nFitting = FittingXList.Count
                Set_SWCC_GWC(FittingYList, FittingXList)
            End If

            isFitting = True
        End If
        ' DetAEV goes first because DetKr passes AEV.X to several conductivity methods.
        If isFitting Then
            DetAEV()
            DetKr()

        End If
    End Sub

    ''' <summary>
    ''' Runs two fits: the passed soil is fitted to degree of saturation anchored at (minSuction,
    ''' Sr), and a clone to gravimetric content anchored at (minSuction, sGWC). Suction and
    ''' saturation come from the first fit's samples and gravimetric content from the second fit's Y
    ''' series, paired by index, so both fits must be sampled at the same suctions.
    ''' </summary>
    Private Sub DoCalShrinkageCurves(ByRef SoilType As OneSoil, ByRef themodel As SYMENIA.Model.LanroRenModel)
        ' Cloned before the edits below are applied to SoilType.
        Dim SoilTypeVWC As OneSoil = DirectCast(Miscelllaneous.CloneObject(SoilType), OneSoil)
        sGWC = Sr * e0 / Gs

        SoilType.SoilData.VoledWater_Content.Clear()
        SoilType.SoilData.VoledWater_Content.AddRange(SoilData.DegreeOfSaturation)
        SoilType.SeepSWCCEstimationGeneral.WaterContent_Type = SVFlux.SWCCEstimation.WATER_CONTENT_TYPE.VWC
        SoilType.SoilSettings_General.satVWC = Sr
        SoilType.SoilData.VoledUserSuction.Insert(0, minSuction)
        SoilType.SoilData.VoledWater_Content.Insert(0, Sr)

        SoilTypeVWC.SoilSettings_General.satVWC = sGWC
        SoilTypeVWC.SoilData.VoledWater_Content.Clear()
        SoilTypeVWC.SoilData.VoledWater_Content.AddRange(SoilData.WaterContentG)
        SoilTypeVWC.SeepSWCCEstimationGeneral.WaterContent_Type = SVFlux.SWCCEstimation.WATER_CONTENT_TYPE.VWC
        SoilTypeVWC.SoilSettings_General.satVWC = sGWC

        SoilTypeVWC.SoilData.VoledUserSuction.Insert(0, minSuction)
        SoilTypeVWC.SoilData.VoledWater_Content.Insert(0, sGWC)

        curSoil = SYMENIAMaterialSolver.ExecuteMaterialSolver(themodel, SoilType, GeneralDEF.FITTING_ESTIMATION_NAME.SWCC_FIT, True)
        SoilTypeVWC = SYMENIAMaterialSolver.ExecuteMaterialSolver(themodel, SoilTypeVWC, GeneralDEF.FITTING_ESTIMATION_NAME.SWCC_FIT, True)

        SYMENIAMaterialSolver.UpdateModelMaterialList(themodel, curSoil)

        If curSoil.SoilSettings_SVFlux.swccMethod = SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal Then
            JFB = curSoil.SeepSoilFB.jfb
        End If

        Dim GraphSource1 As New SYMENIAGraphSource
        Dim GraphSource2 As New SYMENIAGraphSource

        Dim solverModel As SYMENIA.Model.LanroRenModel = themodel

        Dim FittingYListVWC As New List(Of Double)
        Dim FittingXListVWC As New List(Of Double)
        Dim FittingXListSr As New List(Of Double)
        Dim swccMethodList As New List(Of SWCC.SWCC_METHOD)
        swccMethodList.Add(SoilType.SoilSettings_SVFlux.swccMethod)

        isFitting = False

        If SYMENIAGraphRoutines.Seep_Graph_SWCC(curSoil, GraphSource1, swccMethodList, "0", True, solverModel, -1, "", -1, -1, -1, "", Nothing, Nothing, False) Then
            ' Only the Y series of this second graph is read, as gravimetric content; its X series
            ' is not used.
            If SYMENIAGraphRoutines.Seep_Graph_SWCC(SoilTypeVWC, GraphSource2, swccMethodList, "0", True, solverModel, -1, "", -1, -1, -1, "", Nothing, Nothing, False) Then
                If GraphSource1.NumberOfSeries > 0 Then
                    FittingYListVWC.Clear()
                    FittingYListVWC.AddRange(Miscelllaneous.ConvertArraylistToListD(CType(GraphSource1.SeriesY(0), ArrayList)))

                    FittingXListVWC.Clear()
                    FittingXListVWC.AddRange(Miscelllaneous.ConvertArraylistToListD(CType(GraphSource1.SeriesX(0), ArrayList)))

                    FittingXListSr.Clear()
                    FittingXListSr.AddRange(Miscelllaneous.ConvertArraylistToListD(CType(GraphSource2.SeriesY(0), ArrayList)))
                    FittingXListSr.RemoveAt(0)


                    FittingYListVWC.RemoveAt(0)
                    FittingXListVWC.RemoveAt(0)

                    nFitting = FittingXListVWC.Count
                    ' Arguments are saturation, suction and gravimetric content, in that order.
                    Set_SWCC_Sr(FittingYListVWC, FittingXListVWC, FittingXListSr)
                End If

                isFitting = True
            End If

        End If
        If isFitting Then
            DetAEV()
            DetKr()

        End If
    End Sub
    Public Function GetIsFitting() As Boolean
        GetIsFitting = isFitting
    End Function
    ''' <summary>
    ''' Zero when Sr·e(w) = w·Gs, that is at the water content where the shrinkage curve's void
    ''' ratio is filled to saturation Sr.
    ''' </summary>
    Private Function f_value(Sr As Double, w As Double) As Double
        f_value = Sr * ash * ((((w / bsh) ^ csh) + 1) ^ (1 / csh)) - w * Gs
    End Function
    ''' <summary>
    ''' Newton's method on f_value from w = 0.1, with a forward-difference slope of step 1e-7 and at
    ''' most 100 steps; it returns the last iterate even when |f| is still at or above minNumber.
    ''' </summary>
    Private Function Det_GWC(Sr As Double) As Double
        Dim f As Double
        Dim f1 As Double
        Dim w0 As Double = 0.1
        Dim DeltaX As Double = 0.0000001
        Dim iIter As Integer = 0

        f = f_value(Sr, w0)
        f1 = (f_value(Sr, w0 + DeltaX) - f) / DeltaX

        Do While Math.Abs(f) >= minNumber And iIter < 100
            iIter += 1
            w0 = w0 - f / f1
            ' Clamped at zero because a negative w raised to the non-integer c would give NaN.
            If w0 < 0 Then w0 = 0.000
            f = f_value(Sr, w0)
            f1 = (f_value(Sr, w0 + DeltaX) - f) / DeltaX
        Loop
        Return w0
    End Function
    ''' <summary>
    ''' Rebuilds the fitted lists from sampled gravimetric content with the same conversions as
    ''' DoCalValueSoilData; if the counts differ or inputFlag is False the cleared lists stay empty.
    ''' </summary>
    Public Sub Set_SWCC_GWC(GWC As List(Of Double), Suction As List(Of Double))
        WaterContentG.Clear()

        VoidRatio.Clear()
        WaterContentV.Clear()
        DegreeOfSaturation.Clear()
        DegreeOfSaturation100.Clear()
        SoilSuction.Clear()

        If (GWC.Count > 0) AndAlso inputFlag AndAlso (GWC.Count = Suction.Count) Then
            WaterContentG.AddRange(GWC)

            SoilSuction.AddRange(Suction)

            For i As Integer = 0 To nFitting - 1
                VoidRatio.Add(ash * (((WaterContentG(i) / bsh) ^ csh + 1) ^ (1 / csh)))
                WaterContentV.Add(WaterContentG(i) * Gs / (1 + VoidRatio(i)) * 100)
                DegreeOfSaturation.Add((1 + VoidRatio(i)) * WaterContentV(i) / VoidRatio(i))
                ' A hundred times the saturation above, which is already in percent.
                DegreeOfSaturation100.Add(100.0 * (1 + VoidRatio(i)) * WaterContentV(i) / VoidRatio(i))
                Log10SoilSuction.Add(Math.Log10(SoilSuction(i)))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Like Set_SWCC_GWC, but saturation is taken from the fit instead of derived; void ratio and
    ''' volumetric content still come from gravimetric content through the shrinkage curve.
    ''' </summary>
    Public Sub Set_SWCC_Sr(Sr As List(Of Double), Suction As List(Of Double), GWC As List(Of Double))
        WaterContentG.Clear()
        VoidRatio.Clear()
        WaterContentV.Clear()
        DegreeOfSaturation.Clear()
        DegreeOfSaturation100.Clear()
        SoilSuction.Clear()

        If (Sr.Count > 0) AndAlso inputFlag AndAlso (Sr.Count = Suction.Count) Then
            DegreeOfSaturation.AddRange(Sr)
            WaterContentG.AddRange(GWC)
            SoilSuction.AddRange(Suction)

            For i As Integer = 0 To nFitting - 1

                VoidRatio.Add(ash * (((WaterContentG(i) / bsh) ^ csh + 1) ^ (1 / csh)))

                WaterContentV.Add(WaterContentG(i) * Gs / (1 + VoidRatio(i)) * 100)

                DegreeOfSaturation100.Add(100.0 * Sr(i))
                Log10SoilSuction.Add(Math.Log10(SoilSuction(i)))
            Next
        End If
    End Sub
    ''' <summary>
    ''' These getters hand out the internal lists, not copies, so a caller's changes alter this
    ''' object's results.
    ''' </summary>
    Public Function GetLog10SoilSuction() As List(Of Double)
        GetLog10SoilSuction = Log10SoilSuction
    End Function
    Public Function GetSoilSuction() As List(Of Double)
        GetSoilSuction = SoilSuction
    End Function
    Public Function GetVoidRatio() As List(Of Double)
        GetVoidRatio = VoidRatio
    End Function
    Public Function GetWaterContentG() As List(Of Double)
        GetWaterContentG = WaterContentG
    End Function
    Public Function GetSoilSuctionHydrau() As List(Of Double)
        GetSoilSuctionHydrau = SoilSuctionHydrau
    End Function
    Public Function GetHydrauConductivity() As List(Of Double)
        GetHydrauConductivity = HydrauConductivity
    End Function
    Public Function GetWaterContentV() As List(Of Double)
        GetWaterContentV = WaterContentV
    End Function
    Public Function GetDegreeOfSaturation() As List(Of Double)
        Getdd_Saturation()
        GetDegreeOfSaturation = DegreeOfSaturation
    End Function
    Public Function Get_nFitting() As Integer
        Get_nFitting = nFitting
    End Function
    Public Function Get_nData() As Integer
        Get_nData = nData
    End Function
    Public Function Getdd_Saturation() As List(Of Double)
        Getdd_Saturation = dd_Saturation
    End Function

    ''' <summary>
    ''' Relative conductivity by integration over ln suction from the lower limit IntegPoint. Each
    ''' step applies the midpoint rule to (S(mid) - S(ref))·S'(mid)/mid, with mid the log-space
    ''' midpoint; SumKr is the full integral with ref = S(IntegPoint), and each emitted point
    ''' divides the integral from its own suction by it.
    ''' </summary>
    Private Sub CalculateKr_PeltatraAndXing(IntegPoint As Double)
        Dim SumKrPoint As Double
        Dim SumKr As Double = 0
        Dim NumbDegreeOfSaturation As Double
        Dim SumKr1 As Double = 0
        Dim NumbDegreeOfSaturation1 As Double
        Dim MidPointDegreeOfSaturation As Double
        Dim i As Integer
        Dim ii As Integer

        ' Finds the first sample from index 1 at or above IntegPoint: suctions 0.1, 1, 10, 100
        ' with IntegPoint 5 give ii = 2. If none qualifies ii ends at nFitting.
        For ii = 1 To nFitting - 1
            If SoilSuction(ii) >= IntegPoint Then Exit For
        Next ii
        SumKr = 0.0
        ' Only the ByRef output is kept here: NumbDegreeOfSaturation1 becomes S at IntegPoint, the
        ' reference for the total integral.
        SumKr1 = Diff_1rd(IntegPoint, SoilSuction, DegreeOfSaturation, NumbDegreeOfSaturation1)
        For i = ii To nFitting - 2
            ' Log-space midpoint: between 10 and 100 it is (ln 10 + ln 100)/2, so the evaluation
            ' suction is about 31.6.
            MidPointDegreeOfSaturation = (Math.Log(SoilSuction(i)) + Math.Log(SoilSuction(i + 1))) / 2.0
            SumKr1 = Diff_1rd(Math.Exp(MidPointDegreeOfSaturation), SoilSuction, DegreeOfSaturation, NumbDegreeOfSaturation)
            ' NumbDegreeOfSaturation came back from Diff_1rd as S at the midpoint and is reused to
            ' hold the integrand.
            NumbDegreeOfSaturation = (NumbDegreeOfSaturation - NumbDegreeOfSaturation1) * SumKr1 /
            Math.Exp(MidPointDegreeOfSaturation)
            SumKr = SumKr +
            (Math.Log(SoilSuction(i + 1)) - Math.Log(SoilSuction(i))) * NumbDegreeOfSaturation
        Next i


        HydrauConductivity.Clear()
        SoilSuctionHydrau.Clear()
        ' Points at and below IntegPoint get Ksat itself, while later points are Ksat scaled by
        ' the relative conductivity.
        SoilSuctionHydrau.Add(SoilSuction(0))
        HydrauConductivity.Add(Ksat)
        SoilSuctionHydrau.Add(IntegPoint)
        HydrauConductivity.Add(Ksat)
        ' VB evaluates the For bounds once, so reusing ii as the inner loop variable does not move
        ' this loop's start. If ii is nFitting - 1 or more both loops are empty and only the two
        ' Ksat points are written.
        For i = ii To nFitting - 2
            SumKrPoint = 0
            ' The reference saturation for this point is S at its own suction.
            SumKr1 = Diff_1rd(SoilSuction(i), SoilSuction, DegreeOfSaturation, NumbDegreeOfSaturation1)
            For ii = i To nFitting - 2
                MidPointDegreeOfSaturation = (Math.Log(SoilSuction(ii)) + Math.Log(SoilSuction(ii + 1))) / 2.0
                ' Midpoints at or below IntegPoint add nothing.
                If Math.Exp(MidPointDegreeOfSaturation) <= IntegPoint Then
                    SumKr1 = 0.0
                Else
                    SumKr1 = Diff_1rd(Math.Exp(MidPointDegreeOfSaturation), SoilSuction, DegreeOfSaturation, NumbDegreeOfSaturation)
                End If

                NumbDegreeOfSaturation = (NumbDegreeOfSaturation - NumbDegreeOfSaturation1) * SumKr1 / Math.Exp(MidPointDegreeOfSaturation)
                SumKrPoint = SumKrPoint + (Math.Log(SoilSuction(ii + 1)) - Math.Log(SoilSuction(ii))) * NumbDegreeOfSaturation
            Next ii
            ' The last sample, index nFitting - 1, is never emitted because both loops stop at
            ' nFitting - 2.
            HydrauConductivity.Add(Ksat * Math.Abs(SumKrPoint / SumKr))
            SoilSuctionHydrau.Add(SoilSuction(i))
        Next i
    End Sub
    ''' <summary>
    ''' Above the air-entry suction K = Ksat·(AEV/ψ)^(2 + 3λ); with AEV 10, λ 0.5 and ψ 100 the
    ''' exponent is 3.5 and K ≈ 3.2e-4·Ksat. At or below AEV, K = Ksat.
    ''' </summary>
    Private Sub CalculateKr_BrooksAndCorey(lambda As Double)
        Dim AEV As Double = Me.AEV.X
        Dim i As Integer
        SoilSuctionHydrau.Clear()
        HydrauConductivity.Clear()
        For i = 0 To nFitting - 1
            SoilSuctionHydrau.Add(SoilSuction(i))
            If SoilSuction(i) > AEV Then
                If SoilSuction(i) <= 0.0 Then SoilSuction(i) = minSuction

                HydrauConductivity.Add(Ksat * (AEV / SoilSuction(i)) ^ (2 + 3 * lambda))
            Else
                HydrauConductivity.Add(Ksat)
            End If
        Next i
    End Sub
    Private Sub CalculateKr_Burdine(IntegPoint As Double)
        CalculateKr_PeltatraAndXing(IntegPoint)
    End Sub
    ''' <summary>
    ''' Same as CalculateKr_Cambell except that Kmin must be given, while CalculateKr_Cambell
    ''' defaults it to zero.
    ''' </summary>
    Private Sub CalculateKr_ModifiedCambell(af As Double, nf As Double, mf As Double, hr As Double, Kmin As Double, Optional p As Double = 5)
        CalculateKr_Cambell(af, nf, mf, hr, Kmin, p)
    End Sub
    ''' <summary>
    ''' K = (Ksat - Kmin)·F + Kmin, with F = ((1 - ln(1 + ψ/hr)/ln(1 + maxSuction/hr)) / ln(e +
    ''' (ψ/af)^nf)^mf)^p. As ψ nears zero both factors approach 1 and K approaches Ksat; at ψ =
    ''' maxSuction the first factor is 0 and K = Kmin.
    ''' </summary>
    Private Sub CalculateKr_Cambell(af As Double, nf As Double, mf As Double, hr As Double, Optional Kmin As Double = 0.0,
                                    Optional p As Double = 5)
        Dim theta As Double
        Dim Sr As Double
        Dim aTemp As Double
        Dim i As Integer
        ' With the default hr of 922 this is about 1084.6.
        Dim hmax As Double = maxSuction / hr
        SoilSuctionHydrau.Clear()
        HydrauConductivity.Clear()
        For i = 0 To nFitting - 1
            SoilSuctionHydrau.Add(SoilSuction(i))
            ' The clamp rewrites the shared SoilSuction list, but SoilSuctionHydrau has already
            ' taken the unclamped value; the other routines follow the same pattern.
            If SoilSuction(i) <= 0.0 Then SoilSuction(i) = minSuction

            theta = SoilSuction(i) / hr
            Sr = SoilSuction(i) / af
            ' In VB ^ binds tighter than /, so the second factor is 1 / (ln(e + (ψ/af)^nf))^mf.
            aTemp = ((1 - Math.Log(1 + theta) / Math.Log(1 + hmax)) _
            * (1 / (Math.Log(Math.Exp(1) + Sr ^ nf)) ^ mf)) ^ p
            HydrauConductivity.Add((Ksat - Kmin) * aTemp + Kmin)
        Next i
    End Sub
    ''' <summary>
    ''' The same second factor as CalculateKr_Cambell without the correction term and without a
    ''' floor, so K tends to zero rather than to a minimum at high suction.
    ''' </summary>
    Private Sub CalculateKr_LeongAndRahardjo(af As Double, nf As Double, mf As Double, hr As Double, Optional p As Double = 5)
        Dim Sr As Double
        Dim aTemp As Double
        Dim i As Integer
        SoilSuctionHydrau.Clear()
        HydrauConductivity.Clear()
        For i = 0 To nFitting - 1
            SoilSuctionHydrau.Add(SoilSuction(i))
            If SoilSuction(i) <= 0.0 Then SoilSuction(i) = minSuction
            Sr = SoilSuction(i) / af
            aTemp = (1 / (Math.Log(Math.Exp(1) + Sr ^ nf)) ^ mf) ^ p
            HydrauConductivity.Add(Ksat * aTemp)
        Next i
    End Sub
    Private Sub CalculateKr_PeltatraBimodal(IntegPoint As Double)
        CalculateKr_PeltatraAndXing(IntegPoint)
    End Sub
    ''' <summary>
    ''' K = Ksat/(1 + a·ψ^n); a = 0.01, n = 2 and ψ = 10 give Ksat/2.
    ''' </summary>
    Private Sub CalculateKr_Gardner(a As Double, n As Double)
        Dim i As Integer
        Dim temp As Double
        SoilSuctionHydrau.Clear()
        HydrauConductivity.Clear()
        For i = 0 To nFitting - 1

            SoilSuctionHydrau.Add(SoilSuction(i))
            If SoilSuction(i) <= 0.0 Then SoilSuction(i) = minSuction
            temp = 1 + a * SoilSuction(i) ^ n
            HydrauConductivity.Add(Ksat / temp)
        Next i
    End Sub
    Private Sub CalculateKr_GitiranaAndPeltatra(IntegPoint As Double)
        CalculateKr_PeltatraAndXing(IntegPoint)
    End Sub
    ''' <summary>
    ''' With x = a·ψ, K = Ksat·(1 - x^(nm)·(1 + x^n)^(-m))² / (1 + x^n)^(m/2). For x = 1, n = 2, m =
    ''' 0.5: (1 - 0.707)² ≈ 0.0858, divided by 2^0.25 ≈ 1.189, gives about 0.072·Ksat.
    ''' </summary>
    Private Sub CalculateKr_vanGenuchten(a As Double, n As Double, m As Double)
        Dim temp As Double
        Dim x As Double
        Dim i As Integer
        SoilSuctionHydrau.Clear()
        HydrauConductivity.Clear()
        For i = 0 To nFitting - 1
            SoilSuctionHydrau.Add(SoilSuction(i))
            If SoilSuction(i) <= 0.0 Then SoilSuction(i) = minSuction
            x = a * SoilSuction(i)
            temp = ((1 - x ^ (n * m) * (1 + x ^ n) ^ (-m)) ^ 2) /
            ((1 + x ^ n) ^ (m / 2))
            HydrauConductivity.Add(Ksat * temp)
        Next i
    End Sub
    ''' <summary>
    ''' Same expression as CalculateKr_vanGenuchten with m fixed to 1 - 1/n, so n = 2 gives m = 0.5
    ''' and the same 0.072·Ksat at x = 1.
    ''' </summary>
    Private Sub CalculateKr_vanGenuchtenAndMualem(a As Double, n As Double)
        Dim AEV As Double = Me.AEV.X
        Dim i As Integer
        Dim x As Double
        Dim temp As Double
        Dim m As Double = 1 - 1 / n

        SoilSuctionHydrau.Clear()
        HydrauConductivity.Clear()
        For i = 0 To nFitting - 1
            SoilSuctionHydrau.Add(SoilSuction(i))
            If SoilSuction(i) <= 0.0 Then SoilSuction(i) = minSuction
            x = a * SoilSuction(i)
            temp = ((1 - x ^ (n * m) * (1 + x ^ n) ^ (-m)) ^ 2) /
            ((1 + x ^ n) ^ (m / 2))
            HydrauConductivity.Add(Ksat * temp)
        Next i
    End Sub
    ''' <summary>
    ''' Burdine, bimodal and Gitirana-Peltatra all use the Peltatra-Xing integral with the air-entry
    ''' suction as lower limit. The last three methods leave the conductivity lists as they were.
    ''' </summary>
    Private Sub DetKr()
        Select Case curSoil.SoilSettings_SVFlux.swccMethod
            ' Parameters come from curSoil, the soil the solver returned, not from the soil first
            ' passed to SetSoil; Brooks-Corey passes its nc value as λ.
            Case SWCC.SWCC_METHOD.BrooksAndCorey
                CalculateKr_BrooksAndCorey(curSoil.SeepSoilBC.nc)
            Case SWCC.SWCC_METHOD.Burdine
                CalculateKr_Burdine(AEV.X)
            Case SWCC.SWCC_METHOD.PeltatraBimodal
                CalculateKr_PeltatraBimodal(AEV.X)
            Case SWCC.SWCC_METHOD.PeltatraAndXing
                CalculateKr_PeltatraAndXing(AEV.X)
            Case SWCC.SWCC_METHOD.Gardner
                CalculateKr_Gardner(curSoil.SeepSoilG.ag, curSoil.SeepSoilG.ng)
            Case SWCC.SWCC_METHOD.GitiranaAndPeltatra
                CalculateKr_GitiranaAndPeltatra(AEV.X)
            Case SWCC.SWCC_METHOD.vanGenuchten
                CalculateKr_vanGenuchten(curSoil.SeepSoilVG.avg, curSoil.SeepSoilVG.nvg, curSoil.SeepSoilVG.mvg)
            Case SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                CalculateKr_vanGenuchtenAndMualem(curSoil.SeepSoilVGM.am, curSoil.SeepSoilVGM.nm)
            Case SWCC.SWCC_METHOD.ConstantExpression, SWCC.SWCC_METHOD.InterpolatedLaboratoryData, SWCC.SWCC_METHOD.Peltatra2PointMethod
        End Select
    End Sub
    ''' <summary>
    ''' Finds where saturation against log10 suction changes curvature, refines that point by
    ''' Newton's method on the second derivative, and extends the tangent there until it meets the
    ''' saturation of the first sample; that crossing is the air-entry point.
    ''' </summary>
    Private Sub DetAEV()
        Dim nIter As Integer = 0
        Dim FiniteFValue As Double
        Dim ResidueF As Double = 0
        Dim x As Double
        Dim yy1 As Double
        Dim i As Integer
        Dim MathSecondDifferentialSaturation As New List(Of Double)
        ' Entries are scaled by 1e5, so the minNumber tolerance below stops at an unscaled second
        ' derivative of about 1e-10.
        MathSecondDifferentialSaturation = Diff_2nd(Log10SoilSuction, DegreeOfSaturation)

        ' A candidate is any index where the second derivative changes sign from the one before;
        ' for the bimodal method only candidates with suction below JFB count.
        For i = 1 To nFitting - 1
            If (curSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.PeltatraBimodal) Then
                If ((MathSecondDifferentialSaturation(i) <= 0.0) And (MathSecondDifferentialSaturation(i - 1) > 0.0) _
                                                                   Or (MathSecondDifferentialSaturation(i) >= 0.0) And (MathSecondDifferentialSaturation(i - 1) < 0.0)) _
                    AndAlso (SoilSuction(i) < JFB) Then Exit For
            Else
                If ((MathSecondDifferentialSaturation(i) <= 0.0) And (MathSecondDifferentialSaturation(i - 1) > 0.0) _
                                                                   Or (MathSecondDifferentialSaturation(i) >= 0.0) And (MathSecondDifferentialSaturation(i - 1) < 0.0)) _
                    Then Exit For
            End If
        Next i

        ' When no candidate stopped the loop, i ends at nFitting; that case and a stop at the last
        ' index both start from iniGuess.
        If i < nFitting - 1 Then
            x = Log10SoilSuction(i)
        Else
            x = iniGuess
        End If

        ' Diff_1rd returns the slope of the second-derivative curve and sets FiniteFValue to its
        ' value, giving the Newton step x - f/f'.
        ResidueF = Diff_1rd(x, Log10SoilSuction, MathSecondDifferentialSaturation, FiniteFValue)

        Do While Math.Abs(FiniteFValue) >= minNumber And nIter < 100
            nIter += 1
            ' Math.Abs keeps the log suction at or above zero, that is suction at or above 1.
            x = Math.Abs(x - FiniteFValue / ResidueF)
            ResidueF = Diff_1rd(x, Log10SoilSuction, MathSecondDifferentialSaturation, FiniteFValue)
        Loop
        InflectPoint2D = New SVCommon.Geometry.SIMPLE_2D_POINT_D(10 ^ x, Interpolate1D(x, Log10SoilSuction, DegreeOfSaturation))

        If Math.Abs(FiniteFValue) >= minNumber And nIter >= 100 Then
            inflecPointFlag = False
        Else
            inflecPointFlag = True
        End If

        ' With the inflection at x = 2, S(x) = 60, slope -50 per decade and first-sample
        ' saturation 95, the tangent reaches 95 at x = 2 + (95 - 60)/(-50) = 1.3, so AEV.X ≈ 20.
        yy1 = DegreeOfSaturation(0)
        ' This call overwrites FiniteFValue with S at x and returns the slope of S there.
        ResidueF = Diff_1rd(x, Log10SoilSuction, DegreeOfSaturation, FiniteFValue)
        AEV = New SVCommon.Geometry.SIMPLE_2D_POINT_D(10 ^ ((yy1 - FiniteFValue) / ResidueF + x), yy1)
    End Sub
    ''' <summary>
    ''' Second derivative of yList against xList at every sample, with neighbours taken from
    ''' Interpolate1D at a fixed step, so points past the data are linearly extrapolated. Ends use
    ''' one-sided six-point formulas stepping by the adjacent spacing; interior points use the
    ''' central five-point formula with the spacing to the left. At least two samples are needed,
    ''' since index 1 is read at i = 0.
    ''' </summary>
    Private Function Diff_2nd(xList As List(Of Double), yList As List(Of Double), Optional Order As Integer = 4) As List(Of Double)
        Dim i As Integer = 0
        Dim delX As Double
        Dim y0 As Double
        Dim yp1 As Double
        Dim yp2 As Double
        Dim yp3 As Double
        Dim yp4 As Double
        Dim yp5 As Double

        Dim SecondDiff = New List(Of Double)
        dd_Saturation.Clear()
        For i = 0 To nFitting - 1
            y0 = Interpolate1D(xList(i), xList, yList)
            If i = 0 Then
                'forward difference
                delX = xList(i + 1) - xList(i)
                yp1 = Interpolate1D(xList(i) + delX, xList, yList)
                yp2 = Interpolate1D(xList(i) + 2 * delX, xList, yList)
                yp3 = Interpolate1D(xList(i) + 3 * delX, xList, yList)
                If Order = 2 Then
                    dd_Saturation.Add((2 * y0 - 5.0 * yp1 + 4 * yp2 - yp3) /
                    (delX * delX))
                    SecondDiff.Add((2 * y0 - 5.0 * yp1 + 4 * yp2 - yp3) /
                    (delX * delX))

                Else
                    yp4 = Interpolate1D(xList(i) + 4 * delX, xList, yList)
                    yp5 = Interpolate1D(xList(i) + 5 * delX, xList, yList)
                    ' The coefficients are 15/4, -77/6, 107/6, -13, 61/12 and -5/6; they sum to
                    ' zero, so a constant curve gives zero.
                    dd_Saturation.Add((3.75 * y0 - 12.833333333333334 * yp1 + 17.833333333333332 * yp2 -
                    13.0 * yp3 + 5.083333333333333 * yp4 - 0.8333333333333334 * yp5) /
                    (delX * delX))
                    SecondDiff.Add(1 / minNumber * (3.75 * y0 - 12.833333333333334 * yp1 + 17.833333333333332 * yp2 -
                    13.0 * yp3 + 5.083333333333333 * yp4 - 0.8333333333333334 * yp5) /
                    (delX * delX))
                End If
            ElseIf i = nFitting - 1 Then
                ' At the last sample the same formulas run backward, stepping down by the last
                ' spacing.
                delX = xList(i) - xList(i - 1)
                yp1 = Interpolate1D(xList(i) - delX, xList, yList)
                yp2 = Interpolate1D(xList(i) - 2 * delX, xList, yList)
                yp3 = Interpolate1D(xList(i) - 3 * delX, xList, yList)
                If Order = 2 Then
                    dd_Saturation.Add((2.0 * y0 - 5.0 * yp1 + 4 * yp2 - yp3) /
                    (delX * delX))
                    SecondDiff.Add(1 / minNumber * (2.0 * y0 - 5.0 * yp1 + 4 * yp2 - yp3) /
                    (delX * delX))
                Else
                    yp4 = Interpolate1D(xList(i) - 4 * delX, xList, yList)
                    yp5 = Interpolate1D(xList(i) - 5 * delX, xList, yList)
                    dd_Saturation.Add((3.75 * y0 - 12.833333333333334 * yp1 +
                    17.833333333333332 * yp2 - 13.0 * yp3 + 5.083333333333333 * yp4 - 0.8333333333333334 * yp5) /
                    (delX * delX))
                    SecondDiff.Add(1 / minNumber * (3.75 * y0 - 12.833333333333334 * yp1 +
                    17.833333333333332 * yp2 - 13.0 * yp3 + 5.083333333333333 * yp4 - 0.8333333333333334 * yp5) /
                    (delX * delX))
                End If
            Else
                ' With uneven spacing the right-hand samples fall between data points and come
                ' from interpolation.
                delX = xList(i) - xList(i - 1)
                yp1 = Interpolate1D(xList(i) + delX, xList, yList)
                yp2 = Interpolate1D(xList(i) - delX, xList, yList)
                If Order = 2 Then
                    dd_Saturation.Add((yp1 - 2 * y0 + yp2) /
                    (delX * delX))
                    SecondDiff.Add(1 / minNumber * (yp1 - 2 * y0 + yp2) /
                    (delX * delX))
                Else
                    yp3 = Interpolate1D(xList(i) + 2 * delX, xList, yList)
                    yp4 = Interpolate1D(xList(i) - 2 * delX, xList, yList)
                    ' 5 point derivative
                    dd_Saturation.Add((-1 / 12 * yp4 + 4.0 / 3.0 * yp2 - 5.0 / 2.0 * y0 + 4.0 / 3.0 * yp1 - 1.0 / 12.0 * yp3) /
                    (delX * delX))
                    SecondDiff.Add(1 / minNumber * (-1.0 / 12.0 * yp4 + 4.0 / 3.0 * yp2 - 5.0 / 2.0 * y0 + 4.0 / 3.0 * yp1 -
                    1.0 / 12.0 * yp3) / (delX * delX))
                End If
            End If

        Next i
        Return SecondDiff
    End Function
    ''' <summary>
    ''' Linear interpolation over the first nFitting points, assuming xList ascends; values outside
    ''' the range extend the end segment. With x = 1, 2, 3 and y = 10, 20, 40: 2.5 gives 30, 4 gives
    ''' 60, and 0 gives 0.
    ''' </summary>
    Private Function Interpolate1D(Value As Double, xList As List(Of Double), yList As List(Of Double)) As Double
        Dim i As Integer = 0

        For i = 0 To nFitting - 1
            If xList(i) >= Value Then Exit For
        Next i
        ' i = 0 means Value is at or below the first point, and i = nFitting means no point
        ' reached it.
        If i = 0 Or i = nFitting Then
            If i = nFitting Then
                i = i - 1
                If xList(i) < Value Then
                    Interpolate1D = (yList(i) - yList(i - 1)) / (xList(i) - xList(i - 1)) *
                        (Value - xList(i - 1)) + yList(i - 1)
                    Exit Function
                End If
            End If
            If xList(i) > Value Then
                Interpolate1D = (yList(i + 1) - yList(i)) / (xList(i + 1) - xList(i)) * (Value - xList(i)) + yList(i)
            Else
                Interpolate1D = yList(i)
            End If
        Else
            Interpolate1D = ((yList(i) - yList(i - 1)) / (xList(i) - xList(i - 1))) * (Value - xList(i - 1)) + yList(i - 1)
        End If
    End Function

    ''' <summary>
    ''' Central five-point first derivative at Value with step h = minNumber·Value, so Value must be
    ''' nonzero; fValue returns the interpolated function value itself. For y = 3x the default order
    ''' gives (-0.5 + 2 + 2 - 0.5) = 3, the exact slope.
    ''' </summary>
    Private Function Diff_1rd(Value As Double, xList As List(Of Double), yList As List(Of Double), ByRef fValue As Double, Optional Order As Integer = 4) As Double
        Dim h As Double = minNumber * Value
        Dim f0 As Double
        Dim f_1 As Double
        Dim f_2 As Double
        Dim f1 As Double
        Dim f2 As Double
        Dim x1 As Double
        Dim x_1 As Double
        Dim x2 As Double
        Dim x_2 As Double
        fValue = Interpolate1D(Value, xList, yList)
        x_1 = Value - h
        f_1 = Interpolate1D(x_1, xList, yList)
        x_2 = Value - 2 * h
        f_2 = Interpolate1D(x_2, xList, yList)
        x1 = Value + h
        f1 = Interpolate1D(x1, xList, yList)
        x2 = Value + 2 * h
        f2 = Interpolate1D(x2, xList, yList)
        If Order = 1 Then
            f0 = (f1 - fValue) / h
        ElseIf Order = 2 Then
            f0 = (-0.5 * f_1 + 0.5 * f1) / h
        Else
            f0 = (1 / 12 * f_2 - 2 / 3 * f_1 + 2 / 3 * f1 - 1 / 12 * f2) / h
        End If
        Return f0
    End Function
End Class
End Namespace
