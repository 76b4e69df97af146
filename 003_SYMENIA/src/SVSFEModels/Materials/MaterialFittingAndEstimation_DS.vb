' Chains the soil-property calculations for one OneSoil in a fixed order: grain size,
' classification, SWCC fit, saturated permeability, then unsaturated permeability. Each Calc
' function checks the soil parts it needs, passes the work to a MaterialFittingAndEstimation
' routine and reports success as a Boolean; any exception becomes False. ww enters the chain at a
' chosen MODULE_PROCEDURE stage and runs each later stage only while the previous one returned
' True, so every stage builds on the same soil object. The nested helper maps the soil's active
' SWCC method to the estimation source stored on that method's parameter object, falling back to
' PELTATRA_AND_WILSON_PTF.
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation
Imports SYMENIA.SVSFEModels.Materials.SVHydrology
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.Model


Namespace SVSFEModels.Materials
Partial Public Class MaterialFittingAndEstimation
    Partial Public Class MaterialDataStructureIO
        ''' <summary>
        ''' Get the current SWCC estimation method used in the component
        ''' </summary>
        ''' <param name="oneSoil"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function GetSWCCEstimationMethod(oneSoil As OneSoil) As SWCC_ESTIMATION
            ' Missing soil or missing settings falls back to PELTATRA_AND_WILSON_PTF, so the
            ' caller always gets a usable estimation method.
            If oneSoil Is Nothing OrElse oneSoil.SoilSettings_SVFlux Is Nothing OrElse oneSoil.SoilSettings_General Is Nothing Then
                Return SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
            Else

                ' Each fitted SWCC method keeps its own parameter object on the soil, and the
                ' answer is that object's Source. For example, swccMethod = Gardner with SeepSoilG
                ' set returns SeepSoilG.Source, while SeepSoilG = Nothing returns the fallback.
                Select Case oneSoil.SoilSettings_SVFlux.swccMethod
                    ' Laboratory data has no parameter object consulted here, so it always maps to
                    ' the fallback.
                    Case SVFlux.SWCC.SWCC_METHOD.LaboratoryData
                        Return SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
                    Case SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey
                        If oneSoil.SeepSoilBC Is Nothing Then
                            Return SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
                        Else
                            Return oneSoil.SeepSoilBC.Source
                        End If
                    Case SVFlux.SWCC.SWCC_METHOD.Burdine
                        If oneSoil.SeepSoilB Is Nothing Then
                            Return SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
                        Else
                            Return oneSoil.SeepSoilB.Source
                        End If
                    Case SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal
                        If oneSoil.SeepSoilFB Is Nothing Then
                            Return SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
                        Else
                            Return oneSoil.SeepSoilFB.Source
                        End If
                    Case SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing
                        If oneSoil.SeepSoilFX Is Nothing Then
                            Return SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
                        Else
                            Return oneSoil.SeepSoilFX.Source
                        End If
                    Case SVFlux.SWCC.SWCC_METHOD.Gardner
                        If oneSoil.SeepSoilG Is Nothing Then
                            Return SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
                        Else
                            Return oneSoil.SeepSoilG.Source
                        End If
                    Case SVFlux.SWCC.SWCC_METHOD.GitiranaAndPeltatra
                        If oneSoil.SeepSoilGF Is Nothing Then
                            Return SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
                        Else
                            Return oneSoil.SeepSoilGF.Source
                        End If

                    Case SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                        If oneSoil.SeepSoilVGM Is Nothing Then
                            Return SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
                        Else
                            Return oneSoil.SeepSoilVGM.Source
                        End If

                    Case SVFlux.SWCC.SWCC_METHOD.vanGenuchten
                        If oneSoil.SeepSoilVG Is Nothing Then
                            Return SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
                        Else
                            Return oneSoil.SeepSoilVG.Source
                        End If
                    ' These three methods return the fallback unconditionally, with no parameter
                    ' object read.
                    Case SVFlux.SWCC.SWCC_METHOD.ConstantExpression,
                        SVFlux.SWCC.SWCC_METHOD.InterpolatedLaboratoryData,
                         SVFlux.SWCC.SWCC_METHOD.Peltatra2PointMethod
                        Return SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
                End Select

                ' Reached only when swccMethod matches none of the Case labels, so any other value
                ' also gets the fallback.
                Return SWCC_ESTIMATION.PELTATRA_AND_WILSON_PTF
            End If
        End Function


    End Class
