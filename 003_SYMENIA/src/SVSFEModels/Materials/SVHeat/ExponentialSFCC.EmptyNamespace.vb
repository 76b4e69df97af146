Namespace SVSFEModels.Materials.SVHeat

End Namespace
