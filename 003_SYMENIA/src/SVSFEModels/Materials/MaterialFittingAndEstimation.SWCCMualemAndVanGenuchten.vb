Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.GlobalDEF
Imports System.ComponentModel
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCC

Namespace SVSFEModels.Materials

    Partial Public Class MaterialFittingAndEstimation

        Partial Public Class SWCCMethods

#Region "Soil-Water Characteristic Curve Fitting"

            ''' <summary>
            ''' Fits the Mualem form of van Genuchten to the soil's digitized data. It always
            ''' digitizes with the EXPERIMENTAL source, whatever source the soil records. On success
            ''' it stores the fit on SeepSoilVGM. On failure it returns False with ErrorMsg filled.
            ''' </summary>
            Private Shared Function Control_Mualem(ByRef nIterations As Integer, ByRef aSoil As OneSoil, unitType As GeneralDEF.UNIT_TYPE, ByVal nCurveType As Integer) As Boolean

                '       This function controls and coordinates the curve fitting process for thirteen different
                '       nonlinear soil-water factor functions. Assuming the data has been input and converted
                '       to the proper values, this function will write all soil data to the parameters of the
                '       model. It will return True if successful and False otherwise. If any data needed by the function
                '       is not present, an error message is added to ErrorMsg.

                Dim nFitPoints As Integer
                Dim nMaxIterations As Integer
                Dim X As Double

                nFitPoints = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points
                MaterialFittingAndEstimation.ErrorMsg.Clear()

                'Limit to check
                Dim tolerance As Double = 0.05

                nMaxIterations = 400 'max iterations

                ' Clears every SeepSoilVGM field to its Double.MinValue marker before any check.
                ' An early return therefore leaves the soil marked unfitted rather than keeping
                ' old parameters.
                Put_Mualem(False, 0, 0, 0, 0, False, 0, 0, 0, aSoil)

                'Check if Saturated vwc is present in material properties field
                If aSoil.SoilSettings_General.IssatVWCValid() Then

                    Dim aSWCCPoints = New List(Of Double)
                    Dim aGWCPoints = New List(Of Double)
                    'find the soil-water characteristic function using digitization
                    Dim nSWCCDataPoints As Integer = SWCCEstimation.Digi_SWCC_ESTIMATION(aSoil, SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL, aSWCCPoints, aGWCPoints, "SATURATION")
                    ' The sort runs only when digitizing returned points. Zero points falls
                    ' through to the message below.
                    If nSWCCDataPoints > 0 Then

                        'note that sort should be in descending order (i.e. saturation value -> residual value)
                        Algorithms.Bubble_Sort_Descending_ForDoubleList(aSWCCPoints.Count, aSWCCPoints, aGWCPoints)

                    Else
                        ' This shouldn't happen anymore, but leaving for legacy code.
                        MaterialFittingAndEstimation.ErrorMsg.Add(GlobalSettings.Language.Translate("MustHaveAtLeast{param1}SWCCDataPointsToRun", CStr(2), Nothing, Nothing, Nothing, Nothing))
                        ' Only zero points is rejected here. One or two points still go on to
                        ' Curve_Fit.
                        Return False
                    End If

                    'Need to check to make sure that first SWCC data point is close to saturated water content (within tolerance)
                    If aSoil.SeepSoilFX.Source = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                        ' This is a warning only and fitting continues. Example: satVWC 0.40 and
                        ' highest measured water content 0.37 give 0.03 / 0.37 = 0.081, which is
                        ' over 0.05, so the message is added.
                        Dim testmax As Double = Miscelllaneous.GetMaxValueFromListD(aSoil.SoilData.VoledWater_Content)
                        If (aGWCPoints IsNot Nothing AndAlso aGWCPoints.Count > 0 AndAlso (Math.Abs((aSoil.SoilSettings_General.satVWC - testmax)) / testmax > tolerance)) Then
                            ErrorMsg.Add(GlobalSettings.Language.Translate("TR_PoorFitOfSWCCDataMayOccurBecauseTheDifferenceBetweenThefirstSWCCDataPointAndTheEnteredSaturatedVWCValueIsgreaterThan{param1}Percent", (tolerance * 100).ToString, Nothing, Nothing, Nothing, Nothing))
                        End If
                    End If

                    Dim max As Double
                    Dim am, nm As Double
                    Dim deviation As Double
                    Dim nIterationsF As Integer
                    Dim aResidual_VWC_Scaled As Double
                    Dim AEV As Double
                    Dim mseopt, yhatmean As Double

                    ' These are starting guesses for Curve_Fit, which updates am, nm, max,
                    ' deviation and the counters in place.
                    am = 0.001
                    nm = 1.1
                    max = 0.1
                    aResidual_VWC_Scaled = 0.01
                    Dim satGWC = GeneralCode.GWCConvert2Satruation(GeneralCode.VWCConvert2GWC(aSoil.SoilSettings_General.satVWC, aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio), aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio)

                    ' Arguments are positional. Order matters for am, nm, max and
                    ' aResidual_VWC_Scaled, and the iteration cap of 400 is passed as
                    ' nMaxIterations.
                    Curve_Fit(unitType, aSoil, nCurveType, nSWCCDataPoints, aSWCCPoints, aGWCPoints, satGWC, am, nm, max, aResidual_VWC_Scaled, deviation, SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem, X, nMaxIterations, nIterationsF, AEV, mseopt, yhatmean, nFitPoints, False, Nothing, Nothing)

                    ' Put_Mualem fills its slots by position. Here yhatmean is stored as error,
                    ' AEV as AEV and mseopt as Max_Slope, so reordering this call changes what the
                    ' soil holds.
                    Put_Mualem(True, am, nm, max * aSoil.SoilSettings_General.satVWC, yhatmean, True, nIterationsF, AEV, mseopt, aSoil)

                    'update R^2 values
                    UpdateRSquaredSWCCVGM(aSoil)


                    Return True
                Else 'No saturation value
                    ErrorMsg.Add(GlobalSettings.Language.Translate("Saturated vwc must be present in Material Properties dialog!", Nothing, Nothing, Nothing, Nothing, Nothing))
                    Return False
                End If

            End Function

            ''' <summary>
            ''' With blnSet False, every numeric SeepSoilVGM field becomes Double.MinValue and
            ''' swcc_fit becomes False. Other code can test for Double.MinValue to mean "not set".
            ''' nIterations is accepted but not written.
            ''' </summary>
            Private Shared Sub Put_Mualem(ByVal blnSet As Boolean, ByVal am As Double, ByVal nm As Double, ByVal vwc As Double, ByVal sngError As Double, ByVal blnFit As Boolean, ByVal nIterations As Integer, ByVal AEV As Double, ByVal maxSlope As Double, ByRef aSoil As OneSoil)

                'this routine puts the passed in constants into the appropriate parameters
                'if blnSet = false then this routine initializes the constants

                If blnSet = True Then
                    aSoil.SeepSoilVGM.am = am
                    aSoil.SeepSoilVGM.nm = nm
                    aSoil.SeepSoilVGM.Residual_VWC = vwc
                    aSoil.SeepSoilVGM.error = sngError
                    aSoil.SeepSoilVGM.AEV = AEV
                    aSoil.SeepSoilVGM.swcc_fit = blnFit
                    aSoil.SeepSoilVGM.Max_Slope = maxSlope
                Else
                    aSoil.SeepSoilVGM.am = Double.MinValue
                    aSoil.SeepSoilVGM.nm = Double.MinValue
                    aSoil.SeepSoilVGM.Residual_VWC = Double.MinValue
                    aSoil.SeepSoilVGM.error = Double.MinValue
                    aSoil.SeepSoilVGM.AEV = Double.MinValue
                    aSoil.SeepSoilVGM.swcc_fit = False
                    aSoil.SeepSoilVGM.Max_Slope = Double.MinValue
                End If

            End Sub

            ''' <summary>
            ''' Estimates van Genuchten parameters from grain size by the Vereecken method, not by
            ''' least squares. It needs satVWC, a non-library source and at least three digitized
            ''' points.
            ''' </summary>
            Private Shared Function Control_Genuchten_Vereecken(ByRef nIterations As Integer, ByRef aSoil As OneSoil, ByVal unitType As GeneralDEF.UNIT_TYPE, ByVal nCurveType As Integer, ByVal DenWater As Double) As Boolean

                'This function controls and coordinates the curve fitting process for thirteen different
                'nonlinear soil-water factor functions. Assuming the data has been input and converted
                'to the proper values, this function will write all soil data to the parameters of the
                'model. The return value Is True if successful and False otherwise.

                Dim aResidual_VWC As Double

                Dim nFitPoints As Integer
                Dim aSWCCDataPoints As List(Of Double)
                Dim aGWCPoints As List(Of Double)
                Dim nSWCCDataPoints As Integer
                Dim am As Double
                Dim ad As Double
                Dim amaxv, nmaxv, Sigma As Double
                Dim sngError As Double
                Dim mref As Integer
                Dim EV, X, AEV, maxSlope, aAirEntryValue As Double
                Dim aPoint As SIMPLE_2D_POINT_D

                nFitPoints = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points
                MaterialFittingAndEstimation.ErrorMsg.Clear()

                'get the original RWC value
                aResidual_VWC = aSoil.SeepSoilVG.Residual_VWC

                'start initializing my variables
                Put_vanGenuchten(False, 0, 0, 0, 0, 0, False, 0, 0, 0, aSoil)

                'Check if Saturated vwc is present in material properties field
                If aSoil.SoilSettings_General.IssatVWCValid() = False Then
                    ErrorMsg.Add(GlobalSettings.Language.Translate("SaturatedVwcMustBePresentInMaterialPropertiesDialog1", Nothing, Nothing, Nothing, Nothing, Nothing))

                    Return False
                End If

                'If curve is in the Library only then there is no need for all other checks
                If aSoil.SeepSoilVG.Source = SWCCEstimation.SWCC_ESTIMATION.LIBRARY Then
                    ' This runs after the reset above. A library curve returns False with ErrorMsg
                    ' empty and the VG fields left at their Double.MinValue markers.
                    Return False
                End If
                'make sure we have at least three swcc data points
                If aSoil.SoilData.VoledUserSuction Is Nothing OrElse aSoil.SoilData.VoledWater_Content Is Nothing Then
                    ErrorMsg.Add(GlobalSettings.Language.Translate("MustHaveAtLeast{param1}SWCCDataPointsToRun", CStr(3), Nothing, Nothing, Nothing, Nothing))
                    Return False
                End If

                'find the soil-water characteristic function using digitization
                aSWCCDataPoints = New List(Of Double)
                aGWCPoints = New List(Of Double)
                ' The digitizing source comes from SeepSoilFX.Source, not SeepSoilVG.Source.
                nSWCCDataPoints = SWCCEstimation.Digi_SWCC_ESTIMATION(aSoil, aSoil.SeepSoilFX.Source, aSWCCDataPoints, aGWCPoints, "SATURATION")
                If nSWCCDataPoints > 0 Then
                    Algorithms.Bubble_Sort_Ascending_ForDoubleList(aSWCCDataPoints.Count, aGWCPoints, aSWCCDataPoints)
                End If
                ' This checks the count from digitizing, so at least three points are needed even
                ' when user data passed the Nothing check above.
                If nSWCCDataPoints < 3 Then
                    ErrorMsg.Add(GlobalSettings.Language.Translate("MustHaveAtLeast{param1}SWCCDataPointsToRun", CStr(3), Nothing, Nothing, Nothing, Nothing))
                    Return False
                End If
                'initialize items before fitting curves
                amaxv = 0.001
                nmaxv = 2.0
                Sigma = 1.1
                am = 0.01

                ' These are standard phase relations, treating satVWC as porosity at full
                ' saturation. Example with Gs 2.65 and theta_s 0.40: alpha (void ratio) = 0.40 /
                ' 0.60 = 0.667.
                Dim depVar = aSoil.SoilSettings_General.SpecificGravity
                Dim berev = aSoil.SoilSettings_General.satVWC 'theta_s
                Dim alpha = berev / (1.0 - berev)

                ' This always reduces to 1 for 0 < theta_s < 1. Example: 0.40 * 1.667 / 0.667 =
                ' 1.0.
                Dim s_r = berev * (1.0 + alpha) / alpha

                ' This is saturated density, (Gs + e) / (1 + e) times water density. Example:
                ' (2.65 + 0.667) / 1.667 = 1.99 times DenWater.
                Dim aGTot = (depVar + s_r * alpha) / (1 + alpha) * DenWater

                ' This is saturated gravimetric water content, e / Gs. Example: 0.667 / 2.65 =
                ' 0.252.
                Dim GWC As Double = s_r * alpha / depVar
                ' Sigma is passed as mvg and is held at 1 here rather than fitted.
                Sigma = 1
                ' USCS percentages are preferred when validated, then USDA. Otherwise the
                ' SeepSoilVG percentages are used, and only that fallback divides by 100.
                If aSoil.GrainsizeDistribution IsNot Nothing AndAlso aSoil.GrainsizeDistribution.IsUSCSPercentageValidated() Then 'is the SOIL properties data source
                    SWCCEstimation.Digi_Vereecken(aSoil.GrainsizeDistribution.USCS_Percent_Sand, aSoil.GrainsizeDistribution.USCS_Percent_Clay,
                                                            aGTot, aSoil.GrainsizeDistribution.Percent_Organic, amaxv, nmaxv, aResidual_VWC, unitType)

                ElseIf aSoil.GrainsizeDistribution IsNot Nothing AndAlso aSoil.GrainsizeDistribution.IsUSDAPercentageValidated() Then
                    SWCCEstimation.Digi_Vereecken(aSoil.GrainsizeDistribution.USDA_Percent_Sand, aSoil.GrainsizeDistribution.USDA_Percent_Clay,
                                                          aGTot, aSoil.GrainsizeDistribution.Percent_Organic, amaxv, nmaxv, aResidual_VWC, unitType)
                Else
                    SWCCEstimation.Digi_Vereecken(aSoil.SeepSoilVG.Percent_Sand / 100.0, aSoil.SeepSoilVG.Percent_Clay / 100.0,
                                                          aGTot, aSoil.SeepSoilVG.Percent_Organic / 100.0, amaxv, nmaxv, aResidual_VWC, unitType)
                End If

                Dim e As New System.ComponentModel.CancelEventArgs(False)

                aResidual_VWC = aResidual_VWC / GWC

                aSoil.SeepSoilVG.Residual_VWC = aResidual_VWC
                aSoil.SeepSoilVG.vereecken_estimation = True

                Dim aSatVWC As Double = aSoil.SoilSettings_General.satVWC
                Dim H As Integer = aSWCCDataPoints.Count

                ' am is the residual term for genu in the loop below.
                am = aResidual_VWC

                Normalize(aGWCPoints, aSatVWC)

                'Sum of the squares of the values of y minus the "mean y" [y_hat()]
                Dim sstot As Double = CalcSStot(aGWCPoints, H)

                Dim sse As Double = 0
                For i As Integer = 0 To H - 1 'loop over soil data points
                    'calculate the difference between the data point and the VG model

                    sse = sse + ((aGWCPoints(i)) - (genu(aSWCCDataPoints(i),
                             amaxv, nmaxv, Sigma, am, 0, SVFlux.SWCC.SWCC_METHOD.vanGenuchten))) ^ 2

                Next
                Dim R2 = sse / sstot

                ' Passes 1 as the saturation value where the Peltatra routines pass satVWC. H is
                ' replaced by the point count Digi_SWCC returns.
                H = SYMENIAGraphRoutines.Digi_SWCC(unitType, aSoil, 1, amaxv, nmaxv, Sigma, am, SVFlux.SWCC.SWCC_METHOD.vanGenuchten, nFitPoints, aSWCCDataPoints, aGWCPoints, False, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)

                ' With two or fewer points this call is skipped. EV and aAirEntryValue then keep
                ' their default 0 and are stored as AEV and Max_Slope.
                If H > 2 Then Determine_AirEntry_Generic(H, aSWCCDataPoints, aGWCPoints, EV, X, sngError, aAirEntryValue, aPoint)

                AEV = EV
                maxSlope = aAirEntryValue

                Normalize(aGWCPoints, 1 / aSatVWC)

                ' blnFit True also sets vereecken_estimation True inside Put_vanGenuchten.
                Put_vanGenuchten(True, amaxv, nmaxv, Sigma, aResidual_VWC, ad, True, mref, AEV, maxSlope, aSoil)

                'update R^2 values
                UpdateRSquaredSWCCVG(aSoil)

                Return True


            End Function

            ''' <summary>
            ''' Builds a Peltatra–Xing curve from Torres D10 estimates. It digitizes that curve,
            ''' finds the air-entry value, residual water content and wilting point, and stores them
            ''' on SeepSoilFX.
            ''' </summary>
            Public Shared Function Control_Peltatra_Torres(ByRef aSoil As OneSoil, ByRef objSYMENIAModel As LanroRenModel, formTitleText As String) As Boolean

                'This function controls and coordinates the curve fitting process for thirteen different
                'nonlinear soil-water factor functions. Assuming the data has been input and converted
                'to the proper values, this function will write all soil data to the parameters of the
                'model. The return value is True if successful and False otherwise.

                Dim aResidual_VWC As Double
                Dim aDefault_HP As Double

                Dim nDataPoints As Integer
                Dim nFitPoints As Integer
                Dim aSWCCDataPoints As List(Of Double)
                Dim aGWCDataPoints As List(Of Double)
                Dim af As Double
                Dim nf As Double
                Dim mf As Double
                Dim sngError As Double
                Dim mseopt As Double
                Dim mref As Integer
                Dim sig As Double
                Dim Ovchng As Boolean = True
                Dim aSatValue As Double = aSoil.SoilSettings_General.satVWC
                Dim unit_type As GeneralDEF.UNIT_TYPE = aSoil.SoilUnit
                MaterialFittingAndEstimation.ErrorMsg.Clear()

                ' Resets the SeepSoilFX fit fields before any check, so every failure path leaves
                ' them reset or provisional.
                Put_Peltatra(False, 0, 0, 0, 0, 0, 0, False, 0, 0, 0, aSoil)

                'Check if Saturated vwc is present in material properties field
                If aSoil.SoilSettings_General.IssatVWCValid() Then

                    'NOTE: DO NOT NORMALIZE THE DATA!
                    If aSoil.SoilData.VoledUserSuction IsNot Nothing Then
                        aSWCCDataPoints = New List(Of Double)(aSoil.SoilData.VoledUserSuction)
                        aGWCDataPoints = New List(Of Double)(aSoil.SoilData.VoledWater_Content)
                        nDataPoints = aSWCCDataPoints.Count
                    End If

                    ' Writes af, nf, mf and hr onto SeepSoilFX. The next four lines read them
                    ' back, so this call must come first.
                    aSoil.SeepSoilFX.Set_Torres_D10(aSoil.SeepSoilFX)
                    af = aSoil.SeepSoilFX.af
                    nf = aSoil.SeepSoilFX.nf
                    mf = aSoil.SeepSoilFX.mf
                    aDefault_HP = aSoil.SeepSoilFX.hr
                    nDataPoints = 0

                    'find the fitting parameters
                    nFitPoints = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points

                    Dim sngSWCCDataPoints = New List(Of Double)
                    Dim sngGWCDataPoints = New List(Of Double)
                    Dim seepParams = GeneralCode.Find_Param(SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, aSoil, -1, Ovchng, af, nf, mf, aDefault_HP, 0, 0, 0, 0, 0, 0, 0, 0, 0)
                    If seepParams Then
                        ' Params were found, so digitize the curve they define
                        nDataPoints = SYMENIAGraphRoutines.Digi_SWCC(unit_type, aSoil, aSatValue, af, nf, mf, aDefault_HP, SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, nFitPoints, sngSWCCDataPoints, sngGWCDataPoints, False, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                    End If
                    aSWCCDataPoints = sngSWCCDataPoints
                    aGWCDataPoints = sngGWCDataPoints

                    If nDataPoints < 3 Then
                        ErrorMsg.Add(GlobalSettings.Language.Translate("MustHaveAtLeast{param1}SWCCDataPointsToRun", 3.ToString(), Nothing, Nothing, Nothing, Nothing))

                        'we always need three data points to find the fitting parameters
                        Return False

                    End If

                    'Default value for pressure is 1000000 Pa
                    sig = 1000000

                    ' 1,000,000 Pa is 1,000 kPa. For imperial soils it is converted so it matches
                    ' the units of the digitized suctions.
                    If unit_type = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                        sig = GeneralDEF.UNITS.ConvertUnits("Stress", False, sig)
                    End If

                    mref = 0

                    Dim aAirEntryValue As Double
                    'initialize
                    Dim aGivenSatTheta As Double = aSatValue

                    Dim H As Integer = aSWCCDataPoints.Count
                    Dim aSWCCPoints = aSWCCDataPoints
                    Normalize(aGWCDataPoints, aGivenSatTheta)

                    Dim EV, X, aFitError As Double
                    Dim aPoint As SIMPLE_2D_POINT_D
                    If H > 2 Then Determine_AirEntry_Generic(H, aSWCCPoints, aGWCDataPoints, EV, X, aFitError, aAirEntryValue, aPoint)

                    'need to denormalize or change back to what it was before in terms of magnitude

                    Normalize(aGWCDataPoints, 1.0 / aGivenSatTheta)

                    Put_Peltatra(True, af, nf, mf, aDefault_HP, 0, Double.MinValue, True, mref, EV, aAirEntryValue, aSoil)

                    aResidual_VWC = Determine_Theta_r(aSoil.SoilSettings_General.satVWC, af, nf, mf, aDefault_HP, sig, formTitleText)

                    ' hr is re-read from SeepSoilFX after the store and Determine_Theta_r, so
                    ' later steps use whatever value the soil now holds.
                    aDefault_HP = aSoil.SeepSoilFX.hr
                    If Not (aResidual_VWC > 0) Then 'there was an error
                        Exit Function
                    End If

                    'get the first estimate of the air entry value, which could be subsequently
                    'updated
                    Dim aAirEntry As Double

                    'this function could potentially be very slow and needs to be checked
                    aAirEntry = Determine_AirEntry(af, nf, mf, aDefault_HP, sig, mseopt, sngError, nFitPoints, aSoil, formTitleText)

                    'preliminary check
                    If aResidual_VWC <> aSoil.SeepSoilFX.Residual_VWC Then
                        ' R² values are refreshed only for SVFLUX and only when the new residual
                        ' differs from the stored one. This happens before the final store.
                        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
                            UpdateALLRSquared(objSYMENIAModel.svFEModelDataSource, aSoil, False)
                        End If
                    End If

                    ' This is the final store. The AEV comes from Determine_AirEntry and mseopt
                    ' fills the last numeric slot.
                    Put_Peltatra(True, af, nf, mf, aDefault_HP, aResidual_VWC, Double.MinValue, True, mref, aAirEntry, mseopt, aSoil)

                    ' Uses the same parameters and sig as the residual, and is written after
                    ' Put_Peltatra.
                    Dim wpCalc As Double = Determine_WiltingPoint(aSoil.SoilSettings_General.satVWC, af, nf, mf, aDefault_HP, sig, unit_type)
                    aSoil.SeepSoilFX.Wilting_point = wpCalc

                    Return True

                Else  'No saturation value
                    ErrorMsg.Add(GlobalSettings.Language.Translate("SaturatedVwcMustBePresentInMaterialPropertiesDialog", Nothing, Nothing, Nothing, Nothing, Nothing))
                End If

                Return False

            End Function

            ''' <summary>
            ''' Same flow as Control_Peltatra_Torres, but the starting parameters come from the
            ''' Zapata estimates. The unit type comes from the model's global settings rather than
            ''' from aSoil.SoilUnit.
            ''' </summary>
            Public Shared Function Control_Peltatra_Zapata(ByRef aSoil As OneSoil, ByRef objSYMENIAModel As LanroRenModel, formTitleText As String) As Boolean

                'This function controls and coordinates the curve fitting process for thirteen different
                'nonlinear soil-water factor functions. Assuming the data has been input and converted
                'to the proper values, this function will write all soil data to the parameters of the
                'model. The return value is True if successful and False otherwise.

                Dim aResidual_VWC As Double

                Dim nDataPoints As Integer
                Dim nFitPoints As Integer
                Dim aSWCCDataPoints As List(Of Double)
                Dim aGWCDataPoints As List(Of Double)
                Dim af As Double
                Dim nf As Double
                Dim mf As Double
                Dim sngError As Double
                Dim mseopt As Double
                Dim mref As Integer
                Dim sig As Double
                Dim Ovchng As Boolean = True
                Dim aSatValue As Double = aSoil.SoilSettings_General.satVWC
                Dim unit_type As GeneralDEF.UNIT_TYPE = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType
                MaterialFittingAndEstimation.ErrorMsg.Clear()

                Put_Peltatra(False, 0, 0, 0, 0, 0, 0, False, 0, 0, 0, aSoil)

                'Check if Saturated vwc is present in material properties field
                If aSoil.SoilSettings_General.IssatVWCValid() Then

                    'NOTE: DO NOT NORMALIZE THE DATA!
                    If aSoil.SoilData.VoledUserSuction IsNot Nothing Then
                        aSWCCDataPoints = New List(Of Double)(aSoil.SoilData.VoledUserSuction)
                        aGWCDataPoints = New List(Of Double)(aSoil.SoilData.VoledWater_Content)
                        nDataPoints = aSWCCDataPoints.Count
                    End If

                    ' Any other zapata_grainsize value leaves af, nf, mf and hr as they already
                    ' are on SeepSoilFX.
                    If aSoil.SeepSoilFX.zapata_grainsize = ZAPATA_GRAINSIZE.Fine Then
                        aSoil.SeepSoilFX.Set_Zapata_Curve_wPI(aSoil.SeepSoilFX)
                    ElseIf aSoil.SeepSoilFX.zapata_grainsize = ZAPATA_GRAINSIZE.Coarse Then
                        aSoil.SeepSoilFX.Set_Zapata_Curve_D60(aSoil.SeepSoilFX)
                    End If
                    af = aSoil.SeepSoilFX.af
                    nf = aSoil.SeepSoilFX.nf
                    mf = aSoil.SeepSoilFX.mf
                    Dim aDefault_HP As Double = aSoil.SeepSoilFX.hr
                    nDataPoints = 0

                    'find the fitting parameters
                    nFitPoints = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points
                    Dim sngSWCCDataPoints = New List(Of Double)
                    Dim sngGWCDataPoints = New List(Of Double)
                    Dim seepParams = GeneralCode.Find_Param(SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, aSoil, -1, Ovchng, af, nf, mf, aDefault_HP, 0, 0, 0, 0, 0, 0, 0, 0, 0)
                    If seepParams Then
                        ' Params were found, so digitize the curve they define
                        nDataPoints = SYMENIAGraphRoutines.Digi_SWCC(unit_type, aSoil, aSatValue, af, nf, mf, aDefault_HP, SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, nFitPoints, sngSWCCDataPoints, sngGWCDataPoints, False, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)
                    End If
                    aSWCCDataPoints = sngSWCCDataPoints
                    aGWCDataPoints = sngGWCDataPoints

                    If nDataPoints < 3 Then
                        ErrorMsg.Add(GlobalSettings.Language.Translate("MustHaveAtLeast{param1}SWCCDataPointsToRun", 3.ToString(), Nothing, Nothing, Nothing, Nothing))

                        'we always need three data points to find the fitting parameters
                        Return False

                    End If

                    'Default value for pressure is 1000000 Pa
                    sig = 1000000

                    If unit_type = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                        sig = GeneralDEF.UNITS.ConvertUnits("Stress", False, sig)
                    End If

                    mref = 0

                    Dim aGivenSatTheta As Double
                    Dim aAirEntryValue As Double
                    'initialize
                    aGivenSatTheta = aSatValue

                    Dim H As Integer = aSWCCDataPoints.Count
                    Dim aSWCCPoints = aSWCCDataPoints
                    ' This must stay paired with the reciprocal call below. The air-entry search
                    ' sees normalized data.
                    Normalize(aGWCDataPoints, aGivenSatTheta)

                    Dim EV, X, aFitError As Double
                    Dim aPoint As SIMPLE_2D_POINT_D
                    If H > 2 Then Determine_AirEntry_Generic(H, aSWCCPoints, aGWCDataPoints, EV, X, aFitError, aAirEntryValue, aPoint)

                    'need to denormalize or change back to what it was before in terms of magnitude

                    Normalize(aGWCDataPoints, 1.0 / aGivenSatTheta)

                    Put_Peltatra(True, af, nf, mf, aDefault_HP, 0, Double.MinValue, True, mref, EV, aAirEntryValue, aSoil)

                    aResidual_VWC = Determine_Theta_r(aSoil.SoilSettings_General.satVWC, af, nf, mf, aDefault_HP, sig, formTitleText)

                    ' hr is re-read after the provisional store and Determine_Theta_r.
                    aDefault_HP = aSoil.SeepSoilFX.hr
                    If Not (aResidual_VWC > 0) Then 'there was an error
                        Exit Function
                    End If

                    'get the first estimate of the air entry value, which could be subsequently
                    'updated
                    Dim aAirEntry As Double

                    'this function could potentially be very slow and needs to be checked
                    aAirEntry = Determine_AirEntry(af, nf, mf, aDefault_HP, sig, mseopt, sngError, nFitPoints, aSoil, formTitleText)

                    'preliminary check
                    If aResidual_VWC <> aSoil.SeepSoilFX.Residual_VWC Then
                        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
                            UpdateALLRSquared(objSYMENIAModel.svFEModelDataSource, aSoil, False)
                        End If
                    End If

                    Put_Peltatra(True, af, nf, mf, aDefault_HP, aResidual_VWC, Double.MinValue, True, mref, aAirEntry, mseopt, aSoil)

                    Dim wpCalc As Double = Determine_WiltingPoint(aSoil.SoilSettings_General.satVWC, af, nf, mf, aDefault_HP, sig, unit_type)
                    aSoil.SeepSoilFX.Wilting_point = wpCalc

                    Return True

                Else  'No saturation value
                    ErrorMsg.Add(GlobalSettings.Language.Translate("SaturatedVwcMustBePresentInMaterialPropertiesDialog", Nothing, Nothing, Nothing, Nothing, Nothing))
                End If

                Return False

            End Function

            ''' <summary>
            ''' With blnSet False, every numeric SeepSoilVG field becomes Double.MinValue. With
            ''' blnSet True, vereecken_estimation is set equal to blnFit, and callers that are not
            ''' Vereecken must clear it afterwards. nIterations is accepted but not written.
            ''' </summary>
            Private Shared Sub Put_vanGenuchten(ByVal blnSet As Boolean, ByVal avg As Double, ByVal nvg As Double, ByVal mvg As Double, ByVal vwc As Double, ByVal sngError As Double, ByVal blnFit As Boolean, ByVal nIterations As Integer, ByVal AEV As Double, ByVal maxSlope As Double, ByRef aSoil As OneSoil)

                'this routine puts the passed in constants into the appropriate parameters
                'if blnSet = false then this routine initializes the constants

                If blnSet = True Then
                    aSoil.SeepSoilVG.avg = avg
                    aSoil.SeepSoilVG.nvg = nvg
                    aSoil.SeepSoilVG.mvg = mvg
                    aSoil.SeepSoilVG.Residual_VWC = vwc
                    aSoil.SeepSoilVG.error = sngError
                    aSoil.SeepSoilVG.AEV = AEV
                    aSoil.SeepSoilVG.swcc_fit = blnFit
                    aSoil.SeepSoilVG.vereecken_estimation = blnFit
                    aSoil.SeepSoilVG.Max_Slope = maxSlope
                Else
                    aSoil.SeepSoilVG.avg = Double.MinValue
                    aSoil.SeepSoilVG.nvg = Double.MinValue
                    aSoil.SeepSoilVG.mvg = Double.MinValue
                    aSoil.SeepSoilVG.Residual_VWC = Double.MinValue
                    aSoil.SeepSoilVG.error = Double.MinValue
                    aSoil.SeepSoilVG.AEV = Double.MinValue
                    aSoil.SeepSoilVG.swcc_fit = False
                    aSoil.SeepSoilVG.vereecken_estimation = False
                    aSoil.SeepSoilVG.Max_Slope = Double.MinValue
                End If

            End Sub

            ''' <summary>
            ''' Least-squares van Genuchten fit. It does a four-parameter fit when IncludeRWCinFit
            ''' is set, and otherwise a three-parameter fit with the residual held at its prior
            ''' value.
            ''' </summary>
            Private Shared Function Control_Genuchten(ByRef nIterations As Integer, ByRef aSoil As OneSoil, unitType As GeneralDEF.UNIT_TYPE, ByVal nCurveType As Integer) As Boolean

                'This function controls and coordinates the curve fitting process for thirteen different
                'nonlinear soil-water factor functions. Assuming the data has been input and converted
                'to the proper values, this function will write all soil data to the parameters of the
                'model. The return value is True if successful and False otherwise.

                Dim nFitPoints As Integer
                Dim aSWCCDataPoints As List(Of Double)
                Dim aGWCDataPoints As List(Of Double)
                Dim nSWCCDataPoints As Integer
                Dim am As Double
                Dim ad As Double
                Dim amaxv, nmax, Sigma As Double
                Dim sngError, aInitial_Residual_VWC As Double
                Dim mseopt, Yhatmean As Double
                Dim mref As Integer

                nFitPoints = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points

                'limit to check
                Dim tolerance As Double = 0.05

                MaterialFittingAndEstimation.ErrorMsg.Clear()

                'get the original RWC value
                aInitial_Residual_VWC = aSoil.SeepSoilVG.Residual_VWC

                ' Returns False with no message, and before the reset, so the soil's existing VG
                ' values survive a unit mismatch.
                If aSoil.SoilUnit <> unitType Then
                    Return False
                End If

                'start initializing my variables
                Put_vanGenuchten(False, 0, 0, 0, 0, 0, False, 0, 0, 0, aSoil)

                'Check if Saturated vwc is present in material properties field
                If aSoil.SoilSettings_General.IssatVWCValid() = False Then
                    ' Returns False with no message, but after the reset below has cleared the VG
                    ' fields.
                    Return False
                End If

                'find the soil-water characteristic function using digitization
                aSWCCDataPoints = New List(Of Double)
                aGWCDataPoints = New List(Of Double)
                nSWCCDataPoints = SWCCEstimation.Digi_SWCC_ESTIMATION(aSoil, aSoil.SeepSoilVG.Source, aSWCCDataPoints, aGWCDataPoints, "SATURATION")
                If nSWCCDataPoints > 0 Then
                    'note that sort should be in descending order (i.e. saturation value -> residual value)
                    Algorithms.Bubble_Sort_Descending_ForDoubleList(aSWCCDataPoints.Count, aSWCCDataPoints, aGWCDataPoints)
                End If

                ' This is a warning only. Example: satVWC 0.40 and maximum data 0.37 differ by
                ' 8.1%, which is over 5%, so the message is added and fitting still runs.
                If aSoil.SeepSoilVG.Source = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                    Dim testmax As Double = Miscelllaneous.GetMaxValueFromListD(aSoil.SoilData.VoledWater_Content)
                    If (aGWCDataPoints IsNot Nothing AndAlso aGWCDataPoints.Count > 0 AndAlso (Math.Abs((aSoil.SoilSettings_General.satVWC - testmax)) / testmax > tolerance)) Then
                        ErrorMsg.Add(GlobalSettings.Language.Translate("TR_PoorFitOfSWCCDataMayOccurBecauseTheDifferenceBetweenThefirstSWCCDataPointAndTheEnteredSaturatedVWCValueIsgreaterThan{param1}Percent", (tolerance * 100).ToString, Nothing, Nothing, Nothing, Nothing))
                    End If
                End If
                If nSWCCDataPoints < 3 Then
                    ErrorMsg.Add(GlobalSettings.Language.Translate("MustHaveAtLeast{param1}SWCCDataPointsToRun", CStr(3), Nothing, Nothing, Nothing, Nothing))
                    Return False
                End If

                'initialize items before fitting curves
                amaxv = 0.001
                nmax = 2.0
                Sigma = 1.1
                ' Double.MinValue means no earlier residual was stored. In that case, or when the
                ' residual is fitted, 0.01 is the starting guess.
                If aInitial_Residual_VWC = Double.MinValue OrElse aSoil.SeepSoilVG.IncludeRWCinFit Then
                    am = 0.01
                Else
                    am = aInitial_Residual_VWC
                End If

                'fit the curve
                Dim satGWC = GeneralCode.GWCConvert2Satruation(GeneralCode.VWCConvert2GWC(aSoil.SoilSettings_General.satVWC, aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio), aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio)
                ' The four-parameter path allows 500 iterations and the three-parameter path 150.
                If aSoil.SeepSoilVG.IncludeRWCinFit Then

                    Curve_Fit_4parameter(unitType, aSoil, nCurveType, nSWCCDataPoints, aSWCCDataPoints, aGWCDataPoints, satGWC, amaxv, nmax, Sigma, am, 0, SVFlux.SWCC.SWCC_METHOD.vanGenuchten, ad, 500, mref, sngError, mseopt, Yhatmean, nFitPoints, Nothing, Nothing)
                    ' am returns scaled to saturation and is converted to volumetric here, e.g.
                    ' 0.05 * 0.40 = 0.02. Yhatmean, mref, sngError and mseopt fill the error,
                    ' iteration, AEV and max-slope slots by position. vereecken_estimation is
                    ' cleared after both branches because this call sets it True.
                    Put_vanGenuchten(True, amaxv, nmax, Sigma, am * aSoil.SoilSettings_General.satVWC, Yhatmean, True, mref, sngError, mseopt, aSoil)
                Else

                    ' In this branch, the residual stored afterwards is aInitial_Residual_VWC as
                    ' read at entry, or the 0.01 starting value when none was stored.
                    Curve_Fit(unitType, aSoil, nCurveType, nSWCCDataPoints, aSWCCDataPoints, aGWCDataPoints, satGWC, amaxv, nmax, Sigma, am, 0, SVFlux.SWCC.SWCC_METHOD.vanGenuchten, ad, 150, mref, sngError, mseopt, Yhatmean, nFitPoints, False, Nothing, Nothing)

                    'put all values into the data structure
                    Put_vanGenuchten(True, amaxv, nmax, Sigma, If(aInitial_Residual_VWC = Double.MinValue, 0.01, aInitial_Residual_VWC), Yhatmean, True, mref, sngError, mseopt, aSoil)
                End If
                'update R^2 values
                UpdateRSquaredSWCCVG(aSoil)
                'No longer a Vereecken estimate
                aSoil.SeepSoilVG.vereecken_estimation = False

                Return True

            End Function

#End Region

        End Class

    End Class

End Namespace