End Class

Public Class SequenceCalculation
    ''' <summary>
    ''' The stages are listed in pipeline order, and ww runs every stage after the chosen entry
    ''' value. VOLUMEMASS is a separate entry that skips grain size and classification and continues
    ''' at SWCC.
    ''' </summary>
    Public Enum MODULE_PROCEDURE
        GRAINSIZE = 1
        CLASSIFICATION = 2
        VOLUMEMASS = 3
        SWCC = 4
        PERMEABILITY = 5
    End Enum

    ''' <summary>
    ''' Control calculation of the grainsize parameters
    ''' 
    ''' </summary>
    ''' <param name="aSoil"></param>
    ''' <returns>true if calculation succeeds, and at the same time, the input values are validated</returns>
    ''' <remarks>
    ''' Calculate the grainsize parameters, that is D10, D60, USCS coefficients and USDA percentages; 
    ''' Validate that the calculated values and input values are available 
    ''' </remarks>

    Public Shared Function CalcGrainsize(aSoil As OneSoil, unitType As GeneralDEF.UNIT_TYPE) As Boolean
        ' CalResults computes the grain-size results for the given unit type on
        ' aSoil.GrainsizeDistribution. Success needs both the diameter check and the statistics
        ' check to pass afterwards. A missing soil or distribution, or any exception from the
        ' calculation or the checks, yields False instead of propagating.
        Try
            If aSoil Is Nothing Then
                Return False
            End If
            If aSoil.GrainsizeDistribution Is Nothing Then
                Return False
            End If

            'calculate the grainsize results
            Call MaterialFittingAndEstimation.GrainsizeDistributionMethods.CalResults(aSoil.GrainsizeDistribution, unitType)

            'Validate the input data and the calculated values
            If aSoil.GrainsizeDistribution.IsDiameterValidated() AndAlso aSoil.GrainsizeDistribution.IsStatValidated() Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Classification runs only when TextureStandard equals "USDA" or "USCS" and that standard's
    ''' percentages validate. Because And does not short-circuit, the percentage check in each
    ''' tested condition is called even when the standard does not match. The result is read from
    ''' the Classified flags afterwards, so if neither classifier runs, the outcome reflects
    ''' whatever flags the Classification object already holds.
    ''' </summary>
    Public Shared Function CalcClassification(aSoil As OneSoil) As Boolean
        Try
            'validation
            If aSoil Is Nothing Then
                Return False
            End If
            If aSoil.Classification Is Nothing Then
                Return False
            End If
            If aSoil.GrainsizeDistribution Is Nothing Then
                Return False
            End If

            'Calculation
            If aSoil.TextureStandard = "USDA" And aSoil.GrainsizeDistribution.IsUSDAPercentageValidated() Then
                Call MaterialFittingAndEstimation.ClassificationMethods.USDA_Classify(aSoil)
            ElseIf aSoil.TextureStandard = "USCS" And aSoil.GrainsizeDistribution.IsUSCSPercentageValidated() Then
                Call MaterialFittingAndEstimation.ClassificationMethods.USCS_Classify(aSoil)
            End If

            'get results from calculation
            If aSoil.Classification.USCS_Classified = True OrElse aSoil.Classification.USDA_Classified = True Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The soil must have a grain-size distribution and both settings objects before the fit is
    ''' attempted, and the fit's own Boolean is returned as is. An exception from the fit is caught
    ''' by the empty handler, and control falls through to the final Return False.
    ''' </summary>
    Public Shared Function CalcSWCC(asoil As OneSoil, theModel As LanroRenModel) As Boolean
        Try
            If theModel Is Nothing Then Return False
            If asoil Is Nothing Then Return False
            If asoil.GrainsizeDistribution Is Nothing Then Return False
            If asoil.SoilSettings_General Is Nothing OrElse asoil.SoilSettings_SVFlux Is Nothing Then
                Return False
            End If

            Return MaterialFittingAndEstimation.SWCCMethods.Calc_SWCC_Fit(asoil, theModel)

        Catch ex As Exception

        End Try

        Return False

    End Function
    ''' <summary>
    ''' Unlike the SWCC step, this needs no model, but the soil's SeepSaturatedK object must exist
    ''' before SaturatedKsatEstimation is called.
    ''' </summary>
    Public Shared Function CalcSatPerm(asoil As OneSoil) As Boolean
        Try
            If asoil Is Nothing Then Return False
            If asoil.GrainsizeDistribution Is Nothing Then Return False
            If asoil.SoilSettings_General Is Nothing OrElse asoil.SoilSettings_SVFlux Is Nothing Then
                Return False
            End If
            If asoil.SeepSaturatedK Is Nothing Then Return False

            Return MaterialFittingAndEstimation.SaturatedPermeability.SaturatedKsatEstimation(asoil)

        Catch ex As Exception

        End Try

        Return False


    End Function

    ''' <summary>
    ''' Only the model, the soil and its two settings objects are checked here; this step does not
    ''' require the grain-size distribution.
    ''' </summary>
    Public Shared Function CalcUnSatPerm(asoil As OneSoil, theModel As LanroRenModel) As Boolean
        Try
            If theModel Is Nothing Then Return False
            If asoil Is Nothing Then Return False
            If asoil.SoilSettings_General Is Nothing OrElse asoil.SoilSettings_SVFlux Is Nothing Then
                Return False
            End If

            Return MaterialFittingAndEstimation.UnsaturatedPermeability.Control_Unsaturated_Permeability(asoil, theModel)
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' No value is returned. The nested Ifs only stop the chain at the first stage that reports
    ''' False, and the innermost If has no body because nothing follows the last stage. For example,
    ''' with StartPoint = SWCC, if CalcSatPerm returns False then CalcUnSatPerm never runs, while
    ''' whatever CalcSWCC already wrote to asoil stays.
    ''' </summary>
    Public Shared Sub ww(asoil As OneSoil,
                         theModel As LanroRenModel,
                         StartPoint As MODULE_PROCEDURE)

        ' Exceptions raised here, such as from VolumeMassCalculator, are swallowed. The caller
        ' gets no failure signal, and the soil keeps whatever the stages that already ran changed.
        Try

            If theModel Is Nothing Then Return
            If asoil Is Nothing Then Return

            'Start to calculate from the given start point 
            Select Case StartPoint
                Case MODULE_PROCEDURE.GRAINSIZE
                    ' Grain size is calculated in the soil's own SoilUnit.
                    If CalcGrainsize(asoil, asoil.SoilUnit) = True Then
                        If CalcClassification(asoil) = True Then
                            If CalcSWCC(asoil, theModel) = True Then
                                If CalcSatPerm(asoil) = True Then
                                    If CalcUnSatPerm(asoil, theModel) = True Then
                                    End If
                                End If
                            End If
                        End If
                    End If

                Case MODULE_PROCEDURE.CLASSIFICATION
                    If CalcClassification(asoil) = True Then
                        If CalcSWCC(asoil, theModel) = True Then
                            If CalcSatPerm(asoil) = True Then
                                If CalcUnSatPerm(asoil, theModel) = True Then
                                End If
                            End If
                        End If
                    End If
                Case MODULE_PROCEDURE.VOLUMEMASS
                    ' The volume-mass entry recomputes that data, then continues at SWCC only if
                    ' its validation passes; grain size and classification are not rerun.
                    Call VolumeMassCalculator.CalculateVolumeMass(asoil)
                    If VolumeMassCalculator.VolumeMessCalcValidated(asoil) = True Then
                        If CalcSWCC(asoil, theModel) = True Then
                            If CalcSatPerm(asoil) = True Then
                                If CalcUnSatPerm(asoil, theModel) = True Then
                                End If
                            End If
                        End If
                    End If

                Case MODULE_PROCEDURE.SWCC
                    If CalcSWCC(asoil, theModel) = True Then
                        If CalcSatPerm(asoil) = True Then
                            If CalcUnSatPerm(asoil, theModel) = True Then
                            End If
                        End If
                    End If

                ' This entry reruns only the two permeability steps. Saturated permeability comes
                ' first, and a failure there skips the unsaturated step.
                Case MODULE_PROCEDURE.PERMEABILITY
                    If CalcSatPerm(asoil) = True Then
                        If CalcUnSatPerm(asoil, theModel) = True Then
                        End If
                    End If

            End Select

        Catch ex As Exception

        End Try

    End Sub

End Class
End Namespace
