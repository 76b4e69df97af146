Namespace CalroTec.Algorithms.Triangulation
''' <summary>
''' Enumeration for holding triangulation types.
''' </summary>
''' <remarks></remarks>
Public Enum TriangulationType
    Intersection
    Road_Layer_Builder
    Mesh_Generate
    ''' <summary>
    ''' NotSet has value 3, not 0, so a field left at its default reads as Intersection. NotSet must
    ''' be assigned explicitly.
    ''' </summary>
    NotSet
End Enum
End Namespace
