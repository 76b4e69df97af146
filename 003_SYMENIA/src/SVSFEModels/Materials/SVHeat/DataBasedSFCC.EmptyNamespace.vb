Imports SYMENIA.SVSFEModels.GeneralCode
Imports SYMENIA.SVSFEModels.Materials

Namespace SVSFEModels.Materials.SVHeat

End Namespace
