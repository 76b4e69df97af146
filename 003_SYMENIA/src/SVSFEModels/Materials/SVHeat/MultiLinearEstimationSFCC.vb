' Models unfrozen volumetric water content as a straight line in temperature between the
' material's phase-end temperature and its soil freezing point. Below that range it holds at a
' residual value, and above it at saturation. PreviewUSat computes the line, CalculateUVWC caps it
' at the actual water content, and PreviewM2I returns the line's slope while it lies below that
' water content. Both temperatures are read from the thermal material on every call, so this
' object stores only the residual value and the transition width.
Namespace SVSFEModels.Materials.SVHeat

    <Serializable>
    Public Class MultiLinearEstimationSFCC
        Private _residualVWC As Double
        Private _TransitionWidth As Double
        Public Const DefaultConstantTransitionWidth As Double = 0.01
        Public Shared SFCCMethodName As String = "SFCC - Multi-linear estimation"

        ''' <summary>
        ''' Any value not greater than zero, NaN included, is replaced by
        ''' DefaultConstantTransitionWidth, so the stored width stays positive.
        ''' </summary>
        Public Property TransitionWidth As Double
            Get
                Return _TransitionWidth
            End Get
            Set(value As Double)
                _TransitionWidth = value
                If Not IsTransitionWidthValid() Then
                    _TransitionWidth = DefaultConstantTransitionWidth
                End If
            End Set
        End Property

        Public Function IsTransitionWidthValid() As Boolean
            Return TransitionWidth > 0
        End Function

        Public Sub New()
            _TransitionWidth = DefaultConstantTransitionWidth
            _residualVWC = 0
        End Sub

        Public Property ResidualUVWC As Double
            Get
                Return _residualVWC
            End Get
            Set(value As Double)
                _residualVWC = value
            End Set
        End Property

        Public Function Validate(materialName As String) As Boolean
            Return True
        End Function

        Private Function PreviewUSat(thermalMaterial As SOIL_SVHEAT, temperature As Double, satVWC As Double) As Double
            Dim result As Double
            Dim freezingPoint As Double = thermalMaterial.SoilFreezingPoint.Value
            Dim phaseEnd As Double = thermalMaterial.PhaseEndTemperature.Value
            If temperature < phaseEnd Then
                result = ResidualUVWC
            ElseIf temperature > freezingPoint Then
                result = satVWC
            Else
                Dim temperatureRange As Double = freezingPoint - phaseEnd
                Dim vwcRange As Double = satVWC - ResidualUVWC
                ' Example: freezing point 0, phase end -2, saturation 0.40, residual 0.05 and
                ' temperature -1 give 1 × 0.35 / 2 + 0.05 = 0.225.
                result = (temperature - phaseEnd) * vwcRange / temperatureRange + ResidualUVWC
            End If
            Return result
        End Function

        ''' <summary>
        ''' The curve value is capped by vwc because unfrozen water cannot exceed the water present;
        ''' a curve value of 0.225 with vwc 0.15 gives 0.15.
        ''' </summary>
        Public Function CalculateUVWC(thermalMaterial As SOIL_SVHEAT, temperature As Double, vwc As Double, satVWC As Double) As Double
            Return Math.Min(PreviewUSat(thermalMaterial, temperature, satVWC), vwc)
        End Function

        Public Function PreviewM2I(thermalMaterial As SOIL_SVHEAT, temperature As Double, vwc As Double, satVWC As Double) As Double
            Dim result As Double
            Dim freezingPoint As Double = thermalMaterial.SoilFreezingPoint.Value
            Dim phaseEnd As Double = thermalMaterial.PhaseEndTemperature.Value
            Dim uSat As Double = PreviewUSat(thermalMaterial, temperature, satVWC)
            ' Both range ends are inclusive, so a temperature exactly at the freezing point or the
            ' phase end still takes the slope branch.
            If temperature > freezingPoint OrElse temperature < phaseEnd Then
                result = 0
            Else
                Dim slope As Double = (satVWC - ResidualUVWC) / (freezingPoint - phaseEnd)
                ' When the curve is at or above vwc, CalculateUVWC returns vwc itself, which does
                ' not vary with temperature, so the rate is zero; with the numbers above, the
                ' slope is 0.35 / 2 = 0.175.
                If uSat < vwc Then
                    result = slope
                Else
                    result = 0
                End If
            End If
            Return result
        End Function

        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
        End Sub
    End Class

End Namespace
