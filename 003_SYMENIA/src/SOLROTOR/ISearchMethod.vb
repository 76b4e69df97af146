' A search strategy that applies itself to a front-end model source in one call.
Namespace SOLROTOR
Public Interface ISearchMethod

    Sub Apply(dataSource As SVSFEModels.SYMENIAFrontEndModelSource)

End Interface
End Namespace
