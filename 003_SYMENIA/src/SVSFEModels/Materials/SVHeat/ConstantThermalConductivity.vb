Imports System.Linq
Imports System.Xml.Serialization
Imports System.Drawing ' extract color and draw
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports System.CodeDom

Namespace SVSFEModels.Materials.SVHeat
    ''' <summary>
    ''' Constant approach to calculate thermal conductivity
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class ConstantThermalConductivity

        'constant values for default settings
        Public Const DefaultConstantLambdaTransitionWidth As Single = 0.1

        Private _unfrozenLamba As Double?
        Private _frozenLamba As Double?
        ''' <summary>
        ''' Simulated temperature change range (delta W). The transition from frozen state to unfrozen state happenes in this range.
        ''' </summary>
        Private _TransitionWidthLambda As Single = DefaultConstantLambdaTransitionWidth 'range of the simulated freezing temperature change
        '''<summary>
        ''' Indicator whether frozen soil thermal conductivity is equal to the unfrozen value.
        ''' </summary>
        Private _isEqualToUnforzenValue As Boolean = True

        ''' <summary>
        ''' All defaults come from the field initializers: a width of 0.1 and the frozen value tied
        ''' to the unfrozen value (True). ConstantHC starts untied.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' set heat the same with unforzen soil thermal conductivity.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property IsEqualUnfrozenAndFrozenLamba() As Boolean
            Get
                Return Me._isEqualToUnforzenValue
            End Get
            Set(ByVal value As Boolean)
                Me._isEqualToUnforzenValue = value
            End Set
        End Property


        ''' <summary>
        ''' Unfrozen thermal conductivity
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property UnfrozenLamba() As Double?
            Get
                Return Me._unfrozenLamba
            End Get
            Set(ByVal value As Double?)
                ' Nothing clears the value. Zero and negative numbers are ignored, so the previous
                ' value stays.
                If (Not value.HasValue OrElse value.Value > 0) Then Me._unfrozenLamba = value
            End Set
        End Property

        ''' <summary>
        ''' Frozen thermal conductivity
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property FrozenLamba() As Double?
            Get
                Return Me._frozenLamba
            End Get
            Set(ByVal value As Double?)
                If (Not value.HasValue OrElse value.Value > 0) Then Me._frozenLamba = value
            End Set
        End Property

        ''' <summary>
        ''' Simulated temperature change range. The transition from frozen state to unfrozen state happenes in this range.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LambaTransitionWidth() As Single
            Get
                Return Me._TransitionWidthLambda
            End Get
            Set(ByVal value As Single)
                Me._TransitionWidthLambda = value
                ' The width is a Single. A zero or negative value falls back to the default of
                ' 0.1.
                If Not Me.IsLambaTransitionWidthValid() Then Me._TransitionWidthLambda = DefaultConstantLambdaTransitionWidth
            End Set
        End Property

        ''' <summary>
        ''' Validate the TransitionWidth. Greater than zero.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsLambaTransitionWidthValid() As Boolean
            Return Me.LambaTransitionWidth > 0
        End Function

        ''' <summary>
        ''' SWAGE format of the thermal conductivity function.
        ''' </summary>
        ''' <param name="inputValue">temperature for solving heat transfer problem; vwc for solving moisture transfer problem</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function SimulatedSWAGEFunction(ByVal currentMaterial As SOIL_SVHEAT, ByVal inputValue As Double) As Double?()
            Dim unfrozen_lambda As Double? = Me.UnfrozenLamba
            Dim frozen_lambda As Double? = Me.FrozenLamba
            Dim freezingPoint As Double = 0.0

            Dim halfWidth As Double
            Dim frozenVal As Double
            Dim startValue, endValue As Double?

            If currentMaterial.SoilFreezingPoint IsNot Nothing Then
                ' The centre of the blend is moved five widths below the freezing point. For
                ' example, a freezing point of 0 and a width of 0.1 put the centre at -0.5. With
                ' no freezing point, the centre is 0.
                freezingPoint = currentMaterial.SoilFreezingPoint.Value - 5 * Me.LambaTransitionWidth
            End If

            ' When tied, both ends of the blend are the unfrozen value, so alpha has no effect and
            ' the result equals the unfrozen conductivity.
            If Me.IsEqualUnfrozenAndFrozenLamba Then
                frozen_lambda = unfrozen_lambda
            End If

            'distance to the half of the transition width
            halfWidth = Me._TransitionWidthLambda
            If (halfWidth = 0) Then halfWidth = DefaultConstantLambdaTransitionWidth

            Dim scaleRate As Double = 0.65 * halfWidth
            ' Alpha is logistic with a scale of 0.65 times the width: 0 well below the centre
            ' (frozen), 1 above it, and 0.5 at the centre.
            Dim alpha As Double = 1 / (1 + Math.Exp(-(inputValue - freezingPoint) / scaleRate))

            Dim results(1) As Double?

            startValue = alpha * unfrozen_lambda
            frozenVal = 1 - alpha
            endValue = frozenVal * frozen_lambda

            ' The result is alpha·unfrozen + (1−alpha)·frozen. A missing conductivity makes the
            ' result Nothing.
            results(0) = startValue + endValue

            startValue = alpha * unfrozen_lambda
            frozenVal = 1 - alpha
            endValue = frozenVal * frozen_lambda
            ' The second entry is computed the same way as the first, so both indices hold equal
            ' values.
            results(1) = startValue + endValue

            Return results

        End Function


        ''' <summary>
        ''' Thermal conductivity below freezing point.
        ''' </summary>
        ''' <value></value>
        ''' <returns>the returned nullable array at index 0 means thermal conductivity going below freezing point; 
        ''' index 1 denotes the residual thermal conductivity.</returns>
        ''' <remarks></remarks>
        Public Function CalculateThermalConductivity(ByVal currentMaterial As SOIL_SVHEAT, ByVal temperature As Double, ByVal vwc As Double, ByVal satVWC As Double) As Double?()
            ' Index 0 is the unfrozen value. Index 1 is the frozen value, or the unfrozen one when
            ' the two are tied.
            Dim thermalConduct As Double?() = {Me.UnfrozenLamba, Me.FrozenLamba}

            If (Me.IsEqualUnfrozenAndFrozenLamba) Then
                thermalConduct(1) = Me.UnfrozenLamba
            End If

            Return thermalConduct
        End Function

        Public Function Validate(ByVal materialName As String) As Boolean
            Dim valid As Boolean = True
            'At least unfrozen thermal conductivity must be defined
            If (Not Me.UnfrozenLamba.HasValue OrElse Me.UnfrozenLamba < 0) Then
                ' Each failure is logged to the error report first and then thrown, so callers get
                ' both the report entry and the exception.
                SYMENIAUtilities.ErrorReportFactory.addError(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "missing_unfrozen_const_thermal_conductivity",
                                        "SVHEAT material",
                                        GlobalSettings.Language.Translate("MissingThermalConductivityForUnfrozenMaterial{param1}", materialName), GlobalSettings.Language.Translate("EditThermalConductivityInMaterialPropertiesSVHeat"))

                valid = True
                Throw New Exception(GlobalSettings.Language.Translate("MissingThermalConductivityForUnfrozenMaterial{param1}", materialName))
            End If

            ' The frozen value is checked only when it is not tied to the unfrozen value.
            If Not Me._isEqualToUnforzenValue Then
                If (Not Me.FrozenLamba.HasValue OrElse Me.FrozenLamba < 0) Then
                    SYMENIAUtilities.ErrorReportFactory.addError(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "missing_frozen_const_thermal_coductivity",
                                                           "SVHEAT material",
                                                           GlobalSettings.Language.Translate("MissingThermalConductivityForUnfrozenMaterial{param1}", materialName), GlobalSettings.Language.Translate("EditThermalConductInSVHeatMaterialProperties"))

                    valid = True
                    Throw New Exception(GlobalSettings.Language.Translate("MissingThermalConductivityForUnfrozenMaterial{param1}", materialName))
                End If
            End If
            Return valid
        End Function

        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
            ' Conductivity depends on time units, so a change of either the unit system or the
            ' time unit triggers the conversion. Missing values are skipped, and non-positive
            ' results are dropped by the setters.
            If (oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit) Then
                If (Me.FrozenLamba.HasValue) Then
                    Me.FrozenLamba = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, Me.FrozenLamba.Value, "", "")
                End If

                If (Me.UnfrozenLamba.HasValue) Then
                    Me.UnfrozenLamba = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, Me.UnfrozenLamba.Value, "", "")
                End If
            End If
        End Sub


    End Class
End Namespace
