Namespace My.Resources

    Partial Friend Class SVCStrings

        Friend Shared ReadOnly Property TR_FinewaterratioFWR() As String
            Get
                Return ResourceManager.GetString("TR_FinewaterratioFWR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Finish() As String
            Get
                Return ResourceManager.GetString("TR_Finish", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_firstname() As String
            Get
                Return ResourceManager.GetString("TR_firstname", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FitmwAtSaturationSuction() As String
            Get
                Return ResourceManager.GetString("TR_FitmwAtSaturationSuction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FittingMethod() As String
            Get
                Return ResourceManager.GetString("TR_FittingMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Fittingsoilparameterk() As String
            Get
                Return ResourceManager.GetString("TR_Fittingsoilparameterk", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FitVWCAtSaturationSuction() As String
            Get
                Return ResourceManager.GetString("TR_FitVWCAtSaturationSuction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Fixed() As String
            Get
                Return ResourceManager.GetString("TR_Fixed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FixedElevationin2DatXCoordAcumesh1D() As String
            Get
                Return ResourceManager.GetString("TR_FixedElevationin2DatXCoordAcumesh1D", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FixedFrostDepth() As String
            Get
                Return ResourceManager.GetString("TR_FixedFrostDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FixedX() As String
            Get
                Return ResourceManager.GetString("TR_FixedX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FixedY() As String
            Get
                Return ResourceManager.GetString("TR_FixedY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FixedZ() As String
            Get
                Return ResourceManager.GetString("TR_FixedZ", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FlexPDEAuthorizationDoesNotMatchRenleLor() As String
            Get
                Return ResourceManager.GetString("TR_FlexPDEAuthorizationDoesNotMatchRenleLor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FlexPDEGraphSettings() As String
            Get
                Return ResourceManager.GetString("TR_FlexPDEGraphSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FlexPDENetworkSettings() As String
            Get
                Return ResourceManager.GetString("TR_FlexPDENetworkSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FlexPDEOptions() As String
            Get
                Return ResourceManager.GetString("TR_FlexPDEOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FlexPDEPlotManager() As String
            Get
                Return ResourceManager.GetString("TR_FlexPDEPlotManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FlexPDEPlotProperties() As String
            Get
                Return ResourceManager.GetString("TR_FlexPDEPlotProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FlexPDEPlotSettings() As String
            Get
                Return ResourceManager.GetString("TR_FlexPDEPlotSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FlexPDEPreview() As String
            Get
                Return ResourceManager.GetString("TR_FlexPDEPreview", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FlexPDEReportSettings() As String
            Get
                Return ResourceManager.GetString("TR_FlexPDEReportSettings", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FlexPDERenleLorLicensingMatchWarning() As String
            Get
                Return ResourceManager.GetString("TR_FlexPDERenleLorLicensingMatchWarning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FlowLiquefaction() As String
            Get
                Return ResourceManager.GetString("TR_FlowLiquefaction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FluxEquationBuilder() As String
            Get
                Return ResourceManager.GetString("TR_FluxEquationBuilder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FluxSection_param1_PassesThroughVoidSpace() As String
            Get
                Return ResourceManager.GetString("TR_FluxSection{param1}PassesThroughVoidSpace", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FluxSectionLinePassesThroughVoidSpace() As String
            Get
                Return ResourceManager.GetString("TR_FluxSectionLinePassesThroughVoidSpace", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FluxSectionLineStroke() As String
            Get
                Return ResourceManager.GetString("TR_FluxSectionLineStroke", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FluxSectionProperties() As String
            Get
                Return ResourceManager.GetString("TR_FluxSectionProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FluxsectionwasfoundtobebothinternalandexternalPleasesplitintoseparatefluxsections() As String
            Get
                Return ResourceManager.GetString("TR_FluxsectionwasfoundtobebothinternalandexternalPleasesplitintoseparatefluxsections", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Folder_param1_AlreadyExists() As String
            Get
                Return ResourceManager.GetString("TR_Folder{param1}AlreadyExists", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Folder_param1_AlreadyExistsInTheManager() As String
            Get
                Return ResourceManager.GetString("TR_Folder{param1}AlreadyExistsInTheManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Folder_s_ToBeDeleted() As String
            Get
                Return ResourceManager.GetString("TR_Folder(s)ToBeDeleted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Font() As String
            Get
                Return ResourceManager.GetString("TR_Font", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FontColor() As String
            Get
                Return ResourceManager.GetString("TR_FontColor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FontFace() As String
            Get
                Return ResourceManager.GetString("TR_FontFace", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FontStyle() As String
            Get
                Return ResourceManager.GetString("TR_FontStyle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ForAdditionalDetailsThereIsALogFileLocatedAt() As String
            Get
                Return ResourceManager.GetString("TR_ForAdditionalDetailsThereIsALogFileLocatedAt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ForceAngle() As String
            Get
                Return ResourceManager.GetString("TR_ForceAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ForceCheckNow() As String
            Get
                Return ResourceManager.GetString("TR_ForceCheckNow", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ForceOrientation() As String
            Get
                Return ResourceManager.GetString("TR_ForceOrientation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ForcesAlongSupports() As String
            Get
                Return ResourceManager.GetString("TR_ForcesAlongSupports", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ForceX() As String
            Get
                Return ResourceManager.GetString("TR_ForceX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ForceY() As String
            Get
                Return ResourceManager.GetString("TR_ForceY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ForceZ() As String
            Get
                Return ResourceManager.GetString("TR_ForceZ", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ForCoupledSlopeStabilityOnly() As String
            Get
                Return ResourceManager.GetString("TR_ForCoupledSlopeStabilityOnly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ForEachDayDurationMustBeLessThan24MinusStartTime() As String
            Get
                Return ResourceManager.GetString("TR_ForEachDayDurationMustBeLessThan24MinusStartTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ForGlobalIntensityOptionTimeMustBeAnInteger() As String
            Get
                Return ResourceManager.GetString("TR_ForGlobalIntensityOptionTimeMustBeAnInteger", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Format() As String
            Get
                Return ResourceManager.GetString("TR_Format", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FormatArtArc() As String
            Get
                Return ResourceManager.GetString("TR_FormatArtArc", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FormatArtDot() As String
            Get
                Return ResourceManager.GetString("TR_FormatArtDot", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FormatArtImage() As String
            Get
                Return ResourceManager.GetString("TR_FormatArtImage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FormatArtLine() As String
            Get
                Return ResourceManager.GetString("TR_FormatArtLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FormatArtPolygon() As String
            Get
                Return ResourceManager.GetString("TR_FormatArtPolygon", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FormatArtText() As String
            Get
                Return ResourceManager.GetString("TR_FormatArtText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FormatAxis() As String
            Get
                Return ResourceManager.GetString("TR_FormatAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FormationEndTime() As String
            Get
                Return ResourceManager.GetString("TR_FormationEndTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FormatRAxis() As String
            Get
                Return ResourceManager.GetString("TR_FormatRAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FormatTimeLegend() As String
            Get
                Return ResourceManager.GetString("TR_FormatTimeLegend", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FormatXAxis() As String
            Get
                Return ResourceManager.GetString("TR_FormatXAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FormatYAxis() As String
            Get
                Return ResourceManager.GetString("TR_FormatYAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FormatZAxis() As String
            Get
                Return ResourceManager.GetString("TR_FormatZAxis", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ForSlopeStability3DOnly() As String
            Get
                Return ResourceManager.GetString("TR_ForSlopeStability3DOnly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ForSoluteType() As String
            Get
                Return ResourceManager.GetString("TR_ForSoluteType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_ForwardReactionRate() As String
            Get
                Return ResourceManager.GetString("TR_ForwardReactionRate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FOSVsLamda() As String
            Get
                Return ResourceManager.GetString("TR_FOSVsLamda", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FOSymeniaSlidingDirectionAngle() As String
            Get
                Return ResourceManager.GetString("TR_FOSymeniaSlidingDirectionAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FOSymeniaStage() As String
            Get
                Return ResourceManager.GetString("TR_FOSymeniaStage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FOSymeniaTime() As String
            Get
                Return ResourceManager.GetString("TR_FOSymeniaTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FOSymeniaTrial() As String
            Get
                Return ResourceManager.GetString("TR_FOSymeniaTrial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FoundInvalidPDEScriptName_param1_() As String
            Get
                Return ResourceManager.GetString("TR_FoundInvalidPDEScriptName{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FractureDensity() As String
            Get
                Return ResourceManager.GetString("TR_FractureDensity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FractureHydraulicConductivity() As String
            Get
                Return ResourceManager.GetString("TR_FractureHydraulicConductivity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FractureKyRatio() As String
            Get
                Return ResourceManager.GetString("TR_FractureKyRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FractureKzRatio() As String
            Get
                Return ResourceManager.GetString("TR_FractureKzRatio", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FractureMaterial() As String
            Get
                Return ResourceManager.GetString("TR_FractureMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FracturePermeability() As String
            Get
                Return ResourceManager.GetString("TR_FracturePermeability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FracturePorosity() As String
            Get
                Return ResourceManager.GetString("TR_FracturePorosity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FractureVolumeFraction() As String
            Get
                Return ResourceManager.GetString("TR_FractureVolumeFraction", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FreezingFront() As String
            Get
                Return ResourceManager.GetString("TR_FreezingFront", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FreezingFrontLine() As String
            Get
                Return ResourceManager.GetString("TR_FreezingFrontLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FreezingThawingFronts() As String
            Get
                Return ResourceManager.GetString("TR_FreezingThawingFronts", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Frequency() As String
            Get
                Return ResourceManager.GetString("TR_Frequency", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrictionAngle() As String
            Get
                Return ResourceManager.GetString("TR_FrictionAngle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrictionAngleDeg() As String
            Get
                Return ResourceManager.GetString("TR_FrictionAngleDeg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrictionAngleforUnsaturatedMaterial() As String
            Get
                Return ResourceManager.GetString("TR_FrictionAngleforUnsaturatedMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrictionAnglephi() As String
            Get
                Return ResourceManager.GetString("TR_FrictionAnglephi", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrictionAnglephib() As String
            Get
                Return ResourceManager.GetString("TR_FrictionAnglephib", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrictionAnglephih() As String
            Get
                Return ResourceManager.GetString("TR_FrictionAnglephih", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrictionAnglephiOne() As String
            Get
                Return ResourceManager.GetString("TR_FrictionAnglephiOne", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrictionAnglephiT() As String
            Get
                Return ResourceManager.GetString("TR_FrictionAnglephiT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrictionAnglephiTwo() As String
            Get
                Return ResourceManager.GetString("TR_FrictionAnglephiTwo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrictionAnglephiv() As String
            Get
                Return ResourceManager.GetString("TR_FrictionAnglephiv", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_From() As String
            Get
                Return ResourceManager.GetString("TR_From", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FromACUMESHResultsDATFile() As String
            Get
                Return ResourceManager.GetString("TR_FromACUMESHResultsDATFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FromCrossSectionalData() As String
            Get
                Return ResourceManager.GetString("TR_FromCrossSectionalData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FromData() As String
            Get
                Return ResourceManager.GetString("TR_FromData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FromExcel() As String
            Get
                Return ResourceManager.GetString("TR_FromExcel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FromFile() As String
            Get
                Return ResourceManager.GetString("TR_FromFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FromGSIModel() As String
            Get
                Return ResourceManager.GetString("TR_FromGSIModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FromSurface_param1_ToSurface_param2_() As String
            Get
                Return ResourceManager.GetString("TR_FromSurface{param1}ToSurface{param2}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FRONTCanOnlyBeAppliedOnce() As String
            Get
                Return ResourceManager.GetString("TR_FRONTCanOnlyBeAppliedOnce", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrostDepth() As String
            Get
                Return ResourceManager.GetString("TR_FrostDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrostDepthData() As String
            Get
                Return ResourceManager.GetString("TR_FrostDepthData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrostDepthOptions() As String
            Get
                Return ResourceManager.GetString("TR_FrostDepthOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrozenMaterial() As String
            Get
                Return ResourceManager.GetString("TR_FrozenMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FrozenVHCEqualsUnfrozenVHC() As String
            Get
                Return ResourceManager.GetString("TR_FrozenVHCEqualsUnfrozenVHC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FullModel() As String
            Get
                Return ResourceManager.GetString("TR_FullModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_fullname() As String
            Get
                Return ResourceManager.GetString("TR_fullname", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_FullySpecifiedWedgeSlidingSurface() As String
            Get
                Return ResourceManager.GetString("TR_FullySpecifiedWedgeSlidingSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GardnerResidualVWC() As String
            Get
                Return ResourceManager.GetString("TR_GardnerResidualVWC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GasDaoAir() As String
            Get
                Return ResourceManager.GetString("TR_GasDaoAir", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GasDecay() As String
            Get
                Return ResourceManager.GetString("TR_GasDecay", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GasDiffCoeffMethod() As String
            Get
                Return ResourceManager.GetString("TR_GasDiffCoeffMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GasDiffusion() As String
            Get
                Return ResourceManager.GetString("TR_GasDiffusion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GasDwoWater() As String
            Get
                Return ResourceManager.GetString("TR_GasDwoWater", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Gaseous() As String
            Get
                Return ResourceManager.GetString("TR_Gaseous", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GaseousConcentration() As String
            Get
                Return ResourceManager.GetString("TR_GaseousConcentration", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GaseousReactionRate() As String
            Get
                Return ResourceManager.GetString("TR_GaseousReactionRate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GasHenryCoeff() As String
            Get
                Return ResourceManager.GetString("TR_GasHenryCoeff", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_General() As String
            Get
                Return ResourceManager.GetString("TR_General", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GeneralInfo() As String
            Get
                Return ResourceManager.GetString("TR_GeneralInfo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GeneralMessages() As String
            Get
                Return ResourceManager.GetString("TR_GeneralMessages", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GeneralModelingSteps() As String
            Get
                Return ResourceManager.GetString("TR_GeneralModelingSteps", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GeneralSlidingSurface() As String
            Get
                Return ResourceManager.GetString("TR_GeneralSlidingSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GeneralSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_GeneralSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Generate() As String
            Get
                Return ResourceManager.GetString("TR_Generate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GenerateAutomationScripts() As String
            Get
                Return ResourceManager.GetString("TR_GenerateAutomationScripts", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GenerateDepositionalSurfaces() As String
            Get
                Return ResourceManager.GetString("TR_GenerateDepositionalSurfaces", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GenerateFluxSection_s_AlongSelectedSliceDirection() As String
            Get
                Return ResourceManager.GetString("TR_GenerateFluxSection(s)AlongSelectedSliceDirection", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GenerateLayers() As String
            Get
                Return ResourceManager.GetString("TR_GenerateLayers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GenerateModel() As String
            Get
                Return ResourceManager.GetString("TR_GenerateModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GeneratePython() As String
            Get
                Return ResourceManager.GetString("TR_GeneratePython", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GeneratesExcessPorePressure() As String
            Get
                Return ResourceManager.GetString("TR_GeneratesExcessPorePressure", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GenerateUniformSupports() As String
            Get
                Return ResourceManager.GetString("TR_GenerateUniformSupports", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Generatingmesh() As String
            Get
                Return ResourceManager.GetString("TR_Generatingmesh", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GeneratingResult() As String
            Get
                Return ResourceManager.GetString("TR_GeneratingResult", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GenLayeredModel() As String
            Get
                Return ResourceManager.GetString("TR_GenLayeredModel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GenuchtenResidualVWC() As String
            Get
                Return ResourceManager.GetString("TR_GenuchtenResidualVWC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Geomembranek0() As String
            Get
                Return ResourceManager.GetString("TR_Geomembranek0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Geometry() As String
            Get
                Return ResourceManager.GetString("TR_Geometry", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GeometryHasNotBeenDefinedOnThisRegion() As String
            Get
                Return ResourceManager.GetString("TR_GeometryHasNotBeenDefinedOnThisRegion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GeometryMustBePresentOnAtLeast1Region() As String
            Get
                Return ResourceManager.GetString("TR_GeometryMustBePresentOnAtLeast1Region", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GeotechnicalSELECT() As String
            Get
                Return ResourceManager.GetString("TR_GeotechnicalSELECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GetBrooksCoreyFitParameters() As String
            Get
                Return ResourceManager.GetString("TR_GetBrooksCoreyFitParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GettingStarted() As String
            Get
                Return ResourceManager.GetString("TR_GettingStarted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Global() As String
            Get
                Return ResourceManager.GetString("TR_Global", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Globalorregionalmeshspacingcannotbesetifwellsortunnelsareincluded() As String
            Get
                Return ResourceManager.GetString("TR_Globalorregionalmeshspacingcannotbesetifwellsortunnelsareincluded", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GradientDepth() As String
            Get
                Return ResourceManager.GetString("TR_GradientDepth", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GradOfTemperature() As String
            Get
                Return ResourceManager.GetString("TR_GradOfTemperature", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Grainsize() As String
            Get
                Return ResourceManager.GetString("TR_Grainsize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GrainSizeData() As String
            Get
                Return ResourceManager.GetString("TR_GrainSizeData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GrainSizeDistribution() As String
            Get
                Return ResourceManager.GetString("TR_GrainSizeDistribution", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GrainsizePercentage() As String
            Get
                Return ResourceManager.GetString("TR_GrainsizePercentage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Graph() As String
            Get
                Return ResourceManager.GetString("TR_Graph", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GraphCreation() As String
            Get
                Return ResourceManager.GetString("TR_GraphCreation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GraphGrainSize() As String
            Get
                Return ResourceManager.GetString("TR_GraphGrainSize", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GraphGrainsizeFiner() As String
            Get
                Return ResourceManager.GetString("TR_GraphGrainsizeFiner", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Graphk() As String
            Get
                Return ResourceManager.GetString("TR_Graphk", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GraphLabData() As String
            Get
                Return ResourceManager.GetString("TR_GraphLabData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GraphManager() As String
            Get
                Return ResourceManager.GetString("TR_GraphManager", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Graphs() As String
            Get
                Return ResourceManager.GetString("TR_Graphs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GraphSat() As String
            Get
                Return ResourceManager.GetString("TR_GraphSat", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GraphStorage() As String
            Get
                Return ResourceManager.GetString("TR_GraphStorage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GraphSWCC() As String
            Get
                Return ResourceManager.GetString("TR_GraphSWCC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GraphSWCCPositive() As String
            Get
                Return ResourceManager.GetString("TR_GraphSWCCPositive", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GraphType() As String
            Get
                Return ResourceManager.GetString("TR_GraphType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GraphVWC() As String
            Get
                Return ResourceManager.GetString("TR_GraphVWC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GravelsAndCoarseSands() As String
            Get
                Return ResourceManager.GetString("TR_GravelsAndCoarseSands", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GravimetricWaterContent() As String
            Get
                Return ResourceManager.GetString("TR_GravimetricWaterContent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GravimetricWaterContentgwc() As String
            Get
                Return ResourceManager.GetString("TR_GravimetricWaterContentgwc", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GreaterThan() As String
            Get
                Return ResourceManager.GetString("TR_GreaterThan", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_Grid() As String
            Get
                Return ResourceManager.GetString("TR_Grid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GridAndLine() As String
            Get
                Return ResourceManager.GetString("TR_GridAndLine", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GridAndPoint() As String
            Get
                Return ResourceManager.GetString("TR_GridAndPoint", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GridAndTangent() As String
            Get
                Return ResourceManager.GetString("TR_GridAndTangent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GridOptions() As String
            Get
                Return ResourceManager.GetString("TR_GridOptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GridPointElevations() As String
            Get
                Return ResourceManager.GetString("TR_GridPointElevations", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GridPoints0() As String
            Get
                Return ResourceManager.GetString("TR_GridPoints0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GridSnap() As String
            Get
                Return ResourceManager.GetString("TR_GridSnap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GridSpacingX() As String
            Get
                Return ResourceManager.GetString("TR_GridSpacingX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GridSpacingY() As String
            Get
                Return ResourceManager.GetString("TR_GridSpacingY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GridXValues() As String
            Get
                Return ResourceManager.GetString("TR_GridXValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GridYValues() As String
            Get
                Return ResourceManager.GetString("TR_GridYValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GridZLines() As String
            Get
                Return ResourceManager.GetString("TR_GridZLines", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GroundSurfaceEdges() As String
            Get
                Return ResourceManager.GetString("TR_GroundSurfaceEdges", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GroundSurfaceElevation() As String
            Get
                Return ResourceManager.GetString("TR_GroundSurfaceElevation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GroundSurfaceType() As String
            Get
                Return ResourceManager.GetString("TR_GroundSurfaceType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GroundwaterTheoryManual() As String
            Get
                Return ResourceManager.GetString("TR_GroundwaterTheoryManual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GroundwaterVerificationManual() As String
            Get
                Return ResourceManager.GetString("TR_GroundwaterVerificationManual", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_groupdes() As String
            Get
                Return ResourceManager.GetString("TR_groupdes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_groupname() As String
            Get
                Return ResourceManager.GetString("TR_groupname", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GroupProperties() As String
            Get
                Return ResourceManager.GetString("TR_GroupProperties", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GSELicenseIsRequiredFor() As String
            Get
                Return ResourceManager.GetString("TR_GSELicenseIsRequiredFor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GSIImport() As String
            Get
                Return ResourceManager.GetString("TR_GSIImport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GSImodeltypedoesnotmatch() As String
            Get
                Return ResourceManager.GetString("TR_GSImodeltypedoesnotmatch", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GSIModelUnittypeisdifferentfromthecurrentmodelCannotimport() As String
            Get
                Return ResourceManager.GetString("TR_GSIModelUnittypeisdifferentfromthecurrentmodelCannotimport", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GSIPath() As String
            Get
                Return ResourceManager.GetString("TR_GSIPath", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_gunit() As String
            Get
                Return ResourceManager.GetString("TR_gunit", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_GWC() As String
            Get
                Return ResourceManager.GetString("TR_GWC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HalfSpacingBetweenFractures() As String
            Get
                Return ResourceManager.GetString("TR_HalfSpacingBetweenFractures", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HasBeenDisabled() As String
            Get
                Return ResourceManager.GetString("TR_HasBeenDisabled", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HasBeenDisabledFor_param1_Materials() As String
            Get
                Return ResourceManager.GetString("TR_HasBeenDisabledFor{param1}Materials", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_hasbeenusedPleasechangetoanothername() As String
            Get
                Return ResourceManager.GetString("TR_hasbeenusedPleasechangetoanothername", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_hasnotbeendefinedyet() As String
            Get
                Return ResourceManager.GetString("TR_hasnotbeendefinedyet", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TR_HC0SuctionData() As String
            Get
                Return ResourceManager.GetString("TR_HC0SuctionData", resourceCulture)
            End Get
        End Property

    End Class
End Namespace
