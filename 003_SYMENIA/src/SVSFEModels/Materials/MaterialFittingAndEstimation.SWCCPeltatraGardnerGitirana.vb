' Fits three SWCC curve models to a soil's digitized points and stores the fitted parameters on
' that soil: Peltatra and Xing on SeepSoilFX, Gardner on SeepSoilG, and Gitirana and Peltatra on
' SeepSoilGF. Each Control_ function clears the shared ErrorMsg list and resets the model's stored
' values. It then checks the saturated VWC and the point count, gathers and sorts the points, and
' derives a saturation value from satVWC. Last, it runs an iterative fit from fixed starting
' guesses and writes the result through a Put_ helper. Failures add a translated message to
' ErrorMsg and return False, except a unit mismatch, which returns False silently.
' Curve_Fit_Gitirana is a bounded, line-searched quasi-Newton least-squares fit used only by the
' Gitirana path.
Imports SYMENIA.SYMENIAUtilities.Algorithms
Imports SYMENIA.SYMENIAGraphRoutines
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous
Imports SYMENIA.CalroTec
Imports SYMENIA.CytaDexRedux.Material.SoilSettings

Namespace SVSFEModels.Materials


    Partial Public Class MaterialFittingAndEstimation

        Partial Public Class SWCCMethods
#Region "Control SWCC Methods"

