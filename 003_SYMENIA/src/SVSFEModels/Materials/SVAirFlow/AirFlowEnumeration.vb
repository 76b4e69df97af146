' Serializable air-flow material options: function type, volumetric water content method, air
' permeability method and relative permeability model, each labelled through Description
' attributes.
Imports System.ComponentModel

Namespace SVSFEModels.Materials.SVAirFlow

#Region "SVSFEModels.Material.SVAirFlow"
''' <summary>
''' UA and SA are pinned to 1 and 2, so no member is 0, and a field of this type that is left unset
''' holds a value with no name.
''' </summary>
<Serializable()> Public Enum DATA_FOV
    <Description("Unsaturated Function")> UA = 1
    <Description("Saturated Function")> SA = 2
End Enum

<Serializable()> Public Enum AIRFLOW_VWC_METHOD
    ''' <summary>
    ''' In this enumeration and the two that follow, None is 0, so a field that is left unset
    ''' selects None.
    ''' </summary>
    <Description("None")> None
    <Description("Air-Sat Saturation Curve")> AirSatConstant
    <Description("VWC (Volume Water Content)")> VWCConstant
    <Description("Saturation Curve (Sged 04)")> Saged
End Enum

<Serializable()> Public Enum AIR_PERM_METHOD
    <Description("None")> None
    <Description("Constant Value")> Constant
    <Description("Empirical Equation")> Equation
    <Description("User Input Data")> Data
    <Description("Intrinsic Permeability")> Intrinsic
    <Description("Estimated By Hydraulic Permeability")> EstimatedByHydroPerm
End Enum

<Serializable()> Public Enum AIR_RELATIVE_PERM_METHOD
    <Description("None")> None
    <Description("Brooks-Corey-Mualem")> BrooksCorey_Mualem
    <Description("Brooks-Corey-Burdine")> BrooksCorey_Burdine
    <Description("VanGenunchten-Mualem")> VanGenunchten_Mualem
    <Description("VanGenunchten-Burdine")> VanGenunchten_Burdine
End Enum

#End Region

End Namespace
