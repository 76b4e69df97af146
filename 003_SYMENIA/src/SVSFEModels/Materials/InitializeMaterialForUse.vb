' Fills in default settings on soil material objects through the Visitor interface. A caller
' builds one instance with the chosen software set, unit system, time unit and, optionally, the
' OneSoil being prepared, then passes each material object to Visit. Visit checks the runtime type
' of its argument against a fixed list and forwards it to the matching typed method. Of the typed
' methods, only VisitSoilSVFlux writes anything: it picks the SVFlux default material type from
' the software set and the OneSoil's model type, and the default Mv and transition width from the
' unit system. The fields are set only in constructors, so one instance applies the same settings
' to every object it visits.
Imports SYMENIA.SVSFEModels.Materials.SVFlux.Permeability
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCC
Imports SYMENIA.SVSFEModels.Materials.SVSolid


Namespace SVSFEModels.Materials
    ''' <summary>
    ''' Serializing an instance also serializes the OneSoil held in _material, so that type must be
    ''' serializable for this to succeed.
    ''' </summary>
    <Serializable()>
    Public Class InitializeMaterialForUse
        Implements Visitor

        ''' <summary>
        ''' Software set that VisitSoilSVFlux searches for SVSOLID. It starts empty, so an instance
        ''' made with the parameterless constructor always yields UNSATURATED.
        ''' </summary>
        Private _apps As New List(Of GlobalSettings.SYMENIA_SOFTWARE)
        ''' <summary>
        ''' Only IMPERIAL is tested anywhere. METRIC and any other unit type take the non-imperial
        ''' defaults.
        ''' </summary>
        Private _unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC
        Private _timeUnit As String = "s"
        ''' <summary>
        ''' Optional. When it is Nothing and SVSOLID is in the software set, VisitSoilSVFlux falls
        ''' back to CONSOLIDATION without reading any model type.
        ''' </summary>
        Private _material As OneSoil = Nothing

        ''' <summary>
        ''' Keeps every field default: no software, METRIC, "s" and no material. Visiting a
        ''' SOIL_SVFLUX then sets UNSATURATED with the metric Mv and transition width.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Each element of apps is converted to SYMENIA_SOFTWARE as it is added, so the list must
        ''' hold only such values. Passing Nothing for apps throws.
        ''' </summary>
        Public Sub New(apps As ArrayList, unitType As GeneralDEF.UNIT_TYPE, timeUnit As String)
            For Each key In apps
                _apps.Add(key)
            Next
            _unitType = unitType
            _timeUnit = timeUnit
        End Sub

        ''' <summary>
        ''' AddRange copies the enum values into _apps, so later changes to the caller's list do not
        ''' affect this visitor. Passing Nothing throws.
        ''' </summary>
        Public Sub New(apps As List(Of GlobalSettings.SYMENIA_SOFTWARE), unitType As GeneralDEF.UNIT_TYPE, timeUnit As String)
            _apps.AddRange(apps)
            _unitType = unitType
            _timeUnit = timeUnit
        End Sub

        ''' <summary>
        ''' Same as the first ArrayList constructor but also keeps material. Only the reference is
        ''' stored, so VisitSoilSVFlux reads the OneSoil's model type as it is at visit time, not at
        ''' construction.
        ''' </summary>
        Public Sub New(apps As ArrayList, unitType As GeneralDEF.UNIT_TYPE, timeUnit As String, material As OneSoil)
            For Each key In apps
                _apps.Add(key)
            Next
            _unitType = unitType
            _timeUnit = timeUnit
            _material = material
        End Sub
        ''' <summary>
        ''' List form of the constructor with a material. Its elements are copied as in the
        ''' three-argument List constructor, and the material reference is kept as in the ArrayList
        ''' form.
        ''' </summary>
        Public Sub New(apps As List(Of GlobalSettings.SYMENIA_SOFTWARE), unitType As GeneralDEF.UNIT_TYPE, timeUnit As String, material As OneSoil)
            _apps.AddRange(apps)
            _unitType = unitType
            _timeUnit = timeUnit
            _material = material
        End Sub

        ''' <summary>
        ''' Each test compares the exact runtime type with Is, so a subclass of a listed type
        ''' matches nothing and is silently ignored, as is any unlisted type. Passing Nothing fails
        ''' on o.GetType before any branch. Because o is typed Object, each call relies on an
        ''' implicit late-bound conversion to the typed method's parameter.
        ''' </summary>
        Public Sub Visit(o As Object) Implements Visitor.Visit
            If o.GetType Is GetType(OneSoil) Then
                VisitOneSoil(o)
            ElseIf o.GetType Is GetType(Soil_Data) Then
                VisitSoilData(o)
            ElseIf o.GetType Is GetType(SOIL_GENERAL) Then
                VisitSoilGeneral(o)
            ElseIf o.GetType Is GetType(SVFlux.SOIL_SVFLUX) Then
                VisitSoilSVFlux(o)
            ElseIf o.GetType Is GetType(SVSolid.SOIL_SVSOLID) Then
                VisitSoilSVSolid(o)
            ElseIf o.GetType Is GetType(SVHeat.SOIL_SVHEAT) Then
                VisitSoilSVHeat(o)
            ElseIf o.GetType Is GetType(SVChem.SOIL_CHEMFLUX) Then
                VisitSoilChemFlux(o)
            ElseIf o.GetType Is GetType(SVAirFlow.SOIL_AIRFLOW) Then
                VisitSoilSVAirFlow(o)
            ElseIf o.GetType Is GetType(EvneRa.Common.Slope_Soil) Then
                VisitSoilEvneRa(o)
            ElseIf o.GetType Is GetType(SOIL_SD_ALE) Then
                VisitSoilSVSolidALE(o)
            ElseIf o.GetType Is GetType(SOIL_SD_H) Then
                VisitSoilSVSolidH(o)
            ElseIf o.GetType Is GetType(SOIL_SD_LE) Then
                VisitSoilSVSolidLE(o)
            ElseIf o.GetType Is GetType(SOIL_SD_NE) Then
                VisitSoilSVSolidNE(o)
            ElseIf o.GetType Is GetType(SOIL_SD_Power_Equation) Then
                VisitSoilSVSolidPower(o)
            ElseIf o.GetType Is GetType(SOIL_SD_Logarithmic_Function) Then
                VisitSoilSVSolidLog(o)
            ElseIf o.GetType Is GetType(SOIL_SD_VM) Then
                VisitSoilSVSolidVM(o)
            ElseIf o.GetType Is GetType(SOIL_SD_MC) Then
                VisitSoilSVSolidMC(o)
            ElseIf o.GetType Is GetType(SOIL_SD_DP) Then
                VisitSoilSVSolidDP(o)
            ElseIf o.GetType Is GetType(SOIL_SD_WB) Then
                VisitSoilSVSolidWB(o)
            ElseIf o.GetType Is GetType(SOIL_SD_EPF) Then
                VisitSoilSVSolidEPF(o)
            ElseIf o.GetType Is GetType(SOIL_SD_NEG) Then
                VisitSoilSVSolidNEG(o)
            ElseIf o.GetType Is GetType(SOIL_SD_NEV) Then
                VisitSoilSVSolidNEV(o)
            ElseIf o.GetType Is GetType(SEEP_PERMEABILITY_BC) Then
                VisitSeepPermeabilityBC(o)
            ElseIf o.GetType Is GetType(SEEP_PERMEABILITY_LEONG) Then
                VisitSeepPermeabilityLeong(o)
            ElseIf o.GetType Is GetType(SEEP_PERMEABILITY_MCAMP) Then
                VisitSeepPermeabilityMcamp(o)
            ElseIf o.GetType Is GetType(SEEP_PERMEABILITY_CAMP) Then
                VisitSeepPermeabilityCamp(o)
            ElseIf o.GetType Is GetType(SEEP_PERMEABILITY_VG) Then
                VisitSeepPermeabilityVG(o)
            ElseIf o.GetType Is GetType(SEEP_PERMEABILITY_M) Then
                VisitSeepPermeabilityM(o)
            ElseIf o.GetType Is GetType(SEEP_PERMEABILITY_FX) Then
                VisitSeepPermeabilityFX(o)
            ElseIf o.GetType Is GetType(SEEP_PERMEABILITY_G) Then
                VisitSeepPermeabilityG(o)
            ElseIf o.GetType Is GetType(SEEP_PERMEABILITY_F2PMethod) Then
                VisitSeepPermeabilityF2PM(o)
            ElseIf o.GetType Is GetType(SEEP_PERMEABILITY_VU) Then
                VisitSeepPermeabilityVU(o)
            ElseIf o.GetType Is GetType(SEEP_PERMEABILITY_KUNZE) Then
                VisitSeepPermeabilityKUNZE(o)
            ElseIf o.GetType Is GetType(SEEP_SATURATED_K) Then
                VisitSeepSaturatedK(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_BC) Then
                VisitSeepSoilBC(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_CONSTANT_FEHM) Then
                VisitSeepSoilConstantFehm(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_COREY_FEHM) Then
                VisitSeepSoilCoreyFehm(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_FX) Then
                VisitSeepSoilFX(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_FB) Then
                VisitSeepSoilFB(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_G) Then
                VisitSeepSoilG(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_GF) Then
                VisitSeepSoilGF(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_LINEAR) Then
                VisitSeepSoilL(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_LIN_FEHM) Then
                VisitSeepSoilLinFehm(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_LIN_MIN_RLP_FEHM) Then
                VisitSeepSoilLinMinRlpFehm(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_VG) Then
                VisitSeepSoilVG(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_VGM) Then
                VisitSeepSoilVGM(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_VG_FEHM) Then
                VisitSeepSoilVGFehm(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_VGB_FEHM) Then
                VisitSeepSoilVGBFehm(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_F2PMethod) Then
                VisitSeepSoilF2PM(o)
            ElseIf o.GetType Is GetType(SEEP_SOIL_VU) Then
                VisitSeepSoilVU(o)
            ElseIf o.GetType Is GetType(SVFlux.SOIL_SEEP_UNSATURATED) Then
                VisitSeepSoilUnsat(o)
            ElseIf o.GetType Is GetType(SVFlux.SOIL_SEEP_SATURATED) Then
                VisitSeepSoilSat(o)
            ElseIf o.GetType Is GetType(SVFlux.SOIL_SEEP_CONSOLIDATION) Then
                VisitSeepSoilConsol(o)
            End If
        End Sub

        ''' <summary>
        ''' Visit handles only the object it is given and does not walk into a OneSoil or Soil_Data.
        ''' Nested material objects are initialised only if the caller passes each one to Visit
        ''' itself.
        ''' </summary>
        Public Sub VisitOneSoil(o As OneSoil)

        End Sub

        Public Sub VisitSoilData(o As Soil_Data)

        End Sub

        Public Sub VisitSoilGeneral(o As SOIL_GENERAL)

        End Sub

        ''' <summary>
        ''' Two independent choices are made. The material type depends on SVSOLID and the model
        ''' type, and the Mv and transition width depend only on _unitType. For example, SVSOLID
        ''' present with a NE_VU material gives UNSAT_CONSOLIDATION, and with IMPERIAL units the
        ''' values are 0.0000000479 and 0.000957.
        ''' </summary>
        Public Sub VisitSoilSVFlux(o As SVFlux.SOIL_SVFLUX)
            ' Presence of SVSOLID anywhere in _apps decides between the consolidation types and
            ' UNSATURATED. Other entries in the set do not change the result.
            If _apps.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID) Then
                If _material IsNot Nothing Then
                    ' Exactly three model types, NE_GITIRANA, NE_VU and SIMPLECONSOLIDATION, lead
                    ' to UNSAT_CONSOLIDATION. Every other model type of a present material gets
                    ' CONSOLIDATION.
                    If _material.SoilModelType = SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.NE_GITIRANA OrElse _material.SoilModelType = SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.NE_VU OrElse _material.SoilModelType = SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.SIMPLECONSOLIDATION Then
                        o.DefaultMaterialType = SVFlux.SEEP_MATERIAL_TYPE.UNSAT_CONSOLIDATION
                    Else
                        o.DefaultMaterialType = SVFlux.SEEP_MATERIAL_TYPE.CONSOLIDATION
                    End If
                Else
                    o.DefaultMaterialType = SVFlux.SEEP_MATERIAL_TYPE.CONSOLIDATION
                End If
            Else
                ' Without SVSOLID, _material is never read, so a supplied OneSoil has no effect on
                ' the material type.
                o.DefaultMaterialType = SVFlux.SEEP_MATERIAL_TYPE.UNSATURATED
            End If
            ' Both defaults are overwritten on every visit, so visiting the same object twice with
            ' different visitors leaves the second visitor's values.
            If _unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                o.DefaultMv = 0.0000000479
                o.DefaultTransitionWidth = 0.000957
            Else
                o.DefaultMv = 0.0000001
                o.DefaultTransitionWidth = 0.02
            End If
        End Sub

        Public Sub VisitSoilSVSolid(o As SVSolid.SOIL_SVSOLID)

        End Sub

        Public Sub VisitSoilSVHeat(o As SVHeat.SOIL_SVHEAT)

        End Sub

        Public Sub VisitSoilChemFlux(o As SVChem.SOIL_CHEMFLUX)

        End Sub

        Public Sub VisitSoilSVAirFlow(o As SVAirFlow.SOIL_AIRFLOW)

        End Sub

        Public Sub VisitSoilEvneRa(o As EvneRa.Common.Slope_Soil)

        End Sub

        Public Sub VisitSoilSVSolidALE(o As SOIL_SD_ALE)

        End Sub

        Public Sub VisitSoilSVSolidH(o As SOIL_SD_H)

        End Sub

        Public Sub VisitSoilSVSolidLE(o As SOIL_SD_LE)

        End Sub

        Public Sub VisitSoilSVSolidNE(o As SOIL_SD_NE)

        End Sub

        Public Sub VisitSoilSVSolidPower(o As SOIL_SD_Power_Equation)

        End Sub

        Public Sub VisitSoilSVSolidLog(o As SOIL_SD_Logarithmic_Function)

        End Sub

        Public Sub VisitSoilSVSolidVM(o As SOIL_SD_VM)

        End Sub

        Public Sub VisitSoilSVSolidMC(o As SOIL_SD_MC)

        End Sub

        Public Sub VisitSoilSVSolidDP(o As SOIL_SD_DP)

        End Sub

        Public Sub VisitSoilSVSolidWB(o As SOIL_SD_WB)

        End Sub

        Public Sub VisitSoilSVSolidEPF(o As SOIL_SD_EPF)

        End Sub


        Public Sub VisitSoilSVSolidNEG(o As SOIL_SD_NEG)

        End Sub

        Public Sub VisitSoilSVSolidNEV(o As SOIL_SD_NEV)

        End Sub

        Public Sub VisitSeepPermeabilityBC(o As SEEP_PERMEABILITY_BC)

        End Sub

        Public Sub VisitSeepPermeabilityLeong(o As SEEP_PERMEABILITY_LEONG)

        End Sub

        Public Sub VisitSeepPermeabilityMcamp(o As SEEP_PERMEABILITY_MCAMP)

        End Sub

        Public Sub VisitSeepPermeabilityCamp(o As SEEP_PERMEABILITY_CAMP)

        End Sub

        Public Sub VisitSeepPermeabilityVG(o As SEEP_PERMEABILITY_VG)

        End Sub

        Public Sub VisitSeepPermeabilityM(o As SEEP_PERMEABILITY_M)

        End Sub

        Public Sub VisitSeepPermeabilityFX(o As SEEP_PERMEABILITY_FX)

        End Sub

        Public Sub VisitSeepPermeabilityG(o As SEEP_PERMEABILITY_G)

        End Sub

        Public Sub VisitSeepPermeabilityF2PM(o As SEEP_PERMEABILITY_F2PMethod)

        End Sub

        Public Sub VisitSeepPermeabilityVU(o As SEEP_PERMEABILITY_VU)

        End Sub

        Public Sub VisitSeepPermeabilityKUNZE(o As SEEP_PERMEABILITY_KUNZE)

        End Sub
        Public Sub VisitSeepSaturatedK(o As SEEP_SATURATED_K)

        End Sub

        Public Sub VisitSeepSoilBC(o As SEEP_SOIL_BC)

        End Sub

        Public Sub VisitSeepSoilConstantFehm(o As SEEP_SOIL_CONSTANT_FEHM)

        End Sub

        Public Sub VisitSeepSoilCoreyFehm(o As SEEP_SOIL_COREY_FEHM)

        End Sub

        Public Sub VisitSeepSoilFX(o As SEEP_SOIL_FX)

        End Sub

        Public Sub VisitSeepSoilFB(o As SEEP_SOIL_FB)

        End Sub

        Public Sub VisitSeepSoilG(o As SEEP_SOIL_G)

        End Sub

        Public Sub VisitSeepSoilGF(o As SEEP_SOIL_GF)

        End Sub

        Public Sub VisitSeepSoilL(o As SEEP_SOIL_LINEAR)

        End Sub

        Public Sub VisitSeepSoilLinFehm(o As SEEP_SOIL_LIN_FEHM)

        End Sub

        Public Sub VisitSeepSoilLinMinRlpFehm(o As SEEP_SOIL_LIN_MIN_RLP_FEHM)

        End Sub

        Public Sub VisitSeepSoilVG(o As SEEP_SOIL_VG)

        End Sub

        Public Sub VisitSeepSoilVGM(o As SEEP_SOIL_VGM)

        End Sub

        Public Sub VisitSeepSoilVGFehm(o As SEEP_SOIL_VG_FEHM)

        End Sub

        Public Sub VisitSeepSoilVGBFehm(o As SEEP_SOIL_VGB_FEHM)

        End Sub

        Public Sub VisitSeepSoilF2PM(o As SEEP_SOIL_F2PMethod)

        End Sub

        Public Sub VisitSeepSoilVU(o As SEEP_SOIL_VU)

        End Sub

        ''' <summary>
        ''' These three seep types are dispatched separately from SOIL_SVFLUX. Setting
        ''' DefaultMaterialType on a SOIL_SVFLUX does not visit or change any of them.
        ''' </summary>
        Public Sub VisitSeepSoilUnsat(o As SVFlux.SOIL_SEEP_UNSATURATED)

        End Sub

        Public Sub VisitSeepSoilSat(o As SVFlux.SOIL_SEEP_SATURATED)

        End Sub

        Public Sub VisitSeepSoilConsol(o As SVFlux.SOIL_SEEP_CONSOLIDATION)

        End Sub

    End Class
End Namespace
