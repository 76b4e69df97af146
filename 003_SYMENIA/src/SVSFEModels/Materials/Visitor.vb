' A Visitor that takes any object through Visit; the Materials AcceptsVisitors accepts this type.
Namespace SVSFEModels.Materials
Public Interface Visitor
    Sub Visit(o As Object)
End Interface
End Namespace
