' Fills this OneSoil from the soil database for one sample GUID and returns whether the sample was
' found. It reads the single sample-info row into identity, publication and "has test" flag
' fields. It then reads the owning project's level and prepares the SVFlux settings through an
' initializer visitor. For each flag that is set, it creates any missing sub-object and calls the
' matching helper, passing Me, to load fitted and lab data. The flags, GUID, ID and unit must
' therefore be set before any helper runs. The only False return comes before any field is
' written, when the sample row is missing or duplicated.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization
Imports SYMENIA.RenleLor5

Namespace SVSFEModels.Materials
Partial Public Class OneSoil
    Implements ICloneable
    Implements AcceptsVisitors

    ''' <summary>
    ''' Load one soil from the database using the sample GUID
    ''' </summary>
    Public Function LoadOneMaterialFromSVDatabase(ByVal sGUID As Guid) As Boolean
        ' The sample-info query is expected to return exactly one row for the GUID; anything else
        ' is treated as not found.
        Dim oDTable As DataTable = DBController.Instance().GetSoilSampleInfo(sGUID)

        ' Zero rows or more than one row both go to the Else branch and return False, so this
        ' object keeps all its previous values.
        If oDTable.Rows IsNot Nothing AndAlso oDTable.Rows.Count = 1 Then
            ' Get the SoilSampleInfo
            Me.SoilGUID = sGUID
            ' PrjGUID is set here because the project lookup after this block depends on it.
            Me.PrjGUID = oDTable.Rows(0)("Project_GUID")
            Me.SoilID = oDTable.Rows(0)("SoilID").ToString
            Me.SoilName = oDTable.Rows(0)("SoilName").ToString
            Me.DateSampled = oDTable.Rows(0)("SampleDate").ToString
            Me.Depth = oDTable.Rows(0)("DepthSampled_m").ToString
            Me.Version = oDTable.Rows(0)("Soil_Version").ToString
            Me.Description = oDTable.Rows(0)("Soil_Memo").ToString
            Me.TextureStandard = oDTable.Rows(0)("TextureStandard").ToString
            ' The stored unit text is upper-cased before Enum.Parse so it matches the UNIT_TYPE
            ' member names whatever its stored case. Enum.Parse throws if no member matches.
            Me.SoilUnit = [Enum].Parse(GetType(GeneralDEF.UNIT_TYPE), oDTable.Rows(0)("Soil_Unit").ToString.ToUpper)
            Me.Distribution = oDTable.Rows(0)("Distribution")
            Me.MaterialHASH = oDTable.Rows(0)("MaterialHASH").ToString
            Me.Compacted = oDTable.Rows(0)("Compacted").ToString
            Me.Disturbed = oDTable.Rows(0)("Disturbed").ToString
            Me.Remoulded = oDTable.Rows(0)("Remoulded").ToString
            Me.StateOther = oDTable.Rows(0)("OtherStates").ToString

            ' The publication columns go through DBController conversion helpers, while the
            ' columns above use ToString or direct assignment.
            Me.Author = DBController.convertDBString(oDTable.Rows(0)("Author"))
            Me.PaperName = DBController.convertDBString(oDTable.Rows(0)("Paper_Name"))
            Me.YearPublished = DBController.convertDBInteger(oDTable.Rows(0)("Year_Published"))
            Me.Publisher = DBController.convertDBString(oDTable.Rows(0)("Publisher"))
            Me.JournalName = DBController.convertDBString(oDTable.Rows(0)("Journal_Name"))
            Me.Volume = DBController.convertDBString(oDTable.Rows(0)("Volume"))
            Me.PageNumbers = DBController.convertDBString(oDTable.Rows(0)("Page_Numbers"))
            Me.FigureTitle = DBController.convertDBString(oDTable.Rows(0)("Figure_Title"))
            Me.StationGUID = DBController.convertDBGUID(oDTable.Rows(0)("Station_GUID"))

            ' These flags decide which of the loading blocks after the project lookup run.
            Me.HasGrainsize = oDTable.Rows(0)("Grainsize")
            Me.HasVolumeMass = oDTable.Rows(0)("VolumeMass")
            Me.Classified = oDTable.Rows(0)("Classification")

            Me.HasSWCC = oDTable.Rows(0)("SWCC")
            Me.HasPermeability = oDTable.Rows(0)("Permeability")

            Me.HasCompression = oDTable.Rows(0)("Compression_Oedometer")
            Me.HaskVoid = oDTable.Rows(0)("kVoid")
            Me.HasShrinkage = oDTable.Rows(0)("Shrinkage")
            Me.HasThermal = oDTable.Rows(0)("ThermalConductivity")
            Me.HasUnfrozen = oDTable.Rows(0)("Unfrozen")
            Me.HasSpecificHeat = oDTable.Rows(0)("VolumetricSpecificHeat")

            Me.HasDirectShear = oDTable.Rows(0)("DirectShear")
            Me.HasShearTriaxial = oDTable.Rows(0)("ShearTriaxial")

            Me.HasAdsorption = oDTable.Rows(0)("Adsorption")
            Me.HasDiffusion = oDTable.Rows(0)("Diffusion")


            ' Ensure each object is instantiated
            If Me.SoilSettings_SVFlux Is Nothing Then
                ' The settings object must exist before MaterialType is assigned below and before
                ' the initializer visits it.
                Me.SoilSettings_SVFlux = New SVFlux.SOIL_SVFLUX
            End If

            ' Set the basic information
            Me.SoilSettings_SVFlux.MaterialType = DBController.convertDBInteger(oDTable.Rows(0)("Saturated"))

        Else
            Return False
        End If

        ' Get the Soil Project
        Dim oDTableProject As DataTable = DBController.Instance().GetSoilProject(Me.PrjGUID)
        ' If the project row is missing or duplicated, Authorized_Level keeps its old value and
        ' loading still continues.
        If oDTableProject.Rows IsNot Nothing AndAlso oDTableProject.Rows.Count = 1 Then
            Me.Authorized_Level = DBController.convertDBString(oDTableProject.Rows(0)("Project_Level"))
        End If

        ' Only SVFLUX is added, so the initializer prepares the material for that software alone.
        Dim selectedSVSoftwares As New List(Of GlobalSettings.SYMENIA_SOFTWARE)
        ' Load data for all the available objects
        selectedSVSoftwares.Add(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX)

        If Not Me.SoilSettings_SVFlux Is Nothing Then
            ' The initializer is given the soil unit, the literal "s" and this soil, then applied
            ' to the SVFlux settings through the visitor method.
            Dim _it As InitializeMaterialForUse = New InitializeMaterialForUse(selectedSVSoftwares, Me.SoilUnit, "s", Me)
            _it.VisitSoilSVFlux(Me.SoilSettings_SVFlux)
        End If

        If Me.HasGrainsize Then
            If Me.GrainsizeDistribution Is Nothing Then
                Me.GrainsizeDistribution = New GrainsizeDistribution(Me.SoilGUID, Me.SoilID, Me.SoilUnit)
            End If
            ' Stored values are loaded first, then the grain-size dataset.
            Me.GrainsizeDistribution.loadDBValues()
            Me.GrainsizeDistribution.loadDBGSDataset()
        End If

        ' Volume-mass data is loaded on every call, whatever the HasVolumeMass flag says.
        VolumeMassCalculator.GetVolumeMess(Me)

        ' A new Bitumen replaces any existing one on every load, unlike the other sub-objects,
        ' which are reused when already present.
        Me.Bitumen = New Bitumen(Me.SoilGUID, Me.SoilID)
        Me.Bitumen.GetBitumenFromDB()

        If Me.Classified Then
            Me.Classification = New Classification(Me.SoilGUID, Me.SoilID)
            Me.Classification.getClassification()
        End If

        If Me.HasSWCC Then
            GeneralCode.GetMaterialSWCCFromDB(Me)
            GeneralCode.GetMaterialSWCCLabDataFromDB(Me)

            ' For each suction point, the stored water-content type picks the source: gravimetric
            ' content is converted to volumetric, or the reverse, using specific gravity and void
            ' ratio. Saturation is always derived from the gravimetric value. This depends on the
            ' two SWCC loads above having filled SoilData, SeepSWCCEstimationGeneral and
            ' SoilSettings_General.
            For p As Integer = 0 To Me.SoilData.VoledUserSuction.Count - 1
                If Me.SeepSWCCEstimationGeneral.WaterContent_Type = SVFlux.SWCCEstimation.WATER_CONTENT_TYPE.GWC Then
                    Me.SoilData.VoledWater_Content(p) = GeneralCode.GWCConvert2VWC(Me.SoilData.GravWater_Content(p), Me.SoilSettings_General.SpecificGravity, Me.SoilSettings_General.VoidRatio)
                ElseIf Me.SeepSWCCEstimationGeneral.WaterContent_Type = SVFlux.SWCCEstimation.WATER_CONTENT_TYPE.VWC Then
                    Me.SoilData.GravWater_Content(p) = GeneralCode.VWCConvert2GWC(Me.SoilData.VoledWater_Content(p), Me.SoilSettings_General.SpecificGravity, Me.SoilSettings_General.VoidRatio)
                End If
                Me.SoilData.VoledUserSaturation(p) = GeneralCode.GWCConvert2Satruation(Me.SoilData.GravWater_Content(p), Me.SoilSettings_General.SpecificGravity, Me.SoilSettings_General.VoidRatio)
            Next
        End If

        If Me.HasPermeability Then
            ' If saturated permeability cannot be loaded, SeepSaturatedK is cleared, but lab and
            ' fitted permeability data are still loaded after it.
            If Not GeneralCode.GetMaterialSaturatedPermeabliltyFromDB(Me) Then ' Saturated permeability is required
                Me.SeepSaturatedK = Nothing
            End If
            GeneralCode.GetMaterialPermLabDataFromDB(Me)

            GeneralCode.GetMaterialPermFromDB(Me)

        End If

        If Me.HasCompression Then
            CompressionHelper.GetOneCompressionRecord(Me)
            CompressionHelper.GetCompressionLabDataFromDB(Me)
            CompressionHelper.GetReboundLabDataFromDB(Me)
        End If

        If Me.HasShrinkage Then
            ShrinkageHelper.LoadOneShrinkageFromDB(Me)
            ShrinkageHelper.GetShrinkageLabData(Me)
        End If

        If Me.HaskVoid Then
            If Me.kVoid Is Nothing Then
                ' Both kVoid and the consolidation settings must exist before the kVoid helper
                ' fills them.
                Me.kVoid = New ConductivityvsVoidRatio(Me.SoilGUID, Me.SoilID)
            End If

            If Me.SoilSettings_Seep_Consolidation Is Nothing Then
                Me.SoilSettings_Seep_Consolidation = New SVFlux.SOIL_SEEP_CONSOLIDATION
            End If

            If Me.HaskVoid Then
                kVoidHelper.GetOnekVoidRecord(Me)
            End If

        End If

        ' Unfrozen water content loads the fitted record first, then separate cooling and warming
        ' lab data.
        If Me.HasUnfrozen Then
            UnfrozenWaterContentHelper.LoadOneUnfrozenFromDB(Me)
            UnfrozenWaterContentHelper.GetUnfrozenCoolingLabData(Me)
            UnfrozenWaterContentHelper.GetUnfrozenWarmingLabData(Me)
        End If

        If Me.HasSpecificHeat Then
            ' Only the fitted specific-heat record is loaded; no lab data is read for it.
            SpecificHeatHelper.LoadOneSpecificHeatFromDB(Me)
        End If

        If Me.HasThermal Then
            ThermalHelper.LoadOneThermalFromDB(Me)
            ThermalHelper.GetThermalLabData(Me)
        End If

        If Me.HasAdsorption Then
            ' The Adsorption object is created if missing so the helper has a target to fill.
            If Me.Adsorption Is Nothing Then
                Me.Adsorption = New Adsorption(Me.SoilGUID, Me.SoilID)
            End If

            'set up the labs, load lab data, load fitted data
            AdsorptionHelper.LoadOneAdsorpationFromDB(Me)
            AdsorptionHelper.GetAdsorptionLabData(Me)
        End If

        If Me.HasDiffusion Then
            ' The Diffusion object is created if missing so the helper has a target to fill.
            If Me.Diffusion Is Nothing Then
                Me.Diffusion = New Diffusion(Me.SoilGUID, Me.SoilID)
            End If

            DiffusionHelper.LoadOneDiffusionFromDB(Me)
            DiffusionHelper.GetDiffusionLabData(Me)
        End If

        If Me.HasDirectShear Then
            ' Direct shear and triaxial data share one Slope_Soil, which is created only if
            ' missing so both kinds of test data can sit on it together.
            If Me.aSlopeSoil Is Nothing Then
                Me.aSlopeSoil = New SYMENIA.SVSFEModels.EvneRa.Common.Slope_Soil
            End If

            If Me.aSlopeSoil.ShearBox Is Nothing Then
                Me.aSlopeSoil.ShearBox = New SYMENIA.SVSFEModels.EvneRa.Common.DirectShear(Me.SoilGUID, Me.SoilID)
            End If

            'set up the labs, load lab data, load fitted data
            SYMENIA.SVSFEModels.EvneRa.Common.DirectShearHelper.LoadOneDirectShearFromDB(Me)
            SYMENIA.SVSFEModels.EvneRa.Common.DirectShearHelper.GetDirectShearLabData(Me)
        End If

        If Me.HasShearTriaxial Then
            If Me.aSlopeSoil Is Nothing Then
                Me.aSlopeSoil = New SYMENIA.SVSFEModels.EvneRa.Common.Slope_Soil
            End If

            ' This sets only the triaxial part, leaving any ShearBox loaded just above untouched.
            If Me.aSlopeSoil.ShearTriaxial Is Nothing Then
                Me.aSlopeSoil.ShearTriaxial = New SYMENIA.SVSFEModels.EvneRa.Common.ShearTriaxial(Me.SoilGUID, Me.SoilID)
            End If

            'set up the labs, load lab data, load fitted data
            SYMENIA.SVSFEModels.EvneRa.Common.ShearTriaxialHelper.LoadOneShearTriaxialFromDB(Me)
            SYMENIA.SVSFEModels.EvneRa.Common.ShearTriaxialHelper.GetShearTriaxialLabData(Me)
        End If

        ' Shear strength is loaded once when either shear test exists, after both shear loaders
        ' have run.
        If Me.HasDirectShear OrElse Me.HasShearTriaxial Then
            If Me.aSlopeSoil Is Nothing Then
                Me.aSlopeSoil = New SYMENIA.SVSFEModels.EvneRa.Common.Slope_Soil
            End If

            If Me.aSlopeSoil.MaterialStrength Is Nothing Then
                Me.aSlopeSoil.MaterialStrength = New SYMENIA.SVSFEModels.EvneRa.Common.MaterialStrength
            End If

            SYMENIA.SVSFEModels.EvneRa.Common.MaterialStrengthHelper.LoadOneShearStrengthFromDB(Me)
        End If

        ' True is returned whenever the sample row was found. The results of the sub-loads are not
        ' checked, apart from the saturated permeability result.
        Return True
    End Function

End Class

End Namespace
