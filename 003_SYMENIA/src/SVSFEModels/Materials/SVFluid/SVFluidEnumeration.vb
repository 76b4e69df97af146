' Serializable fluid options for tortuosity, gas diffusion method and reaction rate, labelled
' through Description attributes.
Imports System.ComponentModel

Namespace SVSFEModels.Materials.SVFluid

#Region "SVSFEModels.Material.SVFluid"
<Serializable()> Public Enum TORTUOSITY_METHOD
    <Description("Constant Value")> Constant
    <Description("Empirical Equation")> Expression
    <Description("User Input Data")> Data_Fitting
End Enum

<Serializable()> Public Enum GAS_DE_METHOD
    <Description("Constant Value")> Constant
    <Description("Empirical Equation")> Expression
    <Description("Millington-Quirk")> MQ_Millington61
    <Description("Modified Millington-Quirk")> MMQ_Aachib04
End Enum

''' <summary>
''' Has a single member, DECAY_HALF_LIFE, which is 0 and therefore also the default.
''' </summary>
<Serializable()> Public Enum REACTION_RATE_METHOD
    <Description("Half-Life")> DECAY_HALF_LIFE
End Enum
#End Region

End Namespace
