' Serializable viscosity model choices; each EnumMember attribute makes DataContractSerializer
' write the member by its name, so renaming a member changes its serialized form.
Imports System.Runtime.Serialization

Namespace SVSFEModels.Materials.SVFluid.Viscosity
#Region "SVSFEModels.Material.SVFluid.Viscosity"
<Serializable()> Public Enum FLUID_VISCOSITY_TYPES
    <EnumMember> Constant
    <EnumMember> Data
    <EnumMember> Water_Viscosity_Equation
    <EnumMember> Oil_Viscosity_Equation
    <EnumMember> Gas_Viscosity_Equation
    <EnumMember> Water_Viscosity_Temperature_FEHM
    <EnumMember> Slurry_Viscosity_Einstein
    <EnumMember> Slurry_Viscosity_Guth_Simha
    <EnumMember> Slurry_Viscosity_Thomas
End Enum
#End Region

End Namespace
