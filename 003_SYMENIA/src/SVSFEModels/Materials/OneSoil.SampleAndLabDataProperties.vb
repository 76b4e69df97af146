Option Strict Off
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports NLog
Imports SVG
Imports SYMENIA.Report
Imports SYMENIA.SVSCAD
Imports SYMENIA.SVSFEModels.Materials.FrzThaw
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SVSFEModels.Materials.SVFlux.Permeability
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation
Imports SYMENIA.SVSFEModels.Materials.SVGasTransport
Imports SYMENIA.SVSFEModels.Materials.SVHeat
Imports SYMENIA.SVSFEModels.Materials.SVSolid

Namespace SVSFEModels.Materials

    Partial Public Class OneSoil
        Implements ICloneable, AcceptsVisitors


#Region "methods"

#Region "Check variables"

        ''' <summary>
        ''' Checks that the parameter set required by the given compression or thaw-strain model can
        ''' be read. Returns True when it can. When blnMsg is True, an error box is shown for the
        ''' model that failed before returning False.
        ''' </summary>
        Public Function Check_VoidRatio_SaturatedMethodsParameters(ByVal theSoilModelType As SVSolid.MODEL_THEORY, Optional ByVal blnMsg As Boolean = False) As Boolean
            ' Non-compression models return False with no message, even when blnMsg is True, so a
            ' False result does not always mean parameters are missing.
            If (Not ModelTheory.IsCompressionMaterial(theSoilModelType)) Then Return False

            ' The locals declared below only receive the values that each Get_Parameters call
            ' writes back. This function reads nothing from them afterwards: only the Boolean
            ' returned by each call decides the result, and the values are dropped when the
            ' function returns.
            Dim extended_a As Double
            Dim extended_b As Double
            Dim extended_d As Double
            Dim extended_eps_c As Double

            ' The log triple is shared by the LOG_FUNCTION and LOG_THAWSTRAIN_FUNCTION cases, and
            ' the power triple below is shared in the same way. Only one Case runs per call, so
            ' the values from one model never mix with those of another.
            Dim log_a As Double
            Dim log_b As Double
            Dim log_d As Double

            Dim power_a As Double
            Dim power_b As Double
            Dim power_d As Double

            ' Both Weibull cases fill WB_A and WB_b. WB_alpha, WB_sigmaT and
            ' WB_residual_compressive_stress_ratio_c are filled only by the thaw-strain Weibull
            ' case.
            Dim WB_alpha As Double
            Dim WB_A As Double
            Dim WB_b As Double
            Dim WB_sigmaT As Double
            Dim WB_residual_compressive_stress_ratio_c As Double

            ' These three get an explicit 0, and the Double locals above also start at 0 by
            ' default in VB. Every output therefore holds 0 before its Get_Parameters call runs.
            ' They are passed only in the WEIBULLFUNCTION case, together with WB_A and WB_b.
            Dim aSoil_theta_s As Double = 0
            Dim aSoil_a_g As Double = 0
            Dim aSoil_n_g As Double = 0

            ' Each Case calls exactly one Get_Parameters. For example, with POWER_FUNCTION
            ' selected and SoilSettings_SD_Power_Function able to supply all three values, the
            ' call returns True, the Case ends with no Return, and control falls through to the
            ' final Return True.
            Select Case theSoilModelType

                Case SVSolid.MODEL_THEORY.EXTENDEDPOWERFUNCTION
                    ' Each Case only asks the settings object of that one model for its
                    ' parameters; a failed read gives False, with the message box shown only when
                    ' blnMsg is True.
                    If SoilSettings_SD_EPF.Get_Parameters(extended_a, extended_b, extended_d, extended_eps_c) = False Then
                        If blnMsg = True Then
                            MessageBox.Show(GlobalSettings.Language.Translate("TR_MissingParameters"), GlobalSettings.Language.Translate("TR_CheckVoidRatioParameters"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        ' Returning inside the Case ends the check at the failing model. A caller
                        ' passing blnMsg = True therefore sees at most one error box per call.
                        Return False
                    End If
                ' The logarithmic compression parameters come from
                ' SoilSettings_SD_Logarithmic_Function and are written into the same log_a, log_b
                ' and log_d locals used by the thaw-strain log case.
                Case SVSolid.MODEL_THEORY.LOG_FUNCTION
                    If SoilSettings_SD_Logarithmic_Function.Get_Parameters(log_a, log_b, log_d) = False Then
                        If blnMsg = True Then
                            MessageBox.Show(GlobalSettings.Language.Translate("TR_MissingParameters"), GlobalSettings.Language.Translate("TR_CheckVoidRatioParameters"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Return False
                    End If
                Case SVSolid.MODEL_THEORY.POWER_FUNCTION
                    If SoilSettings_SD_Power_Function.Get_Parameters(power_a, power_b, power_d) = False Then
                        If blnMsg = True Then
                            MessageBox.Show(GlobalSettings.Language.Translate("TR_MissingParameters"), GlobalSettings.Language.Translate("TR_CheckVoidRatioParameters"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Return False
                    End If
                ' The compression Weibull read passes the three aSoil_ values plus WB_A and WB_b,
                ' followed by True. The thaw-strain Weibull case further down also ends its call
                ' with True.
                Case SVSolid.MODEL_THEORY.WEIBULLFUNCTION
                    If SoilSettings_SD_WB.Get_Parameters(aSoil_theta_s, aSoil_a_g, aSoil_n_g, WB_A, WB_b, True) = False Then
                        If blnMsg = True Then
                            MessageBox.Show(GlobalSettings.Language.Translate("TR_MissingParameters"), GlobalSettings.Language.Translate("TR_CheckVoidRatioParameters"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Return False
                    End If
                Case SVSolid.MODEL_THEORY.POWER_THAWSTRAIN_FUNCTION
                    ' The thaw-strain cases read from SoilSettings_SVSolid.ThawCompressProp, not
                    ' from the SD settings objects used by the compression cases above.
                    If SoilSettings_SVSolid.ThawCompressProp.PowerFunc.Get_Parameters(power_a, power_b, power_d) = False Then
                        If blnMsg = True Then
                            MessageBox.Show(GlobalSettings.Language.Translate("TR_MissingParameters"), GlobalSettings.Language.Translate("TR_CheckVoidRatioParameters"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Return False
                    End If

                ' The extended thaw-strain form reads four values, the same shape as the
                ' EXTENDEDPOWERFUNCTION compression case, and reuses the same four extended_
                ' locals.
                Case SVSolid.MODEL_THEORY.EXTENDED_POWERTHAWSTRAIN_FUNCTION
                    If SoilSettings_SVSolid.ThawCompressProp.ExtendedPowerFunc.Get_Parameters(extended_a, extended_b, extended_d, extended_eps_c) = False Then
                        If blnMsg = True Then
                            MessageBox.Show(GlobalSettings.Language.Translate("TR_MissingParameters"), GlobalSettings.Language.Translate("TR_CheckVoidRatioParameters"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Return False
                    End If

                ' Like the other thaw-strain cases, this one reads from a sub-object of
                ' ThawCompressProp, here LogFunc, and never from the SD settings objects.
                Case SVSolid.MODEL_THEORY.LOG_THAWSTRAIN_FUNCTION
                    If SoilSettings_SVSolid.ThawCompressProp.LogFunc.Get_Parameters(log_a, log_b, log_d) = False Then
                        If blnMsg = True Then
                            MessageBox.Show(GlobalSettings.Language.Translate("TR_MissingParameters"), GlobalSettings.Language.Translate("TR_CheckVoidRatioParameters"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Return False
                    End If

                ' This is the only Case whose five outputs are all the WB_ locals. A failed read
                ' gives the same translated message and title as every other Case.
                Case SVSolid.MODEL_THEORY.WEIBULL_THAWSTRAIN_FUNCTION
                    If SoilSettings_SVSolid.ThawCompressProp.WeibullFunc.Get_Parameters(WB_alpha, WB_A, WB_b, WB_sigmaT, WB_residual_compressive_stress_ratio_c, True) = False Then
                        If blnMsg = True Then
                            MessageBox.Show(GlobalSettings.Language.Translate("TR_MissingParameters"), GlobalSettings.Language.Translate("TR_CheckVoidRatioParameters"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Return False
                    End If

            End Select

            ' A model that passes IsCompressionMaterial but has no Case above reaches this line
            ' and is reported as complete.
            Return True
        End Function

        ''' <summary>
        ''' Maps a compression model to the thaw-strain model of the same form, for example
        ''' POWER_FUNCTION to POWER_THAWSTRAIN_FUNCTION.
        ''' </summary>
        Public Function GetThawStrainSoilModelType(ByVal theSoilModelType As SVSolid.MODEL_THEORY) As SVSolid.MODEL_THEORY
            ' The guard sends every non-compression model straight to NONE, so the Select below
            ' only ever sees models that pass IsCompressionMaterial.
            If (Not ModelTheory.IsCompressionMaterial(theSoilModelType)) Then Return SVSolid.MODEL_THEORY.NONE

            ' The four pairs here are the same model forms that
            ' Check_VoidRatio_SaturatedMethodsParameters handles with separate compression and
            ' thaw-strain Cases. For example, LOG_FUNCTION comes back as LOG_THAWSTRAIN_FUNCTION,
            ' and WEIBULLFUNCTION as WEIBULL_THAWSTRAIN_FUNCTION.
            Select Case theSoilModelType

                Case SVSolid.MODEL_THEORY.EXTENDEDPOWERFUNCTION
                    Return SVSolid.MODEL_THEORY.EXTENDED_POWERTHAWSTRAIN_FUNCTION

                Case SVSolid.MODEL_THEORY.LOG_FUNCTION
                    Return SVSolid.MODEL_THEORY.LOG_THAWSTRAIN_FUNCTION

                Case SVSolid.MODEL_THEORY.POWER_FUNCTION
                    Return SVSolid.MODEL_THEORY.POWER_THAWSTRAIN_FUNCTION

                Case SVSolid.MODEL_THEORY.WEIBULLFUNCTION
                    Return SVSolid.MODEL_THEORY.WEIBULL_THAWSTRAIN_FUNCTION

            End Select

            ' Any other model maps to NONE. A thaw-strain model passed in also ends up as NONE,
            ' either here or at the IsCompressionMaterial check.
            Return SVSolid.MODEL_THEORY.NONE
        End Function

#End Region

#Region "Accept Visitor"
        ''' <summary>
        ''' Allows Visitors to Visit the Soils properties that contain AcceptVisitor
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept

            ' Parts are visited in the fixed order listed below, and parts that are Nothing are
            ' skipped rather than created. Reordering these lines changes the order in which a
            ' visitor receives the parts.
            If Not (_soilData Is Nothing) Then _soilData.Accept(visitor)
            If Not (_soilSettings_General Is Nothing) Then _soilSettings_General.Accept(visitor)

            ' The per-module settings objects come right after the general settings, so a visitor
            ' receives them before any SD or seepage part.
            If Not (_soilSettings_SVFlux Is Nothing) Then _soilSettings_SVFlux.Accept(visitor)
            If Not (_soilSettings_SVSolid Is Nothing) Then _soilSettings_SVSolid.Accept(visitor)
            If Not (_soilSettings_SVHeat Is Nothing) Then _soilSettings_SVHeat.Accept(visitor)
            If Not (_soilSettings_SVChem Is Nothing) Then _soilSettings_SVChem.Accept(visitor)
            If Not (_soilSettings_SVChemFehm Is Nothing) Then _soilSettings_SVChemFehm.Accept(visitor)
            If Not (_soilSettings_SVAirFlow Is Nothing) Then _soilSettings_SVAirFlow.Accept(visitor)
            If Not (_soilSettings_SVSeismic Is Nothing) Then _soilSettings_SVSeismic.Accept(visitor)

            If Not (_soilSettings_TalteTro Is Nothing) Then _soilSettings_TalteTro.Accept(visitor)

            If Not (_aSlopeSoil Is Nothing) Then _aSlopeSoil.Accept(visitor)

            ' The SD group is visited in a fixed sequence, starting with the ALE settings and
            ' ending with the FD settings. A visitor that depends on seeing one SD object before
            ' another relies on this sequence.
            If Not (_soilSettings_SD_ALE Is Nothing) Then _soilSettings_SD_ALE.Accept(visitor)

            If Not (_soilSettings_SD_H Is Nothing) Then _soilSettings_SD_H.Accept(visitor)
            If Not (_soilSettings_SD_LE Is Nothing) Then _soilSettings_SD_LE.Accept(visitor)
            If Not (_soilSettings_SD_NE Is Nothing) Then _soilSettings_SD_NE.Accept(visitor)
            If Not (_soilSettings_SD_power Is Nothing) Then _soilSettings_SD_power.Accept(visitor)
            If Not (_soilSettings_SD_NE_log Is Nothing) Then _soilSettings_SD_NE_log.Accept(visitor)
            If Not (_soilSettings_SD_VM Is Nothing) Then _soilSettings_SD_VM.Accept(visitor)
            If Not (_soilSettings_SD_MC Is Nothing) Then _soilSettings_SD_MC.Accept(visitor)
            If Not (_soilSettings_SD_DP Is Nothing) Then _soilSettings_SD_DP.Accept(visitor)
            If Not (_soilSettings_SD_WB Is Nothing) Then _soilSettings_SD_WB.Accept(visitor)
            If Not (_soilSettings_SD_EPF Is Nothing) Then _soilSettings_SD_EPF.Accept(visitor)
            If Not (_soilSettings_SD_NEG Is Nothing) Then _soilSettings_SD_NEG.Accept(visitor)
            If Not (_soilSettings_SD_NEV Is Nothing) Then _soilSettings_SD_NEV.Accept(visitor)
            If Not (_soilSettings_SD_SC Is Nothing) Then _soilSettings_SD_SC.Accept(visitor)
            If Not (_soilSettings_SD_FD Is Nothing) Then _soilSettings_SD_FD.Accept(visitor)

            ' Permeability parts are visited before the SWCC parts that begin a few lines below.
            ' Reordering the two groups changes what a visitor has already seen when it reaches a
            ' soil-water model.
            If Not (_SeepPermeabilityBC Is Nothing) Then _SeepPermeabilityBC.Accept(visitor)
            If Not (_SeepPermeabilityLeong Is Nothing) Then _SeepPermeabilityLeong.Accept(visitor)
            If Not (_SeepPermeabilityMcamp Is Nothing) Then _SeepPermeabilityMcamp.Accept(visitor)
            If Not (_SeepPermeabilityVG Is Nothing) Then _SeepPermeabilityVG.Accept(visitor)
            If Not (_SeepPermeabilityFX Is Nothing) Then _SeepPermeabilityFX.Accept(visitor)

            If Not (_SeepPermeabilityG Is Nothing) Then _SeepPermeabilityG.Accept(visitor)
            If Not (_SeepPermeabilityF2PM Is Nothing) Then _SeepPermeabilityF2PM.Accept(visitor)
            If Not (_SeepPermeabilityVu Is Nothing) Then _SeepPermeabilityVu.Accept(visitor)


            ' The SWCC model objects, including the FEHM variants, are visited as one block
            ' between the permeability parts and the seepage settings.
            If Not (_SeepSoilBC Is Nothing) Then _SeepSoilBC.Accept(visitor)
            If Not (_SeepSoilConstantFEHM Is Nothing) Then _SeepSoilConstantFEHM.Accept(visitor)
            If Not (_SeepSoilCoreyFEHM Is Nothing) Then _SeepSoilCoreyFEHM.Accept(visitor)
            If Not (_SeepSoilFX Is Nothing) Then _SeepSoilFX.Accept(visitor)
            If Not (_SeepSoilFB Is Nothing) Then _SeepSoilFB.Accept(visitor)

            If Not (_SeepSoilG Is Nothing) Then _SeepSoilG.Accept(visitor)
            If Not (_SeepSoilGF Is Nothing) Then _SeepSoilGF.Accept(visitor)
            If Not (_SeepSoilVG Is Nothing) Then _SeepSoilVG.Accept(visitor)
            If Not (_SeepSoilVGM Is Nothing) Then _SeepSoilVGM.Accept(visitor)
            If Not (_SeepSoilVGFEHM Is Nothing) Then _SeepSoilVGFEHM.Accept(visitor)

            If Not (_SeepSoilVGBFEHM Is Nothing) Then _SeepSoilVGBFEHM.Accept(visitor)
            If Not (_SeepSoilF2PM Is Nothing) Then _SeepSoilF2PM.Accept(visitor)
            If Not (_SeepSoilLinFEHM Is Nothing) Then _SeepSoilLinFEHM.Accept(visitor)
            If Not (_SeepSoilLinMinRlpFEHM Is Nothing) Then _SeepSoilLinMinRlpFEHM.Accept(visitor)
            If Not (_SeepSoilVU Is Nothing) Then _SeepSoilVU.Accept(visitor)

            ' The three seepage settings objects are visited after all the permeability and SWCC
            ' model parts.
            If Not (_soilsettings_SEEP_UNSATURATED Is Nothing) Then _soilsettings_SEEP_UNSATURATED.Accept(visitor)
            If Not (_soilsettings_SEEP_SATURATED Is Nothing) Then _soilsettings_SEEP_SATURATED.Accept(visitor)
            If Not (_soilsettings_SEEP_CONSOLIDATION Is Nothing) Then _soilsettings_SEEP_CONSOLIDATION.Accept(visitor)

            ' These four are the same parts whose SoilGUID and SoilID the SoilGUID and SoilID
            ' setters keep in step with the soil.
            If Not (_grainsize Is Nothing) Then _grainsize.Accept(visitor)
            If Not (_classification Is Nothing) Then _classification.Accept(visitor)
            If Not (_bitumen Is Nothing) Then _bitumen.Accept(visitor)
            If Not (_compression Is Nothing) Then _compression.Accept(visitor)

            ' Only these eight estimation fields are visited. _SeepSoilEstimationGeneral, which
            ' initSWCCEstimation always fills, is not passed to visitors here. Neither are kVoid,
            ' Shrinkage, UnfrozenWaterContent, SpecificHeat, Thermal, Adsorption, Diffusion or
            ' SeepSaturatedK.
            If Not (_SeepSoilEstimationA Is Nothing) Then _SeepSoilEstimationA.Accept(visitor)
            If Not (_SeepSoilEstimationAP Is Nothing) Then _SeepSoilEstimationAP.Accept(visitor)
            If Not (_SeepSoilEstimationFW Is Nothing) Then _SeepSoilEstimationFW.Accept(visitor)
            If Not (_SeepSoilEstimationGL Is Nothing) Then _SeepSoilEstimationGL.Accept(visitor)
            If Not (_SeepSoilEstimationR Is Nothing) Then _SeepSoilEstimationR.Accept(visitor)
            If Not (_SeepSoilEstimationS Is Nothing) Then _SeepSoilEstimationS.Accept(visitor)
            If Not (_SeepSoilEstimationT Is Nothing) Then _SeepSoilEstimationT.Accept(visitor)
            If Not (_SeepSoilEstimationV Is Nothing) Then _SeepSoilEstimationV.Accept(visitor)

            ' The soil itself is visited last, after every non-null part, so a visitor has seen
            ' all the parts before it receives the whole record.
            visitor.Visit(Me)
        End Sub

#End Region

#End Region

#Region "New"

        '''<summary>New Constructor for the soil object, using the supplied GUID.</summary>
        Public Sub New(ByVal aGUID As Guid)
            ' The index starts at -1, which lies outside the range of zero-based positions.
            _SoilIndex = -1
            ' The name starts as a single space rather than an empty string. FriendlyName passes
            ' this field through DecryptString together with _Authorized_Level.
            _SoilName = " "
            ' A new soil starts with the custom fill colour and no texture, and with model theory
            ' NONE, the same value that is passed to Initialize below.
            _fillColorName = SOIL_COLOR.CUSTOM_COLOR
            _fillTextureName = SYMENIA.SVSCAD.CADDEF.TEXTURE.NONE
            _soilModelTheory = SVSolid.MODEL_THEORY.NONE
            ' Before Initialize runs, these two are the only part objects the constructor body
            ' builds directly. Most other parts come from Initialize, initBaseInfo or
            ' initSWCCEstimation.
            _soilData = New Soil_Data()
            _soilSettings_General = New SOIL_GENERAL()
            _SoilID = ""
            ' The four sample-state strings all start at Uncertain. Their setters store any string
            ' without checking it.
            _compacted = Uncertain
            _disturbed = Uncertain
            _remoulded = Uncertain
            _stateOther = Uncertain
            ' With Version left empty and Distribution False, Editable returns True under RENLELOR
            ' because of the blank-version rule.
            _version = ""
            _description = ""
            _soilUnit = GeneralDEF.UNIT_TYPE.METRIC
            _textureStandard = ""
            _Authorized_Level = ""
            _depth = ""
            ' Every Has flag starts False. Unless Initialize sets one of them, the initBaseInfo
            ' call below therefore creates none of the parts it guards.
            _hasGISData = False
            _hasVolumeMass = False
            _hasGrainsizeData = False
            _Classified = False
            _hasSWCC = False
            _hasPermeability = False
            _hasCompression = False
            _haskVoid = False
            _hasShrinkage = False
            _hasUnfrozen = False
            _hasSpecificHeat = False
            _hasThermal = False
            _hasDiffusion = False
            _hasAdsorption = False
            _hasDirectShear = False
            _hasShearTriaxial = False
            _author = ""
            _papername = ""
            _publisher = ""
            _journalname = ""
            _volume = ""
            _pagenumbers = ""
            _figuretitle = ""
            ' No assignment to _LinkInfo appears in this constructor body. If nothing else sets
            ' it, IsOriginal returns True and so Editable returns True outside RENLELOR.
            _distribution = False
            _MaterialHASH = ""

            ' The GUID is assigned before Initialize and initBaseInfo run, so that any parts they
            ' create receive this GUID and not an empty one.
            _soilGUID = aGUID
            ' Initialize receives Nothing and NONE, matching the _soilModelTheory value assigned
            ' above.
            Initialize(Nothing, SVSolid.MODEL_THEORY.NONE)

            ' initBaseInfo builds only the parts whose Has flags are True, so it has to run after
            ' those flags are assigned.
            initBaseInfo()

            ' The flux settings are created only if Initialize left them as Nothing, so an
            ' existing settings object is kept.
            If SoilSettings_SVFlux Is Nothing Then
                SoilSettings_SVFlux = New SVFlux.SOIL_SVFLUX()
            End If

            ' initSWCCEstimation fills only the estimation slots that are Nothing, so estimation
            ' objects already present are kept.
            initSWCCEstimation()
            ' This runs last, when the flux settings and every SWCC estimation slot are already
            ' non-null.
            InitializeSWCCMethods()

        End Sub

        ''' <summary>
        ''' Builds each base-information part from the current SoilGUID, SoilID and SoilUnit, but
        ''' only for parts whose Has flag is True. If a part already exists and its flag is set, it
        ''' is replaced by a new one.
        ''' </summary>
        Private Sub initBaseInfo()
            'initialize the material objects whose data flags are set.
            'This ensures that older versions of the software will load in the base information classes.
            If Me.HasGrainsize = True Then Me.GrainsizeDistribution = New GrainsizeDistribution(Me.SoilGUID, Me.SoilID, Me.SoilUnit)
            ' Classification and Bitumen are both built inside this one If, so after this block
            ' they are either both new or both left as they were.
            If Me.Classified = True Then
                Me.Classification = New Classification(Me.SoilGUID, Me.SoilID)
                ' Bitumen is created together with Classification because the SoilGUID and SoilID
                ' setters assume it exists whenever Classification does.
                Me.Bitumen = New Bitumen(Me.SoilGUID, Me.SoilID)
            End If
            ' kVoid here is the property on this soil, the same as Me.kVoid.
            If Me.HaskVoid = True Then kVoid = New ConductivityvsVoidRatio(Me.SoilGUID, Me.SoilID)

            ' Shrinkage, UnfrozenWaterContent, SpecificHeat and kVoid receive the GUID and ID only
            ' when they are built here. The SoilGUID and SoilID setters do not update them
            ' afterwards.
            If Me.HasShrinkage = True Then Me.Shrinkage = New Shrinkage(Me.SoilGUID, Me.SoilID)
            If Me.HasUnfrozen = True Then Me.UnfrozenWaterContent = New UnfrozenWaterContent(Me.SoilGUID, Me.SoilID)
            ' Unlike GrainsizeDistribution, none of the parts after it receives SoilUnit.
            If Me.HasSpecificHeat = True Then Me.SpecificHeat = New SpecificHeat(Me.SoilGUID, Me.SoilID)
        End Sub

        ''' <summary>
        ''' Each SWCC estimation object is created only when its slot is Nothing. Calling this again
        ''' leaves the existing objects untouched.
        ''' </summary>
        Private Sub initSWCCEstimation()
            If Me.SeepSWCCEstimationGeneral Is Nothing Then
                ' Each slot is filled through its property, so the new object lands in the
                ' matching _SeepSoilEstimation field that Accept reads, or in
                ' _SeepSoilEstimationGeneral for this first one.
                Me.SeepSWCCEstimationGeneral = New SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_GENERAL()
            End If

            If Me.SeepSWCCEstimationA Is Nothing Then
                Me.SeepSWCCEstimationA = New SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_A()
            End If

            If Me.SeepSWCCEstimationAP Is Nothing Then
                Me.SeepSWCCEstimationAP = New SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_AP()
            End If

            If Me.SeepSWCCEstimationFW Is Nothing Then
                Me.SeepSWCCEstimationFW = New SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_FW()
            End If

            If Me.SeepSWCCEstimationGL Is Nothing Then
                Me.SeepSWCCEstimationGL = New SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_GL()
            End If

            If Me.SeepSWCCEstimationR Is Nothing Then
                Me.SeepSWCCEstimationR = New SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_R()
            End If

            If Me.SeepSWCCEstimationS Is Nothing Then
                Me.SeepSWCCEstimationS = New SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_S()
            End If

            If Me.SeepSWCCEstimationT Is Nothing Then
                Me.SeepSWCCEstimationT = New SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_T()
            End If

            If Me.SeepSWCCEstimationV Is Nothing Then
                Me.SeepSWCCEstimationV = New SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_V()
            End If
        End Sub

#End Region

#Region "Properties"


        ''' <summary>
        ''' PrjGUID is stored and nothing more. Unlike SoilGUID, it is not pushed down to any part.
        ''' </summary>
        Public Property PrjGUID() As Guid

            Get
                Return _prjGUID
            End Get
            Set(ByVal Value As Guid)
                _prjGUID = Value
            End Set
        End Property

        Public Property SoilGUID() As Guid
            Get
                Return _soilGUID
            End Get

            Set(ByVal Value As Guid)
                ' The soil's own field is set first, whatever parts exist. Each part is then
                ' updated only if it is non-null, so parts created later are not touched by this
                ' setter.
                _soilGUID = Value
                ' A new GUID is pushed down to the grain-size, classification, bitumen and
                ' compression parts so that they stay keyed to this soil.
                If Me.GrainsizeDistribution IsNot Nothing Then
                    ' GrainsizeDistribution and Compression take the GUID through their own
                    ' SoilGUID members. Parts assigned after this call keep whatever GUID they
                    ' were built with.
                    Me.GrainsizeDistribution.SoilGUID = Value
                End If

                If Me.Classification IsNot Nothing Then
                    Me.Classification.SoilGUID = Value
                    ' Bitumen is updated whenever Classification is non-null, with no null check
                    ' of its own. The two parts must be created and cleared together, or this
                    ' setter throws NullReferenceException.
                    Me.Bitumen.SoilGUID = Value
                End If

                If Me.Compression IsNot Nothing Then
                    ' Compression is never created in this file. It gets the new GUID only if some
                    ' other code has assigned it.
                    Me.Compression.SoilGUID = Value
                End If
            End Set
        End Property

        Public Property Depth() As String
            Get
                Return _depth
            End Get

            Set(ByVal Value As String)
                _depth = Value
            End Set
        End Property

        ''' <summary>
        ''' _sampledDate is not set in the constructor, so it holds the default Date value until
        ''' assigned.
        ''' </summary>
        Public Property DateSampled() As Date
            Get
                Return _sampledDate
            End Get
            Set(ByVal Value As Date)

                _sampledDate = Value
            End Set
        End Property

        ''' <summary>
        ''' Each part names the ID member differently: Soil_Id on GrainsizeDistribution, SoilID on
        ''' Classification and Bitumen, and Soil_ID on Compression. For example, setting "S1" here
        ''' writes "S1" to all four members that exist.
        ''' </summary>
        Public Property SoilID() As String
            Get
                Return _SoilID
            End Get

            Set(ByVal Value As String)
                _SoilID = Value
                ' Keeps the SoilID copies held by the same parts in step with this soil.
                If Me.GrainsizeDistribution IsNot Nothing Then
                    Me.GrainsizeDistribution.Soil_Id = Value
                End If

                If Me.Classification IsNot Nothing Then
                    Me.Classification.SoilID = Value
                    ' Same pairing rule as in SoilGUID: a Classification without a Bitumen makes
                    ' this setter throw.
                    Me.Bitumen.SoilID = Value
                End If

                If Me.Compression IsNot Nothing Then
                    Me.Compression.Soil_ID = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Compacted, Disturbed, Remoulded and StateOther are plain strings that start at Uncertain
        ''' and are stored without validation.
        ''' </summary>
        Public Property Compacted() As String
            Get
                Return _compacted
            End Get

            Set(ByVal Value As String)
                _compacted = Value
            End Set
        End Property

        Public Property Disturbed() As String
            Get
                Return _disturbed
            End Get

            Set(ByVal Value As String)
                _disturbed = Value
            End Set
        End Property

        Public Property Remoulded() As String
            Get
                Return _remoulded
            End Get

            Set(ByVal Value As String)
                _remoulded = Value
            End Set
        End Property

        Public Property StateOther() As String
            Get
                Return _stateOther
            End Get

            Set(ByVal Value As String)
                _stateOther = Value
            End Set
        End Property

        ''' <summary>
        ''' Editable reads this value under RENLELOR. "5" has no dot, so the split gives one
        ''' element, which parses as 5 and counts as editable. "4.0" gives 4 and does not.
        ''' </summary>
        Public Property Version() As String
            Get
                Return _version
            End Get

            Set(ByVal Value As String)
                _version = Value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return _description
            End Get

            Set(ByVal Value As String)
                _description = Value
            End Set
        End Property

        Public ReadOnly Property Editable() As Boolean
            Get
                ' Outside RENLELOR, editability depends only on IsOriginal: the soil is editable
                ' when it has no link or its link is disabled. The distribution and version rules
                ' below apply only under RENLELOR.
                If GlobalSettings.SoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.RENLELOR Then
                    If IsOriginal Then Return True
                    Return False
                End If
                'returns true if the soil can be modified by the user, otherwise returns false
                If Distribution Then Return False


                ' A missing or blank version counts as editable.
                If Version Is Nothing OrElse Version.Trim = "" Then Return True

                ' With Option Strict Off, the "." string argument is converted to the Char '.', so
                ' the split is on dots.
                Dim versionInfo As String() = Version.Split(".")
                ' Double.Parse follows the current culture's number format when it reads the text
                ' before the first dot.
                If versionInfo.Count > 0 Then
                    ' Only the text before the first dot is parsed. "5.2" gives 5 and is editable,
                    ' while "4.9" gives 4 and is not. A non-numeric major part such as "v5" makes
                    ' Double.Parse throw FormatException.
                    If Double.Parse(versionInfo(0)) >= 5 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Changing the unit here only stores the value. An existing GrainsizeDistribution keeps
        ''' the unit it was built with.
        ''' </summary>
        Public Property SoilUnit() As GeneralDEF.UNIT_TYPE
            Get
                Return _soilUnit
            End Get

            Set(ByVal Value As GeneralDEF.UNIT_TYPE)
                _soilUnit = Value
            End Set

        End Property


        Public Property TextureStandard() As String
            Get
                Return _textureStandard
            End Get

            Set(ByVal Value As String)
                _textureStandard = Value
            End Set

        End Property

        Public Property StationGUID() As Guid
            Get
                Return _stationGUID
            End Get
            Set(ByVal Value As Guid)
                _stationGUID = Value

            End Set
        End Property

        ''' <summary>
        ''' FriendlyName is computed from this value together with _SoilName, so changing it changes
        ''' what FriendlyName returns for the same stored name.
        ''' </summary>
        Public Property Authorized_Level() As String
            Get
                Return _Authorized_Level
            End Get
            Set(ByVal Value As String)
                _Authorized_Level = Value

            End Set
        End Property

        <XmlIgnore()>
        Public ReadOnly Property FriendlyName() As String
            Get
                ' This value is rebuilt from _SoilName and Authorized_Level on every read.
                ' XmlIgnore keeps this derived value out of XML serialization.
                Return MaterialInterface.DecryptString(Me._SoilName, Me._Authorized_Level)
            End Get
        End Property


        'Flags of available data 
        Public Property HasGISLocation() As Boolean
            Get
                ' The property is HasGISLocation, but its backing field is _hasGISData.
                Return _hasGISData
            End Get
            Set(ByVal Value As Boolean)
                _hasGISData = Value

            End Set
        End Property

        Public Property HasVolumeMass() As Boolean
            Get
                Return _hasVolumeMass
            End Get
            Set(ByVal Value As Boolean)
                _hasVolumeMass = Value

            End Set
        End Property

        ''' <summary>
        ''' Setting this flag builds nothing. initBaseInfo reads it to decide whether to construct a
        ''' GrainsizeDistribution.
        ''' </summary>
        Public Property HasGrainsize() As Boolean
            Get
                Return _hasGrainsizeData
            End Get
            Set(ByVal Value As Boolean)
                _hasGrainsizeData = Value

            End Set
        End Property

        Public Property HasSWCC() As Boolean
            Get
                Return _hasSWCC
            End Get
            Set(ByVal Value As Boolean)
                _hasSWCC = Value

            End Set
        End Property

        Public Property HasPermeability() As Boolean
            Get
                Return _hasPermeability
            End Get
            Set(ByVal Value As Boolean)
                _hasPermeability = Value

            End Set
        End Property


        ''' <summary>
        ''' Assigning a part here does not copy the soil's GUID or ID into it. Only the SoilGUID and
        ''' SoilID setters push those values.
        ''' </summary>
        Public Property GrainsizeDistribution() As GrainsizeDistribution
            Get
                Return _grainsize
            End Get
            Set(ByVal Value As GrainsizeDistribution)
                _grainsize = Value

            End Set
        End Property

        ''' <summary>
        ''' initBaseInfo reads this flag to build Classification and Bitumen together. The setter
        ''' itself creates and clears neither.
        ''' </summary>
        Public Property Classified() As Boolean
            Get
                Return _Classified
            End Get
            Set(ByVal Value As Boolean)
                _Classified = Value

            End Set
        End Property

        ''' <summary>
        ''' Assigning a Classification here leaves Bitumen unchanged, whether or not it exists.
        ''' </summary>
        Public Property Classification() As Classification
            Get
                Return _classification
            End Get
            Set(ByVal Value As Classification)
                _classification = Value

            End Set
        End Property

        Public Property Bitumen() As Bitumen
            Get
                Return _bitumen
            End Get
            Set(ByVal Value As Bitumen)
                _bitumen = Value

            End Set
        End Property

        ''' <summary>
        ''' No code in this file builds a Compression part from this flag. initBaseInfo has no
        ''' Compression branch.
        ''' </summary>
        Public Property HasCompression() As Boolean
            Get
                Return _hasCompression
            End Get
            Set(ByVal Value As Boolean)
                _hasCompression = Value

            End Set
        End Property

        Public Property Compression() As Compression
            Get
                Return _compression
            End Get
            Set(ByVal Value As Compression)
                _compression = Value

            End Set
        End Property


        ''' <summary>
        ''' initBaseInfo uses this flag to build kVoid from the soil's GUID and ID.
        ''' </summary>
        Public Property HaskVoid() As Boolean
            Get
                Return _haskVoid
            End Get
            Set(ByVal Value As Boolean)
                _haskVoid = Value

            End Set
        End Property

        ''' <summary>
        ''' kVoid is neither visited by Accept nor updated by the GUID and ID setters.
        ''' </summary>
        Public Property kVoid() As ConductivityvsVoidRatio
            Get
                Return _kVoid
            End Get
            Set(ByVal Value As ConductivityvsVoidRatio)
                _kVoid = Value

            End Set
        End Property

        ''' <summary>
        ''' initBaseInfo builds Shrinkage when this flag is True.
        ''' </summary>
        Public Property HasShrinkage() As Boolean
            Get
                Return _hasShrinkage
            End Get
            Set(ByVal Value As Boolean)
                _hasShrinkage = Value

            End Set
        End Property

        Public Property Shrinkage() As Shrinkage
            Get
                Return _Shrinkage
            End Get
            Set(ByVal Value As Shrinkage)
                _Shrinkage = Value

            End Set
        End Property


        ''' <summary>
        ''' initBaseInfo builds UnfrozenWaterContent when this flag is True.
        ''' </summary>
        Public Property HasUnfrozen() As Boolean
            Get
                Return _hasUnfrozen
            End Get
            Set(ByVal Value As Boolean)
                _hasUnfrozen = Value

            End Set
        End Property

        Public Property UnfrozenWaterContent() As UnfrozenWaterContent
            Get
                Return _UnfrozenWaterContent
            End Get
            Set(ByVal Value As UnfrozenWaterContent)
                _UnfrozenWaterContent = Value

            End Set
        End Property


        ''' <summary>
        ''' initBaseInfo builds SpecificHeat when this flag is True.
        ''' </summary>
        Public Property HasSpecificHeat() As Boolean
            Get
                Return _hasSpecificHeat
            End Get
            Set(ByVal Value As Boolean)
                _hasSpecificHeat = Value

            End Set
        End Property

        Public Property SpecificHeat() As SpecificHeat
            Get
                Return _SpecificHeat
            End Get
            Set(ByVal Value As SpecificHeat)
                _SpecificHeat = Value

            End Set
        End Property


        ''' <summary>
        ''' Thermal, Adsorption and Diffusion are plain stored parts. None of them is created by
        ''' initBaseInfo, whatever their Has flags hold.
        ''' </summary>
        Public Property Thermal() As Thermal
            Get
                Return _thermal
            End Get
            Set(ByVal Value As Thermal)
                _thermal = Value

            End Set
        End Property

        ''' <summary>
        ''' initBaseInfo does not read this flag. The constructor sets it to False and nothing more.
        ''' </summary>
        Public Property HasThermal() As Boolean
            Get
                Return _hasThermal
            End Get
            Set(ByVal Value As Boolean)
                _hasThermal = Value

            End Set
        End Property

        Public Property Adsorption() As Adsorption
            Get
                Return _adsorption
            End Get
            Set(ByVal Value As Adsorption)
                _adsorption = Value

            End Set
        End Property

        Public Property HasAdsorption() As Boolean
            Get
                Return _hasAdsorption
            End Get
            Set(ByVal Value As Boolean)
                _hasAdsorption = Value

            End Set
        End Property

        Public Property Diffusion() As Diffusion
            Get
                Return _diffusion
            End Get
            Set(ByVal Value As Diffusion)
                _diffusion = Value

            End Set
        End Property

        Public Property HasDiffusion() As Boolean
            Get
                Return _hasDiffusion
            End Get
            Set(ByVal Value As Boolean)
                _hasDiffusion = Value

            End Set
        End Property

        ''' <summary>
        ''' The two shear flags have no matching part property in this file. They are stored flags
        ''' only.
        ''' </summary>
        Public Property HasDirectShear() As Boolean
            Get
                Return _hasDirectShear
            End Get
            Set(ByVal Value As Boolean)
                _hasDirectShear = Value

            End Set
        End Property

        Public Property HasShearTriaxial() As Boolean
            Get
                Return _hasShearTriaxial
            End Get
            Set(ByVal Value As Boolean)
                _hasShearTriaxial = Value

            End Set
        End Property


        'Publication Information
        Public Property Author() As String
            Get
                Return _author
            End Get
            Set(ByVal Value As String)
                _author = Value

            End Set
        End Property

        Public Property PaperName() As String
            Get
                Return _papername
            End Get
            Set(ByVal Value As String)
                _papername = Value

            End Set
        End Property

        ''' <summary>
        ''' _yearpublished is not assigned in the constructor, so it stays 0 until set.
        ''' </summary>
        Public Property YearPublished() As Int32
            Get
                Return _yearpublished
            End Get
            Set(ByVal Value As Int32)
                _yearpublished = Value

            End Set
        End Property

        Public Property Publisher() As String
            Get
                Return _publisher
            End Get
            Set(ByVal Value As String)
                _publisher = Value

            End Set
        End Property

        Public Property JournalName() As String
            Get
                Return _journalname
            End Get
            Set(ByVal Value As String)
                _journalname = Value

            End Set
        End Property

        Public Property Volume() As String
            Get
                Return _volume
            End Get
            Set(ByVal Value As String)
                _volume = Value

            End Set
        End Property

        Public Property PageNumbers() As String
            Get
                Return _pagenumbers
            End Get
            Set(ByVal Value As String)
                _pagenumbers = Value

            End Set
        End Property

        Public Property FigureTitle() As String
            Get
                Return _figuretitle
            End Get
            Set(ByVal Value As String)
                _figuretitle = Value

            End Set

        End Property

        ''' <summary>
        ''' Each estimation property reads and writes its _SeepSoilEstimation field directly. Accept
        ''' visits the FW, GL, AP, S, R, V, T and A fields.
        ''' </summary>
        Public Property SeepSWCCEstimationFW() As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_FW
            Get
                Return _SeepSoilEstimationFW
            End Get

            Set(ByVal Value As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_FW)
                _SeepSoilEstimationFW = Value
            End Set
        End Property

        Public Property SeepSWCCEstimationGL() As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_GL
            Get
                Return _SeepSoilEstimationGL
            End Get

            Set(ByVal Value As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_GL)
                _SeepSoilEstimationGL = Value
            End Set
        End Property

        Public Property SeepSWCCEstimationAP() As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_AP
            Get
                Return _SeepSoilEstimationAP
            End Get

            Set(ByVal Value As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_AP)
                _SeepSoilEstimationAP = Value
            End Set
        End Property

        Public Property SeepSWCCEstimationS() As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_S
            Get
                Return _SeepSoilEstimationS
            End Get

            Set(ByVal Value As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_S)
                _SeepSoilEstimationS = Value
            End Set
        End Property

        Public Property SeepSWCCEstimationR() As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_R
            Get
                Return _SeepSoilEstimationR
            End Get

            Set(ByVal Value As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_R)
                _SeepSoilEstimationR = Value
            End Set
        End Property

        Public Property SeepSWCCEstimationV() As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_V
            Get
                Return _SeepSoilEstimationV
            End Get

            Set(ByVal Value As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_V)
                _SeepSoilEstimationV = Value
            End Set
        End Property

        Public Property SeepSWCCEstimationT() As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_T
            Get
                Return _SeepSoilEstimationT
            End Get

            Set(ByVal Value As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_T)
                _SeepSoilEstimationT = Value
            End Set
        End Property

        Public Property SeepSWCCEstimationA() As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_A
            Get
                Return _SeepSoilEstimationA
            End Get

            Set(ByVal Value As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_A)
                _SeepSoilEstimationA = Value
            End Set
        End Property

        ''' <summary>
        ''' The General estimation object is created by initSWCCEstimation but is not among the
        ''' parts that Accept visits.
        ''' </summary>
        Public Property SeepSWCCEstimationGeneral() As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_GENERAL
            Get
                Return _SeepSoilEstimationGeneral
            End Get

            Set(ByVal Value As SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_GENERAL)
                _SeepSoilEstimationGeneral = Value
            End Set
        End Property

        ''' <summary>
        ''' SeepSaturatedK is not created in the constructor and is not visited by Accept.
        ''' </summary>
        Public Property SeepSaturatedK() As SEEP_SATURATED_K
            Get
                Return _SeepSaturatedK
            End Get

            Set(ByVal Value As SEEP_SATURATED_K)
                _SeepSaturatedK = Value
            End Set
        End Property

        ''' <summary>
        ''' Distribution matters only to Editable under RENLELOR, where True makes the soil
        ''' read-only whatever its version.
        ''' </summary>
        Public Property Distribution As Boolean
            Get
                Return _distribution
            End Get
            Set(ByVal value As Boolean)
                _distribution = value
            End Set
        End Property

        ''' <summary>
        ''' MaterialHASH starts as an empty string and is stored as given. This file computes
        ''' nothing from it.
        ''' </summary>
        Public Property MaterialHASH As String
            Get
                Return _MaterialHASH
            End Get
            Set(ByVal value As String)
                _MaterialHASH = value
            End Set
        End Property

#End Region


        ''' <summary>
        ''' Only the Enable member of the link is read here, through IsOriginal. For example, a link
        ''' with Enable True makes IsOriginal False, so Editable returns False outside RENLELOR.
        ''' </summary>
        Public Property LinkInfo As SYMENIAModelLink
            Get
                Return _LinkInfo
            End Get
            Set(value As SYMENIAModelLink)
                _LinkInfo = value
            End Set
        End Property

        Public ReadOnly Property IsOriginal As Boolean
            Get
                ' With no link, the soil counts as original. With a link, it counts as original
                ' only while the link is not enabled.
                If LinkInfo Is Nothing Then Return True
                Return Not LinkInfo.Enable
            End Get
        End Property


    End Class


End Namespace