#Region "Peltatra and Xing"
            ''' <summary>
            ''' Fits Peltatra and Xing near-saturation curve-fit to the points gathered from the most recent estimation
            ''' This function has been altered to not work with juried data being put into the GrphDataDigi(n0.x, n1.x)
            ''' array dimension but just utilize the GrphDataDigi array which stores the most recient curve points 
            ''' </summary>
            ''' <param name="nCurveType">Type of curve the Differential or the normal curve</param>
            ''' <param name="nIterations"> number of iterations required to get solution</param>
            ''' <param name="aSoil">Current soil material</param>
            ''' <returns>Result of the curve fitting</returns>
            ''' <remarks></remarks>
            Private Shared Function Control_Peltatra(ByVal nCurveType As Integer, ByRef nIterations As Integer, ByRef aSoil As OneSoil,
                                                     ByRef objSYMENIAModel As LanroRenModel, ByVal formTitleText As String) As Boolean
                ' nIter is the graph's CurveFit_Points setting and is passed in the trailing
                ' point-count position of both Curve_Fit calls and to Determine_AirEntry.
                Dim nIter As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points
                Dim dblError As Double
                Dim tmpAEV As Double, dblResidual_VWC As Double, dblAEV As Double
                Dim slopeDeriv As Double, tmpGTD As Double, tmpGComp As Double
                Dim tmpGComp0 As Double, tmpResidual_VWC0 As Double
                Dim aStart As Double, pWC As Double, wp_live As Double
                Dim nIterationsForAEV As Integer
                Dim nPts As Double
                ' Stored as a fraction and shown to the user multiplied by 100, so 0.05 appears in
                ' the message as 5.
                Dim minErrorPercent As Double = 0.05 'if SWCC data 'error' is greater than this percent then warning a little curve occurs
                ' ErrorMsg is shared by every routine here, so it is cleared first; a caller that
                ' gets False reads the reasons from this list.
                ErrorMsg.Clear()

                ' Because this check runs before the reset below, a unit mismatch returns False
                ' without clearing the previously stored Peltatra values and without adding a
                ' message.
                If Not aSoil.SoilUnit = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType Then
                    Return 0
                End If
                ' Creates the estimation object only when it is missing; an existing one is kept
                ' as is.
                If aSoil.SeepSWCCEstimationGeneral Is Nothing Then
                    aSoil.SeepSWCCEstimationGeneral = New SWCCEstimation.SWCC_ESTIMATION_GENERAL
                End If

                'initialize values
                Put_Peltatra(False, 0, 0, 0, 0, 0, 0, False, 0, 0, 0, aSoil)
                ' 400 is the iteration cap for the second, refining Curve_Fit pass; the first pass
                ' is capped at 150.
                nIterationsForAEV = 400

                ' Runs after the reset, so a missing saturated VWC returns False with the soil
                ' already holding whatever the reset call stored.
                If Not aSoil.SoilSettings_General.IssatVWCValid Then
                    ErrorMsg.Add(GlobalSettings.Language.Translate("SaturatedVwcMustBePresentInMaterialPropertiesDialog", Nothing, Nothing, Nothing, Nothing, Nothing))
                    Return 0
                End If

                'Step 1: Gather points
                Dim nAvailableDataDigi As Integer
                Dim sPtTmp As New List(Of Double)
                Dim wc As New List(Of Double)
                ' Digi_SWCC_ESTIMATION fills both lists for the soil's SeepSoilFX.Source and
                ' returns how many points it produced; that count, not the list sizes, is what the
                ' checks and Curve_Fit use.
                nAvailableDataDigi = SWCCEstimation.Digi_SWCC_ESTIMATION(aSoil, aSoil.SeepSoilFX.Source, sPtTmp, wc, "SATURATION")

                ' Reorders both lists together with the same sort, before the count check, so it
                ' also runs when fewer than three points came back.
                Bubble_Sort_Descending_ForDoubleList(sPtTmp.Count, sPtTmp, wc)

                ' The Peltatra and Xing fit needs at least three points; with fewer, the fit is
                ' not attempted.
                If nAvailableDataDigi < 3 Then
                    ErrorMsg.Add(GlobalSettings.Language.Translate("MustHaveAtLeast{param1}SWCCDataPointsToRun", 3.ToString(), Nothing, Nothing, Nothing, Nothing))
                    Return 0
                End If

                ' Only experimental data is compared against the user's water-content entries;
                ' estimated sources skip this warning.
                If aSoil.SeepSoilFX.Source = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                    Dim max_water_content_data As Double = GetMaxValueFromListD(aSoil.SoilData.VoledWater_Content)
                    ' Warns without stopping. Example: satVWC 0.40 and data maximum 0.36 give
                    ' |0.04| / 0.36 = 0.111, above 0.05, so the message is added; a data maximum
                    ' of 0.39 gives 0.026 and no message.
                    If wc IsNot Nothing AndAlso wc.Count > 0 AndAlso Math.Abs(aSoil.SoilSettings_General.satVWC - max_water_content_data) / max_water_content_data > minErrorPercent Then
                        ErrorMsg.Add(GlobalSettings.Language.Translate("TR_PoorFitOfSWCCDataMayOccurBecauseTheDifferenceBetweenThefirstSWCCDataPointAndTheEnteredSaturatedVWCValueIsgreaterThan{param1}Percent", (minErrorPercent * 100.0).ToString, Nothing, Nothing, Nothing, Nothing))
                    End If
                End If

                'find maximum user inputted suction value and adjust if necessary
                pWC = 1000000.0F 'one million kPa seems reasonable
                If (aSoil.SeepSoilFX.Source = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL) Then
                    ' Takes the last entry of VoledUserSuction as the largest user suction, so
                    ' that list is expected to end with its highest value.
                    Dim maxSuctionFromUserData As Double = aSoil.SoilData.VoledUserSuction.Last

                    'fix to change pore water to larger value if it needs to be
                    If pWC < maxSuctionFromUserData Then
                        ' Widens pWC to the next power of ten past the suction's digit count.
                        ' Example: 2,500,000 becomes "2500000", 7 digits, so pWC = 10^8.
                        pWC = 10 ^ (CInt(maxSuctionFromUserData).ToString.Length + 1)
                    End If
                End If
                ' pWC is built in the units the comment above names and converted only for
                ' imperial models; SI models use it unchanged.
                If objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
                    pWC = UNITS.ConvertUnits("Stress", False, pWC)
                End If

                'initialize values for AEV routine
                aStart = 12.0
                ' Starting guesses for the four curve parameters; Curve_Fit receives them together
                ' with pWC, and the values they hold afterwards are what Put_Peltatra stores.
                tmpAEV = 1
                slopeDeriv = 1.0
                tmpGTD = 3000.0
                ' Reset so the count reported back reflects only this fit.
                nIterations = 0
                'Step 2: Compute estimate
                Dim dblSaturationPercent As Double = GWCConvert2Satruation(VWCConvert2GWC(aSoil.SoilSettings_General.satVWC, aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio), aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio)
                ' First pass, capped at 150 iterations. It gets new copies of the sorted lists, so
                ' the second pass below starts from the same unmodified points.
                Curve_Fit(objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, aSoil, nCurveType, nAvailableDataDigi, New List(Of Double)(sPtTmp), New List(Of Double)(wc), dblSaturationPercent, aStart, tmpAEV, slopeDeriv, tmpGTD, pWC, SWCC.SWCC_METHOD.PeltatraAndXing,
                           dblError, 150, nIterations, tmpGComp, dblResidual_VWC, nPts, nIter, False, Nothing, Nothing)

                ' Stores the first-pass parameters with a residual VWC of 0. If wp_live then turns
                ' out not to be positive, this is what remains stored when the function returns
                ' False.
                Put_Peltatra(True, aStart, tmpAEV, slopeDeriv, tmpGTD,
                         0, nPts, True, nIterations, tmpGComp, dblResidual_VWC, aSoil)
                ' Computes wp_live from satVWC, the first-pass parameters and pWC; its sign
                ' decides whether the refit runs.
                wp_live = Determine_Theta_r(aSoil.SoilSettings_General.satVWC, aStart, tmpAEV, slopeDeriv, tmpGTD, pWC, formTitleText)

                If wp_live > 0 Then
                    ' Refit with the 400 iteration cap, starting from whatever parameter values
                    ' the first pass left, on fresh copies of the sorted points.
                    Curve_Fit(objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, aSoil, nCurveType, nAvailableDataDigi, New List(Of Double)(sPtTmp), New List(Of Double)(wc), dblSaturationPercent, aStart, tmpAEV, slopeDeriv, tmpGTD, pWC, SWCC.SWCC_METHOD.PeltatraAndXing,
                              dblError, nIterationsForAEV, nIterations, tmpGComp, dblResidual_VWC, nPts, nIter, False, Nothing, Nothing)
                    ' The air-entry value comes from the refitted parameters and replaces tmpGComp
                    ' in the final store.
                    dblAEV = Determine_AirEntry(aStart, tmpAEV, slopeDeriv, tmpGTD, pWC, tmpGComp0, tmpResidual_VWC0, nIter, aSoil, formTitleText)

                    ' This comparison runs before the final Put_Peltatra call, so it sees the
                    ' residual VWC held before this fit. R-squared values are refreshed only for
                    ' the software ID checked here.
                    If wp_live <> aSoil.SeepSoilFX.Residual_VWC Then
                        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then UpdateALLRSquared(objSYMENIAModel.svFEModelDataSource, aSoil, False)
                    End If
                    ' Final store: wp_live goes into the residual VWC slot, and dblAEV takes the
                    ' slot that held tmpGComp in the first-pass store.
                    Put_Peltatra(True, aStart, tmpAEV, slopeDeriv, tmpGTD,
                          wp_live, nPts, True, nIterations, dblAEV, dblResidual_VWC, aSoil)
                    ' The wilting point is written directly on SeepSoilFX after the Put_Peltatra
                    ' call, using the same refitted parameters and pWC in the model's unit type.
                    aSoil.SeepSoilFX.Wilting_point = Determine_WiltingPoint(aSoil.SoilSettings_General.satVWC, aStart, tmpAEV, slopeDeriv, tmpGTD, pWC, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType)
                Else
                    ' A wp_live of zero or less makes the fit fail, and the first-pass store from
                    ' above stays on the soil.
                    Return 0
                End If
                Return 1
            End Function
