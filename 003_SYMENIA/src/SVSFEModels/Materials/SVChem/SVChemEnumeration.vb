' Serializable chemical transport options: phase designation, Henry's law method, adsorption
' method and type, dispersion and diffusion phases, and diffusion method. Each member is labelled
' through a Description attribute. Several of these enumerations pin explicit numbers, which keep
' their values if the members are reordered.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace SVSFEModels.Materials.SVChem

#Region "SVSFEModels.Material.SVChem"

''' <summary>
''' Values 0 through 3 are pinned, so henry stays 3 even if the members are reordered.
''' </summary>
<Serializable()> Public Enum Phase_Designation
    <Description("Aqueous Concentration S(i,w)")> aqueous = 0
    <Description("Adsorbed Concentration S(i,m)")> solid = 1
    <Description("Gas Concentration S(i,g)")> gas = 2
    <Description("Henry Constant (Dimensionless)")> henry = 3
End Enum

''' <summary>
''' Hoff is 0, so a field of this type that is left unset selects it.
''' </summary>
<Serializable()> Public Enum HenryLaw_Method
    <Description("Hoffmann et al.")> Hoff
    <Description("Multiple Compounds")> Multi
    <Description("Water Vapor Pressure")> Wvp
End Enum

<Serializable()> Public Enum Adsorption_Method
    <Description("Conservative Transport (No Adsorption)")> Conservative
    <Description("Linear Isotherm")> Linear
    <Description("Freundlich Isotherm")> Freundlich
    <Description("Modified Freundlich")> ModifiedFreundlich
    <Description("Langmuir Isotherm")> Langmuir
End Enum

<Serializable()> Public Enum Adsorption_Type
    <Description("Temperature Diff.")> ltype = 0
    <Description("Saturation Diff.")> vtype = 1
End Enum

<Serializable()> Public Enum Disp_Phase
    <Description("Liquid Phase")> Liquid = 0
    <Description("Vapor Phase")> Vapor = 1
End Enum

''' <summary>
''' A separate type that repeats Disp_Phase's names and values, Liquid 0 and Vapor 1.
''' </summary>
<Serializable()> Public Enum Diff_Phase
    <Description("Liquid Phase")> Liquid = 0
    <Description("Vapor Phase")> Vapor = 1
End Enum

<Serializable()> Public Enum DIFFUSION_METHOD
    <Description("None")> NONE
    <Description("Constant D*")> CONSTANT
    ''' <summary>
    ''' The brackets escape FUNCTION, a VB keyword, so the member is named FUNCTION and has the
    ''' value 2.
    ''' </summary>
    <Description("D* Functional Relationship")> [FUNCTION]
    <Description("Data")> DATA
End Enum

#End Region
End Namespace
