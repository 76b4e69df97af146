' Builds point lists for charting a soil's conductivity against suction, or, for the air, chemical
' and heat products, the matching material function found in the result columns, together with the
' legend text and chart style codes. Seep_Digi_Perm_Total is the entry point: it picks one branch
' per permeability method and fills the ByRef x/y lists either directly or through the curve
' builders below it. On the mesh-verification path it first finds the needed result columns by
' name, and for SVFLUX it may draw a flat ksat line instead of the fitted curve. The curve
' builders share one contract: they take the lists ByRef, and most of them replace the lists
' instead of appending. Each returns its point count, and 0 means there is nothing to draw. When
' measured suction/conductivity pairs are supplied, getKRSquaredVal scores the finished curve
' against them, and the result text goes back to the caller through kSquared.
Imports SYMENIA.SVSFEModels_Grid
Imports System.IO
Imports SYMENIA.CalroTec.FileSystem
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.PlxScript
Imports SYMENIA.CalroTec

Namespace SVSFEModels
Partial Public Class SYMENIAGraphRoutines

#Region "Material Property Graph (Digi) - Permeability Functions"

    ''' <summary>
    ''' Returns the number of points placed in x_values/y_values and sets the legend, marker, line,
    ''' colour and gallery codes for the chart. A result of 0 means nothing was drawn: a missing
    ''' result column, an invalid ksat or AEV, an unknown method, or an exception, after which the
    ''' Catch shows the error and the function ends with its default value. kSquared gets an R² text
    ''' only when SuctionList holds measured pairs. The solver-results branch also writes
    ''' SuctionList and KList back to the caller.
    ''' </summary>
    Public Shared Function Seep_Digi_Perm_Total(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                                 ByVal aSoil As Materials.OneSoil, ByVal thepermMethod As Materials.SVFlux.Permeability.PERM_METHOD,
                                                 ByVal theSWCCMethod As Materials.SVFlux.SWCC.SWCC_METHOD,
                                                 ByVal theksat As Double, ByVal blnApplyKMin As Boolean,
                                                 ByVal theKmin As Double,
                                                 ByRef x_values As List(Of Double), ByRef y_values As List(Of Double),
                                                 ByRef sLegend As String, ByRef nMarker As Int32, ByRef nLine As Int32,
                                                 ByRef nColor As Int32, ByRef nGallery As Int32, ByVal nPts As Int32,
                                                 ByVal blnShowMsg As Boolean, svDataSource As SYMENIAFrontEndModelSource,
                                                 Optional ByVal intStage As Integer = -1, Optional ByVal calledFromAcuMesh As Boolean = False, Optional ByRef theVariableNamesList As List(Of String) = Nothing,
                                                 Optional ByRef theFileFullName As String = "", Optional ByRef kSquared As String = "", Optional ByVal currentTimestep As Integer = -1, Optional ByVal currentStateNumber As Integer = -1, Optional ByVal currentRegionIndex As Integer = -1, Optional ByVal currentLayerName As String = "",
                                                 Optional ByRef SuctionList As List(Of Double) = Nothing, Optional ByRef KList As List(Of Double) = Nothing, Optional ByVal blnDataPointsInsteadEquationForMatVer As Boolean = False) As Integer
        ' Point count returned at the end; branches that add nothing leave it at 0.
        Dim l As Int32 = 0
        Try
            Dim intUaID, intK1ID As Integer
            ' Water unit weight and gravity from the model settings; they are only forwarded to
            ' the Digi_kEstimation calls.
            Dim unitweight As Double = svDataSource.GlobalModelSettings.ModelSettings.PW
            Dim gravitationalConst As Double = svDataSource.GlobalModelSettings.ModelSettings.G0
            Dim inputUnits As GeneralDEF.UNIT_TYPE = svDataSource.GlobalModelSettings.UnitType
            ' -1 is the List.IndexOf not-found value. Outside the AcuMesh path both indices stay
            ' -1, so the solver-results branch adds no points.
            intUaID = -1
            intK1ID = -1
            ' Staged calibration values apply only to a FlexPDE run with a positive stage. When
            ' this is set, the curve builders look parameters up for intStage instead of -1, and
            ' several fitted-curve legends get a " - Stage n" suffix once intStage is above 1.
            Dim blnCheckCalibrationVariables = (svDataSource.CurrentSolver())= GlobalSettings.SOLVER.FlexPDE AndAlso intStage>0
            ' Mesh-verification path: the positions of result-file columns are found by name in
            ' theVariableNamesList, which must be supplied on this path.
            If calledFromAcuMesh Then
                ' Lower-casing lets the lower-case literal names below match whatever case the
                ' result file uses.
                Dim theVariableNamesListInLower As List(Of String) = Variables.VarListToLower(theVariableNamesList)
                ' The first column is the primary unknown of the product: "ua" for SVAIRFLOW, "c"
                ' for CHEMFLUX and "uw" for every other product. It later supplies the x values of
                ' the solver-results scatter.
                If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                    intUaID = theVariableNamesListInLower.IndexOf("ua")
                    ' The warning is suppressed when the method is None, but a missing column
                    ' still ends the call at the -1 check below.
                    If thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.None AndAlso
                       intUaID = -1 Then MessageBox.Show(GlobalSettings.Language.Translate("TR_TheVariable{param1}IsNotFoundInThe{param2}File", "ua", theFileFullName), GlobalSettings.Language.Translate(GlobalSettings.Language.Translate("TR_MaterialPropertiesVerification")), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
                    intUaID = theVariableNamesListInLower.IndexOf("c")
                    If thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.None AndAlso
                       intUaID = -1 Then MessageBox.Show(GlobalSettings.Language.Translate("TR_TheVariable{param1}IsNotFoundInThe{param2}File", "c", theFileFullName), GlobalSettings.Language.Translate(GlobalSettings.Language.Translate("TR_MaterialPropertiesVerification")), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    intUaID = theVariableNamesListInLower.IndexOf("uw")
                    If thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.None AndAlso
                       intUaID = -1 Then MessageBox.Show(GlobalSettings.Language.Translate("TR_TheVariable{param1}IsNotFoundInThe{param2}File", "uw", theFileFullName), GlobalSettings.Language.Translate(GlobalSettings.Language.Translate("TR_MaterialPropertiesVerification")), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If


                ' The second column supplies the y values of the solver-results scatter, and its
                ' name depends on system type and product. Two-dimensional and plan models use
                ' "kay", "kty" or "ky"; axisymmetric models use "kar", "ktr" or "kr"; any other
                ' system type uses "kax", "sorb", "ktx" or "kx". CHEMFLUX has its own name only in
                ' that last group, so in 2D, plan and axisymmetric models it looks up the default
                ' name.
                If svDataSource.SystemType = SYMENIA.SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION OrElse
                        svDataSource.SystemType = SYMENIA.SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                    If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                        intK1ID = theVariableNamesListInLower.IndexOf("kay")
                        If thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.None AndAlso
                   intK1ID = -1 Then MessageBox.Show(GlobalSettings.Language.Translate("TR_TheVariable{param1}IsNotFoundInThe{param2}File", "kay", theFileFullName), GlobalSettings.Language.Translate(GlobalSettings.Language.Translate("TR_MaterialPropertiesVerification")), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                        intK1ID = theVariableNamesListInLower.IndexOf("kty")
                        If thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.None AndAlso
                   intK1ID = -1 Then MessageBox.Show(GlobalSettings.Language.Translate("TR_TheVariable{param1}IsNotFoundInThe{param2}File", "kty", theFileFullName), GlobalSettings.Language.Translate(GlobalSettings.Language.Translate("TR_MaterialPropertiesVerification")), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        intK1ID = theVariableNamesListInLower.IndexOf("ky")
                        If thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.None AndAlso
                   intK1ID = -1 Then MessageBox.Show(GlobalSettings.Language.Translate("TR_TheVariable{param1}IsNotFoundInThe{param2}File", "ky", theFileFullName), GlobalSettings.Language.Translate(GlobalSettings.Language.Translate("TR_MaterialPropertiesVerification")), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                ElseIf svDataSource.SystemType = SYMENIA.SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                    If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                        intK1ID = theVariableNamesListInLower.IndexOf("kar")
                        If thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.None AndAlso
                   intK1ID = -1 Then MessageBox.Show(GlobalSettings.Language.Translate("TR_TheVariable{param1}IsNotFoundInThe{param2}File", "kar", theFileFullName), GlobalSettings.Language.Translate(GlobalSettings.Language.Translate("TR_MaterialPropertiesVerification")), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                        intK1ID = theVariableNamesListInLower.IndexOf("ktr")
                        If thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.None AndAlso
                   intK1ID = -1 Then MessageBox.Show(GlobalSettings.Language.Translate("TR_TheVariable{param1}IsNotFoundInThe{param2}File", "ktr", theFileFullName), GlobalSettings.Language.Translate("TR_MaterialPropertiesVerification"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        intK1ID = theVariableNamesListInLower.IndexOf("kr")
                        If thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.None AndAlso
                   intK1ID = -1 Then MessageBox.Show(GlobalSettings.Language.Translate("TR_TheVariable{param1}IsNotFoundInThe{param2}File", "kr", theFileFullName), GlobalSettings.Language.Translate("TR_MaterialPropertiesVerification"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If


                Else
                    If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                        intK1ID = theVariableNamesListInLower.IndexOf("kax")
                        If thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.None AndAlso
                   intK1ID = -1 Then MessageBox.Show(GlobalSettings.Language.Translate("TR_TheVariable{param1}IsNotFoundInThe{param2}File", "kax", theFileFullName), GlobalSettings.Language.Translate("TR_MaterialPropertiesVerification"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
                        intK1ID = theVariableNamesListInLower.IndexOf("sorb")
                        If thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.None AndAlso
                   intK1ID = -1 Then MessageBox.Show(GlobalSettings.Language.Translate("TR_TheVariable{param1}IsNotFoundInThe{param2}File", "Sorb", theFileFullName), GlobalSettings.Language.Translate("TR_MaterialPropertiesVerification"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                        intK1ID = theVariableNamesListInLower.IndexOf("ktx")
                        If thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.None AndAlso
                   intK1ID = -1 Then MessageBox.Show(GlobalSettings.Language.Translate("TR_TheVariable{param1}IsNotFoundInThe{param2}File", "ktx", theFileFullName), GlobalSettings.Language.Translate("TR_MaterialPropertiesVerification"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        intK1ID = theVariableNamesListInLower.IndexOf("kx")
                        If thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.None AndAlso
                   intK1ID = -1 Then MessageBox.Show(GlobalSettings.Language.Translate("TR_TheVariable{param1}IsNotFoundInThe{param2}File", "kx", theFileFullName), GlobalSettings.Language.Translate("TR_MaterialPropertiesVerification"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If

                End If

                ' If either column is missing, the call ends here with 0 points before any branch
                ' runs. This holds even for method None, whose ksat line needs no result columns.
                If intUaID = -1 OrElse intK1ID = -1 Then Return 0

                'Seep/Chem Saturation Based Vertical Line
                If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX AndAlso
                        (thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.SolverResults_PositiveSuction AndAlso thepermMethod <> Materials.SVFlux.Permeability.PERM_METHOD.SolverResults_NegativeSuction) Then
                    ' For SVFLUX with a method other than solver results, a flat ksat line may
                    ' replace the requested curve. None and Fit_NegativeSuction always get it. Any
                    ' other method gets it only for state 0 of a multi-state, non-transient
                    ' FlexPDE run whose soil has no staging chosen. In every other case it jumps
                    ' past this block to the normal method dispatch.
                    Select Case thepermMethod
                        Case Materials.SVFlux.Permeability.PERM_METHOD.None, Materials.SVFlux.Permeability.PERM_METHOD.Fit_NegativeSuction
                        Case Else
                            ' Any one of these conditions sends the method to its normal curve.
                            ' For example, a transient FlexPDE run with three states, at state 0,
                            ' plots the requested fit rather than the ksat line.
                            If svDataSource.CurrentSolver() <> GlobalSettings.SOLVER.FlexPDE OrElse svDataSource.FEAStates.Count<=1 OrElse  _
                                currentStateNumber <> 0 OrElse svDataSource.TransientProblem OrElse(VariablesStageable.Check_StagingChoosen(aSoil)) Then  _
                                GoTo SkipCalibrationCheck
                            
                    End Select
                    If thepermMethod = Materials.SVFlux.Permeability.PERM_METHOD.Fit_NegativeSuction Then
                        'GET thepermMethod from VALUE OF K Function Fitting Method
                        theSWCCMethod = aSoil.SoilSettings_SVFlux.swccMethod
                        thepermMethod = aSoil.SoilSettings_SVFlux.permMethod
                    End If
                    ' The flat line starts at suction 0.01. It ends at the largest measured
                    ' suction when measured pairs exist, and otherwise at a fixed upper suction
                    ' chosen by the stress unit.
                    x_values.Add(0.01)
                    ' Sorting a copy leaves the caller's SuctionList in its own order, which must
                    ' stay aligned with KList for the R² calculation.
                    Dim SuctionListSorted As List(Of Double) = If(SuctionList IsNot Nothing, New List(Of Double)(SuctionList), New List(Of Double)())
                    If SuctionListSorted.Count > 0 Then
                        ' A descending sort puts the maximum first. For example, {5, 200, 30}
                        ' becomes {200, 30, 5}, so the line ends at suction 200.
                        SuctionListSorted.Sort()
                        SuctionListSorted.Reverse()
                        x_values.Add(SuctionListSorted(0))
                    Else
                        ' A stress unit labelled psf gives an end suction of 2.088×10^7; any other
                        ' unit, or missing model settings, gives 10^6.
                        If svDataSource.GlobalModelSettings IsNot Nothing AndAlso GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.NULL, svDataSource.GlobalModelSettings.UnitType,
                                                                                                            svDataSource.GlobalModelSettings.UnitS.time, "Stress").ToLower() = "psf" Then
                            x_values.Add(2.088 * 10 ^ 7)
                        Else
                            x_values.Add(10 ^ 6)
                        End If

                    End If

                    ' With more than one state and a staged first stage variable, ksat is taken
                    ' from the stage value of the next state. For example, at currentStateNumber 0
                    ' the value for state 1 is used.
                    If svDataSource.FEAStates.Count > 1 AndAlso aSoil.GetStageVar(GlobalSettings.SOLVER.FlexPDE, 1).include Then
                        theksat = aSoil.GetStageVar(GlobalSettings.SOLVER.FlexPDE, 1).StageValue(currentStateNumber + 1, False)
                    End If

                    ' Equal y values at both ends make the line horizontal at ksat.
                    y_values.Add(theksat)
                    y_values.Add(theksat)
                    sLegend = "ksat"
                    nMarker = 14
                    nLine = 1
                    If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 Then
                        ' The whole two-point line is scored against the measured pairs. Copies
                        ' are passed so that anything done to those lists leaves the plotted ones
                        ' as they are.
                        kSquared = getKRSquaredVal(x_values.Count, New List(Of Double)(x_values), New List(Of Double)(y_values), SuctionList, KList)
                        kSquared = String.Format("{0:F4}", kSquared)
                    Else
                        kSquared = ""
                    End If
                    ' Returning here skips the method dispatch, so nColor and nGallery keep the
                    ' values the caller passed in.
                    Return 2
                End If

' Reached when the ksat line is skipped for a fitted method, for SVFLUX solver-results methods,
' and for products other than SVFLUX; flow then continues into the normal dispatch.
SkipCalibrationCheck:
            End If

            ' One branch per permeability method. Each fills the lists and chart codes and sets l
            ' to the number of points it produced.
            Select Case thepermMethod
                ' Raw measured pairs are used: AirUserVar/AirUserKa for SVAIRFLOW,
                ' SorbConc/SorbAdsorption for CHEMFLUX, and HydeUserSuction/HydeUserConductivity
                ' otherwise. The lists are replaced by copies, so the sort below reorders the
                ' copies and not the soil's stored data.
                Case Materials.SVFlux.Permeability.PERM_METHOD.LaboratoryData
                    If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                        If aSoil.SoilData.AirUserVar IsNot Nothing AndAlso aSoil.SoilData.AirUserKa IsNot Nothing Then
                            x_values = New List(Of Double)(aSoil.SoilData.AirUserVar)
                            y_values = New List(Of Double)(aSoil.SoilData.AirUserKa)
                            nMarker = 14
                            nLine = 0
                        End If
                    ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
                        If aSoil.SoilData.SorbConc IsNot Nothing AndAlso aSoil.SoilData.SorbAdsorption IsNot Nothing Then
                            x_values = New List(Of Double)(aSoil.SoilData.SorbConc)
                            y_values = New List(Of Double)(aSoil.SoilData.SorbAdsorption)
                            nMarker = 14
                            nLine = 0
                        End If
                    Else
                        If aSoil.SoilData.HydeUserSuction IsNot Nothing AndAlso aSoil.SoilData.HydeUserConductivity IsNot Nothing Then
                            x_values = New List(Of Double)(aSoil.SoilData.HydeUserSuction)
                            y_values = New List(Of Double)(aSoil.SoilData.HydeUserConductivity)
                            nMarker = 4
                            nLine = 5
                        End If
                    End If
                    ' If the soil lacks either list, the caller's lists are kept unchanged and l
                    ' counts whatever they already held.
                    l = x_values.Count
                    If l > 0 Then
                        ' Puts the pairs in ascending suction order before plotting; an empty list
                        ' is left alone.
                        SYMENIA.SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                    End If
                    sLegend = "Data"
                    nColor = 2
                    nGallery = 18
                    If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 Then
                        kSquared = getKRSquaredVal(l, New List(Of Double)(x_values), New List(Of Double)(y_values), SuctionList, KList)
                    Else
                        kSquared = ""
                    End If

                ' Modified Campbell, Leong and Rahardjo, Mualem and Campbell use the SWCC method
                ' passed by the caller. Van Genuchten-Mualem, Brooks-Corey and Gardner force their
                ' own SWCC, so their closed forms read p1 and p2 from the matching fit.
                Case Materials.SVFlux.Permeability.PERM_METHOD.ModifiedCampbell
                    l = Digi_kEstimation(Materials.SVFlux.Permeability.PERM_METHOD.ModifiedCampbell, theSWCCMethod,
                                theksat, blnApplyKMin, theKmin, aSoil, inputUnits, nPts, blnCheckCalibrationVariables, intStage, blnShowMsg, True,
                                x_values, y_values, unitweight, gravitationalConst)
                    ' Every fitted branch scores its curve the same way: the first l points are
                    ' compared with the measured pairs, and kSquared is emptied when no pairs were
                    ' given.
                    If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 Then
                        kSquared = getKRSquaredVal(l, New List(Of Double)(x_values), New List(Of Double)(y_values), SuctionList, KList)
                    Else
                        kSquared = ""
                    End If
                    sLegend = "Modified Campbell"
                    ' For example, intStage 2 with calibration checking gives "Modified Campbell -
                    ' Stage 2"; stage 1 keeps the plain name.
                    If blnCheckCalibrationVariables AndAlso intStage > 1 Then sLegend = sLegend & " - Stage " & CStr(intStage)
                    nMarker = 14
                    nLine = 0
                    nColor = 1
                    nGallery = 0
                ' Digi_PermFX always pairs the Peltatra and Xing conductivity with the Peltatra
                ' and Xing SWCC, whatever theSWCCMethod holds.
                Case Materials.SVFlux.Permeability.PERM_METHOD.PeltatraAndXing
                    l = Digi_PermFX(theksat, blnApplyKMin, theKmin,
                                            aSoil, inputUnits, nPts, blnCheckCalibrationVariables, intStage, blnShowMsg, True, x_values, y_values)
                    sLegend = "Peltatra and Xing PTF"
                    nMarker = 14
                    nLine = 0
                    nColor = 2
                    nGallery = 0
                    If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 Then
                        kSquared = getKRSquaredVal(l, New List(Of Double)(x_values), New List(Of Double)(y_values), SuctionList, KList)
                    Else
                        kSquared = ""
                    End If
                Case Materials.SVFlux.Permeability.PERM_METHOD.VanGenuchtenAndMualem

                    ' The SWCC method is fixed to van Genuchten and Mualem here, so the m = 1 −
                    ' 1/n form in Digi_kEstimation reads that fit's a and n.
                    l = Digi_kEstimation(Materials.SVFlux.Permeability.PERM_METHOD.VanGenuchtenAndMualem, Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem, theksat, blnApplyKMin, theKmin,
                                                         aSoil, inputUnits, nPts, blnCheckCalibrationVariables, intStage, blnShowMsg, True,
                                                            x_values, y_values, unitweight, gravitationalConst)
                    sLegend = "van Genuchten and Mualem"
                    nMarker = 14
                    nLine = 0
                    nColor = 1
                    nGallery = 0
                    If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 Then
                        kSquared = getKRSquaredVal(l, New List(Of Double)(x_values), New List(Of Double)(y_values), SuctionList, KList)
                    Else
                        kSquared = ""
                    End If
                Case Materials.SVFlux.Permeability.PERM_METHOD.BrooksAndCorey
                    l = Digi_kEstimation(Materials.SVFlux.Permeability.PERM_METHOD.BrooksAndCorey, Materials.SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey, theksat, blnApplyKMin, theKmin,
                                                         aSoil, inputUnits, nPts, blnCheckCalibrationVariables, intStage, blnShowMsg, True,
                                                            x_values, y_values, unitweight, gravitationalConst)

                    sLegend = "Brooks and Corey"
                    nMarker = 14
                    nLine = 0
                    nColor = 1
                    nGallery = 0
                    If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 Then
                        kSquared = getKRSquaredVal(l, New List(Of Double)(x_values), New List(Of Double)(y_values), SuctionList, KList)
                    Else
                        kSquared = ""
                    End If
                Case Materials.SVFlux.Permeability.PERM_METHOD.Gardner
                    l = Digi_kEstimation(Materials.SVFlux.Permeability.PERM_METHOD.Gardner, Materials.SVFlux.SWCC.SWCC_METHOD.Gardner, theksat, blnApplyKMin, theKmin,
                                                         aSoil, inputUnits, nPts, blnCheckCalibrationVariables, intStage, blnShowMsg, True,
                                                            x_values, y_values, unitweight, gravitationalConst)

                    sLegend = "Gardner Fit"
                    nMarker = 14
                    nLine = 0
                    nColor = 1
                    nGallery = 0
                    If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 Then
                        kSquared = getKRSquaredVal(l, New List(Of Double)(x_values), New List(Of Double)(y_values), SuctionList, KList)
                    Else
                        kSquared = ""
                    End If
                ' This branch, and the Mualem and Campbell ones below, leave nColor as the caller
                ' passed it.
                Case Materials.SVFlux.Permeability.PERM_METHOD.LeongAndRahardjo
                    l = Digi_kEstimation(Materials.SVFlux.Permeability.PERM_METHOD.LeongAndRahardjo, theSWCCMethod, theksat, blnApplyKMin, theKmin,
                                                         aSoil, inputUnits, nPts, blnCheckCalibrationVariables, intStage, blnShowMsg, True,
                                                            x_values, y_values, unitweight, gravitationalConst)

                    sLegend = "Leong and Rahardjo"
                    If blnCheckCalibrationVariables AndAlso intStage > 1 Then sLegend = sLegend & " - Stage " & CStr(intStage)
                    nMarker = 14
                    nLine = 0
                    nGallery = 0
                    If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 Then
                        kSquared = getKRSquaredVal(l, New List(Of Double)(x_values), New List(Of Double)(y_values), SuctionList, KList)
                    Else
                        kSquared = ""
                    End If
                Case Materials.SVFlux.Permeability.PERM_METHOD.Mualem
                    l = Digi_kEstimation(Materials.SVFlux.Permeability.PERM_METHOD.Mualem, theSWCCMethod, theksat, blnApplyKMin, theKmin,
                                                         aSoil, inputUnits, nPts, blnCheckCalibrationVariables, intStage, blnShowMsg, True,
                                                            x_values, y_values, unitweight, gravitationalConst)

                    sLegend = "Mualem"
                    If blnCheckCalibrationVariables AndAlso intStage > 1 Then sLegend = sLegend & " - Stage " & CStr(intStage)
                    nMarker = 14
                    nLine = 0
                    nGallery = 0
                    If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 Then
                        kSquared = getKRSquaredVal(l, New List(Of Double)(x_values), New List(Of Double)(y_values), SuctionList, KList)
                    Else
                        kSquared = ""
                    End If
                Case Materials.SVFlux.Permeability.PERM_METHOD.Campbell
                    l = Digi_kEstimation(Materials.SVFlux.Permeability.PERM_METHOD.Campbell, theSWCCMethod, theksat, blnApplyKMin, theKmin,
                                                         aSoil, inputUnits, nPts, blnCheckCalibrationVariables, intStage, blnShowMsg, True,
                                                            x_values, y_values, unitweight, gravitationalConst)
                    sLegend = "Campbell"
                    If blnCheckCalibrationVariables AndAlso intStage > 1 Then sLegend = sLegend & " - Stage " & CStr(intStage)
                    nMarker = 14
                    nLine = 0
                    nGallery = 0
                    If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 Then
                        kSquared = getKRSquaredVal(l, New List(Of Double)(x_values), New List(Of Double)(y_values), SuctionList, KList)
                    Else
                        kSquared = ""
                    End If
                ' Kunze first copies the measured suction/conductivity pairs as a fallback. When
                ' ksat is positive and the soil's volume-mass data exist, it replaces them with
                ' the computed curve.
                Case Materials.SVFlux.Permeability.PERM_METHOD.Kunze
                    If aSoil.SoilData.HydeUserSuction IsNot Nothing Then
                        x_values = New List(Of Double)(aSoil.SoilData.HydeUserSuction)
                        y_values = New List(Of Double)(aSoil.SoilData.HydeUserConductivity)
                    End If
                    l = x_values.Count
                    If l > 0 Then
                        SYMENIA.SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                    End If

                    ' If ksat is not positive, the copied laboratory data remain the result, with
                    ' no legend or kSquared set by this branch.
                    If theksat > 0 Then
                        Dim vm As Dictionary(Of String, Double)
                        vm = SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.Get_VolumeMass(aSoil, False)
                        ' Residual water content comes from the soil's own SWCC method, not from
                        ' theSWCCMethod.
                        Dim theta_r As Double : GeneralCode.Get_ResidualVWC(aSoil.SoilSettings_SVFlux.swccMethod, aSoil, False, -1, False, theta_r)
                        If vm IsNot Nothing Then
                            ' The water content from the soil's volume-mass data serves as the
                            ' saturated value thetaS passed to Digi_Kunze.
                            Dim Theta_w As Double = vm.Item("watercontent")
                            Dim DryDensity As Double = vm.Item("drydensity")
                            Dim TotalDensity As Double = vm.Item("totaldensity")
                            Dim soilUnitWeight As Double = vm.Item("unitweight")
                            Dim SpecificGravity As Double = vm.Item("specificgravity")
                            Dim nIndex As Double
                            Dim nIndexTest As Double
                            Dim alpha As Double
                            ' The three van Genuchten parameters go to Digi_Kunze, in the order
                            ' Find_Param returns them, as its a, n and m. If they cannot be found,
                            ' Exit Try leaves the block. Nothing follows End Try, so the function
                            ' returns 0 while x_values still holds the copied laboratory data.
                            If Not Find_Param(Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten, aSoil, -1, True, nIndex, nIndexTest, alpha) Then Exit Try
                            l = Digi_Kunze(aSoil, theksat, Theta_w, nIndex, nIndexTest, alpha, theta_r, x_values, y_values)
                            If l > 0 Then
                                SYMENIA.SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
                            End If
                            sLegend = "Kunze"
                            nMarker = 14
                            nLine = 0
                            nColor = 11
                            nGallery = 0
                            If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 Then
                                kSquared = getKRSquaredVal(l, New List(Of Double)(x_values), New List(Of Double)(y_values), SuctionList, KList)
                            Else
                                kSquared = ""
                            End If
                        End If
                    End If
                ' The three interpolated variants need a valid ksat, which caps the laboratory
                ' conductivities; otherwise the call ends with 0 points.
                Case Materials.SVFlux.Permeability.PERM_METHOD.InterpolatedLaboratoryData, Materials.SVFlux.Permeability.PERM_METHOD.InterpolatedLaboratoryDataLINLIN, Materials.SVFlux.Permeability.PERM_METHOD.InterpolatedLaboratoryDataLOGLIN
                    If SYMENIA.SYMENIAUtilities.Validator.IsValidDouble(theksat) Then
                        Select Case thepermMethod
                            Case Materials.SVFlux.Permeability.PERM_METHOD.InterpolatedLaboratoryData
                                ' Each helper replaces both lists, discarding anything the caller
                                ' left in them. Of the three helpers, only the log/log one takes
                                ' the solver.
                                GetInterpolatedLaboratoryData(svDataSource.CurrentSolver(), theksat,
                                                            aSoil, x_values, y_values)
                            Case Materials.SVFlux.Permeability.PERM_METHOD.InterpolatedLaboratoryDataLINLIN
                                GetInterpolatedLaboratoryDataLINLIN(theksat,
                                                            aSoil, x_values, y_values)
                            Case Materials.SVFlux.Permeability.PERM_METHOD.InterpolatedLaboratoryDataLOGLIN
                                GetInterpolatedLaboratoryDataLOGLIN(theksat,
                                                            aSoil, x_values, y_values)
                        End Select
                        ' A helper that finds fewer than two usable laboratory points leaves the
                        ' lists empty, giving l = 0.
                        l = x_values.Count
                        Select Case thepermMethod
                            Case Materials.SVFlux.Permeability.PERM_METHOD.InterpolatedLaboratoryData
                                sLegend = "Interpolated Data LOG/LOG"
                            Case Materials.SVFlux.Permeability.PERM_METHOD.InterpolatedLaboratoryDataLINLIN
                                sLegend = "Interpolated Data LIN/LIN"
                            Case Materials.SVFlux.Permeability.PERM_METHOD.InterpolatedLaboratoryDataLOGLIN
                                sLegend = "Interpolated Data LOG/LIN"
                        End Select
                        nMarker = 14
                        nLine = 0
                        nColor = 11
                        nGallery = 0
                        If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 Then
                            kSquared = getKRSquaredVal(l, New List(Of Double)(x_values), New List(Of Double)(y_values), SuctionList, KList)
                        Else
                            kSquared = ""
                        End If
                    Else
                        Return 0
                    End If
                ' Peltatra two-point method. Data mode builds a point list through
                ' Digi_PermPeltatra2Point. Equation mode builds a polyline of three or four
                ' points: flat at ksat up to the AEV, then falling on the two-point slope either
                ' to kmin or to the residual conductivity.
                Case Materials.SVFlux.Permeability.PERM_METHOD.Peltatra2PointMethod
                    Dim lnK1, lnK2, lnAEV, lnResidSuction As Double
                    Dim loc_kslope As Double
                    Dim k_RS As Double
                    lnK1 = theksat 'UNCORRECTED K - BECAUSE K-MIN IS CAPPED FOR SOLVER RUN
                    lnK2 = aSoil.SeepPermeabilityF2PM.kmin

                    Dim uw As String
                    uw = GeneralDEF.UNITS.GetUnits(softwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "Stress")

                    If theksat > 0 Then
                        ' In data mode the point list comes from Digi_PermPeltatra2Point. In
                        ' equation mode a short polyline is built by hand. When theksat is not
                        ' positive nothing is added, l stays 0, and the legend is still set.
                        If blnDataPointsInsteadEquationForMatVer OrElse aSoil.SeepPermeabilityF2PM.Write_Option = Materials.WRITEOPTION.DATA Then
                            ' The helper replaces both lists, and its count becomes l.
                            l = Digi_PermPeltatra2Point(inputUnits, theksat, blnApplyKMin, theKmin, True, aSoil, x_values, y_values)
                        Else
                            ' If neither write option matches, nothing is added and l stays 0.
                            If aSoil.SeepPermeabilityF2PM.Write_Option = Materials.WRITEOPTION.EQUATION Then
                                If blnApplyKMin Then
                                    ' With kmin applied, the soil's own two-point kmin replaces
                                    ' the theKmin passed in.
                                    theKmin = aSoil.SeepPermeabilityF2PM.kmin
                                End If
                                If Not blnApplyKMin Then
                                    ' Without kmin the curve ends at the residual conductivity:
                                    ' Calculate_Residualk evaluated at the soil's residual
                                    ' suction.
                                    lnAEV = aSoil.SeepSoilF2PM.AEV
                                    lnResidSuction = aSoil.SeepSoilF2PM.ResidualSuction
                                    loc_kslope = aSoil.SeepPermeabilityF2PM.slope
                                    k_RS = Materials.SVFlux.Permeability.SEEP_PERMEABILITY_F2PMethod.Calculate_Residualk(theksat, lnAEV, loc_kslope, lnResidSuction)
                                End If
                                ' The lists are cleared first so the polyline does not append to
                                ' points the caller left in them.
                                If x_values IsNot Nothing Then x_values.Clear()
                                If y_values IsNot Nothing Then y_values.Clear()
                                ' The first two points are flat at ksat, from suction 0.1 to the
                                ' AEV.
                                x_values.Add(0.1)
                                y_values.Add(theksat)
                                x_values.Add(aSoil.SeepSoilF2PM.AEV)
                                y_values.Add(theksat)
                                If blnApplyKMin Then
                                    'If kmin is applied (from calibration or model settings), draw a horizontal line to create a region equivalent to kmin
                                    'The vertical capped ksat is corrected in the output function
                                    Dim testn As Double
                                    Dim testx As Double
                                    ' Log of the suction at which the line falling from ksat at
                                    ' the AEV reaches kmin: ln ψ = ln AEV + (ln ksat − ln
                                    ' kmin)/slope. For example, ksat 1e-5, kmin 1e-10, slope 2 and
                                    ' AEV 10 give testn ≈ 8.06 and testx ≈ 3162.
                                    testn = (Math.Log(theksat) - Math.Log(theKmin)) / aSoil.SeepPermeabilityF2PM.slope + Math.Log(aSoil.SeepSoilF2PM.AEV)
                                    testx = Math.Exp(testn)

                                    'Campbell & Modified Campbell Formulas produce FinalX Val = 10^19 & 10^22 and fails
                                    'Need to extend the F2PM line just for plotting to avoid co-linear lines
                                    If testn >= Math.Log(Double.MaxValue) OrElse testx > 10 ^ 6 AndAlso inputUnits = GeneralDEF.UNIT_TYPE.METRIC OrElse
                                        (testx> 2.088 * 10 ^ 7 AndAlso inputUnits= GeneralDEF.UNIT_TYPE.IMPERIAL) Then
                                        If inputUnits= GeneralDEF.UNIT_TYPE.METRIC Then
                                            x_values.Add(10 ^ 6)
                                            y_values.Add(Math.Exp((Math.Log(10 ^ 6) - Math.Log(aSoil.SeepSoilF2PM.AEV)) * aSoil.SeepPermeabilityF2PM.slope * -1.0 + Math.Log(theksat)))
                                        ElseIf inputUnits= GeneralDEF.UNIT_TYPE.IMPERIAL Then
                                            x_values.Add(2.088 * 10 ^ 7)
                                            y_values.Add(Math.Exp((Math.Log(2.088 * 10 ^ 7) - Math.Log(aSoil.SeepSoilF2PM.AEV)) * aSoil.SeepPermeabilityF2PM.slope * -1.0 + Math.Log(theksat)))
                                        End If
                                        ' The points are (0.1, ksat), (AEV, ksat) and the cut end.
                                        l = 3
                                    Else
                                        ' Otherwise the line reaches kmin at testx and stays flat
                                        ' at kmin out to the upper suction. With the 3162 example
                                        ' this gives (3162, 1e-10) and (10^6, 1e-10), four points
                                        ' in all.
                                        x_values.Add(testx)
                                        y_values.Add(theKmin)
                                        If inputUnits= GeneralDEF.UNIT_TYPE.METRIC Then
                                            x_values.Add(10 ^ 6)
                                        ElseIf inputUnits= GeneralDEF.UNIT_TYPE.IMPERIAL Then
                                            x_values.Add(2.088 * 10 ^ 7)
                                        End If
                                        y_values.Add(theKmin)
                                        l = 4
                                    End If

                                Else
                                    ' From the residual suction, the line stays flat at k_RS out
                                    ' to the upper suction. This gives four points: two at ksat,
                                    ' then the residual suction and the end point, both at k_RS.
                                    x_values.Add(aSoil.SeepSoilF2PM.ResidualSuction)
                                    y_values.Add(k_RS)
                                    If inputUnits= GeneralDEF.UNIT_TYPE.METRIC Then
                                        x_values.Add(10 ^ 6)
                                    ElseIf inputUnits= GeneralDEF.UNIT_TYPE.IMPERIAL Then
                                        x_values.Add(2.088 * 10 ^ 7)
                                    End If
                                    y_values.Add(k_RS)
                                    l = 4
                                End If
                            End If
                        End If
                    End If
                    sLegend = "Peltatra 2-Point"
                    nMarker = 14
                    nLine = 0
                    nColor = 2
                    nGallery = 0
                    If SuctionList IsNot Nothing AndAlso SuctionList.Count > 0 Then
                        kSquared = getKRSquaredVal(l, New List(Of Double)(x_values), New List(Of Double)(y_values), SuctionList, KList)
                    Else
                        kSquared = ""
                    End If
                ' Scatter of solver output: x comes from the first result column and y from the
                ' second. Points come from the nodes of the selected timestep, state, region and
                ' layer.
                Case Materials.SVFlux.Permeability.PERM_METHOD.SolverResults_PositiveSuction,
                     Materials.SVFlux.Permeability.PERM_METHOD.SolverResults_NegativeSuction
                    sLegend = "Solver Results"
                    nMarker = 1
                    nLine = 5
                    nColor = 0
                    nGallery = 18
                    ' GetNodesInfo selects the node data for these indices. When it returns
                    ' Nothing, the lists, SuctionList and KList are all left as they are.
                    Dim theZoned As Zoned = GetNodesInfo(svDataSource, currentTimestep, currentStateNumber, currentRegionIndex, currentLayerName)
                    If theZoned IsNot Nothing Then
                        If intUaID <> -1 AndAlso intK1ID <> -1 Then
                            'l is used for counting the points
                            'i is used for counting the nodes
                            Dim boundaryNodesList As HashSet(Of Integer) = Get_BoundaryNodeHashSet(svDataSource, theZoned)
                            Dim i As Integer
                            For i = 0 To theZoned.NodeCount - 1
                                Dim aSuctionValue As Double = theZoned.Datum(i, intUaID)
                                If Not boundaryNodesList.Contains(i) Then
                                    ' Positive-suction mode plots only negative values, with the
                                    ' sign flipped: for example, -250 becomes 250.
                                    ' Negative-suction mode plots only positive values as they
                                    ' are. In both modes, values of 0.01 or less are dropped; 0.01
                                    ' is the same lower suction at which the ksat lines start.
                                    If thepermMethod = Materials.SVFlux.Permeability.PERM_METHOD.SolverResults_PositiveSuction AndAlso aSuctionValue < 0 Then
                                        aSuctionValue *= -1
                                        If aSuctionValue > 0.01 Then
                                            x_values.Add(aSuctionValue)
                                            y_values.Add(theZoned.Datum(i, intK1ID))
                                            l += 1
                                        End If
                                    ElseIf thepermMethod = Materials.SVFlux.Permeability.PERM_METHOD.SolverResults_NegativeSuction AndAlso aSuctionValue > 0 Then
                                        If aSuctionValue > 0.01 Then
                                            x_values.Add(aSuctionValue)
                                            y_values.Add(theZoned.Datum(i, intK1ID))
                                            l += 1
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        ' The plotted points go back through SuctionList and KList, the
                        ' measured-pair form the other branches score with getKRSquaredVal.
                        ' Outside the AcuMesh path, both become copies of whatever the lists
                        ' already held.
                        SuctionList = New List(Of Double)(x_values)
                        KList = New List(Of Double)(y_values)
                    End If
                ' Vertical line at the suction cutoff of the SWCC method, spanning one decade
                ' above ksat to one decade below kmin. For example, ksat 1e-5 and kmin 1e-10 give
                ' y from 1e-4 to 1e-11.
                Case Materials.SVFlux.Permeability.PERM_METHOD.SaturationSuction_Vertical
                    Dim cutoffNumber As Double
                    cutoffNumber = Get_SuctionCutoff(theSWCCMethod, aSoil)
                    x_values.Add(cutoffNumber)
                    x_values.Add(cutoffNumber)
                    y_values.Add(theksat * 10)
                    y_values.Add(theKmin * 0.1)
                    nMarker = 14
                    nLine = 1
                    nColor = 0
                    nGallery = 0
                    sLegend = "Saturation Suction"
                    l = 2
                Case Materials.SVFlux.Permeability.PERM_METHOD.PeltatraAEV_Vertical
                    Dim AEV As Double
                    ' The AEV comes from the soil's own SWCC method, not from theSWCCMethod. Each
                    ' listed method turns away an invalid AEV with a warning and 0 points.
                    Select Case aSoil.SoilSettings_SVFlux.swccMethod
                        Case Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing
                            If Not aSoil.SeepSoilFX.IsAEVValid Then
                                MessageBox.Show("AEV value is not valid, Peltatra AEV line cannot be displayed.", "Peltatra AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Return 0
                            Else
                                AEV = aSoil.SeepSoilFX.AEV
                            End If
                        Case Materials.SVFlux.SWCC.SWCC_METHOD.GitiranaAndPeltatra
                            If Not aSoil.SeepSoilGF.IsAEVValid Then
                                MessageBox.Show("AEV value is not valid, Peltatra AEV line cannot be displayed.", "Peltatra AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Return 0
                            Else
                                AEV = aSoil.SeepSoilGF.AEV
                            End If
                        Case Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten
                            If Not aSoil.SeepSoilVG.IsAEVValid Then
                                MessageBox.Show("AEV value is not valid, Peltatra AEV line cannot be displayed.", "Peltatra AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Return 0
                            Else
                                AEV = aSoil.SeepSoilVG.AEV
                            End If
                        Case Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                            If Not aSoil.SeepSoilVGM.IsAEVValid Then
                                MessageBox.Show("AEV value is not valid, Peltatra AEV line cannot be displayed.", "Peltatra AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Return 0
                            Else
                                AEV = aSoil.SeepSoilVGM.AEV
                            End If
                        Case Materials.SVFlux.SWCC.SWCC_METHOD.Peltatra2PointMethod
                            If Not aSoil.SeepSoilF2PM.IsAEVValid Then
                                MessageBox.Show("AEV value is not valid, Peltatra AEV line cannot be displayed.", "Peltatra AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Return 0
                            Else
                                AEV = aSoil.SeepSoilF2PM.AEV
                            End If
                        Case Materials.SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey
                            If Not aSoil.SeepSoilBC.IsAEVValid Then
                                MessageBox.Show("AEV value is not valid, Peltatra AEV line cannot be displayed.", "Peltatra AEV Check", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Return 0
                            Else
                                AEV = aSoil.SeepSoilBC.AEV
                            End If
                        ' Any other SWCC method leaves AEV at 0, which fails the AEV > 0 test
                        ' below and returns 0.
                        Case Else

                    End Select
                    ' The line is drawn only when the AEV is positive and AEV, ksat and kmin all
                    ' pass IsValidDouble. It spans ksat×10 to kmin×0.1, like the
                    ' saturation-suction line.
                    If SYMENIA.SYMENIAUtilities.Validator.IsValidDouble(AEV) AndAlso AEV > 0 AndAlso SYMENIA.SYMENIAUtilities.Validator.IsValidDouble(theksat) AndAlso SYMENIA.SYMENIAUtilities.Validator.IsValidDouble(theKmin) Then
                        x_values.Add(AEV)
                        x_values.Add(AEV)
                        y_values.Add(theksat * 10)
                        y_values.Add(theKmin * 0.1)
                        nMarker = 14
                        nLine = 1
                        nColor = 0
                        nGallery = 0
                        ' The legend reuses the SWCC method title, with "Fit" turned into "AEV".
                        sLegend = Materials.SVFlux.SWCC.GetSWCCMethodTitle(aSoil.SoilSettings_SVFlux.swccMethod).Replace("Fit", "AEV")
                        l = 2
                    Else
                        Return 0
                    End If
                Case Materials.SVFlux.Permeability.PERM_METHOD.None
                    ' A ksat of -1 is treated as no value, and the call returns 0.
                    If theksat <> -1 AndAlso SYMENIA.SYMENIAUtilities.Validator.IsValidDouble(theksat) Then
                        x_values.Add(0.01)

                        ' Unlike the ksat line above, the end suction here is chosen from UnitType
                        ' rather than from the stress unit label.
                        If svDataSource.GlobalModelSettings IsNot Nothing AndAlso svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                            x_values.Add(2.088 * 10 ^ 7)
                        Else
                            x_values.Add(10 ^ 6)
                        End If
                        y_values.Add(theksat)
                        y_values.Add(theksat)
                        nMarker = 14
                        nLine = 0
                        nColor = 0
                        nGallery = 0
                        sLegend = "ksat"
                        l = 2
                    Else
                        Return 0
                    End If

                Case Else
                    ' For an unknown method l is still 0, so the call returns 0 after the optional
                    ' message.
                    If blnShowMsg Then MessageBox.Show(GlobalSettings.Language.Translate("WrongCurveType"), "Seep_Digi_Perm_Total", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Select
            Return l

        Catch ex As Exception
            ' The full exception text is shown. The function then ends without a Return and so
            ' yields 0.
            MessageBox.Show(ex.ToString)
        End Try
    End Function


    ''' <summary>
    ''' Digitizes an estimated unsaturated conductivity curve: the soil's SWCC (theSWCCMethod and
    ''' its fit parameters, Digi_SWCC) gives the suctions and water contents, and the relative
    ''' conductivity of thePermMethod scales ksat: van Genuchten-Mualem, Brooks-Corey and Gardner
    ''' from their closed forms, Leong-Rahardjo as Θ^p, Campbell and modified Campbell as
    ''' (θ/θs)^p, Peltatra-Xing and Mualem from integrals of the SWCC. With blnApplyKMin values stay at or above
    ''' kMin. Returns the point count, 0 when the SWCC parameters are missing.
    ''' </summary>
    Public Shared Function Digi_kEstimation(ByVal thePermMethod As Materials.SVFlux.Permeability.PERM_METHOD, ByVal theSWCCMethod As Materials.SVFlux.SWCC.SWCC_METHOD,
                                            ByVal ksat As Double, ByVal blnApplyKMin As Boolean, ByVal kMin As Double, ByVal aSoil As Materials.OneSoil,
                                            ByVal unitType As GeneralDEF.UNIT_TYPE, ByVal nPts As Integer, ByVal blnCheckCalibration As Boolean, ByVal intStage As Integer,
                                            ByVal blnShowMsg As Boolean, ByVal mayIncorrectUnitType As Boolean, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double),
                                            ByVal unitWeight As Double, ByVal gravitationalConst As Double) As Integer
        Dim thetaS, thetaR, p1, p2, p3, p4, p5, p6, p7, p8 As Double
        ' -1 asks the parameter lookups for unstaged values; with calibration checking, the
        ' requested stage is used instead.
        Dim stage As Integer = If(blnCheckCalibration, intStage, -1)
        ' Missing saturated water content or SWCC parameters give 0 points. The parameters arrive
        ' as p1 to p8 in the SWCC method's own order.
        If Not GeneralCode.Get_Theta_S(aSoil, blnShowMsg, thetaS) OrElse Not GeneralCode.Find_Param(theSWCCMethod, aSoil, stage, blnShowMsg, p1, p2, p3, p4, p5, p6, p7, p8) Then Return 0
        GeneralCode.Get_ResidualVWC(theSWCCMethod, aSoil, blnCheckCalibration, stage, False, thetaR)
        Dim suction As New List(Of Double), vwc As New List(Of Double)
        ' θr goes where each curve reads it (genu_vwc): van Genuchten the 4th, these four the 3rd.
        Select Case theSWCCMethod
            Case Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten : p4 = thetaR
            Case Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem, Materials.SVFlux.SWCC.SWCC_METHOD.Burdine, Materials.SVFlux.SWCC.SWCC_METHOD.Gardner, Materials.SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey : p3 = thetaR
        End Select
        ' Digi_SWCC takes the bimodal curve as a1, n1, m1, hr, then a2, n2, m2, W.
        If theSWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal Then
            ' Rotation: the eighth value moves into the fourth slot, and the old fourth to seventh
            ' values each move up one slot.
            Dim a2 As Double = p4 : p4 = p8 : p8 = p7 : p7 = p6 : p6 = p5 : p5 = a2
        End If
        ' Digi_SWCC fills the suction and vwc lists (nPts requested) and returns their count. The
        ' loops below treat index 0 as the wet end and higher indexes as drier.
        Dim n As Integer = Digi_SWCC(unitType, aSoil, thetaS, p1, p2, p3, p4, theSWCCMethod, nPts, suction, vwc, mayIncorrectUnitType, p5, p6, p7, p8)
        ' Fewer than two points cannot form a segment for the integrals below.
        If n < 2 Then Return 0
        ' Mualem: running integral of dθ/ψ from dry to wet, over the whole curve.
        Dim integ(n - 1) As Double
        ' Trapezoid rule: integ(n-1) stays 0, and each step adds Δθ times the mean of 1/ψ. For
        ' example, suctions 1, 10, 100 with vwc 0.4, 0.3, 0.1 give integ(2) = 0, integ(1) = 0.2 ×
        ' 0.055 = 0.011, and integ(0) = 0.011 + 0.1 × 0.55 = 0.066.
        For i As Integer = n - 2 To 0 Step -1
            integ(i) = integ(i + 1) + (vwc(i) - vwc(i + 1)) * 0.5 * (1 / suction(i) + 1 / suction(i + 1))
        Next
        ' The ByRef lists are created when Nothing and cleared otherwise, so the result replaces
        ' any earlier content.
        If x_values Is Nothing Then x_values = New List(Of Double) Else x_values.Clear()
        If y_values Is Nothing Then y_values = New List(Of Double) Else y_values.Clear()
        For i As Integer = 0 To n - 1
            Dim ms As Double = suction(i)
            ' Effective saturation, clamped to 0..1, and 0 when thetaS is not above thetaR. For
            ' example, thetaS 0.4, thetaR 0.05 and vwc 0.3 give 0.25/0.35 ≈ 0.714.
            Dim se As Double = If(thetaS > thetaR, Math.Max(0, Math.Min(1, (vwc(i) - thetaR) / (thetaS - thetaR))), 0)
            Dim kr As Double
            Select Case thePermMethod
                Case Materials.SVFlux.Permeability.PERM_METHOD.VanGenuchtenAndMualem
                    ' Saturation is recomputed from suction with m = 1 − 1/n rather than taken
                    ' from se. For example, p1 0.1, p2 2 and ψ 10 give m 0.5, s ≈ 0.707 and kr ≈
                    ' 0.841 × 0.0858 ≈ 0.072.
                    Dim m As Double = 1 - 1 / p2
                    Dim s As Double = 1 / (1 + (p1 * ms) ^ p2) ^ m
                    kr = s ^ 0.5 * (1 - (1 - s ^ (1 / m)) ^ m) ^ 2
                Case Materials.SVFlux.Permeability.PERM_METHOD.BrooksAndCorey
                    ' kr is 1 up to suction p1, then falls as a power of p1/ψ. For example, p1 5,
                    ' p2 0.5 and ψ 50 give 0.1^3.5 ≈ 3.2e-4.
                    kr = If(ms <= p1, 1, (p1 / ms) ^ (2 + 3 * p2))
                Case Materials.SVFlux.Permeability.PERM_METHOD.Gardner
                    ' kr is 1 at zero suction. For example, p1 0.01, p2 2 and ψ 10 give 1/(1 + 1)
                    ' = 0.5.
                    kr = 1 / (1 + p1 * ms ^ p2)
                Case Materials.SVFlux.Permeability.PERM_METHOD.LeongAndRahardjo
                    ' Leong and Rahardjo takes its exponent from the soil's own permeability
                    ' settings, not from the SWCC parameters.
                    kr = se ^ aSoil.SeepPermeabilityLeong.p
                Case Materials.SVFlux.Permeability.PERM_METHOD.Campbell
                    ' Campbell and modified Campbell use vwc over thetaS directly, without
                    ' subtracting thetaR, and each has its own exponent.
                    kr = (vwc(i) / thetaS) ^ aSoil.SeepPermeabilityCamp.p
                Case Materials.SVFlux.Permeability.PERM_METHOD.ModifiedCampbell
                    kr = (vwc(i) / thetaS) ^ aSoil.SeepPermeabilityMcamp.p
                Case Materials.SVFlux.Permeability.PERM_METHOD.PeltatraAndXing
                    ' Peltatra and Xing: integral of (θ(y) − θ(ψ))·θ'(y)/y² from ψ to the dry end,
                    ' over the same integral of (θ(y) − θs).
                    Dim num As Double = 0, den As Double = 0
                    ' Midpoint rule over every segment: the denominator uses all segments, the
                    ' numerator only those at or drier than point i. At i = 0, with vwc(0) equal
                    ' to thetaS, the two sums match and kr is 1.
                    For j As Integer = 0 To n - 2
                        Dim dTheta As Double = vwc(j) - vwc(j + 1)
                        Dim thetaMid As Double = 0.5 * (vwc(j) + vwc(j + 1))
                        Dim psiMid As Double = 0.5 * (suction(j) + suction(j + 1))
                        If j >= i Then num += (vwc(i) - thetaMid) * dTheta / psiMid ^ 2
                        den += (thetaS - thetaMid) * dTheta / psiMid ^ 2
                    Next
                    ' A denominator that is not positive gives kr 0.
                    kr = If(den > 0, num / den, 0)
                Case Else
                    ' Mualem and any method not listed: se^0.5 times the squared share of the
                    ' integral left toward the dry end. With the numbers above, point 1 gets
                    ' (0.011/0.066)^2 ≈ 0.028 times se^0.5, and the driest point gets 0.
                    kr = If(integ(0) > 0, se ^ 0.5 * (integ(i) / integ(0)) ^ 2, 0)
            End Select
            Dim k As Double = ksat * kr
            ' With blnApplyKMin, k never drops below kMin.
            If blnApplyKMin AndAlso k < kMin Then k = kMin
            x_values.Add(ms)
            y_values.Add(k)
        Next
        Return x_values.Count
    End Function

    ''' <summary>
    ''' Peltatra and Xing conductivity curve from the soil's Peltatra and Xing SWCC.
    ''' </summary>
    Public Shared Function Digi_PermFX(ByVal ksat As Double, ByVal blnApplyKMin As Boolean, ByVal kMin As Double, ByVal aSoil As Materials.OneSoil,
                                       ByVal unitType As GeneralDEF.UNIT_TYPE, ByVal nPts As Integer, ByVal blnCheckCalibration As Boolean, ByVal intStage As Integer,
                                       ByVal blnShowMsg As Boolean, ByVal mayIncorrectUnitType As Boolean, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double)) As Integer
        ' Unit weight and gravity are passed as 0 here, while Seep_Digi_Perm_Total passes the
        ' model's values to its other Digi_kEstimation calls.
        Return Digi_kEstimation(Materials.SVFlux.Permeability.PERM_METHOD.PeltatraAndXing, Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, ksat, blnApplyKMin, kMin, aSoil,
                                unitType, nPts, blnCheckCalibration, intStage, blnShowMsg, mayIncorrectUnitType, x_values, y_values, 0, 0)
    End Function

    ''' <summary>
    ''' Kunze, Uehara and Graham conductivity from the van Genuchten SWCC (a, n, m): the water
    ''' content range thetaS to thetaR is cut into equal steps, the suction of each step midpoint
    ''' comes from the inverted SWCC, and k(i) = ksat × Σ j≥i (2j+1−2i)/ψj² over Σ j (2j+1)/ψj², so
    ''' the wettest point matches ksat. The lists are replaced. Returns the point count.
    ''' </summary>
    Public Shared Function Digi_Kunze(ByVal aSoil As Materials.OneSoil, ByVal ksat As Double, ByVal thetaS As Double, ByVal a As Double, ByVal n As Double, ByVal m As Double,
                                      ByVal thetaR As Double, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double)) As Integer
        x_values = New List(Of Double)
        y_values = New List(Of Double)
        ' Degenerate inputs give empty lists and 0. thetaS and thetaR are checked only for their
        ' order, because the steps are taken in effective saturation.
        If thetaS <= thetaR OrElse a <= 0 OrElse n <= 0 OrElse m <= 0 Then Return 0
        ' The number of integration steps comes from the graph settings and equals the point
        ' count.
        Dim nInt As Integer = GRAPH_PROPERTIES.Digitized_Points
        Dim psi(nInt - 1) As Double
        For j As Integer = 0 To nInt - 1
            ' Step midpoints run from wet to dry: j = 0 gives 1 − 0.5/N and the last gives 0.5/N.
            ' No step reaches saturation 1 or 0, where ψ would be 0 or infinite.
            Dim se As Double = 1 - (j + 0.5) / nInt
            ' Inverted van Genuchten curve. For example, a 0.1, n 2, m 0.5 and se 0.75 give
            ' ((0.75^-2 − 1)^0.5)/0.1 ≈ 8.82.
            psi(j) = (se ^ (-1 / m) - 1) ^ (1 / n) / a
        Next
        Dim total As Double = 0
        For j As Integer = 0 To nInt - 1
            ' This denominator equals the i = 0 sum, so the first point is exactly ksat.
            total += (2 * j + 1) / psi(j) ^ 2
        Next
        For i As Integer = 0 To nInt - 1
            Dim sum As Double = 0
            ' Weights restart at 1 for j = i. For example, with three steps, i = 1 sums 1/ψ1² +
            ' 3/ψ2², against a total of 1/ψ0² + 3/ψ1² + 5/ψ2².
            For j As Integer = i To nInt - 1
                sum += (2 * (j - i) + 1) / psi(j) ^ 2
            Next
            ' Suction rises with i, so the points come out in ascending suction.
            x_values.Add(psi(i))
            y_values.Add(ksat * sum / total)
        Next
        Return x_values.Count
    End Function

    ''' <summary>
    ''' Peltatra two-point conductivity at the soil's DataPoints suctions over the graph's suction
    ''' range: ksat up to the AEV, then falling with the two-point slope in log-log space. With
    ''' blnApplyKMin it stays at or above kMin, otherwise it stays flat beyond the residual suction.
    ''' The lists are replaced. Returns the point count.
    ''' </summary>
    Public Shared Function Digi_PermPeltatra2Point(ByVal unitType As GeneralDEF.UNIT_TYPE, ByVal ksat As Double, ByVal blnApplyKMin As Boolean, ByVal kMin As Double,
                                                   ByVal mayIncorrectUnitType As Boolean, ByVal aSoil As Materials.OneSoil, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double)) As Integer
        ' When mayIncorrectUnitType is set, the soil's own unit replaces the passed one before the
        ' limits are read.
        If mayIncorrectUnitType AndAlso aSoil IsNot Nothing Then unitType = aSoil.SoilUnit
        Dim minSuction, maxSuction As Double
        GeneralCode.Get_FitEstimationLimits(Materials.SVFlux.SWCC.SWCC_METHOD.Peltatra2PointMethod, unitType, aSoil, minSuction, maxSuction)
        ' The point count comes from the soil's DataPoints setting, not from a caller argument.
        Dim nPts As Integer = aSoil.SeepPermeabilityF2PM.DataPoints
        Dim aev As Double = aSoil.SeepSoilF2PM.AEV
        Dim slope As Double = aSoil.SeepPermeabilityF2PM.slope
        ' Residual conductivity at the residual suction, used as the tail value when kMin is not
        ' applied.
        Dim kRes As Double = Materials.SVFlux.Permeability.SEEP_PERMEABILITY_F2PMethod.Calculate_Residualk(ksat, aev, slope, aSoil.SeepSoilF2PM.ResidualSuction)
        x_values = New List(Of Double)
        y_values = New List(Of Double)
        For i As Integer = 0 To nPts - 1
            ' Log-spaced suctions from minSuction to maxSuction. For example, 0.1 to 10^6 with 8
            ' points gives 0.1, 1, 10 and so on up to 10^6.
            Dim ms As Double = 10 ^ (Math.Log10(minSuction) + (Math.Log10(maxSuction) - Math.Log10(minSuction)) * i / (nPts - 1))
            Dim k As Double = ksat
            ' Past the AEV, Calculate_Residualk evaluated at this suction gives the sloped value;
            ' at or below the AEV, k stays at ksat.
            If ms > aev Then k = Materials.SVFlux.Permeability.SEEP_PERMEABILITY_F2PMethod.Calculate_Residualk(ksat, aev, slope, ms)
            ' kMin takes priority: when it is applied, the flat residual tail is not used.
            If blnApplyKMin Then
                k = Math.Max(k, kMin)
            ElseIf ms > aSoil.SeepSoilF2PM.ResidualSuction Then
                k = kRes
            End If
            x_values.Add(ms)
            y_values.Add(k)
        Next
        Return x_values.Count
    End Function

    ''' <summary>
    ''' With viscous flow on, ksat is scaled for the model's constant initial temperature
    ''' (SOIL_SVFLUX.GetKsatViscousRecuctionFactor). Without it, or without a constant initial
    ''' temperature, ksat is left as it is.
    ''' </summary>
    Public Shared Sub ApplyViscosityToKsat(ByVal svDataSource As SYMENIAFrontEndModelSource, ByRef ksat As Double)
        ' Nothing changes unless viscous flow is switched on in the flux settings.
        If Not svDataSource.GlobalModelSettings.FluxModelSettings.ApplyViscousFlow Then Exit Sub
        Dim ic As SYMENIAInitialConditions.INITIAL_CONDITIONS = svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVHeat_Temperature)
        ' The factor needs one temperature, so only a constant, non-NaN initial temperature is
        ' used.
        If ic Is Nothing OrElse ic.ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CONSTANT OrElse Single.IsNaN(ic.ICConstant) Then Exit Sub
        ' ksat is scaled in place through the ByRef argument. For example, a factor of 0.8 turns
        ' 1e-5 into 8e-6.
        ksat = ksat * New Materials.SVFlux.SOIL_SVFLUX().GetKsatViscousRecuctionFactor(svDataSource, ic.ICConstant)
    End Sub

    ''' <summary>
    ''' Laboratory suction/conductivity points of the soil, sorted by suction, conductivity at
    ''' most ksat and positive. False when the soil has fewer than two such points.
    ''' </summary>
    Private Shared Function GetLaboratoryConductivityData(ByVal ksat As Double, ByVal aSoil As Materials.OneSoil, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double)) As Boolean
        ' Fresh lists are assigned first, so a False result still leaves the caller with empty
        ' lists.
        x_values = New List(Of Double)
        y_values = New List(Of Double)
        If aSoil.SoilData.HydeUserSuction Is Nothing OrElse aSoil.SoilData.HydeUserConductivity Is Nothing Then Return False
        ' Pairs are read up to the length of the shorter list. A pair with a zero or negative
        ' value is skipped.
        For i As Integer = 0 To Math.Min(aSoil.SoilData.HydeUserSuction.Count, aSoil.SoilData.HydeUserConductivity.Count) - 1
            If aSoil.SoilData.HydeUserSuction(i) > 0 AndAlso aSoil.SoilData.HydeUserConductivity(i) > 0 Then
                x_values.Add(aSoil.SoilData.HydeUserSuction(i))
                ' Conductivity is capped at ksat. For example, 3e-5 with ksat 1e-5 is stored as
                ' 1e-5.
                y_values.Add(Math.Min(aSoil.SoilData.HydeUserConductivity(i), ksat))
            End If
        Next
        If x_values.Count < 2 Then Return False
        SYMENIA.SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForDoubleList(x_values.Count, y_values, x_values)
        Return True
    End Function

    ''' <summary>Laboratory conductivity resampled on log suction and log conductivity.</summary>
    Public Shared Function GetInterpolatedLaboratoryData(ByVal theSolver As GlobalSettings.SOLVER, ByVal ksat As Double, ByVal aSoil As Materials.OneSoil, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double)) As Integer
        If Not GetLaboratoryConductivityData(ksat, aSoil, x_values, y_values) Then Return 0
        ' Conductivity goes to log10 before resampling and back afterwards; with Seep_Linear's
        ' LOGLIN mode this gives log/log interpolation. For example, 1e-7 is handled as -7.
        y_values = y_values.ConvertAll(Function(v) Math.Log10(v))
        GeneralCode.Seep_Linear(aSoil.SoilUnit, x_values.Count, x_values, y_values, "LOGLIN")
        y_values = y_values.ConvertAll(Function(v) 10 ^ v)
        ' Returns the list count, whereas the other two variants return Seep_Linear's own result.
        Return x_values.Count
    End Function

    ''' <summary>Laboratory conductivity resampled on linear suction and conductivity.</summary>
    Public Shared Function GetInterpolatedLaboratoryDataLINLIN(ByVal ksat As Double, ByVal aSoil As Materials.OneSoil, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double)) As Integer
        If Not GetLaboratoryConductivityData(ksat, aSoil, x_values, y_values) Then Return 0
        ' Seep_Linear's return value is passed straight back as the point count.
        Return GeneralCode.Seep_Linear(aSoil.SoilUnit, x_values.Count, x_values, y_values, "LINLIN")
    End Function

    ''' <summary>Laboratory conductivity resampled on log suction and linear conductivity.</summary>
    Public Shared Function GetInterpolatedLaboratoryDataLOGLIN(ByVal ksat As Double, ByVal aSoil As Materials.OneSoil, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double)) As Integer
        If Not GetLaboratoryConductivityData(ksat, aSoil, x_values, y_values) Then Return 0
        ' Same as the LINLIN variant, but in LOGLIN mode, with conductivity left linear.
        Return GeneralCode.Seep_Linear(aSoil.SoilUnit, x_values.Count, x_values, y_values, "LOGLIN")
    End Function

#End Region

    ''' <summary>
    ''' R² of a digitized conductivity curve (the first nFit points of xFit/yFit) against the
    ''' measured suction/conductivity pairs, taken on log10 of conductivity; formatted "F4".
    ''' </summary>
    Public Shared Function getKRSquaredVal(ByVal nFit As Integer, ByVal xFit As List(Of Double), ByVal yFit As List(Of Double), ByVal SuctionList As List(Of Double), ByVal KList As List(Of Double)) As String
        ' No measured data, or no fitted points, gives an empty string, which callers pass on as
        ' kSquared.
        If SuctionList Is Nothing OrElse KList Is Nothing OrElse nFit <= 0 Then Return ""
        ' RSquared_LabData compares the fit with SuctionList.Count measured pairs. The value is
        ' shown to four decimals; for example, 0.98768 becomes "0.9877".
        Return String.Format("{0:F4}", GeneralCode.RSquared_LabData(nFit, xFit, yFit, Double.MinValue, SuctionList.Count, SuctionList, KList, 1))
    End Function

End Class
End Namespace
