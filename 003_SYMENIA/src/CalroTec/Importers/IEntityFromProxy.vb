' Builds an EntityBase from an integer key with a single Make call.
Imports SYMENIA.SYMENIAEntities
Namespace CalroTec.Importers
Public Interface IEntityFromProxy
    Function Make(key As Integer) As EntityBase
End Interface
End Namespace
