Namespace SVSFEModels
''' <summary>
''' Accepts only the SYMENIA.SVSFEModels Visitor; a Materials or Geometry visitor will not bind
''' here.
''' </summary>
Public Interface AcceptsVisitors
    Sub Accept(visitor As Visitor)
End Interface
End Namespace
