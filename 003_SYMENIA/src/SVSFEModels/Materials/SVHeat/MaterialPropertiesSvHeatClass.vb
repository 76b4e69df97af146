' Defines two serializable material-property models for a heat simulation: a Johansen-style
' thermal conductivity that blends frozen and unfrozen values across the freezing point, and a
' one-parameter curve for unfrozen water content below freezing. The conductivity class has two
' modes. It either derives dry, saturated and frozen conductivities from porosity and a solid
' conductivity or quartz content, or it takes them from lab data. It works internally in metric
' units with time in seconds and converts results back to the model's units. Both classes check
' required inputs in Validate, which throws, and rescale stored parameters in ConvertUnit when the
' unit system changes.
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SVSFEModels.Materials.SVHeat

    ''' <summary>
    ''' Holds the parameters for the conductivity calculation. The IsLabDataForDryAndSatConductivity
    ''' flag chooses which group of nullable inputs CalculateThermalConductivity and Validate read.
    ''' </summary>
    <Serializable>
    Public Class JohansonLRGThermalConductivity

        ''' <summary>
        ''' Intercept of the dry-conductivity line, dryK = 0.51 - 0.56 * porosity, built in
        ''' CalculateThermalConductivity.
        ''' </summary>
        Private Const paramB As Double = 0.51
        ''' <summary>
        ''' Alfa and Beta choose between these coarse and fine pairs, and the curve shape depends
        ''' only on alfa - beta: -0.437 for coarse and -0.92 for fine.
        ''' </summary>
        Private Const coarse_beta As Double = 1.165
        Private Const fine_beta As Double = 1.29
        Private Const coarse_alfa As Double = 0.728
        Private Const fine_alfa As Double = 0.37


        Private _quartzContent As Nullable(Of Double)
        ''' <summary>
        ''' Coarse is the default, so Alfa and Beta return the coarse constants until IsCoarse is
        ''' set to False.
        ''' </summary>
        Private _isCoarseSoil As Boolean = True
        Private _porosity As Nullable(Of Double)
        ''' <summary>
        ''' When True, the solid conductivity is used ahead of the quartz content.
        ''' </summary>
        Private _bySolidCond As Boolean = False
        Private _solidLamba As Nullable(Of Double)

        Private _isLabDataForDryAndSatConductivity As Boolean = False
        Private _dryLabConductivity As Nullable(Of Double)
        Private _unfrozenSatLabConductivity As Nullable(Of Double)
        Private _frozenSatLabConductivity As Nullable(Of Double)

        ''' <summary>
        ''' Width of the sigmoid that blends frozen and unfrozen conductivity, in the model's
        ''' temperature units.
        ''' </summary>
        Private _TransitionWidth As Double = DefaultConstantTransitionWidth
        Public Const DefaultConstantTransitionWidth As Double = 0.01
        ''' <summary>
        ''' A width of zero or less is replaced by the default, so the width stays positive through
        ''' this setter.
        ''' </summary>
        Public Property TransitionWidth As Double
            Set(value As Double)
                _TransitionWidth = value
                If (Not IsTransitionWidthValid()) Then
                    _TransitionWidth = DefaultConstantTransitionWidth
                End If
            End Set
            Get
                Return _TransitionWidth
            End Get
        End Property

        ''' <summary>
        ''' Reads through the property, so it checks the value that was just stored in the field.
        ''' </summary>
        Public Function IsTransitionWidthValid() As Boolean
            Return (TransitionWidth > 0)
        End Function

        ''' <summary>
        ''' Rescales every stored conductivity that has a value. Values go through the properties,
        ''' so a converted SolidConductivity of zero or less is ignored and the old value stays.
        ''' </summary>
        Public Sub ConvertUnit(
                               ByVal oldUnit As SYMENIA.SVSFEModels.GeneralDEF.UNIT_TYPE,
                               ByVal oldTimeUnit As String,
                               ByVal newUnit As SYMENIA.SVSFEModels.GeneralDEF.UNIT_TYPE,
                               ByVal newTimeUnit As String
                              )
            ' Nothing is converted when both the unit system and the time unit are unchanged.
            If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
                If SolidConductivity.HasValue Then
                    SolidConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT,
                                                                   "conductivity",
                                                                   oldUnit,
                                                                   newUnit,
                                                                   oldTimeUnit,
                                                                   newTimeUnit,
                                                                   SolidConductivity.Value)
                End If
                If DryLabConductivity.HasValue Then
                    DryLabConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT,
                                                                    "conductivity",
                                                                    oldUnit,
                                                                    newUnit,
                                                                    oldTimeUnit,
                                                                    newTimeUnit,
                                                                    DryLabConductivity.Value)
                End If
                If UnfrozenSatLabConductivity.HasValue Then
                    UnfrozenSatLabConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT,
                                                                            "conductivity",
                                                                            oldUnit,
                                                                            newUnit,
                                                                            oldTimeUnit,
                                                                            newTimeUnit,
                                                                            UnfrozenSatLabConductivity.Value)
                End If
                If FrozenSatLabConductivity.HasValue Then
                    FrozenSatLabConductivity = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT,
                                                                          "conductivity",
                                                                          oldUnit,
                                                                          newUnit,
                                                                          oldTimeUnit,
                                                                          newTimeUnit,
                                                                          FrozenSatLabConductivity.Value)
                End If
            End If
        End Sub

