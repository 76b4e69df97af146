' A data source returns its point and value pairs as a ValueScatter array.
Namespace CalroTec.Geometry
Public Interface IVec3ValueData
    Function GetValues() As ValueScatter()
End Interface
End Namespace
