' Serializable option sets for the snow climate boundary condition: how snow cover is modelled,
' and how precipitation, new snow density, compaction, thermal conductivity, melting, melt factor
' and Hwang cover inputs are specified. Each member's DescriptionAttribute holds its display text
' separately from the member name, so renaming a member leaves that text unchanged, and editing
' the text leaves the name unchanged. None of these enumerations pins explicit numbers, so values
' count up from 0 in declaration order. Inserting or reordering members shifts every later value
' that has been stored as a number.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace SVSFEModels.ClimateBC.Snow
#Region "Snow Cover Tye"
''' <summary>
''' Snow_Precipitation is 0, so any field of this type that is left unset selects it.
''' </summary>
<Serializable()> Public Enum SNOW_COVER_TYPE
    Snow_Precipitation
    Expilicit_Depth_HWang_1976
End Enum

''' <summary>
''' Constant is 0 and Precipitation_Air_Temperature_Based is 4, taken from declaration order rather
''' than from the description text.
''' </summary>
<Serializable()> Public Enum SNOW_PRECIPITATION_METHOD
    <Description("Constant")> Constant 'Constant 
    <Description("Precipitation (Expression)")> Expression
    <Description("Precipitation (User Input Data)")> Linear_Time_Data
    <Description("Precipitation (Linear in Time)")> Step_Time_Data
    <Description("Precipitation (Precipitation - Air Temperature Based)")> Precipitation_Air_Temperature_Based
End Enum

<Serializable()> Public Enum NEW_SNOW_DENSITY_METHOD
    <Description("Equation (Anderson 1976)")> Anderson_1976
    <Description("Equation (Linear: Calculated  by Jansson etal 2003)")> Linear_Jansson_etal
    <Description("Equation (Exponent: Calculated  by Jansson etal 2003)")> Exponent_Jansson_etal
End Enum


#End Region

#Region "Snow Compaction"
''' <summary>
''' Density_Constant is 0 and Jordan_Anderson_Densification_1991 is 5; the last two members are
''' labelled as equations rather than as supplied densities.
''' </summary>
<Serializable()> Public Enum SNOW_COMPACTION_METHOD
    <Description("Density (Constant)")> Density_Constant
    <Description("Density (Expression)")> Density_Expression
    <Description("Density (User Input Data)")> Linear_Time_Density
    <Description("Density (New Snow Density Calculated)")> New_Snow_Density
    <Description("Equation (Linear Model: Jansson 1998)")> Linear_Model_Jansson_1998
    <Description("Equation (Jordan 1991)")> Jordan_Anderson_Densification_1991 'a. Jordan 1991
End Enum
#End Region

#Region "Snow Thermal Conductivity"
<Serializable()> Public Enum SNOW_THERMAL_CONDUCTIVITY_METHOD
    <Description("Constant")> Constant
    <Description("Expression")> Expression
    <Description("Yen 1965 Equation")> Yen_Equation
End Enum
#End Region


#Region "Snow melting method"
''' <summary>
''' None is 0, so a field of this type that is left unset selects no melting.
''' </summary>
<Serializable()> Public Enum SNOW_MELTING_METHOD
    <Description("None")> None
    <Description("Constant")> Constant   'a. Jordan 1991
    <Description("Expresion")> Expresion
    <Description("Degree-Day Factor")> Degree_Day_Factor  'b. Jordan 1991 (should be SAME as a and b are same thing, different name because Jordan might have two variations.
    <Description("Energy Balance")> Energy_Balance
End Enum

<Serializable()> Public Enum SNOW_MELT_FACTOR_METHOD
    <Description("Constant")> Constant
    <Description("Expression")> Expression
    <Description("Linear Time Data")> Linear_Time_Data
    <Description("Sine Function")> Sine_Function
End Enum
#End Region


#Region "Hwang 1976 snow accumulation and metling method"
''' <summary>
''' There are seven input forms, numbered 0 for Constant through 6 for Linear_LocationXYZ_Data.
''' </summary>
<Serializable()> Public Enum HWANG_SNOW_COVER_METHOD
    <Description("Constant")> Constant
    <Description("Expression")> Expression
    <Description("Linear Time Data")> Linear_Time_Data
    <Description("Linear Time Location XY Data")> Linear_Time_LocationXY_Data
    <Description("Linear Time Location XYZ Data")> Linear_Time_LocationXYZ_Data
    <Description("Linear Location XY Data")> Linear_LocationXY_Data
    <Description("Linear Location XYZ Data")> Linear_LocationXYZ_Data
End Enum
#End Region
End Namespace
