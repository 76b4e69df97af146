' Looks up a OneSoil by its integer key.
Imports SYMENIA.SVSFEModels.Materials
Namespace SVSFEModels
Public Interface ISoilRetriever 

    Function SoilByKey(key As Integer) As OneSoil

End Interface
End Namespace