#End Region
#Region "Gardner"

            ''' <summary>
            ''' Fits Gardner curve-fit to the points gathered from a Guelph Permeameter Measurement
            ''' This function has been altered to not work with juried data being put into the GrphDataDigi(n0.x, n1.x)
            ''' array dimension but just utilize the GrphDataDigi array which stores the most recient curve points
            ''' This code also does not update Residual VWC and AEV state variables within aSoil.SeepSoilG since
            ''' Gardner is used only within SVFlux and there is only one VWC value for SVFlux and that value is 
            ''' store in aSoil.SeepSoilFX.Residual_VWC. Within EvneRa the residual VWC is something the user can
            ''' specify Gardner settings within EvneRa.
            ''' </summary>
            ''' <param name="nIterations">number of iterations required to get solution</param>
            ''' <param name="aSoil">current material</param>
            ''' <param name="nCurveType">type of curve the Differential or the normal curve</param>
            Private Shared Function Control_Gardner(ByRef nIterations As Integer, ByRef aSoil As OneSoil, ByVal unitType As UNIT_TYPE, nCurveType As Integer) As Boolean
                ' Passed in the trailing point-count position of Curve_Fit, as in the Peltatra and
                ' Xing fit.
                Dim nIter As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points
                Dim dblError As Double
                Dim AEV As Double, MaxSlope As Double
                Dim Gros1 As Double, Gres1 As Double, Gagg1 As Double, GError1 As Double
                Dim AEV2 As Double
                Dim Old_Residual_VWC As Double
                Dim nIterationCounter As Integer, nMaxIterations As Integer
                Dim minErrorPercent As Double = 0.05 'if SWCC data 'error' is greater than this percent then warning a little curve occurs
                ' Unlike the other two fits, this one has no unit-type check, so it runs whatever
                ' the soil's unit is.
                ErrorMsg.Clear()

                'initialize values
                Put_Gardner(False, 0, 0, 0, 0, False, 0, 0, 0, aSoil)
                ' The Gardner fit makes a single Curve_Fit pass with this 400 iteration cap.
                nMaxIterations = 400

                If Not aSoil.SoilSettings_General.IssatVWCValid Then
                    ErrorMsg.Add(GlobalSettings.Language.Translate("SaturatedVwcMustBePresentInMaterialPropertiesDialog1", Nothing, Nothing, Nothing, Nothing, Nothing))
                    Return 0
                End If

                'Step 1: Gather points
                Dim sPtTmp As New List(Of Double), wc As New List(Of Double)
                ' Points are always gathered from the experimental source, whatever
                ' SeepSoilFX.Source is set to, while the warning check below does look at
                ' SeepSoilFX.Source.
                Dim nAvailableDataDigi As Integer = SWCCEstimation.Digi_SWCC_ESTIMATION(aSoil, SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL, sPtTmp, wc, "SATURATION")

                ' Sorting is skipped when no points came back.
                If nAvailableDataDigi > 0 Then
                    Bubble_Sort_Descending_ForDoubleList(sPtTmp.Count, sPtTmp, wc)
                End If

                If aSoil.SeepSoilFX.Source = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                    Dim max_water_content_data As Double = GetMaxValueFromListD(aSoil.SoilData.VoledWater_Content)
                    ' This warning comes before the point-count check, so it can be added even
                    ' when the fit then stops for having too few points.
                    If wc IsNot Nothing AndAlso wc.Count > 0 AndAlso Math.Abs(aSoil.SoilSettings_General.satVWC - max_water_content_data) / max_water_content_data > minErrorPercent Then
                        ErrorMsg.Add(GlobalSettings.Language.Translate("TR_PoorFitOfSWCCDataMayOccurBecauseTheDifferenceBetweenThefirstSWCCDataPointAndTheEnteredSaturatedVWCValueIsgreaterThan{param1}Percent", (minErrorPercent * 100.0).ToString, Nothing, Nothing, Nothing, Nothing))
                    End If
                End If

                ' Gardner needs only two points, one fewer than the other two fits.
                If nAvailableDataDigi < 2 Then
                    ErrorMsg.Add(GlobalSettings.Language.Translate("MustHaveAtLeast{param1}SWCCDataPointsToRun", 2, Nothing, Nothing, Nothing, Nothing))
                    Return 0
                End If

                'initialize values
                Gros1 = 0.001
                ' Starting guesses. Curve_Fit receives them positionally in the slots the Peltatra
                ' and Xing fit uses for aStart, tmpAEV, slopeDeriv and tmpGTD, in the order Gros1,
                ' GError1, Gres1, Gagg1.
                Gagg1 = 0.01
                Gres1 = 0.1
                GError1 = 1.1

                ' Converts satVWC to gravimetric water content and then to a saturation value
                ' using specific gravity and void ratio.
                Dim dblSaturationPercent As Double = GWCConvert2Satruation(VWCConvert2GWC(aSoil.SoilSettings_General.satVWC, aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio), aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio)
                ' The lists are passed directly, not copied, because nothing reads them after this
                ' single pass. AEV2 is never assigned, so it enters with 0 in the slot where the
                ' Peltatra and Xing fit passes pWC.
                Curve_Fit(unitType, aSoil, nCurveType, nAvailableDataDigi, sPtTmp, wc, dblSaturationPercent, _
                    Gros1, GError1, Gres1, Gagg1, _
                    AEV2, SWCC.SWCC_METHOD.Gardner, _
                    dblError, nMaxIterations, _
                    nIterationCounter, AEV, _
                    MaxSlope, Old_Residual_VWC, nIter, False, Nothing, Nothing)

                ' Gres1 is scaled by satVWC before it is stored as residual VWC; for example, 0.1
                ' with satVWC 0.40 stores 0.04. The value Curve_Fit leaves in Old_Residual_VWC
                ' goes into the error field, and Gagg1 is not stored.
                Put_Gardner(True, Gros1, GError1, Gres1 * aSoil.SoilSettings_General.satVWC, Old_Residual_VWC, True, nIterationCounter, AEV, MaxSlope, aSoil)
                ' Runs only after a completed fit has been stored; none of the early returns reach
                ' it.
                UpdateRSquaredSWCCG(aSoil)

                ' The Gardner result is not checked, so any fit that reaches Curve_Fit returns
                ' True.
                Return 1
            End Function
            ''' <summary>
            ''' Writes the Gardner fields of SeepSoilG. A False flag ignores every value argument
            ''' and marks the fit as unset.
            ''' </summary>
            Private Shared Sub Put_Gardner(ByVal blnSet As Boolean, ByVal ag As Double, ByVal ng As Double, ByVal vwc As Double, ByVal dblError As Double, ByVal blnFit As Boolean, ByVal nIterations As Integer, ByVal AEV As Double, ByVal maxSlope As Double, ByRef aSoil As OneSoil)
                If blnSet Then
                    aSoil.SeepSoilG.ag = ag
                    aSoil.SeepSoilG.ng = ng
                    aSoil.SeepSoilG.Residual_VWC = vwc
                    aSoil.SeepSoilG.error = dblError
                    aSoil.SeepSoilG.swcc_fit = blnFit
                    aSoil.SeepSoilG.Max_Slope = maxSlope
                    aSoil.SeepSoilG.AEV = AEV
                Else
                    ' Double.MinValue acts as the unset marker for each numeric field, with
                    ' swcc_fit cleared alongside.
                    aSoil.SeepSoilG.ag = Double.MinValue
                    aSoil.SeepSoilG.ng = Double.MinValue
                    aSoil.SeepSoilG.Residual_VWC = Double.MinValue
                    aSoil.SeepSoilG.error = Double.MinValue
                    aSoil.SeepSoilG.swcc_fit = False
                    aSoil.SeepSoilG.Max_Slope = Double.MinValue
                    aSoil.SeepSoilG.AEV = Double.MinValue
                End If
            End Sub


