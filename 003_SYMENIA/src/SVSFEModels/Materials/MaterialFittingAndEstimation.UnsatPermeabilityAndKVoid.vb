' Checks and fits soil property curves against user-entered lab data: unsaturated conductivity
' against suction, saturated conductivity against void ratio, and compression data. Most
' permeability checks follow one path. They copy the soil's measured suction and conductivity
' lists, ask SYMENIAGraphRoutines.Seep_Digi_Perm_Total to build a predicted curve in scratch
' lists, and score the prediction with GeneralCode.Squared_Residual and GeneralCode.CalcSStot.
' They then store 1 minus the residual over the total sum of squares in the method's Error field.
' Gardner and the compression fitting instead run an optimizing curve fit and store the fitted
' parameters. Failure messages go to the shared ErrorMsg list, which some entry points clear
' first, so callers read it after the call.
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SVSFEModels.Materials.SVSolid

Namespace SVSFEModels.Materials
Partial Public Class MaterialFittingAndEstimation
    Partial Public Class UnsaturatedPermeability
        ''' <summary>
        ''' Shared lists that Control_Perm_Gardner passes to Seep_Digi_Perm_Total and then to
        ''' Curve_Fit_GardnerPerm as its data. Being Shared, every soil and every call uses the same
        ''' two lists.
        ''' </summary>
        Private Shared HydeUserConductivity_lg As List(Of Double)
        Private Shared HydeUserConductivity As List(Of Double)

        ''' <summary>
        ''' Scores the Kunze conductivity prediction, built with the van Genuchten SWCC, against the
        ''' soil's measured conductivity. It returns True when a positive score is computed.
        ''' Otherwise it returns whether any predicted points were produced.
        ''' </summary>
        Private Shared Function Control_Perm_Kunze(ByRef aSoil As OneSoil, ByRef objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Boolean
            Dim retVal As Integer
            Dim zero_Index As Integer
            Dim tempSuc As List(Of Double) = Nothing
            Dim tempCon As List(Of Double) = Nothing
            Dim SumSqrResidual, ssTot, kStar As Double
            ' Graph setting that limits how many points the predicted curve may hold.
            Dim User_Max_Points As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points

            ' Reset first so that an early exit or an unscored prediction never leaves the score
            ' from an earlier run.
            aSoil.SeepPermeabilityKunze.Error = 0

            ' Copies, not the soil's own lists: the log10 conversion below rewrites the
            ' conductivity list in place and must not touch stored data. The local name also hides
            ' the shared field of the same name.
            Dim HydeUserSuction As New List(Of Double)(aSoil.SoilData.HydeUserSuction)
            Dim HydeUserConductivity As New List(Of Double)(aSoil.SoilData.HydeUserConductivity)
            Dim Ndata As Integer = HydeUserSuction.Count
            tempSuc = New List(Of Double)()
            tempCon = New List(Of Double)()

            ' Fills tempSuc and tempCon with the predicted curve from the user's saturated
            ' conductivity and the soil's minimum-k settings. Its return value is used as the
            ' predicted point count, both for the Predicted flag and in Squared_Residual.
            retVal = SYMENIAGraphRoutines.Seep_Digi_Perm_Total(1, aSoil, SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.PERM_METHOD.Kunze, SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten, aSoil.SoilSettings_SVFlux.ksatUser, aSoil.ApplykMin, aSoil.kMin, tempSuc, tempCon, "", 0, 0, 0, 0, User_Max_Points, True, objSYMENIAModel.svFEModelDataSource, -1, False, Nothing, "", "", -1, -1, -1, "", Nothing, Nothing, False)


            ' Predicted only records whether a curve came back, even when there is no measured
            ' data to score it against.
            aSoil.SeepPermeabilityKunze.Predicted = retVal > 0

            ' Scoring needs both measured points and predicted points. With no measured data the
            ' method only reports Predicted.
            If Ndata > 0 And retVal > 0 Then
                'Calculate Squared Residual
                SumSqrResidual = GeneralCode.Squared_Residual(retVal, Ndata, tempSuc, tempCon, HydeUserSuction, HydeUserConductivity, 1)

                'Calculate Total Sum of Squares 
                For zero_Index = 0 To Ndata - 1
                    ' Runs after Squared_Residual, so the residual sees the original values and
                    ' only the total sum of squares uses log10 values. A zero conductivity gives
                    ' negative infinity and a negative one gives NaN.
                    HydeUserConductivity(zero_Index) = Math.Log10(HydeUserConductivity(zero_Index))
                Next

                ssTot = GeneralCode.CalcSStot(HydeUserConductivity, -1)
                ' A perfect fit (residual exactly 0) or identical measured values (ssTot 0) fail
                ' this test. The score then stays 0.
                If SumSqrResidual > 0 AndAlso ssTot > 0 Then
                    ' For example, a residual of 0.2 against ssTot of 1.0 gives 1 - 0.2/1.0 = 0.8.
                    ' Values near 1 mean a close fit, and the score can go negative when the
                    ' residual exceeds ssTot.
                    kStar = (1 - (SumSqrResidual / ssTot))
                    aSoil.SeepPermeabilityKunze.Error = kStar
                    Return True
                Else
                    aSoil.SeepPermeabilityKunze.Error = 0
                    Return aSoil.SeepPermeabilityKunze.Predicted
                End If

            Else
                Return aSoil.SeepPermeabilityKunze.Predicted
            End If

        End Function

        ''' <summary>
        ''' Fits the Gardner conductivity parameters aga and nga to digitized points instead of
        ''' scoring a fixed prediction. It succeeds only with a valid user saturated conductivity,
        ''' at least three points, and a finite fitted aga. Unlike the other checks, Error holds the
        ''' fit's SSE and not a 1 - SSres/SStot score.
        ''' </summary>
        Private Shared Function Control_Perm_Gardner(ByRef aSoil As OneSoil, ByRef objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Boolean
            Dim User_Max_Points As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points
            Dim num_data As Integer
            Dim bound_a, bound_n As Double
            Dim aga, nga, ksat, SSE As Double

            ' bound_a and bound_n, together with the literals 0.1 and 200, are handed to
            ' Curve_Fit_GardnerPerm. The fit alone decides how they are used.
            bound_a = 0.1
            bound_n = 1.2 'dont cause NAN to plot.
            ksat = aSoil.SoilSettings_SVFlux.ksatUser


            aSoil.SeepPermeabilityG.Error = 0
            ' Without a valid user ksat the method returns False and adds no message.
            If aSoil.SoilSettings_SVFlux.IsksatUserValid Then
                ' The Gardner method is used for both the permeability and the SWCC. The kMin
                ' options are forced off here, whereas the other checks pass the soil's own
                ' ApplykMin and kMin.
                num_data = SYMENIAGraphRoutines.Seep_Digi_Perm_Total(1, aSoil, SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.PERM_METHOD.Gardner, SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.Gardner, aSoil.SoilSettings_SVFlux.ksatUser, False, -1, HydeUserConductivity_lg, HydeUserConductivity, "", 0, 0, 0, 0, User_Max_Points, True, objSYMENIAModel.svFEModelDataSource, -1, False, Nothing, "", "", -1, -1, -1, "", Nothing, Nothing, False)

                ' Three points is the minimum for the two-parameter fit. Fewer adds a translated
                ' message.
                If num_data >= 3 Then

                    ' Water density and gravity are filled from the soil's unit defaults only when
                    ' unset. This changes the model-wide settings for every later user, not just
                    ' this fit.
                    If Not objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.IsPWValid Then
                        objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.PW = GeneralDEF.UNITS.GetDEFWaterDensity(aSoil.SoilUnit)
                    End If
                    If Not objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.IsG0Valid Then
                        objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.G0 = GeneralDEF.UNITS.GetDEFGravity(aSoil.SoilUnit)
                    End If

                    GeneralCode.Curve_Fit_GardnerPerm(num_data, HydeUserConductivity_lg, HydeUserConductivity, ksat, bound_a, bound_n, 0.1, 200, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.PW, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.G0, aga, nga, SSE)
                    ' Only aga is checked. nga and SSE are stored as the fit returned them.
                    If SYMENIA.SYMENIAUtilities.Validator.IsValidDouble(aga) Then
                        aSoil.SeepPermeabilityG.aga = aga
                        aSoil.SeepPermeabilityG.nga = nga
                        aSoil.SeepPermeabilityG.Error = SSE
                        aSoil.SeepPermeabilityG.Predicted = True
                        Return True
                    Else
                        ErrorMsg.Add(GlobalSettings.Language.Translate("CurveFitNotSuccessful", Nothing, Nothing, Nothing, Nothing, Nothing))
                    End If
                Else
                    ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast3PointsToFitCurve", Nothing, Nothing, Nothing, Nothing, Nothing))
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Scores the Peltatra and Xing prediction, which uses that method for both permeability
        ''' and SWCC, the same way as the Kunze check.
        ''' </summary>
        Private Shared Function Control_Perm_FX(ByRef aSoil As OneSoil, ByRef objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Boolean
            Dim retVal, zero_Index, Ndata As Integer
            Dim kStar, ssTot, SumSqrResidual As Double
            Dim tempSuc, tempCon As List(Of Double)
            Dim User_Max_Points As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points

            aSoil.SeepPermeabilityFX.Error = 0
            Dim HydeUserSuction As New List(Of Double)(aSoil.SoilData.HydeUserSuction)
            Dim HydeUserConductivity As New List(Of Double)(aSoil.SoilData.HydeUserConductivity)
            Ndata = HydeUserSuction.Count
            tempSuc = New List(Of Double)()
            tempCon = New List(Of Double)()

            retVal = SYMENIAGraphRoutines.Seep_Digi_Perm_Total(1, aSoil, SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.PERM_METHOD.PeltatraAndXing, SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing, aSoil.SoilSettings_SVFlux.ksatUser, aSoil.ApplykMin, aSoil.kMin, tempSuc, tempCon, "", 0, 0, 0, 0, User_Max_Points, True, objSYMENIAModel.svFEModelDataSource, -1, False, Nothing, "", "", -1, -1, -1, "", Nothing, Nothing, False)
            aSoil.SeepPermeabilityFX.Predicted = retVal > 0

            ' Unlike the Kunze check, this test only requires measured data. Squared_Residual
            ' therefore runs with a point count of zero when no predicted curve was produced.
            If Ndata > 0 Then
                'Calculate Squared Residual
                SumSqrResidual = GeneralCode.Squared_Residual(retVal, Ndata, tempSuc, tempCon, HydeUserSuction, HydeUserConductivity, 1)
                'Calculate Total Sum of Squares 
                For zero_Index = 0 To Ndata - 1
                    ' Converted after the residual, for the same reason as in the Kunze check:
                    ' only the total sum of squares sees log10 values.
                    HydeUserConductivity(zero_Index) = Math.Log10(HydeUserConductivity(zero_Index))
                Next
                ssTot = GeneralCode.CalcSStot(HydeUserConductivity, -1)
                ' The plain And evaluates both comparisons. Both must be positive, or Error stays
                ' 0 and the Predicted flag is returned.
                If SumSqrResidual > 0 And ssTot > 0 Then
                    kStar = (1 - (SumSqrResidual / ssTot))
                    aSoil.SeepPermeabilityFX.Error = kStar
                    Return True
                Else
                    aSoil.SeepPermeabilityFX.Error = 0
                    Return aSoil.SeepPermeabilityFX.Predicted
                End If
            Else
                Return aSoil.SeepPermeabilityFX.Predicted
            End If

        End Function

        ''' <summary>
        ''' Scores the van Genuchten and Mualem prediction against measured conductivity. It has the
        ''' same flow and return rules as the Kunze check.
        ''' </summary>
        Private Shared Function Control_Perm_vanGenuchten(ByRef aSoil As OneSoil, ByRef objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Boolean
            Dim retVal, zero_Index, Ndata As Integer
            Dim kStar, ssTot As Double
            Dim SumSqrResidual As Double
            Dim tempSuc, tempCon As List(Of Double)
            Dim User_Max_Points As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points


            aSoil.SeepPermeabilityVG.Error = 0

            Dim HydeUserSuction As New List(Of Double)(aSoil.SoilData.HydeUserSuction)
            Dim HydeUserConductivity As New List(Of Double)(aSoil.SoilData.HydeUserConductivity)
            Ndata = HydeUserSuction.Count
            tempSuc = New List(Of Double)()
            tempCon = New List(Of Double)()

            retVal = SYMENIAGraphRoutines.Seep_Digi_Perm_Total(1, aSoil, SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.PERM_METHOD.VanGenuchtenAndMualem, SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem, aSoil.SoilSettings_SVFlux.ksatUser, aSoil.ApplykMin, aSoil.kMin, tempSuc, tempCon, "", 0, 0, 0, 0, User_Max_Points, True, objSYMENIAModel.svFEModelDataSource, -1, False, Nothing, "", "", -1, -1, -1, "", Nothing, Nothing, False)
            aSoil.SeepPermeabilityVG.Predicted = retVal > 0

            If Ndata > 0 And retVal > 0 Then
                'Calculate Squared Residual
                SumSqrResidual = GeneralCode.Squared_Residual(retVal, Ndata, tempSuc, tempCon, HydeUserSuction, HydeUserConductivity, 1)

                'Calculate Total Sum of Squares 
                For zero_Index = 0 To Ndata - 1
                    ' In-place log10 of the copied measured conductivity, done after the residual
                    ' so only ssTot uses it.
                    HydeUserConductivity(zero_Index) = Math.Log10(HydeUserConductivity(zero_Index))
                Next

                ssTot = GeneralCode.CalcSStot(HydeUserConductivity, -1)
                If SumSqrResidual > 0 And ssTot > 0 Then
                    kStar = (1 - (SumSqrResidual / ssTot))
                    aSoil.SeepPermeabilityVG.Error = kStar
                    Return True
                Else
                    aSoil.SeepPermeabilityVG.Error = 0
                    Return aSoil.SeepPermeabilityVG.Predicted
                End If

            Else
                Return aSoil.SeepPermeabilityVG.Predicted
            End If

        End Function

        ''' <summary>
        ''' Scores the Leong and Rahardjo prediction built with the soil's own chosen SWCC method,
        ''' not a fixed one.
        ''' </summary>
        Private Shared Function Control_Perm_Leong(ByRef aSoil As OneSoil, ByRef objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Boolean
            Dim retVal As Integer
            Dim tempSuc As List(Of Double)
            Dim tempCon As List(Of Double)
            Dim SumSqrResidual As Double
            Dim kStar As Double
            Dim ssTot As Double
            Dim User_Max_Points As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points


            aSoil.SeepPermeabilityLeong.Error = 0

            Dim HydeUserSuction As New List(Of Double)(aSoil.SoilData.HydeUserSuction)
            Dim HydeUserConductivity As New List(Of Double)(aSoil.SoilData.HydeUserConductivity)

            tempSuc = New List(Of Double)()
            tempCon = New List(Of Double)()

            retVal = SYMENIAGraphRoutines.Seep_Digi_Perm_Total(1, aSoil, SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.PERM_METHOD.LeongAndRahardjo, aSoil.SoilSettings_SVFlux.swccMethod, aSoil.SoilSettings_SVFlux.ksatUser, aSoil.ApplykMin, aSoil.kMin, tempSuc, tempCon, "", 0, 0, 0, 0, User_Max_Points, True, objSYMENIAModel.svFEModelDataSource, -1, False, Nothing, "", "", -1, -1, -1, "", Nothing, Nothing, False)
            aSoil.SeepPermeabilityLeong.Predicted = retVal > 0

            ' Gated on predicted points, not measured points. With no measured data the loop below
            ' does nothing and CalcSStot gets an empty list.
            If retVal > 0 AndAlso tempSuc.Count > 0 Then
                'Calculate Squared Residual
                SumSqrResidual = GeneralCode.Squared_Residual(retVal, HydeUserSuction.Count, tempSuc, tempCon, HydeUserSuction, HydeUserConductivity, 1)

                'Calculate Total Sum of Squares 
                For zero_Index As Integer = 0 To HydeUserSuction.Count - 1
                    HydeUserConductivity(zero_Index) = Math.Log10(HydeUserConductivity(zero_Index))
                Next

                ssTot = GeneralCode.CalcSStot(HydeUserConductivity, -1)
                If SumSqrResidual > 0 And ssTot > 0 Then
                    kStar = (1 - (SumSqrResidual / ssTot))
                    aSoil.SeepPermeabilityLeong.Error = kStar
                    Return True
                Else
                    aSoil.SeepPermeabilityLeong.Error = 0
                    Return aSoil.SeepPermeabilityLeong.Predicted
                End If

            Else
                Return aSoil.SeepPermeabilityLeong.Predicted
            End If

        End Function

        ''' <summary>
        ''' Scores the Mualem prediction paired with the Brooks and Corey SWCC. It has the same flow
        ''' and return rules as the Kunze check.
        ''' </summary>
        Private Shared Function Control_Perm_Mualem(ByRef aSoil As OneSoil, ByRef objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Boolean
            Dim retVal, zero_Index, Ndata As Integer
            Dim kStar, ssTot As Double
            Dim SumSqrResidual As Double
            Dim tempSuc, tempCon As List(Of Double)
            Dim User_Max_Points As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points


            aSoil.SeepPermeabilityM.Error = 0

            Dim HydeUserSuction As New List(Of Double)(aSoil.SoilData.HydeUserSuction)
            Dim HydeUserConductivity As New List(Of Double)(aSoil.SoilData.HydeUserConductivity)
            Ndata = HydeUserSuction.Count
            tempSuc = New List(Of Double)()
            tempCon = New List(Of Double)()

            retVal = SYMENIAGraphRoutines.Seep_Digi_Perm_Total(1, aSoil, SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.PERM_METHOD.Mualem, SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey, aSoil.SoilSettings_SVFlux.ksatUser, aSoil.ApplykMin, aSoil.kMin, tempSuc, tempCon, "", 0, 0, 0, 0, User_Max_Points, True, objSYMENIAModel.svFEModelDataSource, -1, False, Nothing, "", "", -1, -1, -1, "", Nothing, Nothing, False)

            aSoil.SeepPermeabilityM.Predicted = retVal > 0

            If Ndata > 0 And retVal > 0 Then
                'Calculate Squared Residual
                SumSqrResidual = GeneralCode.Squared_Residual(retVal, Ndata, tempSuc, tempCon, HydeUserSuction, HydeUserConductivity, 1)

                'Calculate Total Sum of Squares 
                For zero_Index = 0 To Ndata - 1
                    ' Log10 of each measured conductivity for the total sum of squares only.
                    ' Non-positive values turn into negative infinity or NaN.
                    HydeUserConductivity(zero_Index) = Math.Log10(HydeUserConductivity(zero_Index))
                Next

                ssTot = GeneralCode.CalcSStot(HydeUserConductivity, -1)
                If SumSqrResidual > 0 AndAlso ssTot > 0 Then
                    kStar = (1 - (SumSqrResidual / ssTot))
                    aSoil.SeepPermeabilityM.Error = kStar
                    Return True
                Else
                    aSoil.SeepPermeabilityM.Error = 0
                    Return aSoil.SeepPermeabilityM.Predicted
                End If

            Else
                Return aSoil.SeepPermeabilityM.Predicted
            End If


        End Function


        ''' <summary>
        ''' Scores the modified Campbell prediction with the soil's own SWCC method, but only when
        ''' the parameter p is positive.
        ''' </summary>
        Private Shared Function Control_Perm_ModCampbell(ByRef aSoil As OneSoil, ByRef objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Boolean
            Dim retVal, zero_Index, Ndata As Integer
            Dim kStar, ssTot As Double
            Dim SumSqrResidual As Double
            Dim tempSuc, tempCon As List(Of Double)
            Dim User_Max_Points As Integer = SYMENIAGraphRoutines.GRAPH_PROPERTIES.CurveFit_Points

            ' When p is not positive, nothing is reset or recomputed. The Predicted flag and Error
            ' from any earlier run are returned unchanged.
            If aSoil.SeepPermeabilityMcamp.p > 0 Then
                aSoil.SeepPermeabilityMcamp.Error = 0


                Dim HydeUserSuction As New List(Of Double)(aSoil.SoilData.HydeUserSuction)
                Dim HydeUserConductivity As New List(Of Double)(aSoil.SoilData.HydeUserConductivity)
                Ndata = HydeUserSuction.Count
                tempSuc = New List(Of Double)()
                tempCon = New List(Of Double)()

                retVal = SYMENIAGraphRoutines.Seep_Digi_Perm_Total(1, aSoil, SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.PERM_METHOD.ModifiedCampbell, aSoil.SoilSettings_SVFlux.swccMethod, aSoil.SoilSettings_SVFlux.ksatUser, aSoil.ApplykMin, aSoil.kMin, tempSuc, tempCon, "", 0, 0, 0, 0, User_Max_Points, True, objSYMENIAModel.svFEModelDataSource, -1, False, Nothing, "", "", -1, -1, -1, "", Nothing, Nothing, False)
                aSoil.SeepPermeabilityMcamp.Predicted = retVal > 0

                If Ndata > 0 AndAlso retVal > 0 Then
                    'Calculate Squared Residual
                    SumSqrResidual = GeneralCode.Squared_Residual(retVal, Ndata, tempSuc, tempCon, HydeUserSuction, HydeUserConductivity, 1)

                    'Calculate Total Sum of Squares 
                    For zero_Index = 0 To Ndata - 1
                        ' Done after Squared_Residual so the residual sees the original
                        ' conductivities.
                        HydeUserConductivity(zero_Index) = Math.Log10(HydeUserConductivity(zero_Index))
                    Next

                    ssTot = GeneralCode.CalcSStot(HydeUserConductivity, -1)
                    If SumSqrResidual > 0 And ssTot > 0 Then
                        kStar = (1 - (SumSqrResidual / ssTot))
                        aSoil.SeepPermeabilityMcamp.Error = kStar
                        Return True
                    Else
                        aSoil.SeepPermeabilityMcamp.Error = 0
                        Return aSoil.SeepPermeabilityMcamp.Predicted
                    End If
                Else
                    Return aSoil.SeepPermeabilityMcamp.Predicted
                End If
            End If

            ' Reached only when p is not positive.
            Return aSoil.SeepPermeabilityMcamp.Predicted
        End Function

    End Class

    ''' <summary>
    ''' Saturated conductivity against void ratio: a power-law fit and a Taylor estimate, each
    ''' scored against measured data.
    ''' </summary>
    Public Class kVoid
        ''' <summary>
        ''' Fits y = C·x^D to the saturated-k-versus-void-ratio pairs by least squares on ln x and
        ''' ln y. Here KeyValue is x and VarValue is y. The method then builds an estimated curve
        ''' and scores it. It returns True when a positive score is stored, otherwise the
        ''' Consoilidation_Fit flag. Worked example: points (1,2), (2,4) and (4,8) give Sum_lnX ≈
        ''' 2.079, Sum_lnY ≈ 4.159, Sum_lnXlnY ≈ 3.843 and Sum_lnX2 ≈ 2.402. That yields D ≈
        ''' 2.882/2.884 ≈ 1 and a_coeff ≈ 0.693, so C = e^0.693 ≈ 2, giving y = 2x.
        ''' </summary>
        Public Shared Function Control_SinglePower(ByVal aConsolidation As SYMENIA.SVSFEModels.Materials.SVFlux.SOIL_SEEP_CONSOLIDATION) As Boolean
            If aConsolidation Is Nothing Then Return False
            If aConsolidation.SatKAsVrData Is Nothing OrElse aConsolidation.SatKAsVrData.Count = 0 Then Return False


            Try

                'C = a =exp(a_coeff)
                'D = b = b_power
                'Y = C * (x^D)
                aConsolidation.Consoilidation_Fit = False
                Dim tempData As SYMENIA.SYMENIAUtilities.TimeSerialData = Nothing
                Dim num_data = aConsolidation.SatKAsVrData.Count
                Dim Sum_lnX As Double, Sum_lnY As Double, Sum_lnXlnY As Double, Sum_lnX2 As Double
                Dim a_coeff, SumSqrResidual, ssTot, kStar As Double
                Dim temp_x, temp_y As New List(Of Double)
                Dim temp_x_estimate, temp_y_estimate As New List(Of Double)

                ' The fit needs at least three pairs. With fewer, C and D are left unchanged and
                ' the fit flag stays False, but the estimate below still runs.
                If aConsolidation.SatKAsVrData.Count > 2 Then
                    For index As Integer = 0 To aConsolidation.SatKAsVrData.Count - 1
                        tempData = aConsolidation.SatKAsVrData.Item(index)
                        temp_x.Add(tempData.KeyValue) ' x
                        temp_y.Add(tempData.VarValue) 'y

                        ' Math.Log returns NaN for negative inputs and negative infinity for zero,
                        ' so non-positive data passes silently into D and C.
                        Sum_lnX += Math.Log(tempData.KeyValue)
                        Sum_lnY += Math.Log(tempData.VarValue)
                        Sum_lnXlnY += Math.Log(tempData.KeyValue) * Math.Log(tempData.VarValue)
                        Sum_lnX2 += Math.Log(tempData.KeyValue) ^ 2
                    Next
                    ' Slope of ln y on ln x. If all x values are equal the denominator is 0, and D
                    ' becomes NaN or infinite rather than throwing.
                    aConsolidation.D = (num_data * Sum_lnXlnY - Sum_lnX * Sum_lnY) / (num_data * Sum_lnX2 - Sum_lnX ^ 2)
                    ' Intercept in log space. C is its exponential, so C is always positive.
                    a_coeff = (Sum_lnY - aConsolidation.D * Sum_lnX) / num_data
                    aConsolidation.C = Math.Exp(a_coeff)

                    aConsolidation.Consoilidation_Fit = True
                End If

                ' Fills temp_x_estimate and temp_y_estimate from the consolidation object using
                ' the power-function method. A False return skips scoring.
                If aConsolidation.CalculateKfromVrPts(SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.PowerFunction, temp_x_estimate, temp_y_estimate, 10.0#, aConsolidation.DataPoints, True, 0.2, True, 10.0#) Then

                    If temp_x_estimate.Count > 0 Then
                        ' Measured x and y are passed in their original units. Only the y copy is
                        ' converted to log10 afterwards, for the total sum of squares.
                        SumSqrResidual = GeneralCode.Squared_Residual(temp_x_estimate.Count, num_data, temp_x_estimate, temp_y_estimate, temp_x, temp_y, 1)
                        'Calculate Total Sum of Squares 
                        For index As Integer = 0 To num_data - 1
                            temp_y.Item(index) = Math.Log10(temp_y.Item(index))
                        Next
                        ssTot = GeneralCode.CalcSStot(temp_y, -1)
                        If SumSqrResidual > 0 And ssTot > 0 Then
                            kStar = (1 - (SumSqrResidual / ssTot))
                            aConsolidation.Consoilidation_Error = kStar
                            Return True
                        Else
                            ' Double.MinValue marks that no usable score could be computed, unlike
                            ' the permeability checks, which store 0.
                            aConsolidation.Consoilidation_Error = Double.MinValue
                        End If
                    End If
                End If

                ' Reached when there is no estimate or no positive score. The result then depends
                ' only on whether the least-squares fit ran.
                Return aConsolidation.Consoilidation_Fit

            Catch ex As Exception
                ' Any exception returns False. C, D and the fit flag may already have been updated
                ' by then.
                Return False
            End Try

        End Function
        ''' <summary>
        ''' Builds the Taylor curve of saturated conductivity against pressure from the soil's
        ''' Taylor coefficient and void ratio. When measured data exists, it scores the curve as 1 -
        ''' SSres/SStot in Taylor_Error. It returns True when the predicted curve has any points.
        ''' </summary>
        Public Shared Function Control_Taylor_Pred(ByVal aSoil As OneSoil) As Boolean
            Dim retVal As Integer
            Dim Ndata As Integer
            Dim tempKvoid As New List(Of Double)
            Dim tempPress As New List(Of Double)
            Dim tempExpkvoid As New List(Of Double)
            Dim tempExpPress As New List(Of Double)

            If aSoil Is Nothing Then Return False
            If aSoil.kVoid Is Nothing Then Return False
            If aSoil.kVoid.Taylor_Estimation Is Nothing Then Return False

            ' Clears the shared message list so that after the call it holds only this call's
            ' messages.
            MaterialFittingAndEstimation.ErrorMsg.Clear()
            aSoil.kVoid.Taylor_Estimation.Predicted = False
            Try
                ' Both inputs must be strictly positive. Otherwise the method adds a message and
                ' returns False, with Predicted already reset.
                If aSoil.kVoid.Taylor_Estimation.Coefficient > 0 AndAlso aSoil.SoilSettings_General.VoidRatio > 0 Then
                    retVal = SYMENIAGraphRoutines.Digi_Taylor(aSoil.kVoid.Taylor_Estimation.Coefficient, aSoil.SoilSettings_General.VoidRatio, tempKvoid, tempPress, aSoil.SoilUnit)

                    Materials.kVoidHelper.GetkVoidExperimentalData(aSoil.SoilSettings_Seep_Consolidation, tempExpkvoid, tempExpPress)

                    ' Measured lists of different lengths are treated as no data. The score is
                    ' then skipped and Taylor_Error keeps its earlier value.
                    If tempExpkvoid.Count = tempExpPress.Count Then
                        Ndata = tempExpkvoid.Count
                    Else
                        Ndata = 0
                    End If

                    If Ndata > 0 Then
                        ' Here the total sum of squares is taken on the measured pressure values
                        ' directly, with no log10 step. The residual is called with -1 instead of
                        ' 1 as its last argument.
                        Dim ssTot = GeneralCode.CalcSStot(tempExpPress, -1)
                        If ssTot > 0 Then
                            Dim SumSqrResidual = GeneralCode.Squared_Residual(retVal, Ndata, tempKvoid, tempPress, tempExpkvoid, tempExpPress, -1)
                            ' The variable is reused to hold the score. For example, a residual of
                            ' 0.3 and ssTot of 1.2 give 1 - 0.25 = 0.75.
                            SumSqrResidual = (1 - (SumSqrResidual / ssTot))
                            aSoil.kVoid.Taylor_Estimation.Taylor_Error = SumSqrResidual
                        End If
                    End If
                    ' Success depends only on whether Digi_Taylor produced points, not on whether
                    ' a score was computed.
                    aSoil.kVoid.Taylor_Estimation.Predicted = tempKvoid.Count > 0

                    Return aSoil.kVoid.Taylor_Estimation.Predicted
                Else
                    MaterialFittingAndEstimation.ErrorMsg.Add("Void Ratio and Coefficient must be present")
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

    Partial Public Class Compression
        ''' <summary>
        ''' Three compression points is the count quoted in Control_Consol's message, and it matches
        ''' the literal check there.
        ''' </summary>
        Public Const MIN_COMPPTS As Integer = 3
        Public Const MIN_REBPPTS As Integer = 2

        ''' <summary>
        ''' Clears ErrorMsg and runs the fit chosen by the soil's Compression_Fit_Method. It returns
        ''' False for missing compression data or a method not listed.
        ''' </summary>
        Public Shared Function Control_Compression(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing Then Return False
            If aSoil.Compression Is Nothing Then Return False

            ErrorMsg.Clear()
            Select Case aSoil.Compression.Compression_Fit_Method
                Case MODEL_THEORY.PELTATRA
                    Return Compression.Control_Consol(aSoil, aSoil.SoilUnit)
                Case MODEL_THEORY.NON_LINEAR_ELASTIC
                    ' The non-linear elastic path needs more than one compression stress point. It
                    ' fits the two-slope compression first and tries the rebound fit only after
                    ' that succeeds.
                    If aSoil.SoilData.ComtNet_Normal_Stress.Count > 1 Then
                        If Compression.Control_TwoSlope(aSoil) Then
                            If aSoil.SoilData.RebtNet_Normal_Stress.Count > 1 Then
                                If Compression.Control_Rebound(aSoil) Then Return True
                                Return False
                            End If
                            ' The compression fit succeeded but there is too little rebound data.
                            ' Stale rebound parameters are cleared and the whole check still
                            ' reports False.
                            aSoil.SoilSettings_SD_NE.ClearReboundFitParameters()
                            Return False
                        End If
                        Return False
                    End If
                    ' Too little compression data clears the stored compression parameters so old
                    ' fits don't stay attached to the soil.
                    aSoil.SoilSettings_SD_NE.ClearCompressionFitParameters()
                    Return False
                Case MODEL_THEORY.WEIBULLFUNCTION
                    Return Compression.Control_Weibull(aSoil)
                Case MODEL_THEORY.POWER_FUNCTION
                    Return Compression.Control_Power(aSoil)

            End Select

            Return False
        End Function

        ''' <summary>
        ''' Call PELTATRA Consol. 
        ''' use case types.MODEL_THEORY.PELTATRA
        ''' </summary>
        ''' 
        Private Shared Function Control_Consol(ByRef aSoil As OneSoil,
                                               ByVal unitType As GeneralDEF.UNIT_TYPE) As Boolean

            ' Fits the Peltatra compression parameters Aco, Nco, Mco and Hrco to the soil's
            ' experimental compression data, starting from fixed guesses. It stores them with the
            ' error only when Curve_Fit_Consol returns True, and returns the Compression_Fit flag.
            Dim Sum_Sqr_Err As Double
            Dim retVal As Integer
            If aSoil Is Nothing Then Return False
            If aSoil.Compression Is Nothing Then Return False
            If aSoil.SoilSettings_SD_FD Is Nothing Then Return False

            Try
                Dim tempKrelPts, tempKrelMatricPts As New List(Of Double)
                Dim tempX, tempY As New List(Of Double)
                Dim xo As Double
                Dim aco, nco, mco, hrco_input As Double

                ' Reset first so any failure, including an exception, leaves the soil marked as
                ' not fitted.
                aSoil.SoilSettings_SD_FD.Compression_Fit = False

                ' An invalid Hrco is replaced with 1000 in the soil settings themselves. This
                ' happens before the fit and is kept even if the fit fails.
                If Not aSoil.SoilSettings_SD_FD.IsHrcoValid Then
                    aSoil.SoilSettings_SD_FD.Hrco = 1000.0#

                End If


                ' Starting values for the fit. After a successful Curve_Fit_Consol these same
                ' variables are stored as the fitted parameters.
                aco = 10.0#
                nco = 1.0#
                mco = 1.0#
                hrco_input = aSoil.SoilSettings_SD_FD.Hrco
                ' xo is taken from the soil's Void_Ratio_1kPa and passed to the fit alongside the
                ' data.
                xo = aSoil.Compression.Void_Ratio_1kPa

                Dim temp_comm As String
                temp_comm = ""
                ' Fills tempX and tempY with the soil's experimental compression points.
                CompressionHelper.Get_Compression_ExperimentalData(tempX, tempY, aSoil, temp_comm)


                If tempX.Count >= 3 Then ' these three values X, Y, and Void Ratio must be present for optimization.
                    If Compression.Curve_Fit_Consol(tempX, tempY, xo, aco, nco, mco, hrco_input, Sum_Sqr_Err, retVal, aSoil.SoilUnit) = True Then
                        aSoil.SoilSettings_SD_FD.Aco = aco
                        aSoil.SoilSettings_SD_FD.Nco = nco
                        aSoil.SoilSettings_SD_FD.Mco = mco
                        aSoil.SoilSettings_SD_FD.Hrco = hrco_input
                        aSoil.SoilSettings_SD_FD.Compression_Error = Sum_Sqr_Err
                        aSoil.SoilSettings_SD_FD.Compression_Fit = True

                    End If
                Else
                    ' The message uses MIN_COMPPTS, whose value matches the literal 3 in the check
                    ' above.
                    ErrorMsg.Add(GlobalSettings.Language.Translate("NeedAtLeast{param1}PointsToFitCurve", MIN_COMPPTS.ToString(), Nothing, Nothing, Nothing, Nothing))
                End If

                ' False if the fit returned False. The starting guesses are then not stored, but a
                ' defaulted Hrco remains.
                Return aSoil.SoilSettings_SD_FD.Compression_Fit

            Catch ex As Exception
                Return False
            End Try

        End Function

    End Class
End Class
End Namespace
