' Maps seep material types to display titles and works out which types apply to a front-end model.
' MaterialTypesAvailable picks the offered types from whether the model has a solid part and from
' its consolidation formulation. MaterialTypeKeywordsPresent combines IsAvailableForKeyword,
' MaterialModelPresent and GetMaterialTypeTitle to list the titles of types that applied materials
' actually use.
Imports SYMENIA.SVSFEModels.SVSolid

Namespace SVSFEModels.Materials.SVFlux
Public Class SeepMaterialType

    Shared ReadOnly Property GetMaterialTypeTitle(MaterialType As SEEP_MATERIAL_TYPE) As String
        Get
            Select Case MaterialType
                Case SEEP_MATERIAL_TYPE.UNSATURATED
                    Return "Unsaturated"
                Case SEEP_MATERIAL_TYPE.SATURATED
                    Return "Saturated"
                Case SEEP_MATERIAL_TYPE.CONSOLIDATION
                    Return "Saturated Consolidation"
                Case SEEP_MATERIAL_TYPE.UNSAT_CONSOLIDATION
                    Return "Unsaturated Consolidation"
                ' Any type not named above gets an empty title.
                Case Else
                    Return ""
            End Select
        End Get

    End Property


    Public Shared Function MaterialTypesAvailable(ByVal svDataSource As SYMENIAFrontEndModelSource) As List(Of SEEP_MATERIAL_TYPE)

        MaterialTypesAvailable = New List(Of SEEP_MATERIAL_TYPE)

        ' With a solid model, only one consolidation type is offered, chosen by the saturation
        ' formulation; otherwise both plain types are offered, saturated first.
        If svDataSource.HasSVSolid Then
            If svDataSource.GlobalModelSettings.SolidModelSettings.ConsolidationSaturationLevelFormulation = SolidModelSettings.CONSOLIDATION_SATURATIONLEVEL_FORMULATION.UNSATURATED Then
                MaterialTypesAvailable.Add(SEEP_MATERIAL_TYPE.UNSAT_CONSOLIDATION)
            Else
                MaterialTypesAvailable.Add(SEEP_MATERIAL_TYPE.CONSOLIDATION)
            End If
        Else
            MaterialTypesAvailable.Add(SEEP_MATERIAL_TYPE.SATURATED)
            MaterialTypesAvailable.Add(SEEP_MATERIAL_TYPE.UNSATURATED)
        End If


    End Function
    Public Shared Function MaterialTypeKeywordsPresent(ByVal svDataSource As SYMENIAFrontEndModelSource) As String()

        Dim keywordsPresent As New List(Of String)

        ' Walks every enum value in order, and the Contains check keeps each title in the result
        ' at most once.
        For Each materialType As SEEP_MATERIAL_TYPE In [Enum].GetValues(GetType(SEEP_MATERIAL_TYPE))
            If IsAvailableForKeyword(materialType) AndAlso MaterialModelPresent(svDataSource, materialType) AndAlso Not keywordsPresent.Contains(GetMaterialTypeTitle(materialType)) Then
                keywordsPresent.Add(GetMaterialTypeTitle(materialType))
            End If
        Next
        Return keywordsPresent.ToArray

    End Function
    Public Shared Function MaterialModelPresent(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal materialType As SEEP_MATERIAL_TYPE) As Boolean

        ' Returns on the first applied material of that type; an empty material list gives False.
        For Each material In svDataSource.GetModelAppliedMaterials
            If material.SoilSettings_SVFlux.MaterialType = materialType Then Return True
        Next
        Return False

    End Function
    Public Shared Function IsAvailableForKeyword(ByVal materialType As SEEP_MATERIAL_TYPE) As Boolean
        Select Case materialType
            ' UNSAT_CONSOLIDATION is left out, so it never yields a keyword even when materials
            ' use it.
            Case SEEP_MATERIAL_TYPE.UNSATURATED, SEEP_MATERIAL_TYPE.SATURATED, SEEP_MATERIAL_TYPE.CONSOLIDATION
                Return True
            Case Else
                Return False
        End Select
    End Function

End Class
End Namespace
