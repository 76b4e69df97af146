' Holds the part of OneSoil that prepares and checks per-soil settings objects before they are
' used. Stress-deformation settings are created lazily, and only for the active model theory,
' while a Compression object is guaranteed. The seepage material objects are rebuilt from the
' SVFlux material type, and SVHeat methods are adjusted to the solver and to whether SVFlux is
' present. Write options on the permeability, saturated-permeability and SWCC equation objects are
' kept within the lists that SoilSettings_SVFlux returns for a solver. Fitting errors are marked
' NaN when the soil data has no measurements to fit against.
Imports System.Drawing.Design
Imports System.Xml.Serialization
Imports SYMENIA.CommonControls
Imports SYMENIA.GlobalSettings
Imports SYMENIA.SVSFEModels.Materials.SVSolid
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SVSFEModels.Materials.SVHeat
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCC
Imports SYMENIA.SVSFEModels.Materials.SVFlux.Permeability
Imports SYMENIA.CompressibilityEquations

Namespace SVSFEModels.Materials

    Partial Public Class OneSoil : Implements ICloneable, AcceptsVisitors


#Region "Soil Parameters"
        ''''' MATERIAL MODEL THEORY

        ''''' SVFlux

        ''''' SVHeat

        ''''' SVSolid

        ''''' SEEP




#End Region


#Region "Soil Functions"


        ''' <summary>
        ''' Makes sure the objects needed by the current stress-deformation theory exist without
        ''' overwriting any that are already set, so user-entered values survive repeated calls.
        ''' Settings objects for other theories are neither created nor cleared. A theory value not
        ''' listed in the Select Case leaves only the Compression step in effect.
        ''' </summary>
        Public Sub Validate_soilSettings_SD()
            ' Runs before the theory switch, so Compression exists whatever _soilModelTheory
            ' holds; it is built from this soil's SoilGUID and SoilID.
            If IsNothing(Compression) Then Compression = New Compression(SoilGUID, SoilID)
            Select Case _soilModelTheory
                Case MODEL_THEORY.LINEAR_ELASTIC
                    If IsNothing(_soilSettings_SD_LE) Then _soilSettings_SD_LE = New SOIL_SD_LE
                Case MODEL_THEORY.ANISOTROPIC_LINEAR_ELASTIC
                    If IsNothing(_soilSettings_SD_ALE) Then _soilSettings_SD_ALE = New SOIL_SD_ALE
                Case MODEL_THEORY.NON_LINEAR_ELASTIC
                    If IsNothing(_soilSettings_SD_NE) Then _soilSettings_SD_NE = New SOIL_SD_NE
                Case MODEL_THEORY.POWER_FUNCTION
                    If IsNothing(_soilSettings_SD_power) Then _soilSettings_SD_power = New SOIL_SD_Power_Equation
                Case MODEL_THEORY.LOG_FUNCTION
                    If IsNothing(_soilSettings_SD_NE_log) Then _soilSettings_SD_NE_log = New SOIL_SD_Logarithmic_Function
                Case MODEL_THEORY.HYPERBOLIC
                    If IsNothing(_soilSettings_SD_H) Then _soilSettings_SD_H = New SOIL_SD_H
                Case MODEL_THEORY.VON_MISES
                    If IsNothing(_soilSettings_SD_VM) Then _soilSettings_SD_VM = New SOIL_SD_VM
                Case MODEL_THEORY.MOHR_COULOMB
                    If IsNothing(_soilSettings_SD_MC) Then _soilSettings_SD_MC = New SOIL_SD_MC
                Case MODEL_THEORY.DRUCKER_PRAGER
                    If IsNothing(_soilSettings_SD_DP) Then _soilSettings_SD_DP = New SOIL_SD_DP
                Case MODEL_THEORY.WEIBULLFUNCTION
                    If IsNothing(_soilSettings_SD_WB) Then _soilSettings_SD_WB = New SOIL_SD_WB
                Case MODEL_THEORY.EXTENDEDPOWERFUNCTION
                    If IsNothing(_soilSettings_SD_EPF) Then _soilSettings_SD_EPF = New SOIL_SD_EPF
                Case MODEL_THEORY.NE_GITIRANA
                    If IsNothing((_soilSettings_SD_NEG)) Then _soilSettings_SD_NEG = New SOIL_SD_NEG
                Case MODEL_THEORY.NE_VU
                    If IsNothing((_soilSettings_SD_NEV)) Then _soilSettings_SD_NEV = New SOIL_SD_NEV

                ' Simple consolidation and the case below follow the same create-if-missing rule
                ' as the elastic and plastic theories above.
                Case MODEL_THEORY.SIMPLECONSOLIDATION
                    If IsNothing((_soilSettings_SD_SC)) Then _soilSettings_SD_SC = New SOIL_SD_SC
                Case MODEL_THEORY.PELTATRA
                    If IsNothing((_soilSettings_SD_FD)) Then _soilSettings_SD_FD = New SOIL_SD_FD
            End Select


        End Sub

        ''' <summary>
        ''' Unlike Validate_soilSettings_SD, this method discards the existing seepage material
        ''' object and builds a fresh default, so values held in the active one are lost on every
        ''' call. It reads _soilSettings_SVFlux.MaterialType without a null check, so SVFlux
        ''' settings must exist before it is called.
        ''' </summary>
        Public Sub InitilizeSoil_SVFluxObject()
            ' Clearing all three first means that afterwards at most one seepage material object
            ' is non-null, the one matching MaterialType. A MaterialType outside the three cases
            ' leaves all three at Nothing.
            _soilsettings_SEEP_UNSATURATED = Nothing
            _soilsettings_SEEP_SATURATED = Nothing
            _soilsettings_SEEP_CONSOLIDATION = Nothing

            Select Case _soilSettings_SVFlux.MaterialType
                Case SEEP_MATERIAL_TYPE.UNSATURATED
                    _soilsettings_SEEP_UNSATURATED = New SOIL_SEEP_UNSATURATED
                Case SEEP_MATERIAL_TYPE.SATURATED
                    _soilsettings_SEEP_SATURATED = New SOIL_SEEP_SATURATED
                Case SEEP_MATERIAL_TYPE.CONSOLIDATION
                    _soilsettings_SEEP_CONSOLIDATION = New SOIL_SEEP_CONSOLIDATION
            End Select
        End Sub

        ''' <summary>
        ''' Adjusts existing SVHeat settings in place rather than creating them, so
        ''' _soilSettings_SVHeat and its ThermalCondProperties, SoilHCProperties and
        ''' SoilPermReductProperties objects must already exist. The two checks are independent, so
        ''' both can apply in one call. When a check fails, the earlier value is left as it was, not
        ''' reset.
        ''' </summary>
        Public Sub InitializeSoil_SVHeatObject(ByVal svDataSource As SYMENIAFrontEndModelSource)


            ' With the FEHM solver, the thermal conductivity method is switched off and heat
            ' capacity uses the Rock formulation, overriding whatever the user had chosen.
            If svDataSource.CurrentSolver = GlobalSettings.SOLVER.FEHM Then


                _soilSettings_SVHeat.ThermalCondProperties.CondMethod = COND_METHOD.None
                _soilSettings_SVHeat.SoilHCProperties.HCMethod = C_FORMULATION.Rock

            End If

            ' When the model also has SVFlux, permeability reduction is tied to the SWCC method.
            If svDataSource.HasSVFlux = True Then
                _soilSettings_SVHeat.SoilPermReductProperties.PermReductionMethod = PERM_REDUCTION_METHOD.swccMethod

            End If


        End Sub

        ''' <summary>
        ''' Applies to FlexPDE only; any other solver returns without changes. Each equation object
        ''' that exists is set to EQUATION, but only when the solver's allowed list for that
        ''' equation family contains EQUATION. Otherwise its current Write_Option is left alone.
        ''' This differs from Validate_WriteOptions, which replaces only options that are not
        ''' allowed.
        ''' </summary>
        Private Sub Initialize_WriteOptions_FlexPDE(ByVal theSolver As GlobalSettings.SOLVER)

            If theSolver = GlobalSettings.SOLVER.FlexPDE Then


                'Initializes the Write Options for FlexPDE (need a desired default)
                If SoilSettings_SVFlux Is Nothing = False Then
                    ' One list from the unsaturated-permeability query governs all ten
                    ' permeability function objects below.
                    Dim theWriteOptions_PermeabilityProperties As List(Of WRITEOPTION) = SoilSettings_SVFlux.GetWriteOptionsKUNSATEquation(theSolver)

                    If IsNothing(Me.SeepPermeabilityBC) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(WRITEOPTION.EQUATION) Then Me.SeepPermeabilityBC.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepPermeabilityLeong) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(WRITEOPTION.EQUATION) Then Me.SeepPermeabilityLeong.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepPermeabilityMcamp) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(WRITEOPTION.EQUATION) Then Me.SeepPermeabilityMcamp.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepPermeabilityCamp) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(WRITEOPTION.EQUATION) Then Me.SeepPermeabilityCamp.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepPermeabilityVG) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(WRITEOPTION.EQUATION) Then Me.SeepPermeabilityVG.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepPermeabilityM) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(WRITEOPTION.EQUATION) Then Me.SeepPermeabilityM.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepPermeabilityFX) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(WRITEOPTION.EQUATION) Then Me.SeepPermeabilityFX.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepPermeabilityG) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(WRITEOPTION.EQUATION) Then Me.SeepPermeabilityG.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepPermeabilityVu) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(WRITEOPTION.EQUATION) Then Me.SeepPermeabilityVu.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepPermeabilityKunze) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(WRITEOPTION.EQUATION) Then Me.SeepPermeabilityKunze.Write_Option = WRITEOPTION.EQUATION


                    ' The saturated-permeability list is checked only against the consolidation
                    ' seepage settings.
                    Dim theWriteOptions_SOIL_PERMEABILITY_KSAT As List(Of WRITEOPTION) = SoilSettings_SVFlux.GetWriteOptionsKSATEquation(theSolver)

                    If IsNothing(Me.SoilSettings_Seep_Consolidation) = False AndAlso theWriteOptions_SOIL_PERMEABILITY_KSAT.Contains(WRITEOPTION.EQUATION) Then Me.SoilSettings_Seep_Consolidation.Write_Option = WRITEOPTION.EQUATION

                    ' The SWCC list covers every SWCC equation object listed below, including the
                    ' FEHM-specific ones.
                    Dim theWriteOptions_SWCC As List(Of WRITEOPTION) = SoilSettings_SVFlux.GetWriteOptionsSWCCEquation(theSolver)

                    If IsNothing(Me.SeepSoilBC) = False AndAlso theWriteOptions_SWCC.Contains(WRITEOPTION.EQUATION) Then Me.SeepSoilBC.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepSoilConstantFEHM) = False AndAlso theWriteOptions_SWCC.Contains(WRITEOPTION.EQUATION) Then Me.SeepSoilConstantFEHM.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepSoilCoreyFEHM) = False AndAlso theWriteOptions_SWCC.Contains(WRITEOPTION.EQUATION) Then Me.SeepSoilCoreyFEHM.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepSoilFX) = False AndAlso theWriteOptions_SWCC.Contains(WRITEOPTION.EQUATION) Then Me.SeepSoilFX.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepSoilG) = False AndAlso theWriteOptions_SWCC.Contains(WRITEOPTION.EQUATION) Then Me.SeepSoilG.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepSoilGF) = False AndAlso theWriteOptions_SWCC.Contains(WRITEOPTION.EQUATION) Then Me.SeepSoilGF.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepSoilLinFEHM) = False AndAlso theWriteOptions_SWCC.Contains(WRITEOPTION.EQUATION) Then Me.SeepSoilLinFEHM.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepSoilLinMinRlpFEHM) = False AndAlso theWriteOptions_SWCC.Contains(WRITEOPTION.EQUATION) Then Me.SeepSoilLinMinRlpFEHM.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepSoilVG) = False AndAlso theWriteOptions_SWCC.Contains(WRITEOPTION.EQUATION) Then Me.SeepSoilVG.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepSoilVGM) = False AndAlso theWriteOptions_SWCC.Contains(WRITEOPTION.EQUATION) Then Me.SeepSoilVGM.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepSoilVGFEHM) = False AndAlso theWriteOptions_SWCC.Contains(WRITEOPTION.EQUATION) Then Me.SeepSoilVGFEHM.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepSoilVGBFEHM) = False AndAlso theWriteOptions_SWCC.Contains(WRITEOPTION.EQUATION) Then Me.SeepSoilVGBFEHM.Write_Option = WRITEOPTION.EQUATION

                    If IsNothing(Me.SeepSoilVU) = False AndAlso theWriteOptions_SWCC.Contains(WRITEOPTION.EQUATION) Then Me.SeepSoilVU.Write_Option = WRITEOPTION.EQUATION

                End If
            End If


        End Sub
        ''' <summary>
        ''' Works for any solver. A Write_Option already in the allowed list is kept. One that is
        ''' not in the list is replaced by the list's first entry. For example, if SeepSoilVG holds
        ''' EQUATION and the SWCC list for this solver does not contain EQUATION, it gets the first
        ''' listed option; if the list does contain EQUATION, nothing changes. Nothing is done when
        ''' SoilSettings_SVFlux is Nothing.
        ''' </summary>
        Public Sub Validate_WriteOptions(ByVal theSolver As GlobalSettings.SOLVER)

            If SoilSettings_SVFlux Is Nothing = False Then
                ' The lists should not be empty. Index (0) on an empty list throws
                ' ArgumentOutOfRangeException as soon as an existing object holds an option that
                ' is not in the list.
                Dim theWriteOptions_PermeabilityProperties As List(Of WRITEOPTION) = SoilSettings_SVFlux.GetWriteOptionsKUNSATEquation(theSolver)

                ' Contains is evaluated only when the object is non-null, because AndAlso
                ' short-circuits, so a missing permeability object never causes a null dereference
                ' here.
                If IsNothing(Me.SeepPermeabilityBC) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(Me.SeepPermeabilityBC.Write_Option) = False Then Me.SeepPermeabilityBC.Write_Option = theWriteOptions_PermeabilityProperties(0)

                If IsNothing(Me.SeepPermeabilityLeong) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(Me.SeepPermeabilityLeong.Write_Option) = False Then Me.SeepPermeabilityLeong.Write_Option = theWriteOptions_PermeabilityProperties(0)

                If IsNothing(Me.SeepPermeabilityMcamp) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(Me.SeepPermeabilityMcamp.Write_Option) = False Then Me.SeepPermeabilityMcamp.Write_Option = theWriteOptions_PermeabilityProperties(0)

                If IsNothing(Me.SeepPermeabilityCamp) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(Me.SeepPermeabilityCamp.Write_Option) = False Then Me.SeepPermeabilityCamp.Write_Option = theWriteOptions_PermeabilityProperties(0)

                If IsNothing(Me.SeepPermeabilityVG) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(Me.SeepPermeabilityVG.Write_Option) = False Then Me.SeepPermeabilityVG.Write_Option = theWriteOptions_PermeabilityProperties(0)

                If IsNothing(Me.SeepPermeabilityM) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(Me.SeepPermeabilityM.Write_Option) = False Then Me.SeepPermeabilityM.Write_Option = theWriteOptions_PermeabilityProperties(0)

                If IsNothing(Me.SeepPermeabilityFX) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(Me.SeepPermeabilityFX.Write_Option) = False Then Me.SeepPermeabilityFX.Write_Option = theWriteOptions_PermeabilityProperties(0)

                If IsNothing(Me.SeepPermeabilityG) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(Me.SeepPermeabilityG.Write_Option) = False Then Me.SeepPermeabilityG.Write_Option = theWriteOptions_PermeabilityProperties(0)

                If IsNothing(Me.SeepPermeabilityVu) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(Me.SeepPermeabilityVu.Write_Option) = False Then Me.SeepPermeabilityVu.Write_Option = theWriteOptions_PermeabilityProperties(0)

                If IsNothing(Me.SeepPermeabilityKunze) = False AndAlso theWriteOptions_PermeabilityProperties.Contains(Me.SeepPermeabilityKunze.Write_Option) = False Then Me.SeepPermeabilityKunze.Write_Option = theWriteOptions_PermeabilityProperties(0)


                Dim theWriteOptions_SOIL_PERMEABILITY_KSAT As List(Of WRITEOPTION) = SoilSettings_SVFlux.GetWriteOptionsKSATEquation(theSolver)

                ' The consolidation settings are validated against the saturated-permeability
                ' list, not the unsaturated one, and fall back to that list's first entry.
                If IsNothing(Me.SoilSettings_Seep_Consolidation) = False AndAlso theWriteOptions_SOIL_PERMEABILITY_KSAT.Contains(SoilSettings_Seep_Consolidation.Write_Option) = False Then Me.SoilSettings_Seep_Consolidation.Write_Option = theWriteOptions_SOIL_PERMEABILITY_KSAT(0)

                Dim theWriteOptions_SWCC As List(Of WRITEOPTION) = SoilSettings_SVFlux.GetWriteOptionsSWCCEquation(theSolver)

                ' SWCC equation objects use the SWCC list and its first entry as their fallback.
                If IsNothing(Me.SeepSoilBC) = False AndAlso theWriteOptions_SWCC.Contains(SeepSoilBC.Write_Option) = False Then Me.SeepSoilBC.Write_Option = theWriteOptions_SWCC(0)

                If IsNothing(Me.SeepSoilConstantFEHM) = False AndAlso theWriteOptions_SWCC.Contains(SeepSoilConstantFEHM.Write_Option) = False Then Me.SeepSoilConstantFEHM.Write_Option = theWriteOptions_SWCC(0)

                If IsNothing(Me.SeepSoilCoreyFEHM) = False AndAlso theWriteOptions_SWCC.Contains(SeepSoilCoreyFEHM.Write_Option) = False Then Me.SeepSoilCoreyFEHM.Write_Option = theWriteOptions_SWCC(0)

                If IsNothing(Me.SeepSoilFX) = False AndAlso theWriteOptions_SWCC.Contains(SeepSoilFX.Write_Option) = False Then Me.SeepSoilFX.Write_Option = theWriteOptions_SWCC(0)

                If IsNothing(Me.SeepSoilG) = False AndAlso theWriteOptions_SWCC.Contains(SeepSoilG.Write_Option) = False Then Me.SeepSoilG.Write_Option = theWriteOptions_SWCC(0)

                If IsNothing(Me.SeepSoilGF) = False AndAlso theWriteOptions_SWCC.Contains(SeepSoilGF.Write_Option) = False Then Me.SeepSoilGF.Write_Option = theWriteOptions_SWCC(0)

                If IsNothing(Me.SeepSoilLinFEHM) = False AndAlso theWriteOptions_SWCC.Contains(SeepSoilLinFEHM.Write_Option) = False Then Me.SeepSoilLinFEHM.Write_Option = theWriteOptions_SWCC(0)

                If IsNothing(Me.SeepSoilLinMinRlpFEHM) = False AndAlso theWriteOptions_SWCC.Contains(SeepSoilLinMinRlpFEHM.Write_Option) = False Then Me.SeepSoilLinMinRlpFEHM.Write_Option = theWriteOptions_SWCC(0)

                If IsNothing(Me.SeepSoilVG) = False AndAlso theWriteOptions_SWCC.Contains(SeepSoilVG.Write_Option) = False Then Me.SeepSoilVG.Write_Option = theWriteOptions_SWCC(0)

                If IsNothing(Me.SeepSoilVGM) = False AndAlso theWriteOptions_SWCC.Contains(SeepSoilVGM.Write_Option) = False Then Me.SeepSoilVGM.Write_Option = theWriteOptions_SWCC(0)

                If IsNothing(Me.SeepSoilVGFEHM) = False AndAlso theWriteOptions_SWCC.Contains(SeepSoilVGFEHM.Write_Option) = False Then Me.SeepSoilVGFEHM.Write_Option = theWriteOptions_SWCC(0)

                If IsNothing(Me.SeepSoilVGBFEHM) = False AndAlso theWriteOptions_SWCC.Contains(SeepSoilVGBFEHM.Write_Option) = False Then Me.SeepSoilVGBFEHM.Write_Option = theWriteOptions_SWCC(0)

                If IsNothing(Me.SeepSoilVU) = False AndAlso theWriteOptions_SWCC.Contains(SeepSoilVU.Write_Option) = False Then Me.SeepSoilVU.Write_Option = theWriteOptions_SWCC(0)
            End If


        End Sub
        ''' <summary>
        ''' Marks curve-fit errors as NaN when the soil data has no measurements of the matching
        ''' kind. It acts only when both SoilSettings_SVFlux and SoilData exist. Objects whose data
        ''' is present keep their existing Error values, since nothing here computes a new error.
        ''' </summary>
        Public Sub Validate_Error()
            If SoilSettings_SVFlux Is Nothing = False Then
                ' NaN compares unequal to every value, including itself, so code reading these
                ' errors must test with Double.IsNaN rather than an equality check.
                Dim theError As Double = System.Double.NaN


                '     Validate Hcond
                If IsNothing(Me.SoilData) = False Then

                    ' Without hydraulic conductivity data, each of the ten existing permeability
                    ' function objects gets a NaN error.
                    If Me.SoilData.HasHCData = False Then


                        If IsNothing(Me.SeepPermeabilityBC) = False Then Me.SeepPermeabilityBC.Error = theError

                        If IsNothing(Me.SeepPermeabilityLeong) = False Then Me.SeepPermeabilityLeong.Error = theError

                        If IsNothing(Me.SeepPermeabilityMcamp) = False Then Me.SeepPermeabilityMcamp.Error = theError

                        If IsNothing(Me.SeepPermeabilityCamp) = False Then Me.SeepPermeabilityCamp.Error = theError

                        If IsNothing(Me.SeepPermeabilityVG) = False Then Me.SeepPermeabilityVG.Error = theError

                        If IsNothing(Me.SeepPermeabilityM) = False Then Me.SeepPermeabilityM.Error = theError

                        If IsNothing(Me.SeepPermeabilityFX) = False Then Me.SeepPermeabilityFX.Error = theError

                        If IsNothing(Me.SeepPermeabilityG) = False Then Me.SeepPermeabilityG.Error = theError

                        If IsNothing(Me.SeepPermeabilityVu) = False Then Me.SeepPermeabilityVu.Error = theError

                        If IsNothing(Me.SeepPermeabilityKunze) = False Then Me.SeepPermeabilityKunze.Error = theError

                    End If

                    ' Without SWCC data, only six SWCC objects are set: BC, FX, G, GF, VG and VGM.
                    ' The FEHM-named objects and SeepSoilVU keep whatever error they held.
                    If Me.SoilData.HasSWCCData = False Then
                        If IsNothing(Me.SeepSoilBC) = False Then Me.SeepSoilBC.error = theError

                        If IsNothing(Me.SeepSoilFX) = False Then Me.SeepSoilFX.error = theError

                        If IsNothing(Me.SeepSoilG) = False Then Me.SeepSoilG.error = theError

                        If IsNothing(Me.SeepSoilGF) = False Then Me.SeepSoilGF.error = theError

                        If IsNothing(Me.SeepSoilVG) = False Then Me.SeepSoilVG.error = theError

                        If IsNothing(Me.SeepSoilVGM) = False Then Me.SeepSoilVGM.error = theError

                    End If

                End If
            End If

        End Sub
#End Region

    End Class

End Namespace
