' Computes snow thermal conductivity as the air conductivity from the model's heat settings plus
' ParamA times the square of snow density over water density. ParamA starts empty and must be set
' before use. Both Validate overloads throw when it is missing, and Preview calls one of them
' first, so ParamA.Value is read only once it is set.
Namespace SVSFEModels.Materials.SVHeat

    <Serializable>
    Public Class SnowThermalConductivity_Yen1965
        Public Const YEN_PARAM_A As Double = 2.86
        Private _paramA As Double?

        Public Sub New()
        End Sub

        Public Property ParamA As Double?
            Get
                Return _paramA
            End Get
            Set(value As Double?)
                _paramA = value
            End Set
        End Property

        Public Function Preview(svDataSource As SYMENIAFrontEndModelSource, snowDensity As Double) As Double
            Validate()
            Dim waterDensity As Double = svDataSource.GlobalModelSettings.ModelSettings.PW
            ' Example: ParamA 2.86, snow density 300 and water density 1000 add 2.86 × 0.09 =
            ' 0.2574 to the air conductivity.
            Return svDataSource.GlobalModelSettings.HeatModelSettings.AirThermalConductivity.Value + ParamA.Value * Math.Pow(snowDensity / waterDensity, 2)
        End Function

        Public Sub ConvertUnit(svDataSource As SYMENIAFrontEndModelSource, oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
            ' ParamA is converted only when the unit system or the time unit changes, and only if
            ' it holds a value.
            If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
                If ParamA.HasValue Then
                    ' The value passes through Single, so some precision is lost.
                    ParamA = CDbl(GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, CSng(ParamA.Value), "", ""))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Throws rather than returning False, so any value this returns is True and means ParamA
        ''' is set.
        ''' </summary>
        Public Function Validate(materialName As String) As Boolean
            Dim isValid As Boolean = True
            If Not ParamA.HasValue Then
                Throw New Exception(GlobalSettings.Language.Translate("MissingParamAToCalculateSnowThermalConductivity(param1}", materialName, Nothing, Nothing, Nothing, Nothing))
            End If
            Return isValid
        End Function

        ''' <summary>
        ''' Same check as the overload above, but its message carries no material name.
        ''' </summary>
        Public Function Validate() As Boolean
            Dim isValid As Boolean = True
            If Not ParamA.HasValue Then
                Throw New Exception(GlobalSettings.Language.Translate("MissingParamAToCalculateSnowThermalConductivity", Nothing, Nothing, Nothing, Nothing, Nothing))
            End If
            Return isValid
        End Function
    End Class

End Namespace
