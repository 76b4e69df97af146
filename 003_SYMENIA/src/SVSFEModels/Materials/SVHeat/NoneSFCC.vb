' Represents having no freezing curve: unfrozen water content and the m2i term are both always
' zero, validation always passes and unit conversion changes nothing.
Namespace SVSFEModels.Materials.SVHeat

    <Serializable>
    Public Class NoneSFCC
        Public Sub New()
        End Sub

        Public Function CalculateUVWC() As Double
            Return 0
        End Function

        Public Function CalculateM2I() As Double
            Return 0
        End Function

        Public Function Validate(materialName As String) As Boolean
            Return True
        End Function

        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
        End Sub
    End Class

End Namespace
