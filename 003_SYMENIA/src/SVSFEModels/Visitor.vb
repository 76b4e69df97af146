' A Visitor for model objects, which receives each one as Object through Visit.
Namespace SVSFEModels
Public Interface Visitor
    Sub Visit(o As Object)
End Interface
End Namespace
