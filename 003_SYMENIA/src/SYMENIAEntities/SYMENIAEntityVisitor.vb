' The overloaded Visit lets a visitor handle single entities and collections separately.
Namespace SYMENIAEntities
Public Interface SYMENIAEntityVisitor
    Sub Visit(e As EntityBase)
    Sub Visit(c As EntityCollection)
End Interface
End Namespace
