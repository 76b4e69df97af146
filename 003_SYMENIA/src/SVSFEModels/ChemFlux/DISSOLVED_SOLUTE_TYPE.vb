' Solute phase choice; the Description attributes hold the display text, and AqueousAndGaseous is
' shown as "Aqueous & Gaseous".
Imports System.ComponentModel

Namespace SVSFEModels.ChemFlux

#Region "SVSFEModels.ChemFlux"
<Serializable()> Public Enum DISSOLVED_SOLUTE_TYPE
    <Description("Aqueous")> Aqueous
    <Description("Gaseous")> Gaseous
    <Description("Aqueous & Gaseous")> AqueousAndGaseous
End Enum
#End Region

End Namespace
