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


    Public Function Validate() As Boolean
        Return True
    End Function
End Class
End Namespace
