' Declares shared types for EvneRa results: a record pairing a 3D polygon with a colour, a
' three-way grouping enumeration, and the options a surface filter can apply.
Namespace EvneRa.BackEnd
Public Structure FOSBand
    Dim FOSBandPolygon As SVCommon.Geometry.Polygon3d
    Dim FOSBandColor As Drawing.Color
End Structure
<Serializable()> Public Enum SolrotorFilterModes
    AllTogether
    PerSlipPoint
    PerSlipPlane
End Enum
<Serializable()> Public Enum FILTER_SURFACE_OPTIONS
    ALL
    LESS_THAN
    FROM_TO
    NUMBERS
    SENSITIVITY
    PROBABILITY
    NON_CONVERGE
    ALL_INCLUDING_NON_CONVERGED
End Enum
End Namespace
