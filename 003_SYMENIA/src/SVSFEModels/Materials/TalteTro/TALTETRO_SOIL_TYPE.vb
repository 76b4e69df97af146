' Soil type choice, where COHESIONLESS is 0 and therefore the default.
Namespace SVSFEModels.Materials.TalteTro

#Region "SVSFEModels.Material.TalteTro"

<Serializable()> Public Enum TALTETRO_SOIL_TYPE
    COHESIONLESS
    COHESIVE
End Enum

#End Region

End Namespace
