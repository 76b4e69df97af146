' Marks a slip surface as 2D, with value 0, or 3D, with value 1.
Namespace SYMENIAEntities
<Serializable()> Public Enum SlipSurfaceDimensions
    Dim2D
    Dim3D
End Enum
End Namespace
