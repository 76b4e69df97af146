' Seismic material theory, where NONE is 0 and LINEAR_ELASTIC is 1.
Namespace SVSFEModels.Materials.SVSeismic
#Region "SVSFEModels.Material.SVSeismic"
<Serializable()> Public Enum SVSEISMIC_MODEL_THEORY
    NONE
    LINEAR_ELASTIC
End Enum

#End Region

End Namespace
