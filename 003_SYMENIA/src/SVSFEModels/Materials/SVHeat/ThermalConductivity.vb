' Supplies fixed metric thermal conductivities for common materials, looked up by the Material
' enum, and picks the conductivity variable name that matches the model's geometry. The lookup
' table is shared by all instances and is filled on the first lookup rather than at construction.
Namespace SVSFEModels.Materials.SVHeat

    <Serializable>
    Public Class ThermalConductivity
        ''' <summary>
        ''' Stays Nothing until LookupMetricThermalConductivity first runs; from then on it holds
        ''' one entry for each of the 18 Material values.
        ''' </summary>
        Private Shared thermalConductivityMetricTable As Dictionary(Of ThermalConductivity.Material, Double)

        Public Sub New()
        End Sub

        Public Shared Function LookupMetricThermalConductivity(name As ThermalConductivity.Material) As Double
            ' Each enum value is added exactly once, so Add never meets a duplicate key during the
            ' one-time fill.
            If thermalConductivityMetricTable Is Nothing Then
                thermalConductivityMetricTable = New Dictionary(Of ThermalConductivity.Material, Double)()
                thermalConductivityMetricTable = New Dictionary(Of ThermalConductivity.Material, Double)()
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.water, 0.6)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.ice, 2.25)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.dryAir, 0.024)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.freshSnow, 0.086)
                ' Fresh snow and loose snow share the same value.
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.looseSnow, 0.086)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.denseSnow, 0.34)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.onGroundSnow, 0.121)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.shale, 1.5)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.evaporates, 5.4)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.limestone, 3.8)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.dolomite, 5.02)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.sandstone, 3.0)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.schist, 1.6)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.gneiss, 2.5)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.greenstone, 3.3)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.slate, 3.8)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.quartzite, 5.8)
                thermalConductivityMetricTable.Add(ThermalConductivity.Material.granite, 2.85)
            End If
            Dim result As Double
            ' Because every enum member has a table entry, this exception is raised only for
            ' integers cast to Material outside 0 to 17.
            If thermalConductivityMetricTable.ContainsKey(name) Then
                result = thermalConductivityMetricTable(name)
            Else
                Throw New NotSupportedException("The thermal conductivity for the material is not available")
            End If
            Return result
        End Function

        ''' <summary>
        ''' Maps system type to the conductivity variable name: one-dimensional vertical gives kty,
        ''' axisymmetric gives ktr, and one-dimensional horizontal, three-dimensional and every
        ''' other type give ktx.
        ''' </summary>
        Public Shared Function VariableName(svDataSource As SYMENIAFrontEndModelSource) As String
            Dim result As String
            Select Case svDataSource.SystemType
                Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                    result = "ktx"
                Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                    result = "kty"
                Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
                    result = "ktr"
                Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                    result = "ktx"
                Case Else
                    result = "ktx"
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Values run from 0 to 17 without gaps, and the lookup table has an entry for each; a new
        ''' member also needs a table entry, or looking it up throws NotSupportedException.
        ''' </summary>
        <Serializable>
        Public Enum Material As Integer
            water = 0
            ice = 1
            dryAir = 2
            freshSnow = 3
            looseSnow = 4
            denseSnow = 5
            onGroundSnow = 6
            shale = 7
            evaporates = 8
            limestone = 9
            dolomite = 10
            sandstone = 11
            schist = 12
            gneiss = 13
            greenstone = 14
            slate = 15
            quartzite = 16
            granite = 17
        End Enum
    End Class

End Namespace
