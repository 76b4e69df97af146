' Groups ten Double tailings inputs into one value-type record, with every field defaulting to 0
' when left unset.
Namespace SVSFEModels.Materials
Public Structure InputsFromTailings
    Public b As Double
    Public f As Double
    Public sd As Double
    Public SFR As Double
    Public FWR As Double
    Public fb As Double
    Public Gsd As Double
    Public Gf As Double
    Public Gb As Double
    Public M As Double
End Structure
End Namespace
