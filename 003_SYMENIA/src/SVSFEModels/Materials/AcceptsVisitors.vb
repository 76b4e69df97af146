' A materials object hands itself to the Materials Visitor through one Accept call.
Namespace SVSFEModels.Materials
Public Interface AcceptsVisitors
    Sub Accept(visitor As Visitor)
End Interface
End Namespace
