Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports System.CodeDom


Namespace SVSFEModels.Materials.SVHeat
    ''' <summary>
    ''' Constant approach to calculate heat capacity.
    ''' </summary>
    <Serializable()> _
    Public Class ConstantHC

        'constant values for default settings
        Public Const DefaultConstantHCTransitionWidth As Double = 0.1

        Private unfrozenVHC As Double?
        Private frozenVHC As Double?
        Private _isEqualToUnforzenValue As Boolean
        ''' <summary>
        ''' Simulated temperature change range. The transition from frozen state to unfrozen state happenes in this range.
        ''' </summary>
        Private _TransitionWidthHC As Double 'range of the simulated freezing temperature change
        Private hc As HeatCapacity
        ''' <summary>
        ''' Simulated temperature change range (delta W). The transition from frozen state to unfrozen state happenes in this range.
        ''' </summary>
        Public Property HCTransitionWidth As Double
            Get
                Return Me._TransitionWidthHC
            End Get
            Set(value As Double)
                Me._TransitionWidthHC = value
                ' The setter stores the value first because the validity check reads it back
                ' through the getter. A zero or negative width is replaced by the default of 0.1.
                If Not IsHCTransitionWidthValid() Then _TransitionWidthHC = DefaultConstantHCTransitionWidth
            End Set
        End Property

        Public Function IsHCTransitionWidthValid() As Boolean
            Return Me.HCTransitionWidth > 0
        End Function

        Public Sub New()
            'default setting 
            _TransitionWidthHC = DefaultConstantHCTransitionWidth
            IsEqualToUnforzenValue = False
        End Sub

        ''' <summary>
        ''' consider frozen soil heat capacity as the unfrozen value
        ''' </summary>
        ''' <returns></returns>
        Public Property IsEqualToUnforzenValue() As Boolean
            Get
                Return _isEqualToUnforzenValue
            End Get
            Set(ByVal value As Boolean)
                _isEqualToUnforzenValue = value
            End Set
        End Property

        ''' <summary>
        ''' Unfrozen heat capacity
        ''' </summary>
        ''' <returns></returns>
        Public Property UnfrozenSoilVHC As Double?
            Get
                Return unfrozenVHC
            End Get
            Set(ByVal value As Double?)
                ' Nothing is accepted and clears the value. A zero or negative number is ignored
                ' without error, so the previous value stays.
                If Not value.HasValue OrElse value.Value > 0 Then
                    unfrozenVHC = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Frozen heat capacity
        ''' </summary>
        ''' <returns></returns>
        Public Property FrozenSoilVHC As Double?
            Get
                Return frozenVHC
            End Get
            Set(ByVal value As Double?)
                If Not value.HasValue OrElse value.Value > 0 Then
                    frozenVHC = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' SWAGE approach
        ''' </summary>
        ''' <param name="inputValue">temperature for solving heat transfer; VWC for solving moisture transfer</param>
        ''' <returns></returns>
        Public Function SimulatedSWAGEFunction(ByVal currentMaterial As SOIL_SVHEAT, inputValue As Double) As Double?()
            Dim frozen_hc As Double? = Me.FrozenSoilVHC
            Dim unfrozen_hc As Double? = Me.UnfrozenSoilVHC
            Dim freezing_point As Double = 0.0

            Dim halfWidth As Double

            If currentMaterial.SoilFreezingPoint IsNot Nothing Then
                ' The centre of the blend is moved five widths below the freezing point. For
                ' example, a freezing point of 0 and a width of 0.1 give a centre of -0.5. With no
                ' freezing point, the centre stays at 0.
                freezing_point = currentMaterial.SoilFreezingPoint.Value - 5 * Me.HCTransitionWidth
            End If

            If (Me.IsEqualToUnforzenValue) Then
                frozen_hc = unfrozen_hc
            End If

            'distance to transition width
            halfWidth = Me.HCTransitionWidth
            ' This guards against dividing by zero in the exponent below.
            If halfWidth = 0 Then halfWidth = DefaultConstantHCTransitionWidth

            Dim scaleRate As Double = 0.65 * halfWidth

            ' Alpha is a logistic step: near 0 well below the centre (frozen) and near 1 above it
            ' (unfrozen), with 0.5 at the centre. With a width of 0.1 the scale is 0.065, so at
            ' 0.065 above the centre alpha = 1/(1+e^-1) ≈ 0.73.
            Dim alpha As Double = 1 / (1 + Math.Exp(-(inputValue - freezing_point) / scaleRate))

            Dim results(1) As Double?

            'start and end values
            results(0) = (1 - alpha) * frozen_hc + alpha * unfrozen_hc
            ' Both entries hold the same blend. If either heat capacity is Nothing, nullable
            ' arithmetic makes both results Nothing.
            results(1) = (1 - alpha) * frozen_hc + alpha * unfrozen_hc

            Return results
        End Function


        ''' <summary>
        ''' Returns {unfrozen, frozen}, or the unfrozen value twice when the frozen value is tied to
        ''' it. The flag is read from the material's ConstantHC, not from this instance.
        ''' </summary>
        Public Function CalculateHeatCapacity(ByVal currentMaterial As SOIL_SVHEAT, ByVal temperature As Double, ByVal vwc As Double, ByVal satVWC As Double) As Double?()
            Dim vhc(1) As Double?
            If currentMaterial.SoilHCProperties.ConstantHC.IsEqualToUnforzenValue Then
                vhc(0) = Me.UnfrozenSoilVHC
                vhc(1) = Me.UnfrozenSoilVHC
            Else
                vhc(0) = Me.UnfrozenSoilVHC
                vhc(1) = Me.FrozenSoilVHC
            End If

            Return vhc
        End Function

        ''' <summary>
        ''' Unit conversion (from oldUnit to newUnit unit)
        ''' </summary>
        ''' <param name="oldUnit"></param>
        ''' <param name="newUnit"></param>
        ''' <remarks></remarks>
        Public Sub convertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String,
                               ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)

            ' The direction of the conversion depends only on whether the old system is imperial.
            ' The time units are not used.
            Dim isImp As Boolean = (oldUnit = UNIT_TYPE.IMPERIAL)

            If (oldUnit <> newUnit) Then
                ' Missing values are skipped. Values still pass through the setters, so a
                ' non-positive result is dropped.
                If (Me.unfrozenVHC.HasValue) Then
                    Me.UnfrozenSoilVHC = GeneralDEF.UNITS.ConvertUnits("vhc", isImp, Me.UnfrozenSoilVHC.Value)
                End If

                If (Me.FrozenSoilVHC.HasValue) Then
                    Me.FrozenSoilVHC = GeneralDEF.UNITS.ConvertUnits("vhc", isImp, Me.frozenVHC.Value)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Failures throw an SVMaterialException instead of returning False.
        ''' </summary>
        Public Function Validate(ByVal materialName As String) As Boolean

            If (Not Me.UnfrozenSoilVHC.HasValue OrElse Me.UnfrozenSoilVHC < 0) Then
                Throw New SVMaterialException("Missing unfrozen heat capacity for material: " & materialName)
            End If

            ' The frozen value is required only when it is not tied to the unfrozen value.
            If (Not Me.IsEqualToUnforzenValue) Then
                If (Not Me.FrozenSoilVHC.HasValue OrElse Me.FrozenSoilVHC < 0) Then
                    Throw New SVMaterialException("Missing frozen heat capacity for material: " & materialName)
                End If
            End If

            Return True
        End Function

    End Class
End Namespace
