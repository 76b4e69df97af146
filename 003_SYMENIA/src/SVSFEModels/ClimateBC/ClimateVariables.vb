Namespace SVSFEModels.ClimateBC
''' <summary>
''' This class contains all variable that will be used collecting
''' land data
''' </summary>
Public Class ClimateVariables

    ''' <summary>
    ''' Public Const values are copied into calling assemblies, so changing one requires recompiling
    ''' them.
    ''' </summary>
    Public Const varClimateBC As String = "CBC"        ' ClimateBC
    Public Const varTemperature As String = "Te"       ' Temperature of ground
    Public Const varAirTempearture As String = "Ta"    ' Air temperature
    Public Const varWind As String = "Wind"            ' wind (m/s)

    Public Sub New()

    End Sub

End Class
End Namespace
