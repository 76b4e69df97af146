' Seepage material options; NONE is 0, the value of any field left unset.
Namespace SVSFEModels.Materials.SVFlux

#Region "SVSFEModels.Material.SVFlux"
<Serializable()> Public Enum SEEP_MATERIAL_TYPE
    NONE
    UNSATURATED
    SATURATED
    CONSOLIDATION
    UNSAT_CONSOLIDATION
End Enum
#End Region

End Namespace
