' Groups eight Double soil inputs into one value-type record, with every field defaulting to 0.
Namespace SVSFEModels.Materials
Public Structure InputsFromSoils
    Public Gs As Double
    Public w As Double
    Public s As Double
    Public e As Double
    Public n As Double
    Public rho As Double
    Public rho_d As Double
    Public Sr As Double


End Structure
End Namespace