#Region "Validate"
        ''' <summary>
        ''' Throws on the first missing input instead of returning False, so a return always gives
        ''' True.
        ''' </summary>
        Public Function Validate(ByVal materialName As String) As Boolean
            Dim ret As Boolean = True
            ' Physics mode needs only one source: the solid conductivity when IsBySolidConduct is
            ' set, otherwise the quartz content.
            If Not IsLabDataForDryAndSatConductivity Then ''check parameters for physics-based calculation
                If IsBySolidConduct Then
                    If Not SolidConductivity.HasValue Then
                        Throw New Exception(GlobalSettings.Language.Translate("MissingThermalConductivityOfSolidPhaseForMaterial{param1}", materialName))
                    End If
                ElseIf Not SoilQuartzContent.HasValue Then
                    Throw New Exception(GlobalSettings.Language.Translate("MissingQuartzContentForMaterial{param1}", materialName))
                End If
            Else ''check data for dry and sat thermal conductivity
                ' Lab mode needs all three measured conductivities, checked in the order dry,
                ' unfrozen, frozen.
                If Not DryLabConductivity.HasValue Then
                    Throw New Exception(GlobalSettings.Language.Translate("MissingDryThermalConductivityDataForJohansenApproachForMaterial{param1}", materialName))
                End If
                If Not UnfrozenSatLabConductivity.HasValue Then
                    Throw New Exception(GlobalSettings.Language.Translate("MissingUnfrozenSaturatedThermalConductivityDataForJohansenApproachForMaterial{param1}", materialName))
                End If
                If Not FrozenSatLabConductivity.HasValue Then
                    Throw New Exception(GlobalSettings.Language.Translate("MissingFrozenSaturatedThermalConductivityDataForJohansenApproachForMaterial{param1}", materialName))
                End If

            End If
            Return ret
        End Function
