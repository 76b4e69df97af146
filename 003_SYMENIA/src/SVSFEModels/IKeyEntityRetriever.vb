' Looks up an EntityBase by its integer key.
Imports SYMENIA.SYMENIAEntities
Namespace SVSFEModels
Public Interface IKeyEntityRetriever
    Function EntityByKey(key As Integer) As EntityBase
End Interface
End Namespace
