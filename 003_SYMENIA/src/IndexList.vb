''' <summary>
''' Pairs an outer and an inner integer index; Dim fields in a structure are public, and both
''' default to 0.
''' </summary>
Public Structure IndexList
    Dim OuterIndex As Integer
    Dim InnerIndex As Integer
End Structure
