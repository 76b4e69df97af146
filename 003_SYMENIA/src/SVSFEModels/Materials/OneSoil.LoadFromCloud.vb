' Fills one soil object from a flat dictionary of column values whose keys carry a short prefix
' for each group of data, such as "s." for the general soil record, "g." for grain size and "sw."
' for water-retention fits. The general "s." fields load first, each only when its key exists;
' then the SVFlux settings get a material type and are passed through an InitializeMaterialForUse
' visitor. Each later group loads only when its "<prefix>.SoilGUID" entry exists and converts to
' something other than Nothing, and inside a group every key is read directly with the indexer.
' Child objects are created on demand and reused when already set, except Classification, which is
' rebuilt on every call. Some groups write into shared settings objects, so a later group can
' overwrite a value an earlier one set.
Imports System.Xml.Serialization
Imports System.Linq
Imports SYMENIA.RenleLor5

Namespace SVSFEModels.Materials

    Partial Public Class OneSoil
        Implements ICloneable, AcceptsVisitors


        ''' <summary>
        ''' Loads all the different properties of a soil from the list dataList
        ''' </summary>
        Public Sub LoadOneMaterialGeneralInfoFromCloud(dataList As Dictionary(Of String, String))
            ' A Nothing or empty dictionary leaves the object untouched; AndAlso short-circuits,
            ' so Count is never read on Nothing. The method reports no status, and the assignments
            ' run in sequence, so an exception partway through leaves the object holding every
            ' group read before it and none of the groups after it.
            If Not dataList Is Nothing AndAlso dataList.Count > 0 Then
                ' Each general field is guarded by ContainsKey, so a missing column keeps the
                ' property's current value instead of clearing it. For example, a dictionary
                ' holding only "s.SoilName" changes SoilName and no other property in this guarded
                ' block.
                If dataList.ContainsKey("s.Project_GUID") Then
                    ' convertDBGUID is the same converter used for every group marker further
                    ' down, so the project GUID and the "<prefix>.SoilGUID" entries go through one
                    ' conversion.
                    PrjGUID = DBController.convertDBGUID(dataList("s.Project_GUID"))
                End If
                ' SoilID is loaded before any child object is built, so the constructors below
                ' that take SoilID get the value just read. SoilGUID is not read anywhere in this
                ' method; those constructors get whatever SoilGUID the object held before the
                ' call.
                If dataList.ContainsKey("s.SoilID") Then SoilID = DBController.convertDBString(dataList("s.SoilID"))
                If dataList.ContainsKey("s.SoilName") Then SoilName = DBController.convertDBString(dataList("s.SoilName"))
                ' Sample dates use the date converter, the same one used for every test date in
                ' the groups below.
                If dataList.ContainsKey("s.SampleDate") Then DateSampled = DBController.convertDBDate(dataList("s.SampleDate"))
                ' Depth goes through the string converter, not one of the numeric converters used
                ' for grain-size and volume-mass values.
                If dataList.ContainsKey("s.DepthSampled_m") Then Depth = DBController.convertDBString(dataList("s.DepthSampled_m"))
                If dataList.ContainsKey("s.Soil_Version") Then Version = DBController.convertDBString(dataList("s.Soil_Version"))
                If dataList.ContainsKey("s.Soil_Memo") Then Description = DBController.convertDBString(dataList("s.Soil_Memo"))
                If dataList.ContainsKey("s.TextureStandard") Then TextureStandard = DBController.convertDBString(dataList("s.TextureStandard"))
                ' The stored text is upper-cased and then passed to Enum.Parse without the
                ' ignore-case option. Parsing is case-sensitive, so only a value that matches an
                ' upper-case member name (or a numeric string) parses. Any other value throws
                ' ArgumentException and stops the load here. SoilUnit must be set before the
                ' visitor and the GrainsizeDistribution constructor below, because both take it.
                If dataList.ContainsKey("s.Soil_Unit") Then SoilUnit = CType(System.Enum.Parse(GetType(GeneralDEF.UNIT_TYPE), dataList("s.Soil_Unit").ToString.ToUpper), GeneralDEF.UNIT_TYPE)
                ' Compacted, Disturbed, Remoulded and StateOther all go through the string
                ' converter. The Has* flags further on use the boolean converter instead.
                If dataList.ContainsKey("s.Compacted") Then Compacted = DBController.convertDBString(dataList("s.Compacted"))
                If dataList.ContainsKey("s.Disturbed") Then Disturbed = DBController.convertDBString(dataList("s.Disturbed"))
                If dataList.ContainsKey("s.Remoulded") Then Remoulded = DBController.convertDBString(dataList("s.Remoulded"))
                If dataList.ContainsKey("s.OtherStates") Then StateOther = DBController.convertDBString(dataList("s.OtherStates"))
                If dataList.ContainsKey("s.Author") Then Author = DBController.convertDBString(dataList("s.Author"))
                If dataList.ContainsKey("s.Paper_Name") Then PaperName = DBController.convertDBString(dataList("s.Paper_Name"))
                ' YearPublished is the only general field read with the integer converter.
                If dataList.ContainsKey("s.Year_Published") Then YearPublished = DBController.convertDBInteger(dataList("s.Year_Published"))
                If dataList.ContainsKey("s.Publisher") Then Publisher = DBController.convertDBString(dataList("s.Publisher"))
                If dataList.ContainsKey("s.Journal_Name") Then JournalName = DBController.convertDBString(dataList("s.Journal_Name"))
                If dataList.ContainsKey("s.Volume") Then Volume = DBController.convertDBString(dataList("s.Volume"))
                If dataList.ContainsKey("s.Page_Numbers") Then PageNumbers = DBController.convertDBString(dataList("s.Page_Numbers"))
                If dataList.ContainsKey("s.Figure_Title") Then FigureTitle = DBController.convertDBString(dataList("s.Figure_Title"))
                ' StationGUID uses the same GUID converter as PrjGUID.
                If dataList.ContainsKey("s.Station_GUID") Then StationGUID = DBController.convertDBGUID(dataList("s.Station_GUID"))
                ' The Has* flags are copied as stored. This method never consults them when
                ' deciding which groups to load; that choice rests only on the "<prefix>.SoilGUID"
                ' markers. A flag can therefore read False while the matching group is still
                ' loaded, or the reverse.
                If dataList.ContainsKey("s.Grainsize") Then HasGrainsize = DBController.convertDBBoolean(dataList("s.Grainsize"))
                If dataList.ContainsKey("s.VolumeMass") Then HasVolumeMass = DBController.convertDBBoolean(dataList("s.VolumeMass"))
                ' Classified and Distribution break the Has* naming pattern. They come from
                ' "s.Classification" and "s.Distribution".
                If dataList.ContainsKey("s.Classification") Then Classified = DBController.convertDBBoolean(dataList("s.Classification"))
                If dataList.ContainsKey("s.SWCC") Then HasSWCC = DBController.convertDBBoolean(dataList("s.SWCC"))
                If dataList.ContainsKey("s.Permeability") Then HasPermeability = DBController.convertDBBoolean(dataList("s.Permeability"))
                If dataList.ContainsKey("s.Compression_Oedometer") Then HasCompression = DBController.convertDBBoolean(dataList("s.Compression_Oedometer"))
                If dataList.ContainsKey("s.kVoid") Then HaskVoid = DBController.convertDBBoolean(dataList("s.kVoid"))
                If dataList.ContainsKey("s.Shrinkage") Then HasShrinkage = DBController.convertDBBoolean(dataList("s.Shrinkage"))
                If dataList.ContainsKey("s.Unfrozen") Then HasUnfrozen = DBController.convertDBBoolean(dataList("s.Unfrozen"))
                If dataList.ContainsKey("s.VolumetricSpecificHeat") Then HasSpecificHeat = DBController.convertDBBoolean(dataList("s.VolumetricSpecificHeat"))
                If dataList.ContainsKey("s.Distribution") Then Distribution = DBController.convertDBBoolean(dataList("s.Distribution"))
                ' MaterialHASH is copied as a string. Nothing here recomputes it from the values
                ' loaded afterwards.
                If dataList.ContainsKey("s.MaterialHASH") Then MaterialHASH = DBController.convertDBString(dataList("s.MaterialHASH"))

                ' The settings object is created before it is written, so the material-type
                ' assignment after it always has a target. "s.Saturated" is read without a
                ' ContainsKey check, unlike the fields above. Any non-empty dictionary must
                ' therefore carry it, or the indexer throws KeyNotFoundException.
                If SoilSettings_SVFlux Is Nothing Then SoilSettings_SVFlux = New Materials.SVFlux.SOIL_SVFLUX
                ' The stored integer is cast with CType. VB does not check that the number is a
                ' defined member of the enum, so any integer is accepted. The same holds for every
                ' CType-to-enum cast in the groups below.
                SoilSettings_SVFlux.MaterialType = CType(DBController.convertDBInteger(dataList("s.Saturated")), SYMENIA.SVSFEModels.Materials.SVFlux.SEEP_MATERIAL_TYPE)
                ' The visitor is given a software list with only SVFLUX in it.
                Dim software_list As New List(Of GlobalSettings.SYMENIA_SOFTWARE)
                software_list.Add(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX)
                If SoilSettings_SVFlux IsNot Nothing Then
                    ' The visitor takes the list, the SoilUnit just parsed, the string "s" and
                    ' this soil. It runs before the SWCC, permeability and kVoid groups below set
                    ' swccMethod, SatConductivityMethod and permMethod on the same settings
                    ' object. So for those fields it sees the values from before this load, and
                    ' only MaterialType is fresh.
                    Dim seepMaterialVisitor As New InitializeMaterialForUse(software_list, SoilUnit, "s", Me)
                    ' The visitor receives the SVFlux settings object directly.
                    seepMaterialVisitor.VisitSoilSVFlux(SoilSettings_SVFlux)
                End If

                ' GrainsizeDistribution is created even when no "g." data is present, so it is set
                ' after this line whether or not the group below loads. Its constructor gets the
                ' SoilUnit parsed above.
                If GrainsizeDistribution Is Nothing Then GrainsizeDistribution = New GrainsizeDistribution(SoilGUID, SoilID, SoilUnit)
                ' A group loads only when both hold: its marker key exists, and that key's GUID
                ' converts to something other than Nothing. Once inside, every "g." key is read
                ' with the indexer and no ContainsKey check, so all of them must be present or
                ' KeyNotFoundException stops the load.
                If dataList.ContainsKey("g.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("g.SoilGUID")) <> Nothing Then
                        ' "g.Soil_Id" overwrites the ID given to the constructor, so the
                        ' grain-size record keeps its own stored ID even when it differs from the
                        ' soil's SoilID.
                        GrainsizeDistribution.Soil_Id = DBController.convertDBString(dataList("g.Soil_Id"))
                        GrainsizeDistribution.Test_Date = DBController.convertDBDate(dataList("g.Test_Date"))
                        GrainsizeDistribution.Test_Standard = DBController.convertDBString(dataList("g.Test_Standard"))
                        GrainsizeDistribution.Test_Method = DBController.convertDBString(dataList("g.Test_Method"))
                        GrainsizeDistribution.Lab_Name = DBController.convertDBString(dataList("g.Lab_Name"))
                        GrainsizeDistribution.Lab_Location = DBController.convertDBString(dataList("g.Lab_Location"))
                        GrainsizeDistribution.Lab_Notes = DBController.convertDBString(dataList("g.Lab_Notes"))
                        GrainsizeDistribution.DataType = DBController.convertDBString(dataList("g.DataType"))
                        ' The grain-size group reads its numbers with convertDBNumberAsDouble.
                        ' Most groups below use convertDBDouble instead, and the classification
                        ' limits use convertDBDoubleToNullable.
                        GrainsizeDistribution.TotalWeight = DBController.convertDBNumberAsDouble(dataList("g.TotalWeight"))
                        GrainsizeDistribution.Grainsize_Stats = DBController.convertDBString(dataList("g.Grainsize_Stats"))
                        ' The unimodal fit loads as a flag, four coefficients (agr, ngr, mgr,
                        ' hrgr), an error and the smallest particle size. The bimodal fit follows
                        ' with its own flag.
                        GrainsizeDistribution.Unimodal_Fit = DBController.convertDBBoolean(dataList("g.Unimodal_Fit"))
                        GrainsizeDistribution.agr = DBController.convertDBNumberAsDouble(dataList("g.agr"))
                        GrainsizeDistribution.ngr = DBController.convertDBNumberAsDouble(dataList("g.ngr"))
                        GrainsizeDistribution.mgr = DBController.convertDBNumberAsDouble(dataList("g.mgr"))
                        GrainsizeDistribution.hrgr = DBController.convertDBNumberAsDouble(dataList("g.hrgr"))
                        GrainsizeDistribution.Unimodal_Error = DBController.convertDBNumberAsDouble(dataList("g.Unimodal_Error"))
                        GrainsizeDistribution.Smallest_Particle_Size = DBController.convertDBNumberAsDouble(dataList("g.Smallest_Particle_Size"))
                        GrainsizeDistribution.Bimodal_Fit = DBController.convertDBBoolean(dataList("g.Bimodal_Fit"))
                        ' The bimodal fit has six coefficients, then a split value, an hrbi
                        ' coefficient and its own error. They are stored as read; nothing here
                        ' checks them against the unimodal values.
                        GrainsizeDistribution.abi = DBController.convertDBNumberAsDouble(dataList("g.abi"))
                        GrainsizeDistribution.nbi = DBController.convertDBNumberAsDouble(dataList("g.nbi"))
                        GrainsizeDistribution.mbi = DBController.convertDBNumberAsDouble(dataList("g.mbi"))
                        GrainsizeDistribution.jbi = DBController.convertDBNumberAsDouble(dataList("g.jbi"))
                        GrainsizeDistribution.kbi = DBController.convertDBNumberAsDouble(dataList("g.kbi"))
                        GrainsizeDistribution.lbi = DBController.convertDBNumberAsDouble(dataList("g.lbi"))
                        GrainsizeDistribution.Bimodal_Split = DBController.convertDBNumberAsDouble(dataList("g.Bimodal_Split"))
                        GrainsizeDistribution.hrbi = DBController.convertDBNumberAsDouble(dataList("g.hrbi"))
                        GrainsizeDistribution.Bimodal_Error = DBController.convertDBNumberAsDouble(dataList("g.Bimodal_Error"))
                        ' The USDA fractions are loaded as four separate percentages: clay, silt,
                        ' sand and coarse.
                        GrainsizeDistribution.USDA_Percent_Clay = DBController.convertDBNumberAsDouble(dataList("g.USDA_Percent_Clay"))
                        GrainsizeDistribution.USDA_Percent_Silt = DBController.convertDBNumberAsDouble(dataList("g.USDA_Percent_Silt"))
                        GrainsizeDistribution.USDA_Percent_Sand = DBController.convertDBNumberAsDouble(dataList("g.USDA_Percent_Sand"))
                        GrainsizeDistribution.USDA_Percent_Coarse = DBController.convertDBNumberAsDouble(dataList("g.USDA_Percent_Coarse"))
                        ' This call comes only after all four USDA percentages are assigned, so
                        ' whatever it derives uses the freshly loaded values. Moving it above any
                        ' of the four assignments would leave it working from that fraction's
                        ' previous value.
                        GrainsizeDistribution.CalculateUSDAPercentageTotal()
                        ' USCS uses the same four-fraction layout, with its own total call after
                        ' the last fraction.
                        GrainsizeDistribution.USCS_Percent_Clay = DBController.convertDBNumberAsDouble(dataList("g.USCS_Percent_Clay"))
                        GrainsizeDistribution.USCS_Percent_Silt = DBController.convertDBNumberAsDouble(dataList("g.USCS_Percent_Silt"))
                        GrainsizeDistribution.USCS_Percent_Sand = DBController.convertDBNumberAsDouble(dataList("g.USCS_Percent_Sand"))
                        GrainsizeDistribution.USCS_Percent_Coarse = DBController.convertDBNumberAsDouble(dataList("g.USCS_Percent_Coarse"))
                        ' As with USDA, the USCS total call must follow the four USCS assignments.
                        GrainsizeDistribution.CalculateUSCSPercentageTotal()
                        ' AASHTO repeats the four-fraction pattern, and its total call must come
                        ' after the coarse fraction.
                        GrainsizeDistribution.AASHTO_Percent_Clay = DBController.convertDBNumberAsDouble(dataList("g.AASHTO_Percent_Clay"))
                        GrainsizeDistribution.AASHTO_Percent_Silt = DBController.convertDBNumberAsDouble(dataList("g.AASHTO_Percent_Silt"))
                        GrainsizeDistribution.AASHTO_Percent_Sand = DBController.convertDBNumberAsDouble(dataList("g.AASHTO_Percent_Sand"))
                        GrainsizeDistribution.AASHTO_Percent_Coarse = DBController.convertDBNumberAsDouble(dataList("g.AASHTO_Percent_Coarse"))
                        GrainsizeDistribution.CalculateAASHTOPercentageTotal()
                        GrainsizeDistribution.Percent_Organic = DBController.convertDBNumberAsDouble(dataList("g.Percent_Organic"))
                        ' Percent_Organic is the only grain-size value passed through the
                        ' validator. Any value the validator rejects becomes 0.0, while every
                        ' other grain-size field keeps whatever the converter returned.
                        If Not SYMENIAUtilities.Validator.IsValidDouble(GrainsizeDistribution.Percent_Organic) Then
                            GrainsizeDistribution.Percent_Organic = 0.0
                        End If
                        ' The characteristic diameters D5 through D95 are loaded as stored.
                        ' Nothing here recalculates them from a curve or checks that they increase
                        ' with their percentile.
                        GrainsizeDistribution.D5 = DBController.convertDBNumberAsDouble(dataList("g.D5"))
                        GrainsizeDistribution.D10 = DBController.convertDBNumberAsDouble(dataList("g.D10"))
                        GrainsizeDistribution.D16 = DBController.convertDBNumberAsDouble(dataList("g.D16"))
                        GrainsizeDistribution.D20 = DBController.convertDBNumberAsDouble(dataList("g.D20"))
                        GrainsizeDistribution.D25 = DBController.convertDBNumberAsDouble(dataList("g.D25"))
                        GrainsizeDistribution.D30 = DBController.convertDBNumberAsDouble(dataList("g.D30"))
                        GrainsizeDistribution.D50 = DBController.convertDBNumberAsDouble(dataList("g.D50"))
                        GrainsizeDistribution.D60 = DBController.convertDBNumberAsDouble(dataList("g.D60"))
                        GrainsizeDistribution.D75 = DBController.convertDBNumberAsDouble(dataList("g.D75"))
                        GrainsizeDistribution.D84 = DBController.convertDBNumberAsDouble(dataList("g.D84"))
                        GrainsizeDistribution.D95 = DBController.convertDBNumberAsDouble(dataList("g.D95"))
                        ' The statistics from Modes through Sorting_Index are copied as read. None
                        ' are derived from the D-values in this method.
                        GrainsizeDistribution.Modes = DBController.convertDBNumberAsDouble(dataList("g.Modes"))
                        GrainsizeDistribution.Median = DBController.convertDBNumberAsDouble(dataList("g.Median"))
                        GrainsizeDistribution.Graphic_Mean = DBController.convertDBNumberAsDouble(dataList("g.Graphic_Mean"))
                        GrainsizeDistribution.Phi_Quartile_Skewness = DBController.convertDBNumberAsDouble(dataList("g.Phi_Quartile_Skewness"))
                        GrainsizeDistribution.Graphic_Skewness = DBController.convertDBNumberAsDouble(dataList("g.Graphic_Skewness"))
                        GrainsizeDistribution.Inclusive_Graphic_Skewness = DBController.convertDBNumberAsDouble(dataList("g.Inclusive_Graphic_Skewness"))
                        GrainsizeDistribution.Kurtosis = DBController.convertDBNumberAsDouble(dataList("g.Kurtosis"))
                        GrainsizeDistribution.Graphic_Standard_Deviation = DBController.convertDBNumberAsDouble(dataList("g.Graphic_Standard_Deviation"))
                        GrainsizeDistribution.Inclusive_Graphic_Standard_Deviation = DBController.convertDBNumberAsDouble(dataList("g.Inclusive_Graphic_Standard_Deviation"))
                        ' Cc and Cu come straight from their columns. They are not recomputed from
                        ' D10, D30 and D60, so they can disagree with those diameters if the
                        ' stored data does.
                        GrainsizeDistribution.Cc = DBController.convertDBNumberAsDouble(dataList("g.Cc"))
                        GrainsizeDistribution.Cu = DBController.convertDBNumberAsDouble(dataList("g.Cu"))
                        GrainsizeDistribution.Effective_Grain_Diameter = DBController.convertDBNumberAsDouble(dataList("g.Effective_Grain_Diameter"))
                        GrainsizeDistribution.Sorting_Index = DBController.convertDBNumberAsDouble(dataList("g.Sorting_Index"))
                    End If
                End If

                ' Unlike the other child objects, Classification is always replaced with a new
                ' instance, built from the current SoilGUID and the loaded SoilID. Any
                ' classification held before the call is discarded. If the "c." marker is absent,
                ' the new object keeps only what its constructor set.
                Classification = New Classification(SoilGUID, SoilID)
                If dataList.ContainsKey("c.SoilGUID") Then
                    ' Same marker rule as the grain-size group: every "c." key read inside must
                    ' exist.
                    If DBController.convertDBGUID(dataList("c.SoilGUID")) <> Nothing Then
                        Classification.USDA_Texture = DBController.convertDBString(dataList("c.USDA_Texture"))
                        Classification.USCS_Texture = DBController.convertDBString(dataList("c.USCS_Texture"))
                        Classification.AASHTO_Texture = DBController.convertDBString(dataList("c.AASHTO_Texture"))
                        ' The three *_Classified flags use the boolean converter and are read
                        ' independently of the texture strings above them.
                        Classification.USDA_Classified = DBController.convertDBBoolean(dataList("c.USDA_Classified"))
                        Classification.USCS_Classified = DBController.convertDBBoolean(dataList("c.USCS_Classified"))
                        Classification.AASHTO_Classified = DBController.convertDBBoolean(dataList("c.AASHTO_Classified"))
                        ' AASHTO_GroupIndex is read as an integer.
                        Classification.AASHTO_GroupIndex = DBController.convertDBInteger(dataList("c.AASHTO_GroupIndex"))
                        Classification.AASHTO_SoilGroup = DBController.convertDBString(dataList("c.AASHTO_SoilGroup"))
                        ' The plastic limit, liquid limit and plasticity index use the nullable
                        ' converter, unlike the other doubles. Plasticity_Index is read from its
                        ' own column and is not computed from the two limits here.
                        Classification.Plastic_Limit = DBController.convertDBDoubleToNullable(dataList("c.Plastic_Limit"))
                        Classification.Liquid_Limit = DBController.convertDBDoubleToNullable(dataList("c.Liquid_Limit"))
                        Classification.Plasticity_Index = DBController.convertDBDoubleToNullable(dataList("c.Plasticity_Index"))
                        ' User_Defined is the last classification value and uses the boolean
                        ' converter.
                        Classification.User_Defined = DBController.convertDBBoolean(dataList("c.User_Defined"))
                    End If
                End If

                ' SoilSettings_General is created whether or not volume-mass data exists, so it is
                ' set after this line even for a soil with no "v." record.
                If SoilSettings_General Is Nothing Then SoilSettings_General = New SOIL_GENERAL
                If dataList.ContainsKey("v.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("v.SoilGUID")) <> Nothing Then
                        ' Each volume-mass value is read with convertDBDouble. None is derived
                        ' from another here, so stored values that disagree stay that way.
                        SoilSettings_General.SpecificGravity = DBController.convertDBDouble(dataList("v.SpecificGravity"))
                        SoilSettings_General.WaterContent = DBController.convertDBDouble(dataList("v.WaterContent"))
                        ' satVWC is filled from the "v.Porosity" column, and the matching lock
                        ' flag further down is SelectedPorosity.
                        SoilSettings_General.satVWC = DBController.convertDBDouble(dataList("v.Porosity"))
                        SoilSettings_General.VoidRatio = DBController.convertDBDouble(dataList("v.VoidRatio"))
                        SoilSettings_General.DryDensity = DBController.convertDBDouble(dataList("v.DryDensity"))
                        SoilSettings_General.TotalDensity = DBController.convertDBDouble(dataList("v.TotalDensity"))
                        ' UnitWeight is read from "v.TotalUnitWeight", a column whose name is
                        ' longer than the property's.
                        SoilSettings_General.UnitWeight = DBController.convertDBDouble(dataList("v.TotalUnitWeight"))
                        SoilSettings_General.Saturation = DBController.convertDBDouble(dataList("v.Saturation"))
                        SoilSettings_General.VolumetricWaterContent = DBController.convertDBDouble(dataList("v.VolumetricWaterContent"))

                        ' The locked* columns map one-to-one onto the Selected* flags, in the same
                        ' order as the nine values above.
                        SoilSettings_General.SelectedSpecificGravity = DBController.convertDBBoolean(dataList("v.lockedSpecificGravity"))
                        SoilSettings_General.SelectedWaterContent = DBController.convertDBBoolean(dataList("v.lockedWaterContent"))
                        SoilSettings_General.SelectedPorosity = DBController.convertDBBoolean(dataList("v.lockedPorosity"))
                        SoilSettings_General.SelectedVoidRatio = DBController.convertDBBoolean(dataList("v.lockedVoidRatio"))
                        SoilSettings_General.SelectedDryDensity = DBController.convertDBBoolean(dataList("v.lockedDryDensity"))
                        SoilSettings_General.SelectedTotalDensity = DBController.convertDBBoolean(dataList("v.lockedTotalDensity"))
                        SoilSettings_General.SelectedUnitWeight = DBController.convertDBBoolean(dataList("v.lockedTotalUnitWeight"))
                        SoilSettings_General.SelectedSaturation = DBController.convertDBBoolean(dataList("v.lockedSaturation"))
                        ' The lock for VolumetricWaterContent is stored as "v.lockedVWC" and lands
                        ' on SelectedVWC.
                        SoilSettings_General.SelectedVWC = DBController.convertDBBoolean(dataList("v.lockedVWC"))
                    End If
                End If

                ' Bitumen is created only inside this group. A soil with no "b." record, and no
                ' earlier Bitumen object, keeps Bitumen as Nothing after the call.
                If dataList.ContainsKey("b.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("b.SoilGUID")) <> Nothing Then
                        If Bitumen Is Nothing Then Bitumen = New Bitumen(SoilGUID, SoilID)
                        ' Ten numeric bitumen values are read first: contents, ratios, three
                        ' specific gravities and the total mass. They are followed by isTailings.
                        Bitumen.BitumenContent = DBController.convertDBDouble(dataList("b.BitumenContent"))
                        Bitumen.FineContent = DBController.convertDBDouble(dataList("b.FineContent"))
                        Bitumen.SandContent = DBController.convertDBDouble(dataList("b.SandContent"))
                        Bitumen.SandFineRatio = DBController.convertDBDouble(dataList("b.SandFineRatio"))
                        Bitumen.FineWaterRatio = DBController.convertDBDouble(dataList("b.FineWaterRatio"))
                        Bitumen.FineBitumenContent = DBController.convertDBDouble(dataList("b.FineBitumenContent"))
                        Bitumen.SpecificGravitySand = DBController.convertDBDouble(dataList("b.SpecificGravitySand"))
                        Bitumen.SpecificGravityFine = DBController.convertDBDouble(dataList("b.SpecificGravityFine"))
                        Bitumen.SpecificGravityBitumen = DBController.convertDBDouble(dataList("b.SpecificGravityBitumen"))
                        Bitumen.TotalMass = DBController.convertDBDouble(dataList("b.TotalMass"))
                        Bitumen.isTailings = DBController.convertDBBoolean(dataList("b.isTailings"))

                        ' Each is* flag pairs with one numeric value above, in the same order from
                        ' BitumenContent to TotalMass.
                        Bitumen.isBitumenContent = DBController.convertDBBoolean(dataList("b.isBitumenContent"))
                        Bitumen.isFineContent = DBController.convertDBBoolean(dataList("b.isFineContent"))
                        Bitumen.isSandContent = DBController.convertDBBoolean(dataList("b.isSandContent"))
                        Bitumen.isSandFineRatio = DBController.convertDBBoolean(dataList("b.isSandFineRatio"))
                        Bitumen.isFineWaterRatio = DBController.convertDBBoolean(dataList("b.isFineWaterRatio"))
                        Bitumen.isFineBitumenContent = DBController.convertDBBoolean(dataList("b.isFineBitumenContent"))
                        Bitumen.isSpecificGravitySand = DBController.convertDBBoolean(dataList("b.isSpecificGravitySand"))
                        Bitumen.isSpecificGravityFine = DBController.convertDBBoolean(dataList("b.isSpecificGravityFine"))
                        Bitumen.isSpecificGravityBitumen = DBController.convertDBBoolean(dataList("b.isSpecificGravityBitumen"))
                        Bitumen.isTotalMass = DBController.convertDBBoolean(dataList("b.isTotalMass"))
                    End If
                End If

                ' The SWCC group loads the test metadata, the method choices and every fit and
                ' estimation object under the single "sw." marker, so all of the "sw." keys below
                ' must exist together.
                If dataList.ContainsKey("sw.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("sw.SoilGUID")) <> Nothing Then
                        ' This object holds only the test metadata and the water-content type. The
                        ' fits themselves are spread over separate objects below.
                        If SeepSWCCEstimationGeneral Is Nothing Then SeepSWCCEstimationGeneral = New SVFlux.SWCCEstimation.SWCC_ESTIMATION_GENERAL
                        SeepSWCCEstimationGeneral.SWCC_Test_Method = DBController.convertDBString(dataList("sw.SWCC_Test_Method"))
                        SeepSWCCEstimationGeneral.SWCC_Technician = DBController.convertDBString(dataList("sw.SWCC_Technician"))
                        SeepSWCCEstimationGeneral.SWCC_Lab_Name = DBController.convertDBString(dataList("sw.SWCC_Lab_Name"))
                        SeepSWCCEstimationGeneral.SWCC_Lab_Location = DBController.convertDBString(dataList("sw.SWCC_Lab_Location"))
                        SeepSWCCEstimationGeneral.SWCC_Lab_Notes = DBController.convertDBString(dataList("sw.SWCC_Lab_Notes"))
                        SeepSWCCEstimationGeneral.SWCC_Test_Date = DBController.convertDBDate(dataList("sw.SWCC_Test_Date"))
                        ' The chosen SWCC method is written to SoilSettings_SVFlux, not to any
                        ' SWCC object. This depends on the settings object created before the
                        ' visitor ran.
                        SoilSettings_SVFlux.swccMethod = CType(DBController.convertDBInteger(dataList("sw.SWCC_Method")), SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD)

                        ' The water-content type is cast to WATER_CONTENT_TYPE with no range
                        ' check, like the other enum casts.
                        SeepSWCCEstimationGeneral.WaterContent_Type = CType(DBController.convertDBInteger(dataList("sw.Water_Content_Type")), SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.WATER_CONTENT_TYPE)
                        ' The large-volume-change flag also lands on SoilSettings_SVFlux rather
                        ' than on an SWCC object.
                        SoilSettings_SVFlux.largeVolumeChange = DBController.convertDBBoolean(dataList("sw.LargeVolumeChange"))

                        ' SeepSoilFX takes its fit flag, source, error and curve points from
                        ' "sw.Peltatra_*" columns and its coefficients from short columns. Zapata
                        ' wPI and D60 are stored as strings, not numbers.
                        If SeepSoilFX Is Nothing Then SeepSoilFX = New SVFlux.SWCC.SEEP_SOIL_FX
                        SeepSoilFX.swcc_fit = DBController.convertDBBoolean(dataList("sw.Peltatra_SWCC_Fit"))
                        ' Source is cast to the shared SWCC_ESTIMATION enum, as it is for the
                        ' other fit objects that have a Source column.
                        SeepSoilFX.Source = CType(DBController.convertDBInteger(dataList("sw.Peltatra_Source")), SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION)
                        SeepSoilFX.error = DBController.convertDBDouble(dataList("sw.Peltatra_Error"))
                        SeepSoilFX.Residual_VWC = DBController.convertDBDouble(dataList("sw.Peltatra_Residual_WC"))
                        SeepSoilFX.AEV = DBController.convertDBDouble(dataList("sw.Peltatra_AEV"))
                        SeepSoilFX.Max_Slope = DBController.convertDBDouble(dataList("sw.Peltatra_Max_Slope"))
                        ' Wilting_point is read from "sw.Wilting_Point", a key without the prefix
                        ' used by the neighbouring columns.
                        SeepSoilFX.Wilting_point = DBController.convertDBDouble(dataList("sw.Wilting_Point"))
                        SeepSoilFX.af = DBController.convertDBDouble(dataList("sw.af"))
                        SeepSoilFX.nf = DBController.convertDBDouble(dataList("sw.nf"))
                        SeepSoilFX.mf = DBController.convertDBDouble(dataList("sw.mf"))
                        SeepSoilFX.hr = DBController.convertDBDouble(dataList("sw.hr"))
                        ' zapata_grainsize is cast to its own ZAPATA_GRAINSIZE enum, separate from
                        ' the Source enums.
                        SeepSoilFX.zapata_grainsize = CType(DBController.convertDBInteger(dataList("sw.Zapata_Grainsize")), SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.ZAPATA_GRAINSIZE)
                        SeepSoilFX.wPI = DBController.convertDBString(dataList("sw.Zapata_wPI"))
                        SeepSoilFX.D60 = DBController.convertDBString(dataList("sw.Zapata_D60"))

                        ' The F2P object holds two suction/saturation pairs plus the AEV, and
                        ' takes its Source from "sw.F2P_Source".
                        If SeepSoilF2PM Is Nothing Then SeepSoilF2PM = New SVFlux.SWCC.SEEP_SOIL_F2PMethod
                        SeepSoilF2PM.Source = CType(DBController.convertDBInteger(dataList("sw.F2P_Source")), SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION)
                        SeepSoilF2PM.SatSuction = DBController.convertDBDouble(dataList("sw.F2P_SatSuction"))
                        SeepSoilF2PM.AEVSaturation = DBController.convertDBDouble(dataList("sw.F2P_AEVSaturation"))
                        SeepSoilF2PM.AEV = DBController.convertDBDouble(dataList("sw.F2P_AEV"))
                        SeepSoilF2PM.ResidualSat = DBController.convertDBDouble(dataList("sw.F2P_ResidualSat"))
                        SeepSoilF2PM.ResidualSuction = DBController.convertDBDouble(dataList("sw.F2P_ResidualSuction"))

                        If SeepSoilFB Is Nothing Then SeepSoilFB = New SVFlux.SWCC.SEEP_SOIL_FB
                        ' The bimodal fit reads its error from "sw.Peltatra_Bimodal_Err" and its
                        ' split from "sw.Peltatra_Bimodal_Spl", so these column names are shorter
                        ' than the property names.
                        SeepSoilFB.swcc_fit = DBController.convertDBBoolean(dataList("sw.Peltatra_Bimodal_Fit"))
                        SeepSoilFB.Source = CType(DBController.convertDBInteger(dataList("sw.Peltatra_Bimodal_Source")), SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION)
                        SeepSoilFB.error = DBController.convertDBDouble(dataList("sw.Peltatra_Bimodal_Err"))
                        SeepSoilFB.FBS = DBController.convertDBDouble(dataList("sw.Peltatra_Bimodal_Spl"))
                        ' The bimodal fit has six coefficients, afb to lfb, read after its error
                        ' and split.
                        SeepSoilFB.afb = DBController.convertDBDouble(dataList("sw.afb"))
                        SeepSoilFB.nfb = DBController.convertDBDouble(dataList("sw.nfb"))
                        SeepSoilFB.mfb = DBController.convertDBDouble(dataList("sw.mfb"))
                        SeepSoilFB.jfb = DBController.convertDBDouble(dataList("sw.jfb"))
                        SeepSoilFB.kfb = DBController.convertDBDouble(dataList("sw.kfb"))
                        SeepSoilFB.lfb = DBController.convertDBDouble(dataList("sw.lfb"))

                        ' SeepSoilVG follows the common fit layout: flag, Source, error, residual
                        ' water content, AEV, maximum slope and then its own coefficients.
                        If SeepSoilVG Is Nothing Then SeepSoilVG = New SVFlux.SWCC.SEEP_SOIL_VG
                        SeepSoilVG.swcc_fit = DBController.convertDBBoolean(dataList("sw.Genuchten_SWCC_Fit"))
                        SeepSoilVG.Source = CType(DBController.convertDBInteger(dataList("sw.Genuchten_Source")), SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION)
                        SeepSoilVG.error = DBController.convertDBDouble(dataList("sw.Genuchten_Error"))
                        SeepSoilVG.Residual_VWC = DBController.convertDBDouble(dataList("sw.Genuchten_Residual_WC"))
                        SeepSoilVG.AEV = DBController.convertDBDouble(dataList("sw.Genuchten_AEV"))
                        SeepSoilVG.Max_Slope = DBController.convertDBDouble(dataList("sw.Genuchten_Max_Slope"))
                        SeepSoilVG.avg = DBController.convertDBDouble(dataList("sw.avg"))
                        SeepSoilVG.nvg = DBController.convertDBDouble(dataList("sw.nvg"))
                        SeepSoilVG.mvg = DBController.convertDBDouble(dataList("sw.mvg"))


                        ' SeepSoilB has no Source column, unlike SeepSoilFX, SeepSoilVG,
                        ' SeepSoilBC, SeepSoilGF and SeepSoilL. Its Source is left as it was.
                        If SeepSoilB Is Nothing Then SeepSoilB = New SVFlux.SWCC.SEEP_SOIL_B
                        SeepSoilB.swcc_fit = DBController.convertDBBoolean(dataList("sw.Burdine_SWCC_Fit"))
                        SeepSoilB.error = DBController.convertDBDouble(dataList("sw.Burdine_Error"))
                        SeepSoilB.Residual_VWC = DBController.convertDBDouble(dataList("sw.Burdine_Residual_WC"))
                        SeepSoilB.AEV = DBController.convertDBDouble(dataList("sw.Burdine_AEV"))
                        SeepSoilB.Max_Slope = DBController.convertDBDouble(dataList("sw.Burdine_Max_Slope"))
                        SeepSoilB.ab = DBController.convertDBDouble(dataList("sw.ab"))
                        SeepSoilB.nb = DBController.convertDBDouble(dataList("sw.nb"))

                        ' SeepSoilVGM also has no Source column, so only its fit, error, curve
                        ' points and two coefficients change.
                        If SeepSoilVGM Is Nothing Then SeepSoilVGM = New SVFlux.SWCC.SEEP_SOIL_VGM
                        SeepSoilVGM.swcc_fit = DBController.convertDBBoolean(dataList("sw.Mualem_SWCC_Fit"))
                        SeepSoilVGM.error = DBController.convertDBDouble(dataList("sw.Mualem_Error"))
                        SeepSoilVGM.Residual_VWC = DBController.convertDBDouble(dataList("sw.Mualem_Residual_WC"))
                        SeepSoilVGM.AEV = DBController.convertDBDouble(dataList("sw.Mualem_AEV"))
                        SeepSoilVGM.Max_Slope = DBController.convertDBDouble(dataList("sw.Mualem_Max_Slope"))
                        SeepSoilVGM.am = DBController.convertDBDouble(dataList("sw.am"))
                        SeepSoilVGM.nm = DBController.convertDBDouble(dataList("sw.nm"))

                        ' SeepSoilG likewise loads no Source, only its flag, error, curve points
                        ' and ag and ng.
                        If SeepSoilG Is Nothing Then SeepSoilG = New SVFlux.SWCC.SEEP_SOIL_G
                        SeepSoilG.swcc_fit = DBController.convertDBBoolean(dataList("sw.Gardner_SWCC_Fit"))
                        SeepSoilG.error = DBController.convertDBDouble(dataList("sw.Gardner_Error"))
                        SeepSoilG.Residual_VWC = DBController.convertDBDouble(dataList("sw.Gardner_Residual_WC"))
                        SeepSoilG.AEV = DBController.convertDBDouble(dataList("sw.Gardner_AEV"))
                        SeepSoilG.Max_Slope = DBController.convertDBDouble(dataList("sw.Gardner_Max_Slope"))
                        SeepSoilG.ag = DBController.convertDBDouble(dataList("sw.ag"))
                        SeepSoilG.ng = DBController.convertDBDouble(dataList("sw.ng"))

                        ' SeepSoilBC does read a Source, cast to the shared SWCC_ESTIMATION enum.
                        If SeepSoilBC Is Nothing Then SeepSoilBC = New SVFlux.SWCC.SEEP_SOIL_BC
                        SeepSoilBC.swcc_fit = DBController.convertDBBoolean(dataList("sw.Brooks_SWCC_Fit"))
                        SeepSoilBC.Source = CType(DBController.convertDBInteger(dataList("sw.Brooks_Source")), SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION)
                        SeepSoilBC.error = DBController.convertDBDouble(dataList("sw.Brooks_Error"))
                        SeepSoilBC.Residual_VWC = DBController.convertDBDouble(dataList("sw.Brooks_Residual_WC"))
                        SeepSoilBC.AEV = DBController.convertDBDouble(dataList("sw.Brooks_AEV"))
                        SeepSoilBC.Max_Slope = DBController.convertDBDouble(dataList("sw.Brooks_Max_Slope"))
                        SeepSoilBC.ac = DBController.convertDBDouble(dataList("sw.ac"))
                        SeepSoilBC.nc = DBController.convertDBDouble(dataList("sw.nc"))

                        If SeepSoilGF Is Nothing Then SeepSoilGF = New SVFlux.SWCC.SEEP_SOIL_GF
                        ' The Gitirana-Peltatra fit reads its Source after its error and curve
                        ' points. The order of reads here has no effect, since each line only
                        ' assigns one field.
                        SeepSoilGF.swcc_fit = DBController.convertDBBoolean(dataList("sw.Gitirana_Peltatra_SWCC_Fit"))
                        SeepSoilGF.error = DBController.convertDBDouble(dataList("sw.Gitirana_Peltatra_Error"))
                        SeepSoilGF.Residual_VWC = DBController.convertDBDouble(dataList("sw.Gitirana_Peltatra_Residual_WC"))
                        SeepSoilGF.AEV = DBController.convertDBDouble(dataList("sw.Gitirana_Peltatra_AEV"))
                        SeepSoilGF.Max_Slope = DBController.convertDBDouble(dataList("sw.Gitirana_Peltatra_Max_Slope"))
                        SeepSoilGF.Source = CType(DBController.convertDBInteger(dataList("sw.Gitirana_Peltatra_Source")), SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION)
                        ' Four coefficients (Yb, Yres, Sres, agg) complete SeepSoilGF and are read
                        ' from short "sw." keys.
                        SeepSoilGF.Yb = DBController.convertDBDouble(dataList("sw.Yb"))
                        SeepSoilGF.Yres = DBController.convertDBDouble(dataList("sw.Yres"))
                        SeepSoilGF.Sres = DBController.convertDBDouble(dataList("sw.Sres"))
                        SeepSoilGF.agg = DBController.convertDBDouble(dataList("sw.agg"))

                        ' The linear fit has no residual water content. Its maximum slope comes
                        ' from "sw.Linear_SWCC_Slope", and its Source is read last.
                        If SeepSoilL Is Nothing Then SeepSoilL = New SVFlux.SWCC.SEEP_SOIL_LINEAR
                        SeepSoilL.swcc_fit = DBController.convertDBBoolean(dataList("sw.Linear_SWCC_Fit"))
                        SeepSoilL.error = DBController.convertDBDouble(dataList("sw.Linear_SWCC_Error"))
                        SeepSoilL.AEV = DBController.convertDBDouble(dataList("sw.Linear_SWCC_AEV"))
                        SeepSoilL.Max_Slope = DBController.convertDBDouble(dataList("sw.Linear_SWCC_Slope"))
                        SeepSoilL.Source = CType(DBController.convertDBInteger(dataList("sw.Linear_SWCC_Source")), SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION)

                        'SWCC Parameters Estimated by Peltatra and Wilson
                        If SeepSWCCEstimationFW Is Nothing Then SeepSWCCEstimationFW = New SVFlux.SWCCEstimation.SWCC_ESTIMATION_FW
                        ' The Peltatra-Wilson source is cast to the FW_PTF_SOURCE enum nested in
                        ' SWCC_ESTIMATION_FW, not to the shared SWCC_ESTIMATION enum used by the
                        ' fit objects above.
                        SeepSWCCEstimationFW.Peltatra_PTF_Predict = DBController.convertDBBoolean(dataList("sw.Peltatra_PTF_Predict"))
                        SeepSWCCEstimationFW.Peltatra_PTF_Source = CType(DBController.convertDBInteger(dataList("sw.Peltatra_PTF_Source")), SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_FW.FW_PTF_SOURCE)
                        ' Packing_Porosity is stored on the FW estimation object, alongside its
                        ' predict flag, source, error, AEV and slope.
                        SeepSWCCEstimationFW.Packing_Porosity = DBController.convertDBDouble(dataList("sw.Packing_Porosity"))
                        SeepSWCCEstimationFW.Peltatra_PTF_Error = DBController.convertDBDouble(dataList("sw.Peltatra_PTF_Error"))
                        SeepSWCCEstimationFW.Peltatra_PTF_AEV = DBController.convertDBDouble(dataList("sw.Peltatra_PTF_AEV"))
                        SeepSWCCEstimationFW.Peltatra_PTF_Max_Slope = DBController.convertDBDouble(dataList("sw.Peltatra_PTF_Max_Slope"))
                        ' SeepSWCCEstimationGL keeps only a predicted flag and an error.
                        If SeepSWCCEstimationGL Is Nothing Then SeepSWCCEstimationGL = New SVFlux.SWCCEstimation.SWCC_ESTIMATION_GL
                        SeepSWCCEstimationGL.Gupta_Predicted = DBController.convertDBBoolean(dataList("sw.Gupta_Predicted"))
                        SeepSWCCEstimationGL.Gupta_Error = DBController.convertDBDouble(dataList("sw.Gupta_Error"))
                        ' SeepSWCCEstimationAP adds an alpha value to the usual predicted flag,
                        ' error, AEV and maximum slope.
                        If SeepSWCCEstimationAP Is Nothing Then SeepSWCCEstimationAP = New SVFlux.SWCCEstimation.SWCC_ESTIMATION_AP
                        SeepSWCCEstimationAP.Arya_Predicted = DBController.convertDBBoolean(dataList("sw.Arya_Predicted"))
                        SeepSWCCEstimationAP.Arya_Alpha = DBController.convertDBDouble(dataList("sw.Arya_Alpha"))
                        SeepSWCCEstimationAP.Arya_Error = DBController.convertDBDouble(dataList("sw.Arya_Error"))
                        SeepSWCCEstimationAP.Arya_AEV = DBController.convertDBDouble(dataList("sw.Arya_AEV"))
                        SeepSWCCEstimationAP.Arya_Max_Slope = DBController.convertDBDouble(dataList("sw.Arya_Max_Slope"))
                        ' SeepSWCCEstimationS stores three curve coefficients and a residual water
                        ' content in addition to the error, AEV and slope.
                        If SeepSWCCEstimationS Is Nothing Then SeepSWCCEstimationS = New SVFlux.SWCCEstimation.SWCC_ESTIMATION_S
                        SeepSWCCEstimationS.Scheinost_Predicted = DBController.convertDBBoolean(dataList("sw.Scheinost_Predicted"))
                        SeepSWCCEstimationS.Scheinost_avg = DBController.convertDBDouble(dataList("sw.Scheinost_avg"))
                        SeepSWCCEstimationS.Scheinost_nvg = DBController.convertDBDouble(dataList("sw.Scheinost_nvg"))
                        SeepSWCCEstimationS.Scheinost_mvg = DBController.convertDBDouble(dataList("sw.Scheinost_mvg"))
                        SeepSWCCEstimationS.Scheinost_Residual_WC = DBController.convertDBDouble(dataList("sw.Scheinost_Residual_WC"))
                        SeepSWCCEstimationS.Scheinost_Error = DBController.convertDBDouble(dataList("sw.Scheinost_Error"))
                        SeepSWCCEstimationS.Scheinost_AEV = DBController.convertDBDouble(dataList("sw.Scheinost_AEV"))
                        SeepSWCCEstimationS.Scheinost_Max_Slope = DBController.convertDBDouble(dataList("sw.Scheinost_Max_Slope"))
                        ' SeepSWCCEstimationR uses a bubbling pressure and a lambda rather than
                        ' the avg/nvg/mvg triple.
                        If SeepSWCCEstimationR Is Nothing Then SeepSWCCEstimationR = New SVFlux.SWCCEstimation.SWCC_ESTIMATION_R
                        SeepSWCCEstimationR.Rawls_Predicted = DBController.convertDBBoolean(dataList("sw.Rawls_Predicted"))
                        SeepSWCCEstimationR.Rawls_Bubbling_Press = DBController.convertDBDouble(dataList("sw.Rawls_Bubbling_Press"))
                        SeepSWCCEstimationR.Rawls_Lambda = DBController.convertDBDouble(dataList("sw.Rawls_Lambda"))
                        SeepSWCCEstimationR.Rawls_Error = DBController.convertDBDouble(dataList("sw.Rawls_Error"))
                        SeepSWCCEstimationR.Rawls_AEV = DBController.convertDBDouble(dataList("sw.Rawls_AEV"))
                        SeepSWCCEstimationR.Rawls_Max_Slope = DBController.convertDBDouble(dataList("sw.Rawls_Max_Slope"))
                        ' SeepSWCCEstimationV has the same layout as SeepSWCCEstimationS, with its
                        ' own "sw.Vereecken_*" keys.
                        If SeepSWCCEstimationV Is Nothing Then SeepSWCCEstimationV = New SVFlux.SWCCEstimation.SWCC_ESTIMATION_V
                        SeepSWCCEstimationV.Vereecken_Predicted = DBController.convertDBBoolean(dataList("sw.Vereecken_Predicted"))
                        SeepSWCCEstimationV.Vereecken_avg = DBController.convertDBDouble(dataList("sw.Vereecken_avg"))
                        SeepSWCCEstimationV.Vereecken_nvg = DBController.convertDBDouble(dataList("sw.Vereecken_nvg"))
                        SeepSWCCEstimationV.Vereecken_mvg = DBController.convertDBDouble(dataList("sw.Vereecken_mvg"))
                        SeepSWCCEstimationV.Vereecken_Residual_WC = DBController.convertDBDouble(dataList("sw.Vereecken_Residual_WC"))
                        SeepSWCCEstimationV.Vereecken_Error = DBController.convertDBDouble(dataList("sw.Vereecken_Error"))
                        SeepSWCCEstimationV.Vereecken_AEV = DBController.convertDBDouble(dataList("sw.Vereecken_AEV"))
                        SeepSWCCEstimationV.Vereecken_Max_Slope = DBController.convertDBDouble(dataList("sw.Vereecken_Max_Slope"))
                        ' SeepSWCCEstimationT has the same shape as SeepSWCCEstimationAP: flag,
                        ' alpha, error, AEV and slope.
                        If SeepSWCCEstimationT Is Nothing Then SeepSWCCEstimationT = New SVFlux.SWCCEstimation.SWCC_ESTIMATION_T
                        SeepSWCCEstimationT.Tyler_Predicted = DBController.convertDBBoolean(dataList("sw.Tyler_Predicted"))
                        SeepSWCCEstimationT.Tyler_Alpha = DBController.convertDBDouble(dataList("sw.Tyler_Alpha"))
                        SeepSWCCEstimationT.Tyler_Error = DBController.convertDBDouble(dataList("sw.Tyler_Error"))
                        SeepSWCCEstimationT.Tyler_AEV = DBController.convertDBDouble(dataList("sw.Tyler_AEV"))
                        SeepSWCCEstimationT.Tyler_Max_Slope = DBController.convertDBDouble(dataList("sw.Tyler_Max_Slope"))
                        If SeepSWCCEstimationA Is Nothing Then SeepSWCCEstimationA = New SVFlux.SWCCEstimation.SWCC_ESTIMATION_A
                        SeepSWCCEstimationA.Aubertin_Predicted = DBController.convertDBBoolean(dataList("sw.Aubertin_Predicted"))
                        SeepSWCCEstimationA.Aubertin_Error = DBController.convertDBDouble(dataList("sw.Aubertin_Error"))
                        SeepSWCCEstimationA.Aubertin_AEV = DBController.convertDBDouble(dataList("sw.Aubertin_AEV"))
                        SeepSWCCEstimationA.Aubertin_Max_Slope = DBController.convertDBDouble(dataList("sw.Aubertin_Max_Slope"))
                        ' The Aubertin method is cast to AUBERTIN_METHOD_TYPE, an enum nested in
                        ' SWCC_ESTIMATION_A.
                        SeepSWCCEstimationA.Aubertin_Method = CType(DBController.convertDBInteger(dataList("sw.Aubertin_Method")), SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation.SWCC_ESTIMATION_A.AUBERTIN_METHOD_TYPE)
                    End If
                End If

                ' The saturated-conductivity group is guarded by the "k." marker, and it also
                ' reads the "p." permeability-function keys. Those are loaded only when "k." data
                ' exists, and then all of them must be present.
                If dataList.ContainsKey("k.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("k.SoilGUID")) <> Nothing Then
                        If SeepSaturatedK Is Nothing Then SeepSaturatedK = New Materials.SVFlux.Permeability.SEEP_SATURATED_K
                        SeepSaturatedK.ksat_Test_Method = DBController.convertDBString(dataList("k.ksat_Test_Method"))
                        SeepSaturatedK.ksat_Technician = DBController.convertDBString(dataList("k.ksat_Technician"))
                        SeepSaturatedK.ksat_Lab_Name = DBController.convertDBString(dataList("k.ksat_Lab_Name"))
                        SeepSaturatedK.ksat_Lab_Location = DBController.convertDBString(dataList("k.ksat_Lab_Location"))
                        SeepSaturatedK.ksat_Lab_Notes = DBController.convertDBString(dataList("k.ksat_Lab_Notes"))
                        SeepSaturatedK.ksat_Test_Date = DBController.convertDBDate(dataList("k.ksat_Test_Date"))
                        ' The conductivity method chosen here can be replaced by the kVoid group
                        ' further down. For example, if "k.ksat_Method" holds 2 and
                        ' "kv.kVoid_Fit_Method" holds 5, SatConductivityMethod ends the call as 5.
                        SoilSettings_SVFlux.SatConductivityMethod = CType(DBController.convertDBInteger(dataList("k.ksat_Method")), SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD)

                        ' The laboratory ksat goes to SoilSettings_SVFlux.ksatUser, not to
                        ' SeepSaturatedK.
                        SoilSettings_SVFlux.ksatUser = DBController.convertDBDouble(dataList("k.Laboratory_ksat"))

                        ' Each empirical ksat estimate, together with its constants, is copied
                        ' from its own column. None is recalculated from grain size here.
                        SeepSaturatedK.Inverse_ksat = DBController.convertDBDouble(dataList("k.Inverse_ksat"))
                        SeepSaturatedK.Air_Entry_ksat = DBController.convertDBDouble(dataList("k.Air_Entry_ksat"))
                        SeepSaturatedK.Hazens_Constant = DBController.convertDBDouble(dataList("k.Hazens_Constant"))
                        SeepSaturatedK.Hazens_ksat = DBController.convertDBDouble(dataList("k.Hazens_ksat"))
                        SeepSaturatedK.Kozeny_Constant = DBController.convertDBDouble(dataList("k.Kozeny_Constant"))
                        SeepSaturatedK.Kozeny_Carman_ksat = DBController.convertDBDouble(dataList("k.Kozeny_Carman_ksat"))
                        SeepSaturatedK.Rawls_1983_ksat = DBController.convertDBDouble(dataList("k.Rawls_1983_ksat"))
                        SeepSaturatedK.Rawls_1993_ksat = DBController.convertDBDouble(dataList("k.Rawls_1993_ksat"))
                        SeepSaturatedK.Slichter_ksat = DBController.convertDBDouble(dataList("k.Slichter_ksat"))
                        SeepSaturatedK.Terzaghi_ksat = DBController.convertDBDouble(dataList("k.Terzaghi_ksat"))
                        SeepSaturatedK.Kozeny_ksat = DBController.convertDBDouble(dataList("k.Kozeny_ksat"))
                        SeepSaturatedK.USBR_ksat = DBController.convertDBDouble(dataList("k.USBR_ksat"))
                        SeepSaturatedK.Beyer_ksat = DBController.convertDBDouble(dataList("k.Beyer_ksat"))
                        SeepSaturatedK.Kruger_ksat = DBController.convertDBDouble(dataList("k.Kruger_ksat"))
                        SeepSaturatedK.Zamarin_ksat = DBController.convertDBDouble(dataList("k.Zamarin_ksat"))
                        ' Perm_Stress_State is read as a double, between the estimates.
                        SeepSaturatedK.Perm_Stress_State = DBController.convertDBDouble(dataList("k.Perm_Stress_State"))
                        SeepSaturatedK.FairHatch_ksat = DBController.convertDBDouble(dataList("k.FairHatch_ksat"))
                        SeepSaturatedK.FairHatch_SandShapeF = DBController.convertDBDouble(dataList("k.FairHatch_SandShapeF"))
                        SeepSaturatedK.k_NAVFAC = DBController.convertDBDouble(dataList("k.k_NAVFAC"))
                        SeepSaturatedK.k_Chapuis = DBController.convertDBDouble(dataList("k.k_Chapuis"))

                        ' permMethod also lands on the shared SVFlux settings, and is cast to
                        ' PERM_METHOD with no range check.
                        SoilSettings_SVFlux.permMethod = CType(DBController.convertDBInteger(dataList("p.Permeability_Method")), SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.PERM_METHOD)

                        If SeepPermeabilityBC Is Nothing Then SeepPermeabilityBC = New Materials.SVFlux.Permeability.SEEP_PERMEABILITY_BC
                        ' Most permeability objects load a Predicted flag and an Error. A few add
                        ' parameters, such as p for SeepPermeabilityCamp and
                        ' SeepPermeabilityLeong.
                        SeepPermeabilityBC.Predicted = DBController.convertDBBoolean(dataList("p.Corey_Predicted"))
                        SeepPermeabilityBC.Error = DBController.convertDBDouble(dataList("p.Corey_Error"))

                        If SeepPermeabilityCamp Is Nothing Then SeepPermeabilityCamp = New Materials.SVFlux.Permeability.SEEP_PERMEABILITY_CAMP
                        ' SeepPermeabilityCamp reads its p value before its flag and error; each
                        ' line sets one field, so the order does not change the result.
                        SeepPermeabilityCamp.p = DBController.convertDBDouble(dataList("p.Campbell_p"))
                        SeepPermeabilityCamp.Predicted = DBController.convertDBBoolean(dataList("p.Campbell_Predicted"))
                        SeepPermeabilityCamp.Error = DBController.convertDBDouble(dataList("p.Campbell_Error"))

                        If SeepPermeabilityFX Is Nothing Then SeepPermeabilityFX = New Materials.SVFlux.Permeability.SEEP_PERMEABILITY_FX
                        SeepPermeabilityFX.Predicted = DBController.convertDBBoolean(dataList("p.Peltatra_Predicted"))
                        ' The Peltatra permeability error comes from "p.Peltatra_Drying_Error", a
                        ' column name that does not follow the Predicted/Error pattern.
                        SeepPermeabilityFX.Error = DBController.convertDBDouble(dataList("p.Peltatra_Drying_Error"))

                        If SeepPermeabilityG Is Nothing Then SeepPermeabilityG = New Materials.SVFlux.Permeability.SEEP_PERMEABILITY_G
                        ' SeepPermeabilityG reads coefficients aga and nga. Its flag comes from
                        ' "p.Gardner_Fit" and its error from "p.Gardner_Permeability_Error", not
                        ' from the Predicted/Error names.
                        SeepPermeabilityG.aga = DBController.convertDBDouble(dataList("p.aga"))
                        SeepPermeabilityG.nga = DBController.convertDBDouble(dataList("p.nga"))
                        SeepPermeabilityG.Predicted = DBController.convertDBBoolean(dataList("p.Gardner_Fit"))
                        SeepPermeabilityG.Error = DBController.convertDBDouble(dataList("p.Gardner_Permeability_Error"))

                        If SeepPermeabilityKunze Is Nothing Then SeepPermeabilityKunze = New Materials.SVFlux.Permeability.SEEP_PERMEABILITY_KUNZE
                        ' SeepPermeabilityKunze holds only the flag and error.
                        SeepPermeabilityKunze.Predicted = DBController.convertDBBoolean(dataList("p.Kunze_Predicted"))
                        SeepPermeabilityKunze.Error = DBController.convertDBDouble(dataList("p.Kunze_Error"))

                        If SeepPermeabilityLeong Is Nothing Then SeepPermeabilityLeong = New Materials.SVFlux.Permeability.SEEP_PERMEABILITY_LEONG
                        ' SeepPermeabilityLeong mirrors SeepPermeabilityCamp: a p value, a flag
                        ' and an error.
                        SeepPermeabilityLeong.p = DBController.convertDBDouble(dataList("p.Leong_p"))
                        SeepPermeabilityLeong.Predicted = DBController.convertDBBoolean(dataList("p.Leong_Predicted"))
                        SeepPermeabilityLeong.Error = DBController.convertDBDouble(dataList("p.Leong_Error"))

                        If SeepPermeabilityM Is Nothing Then SeepPermeabilityM = New Materials.SVFlux.Permeability.SEEP_PERMEABILITY_M
                        ' SeepPermeabilityM holds only the flag and error.
                        SeepPermeabilityM.Predicted = DBController.convertDBBoolean(dataList("p.Mualem_Predicted"))
                        SeepPermeabilityM.Error = DBController.convertDBDouble(dataList("p.Mualem_Error"))

                        If SeepPermeabilityMcamp Is Nothing Then SeepPermeabilityMcamp = New Materials.SVFlux.Permeability.SEEP_PERMEABILITY_MCAMP
                        SeepPermeabilityMcamp.p = DBController.convertDBDouble(dataList("p.MCampbell_p"))
                        SeepPermeabilityMcamp.Predicted = DBController.convertDBBoolean(dataList("p.MCampbell_Predicted"))
                        SeepPermeabilityMcamp.Error = DBController.convertDBDouble(dataList("p.MCampbell_Error"))
                        ' SeepPermeabilityMcamp also stores a minimum conductivity, read from
                        ' "p.MCampbell_ksat_min".
                        SeepPermeabilityMcamp.kmin = DBController.convertDBDouble(dataList("p.MCampbell_ksat_min"))

                        If SeepPermeabilityVG Is Nothing Then SeepPermeabilityVG = New Materials.SVFlux.Permeability.SEEP_PERMEABILITY_VG
                        ' SeepPermeabilityVG holds only the flag and error.
                        SeepPermeabilityVG.Predicted = DBController.convertDBBoolean(dataList("p.van_Genuchten_Predicted"))
                        SeepPermeabilityVG.Error = DBController.convertDBDouble(dataList("p.van_Genuchten_Error"))

                        If SeepPermeabilityF2PM Is Nothing Then SeepPermeabilityF2PM = New Materials.SVFlux.Permeability.SEEP_PERMEABILITY_F2PMethod
                        SeepPermeabilityF2PM.slope = DBController.convertDBDouble(dataList("p.F2P_Slope"))
                        SeepPermeabilityF2PM.kmin = DBController.convertDBDouble(dataList("p.F2P_Kmin"))
                        ' The F2P permeability has no predicted flag or error. It stores a slope,
                        ' a minimum conductivity and whether that minimum is applied.
                        SeepPermeabilityF2PM.applyKmin = DBController.convertDBBoolean(dataList("p.F2P_ApplyKmin"))

                    End If
                End If


                ' The compression group fills the solid-mechanics settings. All "co." keys read
                ' below must exist once the marker passes.
                If dataList.ContainsKey("co.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("co.SoilGUID")) <> Nothing Then
                        ' Compression is created here when missing, but none of the values below
                        ' are assigned to it. They land on SoilSettings_SVSolid and the four SD
                        ' settings objects, each created on demand.
                        If Compression Is Nothing Then Compression = New Compression(SoilGUID, SoilID)
                        If SoilSettings_SVSolid Is Nothing Then SoilSettings_SVSolid = New SVSolid.SOIL_SVSOLID
                        If SoilSettings_SD_NE Is Nothing Then SoilSettings_SD_NE = New SVSolid.SOIL_SD_NE
                        If SoilSettings_SD_WB Is Nothing Then SoilSettings_SD_WB = New SVSolid.SOIL_SD_WB
                        If SoilSettings_SD_FD Is Nothing Then SoilSettings_SD_FD = New SVSolid.SOIL_SD_FD
                        If SoilSettings_SD_Power_Function Is Nothing Then SoilSettings_SD_Power_Function = New SVSolid.SOIL_SD_Power_Equation

                        ' Poisson's ratio is the only value that goes to SoilSettings_SVSolid
                        ' itself.
                        SoilSettings_SVSolid.PoissonRatio = DBController.convertDBDouble(dataList("co.Poissons_Ratio"))
                        ' SoilSettings_SD_NE gets the two-slope loading values first and the
                        ' rebound values after them.
                        SoilSettings_SD_NE.CompressionIndex = DBController.convertDBDouble(dataList("co.Compression_Index"))
                        SoilSettings_SD_NE.Preconsolidation_Pressure = DBController.convertDBDouble(dataList("co.Preconsolidation_Pressure"))
                        SoilSettings_SD_NE.Swelling_Index = DBController.convertDBDouble(dataList("co.Swelling_Index"))
                        SoilSettings_SD_NE.Swelling_Pressure = DBController.convertDBDouble(dataList("co.Swelling_Pressure"))
                        SoilSettings_SD_NE.Maximum_Stress = DBController.convertDBDouble(dataList("co.Maximum_Stress"))
                        SoilSettings_SD_NE.Two_Slope_Fit = DBController.convertDBBoolean(dataList("co.Two_Slope_Fit"))
                        SoilSettings_SD_NE.Two_Slope_Error = DBController.convertDBDouble(dataList("co.Two_Slope_Error"))
                        ' All four compression fits (two slope, Peltatra, Weibull, power) cast
                        ' their Source to the same Compression.COMPRESSION_ESTIMATION enum.
                        SoilSettings_SD_NE.Two_Slope_Source = CType(DBController.convertDBInteger(dataList("co.Two_Slope_Source")), Materials.Compression.COMPRESSION_ESTIMATION)
                        ' Comp_Test_Method is filled from "co.Two_Slope_Standard" and cast to
                        ' SVSolid.COMPTESTMETHOD.
                        SoilSettings_SD_NE.Comp_Test_Method = CType(DBController.convertDBInteger(dataList("co.Two_Slope_Standard")), SVSolid.COMPTESTMETHOD)
                        ' The rebound values are a second set on the same SD_NE object.
                        ' ReboundSwellingIndex is read from "co.Rebound_Swelling_Index".
                        SoilSettings_SD_NE.Rebound_Void_Ratio = DBController.convertDBDouble(dataList("co.Rebound_Void_Ratio"))
                        SoilSettings_SD_NE.Rebound_Preconsolidation_Pressure = DBController.convertDBDouble(dataList("co.Rebound_Preconsolidation_Pressure"))
                        SoilSettings_SD_NE.ReboundSwellingIndex = DBController.convertDBDouble(dataList("co.Rebound_Swelling_Index"))
                        SoilSettings_SD_NE.Rebound_Swelling_Pressure = DBController.convertDBDouble(dataList("co.Rebound_Swelling_Pressure"))
                        SoilSettings_SD_NE.Rebound_Fit = DBController.convertDBBoolean(dataList("co.Rebound_Fit"))
                        SoilSettings_SD_NE.Rebound_Error = DBController.convertDBDouble(dataList("co.Rebound_Error"))

                        ' SoilSettings_SD_FD takes the four curve coefficients, stored with
                        ' lower-case column names, plus its fit flag, error and source.
                        SoilSettings_SD_FD.Aco = DBController.convertDBDouble(dataList("co.aco"))
                        SoilSettings_SD_FD.Nco = DBController.convertDBDouble(dataList("co.nco"))
                        SoilSettings_SD_FD.Mco = DBController.convertDBDouble(dataList("co.mco"))
                        SoilSettings_SD_FD.Hrco = DBController.convertDBDouble(dataList("co.hrco"))
                        SoilSettings_SD_FD.Compression_Fit = DBController.convertDBBoolean(dataList("co.Compression_Fit"))
                        SoilSettings_SD_FD.Compression_Error = DBController.convertDBDouble(dataList("co.Compression_Error"))
                        SoilSettings_SD_FD.Compression_Source = CType(DBController.convertDBInteger(dataList("co.Compression_Source")), Materials.Compression.COMPRESSION_ESTIMATION)

                        ' SoilSettings_SD_WB reads four coefficients and a limit value, then its
                        ' fit flag, error and source.
                        SoilSettings_SD_WB.Awb = DBController.convertDBDouble(dataList("co.Awb"))
                        SoilSettings_SD_WB.Bwb = DBController.convertDBDouble(dataList("co.Bwb"))
                        SoilSettings_SD_WB.Ewb = DBController.convertDBDouble(dataList("co.Ewb"))
                        SoilSettings_SD_WB.Fwb = DBController.convertDBDouble(dataList("co.Fwb"))
                        SoilSettings_SD_WB.Lim_wb = DBController.convertDBDouble(dataList("co.Lim_Wb"))
                        SoilSettings_SD_WB.Weibull_Fit = DBController.convertDBBoolean(dataList("co.Weibull_Fit"))
                        SoilSettings_SD_WB.Weibull_Error = DBController.convertDBDouble(dataList("co.Weibull_Error"))
                        SoilSettings_SD_WB.Weibull_Source = CType(DBController.convertDBInteger(dataList("co.Weibull_Source")), Materials.Compression.COMPRESSION_ESTIMATION)

                        ' SoilSettings_SD_Power_Function holds two coefficients and a limit, and
                        ' its source uses the same estimation enum as the other compression fits.
                        SoilSettings_SD_Power_Function.Ap = DBController.convertDBDouble(dataList("co.Ap"))
                        SoilSettings_SD_Power_Function.Bp = DBController.convertDBDouble(dataList("co.Bp"))
                        SoilSettings_SD_Power_Function.Lim_p = DBController.convertDBDouble(dataList("co.Lim_p"))
                        SoilSettings_SD_Power_Function.Power_Fit = DBController.convertDBBoolean(dataList("co.Power_Fit"))
                        SoilSettings_SD_Power_Function.Power_Error = DBController.convertDBDouble(dataList("co.Power_Error"))
                        SoilSettings_SD_Power_Function.Power_Source = CType(DBController.convertDBInteger(dataList("co.Power_Source")), Materials.Compression.COMPRESSION_ESTIMATION)
                    End If
                End If

                ' The conductivity-versus-void-ratio group fills kVoid and
                ' SoilSettings_Seep_Consolidation, creating each only when it is missing.
                If dataList.ContainsKey("kv.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("kv.SoilGUID")) <> Nothing Then
                        If kVoid Is Nothing Then kVoid = New ConductivityvsVoidRatio(SoilGUID, SoilID)
                        If SoilSettings_Seep_Consolidation Is Nothing Then SoilSettings_Seep_Consolidation = New Materials.SVFlux.SOIL_SEEP_CONSOLIDATION
                        kVoid.kVoid_Test_Method = DBController.convertDBString(dataList("kv.kVoid_Test_Method"))
                        kVoid.kVoid_Lab_Name = DBController.convertDBString(dataList("kv.kVoid_Lab_Name"))
                        kVoid.kVoid_Lab_Location = DBController.convertDBString(dataList("kv.kVoid_Lab_Location"))
                        kVoid.kVoid_Lab_Notes = DBController.convertDBString(dataList("kv.kVoid_Lab_Notes"))
                        kVoid.kVoid_Test_Date = DBController.convertDBDate(dataList("kv.kVoid_Test_Date"))
                        ' kVoid_Fit_Method is cast to SEEP_SATURATED_K_METHOD, the same enum used
                        ' for SatConductivityMethod, which is why it can be copied across below.
                        kVoid.kVoid_Fit_Method = CType(DBController.convertDBInteger(dataList("kv.kVoid_Fit_Method")), Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD)
                        ' Taylor_Estimation is created inside kVoid when absent, so the three
                        ' Taylor fields always have a target.
                        If kVoid.Taylor_Estimation Is Nothing Then kVoid.Taylor_Estimation = New Materials.SVFlux.SOIL_CONSOLIDATION_TAYLOR
                        kVoid.Taylor_Estimation.Coefficient = DBController.convertDBDouble(dataList("kv.Taylor_Coefficient"))
                        kVoid.Taylor_Estimation.Taylor_Error = DBController.convertDBDouble(dataList("kv.Taylor_Error"))
                        kVoid.Taylor_Estimation.Predicted = DBController.convertDBBoolean(dataList("kv.Taylor_Predicted"))

                        ' Copying the kVoid fit method here overwrites the method the "k." group
                        ' set earlier. When both groups are present, the kVoid choice wins,
                        ' because this assignment runs later.
                        SoilSettings_SVFlux.SatConductivityMethod = kVoid.kVoid_Fit_Method
                        ' The single-power C and D, with their error, source and fit flag, go to
                        ' SoilSettings_Seep_Consolidation, not to kVoid.
                        SoilSettings_Seep_Consolidation.C = DBController.convertDBDouble(dataList("kv.Single_Power_C"))
                        SoilSettings_Seep_Consolidation.D = DBController.convertDBDouble(dataList("kv.Single_Power_D"))
                        SoilSettings_Seep_Consolidation.Consoilidation_Error = DBController.convertDBDouble(dataList("kv.Single_Power_Error"))
                        SoilSettings_Seep_Consolidation.Consoilidation_Source = CType(DBController.convertDBInteger(dataList("kv.Single_Power_Source")), ConductivityvsVoidRatio.CONDUCTIVITYVSVR_ESTIMATION)
                        SoilSettings_Seep_Consolidation.Consoilidation_Fit = DBController.convertDBBoolean(dataList("kv.Single_Power_Fit"))

                    End If
                End If

                ' The shrinkage group fills the Shrinkage object and two nested fit objects,
                ' creating each when missing.
                If dataList.ContainsKey("sh.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("sh.SoilGUID")) <> Nothing Then
                        If Shrinkage Is Nothing Then Shrinkage = New Shrinkage(SoilGUID, SoilID)
                        Shrinkage.Shrinkage_Test_Method = DBController.convertDBString(dataList("sh.Shrinkage_Test_Method"))
                        Shrinkage.Shrinkage_Technician = DBController.convertDBString(dataList("sh.Shrinkage_Technician"))
                        Shrinkage.Shrinkage_Lab_Notes = DBController.convertDBString(dataList("sh.Shrinkage_Lab_Notes"))
                        Shrinkage.Shrinkage_Test_Date = DBController.convertDBDate(dataList("sh.Shrinkage_Test_Date"))
                        ' Shrinkage_Fit_Method is cast to SHRINKAGE_TYPE with no range check.
                        Shrinkage.Shrinkage_Fit_Method = CType(DBController.convertDBInteger(dataList("sh.Shrinkage_Fit_Method")), Materials.Shrinkage.SHRINKAGE_TYPE)
                        ' The estimated values come from the "sh.Estimated_*" columns, kept
                        ' separate from the fitted hyperbolic values that follow.
                        If Shrinkage.Shrinkage_Peltatra_Estimation Is Nothing Then Shrinkage.Shrinkage_Peltatra_Estimation = New Shrinkage_Estimation_Peltatra
                        Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_air_entry_value = DBController.convertDBDouble(dataList("sh.Estimated_Air_Entry_Value"))
                        Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_ash = DBController.convertDBDouble(dataList("sh.Estimated_ash"))
                        Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_bsh = DBController.convertDBDouble(dataList("sh.Estimated_bsh"))
                        Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_csh = DBController.convertDBDouble(dataList("sh.Estimated_csh"))
                        Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_Shrinkage_Limit = DBController.convertDBDouble(dataList("sh.Estimated_Shrinkage_Limit"))
                        Shrinkage.Shrinkage_Peltatra_Estimation.Shrinkage_Estimated = DBController.convertDBBoolean(dataList("sh.Shrinkage_Estimated"))
                        Shrinkage.Shrinkage_Peltatra_Estimation.Shrinkage_Estimated_Error = DBController.convertDBDouble(dataList("sh.Shrinkage_Estimated_Error"))

                        ' The hyperbolic fit reads unprefixed "sh.ash", "sh.bsh" and "sh.csh". Its
                        ' error comes from "sh.Shrinkage_Fit_Error" and its source is cast to
                        ' SHRINKAGE_SOURCE.
                        If Shrinkage.Shrinkage_Hyperbolic_Fit Is Nothing Then Shrinkage.Shrinkage_Hyperbolic_Fit = New Shrinkage_Fit_Hyperbolic
                        Shrinkage.Shrinkage_Hyperbolic_Fit.True_air_entry_value = DBController.convertDBDouble(dataList("sh.True_Air_Entry_Value"))
                        Shrinkage.Shrinkage_Hyperbolic_Fit.Ash = DBController.convertDBDouble(dataList("sh.ash"))
                        Shrinkage.Shrinkage_Hyperbolic_Fit.Bsh = DBController.convertDBDouble(dataList("sh.bsh"))
                        Shrinkage.Shrinkage_Hyperbolic_Fit.Csh = DBController.convertDBDouble(dataList("sh.csh"))
                        Shrinkage.Shrinkage_Hyperbolic_Fit.Shrinkage_Limit = DBController.convertDBDouble(dataList("sh.Shrinkage_Limit"))
                        Shrinkage.Shrinkage_Hyperbolic_Fit.Shrinkage_Fit = DBController.convertDBBoolean(dataList("sh.Shrinkage_Fit"))
                        Shrinkage.Shrinkage_Hyperbolic_Fit.Shrinkage_Error = DBController.convertDBDouble(dataList("sh.Shrinkage_Fit_Error"))
                        Shrinkage.Shrinkage_Hyperbolic_Fit.Shrinkage_Source = CType(DBController.convertDBInteger(dataList("sh.Shrinkage_Source")), Materials.Shrinkage.SHRINKAGE_SOURCE)
                    End If
                End If

                ' The unfrozen-water group fills UnfrozenWaterContent and its three nested
                ' objects, creating any that are missing.
                If dataList.ContainsKey("u.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("u.SoilGUID")) <> Nothing Then
                        If UnfrozenWaterContent Is Nothing Then UnfrozenWaterContent = New UnfrozenWaterContent(SoilGUID, SoilID)
                        UnfrozenWaterContent.Unfrozen_Test_Method = DBController.convertDBString(dataList("u.Unfrozen_Test_Method"))
                        UnfrozenWaterContent.Unfrozen_Technician = DBController.convertDBString(dataList("u.Unfrozen_Technician"))
                        UnfrozenWaterContent.Unfrozen_Lab_Notes = DBController.convertDBString(dataList("u.Unfrozen_Lab_Notes"))
                        UnfrozenWaterContent.Unfrozen_Test_Date = DBController.convertDBDate(dataList("u.Unfrozen_Test_Date"))
                        ' The fit method is cast to SVHeat.SFCC_METHOD, and Unfrozen_Parameter is
                        ' read as a double.
                        UnfrozenWaterContent.Unfrozen_Fit_Method = CType(DBController.convertDBInteger(dataList("u.Unfrozen_Fit_Method")), Materials.SVHeat.SFCC_METHOD)
                        UnfrozenWaterContent.Unfrozen_Parameter = DBController.convertDBDouble(dataList("u.Unfrozen_Parameter"))

                        ' The Black PTF object's fit type is cast to the SWCC_METHOD enum, not to
                        ' an unfrozen-specific one.
                        If UnfrozenWaterContent.Unfrozen_Black_PTF Is Nothing Then UnfrozenWaterContent.Unfrozen_Black_PTF = New UnfrozenWaterBlack
                        UnfrozenWaterContent.Unfrozen_Black_PTF.Unfrozen_Fit_Type = CType(DBController.convertDBInteger(dataList("u.Unfrozen_Fit_Type")), Materials.SVFlux.SWCC.SWCC_METHOD)
                        UnfrozenWaterContent.Unfrozen_Black_PTF.Unfrozen_Estimated_Cooling = DBController.convertDBBoolean(dataList("u.Unfrozen_Estimated_Cooling"))
                        UnfrozenWaterContent.Unfrozen_Black_PTF.Unfrozen_Estimated_Cooling_Error = DBController.convertDBDouble(dataList("u.Unfrozen_Estimated_Cooling_Error"))
                        UnfrozenWaterContent.Unfrozen_Black_PTF.Unfrozen_Estimated_Warming = DBController.convertDBBoolean(dataList("u.Unfrozen_Estimated_Warming"))
                        UnfrozenWaterContent.Unfrozen_Black_PTF.Unfrozen_Estimated_Warming_Error = DBController.convertDBDouble(dataList("u.Unfrozen_Estimated_Warming_Error"))

                        ' The cooling fit reads its source, three coefficients (afc, nfc, mfc), a
                        ' fit flag and an error.
                        If UnfrozenWaterContent.Unfrozen_Cooling_Fit Is Nothing Then UnfrozenWaterContent.Unfrozen_Cooling_Fit = New UnfrozenWaterCoolingFit
                        UnfrozenWaterContent.Unfrozen_Cooling_Fit.Cooling_Data_Source = CType(DBController.convertDBInteger(dataList("u.Cooling_Data_Source")), UnfrozenWaterContent.UNFROZEN_SOURCE)
                        UnfrozenWaterContent.Unfrozen_Cooling_Fit.afc = DBController.convertDBDouble(dataList("u.afc"))
                        UnfrozenWaterContent.Unfrozen_Cooling_Fit.nfc = DBController.convertDBDouble(dataList("u.nfc"))
                        UnfrozenWaterContent.Unfrozen_Cooling_Fit.mfc = DBController.convertDBDouble(dataList("u.mfc"))
                        UnfrozenWaterContent.Unfrozen_Cooling_Fit.Cooling_Fit = DBController.convertDBBoolean(dataList("u.Cooling_Fit"))
                        UnfrozenWaterContent.Unfrozen_Cooling_Fit.Cooling_Fit_Error = DBController.convertDBDouble(dataList("u.Cooling_Fit_Error"))

                        ' The warming fit mirrors the cooling fit, with "w" coefficients and its
                        ' own source and error keys.
                        If UnfrozenWaterContent.Unfrozen_Warming_Fit Is Nothing Then UnfrozenWaterContent.Unfrozen_Warming_Fit = New UnfrozenWaterWarmingFit
                        UnfrozenWaterContent.Unfrozen_Warming_Fit.Warming_Data_Source = CType(DBController.convertDBInteger(dataList("u.Warming_Data_Source")), UnfrozenWaterContent.UNFROZEN_SOURCE)
                        UnfrozenWaterContent.Unfrozen_Warming_Fit.afw = DBController.convertDBDouble(dataList("u.afw"))
                        UnfrozenWaterContent.Unfrozen_Warming_Fit.nfw = DBController.convertDBDouble(dataList("u.nfw"))
                        UnfrozenWaterContent.Unfrozen_Warming_Fit.mfw = DBController.convertDBDouble(dataList("u.mfw"))
                        UnfrozenWaterContent.Unfrozen_Warming_Fit.Warming_Fit = DBController.convertDBBoolean(dataList("u.Warming_Fit"))
                        UnfrozenWaterContent.Unfrozen_Warming_Fit.Warming_Fit_Error = DBController.convertDBDouble(dataList("u.Warming_Fit_Error"))

                    End If
                End If

                ' SpecificHeat is created when missing and filled from the "h." keys. Its fit type
                ' is cast to SWCC_METHOD.
                If dataList.ContainsKey("h.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("h.SoilGUID")) <> Nothing Then
                        If SpecificHeat Is Nothing Then SpecificHeat = New SpecificHeat(SoilGUID, SoilID)
                        SpecificHeat.Specific_Test_Method = DBController.convertDBString(dataList("h.Specific_Test_Method"))
                        SpecificHeat.Specific_Technician = DBController.convertDBString(dataList("h.Specific_Technician"))
                        SpecificHeat.Specific_Lab_Notes = DBController.convertDBString(dataList("h.Specific_Lab_Notes"))
                        SpecificHeat.Specific_Test_Date = DBController.convertDBDate(dataList("h.Specific_Test_Date"))
                        SpecificHeat.Specific_Fit_Type = CType(DBController.convertDBInteger(dataList("h.Specific_Fit_Type")), Materials.SVFlux.SWCC.SWCC_METHOD)
                        SpecificHeat.SH_of_Soil = DBController.convertDBDouble(dataList("h.SH_of_Soil"))
                        SpecificHeat.Specific_Test = DBController.convertDBBoolean(dataList("h.Specific_Test"))
                        SpecificHeat.Specific_Predicted = DBController.convertDBBoolean(dataList("h.Specific_Predicted"))
                    End If
                End If

                ' Thermal is created when missing. It loads lab metadata, quartz data, the
                ' Johansen prediction and a three-coefficient fit, at, nt and mt.
                If dataList.ContainsKey("th.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("th.SoilGUID")) <> Nothing Then
                        If Thermal Is Nothing Then Thermal = New Thermal(SoilGUID, SoilID)
                        Thermal.Thermal_Test_Method = DBController.convertDBString(dataList("th.Thermal_Test_Method"))
                        Thermal.Thermal_Technician = DBController.convertDBString(dataList("th.Thermal_Technician"))
                        Thermal.Thermal_Lab_Notes = DBController.convertDBString(dataList("th.Thermal_Lab_Notes"))
                        Thermal.Thermal_Test_Date = DBController.convertDBDate(dataList("th.Thermal_Test_Date"))
                        Thermal.Thermal_Fit_Method = CType(DBController.convertDBInteger(dataList("th.Thermal_Fit_Method")), Materials.Thermal.THERMAL_METHOD)
                        Thermal.Quartz_Content = DBController.convertDBDouble(dataList("th.Quartz_Content"))
                        Thermal.Quartz_test = DBController.convertDBBoolean(dataList("th.Quartz_Test"))
                        ' Johansen_Fit_Type uses SWCC_METHOD, while Thermal_Data_Source further
                        ' down uses Thermal.PELTATRA_FIT_SOURCE.
                        Thermal.Johansen_Fit_Type = CType(DBController.convertDBInteger(dataList("th.Johansen_Fit_Type")), Materials.SVFlux.SWCC.SWCC_METHOD)
                        Thermal.Johansen_Predicted = DBController.convertDBBoolean(dataList("th.Johansen_Predicted"))
                        Thermal.Johansen_Error = DBController.convertDBDouble(dataList("th.Johansen_Error"))
                        Thermal.Soil_State = DBController.convertDBString(dataList("th.Soil_State"))
                        Thermal.Soil_Gradation = DBController.convertDBString(dataList("th.Soil_Gradation"))
                        Thermal.at = DBController.convertDBDouble(dataList("th.at"))
                        Thermal.nt = DBController.convertDBDouble(dataList("th.nt"))
                        Thermal.mt = DBController.convertDBDouble(dataList("th.mt"))
                        Thermal.Thermal_Fit = DBController.convertDBBoolean(dataList("th.Thermal_Fit"))
                        Thermal.Thermal_Data_Source = CType(DBController.convertDBInteger(dataList("th.Thermal_Data_Source")), Materials.Thermal.PELTATRA_FIT_SOURCE)
                        Thermal.Thermal_Fit_Error = DBController.convertDBDouble(dataList("th.Thermal_Fit_Error"))
                    End If
                End If

                ' aSlopeSoil is shared by the shear-box, triaxial and strength groups. Whichever
                ' of them loads first creates it, and the later ones reuse that same instance.
                If dataList.ContainsKey("sb.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("sb.SoilGUID")) <> Nothing Then
                        If aSlopeSoil Is Nothing Then aSlopeSoil = New EvneRa.Common.Slope_Soil
                        ' The DirectShear object is created only when missing, so an existing one
                        ' keeps any values not overwritten below.
                        If aSlopeSoil.ShearBox Is Nothing Then aSlopeSoil.ShearBox = New EvneRa.Common.DirectShear(SoilGUID, SoilID)

                        'make sure guid is set if shearbox made before the mat is assigned a guid   
                        If aSlopeSoil.ShearBox.SoilGUID = Nothing OrElse aSlopeSoil.ShearBox.SoilGUID = Guid.Empty Then
                            ' The GUID and ID are copied only when the shear box has none. A shear
                            ' box that already carries a GUID keeps its own GUID and Soil_ID.
                            aSlopeSoil.ShearBox.SoilGUID = SoilGUID
                            aSlopeSoil.ShearBox.Soil_ID = SoilID
                        End If
                        ' Every "sb." key below is read without a ContainsKey check, so all of
                        ' them must exist once the marker passes.
                        aSlopeSoil.ShearBox.Shear_Test_Method = DBController.convertDBString(dataList("sb.Shear_Test_Method"))
                        aSlopeSoil.ShearBox.Shear_Technician = DBController.convertDBString(dataList("sb.Shear_Technician"))
                        aSlopeSoil.ShearBox.Shear_Lab_Notes = DBController.convertDBString(dataList("sb.Shear_Lab_Notes"))
                        aSlopeSoil.ShearBox.Shear_Test_Date = DBController.convertDBDate(dataList("sb.Shear_Test_Date"))
                        ' Effective angle and cohesion are stored as read; nothing here derives
                        ' them from the ultimate or residual shear values.
                        aSlopeSoil.ShearBox.Shear_Effective_Angle = DBController.convertDBDouble(dataList("sb.Shear_Effective_Angle"))
                        aSlopeSoil.ShearBox.Shear_Effective_Cohesion = DBController.convertDBDouble(dataList("sb.Shear_Effective_Cohesion"))
                        aSlopeSoil.ShearBox.Direct_Shear_Area = DBController.convertDBDouble(dataList("sb.Direct_Shear_Area"))
                        aSlopeSoil.ShearBox.Direct_Shear_Specimen_Height = DBController.convertDBDouble(dataList("sb.Direct_Shear_Specimen_Height"))
                        aSlopeSoil.ShearBox.Shear_Parameter = DBController.convertDBDouble(dataList("sb.Shear_Parameter"))
                        aSlopeSoil.ShearBox.Shear_Predicted = DBController.convertDBBoolean(dataList("sb.Shear_Predicted"))
                        aSlopeSoil.ShearBox.Shear_Error = DBController.convertDBDouble(dataList("sb.Shear_Error"))
                        aSlopeSoil.ShearBox.Shear_Unsat_Error = DBController.convertDBDouble(dataList("sb.Shear_Unsat_Error"))
                        aSlopeSoil.ShearBox.Shear_Water_Content_Before = DBController.convertDBDouble(dataList("sb.Shear_Water_Content_Before"))
                        aSlopeSoil.ShearBox.Shear_Water_Content_After = DBController.convertDBDouble(dataList("sb.Shear_Water_Content_After"))
                        aSlopeSoil.ShearBox.Shear_Dry_Density = DBController.convertDBDouble(dataList("sb.Shear_Dry_Density"))
                        aSlopeSoil.ShearBox.Ultimate_Shear = DBController.convertDBDouble(dataList("sb.Ultimate_Shear"))
                        aSlopeSoil.ShearBox.Residual_Shear = DBController.convertDBDouble(dataList("sb.Residual_Shear"))
                    End If
                End If

                ' Triaxial data goes onto the same aSlopeSoil, which is created here only if
                ' neither of the other aSlopeSoil groups has already made one.
                If dataList.ContainsKey("ts.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("ts.SoilGUID")) <> Nothing Then
                        If aSlopeSoil Is Nothing Then aSlopeSoil = New EvneRa.Common.Slope_Soil
                        ' The ShearTriaxial object is created with the current SoilGUID and SoilID
                        ' only when it is missing.
                        If aSlopeSoil.ShearTriaxial Is Nothing Then aSlopeSoil.ShearTriaxial = New EvneRa.Common.ShearTriaxial(SoilGUID, SoilID)

                        'make sure guid is set if shearbox made before the mat is assigned a guid   
                        If aSlopeSoil.ShearTriaxial.SoilGUID = Nothing OrElse aSlopeSoil.ShearTriaxial.SoilGUID = Guid.Empty Then
                            ' A triaxial object with no GUID takes this soil's GUID and ID. One
                            ' that already has a GUID keeps it unchanged.
                            aSlopeSoil.ShearTriaxial.SoilGUID = SoilGUID
                            aSlopeSoil.ShearTriaxial.Soil_ID = SoilID
                        End If
                        ' The "ts." values are copied as read, and Triaxial_Failure_Mode is kept
                        ' as a string.
                        aSlopeSoil.ShearTriaxial.Triaxial_Test_Method = DBController.convertDBString(dataList("ts.Triaxial_Test_Method"))
                        aSlopeSoil.ShearTriaxial.Triaxial_Technician = DBController.convertDBString(dataList("ts.Triaxial_Technician"))
                        aSlopeSoil.ShearTriaxial.Triaxial_Lab_Notes = DBController.convertDBString(dataList("ts.Triaxial_Lab_Notes"))
                        aSlopeSoil.ShearTriaxial.Triaxial_Test_Date = DBController.convertDBDate(dataList("ts.Triaxial_Test_Date"))
                        aSlopeSoil.ShearTriaxial.Triaxial_Specimen_Height = DBController.convertDBDouble(dataList("ts.Triaxial_Specimen_Height"))
                        aSlopeSoil.ShearTriaxial.Triaxial_Specimen_Diameter = DBController.convertDBDouble(dataList("ts.Triaxial_Specimen_Diameter"))
                        aSlopeSoil.ShearTriaxial.Triaxial_Effective_Angle = DBController.convertDBDouble(dataList("ts.Triaxial_Effective_Angle"))
                        aSlopeSoil.ShearTriaxial.Triaxial_Effective_Cohesion = DBController.convertDBDouble(dataList("ts.Triaxial_Effective_Cohesion"))
                        aSlopeSoil.ShearTriaxial.Shear_Parameter = DBController.convertDBDouble(dataList("ts.Shear_Parameter"))
                        aSlopeSoil.ShearTriaxial.Triaxial_Failure_Mode = DBController.convertDBString(dataList("ts.Triaxial_Failure_Mode"))
                        aSlopeSoil.ShearTriaxial.Triaxial_Error = DBController.convertDBDouble(dataList("ts.Triaxial_Error"))
                        aSlopeSoil.ShearTriaxial.Triaxial_Unsat_Error = DBController.convertDBDouble(dataList("ts.Triaxial_Unsat_Error"))
                        aSlopeSoil.ShearTriaxial.Triaxial_Water_Content_Before = DBController.convertDBDouble(dataList("ts.Triaxial_Water_Content_Before"))
                        aSlopeSoil.ShearTriaxial.Triaxial_Water_Content_After = DBController.convertDBDouble(dataList("ts.Triaxial_Water_Content_After"))
                        aSlopeSoil.ShearTriaxial.Triaxial_Dry_Density = DBController.convertDBDouble(dataList("ts.Triaxial_Dry_Density"))
                    End If
                End If

                ' Adsorption data is split between two objects. Lab metadata, model type, c and
                ' temperature go to Adsorption; the isotherm constants go to
                ' SoilSettings_CHEMFLUX.
                If dataList.ContainsKey("ad.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("ad.SoilGUID")) <> Nothing Then
                        If Adsorption Is Nothing Then Adsorption = New Adsorption(SoilGUID, SoilID)
                        If SoilSettings_CHEMFLUX Is Nothing Then SoilSettings_CHEMFLUX = New SVChem.SOIL_CHEMFLUX
                        Adsorption.Adsorption_Test_Method = DBController.convertDBString(dataList("ad.Adsorption_Test_Method"))
                        Adsorption.Adsorption_Technician = DBController.convertDBString(dataList("ad.Adsorption_Technician"))
                        Adsorption.Adsorption_Lab_Notes = DBController.convertDBString(dataList("ad.Adsorption_Lab_Notes"))
                        Adsorption.Adsorption_Test_Date = DBController.convertDBDate(dataList("ad.Adsorption_Test_Date"))
                        ' Model_Type is cast to ChemModelSettings.ADSORPTION_METHOD with no range
                        ' check.
                        Adsorption.Model_Type = CType(DBController.convertDBInteger(dataList("ad.Model_Type")), ChemFlux.ChemModelSettings.ADSORPTION_METHOD)
                        ' Kd, K, N, Alpha and Beta are stored on the CHEMFLUX settings as adsKd
                        ' through adsBeta, one column each.
                        SoilSettings_CHEMFLUX.adsKd = DBController.convertDBDouble(dataList("ad.Kd"))
                        SoilSettings_CHEMFLUX.adsK = DBController.convertDBDouble(dataList("ad.K"))
                        SoilSettings_CHEMFLUX.adsN = DBController.convertDBDouble(dataList("ad.N"))
                        SoilSettings_CHEMFLUX.adsAlpha = DBController.convertDBDouble(dataList("ad.Alpha"))
                        SoilSettings_CHEMFLUX.adsBeta = DBController.convertDBDouble(dataList("ad.Beta"))
                        ' Adsorption.c comes from "ad.c" and is separate from the CHEMFLUX
                        ' constants above.
                        Adsorption.c = DBController.convertDBDouble(dataList("ad.c"))
                        Adsorption.Adsorption_Temperature = DBController.convertDBDouble(dataList("ad.Adsorption_Temperature"))
                    End If
                End If

                ' Diffusion is created when missing and holds test metadata, a fitted parameter,
                ' Cf and Ds, and drying and wetting curves.
                If dataList.ContainsKey("di.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("di.SoilGUID")) <> Nothing Then
                        If Diffusion Is Nothing Then Diffusion = New Diffusion(SoilGUID, SoilID)
                        Diffusion.Diffusion_Test_Method = DBController.convertDBString(dataList("di.Diffusion_Test_Method"))
                        Diffusion.Diffusion_Technician = DBController.convertDBString(dataList("di.Diffusion_Technician"))
                        Diffusion.Diffusion_Lab_Notes = DBController.convertDBString(dataList("di.Diffusion_Lab_Notes"))
                        Diffusion.Diffusion_Test_Date = DBController.convertDBDate(dataList("di.Diffusion_Test_Date"))
                        Diffusion.Diffusion_Specimen_ID = DBController.convertDBString(dataList("di.Diffusion_Specimen_ID"))
                        ' Diffusion_Fit_Type is cast to SWCC_METHOD, like the fit types in the
                        ' heat and thermal groups.
                        Diffusion.Diffusion_Fit_Type = CType(DBController.convertDBInteger(dataList("di.Diffusion_Fit_Type")), Materials.SVFlux.SWCC.SWCC_METHOD)
                        Diffusion.Diffusion_Parameter = DBController.convertDBDouble(dataList("di.Diffusion_Parameter"))
                        Diffusion.Cf = DBController.convertDBDouble(dataList("di.Cf"))
                        Diffusion.Ds = DBController.convertDBDouble(dataList("di.Ds"))
                        Diffusion.Diffusion_Test = DBController.convertDBBoolean(dataList("di.Diffusion_Test"))
                        Diffusion.Diffusion_Predicted = DBController.convertDBBoolean(dataList("di.Diffusion_Predicted"))
                        Diffusion.Diffusion_Error = DBController.convertDBDouble(dataList("di.Diffusion_Error"))
                        ' The drying curve's three coefficients are add, ndd and mdd. Its source
                        ' is cast to Diffusion.DRYING_SOURCE.
                        Diffusion.add = DBController.convertDBDouble(dataList("di.add"))
                        Diffusion.ndd = DBController.convertDBDouble(dataList("di.ndd"))
                        Diffusion.mdd = DBController.convertDBDouble(dataList("di.mdd"))
                        Diffusion.Diffusion_Drying_Fit = DBController.convertDBBoolean(dataList("di.Diffusion_Drying_Fit"))
                        Diffusion.Diffusion_Drying_Source = CType(DBController.convertDBInteger(dataList("di.Diffusion_Drying_Source")), Materials.Diffusion.DRYING_SOURCE)
                        Diffusion.Diffusion_Drying_Fit_Error = DBController.convertDBDouble(dataList("di.Diffusion_Drying_Fit_Error"))
                        ' The wetting curve has coefficients adw, ndw and mdw, a fit flag and an
                        ' error, but no source column.
                        Diffusion.adw = DBController.convertDBDouble(dataList("di.adw"))
                        Diffusion.ndw = DBController.convertDBDouble(dataList("di.ndw"))
                        Diffusion.mdw = DBController.convertDBDouble(dataList("di.mdw"))
                        Diffusion.Diffusion_Wetting_Fit = DBController.convertDBBoolean(dataList("di.Diffusion_Wetting_Fit"))
                        Diffusion.Diffusion_Wetting_Fit_Error = DBController.convertDBDouble(dataList("di.Diffusion_Wetting_Fit_Error"))
                    End If
                End If

                ' The strength group reuses or creates aSlopeSoil and its MaterialStrength. It
                ' then fills every strength model, whichever one is selected.
                If dataList.ContainsKey("ss.SoilGUID") Then
                    If DBController.convertDBGUID(dataList("ss.SoilGUID")) <> Nothing Then
                        If aSlopeSoil Is Nothing Then aSlopeSoil = New EvneRa.Common.Slope_Soil
                        If aSlopeSoil.MaterialStrength Is Nothing Then aSlopeSoil.MaterialStrength = New EvneRa.Common.MaterialStrength
                        ' The selected strength method is stored on this soil's
                        ' MaterialStrengthIndex, not on aSlopeSoil or MaterialStrength.
                        MaterialStrengthIndex = CType(DBController.convertDBInteger(dataList("ss.Shear_Strength_Method")), EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX)

                        ' HoekBrown and the other nested model objects are not created here. They
                        ' must already exist on MaterialStrength when these assignments run, or a
                        ' NullReferenceException stops the load.
                        aSlopeSoil.MaterialStrength.HoekBrown.UCS = DBController.convertDBDouble(dataList("ss.HB_UCS"))
                        aSlopeSoil.MaterialStrength.HoekBrown.mb = DBController.convertDBDouble(dataList("ss.HB_mb"))
                        aSlopeSoil.MaterialStrength.HoekBrown.s = DBController.convertDBDouble(dataList("ss.HB_s"))
                        aSlopeSoil.MaterialStrength.HoekBrown.mr = DBController.convertDBDouble(dataList("ss.HB_mr"))
                        aSlopeSoil.MaterialStrength.HoekBrown.sr = DBController.convertDBDouble(dataList("ss.HB_sr"))
                        aSlopeSoil.MaterialStrength.HoekBrown.mi = DBController.convertDBDouble(dataList("ss.HB_mi"))
                        aSlopeSoil.MaterialStrength.HoekBrown.GSI = DBController.convertDBDouble(dataList("ss.HB_GSI"))
                        aSlopeSoil.MaterialStrength.HoekBrown.D = DBController.convertDBDouble(dataList("ss.HB_D"))

                        ' The generalized model adds a, ar and md to the fields of the basic
                        ' HoekBrown model, each read from an "ss.HBG_*" key.
                        aSlopeSoil.MaterialStrength.HoekBrown_Gen.UCS = DBController.convertDBDouble(dataList("ss.HBG_UCS"))
                        aSlopeSoil.MaterialStrength.HoekBrown_Gen.mb = DBController.convertDBDouble(dataList("ss.HBG_mb"))
                        aSlopeSoil.MaterialStrength.HoekBrown_Gen.a = DBController.convertDBDouble(dataList("ss.HBG_a"))
                        aSlopeSoil.MaterialStrength.HoekBrown_Gen.s = DBController.convertDBDouble(dataList("ss.HBG_s"))
                        aSlopeSoil.MaterialStrength.HoekBrown_Gen.mr = DBController.convertDBDouble(dataList("ss.HBG_mr"))
                        aSlopeSoil.MaterialStrength.HoekBrown_Gen.ar = DBController.convertDBDouble(dataList("ss.HBG_ar"))
                        aSlopeSoil.MaterialStrength.HoekBrown_Gen.sr = DBController.convertDBDouble(dataList("ss.HBG_sr"))
                        aSlopeSoil.MaterialStrength.HoekBrown_Gen.mi = DBController.convertDBDouble(dataList("ss.HBG_mi"))
                        aSlopeSoil.MaterialStrength.HoekBrown_Gen.GSI = DBController.convertDBDouble(dataList("ss.HBG_GSI"))
                        aSlopeSoil.MaterialStrength.HoekBrown_Gen.D = DBController.convertDBDouble(dataList("ss.HBG_D"))
                        aSlopeSoil.MaterialStrength.HoekBrown_Gen.md = DBController.convertDBDouble(dataList("ss.HBG_md"))

                        ' The BartonBandis object gets three values, phir, JRC and JCS, from
                        ' "ss.BB_*" keys.
                        aSlopeSoil.MaterialStrength.BartonBandis.phir = DBController.convertDBDouble(dataList("ss.BB_phir"))
                        aSlopeSoil.MaterialStrength.BartonBandis.JRC = DBController.convertDBDouble(dataList("ss.BB_JRC"))
                        aSlopeSoil.MaterialStrength.BartonBandis.JCS = DBController.convertDBDouble(dataList("ss.BB_JCS"))

                        ' The MorhCoulomb object stores cohesion as c and the friction angle as
                        ' Phai, from "ss.MC_c" and "ss.MC_Phai".
                        aSlopeSoil.MaterialStrength.MorhCoulomb.c = DBController.convertDBDouble(dataList("ss.MC_c"))
                        aSlopeSoil.MaterialStrength.MorhCoulomb.Phai = DBController.convertDBDouble(dataList("ss.MC_Phai"))

                        ' PowerCurve_1 holds c, a and b.
                        aSlopeSoil.MaterialStrength.PowerCurve_1.c = DBController.convertDBDouble(dataList("ss.PC1_c"))
                        aSlopeSoil.MaterialStrength.PowerCurve_1.a = DBController.convertDBDouble(dataList("ss.PC1_a"))
                        aSlopeSoil.MaterialStrength.PowerCurve_1.b = DBController.convertDBDouble(dataList("ss.PC1_b"))

                        ' PowerCurve_2 adds a fourth value, d, to the same three fields.
                        aSlopeSoil.MaterialStrength.PowerCurve_2.c = DBController.convertDBDouble(dataList("ss.PC2_c"))
                        aSlopeSoil.MaterialStrength.PowerCurve_2.a = DBController.convertDBDouble(dataList("ss.PC2_a"))
                        aSlopeSoil.MaterialStrength.PowerCurve_2.b = DBController.convertDBDouble(dataList("ss.PC2_b"))
                        aSlopeSoil.MaterialStrength.PowerCurve_2.d = DBController.convertDBDouble(dataList("ss.PC2_d"))

                    End If
                End If

            End If

        End Sub
    End Class

End Namespace
