Namespace SVSFEModels.ClimateBC
Partial Public Class Climate

    ''' <summary>
    ''' Catalogue of boundary-condition variables, kept in insertion order. The constructor below
    ''' adds 8 GLOBAL entries at indices 0-7, then 34 PER_BOUNARY entries from index 8, for 42 in
    ''' all. Inserting or moving a block shifts the index of every later entry.
    ''' </summary>
    Public Shared _EBCVariableList As New List(Of EBC_VARIABLE)
    ''' <summary>
    ''' Untyped ArrayList, so items come back as Object and must be cast to HEAT_N_FACTOR before
    ''' their fields can be read.
    ''' </summary>
    Public Shared _NFactorList As New ArrayList

    ''' <summary>
    ''' Runs once, before the first use of any Shared member of Climate or the first instance. The
    ''' field initializers above run before this body, so both lists already exist when the Adds
    ''' start. Only one Shared Sub New may exist across all partial files of Climate. If this body
    ''' throws, every later access to the type throws TypeInitializationException.
    ''' </summary>
    Shared Sub New()
        ' One variable is reused for every entry, so any field a block leaves unset keeps the
        ' value from the block before it. A few blocks below depend on this. Reordering blocks, or
        ' changing a field in one block, can silently change the entries that follow.
        Dim varRecord As EBC_VARIABLE

        ' All GLOBAL entries are added first. Per-boundary entries start at PE.
        varRecord.Variable = "Ta"
        ' Ta ends up at index 0. For each GLOBAL entry except Climate Type, ShortForm holds the
        ' same text as Variable. Variable is distinct across all 42 entries, so it is the one
        ' field that identifies every entry on its own.
        varRecord.ShortForm = "Ta"
        varRecord.Description = "Air Temperature"
        ' All eight GLOBAL entries set Evaporation, Rate, ForSVFlux and SVCoreVar True. Within
        ' this block only UnitType, ForSVHeat, Thornthwaite and FlexPDEVar ever vary, so a
        ' selection on any other flag returns either all of the GLOBAL entries or none of them.
        varRecord.Type = EBC_VARIABLE_TYPE.GLOBAL
        ' UnitType is a plain string literal that no constant or enum checks. Spelling and case
        ' therefore vary across the list, as with volume and Volume or length and Length further
        ' down. Code that compares UnitType must use the exact text given in each block.
        varRecord.UnitType = "Temperature"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        ' No entry in the list sets more than one of Rate, AreaIntegral and TimeIntegral True.
        ' Code can branch on the three as mutually exclusive cases.
        varRecord.Rate = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.SnowCoverIncluded = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        ' Ta, Ts and RHair are the only GLOBAL entries with ForSVHeat True. From uvsat through
        ' Climate Type it is False.
        varRecord.ForSVHeat = True
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        ' No GLOBAL entry sets IsSummaryPlot or IsAccumSummaryPlot True, so every entry a
        ' summary-plot selection returns is PER_BOUNARY.
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        ' List.Add does no key or duplicate check. If a block were added twice, the list would
        ' hold two entries with the same Variable, and a search that stops at the first match
        ' would return the earlier one.
        _EBCVariableList.Add(varRecord)

        ' Index 1. Every field set here matches the Ta block except Variable, ShortForm and
        ' Description, so Ta and Ts fall into exactly the same flag-based selections.
        varRecord.Variable = "Ts"
        varRecord.ShortForm = "Ts"
        varRecord.Description = "Surface Soil Temperature"
        varRecord.Type = EBC_VARIABLE_TYPE.GLOBAL
        varRecord.UnitType = "Temperature"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = True
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' This block does not set IsSummaryPlot or IsAccumSummaryPlot. It inherits False for both
        ' from the Ts block above.
        varRecord.Variable = "RHair"
        ' Index 2. Apart from UnitType and the two inherited plot flags, RHair sets the same flag
        ' values as Ta and Ts, including ForSVHeat True.
        varRecord.ShortForm = "RHair"
        varRecord.Description = "Air Relative Humidity"
        varRecord.Type = EBC_VARIABLE_TYPE.GLOBAL
        ' No other entry uses % as its UnitType.
        varRecord.UnitType = "%"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = True
        _EBCVariableList.Add(varRecord)

        ' SnowCoverIncluded is not set here and is inherited as False from the RHair block.
        varRecord.Variable = "uvsat"
        ' Index 3. uvsat, uvsata and uva are the only entries with UnitType Stress, and they hold
        ' identical flag values. Flags alone cannot tell them apart; only Variable, ShortForm and
        ' Description do.
        varRecord.ShortForm = "uvsat"
        varRecord.Description = "Saturation pore-air vapor pressure"
        varRecord.Type = EBC_VARIABLE_TYPE.GLOBAL
        varRecord.UnitType = "Stress"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        ' This is the first GLOBAL entry with ForSVHeat False. It is also the only flag that
        ' separates the three Stress entries from the Ta, Ts and RHair group.
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' Index 4. This block matches uvsat field for field apart from the three name fields.
        varRecord.Variable = "uvsata"
        varRecord.ShortForm = "uvsata"
        varRecord.Description = "Saturation air vapor pressure"
        varRecord.Type = EBC_VARIABLE_TYPE.GLOBAL
        varRecord.UnitType = "Stress"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' Index 5, the last of the three Stress entries. After this Add the list holds six
        ' entries.
        varRecord.Variable = "uva"
        varRecord.ShortForm = "uva"
        varRecord.Description = "Air partial vapor pressure"
        varRecord.Type = EBC_VARIABLE_TYPE.GLOBAL
        varRecord.UnitType = "Stress"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' Dvap and Climate Type are the only GLOBAL entries with FlexPDEVar False.
        varRecord.Variable = "Dvap"
        ' Index 6. Dvap's values match uva's in every flag except FlexPDEVar. No other entry uses
        ' the UnitType Diffusion.
        varRecord.ShortForm = "Dvap"
        varRecord.Description = "Diffusion Coefficient of vapour through air"
        varRecord.Type = EBC_VARIABLE_TYPE.GLOBAL
        varRecord.UnitType = "Diffusion"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = False
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' ShortForm and UnitType are left empty. This is the only entry in the list with
        ' Thornthwaite True.
        varRecord.Variable = "Climate Type"
        ' Index 7 and the last GLOBAL entry. Because ShortForm is empty here, a lookup on
        ' ShortForm has to skip this entry, and only Variable or Description can find it.
        varRecord.ShortForm = ""
        varRecord.Description = "Classification of Climate"
        varRecord.Type = EBC_VARIABLE_TYPE.GLOBAL
        varRecord.UnitType = ""
        varRecord.Evaporation = True
        varRecord.Thornthwaite = True
        varRecord.Penman = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = False
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        ' After this Add, Count is 8, so the next Add places PE at index 8, where the per-boundary
        ' entries begin.
        _EBCVariableList.Add(varRecord)


        ' From here most quantities come as a group of up to three entries. The rate entry has
        ' Rate True and UnitType FluxPerArea. The Flux entry has AreaIntegral True, IsSummaryPlot
        ' True and UnitType flux. The Cumulative entry has TimeIntegral True, IsAccumSummaryPlot
        ' True and UnitType Volume. PE, AE and PT are the only groups with PlotNegative True.
        varRecord.Variable = "PE"
        ' Index 8. The PE group spans indices 8 to 10 in the order rate, Flux, Cumulative. The
        ' same order holds for AE at 11 to 13, Precipitation at 14 to 16 and PT at 33 to 35.
        varRecord.ShortForm = "PE"
        varRecord.Description = "Potential Evaporation"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "FluxPerArea"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        ' Potential is True across the PE group and False across the AE group. It is the only flag
        ' that differs between PE, PE Flux, PE Cumulative and their AE counterparts.
        varRecord.Potential = True
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.IsAccumSummaryPlot = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = True
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        ' The order of assignments inside a block has no effect. Only the values held when Add
        ' runs matter, which is why some blocks set SnowCoverIncluded or IsAccumSummaryPlot first
        ' and others set it last.
        varRecord.SnowCoverIncluded = False
        _EBCVariableList.Add(varRecord)


        ' Index 9. ShortForm differs from Variable for every Flux and Cumulative entry. Each
        ' Cumulative ShortForm is the matching Flux ShortForm with T in front, as with PEF and
        ' TPEF. That holds for all nine pairs, down to IN and TIN.
        varRecord.Variable = "PE Flux"
        varRecord.ShortForm = "PEF"
        varRecord.Description = "Potential Evaporation Flux"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        ' Every entry with AreaIntegral True uses lowercase flux as its UnitType.
        varRecord.UnitType = "flux"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = True
        varRecord.FBC = False
        varRecord.Rate = False
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = True
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = True
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = True
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' Index 10, which closes the PE group.
        varRecord.Variable = "PE Cumulative"
        varRecord.ShortForm = "TPEF"
        varRecord.Description = "Potential Evaporation Cumulative"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        ' Seven cumulative entries use Volume with a capital V. TSPF and TSMF spell it volume, so
        ' an ordinal comparison against Volume misses those two.
        varRecord.UnitType = "Volume"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = True
        varRecord.FBC = False
        varRecord.Rate = False
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = True
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = True
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = True
        _EBCVariableList.Add(varRecord)

        ' Index 11. AE Flux and AE Cumulative follow at 12 and 13.
        varRecord.Variable = "AE"
        varRecord.ShortForm = "AE"
        varRecord.Description = "Actual Evaporation"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "FluxPerArea"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = True
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        varRecord.Variable = "AE Flux"
        varRecord.ShortForm = "AEF"
        varRecord.Description = "Actual Evaporation Flux"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "flux"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = False
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = True
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = True
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = True
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)


        ' Index 13. After this Add, Count is 14.
        varRecord.Variable = "AE Cumulative"
        varRecord.ShortForm = "TAEF"
        varRecord.Description = "Actual Evaporation Cumulative"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "Volume"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = False
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = True
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = True
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = True
        _EBCVariableList.Add(varRecord)

        ' Precipitation, Runoff, Flux and Infiltration are the only entries with FBC True. All of
        ' them have Evaporation False.
        varRecord.Variable = "Precipitation"
        ' Index 14. Variable, ShortForm and Description all hold the same text here.
        varRecord.ShortForm = "Precipitation"
        varRecord.Description = "Precipitation"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "FluxPerArea"
        ' This is the first False Evaporation in the list; every entry at indices 0 to 13 has it
        ' True.
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = True
        varRecord.Rate = True
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' Index 15. Like PE Flux and AE Flux it has AreaIntegral and IsSummaryPlot True, but it
        ' has FBC True, and Evaporation, Potential and PlotNegative False.
        varRecord.Variable = "Precipitation Flux"
        varRecord.ShortForm = "PRF"
        varRecord.Description = "Precipitation Flux"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "flux"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = True
        varRecord.Rate = False
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = True
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = True
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)


        ' Index 16, the last of the Precipitation group.
        varRecord.Variable = "Precipitation Cumulative"
        varRecord.ShortForm = "TPRF"
        varRecord.Description = "Precipitation Cumulative"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "Volume"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = True
        varRecord.Rate = False
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = True
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = True
        _EBCVariableList.Add(varRecord)

        ' SPF, TSPF, SMF, TSMF, SWE and DSnow are the only entries with SnowCoverIncluded True.
        ' All six have SVCoreVar False.
        varRecord.Variable = "SPF"
        ' Index 17. The snow precipitation quantity has no rate entry. Its pair starts at the
        ' area-integrated SPF and continues with TSPF.
        varRecord.ShortForm = "SPF"
        varRecord.Description = "Snow Precipitation Flux"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "flux"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        ' Unlike the Precipitation group, SPF and TSPF keep FBC False, so a selection on FBC
        ' returns Precipitation's three entries but neither snow entry.
        varRecord.FBC = False
        varRecord.Rate = False
        varRecord.AreaIntegral = True
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.SnowCoverIncluded = True
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = False
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = True
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' Index 18. Description ends with a space, so an exact match on Snow Precipitation
        ' Cumulative without that space finds nothing.
        varRecord.Variable = "TSPF"
        varRecord.ShortForm = "TSPF"
        varRecord.Description = "Snow Precipitation Cumulative "
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "volume"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = False
        varRecord.SnowCoverIncluded = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = True
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = False
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = True
        _EBCVariableList.Add(varRecord)

        ' Index 19. SMF and TSMF, at 19 and 20, repeat SPF and TSPF field for field except
        ' Variable, ShortForm and Description.
        varRecord.Variable = "SMF"
        varRecord.ShortForm = "SMF"
        varRecord.Description = "Snow Melt Flux"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "flux"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = False
        varRecord.SnowCoverIncluded = True
        varRecord.AreaIntegral = True
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = False
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = True
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        varRecord.Variable = "TSMF"
        varRecord.ShortForm = "TSMF"
        varRecord.Description = "Snow Melt Cumulative"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "volume"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = False
        varRecord.SnowCoverIncluded = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = True
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = False
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = True
        _EBCVariableList.Add(varRecord)

        ' SWE and DSnow are the only snow entries with ForSVHeat True.
        varRecord.Variable = "SWE"
        ' Index 21. SWE has TimeIntegral True like the cumulative entries, but its UnitType is
        ' length and IsAccumSummaryPlot is False. SWE and Infiltration Cumulative are the only
        ' TimeIntegral entries outside IsAccumSummaryPlot.
        varRecord.ShortForm = "SWE"
        varRecord.Description = "Snow Water Equivalent"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        ' Lowercase length is used here and in DSnow, while RootDepth and RootTop use Length.
        varRecord.UnitType = "length"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = False
        varRecord.SnowCoverIncluded = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = True
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = True
        varRecord.SVCoreVar = False
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' Index 22. DSnow is the only entry with Rate, AreaIntegral and TimeIntegral all False, so
        ' a selection by any one of those forms leaves it out.
        varRecord.Variable = "DSnow"
        varRecord.ShortForm = "DSnow"
        varRecord.Description = "Snow Depth"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "length"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = False
        varRecord.SnowCoverIncluded = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = True
        varRecord.SVCoreVar = False
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' Re has PlotNegative False and SnowCoverIncluded False, and the Runoff block below
        ' inherits its PlotNegative from here.
        varRecord.Variable = "Re"
        ' Index 23. Re and LAI are the two entries whose UnitType is None.
        varRecord.ShortForm = "Re"
        varRecord.Description = "Evaporation Ratio"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "None"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = True
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        ' This line is needed because DSnow left SnowCoverIncluded True in varRecord. Without it
        ' Re, and every block after it that doesn't set the flag, would inherit True and join the
        ' snow selections.
        varRecord.SnowCoverIncluded = False
        _EBCVariableList.Add(varRecord)

        ' Runoff has no rate entry; its group starts at the area-integrated form. PlotNegative is
        ' not set here and is inherited as False from the Re block.
        varRecord.Variable = "Runoff"
        ' Index 24. ShortForm RO doesn't end in F the way PEF or NF do, but its cumulative partner
        ' still adds the T prefix, giving TRO.
        varRecord.ShortForm = "RO"
        varRecord.Description = "Runoff"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "flux"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = True
        varRecord.Rate = False
        varRecord.AreaIntegral = True
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.SnowCoverIncluded = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = True
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)


        ' Index 25. The Runoff group has two entries, not three.
        varRecord.Variable = "Runoff Cumulative"
        varRecord.ShortForm = "TRO"
        varRecord.Description = "Runoff Cumulative"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "Volume"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = True
        varRecord.Rate = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = True
        varRecord.Evapotranspiration = False
        varRecord.SnowCoverIncluded = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = True

        _EBCVariableList.Add(varRecord)

        ' PlotNegative is not set here and is inherited as False from the Runoff Cumulative block.
        ' Wind, Qn, rc and eva are the only entries with Penman True.
        varRecord.Variable = "Wind"
        ' Index 26. No other entry uses the UnitType velocity. Wind, Qn and rc all have ForSVHeat
        ' True, while eva, the fourth Penman entry, has it False.
        varRecord.ShortForm = "Wind"
        varRecord.Description = "Wind Speed"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "velocity"
        varRecord.Evaporation = True
        varRecord.Penman = True
        varRecord.Thornthwaite = False
        varRecord.Potential = True
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.SnowCoverIncluded = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = True
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' Index 27. Qn and rc set identical values in every field except the three name fields.
        varRecord.Variable = "Qn"
        varRecord.ShortForm = "Qn"
        varRecord.Description = "Net Radiation (Heat Budget)"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        ' The UnitType mm/day is shared by Qn, rc and eva and by no other entry.
        varRecord.UnitType = "mm/day"
        varRecord.Evaporation = True
        varRecord.Penman = True
        varRecord.Thornthwaite = False
        varRecord.Potential = True
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.SnowCoverIncluded = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = True
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        varRecord.Variable = "rc"
        varRecord.ShortForm = "rc"
        varRecord.Description = "Shortwave radiation"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "mm/day"
        varRecord.Evaporation = True
        varRecord.Penman = True
        varRecord.Thornthwaite = False
        varRecord.Potential = True
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.SnowCoverIncluded = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = True
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' Index 29. The Flux group sits between rc and eva, so the four Penman entries are not
        ' contiguous: Wind, Qn and rc are at 26 to 28, and eva is at 31.
        varRecord.Variable = "Flux"
        varRecord.ShortForm = "NF"
        varRecord.Description = "Boundary Flux"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "flux"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = True
        varRecord.Rate = False
        varRecord.AreaIntegral = True
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.SnowCoverIncluded = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = True
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' Index 30. Like Runoff, the Flux group has no rate entry.
        varRecord.Variable = "Flux Cumulative"
        varRecord.ShortForm = "TNF"
        varRecord.Description = "Boundary Flux Cumulative"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "Volume"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = True
        varRecord.Rate = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = True
        varRecord.Evapotranspiration = False
        varRecord.SnowCoverIncluded = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = True
        _EBCVariableList.Add(varRecord)

        ' Index 31. Variable, ShortForm and Description all hold the same text.
        varRecord.Variable = "eva"
        varRecord.ShortForm = "eva"
        varRecord.Description = "eva"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "mm/day"
        varRecord.Evaporation = True
        varRecord.Penman = True
        varRecord.Thornthwaite = False
        varRecord.Potential = True
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.SnowCoverIncluded = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' LAI, the three PT entries, RootDepth and RootTop are the only entries with
        ' Evapotranspiration True.
        varRecord.Variable = "LAI"
        ' Index 32. LAI is the first entry with Evapotranspiration True. It pairs that flag with
        ' Potential True and UnitType None.
        varRecord.ShortForm = "LAI"
        varRecord.Description = "Leaf Area Index"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "None"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = True
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = True
        varRecord.SnowCoverIncluded = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' Index 33. The PT group, at 33 to 35, differs from the PE group only in the three name
        ' fields and in Evapotranspiration being True. It therefore also keeps PlotNegative True.
        varRecord.Variable = "PT"
        varRecord.ShortForm = "PT"
        varRecord.Description = "Potential Transpiration"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "FluxPerArea"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = True
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = True
        varRecord.SnowCoverIncluded = False
        varRecord.PlotNegative = True
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        varRecord.Variable = "PT Flux"
        varRecord.ShortForm = "PTF"
        varRecord.Description = "Potential Transpiration Flux"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "flux"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = True
        varRecord.FBC = False
        varRecord.Rate = False
        varRecord.AreaIntegral = True
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = True
        varRecord.SnowCoverIncluded = False
        varRecord.PlotNegative = True
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = True
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' Index 35, which closes the PT group.
        varRecord.Variable = "PT Cumulative"
        varRecord.ShortForm = "TPTF"
        varRecord.Description = "Potential Transpiration Cumulative"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "Volume"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = True
        varRecord.FBC = False
        varRecord.Rate = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = True
        varRecord.Evapotranspiration = True
        varRecord.PlotNegative = True
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = True
        varRecord.SnowCoverIncluded = False
        _EBCVariableList.Add(varRecord)

        ' Index 36. RootDepth and RootTop, at 36 and 37, set every field alike except the three
        ' name fields.
        varRecord.Variable = "RootDepth"
        varRecord.ShortForm = "RootDepth"
        varRecord.Description = "Root Depth"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "Length"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = True
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = True
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        varRecord.SnowCoverIncluded = False
        _EBCVariableList.Add(varRecord)

        varRecord.Variable = "RootTop"
        varRecord.ShortForm = "RootTop"
        varRecord.Description = "Root Top"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "Length"
        varRecord.Evaporation = True
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = True
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = True
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        varRecord.SnowCoverIncluded = False
        _EBCVariableList.Add(varRecord)

        ' Every use flag here is False, so no flag-based selection picks RHsoil. PlotNegative is
        ' not set and is inherited as False from the RootTop block.
        varRecord.Variable = "RHsoil"
        ' Index 38.
        varRecord.ShortForm = "RHsoil"
        varRecord.Description = "Soil Surface Relative Humidity"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        ' Climate Type and RHsoil are the only two entries with an empty UnitType.
        varRecord.UnitType = ""
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        ' Rate is a form flag, not a use flag, and stays True here. A selection on Rate alone
        ' therefore still returns RHsoil.
        varRecord.Rate = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.SnowCoverIncluded = False
        varRecord.ForSVFlux = False
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = False
        varRecord.FlexPDEVar = False
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)


        ' Tair has the same Description as the GLOBAL Ta entry. A lookup by Description that scans
        ' from the start finds Ta, so Variable or Type must be used to tell them apart. Tair and
        ' RHsoil are the only entries with ForSVFlux False.
        varRecord.Variable = "Tair"
        ' Index 39. Tair is the only PER_BOUNARY entry whose UnitType is Temperature.
        varRecord.ShortForm = "Tair"
        varRecord.Description = "Air Temperature"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "Temperature"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = False
        varRecord.Rate = True
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = False
        ' With ForSVHeat True and ForSVFlux False, Tair appears in selections on ForSVHeat but not
        ' in those on ForSVFlux.
        varRecord.ForSVHeat = True
        varRecord.SVCoreVar = False
        varRecord.FlexPDEVar = True
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        varRecord.SnowCoverIncluded = False
        _EBCVariableList.Add(varRecord)

        ' Unlike the other Flux entries, this one has IsSummaryPlot False and FlexPDEVar False.
        varRecord.Variable = "Infiltration Flux"
        ' Index 40. Infiltration Flux keeps FBC True, like the Runoff and Flux entries.
        varRecord.ShortForm = "IN"
        varRecord.Description = "Infiltration Flux"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "flux"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = True
        varRecord.Rate = False
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = True
        varRecord.TimeIntegral = False
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = False
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)


        ' Unlike the other Cumulative entries, this one has IsAccumSummaryPlot False.
        varRecord.Variable = "Infiltration Cumulative"
        ' Index 41, the last entry. After this Add, Count is 42 and construction moves on to the
        ' n-factor table.
        varRecord.ShortForm = "TIN"
        varRecord.Description = "Infiltration Cumulative"
        varRecord.Type = EBC_VARIABLE_TYPE.PER_BOUNARY
        varRecord.UnitType = "Volume"
        varRecord.Evaporation = False
        varRecord.Penman = False
        varRecord.Thornthwaite = False
        varRecord.Potential = False
        varRecord.FBC = True
        varRecord.Rate = False
        varRecord.SnowCoverIncluded = False
        varRecord.AreaIntegral = False
        varRecord.TimeIntegral = True
        varRecord.Evapotranspiration = False
        varRecord.PlotNegative = False
        varRecord.ForSVFlux = True
        varRecord.ForSVHeat = False
        varRecord.SVCoreVar = True
        varRecord.FlexPDEVar = False
        varRecord.IsSummaryPlot = False
        varRecord.IsAccumSummaryPlot = False
        _EBCVariableList.Add(varRecord)

        ' Reference table of heat n-factors. A factor scales an air freezing or thawing index to
        ' the ground-surface index. For example, turf under snow gives 0.5 × 1000 air freezing
        ' degree-days = 500 at the surface. The values are display text, not numbers: some hold
        ' ranges, notes such as "(under snow)" or "or greater", or a dash where no value is given.
        ' Double.Parse would throw a FormatException on most of them.
        With _NFactorList
            ' Reused for every row like varRecord above. Each row sets all three fields, so
            ' nothing carries over.
            Dim factor As HEAT_N_FACTOR

            ' Row 0. The freezing text carries a note in parentheses after the number, so only its
            ' leading 0.29 is numeric.
            factor.description = "Soil Surface - spruce trees, brush, moss over peat"
            factor.freezing = "0.29 (under snow)"
            ' Even plain values such as 0.37 use a period as the decimal separator. Double.Parse
            ' under a culture that uses a comma would read them differently unless the invariant
            ' culture is passed.
            factor.thawing = "0.37"
            ' Inside the With block, .Add is the ArrayList's Add, which appends to the end. Row
            ' order is therefore the order of these blocks.
            .Add(factor)

            ' Row 1. A Contains match on brush, moss over peat hits both row 0 and row 1. The two
            ' descriptions also differ in the case of Surface, which matters to a case-sensitive
            ' prefix match.
            factor.description = "Soil surface - brush, moss over peat"
            factor.freezing = "0.25 (under snow)"
            factor.thawing = "0.73"
            .Add(factor)

            ' Row 2, the only row whose thawing factor is exactly 1.0.
            factor.description = "Turf"
            factor.freezing = "0.5 (under snow)"
            factor.thawing = "1.0"
            .Add(factor)

            ' Row 3. The thawing text is a lone dash. Splitting it on the hyphen gives two empty
            ' parts, so the lone dash needs its own check before any range splitting.
            factor.description = "Snow"
            factor.freezing = "1.0"
            factor.thawing = "-"
            .Add(factor)

            ' Row 4. Ranges are written as low, space, hyphen, space, high. For example, thawing
            ' 1.3 - 2 applied to 100 air thawing degree-days gives a surface index from 130 to
            ' 200.
            factor.description = "Gravel"
            factor.freezing = "0.6 - 1.0"
            factor.thawing = "1.3 - 2"
            .Add(factor)

            ' A "probable range for northern conditions" row does not name its surface. It
            ' qualifies the row added just before it, here Gravel, so it must stay directly after
            ' that row. The same description appears three times, so it cannot be used as a unique
            ' key.
            factor.description = "probable range for northern conditions"
            ' Row 5. Its freezing range, 0.9 - 0.95, lies inside Gravel's 0.6 - 1.0.
            factor.freezing = "0.9 - 0.95"
            factor.thawing = "-"
            .Add(factor)

            factor.description = "Ashphalt pavement"
            ' Splitting this text on the hyphen leaves 1.0 or greater as the upper part, so the
            ' upper bound is not a bare number.
            factor.freezing = "0.29 - 1.0 or greater"
            factor.thawing = "1.4 - 2.3"
            .Add(factor)

            ' Qualifies the asphalt row just above.
            factor.description = "probable range for northern conditions"
            ' Row 7. Its three fields are identical to row 5's. Only its position links it to the
            ' pavement row at index 6 rather than to Gravel.
            factor.freezing = "0.9 - 0.95"
            factor.thawing = "-"
            .Add(factor)

            ' Row 8. Its qualifier follows at index 9, the last row, so the table ends with 10
            ' rows.
            factor.description = "Concrete pavement"
            factor.freezing = "0.25 - 0.95"
            factor.thawing = "1.3 - 2.1"
            .Add(factor)

            ' Qualifies the concrete row just above.
            factor.description = "probable range for northern conditions"
            ' Row 9. Its freezing range, 0.7 - 0.9, differs from the 0.9 - 0.95 of rows 5 and 7.
            ' Because rows 5 and 7 are identical, the three qualifier rows can only be told apart
            ' by their position.
            factor.freezing = "0.7 - 0.9"
            factor.thawing = "-"
            .Add(factor)

        End With

    End Sub


End Class
End Namespace