#End Region
#Region "Gitirana and Peltatra"
            ''' <summary>
            ''' Fits Gitirana curve-fit to the points gathered from the most recent estimation
            ''' This function has been altered to not work with juried data being put into the GrphDataDigi(n0.x, n1.x)
            ''' array dimension but just utilize the GrphDataDigi array which stores the most recient curve points 
            ''' </summary>
            ''' <param name="nIterations"> number of iterations required to get solution</param>
            ''' <param name="aSoil">Current soil material</param>
            ''' <returns>Result of the curve fitting</returns>
            ''' <remarks></remarks>
            Private Shared Function Control_Gitirana(ByRef nIterations As Integer, ByRef aSoil As OneSoil, ByRef svDataSource As SYMENIAFrontEndModelSource, ByVal formTitleText As String) As Boolean
                ' Passed to Curve_Fit_Gitirana as nPts, the number of curve points Digi_SWCC
                ' regenerates after the fit.
                Dim nIter As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points
                Dim dblError As Double
                Dim AEV As Double, dblAEV2 As Double
                Dim MaxSlope As Double
                Dim Yb0 As Double, Yres0 As Double, Sres0 As Double, agg0 As Double
                Dim minErrorPercent As Double = 0.05 'if SWCC data 'error' is greater than this percent then warning a little curve occurs
                ErrorMsg.Clear()

                ' As in the Peltatra and Xing fit, mismatched units return False with no message.
                If Not aSoil.SoilUnit = svDataSource.GlobalModelSettings.UnitType Then
                    Return 0
                End If

                'initialize values
                Put_Gitirana(False, 0, 0, 0, 0, 0, 0, False, 0, 0, 0, aSoil)

                ' Checked after the reset, so a failure here leaves the reset SeepSoilGF values in
                ' place.
                If Not aSoil.SoilSettings_General.IssatVWCValid Then
                    ErrorMsg.Add(GlobalSettings.Language.Translate("SaturatedVwcMustBePresentInMaterialPropertiesDialog", Nothing, Nothing, Nothing, Nothing, Nothing))
                    Return 0
                End If

                'Step 1: Gather points
                Dim sPtTmp As New List(Of Double), wc As New List(Of Double)
                ' Points come from SeepSoilGF.Source, the source set for this model, not from the
                ' SeepSoilFX one.
                Dim nAvailableDataDigi As Integer = SWCCEstimation.Digi_SWCC_ESTIMATION(aSoil, aSoil.SeepSoilGF.Source, sPtTmp, wc, "SATURATION")

                ' Requires at least three points and checks this before sorting, unlike the
                ' Peltatra and Xing fit.
                If Not nAvailableDataDigi > 2 Then
                    ErrorMsg.Add(GlobalSettings.Language.Translate("MustHaveAtLeast{param1}SWCCDataPointsToRun", 3.ToString(), Nothing, Nothing, Nothing, Nothing))
                    Return 0
                End If
                ' Both lists are reordered together so each water content stays paired with its x
                ' value.
                Bubble_Sort_Descending_ForDoubleList(sPtTmp.Count, sPtTmp, wc)

                If aSoil.SeepSoilGF.Source = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL Then
                    Dim max_water_content_data As Double = GetMaxValueFromListD(aSoil.SoilData.VoledWater_Content)
                    If wc IsNot Nothing AndAlso wc.Count > 0 AndAlso Math.Abs(aSoil.SoilSettings_General.satVWC - max_water_content_data) / max_water_content_data > minErrorPercent Then
                        ErrorMsg.Add(GlobalSettings.Language.Translate("TR_PoorFitOfSWCCDataMayOccurBecauseTheDifferenceBetweenThefirstSWCCDataPointAndTheEnteredSaturatedVWCValueIsgreaterThan{param1}Percent", (minErrorPercent * 100.0).ToString, Nothing, Nothing, Nothing, Nothing))
                    End If
                End If

                ' Starting guesses for Yb, Yres, Sres and agg. Each lies strictly inside the
                ' ranges Curve_Fit_Gitirana enforces: (0, 500), (0, 1000), (0, 200) and (0, 200).
                Yb0 = 1.0
                Yres0 = 55.0
                Sres0 = 0.1
                agg0 = 0.1
                nIterations = 0
                Dim dblSaturationPercent As Double = GWCConvert2Satruation(VWCConvert2GWC(aSoil.SoilSettings_General.satVWC, aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio), aSoil.SoilSettings_General.SpecificGravity, aSoil.SoilSettings_General.VoidRatio)
                ' Capped at 150 iterations on copies of the lists, since the fit rescales and may
                ' refill the lists it gets. fCorrectedError comes back in dblAEV2, and the integer
                ' result is ignored.
                Curve_Fit_Gitirana(svDataSource.GlobalModelSettings.UnitType, aSoil, nAvailableDataDigi, New List(Of Double)(sPtTmp), New List(Of Double)(wc), dblSaturationPercent,
                                  Yb0, Yres0, Sres0, agg0, SWCC.SWCC_METHOD.GitiranaAndPeltatra,
                                  dblError, 150, nIterations,
                                  AEV, MaxSlope, dblAEV2,
                                  nIter)
                ' The residual VWC is stored as 0, and the corrected-error statistic from the fit
                ' goes into the error field.
                Put_Gitirana(True, Yb0, Yres0, Sres0, agg0,
                         0, dblAEV2, True, nIterations, AEV, MaxSlope, aSoil)
                ' Returns True once the fit has run, even if Curve_Fit_Gitirana caught an
                ' exception; that exception text is then in ErrorMsg.
                Return 1
            End Function


#End Region

#Region "Private Functions"
            ''' <summary>
            ''' Minimizes the sum of squared differences between wc, rescaled by Theta_S, and
            ''' genu_15(ms, p1..p4), with a quasi-Newton loop. The loop keeps a 4x4 scaling matrix A
            ''' and a direction b, takes backtracking steps, and rejects moves outside fixed
            ''' parameter bounds. On return, p1..p4 hold the fit and errr holds the final
            ''' squared-error sum. fCorrectedError holds 1 - errr / SSA0, and dblAEV and m_steep
            ''' come from air-entry analysis of the regenerated curve.
            ''' </summary>
            Private Shared Function Curve_Fit_Gitirana(ByVal unitType As UNIT_TYPE, ByVal currentSoil As OneSoil, ByVal k As Integer, ByVal ms As List(Of Double), ByVal wc As List(Of Double), ByVal Theta_S As Double, _
                                                    ByRef p1 As Double, ByRef p2 As Double, ByRef p3 As Double, ByRef p4 As Double, ByVal theswccMethod As SWCC.SWCC_METHOD, _
                                                    ByRef errr As Double, ByVal nMaxIterations As Integer, ByRef nIterations As Integer, _
                                                    ByRef dblAEV As Double, ByRef m_steep As Double, ByRef fCorrectedError As Double, ByVal nPts As Integer, _
                                                    Optional ByVal xtmp As List(Of Double) = Nothing, Optional ByVal ytmp As List(Of Double) = Nothing) As Integer
                Dim nResult As Integer
                ' The loop stops once both the gradient-sum magnitude and the squared error fall
                ' to these tolerances.
                Dim f As Double, g As Double  'Tolerances
                ' b is the search direction for the four parameters, and A maps the four residual
                ' sums onto that direction.
                Dim b(0 To 3) As Double, A(0 To 3, 0 To 3) As Double
                Try
                    ' Preset so that an exception caught before the normal-completion assignment
                    ' below returns 3.
                    nResult = 3
                    Dim s22a As Double, s33a As Double, s44a As Double
                    Dim sum2am As Double, sum3am As Double, sum4am As Double
                    Dim res1 As Double, res2 As Double, res3 As Double, res4 As Double
                    Dim magres As Double
                    Dim i1 As Integer, i2 As Integer, Jter As Integer, mits As Integer, MS1 As Integer
                    Dim s22 As Double, s33 As Double, s44 As Double, res40a As Double
                    Dim sum2m As Double, sum3m As Double, sum4m As Double, sum4mp As Double
                    Dim slim As Double, dlim As Double
                    Dim tmpb As Double, tmpc As Double, aStart As Double, slopeDeriv As Double
                    Dim Yb As Double, Yres As Double, Sres As Double, dblAEV0AndAEV1Diff As Double
                    Dim tot0 As Double
                    Dim SSA0 As Double
                    Dim nFoundMinVWCForDual As Boolean

                    ' Nothing in this routine sets this flag to True, so normal completion yields
                    ' a result of 1.
                    nFoundMinVWCForDual = False
                    If theswccMethod <> SWCC.SWCC_METHOD.Gardner Then
                        ' The Gardner branch uses looser tolerances, although the only caller
                        ' shown passes GitiranaAndPeltatra.
                        f = 0.0001 : g = 0.0001
                    Else
                        f = 0.003 : g = 0.003
                    End If
                    ' mits divides the trial step size at each line-search try; it starts at 2, so
                    ' steps halve.
                    mits = 2
                    ' Upper bounds for the trial values of p1 and p2; s22a and s33a below bound p3
                    ' and p4 at 200.
                    slim = 500.0 : dlim = 1000.0
                    s22a = 200#
                    s33a = 200#
                    ' Lower bounds, all 0; a trial value at or below its bound is rejected.
                    sum2am = 0
                    sum3am = 0
                    sum4am = 0
                    s44a = 0

                    errr = 0
                    res1 = 0
                    res2 = 0
                    res3 = 0
                    res4 = 0

                    Jter = 0
                    ' Rescales wc in place by Theta_S; the matching call at the end uses the
                    ' reciprocal to reverse it.
                    Normalize(wc, Theta_S)
                    ' SSA0 is the total sum of squares of the rescaled data and is the denominator
                    ' of the corrected-error statistic.
                    SSA0 = CalcSStot(wc, k)

                    ' Squared error of the starting parameters, the value that every line-search
                    ' trial must beat.
                    For i1 = 0 To k - 1
                        errr = errr + (Math.Pow((wc(i1) - genu_15(ms(i1), p1, p2, p3, p4)), 2))
                    Next

                    ' Each sum pairs a point's residual with pYb, pYres, pSres or pagg for that
                    ' parameter. The last argument is that parameter's range width: 500, 1000, 200
                    ' and 200.
                    For i1 = 0 To k - 1
                        res1 = res1 + (wc(i1) - genu_15(ms(i1), p1, p2, p3, p4)) * pYb(ms(i1), p1, p2, p3, p4, slim - sum2am)
                        res2 = res2 + (wc(i1) - genu_15(ms(i1), p1, p2, p3, p4)) * pYres(ms(i1), p1, p2, p3, p4, dlim - sum3am)
                        res3 = res3 + (wc(i1) - genu_15(ms(i1), p1, p2, p3, p4)) * pSres(ms(i1), p1, p2, p3, p4, s22a - sum4am)
                        res4 = res4 + (wc(i1) - genu_15(ms(i1), p1, p2, p3, p4)) * pagg(ms(i1), p1, p2, p3, p4, s33a - s44a)
                    Next

                    res1 = res1 * 2
                    res2 = res2 * 2
                    res3 = res3 * 2
                    res4 = res4 * 2
                    ' The L1 magnitude of the four sums, compared with f to decide convergence.
                    magres = Math.Abs(res1) + Math.Abs(res2) + Math.Abs(res3) + Math.Abs(res4)

                    ' A starts diagonal, each entry scaled by |p / (2 res)|. Example: p1 = 1 and
                    ' res1 = 0.25 give A(0,0) = 2. A zero sum uses 2e-20 as the divisor, so p1 = 1
                    ' gives 5e19.
                    If res1 <> 0 Then
                        A(0, 0) = Math.Abs(p1 / (2 * res1))
                    Else
                        A(0, 0) = Math.Abs(p1 / 0.00000000000000000002)
                    End If
                    A(0, 1) = 0
                    A(0, 2) = 0
                    A(0, 3) = 0

                    A(1, 0) = 0
                    If res2 <> 0 Then
                        A(1, 1) = Math.Abs(p2 / (2 * res2))
                    Else
                        A(1, 1) = Math.Abs(p2 / 0.00000000000000000002)
                    End If
                    A(1, 2) = 0
                    A(1, 3) = 0

                    A(2, 0) = 0
                    A(2, 1) = 0
                    If res3 <> 0 Then
                        A(2, 2) = Math.Abs(p3 / (2 * res3))
                    Else
                        A(2, 2) = Math.Abs(p3 / 0.00000000000000000002)
                    End If
                    A(2, 3) = 0

                    A(3, 0) = 0
                    A(3, 1) = 0
                    A(3, 2) = 0
                    If res4 <> 0 Then
                        A(3, 3) = Math.Abs(p4 / (2 * res4))
                    Else
                        A(3, 3) = Math.Abs(p4 / 0.00000000000000000002)
                    End If

                    ' Runs until the residual sums or the squared error reach their tolerance, or
                    ' the iteration cap is hit.
                    While magres > f And errr > g And Jter < nMaxIterations
                        Jter = Jter + 1
                        ' The direction is -A times the vector of residual sums.
                        b(0) = -A(0, 0) * res1 - A(0, 1) * res2 - A(0, 2) * res3 - A(0, 3) * res4
                        b(1) = -A(1, 0) * res1 - A(1, 1) * res2 - A(1, 2) * res3 - A(1, 3) * res4
                        b(2) = -A(2, 0) * res1 - A(2, 1) * res2 - A(2, 2) * res3 - A(2, 3) * res4
                        b(3) = -A(3, 0) * res1 - A(3, 1) * res2 - A(3, 2) * res3 - A(3, 3) * res4

                        ' Negates b when its dot product with the residual sums is positive, so
                        ' that product is never positive after this step.
                        If (((b(0) * res1) + (b(1) * res2) + (b(2) * res3) + (b(3) * res4)) > 0) Then
                            b(0) = -b(0)
                            b(1) = -b(1)
                            b(2) = -b(2)
                            b(3) = -b(3)
                        End If

                        ' tmpc is divided by mits at the top of every try. With mits = 2 the tries
                        ' are 1, 0.5, 0.25 and so on; with mits = 3 they are 0.667, 0.222 and so
                        ' on.
                        tmpc = 2
                        MS1 = 0
                        Do
                            MS1 = MS1 + 1
                            tmpc = tmpc / mits

                            s22 = p1 + (tmpc * b(0))
                            s33 = p2 + (tmpc * b(1))
                            s44 = p3 + (tmpc * b(2))
                            res40a = p4 + (tmpc * b(3))

                            ' Keeps shrinking the step until the trial p1 is positive, giving up
                            ' once the step falls below 1e-10.
                            While s22 <= 0
                                tmpc = tmpc / mits
                                s22 = p1 + (tmpc * b(0))
                                s33 = p2 + (tmpc * b(1))
                                s44 = p3 + (tmpc * b(2))
                                res40a = p4 + (tmpc * b(3))
                                If tmpc < 0.0000000001 Then
                                    Exit While
                                End If
                            End While

                            ' A non-positive current p1 ends the line search immediately.
                            If p1 <= 0 Then
                                Exit Do
                            End If

                            'put limits on sum of squares residual
                            If s22 <= sum2am Then s22 = p1
                            ' A rejected trial value falls back to the parameter's current value
                            ' rather than being clamped to the bound.
                            If s33 <= sum3am Then s33 = p2
                            If s44 <= sum4am Then s44 = p3
                            If res40a <= s44a Then res40a = p4

                            'put limits on SSA curve
                            If s22 >= slim Then
                                s22 = p1
                            End If
                            ' The same fallback applies at the upper bounds: 500, 1000, 200 and
                            ' 200.
                            If s33 >= dlim Then
                                s33 = p2
                            End If
                            If s44 >= s22a Then
                                s44 = p3
                            End If
                            If res40a >= s33a Then
                                res40a = p4
                            End If

                            ' now find new residual
                            tot0 = 0
                            ' Squared error of the trial values. The Do repeats until it drops
                            ' below errr or 20 tries have been made.
                            For i1 = 0 To k - 1
                                tot0 = tot0 + (Math.Pow((wc(i1) - genu_15(ms(i1), s22, s33, s44, res40a)), 2))
                            Next
                        Loop While tot0 >= errr And MS1 < 20

                        ' errr takes the last trial's sum even when all 20 tries failed to lower
                        ' it.
                        errr = tot0
                        If tmpc > 0.75 Then
                            b(0) = b(0) * tmpc
                            b(1) = b(1) * tmpc
                            b(2) = b(2) * tmpc
                            b(3) = b(3) * tmpc
                            For i1 = 0 To 3
                                For i2 = 0 To 3
                                    A(i1, i2) = A(i1, i2) * tmpc
                                Next
                            Next
                        End If

                        ' The trial values become the current parameters, including any that fell
                        ' back to their old value.
                        p1 = s22
                        p2 = s33
                        p3 = s44
                        p4 = res40a
                        ' find coefficients c22, c33, and lamda for the next loop
                        sum2m = 0
                        sum3m = 0
                        sum4m = 0
                        sum4mp = 0

                        ' Residual sums at the new parameters; the differences from res1..res4
                        ' drive the matrix update below.
                        For i1 = 0 To k - 1
                            sum2m = sum2m + ((wc(i1) - genu_15(ms(i1), p1, p2, p3, p4)) * pYb(ms(i1), p1, p2, p3, p4, slim - sum2am))
                            sum3m = sum3m + ((wc(i1) - genu_15(ms(i1), p1, p2, p3, p4)) * pYres(ms(i1), p1, p2, p3, p4, dlim - sum3am))
                            sum4m = sum4m + ((wc(i1) - genu_15(ms(i1), p1, p2, p3, p4)) * pSres(ms(i1), p1, p2, p3, p4, s22a - sum4am))
                            sum4mp = sum4mp + ((wc(i1) - genu_15(ms(i1), p1, p2, p3, p4)) * pagg(ms(i1), p1, p2, p3, p4, s33a - s44a))
                        Next

                        sum2m = sum2m * 2
                        sum3m = sum3m * 2
                        sum4m = sum4m * 2
                        sum4mp = sum4mp * 2

                        ' b becomes b - A·y, where y is the change in the four residual sums
                        ' across this step.
                        b(0) = b(0) - A(0, 0) * (sum2m - res1) - A(0, 1) * (sum3m - res2) - A(0, 2) * (sum4m - res3) - A(0, 3) * (sum4mp - res4)
                        b(1) = b(1) - A(1, 0) * (sum2m - res1) - A(1, 1) * (sum3m - res2) - A(1, 2) * (sum4m - res3) - A(1, 3) * (sum4mp - res4)
                        b(2) = b(2) - A(2, 0) * (sum2m - res1) - A(2, 1) * (sum3m - res2) - A(2, 2) * (sum4m - res3) - A(2, 3) * (sum4mp - res4)
                        b(3) = b(3) - A(3, 0) * (sum2m - res1) - A(3, 1) * (sum3m - res2) - A(3, 2) * (sum4m - res3) - A(3, 3) * (sum4mp - res4)

                        ' tmpc is reused to hold b·y, the denominator of the rank-one update.
                        tmpc = b(0) * (sum2m - res1) + b(1) * (sum3m - res2) + b(2) * (sum4m - res3) + b(3) * (sum4mp - res4)
                        tmpb = Math.Sqrt(b(0) * b(0) + b(1) * b(1) + b(2) * b(2) + b(3) * b(3))
                        ' aStart is reused here as |y|, the length of the change vector.
                        aStart = Math.Sqrt((sum2m - res1) * (sum2m - res1) + (sum3m - res2) * (sum3m - res2) + (sum4m - res3) * (sum4m - res3) + (sum4mp - res4) * (sum4mp - res4))

                        'update c22 and slope for line search
                        res1 = sum2m
                        res2 = sum3m
                        res3 = sum4m
                        res4 = sum4mp

                        ' magres is refreshed for the loop's convergence test.
                        magres = Math.Abs(res1) + Math.Abs(res2) + Math.Abs(res3) + Math.Abs(res4)
                        ' slopeDeriv is the cosine between b and y. Example: b = (1,0,0,0) and y =
                        ' (0.5,0,0,0) give 0.5 / (1 × 0.5) = 1, so the update is applied. A zero
                        ' length makes the divisor 1e-20.
                        If ((tmpb = 0) Or (aStart = 0)) Then
                            slopeDeriv = tmpc / 0.00000000000000000001
                        Else
                            slopeDeriv = tmpc / (tmpb * aStart)
                        End If

                        ' A cosine under 1e-6 or a line search that used all 20 tries resets A to
                        ' the diagonal form built from the new sums, dropping what it had
                        ' accumulated.
                        If slopeDeriv < 0.000001 Or MS1 >= 20 Then
                            If res1 <> 0 Then
                                A(0, 0) = Math.Abs(p1 / (2 * res1))
                            Else
                                A(0, 0) = Math.Abs(p1 / 0.00000000000000000002)
                            End If
                            A(0, 1) = 0
                            A(0, 2) = 0
                            A(0, 3) = 0

                            A(1, 0) = 0
                            If res2 <> 0 Then
                                A(1, 1) = Math.Abs(p2 / (2 * res2))
                            Else
                                A(1, 1) = Math.Abs(p2 / 0.00000000000000000002)
                            End If
                            A(1, 2) = 0
                            A(1, 3) = 0

                            A(2, 0) = 0
                            A(2, 1) = 0
                            If res3 <> 0 Then
                                A(2, 2) = Math.Abs(p3 / (2 * res3))
                            Else
                                A(2, 2) = Math.Abs(p3 / 0.00000000000000000002)
                            End If
                            A(2, 3) = 0

                            A(3, 0) = 0
                            A(3, 1) = 0
                            A(3, 2) = 0
                            If res4 <> 0 Then
                                A(3, 3) = Math.Abs(p4 / (2 * res4))
                            Else
                                A(3, 3) = Math.Abs(p4 / 0.00000000000000000002)
                            End If
                        Else
                            ' Otherwise A gains the outer product of b divided by b·y.
                            A(0, 0) = A(0, 0) + (b(0) * b(0) / tmpc)
                            A(1, 1) = A(1, 1) + (b(1) * b(1) / tmpc)
                            A(2, 2) = A(2, 2) + (b(2) * b(2) / tmpc)
                            A(3, 3) = A(3, 3) + (b(3) * b(3) / tmpc)

                            A(0, 1) = A(0, 1) + (b(0) * b(1) / tmpc)
                            A(0, 2) = A(0, 2) + (b(0) * b(2) / tmpc)
                            A(0, 3) = A(0, 3) + (b(0) * b(3) / tmpc)
                            A(1, 2) = A(1, 2) + (b(1) * b(2) / tmpc)
                            A(1, 3) = A(1, 3) + (b(1) * b(3) / tmpc)
                            A(2, 3) = A(2, 3) + (b(2) * b(3) / tmpc)

                            ' The lower triangle is copied from the upper so A stays symmetric.
                            A(1, 0) = A(0, 1)
                            A(2, 0) = A(0, 2)
                            A(3, 0) = A(0, 3)
                            A(2, 1) = A(1, 2)
                            A(3, 1) = A(1, 3)
                            A(3, 2) = A(2, 3)
                        End If

                        ' Every 25 iterations mits grows by 1, up to 20 and not for Gardner, so
                        ' later line searches shrink their steps faster.
                        If (Jter Mod 25 = 0) And (mits < 20) And (theswccMethod <> SWCC.SWCC_METHOD.Gardner) Then mits = mits + 1

                        ' Refreshes the corrected-error value every 10 iterations, so it is
                        ' current if the loop ends early.
                        If (Jter Mod 10 = 0) Then
                            fCorrectedError = 1.0 - (errr / SSA0)
                        End If
                    End While

                    ' determine if any routine failed
                    If Not nFoundMinVWCForDual Then
                        nResult = 1
                    End If

                    'Correct Error statistic
                    If SSA0 > 0 Then
                        ' Example: errr 0.02 and SSA0 0.5 give 1 - 0.04 = 0.96. With SSA0 of 0 or
                        ' less, this block is skipped and dblAEV and m_steep keep their incoming
                        ' values.
                        fCorrectedError = 1.0 - (errr / SSA0)

                        ' k is reassigned to the count Digi_SWCC returns after regenerating curve
                        ' points from the fitted parameters into ms and wc.
                        k = SYMENIAGraphRoutines.Digi_SWCC(unitType, currentSoil, 1.0, p1, p2, p3, p4, theswccMethod, _
                                      nPts, ms, wc, False, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)

                        ' With two or fewer regenerated points the air-entry analysis is skipped.
                        If k > 2 Then
                            Determine_AirEntry_Generic(k, ms, wc, Yb, dblAEV0AndAEV1Diff, Yres, Sres, Nothing)
                        End If
                        ' If the analysis was skipped, Yb and Sres are still 0, so dblAEV and
                        ' m_steep come back as 0.
                        dblAEV = Yb
                        m_steep = Sres
                    End If

                    ' Reverses the earlier rescaling on whatever wc holds at this point.
                    Normalize(wc, (1 / Theta_S))
                    ' Reports how many outer iterations ran, at most nMaxIterations.
                    nIterations = Jter
                    Return nResult
                Catch ex As Exception
                    ' The exception text goes into the shared ErrorMsg. nIterations is not updated
                    ' on this path, and wc may still be rescaled.
                    ErrorMsg.Add(ex.ToString)
                    Return nResult
                End Try
            End Function
            ''' <summary>
            ''' Writes the Gitirana and Peltatra fields of SeepSoilGF. A False flag ignores every
            ''' value argument and marks the fit as unset.
            ''' </summary>
            Private Shared Sub Put_Gitirana(ByVal blnSet As Boolean, ByVal Yb As Double, ByVal Yres As Double, ByVal Sres As Double, ByVal agg As Double, ByVal vwc As Double, _
                                            ByVal sngError As Double, ByVal blnFit As Boolean, ByVal nIterations As Integer, ByVal AEV As Double, ByVal Slope As Double, _
                                            ByRef aSoil As OneSoil)
                If blnSet Then
                    aSoil.SeepSoilGF.Yb = Yb
                    aSoil.SeepSoilGF.Yres = Yres
                    aSoil.SeepSoilGF.Sres = Sres
                    aSoil.SeepSoilGF.agg = agg
                    aSoil.SeepSoilGF.Residual_VWC = vwc
                    aSoil.SeepSoilGF.error = sngError
                    aSoil.SeepSoilGF.swcc_fit = blnFit
                    aSoil.SeepSoilGF.AEV = AEV
                    aSoil.SeepSoilGF.Max_Slope = Slope
                Else
                    ' As in Put_Gardner, Double.MinValue marks each numeric field as unset, with
                    ' swcc_fit cleared alongside.
                    aSoil.SeepSoilGF.Yb = Double.MinValue
                    aSoil.SeepSoilGF.Yres = Double.MinValue
                    aSoil.SeepSoilGF.Sres = Double.MinValue
                    aSoil.SeepSoilGF.agg = Double.MinValue
                    aSoil.SeepSoilGF.Residual_VWC = Double.MinValue
                    aSoil.SeepSoilGF.error = Double.MinValue
                    aSoil.SeepSoilGF.swcc_fit = False
                    aSoil.SeepSoilGF.AEV = Double.MinValue
                    aSoil.SeepSoilGF.Max_Slope = Double.MinValue
                End If
            End Sub
#End Region
#End Region

        End Class

    End Class

End Namespace
