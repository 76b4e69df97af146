' Serializable options for thermosyphon boundary conditions: crust type, performance method,
' osmotic method and the table selection list, with display text held in Description attributes.
Imports System.ComponentModel
Imports System.Xml.Serialization
Namespace SVSFEModels.ClimateBC

#Region "Thermosyphon"
<Serializable()> Public Enum CrustType
    Physical
    Osmotic
End Enum

<Serializable()> Public Enum THERMOSYPHON_PERFORMANCE_METHOD
    <Description("Constant")> Constant
    <Description("Expression")> Expression
    <Description("Articfoundation YR")> ArticFoundationsInc
End Enum

<Serializable()> Public Enum OSMOTIC_METHOD
    <Description("Constant")> Constant
    <Description("Expression")> Expression
    <Description("Linear Time Data")> Linear_Time_Data
End Enum

''' <summary>
''' USER_INPUT is 0, DEFAULTVALUE is 1, and the angle members start at 2 with CO2_ANGLE_0.
''' CO2_ANGLE_0 and NH3_ANGLE_0 share the description "ANGLE 0", and so do the members for angles 3,
''' 6 and 9, so the description alone does not identify a member.
''' </summary>
<Serializable()> Public Enum TABLE_THERMOSYPHON_LIST
    <Description("USER INPUT")> USER_INPUT
    <Description("Default Value")> DEFAULTVALUE
    <Description("ANGLE 0")> CO2_ANGLE_0
    <Description("ANGLE 3")> CO2_ANGLE_3
    <Description("ANGLE 6")> CO2_ANGLE_6
    <Description("ANGLE 9")> CO2_ANGLE_9
    <Description("ANGLE 12")> CO2_ANGLE_12
    <Description("ANGLE 0")> NH3_ANGLE_0
    <Description("ANGLE 1.5")> NH3_ANGLE_1_5
    <Description("ANGLE 3")> NH3_ANGLE_3
    <Description("ANGLE 4.5")> NH3_ANGLE_4_5
    <Description("ANGLE 6")> NH3_ANGLE_6
    <Description("ANGLE 9")> NH3_ANGLE_9
End Enum

#End Region

End Namespace
