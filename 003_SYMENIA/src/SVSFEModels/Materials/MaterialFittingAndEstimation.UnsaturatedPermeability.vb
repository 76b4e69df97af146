' Fits unsaturated permeability curves for a soil and scores each fit against the user's measured
' suction and conductivity points. Control_Unsaturated_Permeability clears ErrorMsg and dispatches
' on the soil's permMethod to a method-specific routine. Most methods are dispatched only once
' their parameters report valid, and the function otherwise returns False. The Corey and Campbell
' routines have Seep_Digi_Perm_Total generate the predicted curve and record in Predicted whether
' any points came back. They then store in Error an R² built from the squared residual of the
' measured points against that curve and the total sum of squares of the log10 measured
' conductivities.
Imports SYMENIA.SVSFEModels.Materials.SVFlux.Permeability
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAGraphRoutines
Imports SYMENIA.Model

Namespace SVSFEModels.Materials

    Partial Public Class MaterialFittingAndEstimation

        Partial Class UnsaturatedPermeability


#Region "Control_Unsaturated_Permeability"

            Public Shared Function Control_Unsaturated_Permeability(ByRef aSoil As OneSoil, ByRef objSYMENIAModel As LanroRenModel) As Boolean

                ' A null soil returns before ErrorMsg is cleared, so earlier messages remain.
                If (aSoil Is Nothing) Then Return False

                ' Earlier messages are discarded before the dispatch below.
                ErrorMsg.Clear()

                Select Case aSoil.SoilSettings_SVFlux.permMethod
                    Case PERM_METHOD.BrooksAndCorey
                        If (aSoil.SeepPermeabilityBC.IskminValid) Then
                            Return Control_Perm_Corey(aSoil, objSYMENIAModel)
                        End If

                    Case PERM_METHOD.Campbell
                        ' Campbell needs its own kmin plus the af, hr, nf, mf and residual VWC
                        ' values held in SeepSoilFX.
                        If (aSoil.SeepPermeabilityCamp.IskminValid AndAlso aSoil.SeepSoilFX.IsafValid AndAlso aSoil.SeepSoilFX.IshrValid AndAlso aSoil.SeepSoilFX.IsnfValid AndAlso aSoil.SeepSoilFX.IsmfValid AndAlso aSoil.SeepSoilFX.IsResidual_VWCValid) Then
                            Return Control_Perm_Campbell(aSoil, objSYMENIAModel)
                        End If

                    Case PERM_METHOD.PeltatraAndXing
                        If (aSoil.SeepPermeabilityFX.IskminValid AndAlso aSoil.SeepSoilFX.IsafValid AndAlso aSoil.SeepSoilFX.IshrValid AndAlso aSoil.SeepSoilFX.IsnfValid AndAlso aSoil.SeepSoilFX.IsmfValid AndAlso aSoil.SeepSoilFX.IsResidual_VWCValid) Then
                            Return Control_Perm_FX(aSoil, objSYMENIAModel)
                        End If

                    Case PERM_METHOD.Gardner
                        ' Gardner is dispatched without any validity check.
                        Return Control_Perm_Gardner(aSoil, objSYMENIAModel)

                    Case PERM_METHOD.Kunze
                        If (aSoil.SeepPermeabilityKunze.IskminValid AndAlso aSoil.SeepSoilVG.IsavgValid AndAlso aSoil.SeepSoilVG.IsnvgValid AndAlso aSoil.SeepSoilVG.IsmvgValid AndAlso aSoil.SeepSoilVG.IsResidual_VWCValid) Then
                            Return Control_Perm_Kunze(aSoil, objSYMENIAModel)
                        End If

                    Case PERM_METHOD.LeongAndRahardjo
                        If (aSoil.SeepPermeabilityLeong.IskminValid AndAlso aSoil.SeepPermeabilityLeong.IspValid) Then
                            Return Control_Perm_Leong(aSoil, objSYMENIAModel)
                        End If

                    Case PERM_METHOD.ModifiedCampbell
                        If (aSoil.SeepPermeabilityMcamp.IskminValid AndAlso aSoil.SeepPermeabilityMcamp.IspValid) Then
                            Return Control_Perm_ModCampbell(aSoil, objSYMENIAModel)
                        End If

                    Case PERM_METHOD.Mualem
                        If (aSoil.SeepPermeabilityM.IskminValid) Then
                            Return Control_Perm_Mualem(aSoil, objSYMENIAModel)
                        End If

                    Case PERM_METHOD.VanGenuchtenAndMualem
                        If (aSoil.SeepPermeabilityVG.IskminValid AndAlso aSoil.SeepSoilVGM.IsamValid AndAlso aSoil.SeepSoilVGM.IsnmValid AndAlso aSoil.SeepSoilVGM.IsResidual_VWCValid) Then
                            Return Control_Perm_vanGenuchten(aSoil, objSYMENIAModel)
                        End If

                    ' ConstantExpression does nothing here and falls through to False.
                    Case PERM_METHOD.ConstantExpression

                End Select

                ' Reached when a method's validity checks fail or the method is not handled above.
                Return False

            End Function
