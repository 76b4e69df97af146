' Holds one settings object per thermal conductivity approach for a heat material. Calculation,
' unit conversion and validation are passed to the approach that CondMethod selects. Each approach
' is created the first time its property is read. CalculateThermalConductivity, however, mostly
' checks the backing fields directly, so an approach that was never read or assigned gives no
' result. ConvertUnit reads every property and so creates all approaches, after which those field
' checks always pass. Switching CondMethod only changes which approach is used; settings entered
' for the other approaches are kept.
Namespace SVSFEModels.Materials.SVHeat
<Serializable()>
Public Class ThermalConductivityProperties
    ''' <summary>
    ''' A new instance uses the Johansen branch of CalculateThermalConductivity until CondMethod is
    ''' set.
    ''' </summary>
    Private conductMethod As COND_METHOD = COND_METHOD.Johansen

    ''' <summary>
    ''' These backing fields start as Nothing and are filled by the matching property getters or
    ''' setters. A setter may store Nothing again, and the next get then builds a fresh default
    ''' instance.
    ''' </summary>
    Private constantApproach As ConstantThermalConductivity
    Private dataBasedApproach As DataBasedThermalConductivity
    Private exprBasedApproach As ExpressionThermalConductivity
    Private devriesApproach As DeVriesThermalConductivity
    Private johansenApproach As JohansenThermalConductivity
    Private johansenLRGApproach As JohansonLRGThermalConductivity
    Private cotekonradApproach As JohansenCoteKonradThermalConductivity
    Private fehmLinearTempApproach As LinearTempDependentConductivity
    Private fehmSatDependentApproach As SatDependentConductivity

    ''' <summary>
    ''' Setting this only selects the branch taken by CalculateThermalConductivity and Validate; no
    ''' approach object is created, cleared or changed.
    ''' </summary>
    Property CondMethod As COND_METHOD
        Get
            Return conductMethod
        End Get
        Set(value As COND_METHOD)
            conductMethod = value
        End Set
    End Property

    ''' <summary>
    ''' Every approach property below follows this pattern: the first read creates a default
    ''' instance and later reads return that same object, so reading a property is enough to make
    ''' its field non-null.
    ''' </summary>
    Public Property ConstantConduct As ConstantThermalConductivity
        Get
            If constantApproach Is Nothing Then
                constantApproach = New ConstantThermalConductivity
            End If
            Return constantApproach
        End Get
        Set(value As ConstantThermalConductivity)
            constantApproach = value
        End Set
    End Property

    Public Property ExpressionConductivity As ExpressionThermalConductivity
        Get
            If exprBasedApproach Is Nothing Then
                exprBasedApproach = New ExpressionThermalConductivity
            End If
            Return exprBasedApproach
        End Get
        Set(value As ExpressionThermalConductivity)
            exprBasedApproach = value
        End Set
    End Property

    Public Property DevriesConductivity As DeVriesThermalConductivity
        Get
            If devriesApproach Is Nothing Then
                devriesApproach = New DeVriesThermalConductivity
            End If
            Return devriesApproach
        End Get
        Set(value As DeVriesThermalConductivity)
            devriesApproach = value
        End Set
    End Property

    Public Property JohansenConductivity As JohansenThermalConductivity
        Get
            If johansenApproach Is Nothing Then
                johansenApproach = New JohansenThermalConductivity
            End If
            Return johansenApproach
        End Get
        Set(value As JohansenThermalConductivity)
            johansenApproach = value
        End Set
    End Property


    Public Property CoteKonradConductivity As JohansenCoteKonradThermalConductivity
        Get
            If cotekonradApproach Is Nothing Then
                cotekonradApproach = New JohansenCoteKonradThermalConductivity
            End If
            Return cotekonradApproach
        End Get
        Set(value As JohansenCoteKonradThermalConductivity)
            cotekonradApproach = value
        End Set
    End Property

    Public Property JohansonLRGConductivity As JohansonLRGThermalConductivity
        Get
            If johansenLRGApproach Is Nothing Then
                johansenLRGApproach = New JohansonLRGThermalConductivity
            End If
            Return johansenLRGApproach
        End Get
        Set(value As JohansonLRGThermalConductivity)
            johansenLRGApproach = value
        End Set
    End Property

    Public Property DataBasedConductivity As DataBasedThermalConductivity
        Get
            If dataBasedApproach Is Nothing Then
                dataBasedApproach = New DataBasedThermalConductivity
            End If
            Return dataBasedApproach
        End Get
        Set(value As DataBasedThermalConductivity)
            dataBasedApproach = value
        End Set
    End Property
    Public Property FehmLinearTempConductivity As LinearTempDependentConductivity
        Get
            If fehmLinearTempApproach Is Nothing Then
                fehmLinearTempApproach = New LinearTempDependentConductivity
            End If
            Return fehmLinearTempApproach
        End Get
        Set(value As LinearTempDependentConductivity)
            fehmLinearTempApproach = value
        End Set
    End Property
    Public Property FehmSatDependentConductivity As SatDependentConductivity
        Get
            If fehmSatDependentApproach Is Nothing Then
                fehmSatDependentApproach = New SatDependentConductivity
            End If
            Return fehmSatDependentApproach
        End Get
        Set(value As SatDependentConductivity)
            fehmSatDependentApproach = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a two-entry nullable array that stays {Nothing, Nothing} unless the selected branch
    ''' runs; the approach's own array then replaces it as a whole. For deVries, Johansen,
    ''' Cote_Konrad, None and Johanson_LRG the field must already be set, or nothing is computed.
    ''' The two Fehm branches read through their properties, so they always compute, creating a
    ''' default approach if needed. Methods with no branch here, such as ConstantExpression and
    ''' LaboratoryData, return both entries as Nothing.
    ''' </summary>
    Public Function CalculateThermalConductivity(svDataSource As SYMENIAFrontEndModelSource, currentMaterial As SOIL_SVHEAT, temperature As Double, vwc As Double, satVWC As Double, Optional dryDensity As Double = 0) As Double?()
        Dim calResult(1) As Double?
        calResult(0) = Nothing
        calResult(1) = Nothing
        If conductMethod = COND_METHOD.deVries Then
            If devriesApproach IsNot Nothing Then
                calResult = devriesApproach.CalculateThermalConductivity(svDataSource, currentMaterial, temperature, vwc, satVWC)
            End If
        ElseIf conductMethod = COND_METHOD.Johansen Then
            If johansenApproach IsNot Nothing Then
                ' Only Johansen uses dryDensity. The default of 0, or any non-positive value,
                ' calls the overload without a density argument, while a value such as 1600 is
                ' passed on.
                If dryDensity > 0 Then
                    calResult = johansenApproach.CalculateThermalConductivity(svDataSource, currentMaterial, temperature, vwc, satVWC, dryDensity)
                Else
                    calResult = johansenApproach.CalculateThermalConductivity(svDataSource, currentMaterial, temperature, vwc, satVWC)
                End If
            End If
        ElseIf conductMethod = COND_METHOD.Cote_Konrad Then
            If cotekonradApproach IsNot Nothing Then
                ' The field check and the property refer to the same object here, so the getter
                ' never has to create one.
                calResult = CoteKonradConductivity.CalculateThermalConductivity(svDataSource, currentMaterial, temperature, vwc, satVWC)
            End If
        ElseIf conductMethod = COND_METHOD.None Then
            If constantApproach IsNot Nothing Then
                ' The None method takes its value from the constant approach, which needs only the
                ' material and the temperature, not the water contents.
                calResult = ConstantConduct.SimulatedSWAGEFunction(currentMaterial, temperature)
            End If
        ElseIf conductMethod = COND_METHOD.Johanson_LRG Then
            If johansenLRGApproach IsNot Nothing Then
                calResult = johansenLRGApproach.CalculateThermalConductivity(svDataSource, currentMaterial, temperature, vwc, satVWC)
            End If
        ElseIf CondMethod = COND_METHOD.Fehm_LinearTemperature Then
            calResult = FehmLinearTempConductivity.CalculateThermalConductivity(currentMaterial, temperature)
        ElseIf CondMethod = COND_METHOD.Fehm_SatDependent Then
            ' This approach receives the ratio vwc / satVWC instead of the two water contents; for
            ' example, vwc 0.15 with satVWC 0.3 passes 0.5.
            calResult = FehmSatDependentConductivity.CalculateThermalConductivity(currentMaterial, vwc / satVWC)
        End If
        Return calResult
    End Function

    ''' <summary>
    ''' Every approach here is read through its property, so each one is created if absent and
    ''' converted whatever CondMethod is. An expression is converted only once one is entered.
    ''' </summary>
    Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
        ' After this sub runs, every approach field is non-null, so the field checks in
        ' CalculateThermalConductivity no longer skip any method.
        ConstantConduct.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
        DevriesConductivity.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
        JohansenConductivity.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
        CoteKonradConductivity.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
        JohansonLRGConductivity.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
        If Not String.IsNullOrEmpty(ExpressionConductivity.Expression) Then ExpressionConductivity.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
        DataBasedConductivity.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
        FehmLinearTempConductivity.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
        FehmSatDependentConductivity.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
    End Sub
    ''' <summary>
    ''' Only the ConstantExpression and deVries branches return the approach's own result. Every
    ''' other branch, and any method without a branch such as Cote_Konrad or Johanson_LRG, ends at
    ''' Return True, so for those a failure shows up only if the called Validate throws.
    ''' </summary>
    Public Function Validate(materialName As String) As Boolean
        If conductMethod = COND_METHOD.ConstantExpression Then
            Return exprBasedApproach.Validate(materialName)
        ElseIf conductMethod = COND_METHOD.deVries Then
            Return devriesApproach.Validate(materialName)
        ElseIf conductMethod = COND_METHOD.Johansen Then
            johansenApproach.Validate(materialName)
        ElseIf conductMethod = COND_METHOD.LaboratoryData Then
            DataBasedConductivity.Validate(materialName)
        ElseIf conductMethod = COND_METHOD.None Then
            ConstantConduct.Validate(materialName)
        ElseIf CondMethod = COND_METHOD.Fehm_LinearTemperature Then
            FehmLinearTempConductivity.Validate(materialName)
        ElseIf CondMethod = COND_METHOD.Fehm_SatDependent Then
            FehmSatDependentConductivity.Validate(materialName)
        End If
        Return True
    End Function
End Class
End Namespace
