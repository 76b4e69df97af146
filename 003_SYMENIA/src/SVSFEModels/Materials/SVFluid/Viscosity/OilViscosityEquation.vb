Namespace SVSFEModels.Materials.SVFluid.Viscosity
''' <summary>
''' Holds no values: ConvertUnit changes nothing and Validate always returns True.
''' </summary>
<Serializable()>
Public Class OilViscosityEquation

    Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
        If oldUnit = newUnit AndAlso oldTimeUnit = newTimeUnit Then
        End If
    End Sub


    ' The oil equation has no parameters yet, so like ConvertUnit it does nothing and gives 0.
    Public Function CalcViscosityWithTemperature(temperature As Single) As Single
        Return 0
    End Function

    Public Function Validate() As Boolean
        Return True
    End Function
End Class
End Namespace
