' Pairs one Vec3 point with a single Double value.
Namespace CalroTec.Geometry
Public Structure ValueScatter
    Public Point As Vec3
    Public Value As Double
End Structure
End Namespace
