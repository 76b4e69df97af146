Namespace CalroTec.Algorithms
''' <summary>
''' Where a grid cell lies against a boundary (VolumeCalculation's boundary cache). The order
''' matters: values below Intersected count as outside and values above it as inside.
''' </summary>
Public Enum CellClassification
    OutSide
    Intersected
    Inside
End Enum
End Namespace
