' Serializable solids options; the test method and initial option enumerations start at 1 with no
' zero member, while A_B_OPTION pins NONE to 0.
Imports System.ComponentModel

Namespace SVSFEModels.Materials.SVSolid
#Region "SVSFEModels.Material.SVSolid"
<Serializable()> Public Enum COMPTESTMETHOD
    Triaxial = 1
    Oedometer = 2
End Enum

<Serializable()> Public Enum INITIAL_NE_OPTION
    Gitriana_equation = 1
    <Description("User given constant")> user_given_constant = 2
End Enum

<Serializable()> Public Enum A_B_OPTION
    <Description("No equation")> NONE = 0
    <Description("Given constant")> CONSTANT = 1
    <Description("Defined by a function")> [FUNCTION] = 2
End Enum

#End Region

End Namespace