#End Region

        Public Sub New()
            ''do nothing
        End Sub

        ''' <summary>
        ''' Switches between lab-data mode and physics-based mode. Validate and
        ''' CalculateThermalConductivity branch on it.
        ''' </summary>
        Public Property IsLabDataForDryAndSatConductivity As Boolean
            Get
                Return _isLabDataForDryAndSatConductivity
            End Get
            Set(ByVal value As Boolean)
                _isLabDataForDryAndSatConductivity = value
            End Set
        End Property

        Private Const paramA As Double = 0.56

        ''' <summary>
        ''' Lab conductivities are stored in model units and converted to SI during calculation.
        ''' </summary>
        Public Property DryLabConductivity As Double?
            Get
                Return _dryLabConductivity
            End Get
            Set(ByVal value As Double?)
                _dryLabConductivity = value
            End Set
        End Property
        Public Property UnfrozenSatLabConductivity As Double?
            Get
                Return _unfrozenSatLabConductivity
            End Get
            Set(ByVal value As Double?)
                _unfrozenSatLabConductivity = value
            End Set
        End Property
        Public Property FrozenSatLabConductivity As Double?
            Get
                Return _frozenSatLabConductivity
            End Get
            Set(ByVal value As Double?)
                _frozenSatLabConductivity = value
            End Set
        End Property

        Public Property IsCoarse As Boolean
            Set(value As Boolean)
                _isCoarseSoil = value
            End Set
            Get
                Return _isCoarseSoil
            End Get
        End Property

        Public Property IsBySolidConduct As Boolean
            Get
                Return _bySolidCond
            End Get
            Set(value As Boolean)
                _bySolidCond = value
            End Set
        End Property

        ''' <summary>
        ''' Expected as a fraction in [0,1]. A value of zero or less is silently ignored and the
        ''' stored value is kept, but null clears it.
        ''' </summary>
        Public Property SoilQuartzContent As Nullable(Of Double)
            Get
                Return _quartzContent
            End Get
            Set(value As Nullable(Of Double))
                If ((Not value.HasValue) OrElse value.Value > 0) Then
                    _quartzContent = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Like the other nullable inputs, a setter value of zero or less is dropped without an
        ''' error.
        ''' </summary>
        Public Property Porosity As Nullable(Of Double)
            Get
                Return _porosity
            End Get
            Set(value As Nullable(Of Double))
                If ((Not value.HasValue) OrElse value.Value > 0) Then
                    _porosity = value
                End If
            End Set
        End Property


        ''' <summary>
        ''' Stored in model conductivity units. Values of zero or less are ignored, so a zero cannot
        ''' be stored here.
        ''' </summary>
        Public Property SolidConductivity As Nullable(Of Double)
            Get
                Return _solidLamba
            End Get
            Set(value As Nullable(Of Double))
                If ((Not value.HasValue) OrElse value.Value > 0) Then
                    _solidLamba = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns 0.728 for coarse soil and 0.37 for fine soil.
        ''' </summary>
        Public Function Alfa() As Double
            Dim alfa_par As Double
            If IsCoarse Then
                alfa_par = coarse_alfa
            Else
                alfa_par = fine_alfa
            End If
            Return alfa_par
        End Function

        Public Function Beta() As Double
            Dim beta_par As Double
            If IsCoarse Then
                beta_par = coarse_beta
            Else
                beta_par = fine_beta
            End If
            Return beta_par
        End Function

        ''' <summary>
        ''' Shared accessors for the two dry-line constants, with no instance state involved.
        ''' </summary>
        Public Shared Function parA() As Double
            Return paramA
        End Function

        Public Shared Function parB() As Double
            Return paramB
        End Function

        ''' <summary>
        ''' Calculates Thermal Conductivity based on the Johanson model calibrated by the LRG data (Landris and Farouki)
        ''' </summary> 
        Public Function CalculateThermalConductivity(ByVal svDataSource As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource, ByVal curMaterial As SYMENIA.SVSFEModels.Materials.SVHeat.SOIL_SVHEAT, ByVal temperature As Double, ByVal waterContent As Double, ByVal porosity As Double) As Nullable(Of Double)()
            ' Builds dry, saturated and frozen conductivity in SI, interpolates the unfrozen value
            ' with the saturation curve and the frozen value linearly in saturation, converts both
            ' to model units, and blends them by temperature. It returns Nothing when the chosen
            ' mode lacks its inputs. Otherwise it returns a two-element array with equal values.
            Dim K As Double
            If ((Not IsLabDataForDryAndSatConductivity _
                        AndAlso (Not SoilQuartzContent.HasValue) AndAlso
                        (Not SolidConductivity.HasValue)) OrElse
                (IsLabDataForDryAndSatConductivity _
                        AndAlso (Not DryLabConductivity.HasValue OrElse
                        Not UnfrozenSatLabConductivity.HasValue OrElse
                        Not FrozenSatLabConductivity.HasValue))
            ) Then
                Return Nothing
            End If

            ' Factor for one model conductivity unit converted to metric with time in seconds.
            ' Stored inputs are multiplied by it before the SI formulas.
            Dim eqSVHeatCondUnits2SIUnit As Double = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "Conductivity",
                     svDataSource.GlobalModelSettings.UnitType,
                     GeneralDEF.UNIT_TYPE.METRIC,
                     svDataSource.GlobalModelSettings.UnitS.time, "s", 1)
            ' Inverse factor, applied to the final frozen and unfrozen values so callers get model
            ' units.
            Dim eqSIConductivity2SVHeatCondUnits As Double = UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity",
                     GeneralDEF.UNIT_TYPE.METRIC,
                     svDataSource.GlobalModelSettings.UnitType, "s", svDataSource.GlobalModelSettings.UnitS.time, 1)

            Dim saturatedK As Double
            Dim frozenK As Double
            Dim dryK As Double
            If Not IsLabDataForDryAndSatConductivity Then
                ' If the solid flag is set but no solid value exists, the quartz branch is tried
                ' instead.
                If IsBySolidConduct AndAlso SolidConductivity.HasValue Then
                    K = SolidConductivity.Value * eqSVHeatCondUnits2SIUnit
                ElseIf SoilQuartzContent.HasValue Then
                    Dim qz As Double = SoilQuartzContent.Value ''quartz content, [0,1]
                    ' Worked values: qz = 0.5 gives 7.7^0.5 * 2^0.5 ≈ 2.775 * 1.414 ≈ 3.92, while
                    ' qz = 0.1 uses base 3 and gives ≈ 1.226 * 2.688 ≈ 3.30.
                    If qz > 0.2 Then
                        K = 7.7 ^ qz * 2 ^ (1 - qz)
                    Else
                        K = 7.7 ^ qz * 3 ^ (1 - qz)
                    End If
                End If

                ' Unfrozen water content at this temperature, taken from the material, sets the
                ' ice and unfrozen-water split in frozenK.
                Dim soilVWC As Double = curMaterial.CalculateUVWC(svDataSource, temperature, waterContent, porosity, Nothing)
                ' The ice formula below is written in degrees Celsius, so imperial temperatures
                ' are converted first.
                Dim temperatureInC As Double = temperature
                If (svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL) Then
                    temperatureInC = UNITS.ConvertUnits("temperature", True, temperature)
                End If

                ' Water conductivity from the model settings, converted to SI.
                Dim waterKf0 As Double = CType(svDataSource.GlobalModelSettings.HeatModelSettings.WaterThermalConductivity, Double) * eqSVHeatCondUnits2SIUnit  ''W/(m*K)
                ' Example: at -10 °C, 2.1932 + 0.097 + 0.003 = 2.2932.
                Dim iceKf As Double = 2.1932 - 0.0097 * temperatureInC + 0.00003 * temperatureInC * temperatureInC
                Dim ud As Double = porosity ''Porosity
                ' Geometric mean weighted by porosity. With porosity 0.4, water contributes with
                ' exponent 0.4 and the solid with exponent 0.6.
                saturatedK = (waterKf0 ^ ud) * (K ^ (1 - ud))
                ' The pore space not held by unfrozen water takes the ice term, while the unfrozen
                ' water takes the constant 0.605.
                frozenK = (iceKf ^ (ud - soilVWC)) * (K ^ (1 - ud)) * (0.605 ^ soilVWC)

                Dim paramB As Double
                ' Example: porosity 0.4 gives 0.51 - 0.224 = 0.286, which is used directly as
                ' dryK.
                paramB = -0.56 * porosity + JohansonLRGThermalConductivity.paramB

                dryK = paramB
            Else
                ' In lab mode the measured values only need unit conversion to SI.
                dryK = DryLabConductivity.Value * eqSVHeatCondUnits2SIUnit
                saturatedK = UnfrozenSatLabConductivity.Value * eqSVHeatCondUnits2SIUnit
                frozenK = FrozenSatLabConductivity.Value * eqSVHeatCondUnits2SIUnit
            End If

            ' Degree of saturation. A porosity of zero gives a non-finite ratio, because Double
            ' division does not throw.
            Dim sr As Double = waterContent / porosity
            ' The exponent alfa - beta is negative. Saturation 1 gives lamda 1, so the result is
            ' saturatedK, and saturation near 0 sends lamda to 0, so the result is dryK. For
            ' coarse soil at sr = 0.5: 0.5^-0.437 ≈ 1.354, and exp(0.728 * -0.354) ≈ 0.773.
            Dim lamdaParam As Double = Math.Exp(Alfa() * (1 - (sr ^ (Alfa() - Beta()))))
            Dim uwEffSat As Double = sr  ''effective water content
            ' Unfrozen conductivity moves from dryK to saturatedK by lamda, then is converted to
            ' model units.
            Dim unsatK As Double = ((saturatedK - dryK) * lamdaParam + dryK) * eqSIConductivity2SVHeatCondUnits
            ' Frozen conductivity is linear in saturation between dryK and frozenK.
            Dim frozenK_ As Double = ((frozenK - dryK) * uwEffSat + dryK) * eqSIConductivity2SVHeatCondUnits
            ' The temperature drives the blend between the two converted values.
            Return SimulatedSWAGEFunction(curMaterial, temperature, frozenK_, unsatK)
        End Function

        ''' <summary>
        ''' Logistic blend between the frozen and unfrozen values. The weight Inow goes from 0 well
        ''' below the transition to 1 well above it.
        ''' </summary>
        Private Function SimulatedSWAGEFunction(ByVal currentMaterial As SOIL_SVHEAT,
                                                ByVal inputValue As Double, ByVal frozenValue As Double,
                                                ByVal unfrozenValue As Double) As Nullable(Of Double)()

            Dim frozenVal As Nullable(Of Double) = frozenValue
            Dim unfrozenVal As Nullable(Of Double) = unfrozenValue
            ' With no freezing point on the material, the transition is centred at temperature 0.
            Dim startValue As Double = 0
            If (currentMaterial.SoilFreezingPoint.HasValue) Then
                ' The centre sits five widths below the freezing point. With width 0.01 and
                ' freezing point 0, the centre is -0.05, so at 0 the weight is already ≈ 0.9995
                ' unfrozen.
                startValue = currentMaterial.SoilFreezingPoint.Value - 5 * TransitionWidth
            End If
            ' The zero check keeps the exponent below from dividing by zero.
            Dim newTransitionWidth As Double = TransitionWidth
            If newTransitionWidth = 0 Then
                newTransitionWidth = DefaultConstantTransitionWidth
            End If
            ' The steepness uses 0.65 of the width, so the default 0.01 becomes 0.0065.
            newTransitionWidth = 0.65 * newTransitionWidth ''a dimensional experience factor
            ' At T = startValue, Inow = 0.5. At -0.1 with the default width, (−0.05)/0.0065 ≈
            ' -7.69, which gives Inow ≈ 0.00046, almost fully frozen.
            Dim Inow As Double = 1.0 / (1.0 + Math.Exp(-(inputValue - startValue) / newTransitionWidth))
            ' Both array slots hold the same blended value.
            Return {(1 - Inow) * frozenVal + Inow * unfrozenVal, (1 - Inow) * frozenVal + Inow * unfrozenVal}

        End Function

    End Class

    ''' <summary>
    ''' One-parameter unfrozen-water curve below the freezing point, uSat = 1 / (1 + (ParamA *
    ''' T)^2), with its temperature derivative used for previews.
    ''' </summary>
    <Serializable>
    Public Class JordarnFitSnowSFCC

        Private Const METRIC_PARAM_A As Double = 100.0
        ''' <summary>
        ''' Fitted curve parameter. It must have a value before any preview method runs, and
        ''' Validate enforces this.
        ''' </summary>
        Private _paramA As Double?

        Private _TransitionWidth As Double = DefaultJordanSFCCTransitionWidth
        Public Const DefaultJordanSFCCTransitionWidth As Double = 0.01
        ''' <summary>
        ''' Same validation as in the conductivity class: a width of zero or less falls back to the
        ''' default 0.01.
        ''' </summary>
        Public Property TransitionWidth As Double
            Set(value As Double)
                _TransitionWidth = value
                If (Not IsTransitionWidthValid()) Then
                    _TransitionWidth = DefaultJordanSFCCTransitionWidth
                End If
            End Set
            Get
                Return _TransitionWidth
            End Get
        End Property

        Public Function IsTransitionWidthValid() As Boolean
            Return (TransitionWidth > 0)
        End Function

        Public Sub New()
            ''do nothing
        End Sub

        Public Property ParamA As Double?
            Get
                Return _paramA
            End Get
            Set(ByVal value As Double?)
                _paramA = value
            End Set
        End Property


#Region "Validate"
        ''' <summary>
        ''' Records an error report and then throws when ParamA is missing, so False is never
        ''' returned.
        ''' </summary>
        Public Function Validate(ByVal materialName As String) As Boolean
            If (Not ParamA.HasValue) Then
                ErrorReportFactory.addError(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "missing_Tice_Fitting_ParamA", "SVHEAT material",
                                            GlobalSettings.Language.Translate("MissingTiceFittingParamAForMaterial{param1}", materialName),
                                            GlobalSettings.Language.Translate("EditSFCCInSVHeatMaterialProperties"))
                Throw New Exception(GlobalSettings.Language.Translate("MissingTiceFittingParamAForMaterial{param1}", materialName))
            End If
            Return True
        End Function
#End Region
        ''' <summary>
        ''' Needs the material's SoilFreezingPoint and ParamA to have values. Otherwise reading
        ''' .Value throws.
        ''' </summary>
        Private Function PreviewUSat(ByVal thermalMaterial As SOIL_SVHEAT, ByVal temperature As Double, ByVal satVWC As Double) As Double
            Dim uSat As Double

            ' At or above the freezing point the curve is not used and the saturated content is
            ' returned.
            If temperature > thermalMaterial.SoilFreezingPoint.Value Then
                uSat = satVWC
            Else
                ' The curve uses the raw temperature, not its offset from the freezing point. For
                ' example, ParamA = 100 and T = -0.01 gives 1 / (1 + 1) = 0.5.
                uSat = 1.0 / (1 + (ParamA.Value * temperature) ^ 2)
            End If

            Return uSat

        End Function

        ''' <summary>
        ''' The curve value is capped by the actual water content, so frozen water never exceeds the
        ''' water present.
        ''' </summary>
        Public Function PreviewUVWC(ByVal thermalMaterial As SOIL_SVHEAT, ByVal temperature As Double, ByVal vwc As Double, ByVal satVWC As Double) As Double
            Return Math.Min(PreviewUSat(thermalMaterial, temperature, satVWC), vwc)
        End Function

        ''' <summary>
        ''' Slope of the curve with respect to temperature, returned only inside the phase-change
        ''' range and while the curve is below the actual water content.
        ''' </summary>
        Public Function PreviewM2I(ByVal thermalMaterial As SOIL_SVHEAT, ByVal temperature As Double,
                                   ByVal vwc As Double, ByVal satVWC As Double) As Double

            ' Outside the band from PhaseEndTemperature to the freezing point, the slope is zero.
            ' Both material values must be set.
            If temperature > thermalMaterial.SoilFreezingPoint.Value OrElse temperature < thermalMaterial.PhaseEndTemperature.Value Then
                Return 0.0
            End If

            Dim uSat, mi As Double

            uSat = PreviewUSat(thermalMaterial, temperature, satVWC)

            ' The derivative of 1 / (1 + a²T²) is -2a²T / (1 + a²T²)², which equals -2a²T·uSat².
            ' With a = 100 and T = -0.01, this gives -2 * 10000 * -0.01 * 0.25 = 50.
            mi = -2 * ParamA.Value ^ 2 * temperature * uSat ^ 2

            ' When the capped water content equals vwc, the value no longer changes with
            ' temperature, so the slope is 0.
            If uSat <= vwc Then
                Return mi
            Else
                Return 0.0
            End If

        End Function

        ''' <summary>
        ''' Rescales ParamA only when moving between imperial and non-imperial units. Time units are
        ''' ignored.
        ''' </summary>
        Public Sub ConvertUnit(
                               ByVal oldUnit As SYMENIA.SVSFEModels.GeneralDEF.UNIT_TYPE,
                               ByVal oldTimeUnit As String,
                               ByVal newUnit As SYMENIA.SVSFEModels.GeneralDEF.UNIT_TYPE,
                               ByVal newTimeUnit As String
                               )
            Dim isImp As Boolean = oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL

            ' Metric-to-metric or imperial-to-imperial changes leave ParamA as it is.
            If isImp <> (newUnit = GeneralDEF.UNIT_TYPE.IMPERIAL) Then
                If ParamA.HasValue Then
                    ' The value is narrowed to Single before conversion, and the flag passed tells
                    ' the converter whether the old system is imperial.
                    ParamA = UNITS.ConvertUnits("m2i", isImp,
                                            CSng(ParamA.Value))
                End If
            End If

        End Sub
    End Class

End Namespace