#End Region


#Region "Calc_Perm_ksatBC"

            ''' <summary>
            ''' Controls estimation of k-unsat using the Corey-method
            ''' </summary>
            ''' <param name="aSoil"></param>
            ''' <param name="objSYMENIAModel"></param>
            ''' <returns>True if successful; false otherwise</returns>
            ''' <remarks></remarks>
            Private Shared Function Control_Perm_Corey(ByRef aSoil As OneSoil, ByRef objSYMENIAModel As LanroRenModel) As Boolean

                Dim digiPoints As Integer
                Dim nElement As Integer
                Dim nSize As Integer
                Dim arrApproxMatricSuction As List(Of Double)
                Dim arrApproxPerm As List(Of Double)
                Dim estimated_perms As List(Of Double) = Nothing
                Dim matric_suctions As List(Of Double) = Nothing
                Dim ss As Double
                Dim ssResid As Double
                Dim r2 As Double
                Dim nSolve As Integer

                nSolve = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points
                ' Reset first, so any path that does not reach the R² step leaves Error at 0.
                aSoil.SeepPermeabilityBC.Error = 0.0
                ' New lists copy the measured data, so converting them to logs below leaves
                ' aSoil.SoilData unchanged.
                arrApproxMatricSuction = New List(Of Double)(aSoil.SoilData.HydeUserSuction)
                arrApproxPerm = New List(Of Double)(aSoil.SoilData.HydeUserConductivity)
                nSize = arrApproxMatricSuction.Count

                estimated_perms = New List(Of Double)
                matric_suctions = New List(Of Double)
                ' Fills matric_suctions and estimated_perms with the Brooks and Corey curve; its
                ' return value serves as the number of predicted points.
                digiPoints = SYMENIAGraphRoutines.Seep_Digi_Perm_Total(GlobalSettings.SYMENIA_SOFTWARE.LANROREN, aSoil, SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.PERM_METHOD.BrooksAndCorey, SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey, aSoil.SoilSettings_SVFlux.ksatUser, aSoil.ApplykMin, aSoil.kMin, matric_suctions, estimated_perms, "", 0, 0, 0, 0, nSolve, True, objSYMENIAModel.svFEModelDataSource, -1, False, Nothing, "", "", -1, -1, -1, "", Nothing, Nothing, False)
                ' Any positive count marks the curve as predicted, even when no measured data
                ' exist to score it.
                aSoil.SeepPermeabilityBC.Predicted = (digiPoints > 0)


                If (nSize > 0 And digiPoints > 0) Then
                    ' The squared residual is taken before the measured conductivities are turned
                    ' into logs.
                    ssResid = Squared_Residual(digiPoints, nSize, matric_suctions, estimated_perms, arrApproxMatricSuction, arrApproxPerm, 1)

                    'convert back to a log
                    For nElement = 0 To nSize - 1
                        arrApproxPerm(nElement) = Math.Log10(arrApproxPerm(nElement))
                    Next

                    ' SStot is computed on log10 conductivities, and R² = 1 - SSres / SStot; for
                    ' example SSres = 0.2 and SStot = 2.0 give R² = 0.9.
                    ss = CalcSStot(arrApproxPerm, -1)

                    ' A zero residual or zero spread skips R², leaves Error at 0 and falls through
                    ' to return Predicted.
                    If (ssResid > 0 AndAlso ss > 0) Then
                        r2 = 1 - ssResid / ss

                        aSoil.SeepPermeabilityBC.Error = r2

                        Return True
                    Else
                        aSoil.SeepPermeabilityBC.Error = 0.0
                    End If

                End If

                ' Without a score the result is still True whenever a curve was generated.
                Return aSoil.SeepPermeabilityBC.Predicted

            End Function
#End Region


#Region "Calc_Perm_ksatCamp"

            ''' <summary>
            ''' Controls estimation of k-unsat using the Campbell-method
            ''' </summary>
            ''' <param name="aSoil"></param>
            ''' <param name="objSYMENIAModel"></param>
            ''' <returns>True if successful; false otherwise</returns>
            ''' <remarks></remarks>
            Private Shared Function Control_Perm_Campbell(ByRef aSoil As OneSoil, ByRef objSYMENIAModel As LanroRenModel) As Boolean

                Dim digiPoints As Integer
                Dim nElement As Integer
                Dim nSize As Integer
                Dim arrApproxMatricSuction As List(Of Double)
                Dim arrApproxPerm As List(Of Double)
                Dim estimated_perms As List(Of Double) = Nothing
                Dim matric_suctions As List(Of Double) = Nothing
                Dim ss As Double
                Dim ssResid As Double
                Dim r2 As Double
                Dim nSolve As Integer

                nSolve = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points
                ' Reset first, so a fit that cannot be scored reports 0.
                aSoil.SeepPermeabilityCamp.Error = 0.0
                arrApproxMatricSuction = New List(Of Double)(aSoil.SoilData.HydeUserSuction)
                arrApproxPerm = New List(Of Double)(aSoil.SoilData.HydeUserConductivity)
                nSize = arrApproxMatricSuction.Count

                estimated_perms = New List(Of Double)
                matric_suctions = New List(Of Double)
                ' Same steps as the Corey fit, but the curve is built from the Peltatra and Xing
                ' SWCC instead of Brooks and Corey.
                digiPoints = SYMENIAGraphRoutines.Seep_Digi_Perm_Total(GlobalSettings.SYMENIA_SOFTWARE.LANROREN, aSoil, SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.PERM_METHOD.Campbell, SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, aSoil.SoilSettings_SVFlux.ksatUser, aSoil.ApplykMin, aSoil.kMin, matric_suctions, estimated_perms, "", 0, 0, 0, 0, nSolve, True, objSYMENIAModel.svFEModelDataSource, -1, False, Nothing, "", "", -1, -1, -1, "", Nothing, Nothing, False)
                ' Any positive point count marks the Campbell curve as predicted.
                aSoil.SeepPermeabilityCamp.Predicted = (digiPoints > 0)


                If (nSize > 0 And digiPoints > 0) Then
                    ssResid = Squared_Residual(digiPoints, nSize, matric_suctions, estimated_perms, arrApproxMatricSuction, arrApproxPerm, 1)

                    'convert back to a log
                    For nElement = 0 To nSize - 1
                        arrApproxPerm(nElement) = Math.Log10(arrApproxPerm(nElement))
                    Next

                    ' As in the Corey fit, SStot is taken on the log10 values while the residual
                    ' was computed earlier on the raw lists.
                    ss = CalcSStot(arrApproxPerm, -1)

                    ' R² is stored only when both sums are positive; otherwise Error stays 0.
                    If (ssResid > 0 AndAlso ss > 0) Then
                        r2 = 1 - ssResid / ss

                        aSoil.SeepPermeabilityCamp.Error = r2

                        Return True
                    Else
                        aSoil.SeepPermeabilityCamp.Error = 0.0
                    End If

                End If

                ' Returns True whenever a curve was generated, even if it could not be scored.
                Return aSoil.SeepPermeabilityCamp.Predicted

            End Function
#End Region


        End Class

    End Class

End Namespace
