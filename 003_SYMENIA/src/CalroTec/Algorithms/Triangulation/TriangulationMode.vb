' Selects unconstrained, constrained or polygon triangulation; Unconstrained is 0, the default.
Namespace CalroTec.Algorithms.Triangulation

Public Enum TriangulationMode
    Unconstrained
    Constrained
    Polygon
End Enum
End Namespace
