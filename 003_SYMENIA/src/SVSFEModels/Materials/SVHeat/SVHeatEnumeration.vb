' Serializable heat-transfer material options: graph influence factors, conductivity method, C
' formulation, SFCC method, permeability reduction and Cote-Konrad soil texture, with display text
' held in Description attributes. Several of these enumerations pin explicit numbers, and new
' members must not disturb those numbers once values are stored.
Imports System.ComponentModel

Namespace SVSFEModels.Materials.SVHeat
#Region "SVSFEModels.Material.SVHeat"

''' <summary>
''' Starts at 1, so 0, the value of a field left unset, names no member.
''' </summary>
<Serializable()> Public Enum GRAPH_INFLUCE_FACTORS
    <Description("Temperature")> Temperature = 1
    <Description("Water Content")> WaterContent = 2
    <Description("Dry Density")> DryDensity = 3
End Enum

<Serializable()> Public Enum COND_METHOD
    <Description("None")> None
    <Description("Laboratory data")> LaboratoryData
    ''' <summary>
    ''' deVries is pinned to 3, which leaves 2 unused. Later members continue from it, so Johansen
    ''' is 4 and Peltatra_Fit is 11.
    ''' </summary>
    <Description("DeVries Model")> deVries = 3
    <Description("Johansen Model")> Johansen
    <Description("Johanson_LRG Model")> Johanson_LRG
    <Description("Cote_Konrad Model")> Cote_Konrad
    <Description("Constant Expression")> ConstantExpression
    <Description("Snow (Yen & Walton 1965)")> Snow_Yen_1965
    <Description("FEHM Temperature-Linear")> Fehm_LinearTemperature
    <Description("FEHM Sat-Dependent")> Fehm_SatDependent
    <Description("Quadratic Fit to Laboratory Data")> Peltatra_Fit
End Enum

''' <summary>
''' Also runs from 1 to 4 with no zero member; LaboratoryData is 4 here, while
''' COND_METHOD.LaboratoryData is 1.
''' </summary>
<Serializable()> Public Enum C_FORMULATION
    constant = 1
    Newman = 2
    Rock = 3
    LaboratoryData = 4
End Enum

''' <summary>
''' Values count up from 0: LaboratoryDataWarming is 12, and the three trailing members are 13
''' through 15.
''' </summary>
<Serializable()> Public Enum SFCC_METHOD
    <Description("None")> None
    <Description("Constant Temperature")> Expression
    <Description("Laboratory Data")> LaboratoryData
    <Description("Estimated by SWCC")> EstimatedBySWCC
    <Description("Tice and Sand Fit")> TiceAndsonFit
    <Description("Multi-linear Estimation")> MultiLinearEstimation
    <Description("Exponential Function")> ExponentialFunc
    <Description("Snow Expression")> Snow_Jordan_1991
    <Description("Black (1957) Cooling - P-T Based")> BLACK_COOLING_PTF
    <Description("Black (1957) Warming - P-T Based")> BLACK_WARMING_PTF
    <Description("Reduced Cooling to Laboratory Data")> COOLING_FIT
    <Description("Reduced Warming to Laboratory Data")> WARMING_FIT
    <Description("Laboratory Warming Data")> LaboratoryDataWarming
    ''' <summary>
    ''' Unlike the rest of this enumeration, the last three members carry no DescriptionAttribute,
    ''' so a reflection lookup finds no description for them.
    ''' </summary>
    EstimatedBySFCCEquation
    EstimatedBySWCCNoHysteresis
    EstimatedBySWCCWithHysteresis
End Enum

<Serializable()> Public Enum PERM_REDUCTION_METHOD
    <Description("None")> None
    <Description("Laboratory data")> LaboratoryData
    <Description("Jame & Norum Model")> JameMethod
    <Description("FOS & SWCC K Reduction")> swccMethod
End Enum

''' <summary>
''' Pinned to 0 through 3, so the numbers stay fixed if the members are reordered.
''' </summary>
<Serializable()> Public Enum COTE_KONRAD_SOIL_TEXTURE
    <Description("Gravel Coarse Sands")> GRAVEL_COARSE_SANDS = 0
    <Description("Medium and Fine Sand")> MEDIDUM_AND_FINE_SAND = 1
    <Description("Silty Clayey Soils")> SILTY_CLAYEY_SOILS = 2
    <Description("Organic Fibrous Soils Peats")> ORGANIC_FIBROUS_SOILS_PEATS = 3
End Enum

#End Region

End Namespace
