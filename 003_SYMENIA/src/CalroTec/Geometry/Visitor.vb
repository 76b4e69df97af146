Namespace CalroTec.Geometry
''' <summary>
''' This is distinct from the Visitor interfaces in SYMENIA.SVSFEModels and
''' SYMENIA.SVSFEModels.Materials. An implementation of one does not satisfy the others.
''' </summary>
Public Interface Visitor
    Sub Visit(o As Object)
End Interface
End Namespace
