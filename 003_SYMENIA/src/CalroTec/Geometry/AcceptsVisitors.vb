' A geometry object hands itself to a Visitor through one Accept call.
Namespace CalroTec.Geometry
Public Interface AcceptsVisitors
    Sub Accept(visitor As Visitor)
End Interface
End Namespace
