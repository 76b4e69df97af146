' Computes a water content from temperature using the power law ParamA · |T|^(−ParamB), scaled by
' SoilDryDensity / PW when GravimetricUwcBased is set. CaclulateSatUVWC gives the curve value, or
' satVWC above the freezing point. CalculateUVWC caps that value at the current water content, and
' CalculateM2I returns the curve's slope inside the phase-change range. Validate should succeed
' first, because the calculations read ParamA.Value and ParamB.Value. Under imperial units the
' temperature is converted before it enters the power law.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials.SVHeat
<Serializable()>
Public Class TiceAnderSonFitSFCC
    ''' <summary>
    ''' The constructor sets this to True, so new instances scale the power law by dry density
    ''' unless it is switched off.
    ''' </summary>
    Private _gravimetricUWCBased As Boolean
    Private _paramA As System.Nullable(Of Double)
    Private _paramB As System.Nullable(Of Double)

    ''' <summary>
    ''' This field stays positive: the setter replaces zero, negative and NaN values with 0.01.
    ''' </summary>
    Private _TransitionWidth As Double = DefaultConstantTransitionWidth
    Public Shared SFCCMethodName As String = "SFCC - Tice and Anderson Fitting"
    Public Const DefaultConstantTransitionWidth As Double = 1 / 100

    Public Property TransitionWidth As Double
        Get
            Return _TransitionWidth
        End Get
        Set(value As Double)
            ' The value is stored before the check because IsTransitionWidthValid reads it back
            ' through the property; setting −0.5 ends with 0.01 stored.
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
        _gravimetricUWCBased = True
    End Sub
    Property GravimetricUwcBased As Boolean
        Get
            Return _gravimetricUWCBased
        End Get
        Set(value As Boolean)
            _gravimetricUWCBased = value
        End Set
    End Property
    Property ParamA As System.Nullable(Of Double)
        Get
            Return _paramA
        End Get
        Set(value As System.Nullable(Of Double))
            _paramA = value
        End Set
    End Property
    Property ParamB As System.Nullable(Of Double)
        Get
            Return _paramB
        End Get
        Set(value As System.Nullable(Of Double))
            _paramB = value
        End Set
    End Property
    ''' <summary>
    ''' Never returns False. A missing parameter is added to the error report and then thrown as an
    ''' exception. ParamA is checked before ParamB, so each call reports only the first one missing.
    ''' </summary>
    Public Function Validate(materialName As String) As Boolean
        If ParamA Is Nothing Then
            ErrorReportFactory.addError(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "missing_Tice_Fitting_ParamA", "SVHEAT material",
                                                GlobalSettings.Language.Translate("MissingTiceFittingParamAForMaterial{param1}", materialName, Nothing, Nothing, Nothing, Nothing),
                                                GlobalSettings.Language.Translate("EditSFCCInSVHeatMaterialProperties", Nothing, Nothing, Nothing, Nothing, Nothing))

            Throw New Exception(GlobalSettings.Language.Translate("MissingTiceFittingParamAForMaterial{param1}", materialName, Nothing, Nothing, Nothing, Nothing))
        End If

        If ParamB Is Nothing Then
            ErrorReportFactory.addError(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "missing_Tice_Fitting_ParamB", "SVHEAT material",
                                                GlobalSettings.Language.Translate("MissingTiceFittingParamBForMaterial{param1}", materialName, Nothing, Nothing, Nothing, Nothing),
                                                GlobalSettings.Language.Translate("EditSFCCInSVHeatMaterialProperties", Nothing, Nothing, Nothing, Nothing, Nothing))
            Throw New Exception(GlobalSettings.Language.Translate("MissingTiceFittingParamBForMaterial{param1}", materialName, Nothing, Nothing, Nothing, Nothing))
        End If

        Return True
    End Function

    ''' <summary>
    ''' At or below the freezing point the power law applies. For example, ParamA 0.5, ParamB 0.5,
    ''' temperature −4 and no gravimetric scaling give 0.5 · 4^−0.5 = 0.25. A temperature of exactly
    ''' 0 gives Pow(0, −b), which is positive infinity for b &gt; 0.
    ''' </summary>
    Private Function CaclulateSatUVWC(svDataSource As SYMENIAFrontEndModelSource, thermalMaterial As SOIL_SVHEAT, ByVal temperature As Double, ByVal satVWC As Double) As Double
        Dim ret As Double
        Dim temp As Double = temperature
        If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            temp = GeneralDEF.UNITS.ConvertUnits("temperature", True, temperature)
        End If
        Dim WcRatio As Double = 1
        If GravimetricUwcBased = True Then
            WcRatio = thermalMaterial.SoilDryDensity.Value / svDataSource.GlobalModelSettings.ModelSettings.PW
        End If

        ' This comparison uses the unconverted temperature against SoilFreezingPoint, so both must
        ' be in the model's own units; only the power law uses the converted temp.
        If temperature > thermalMaterial.SoilFreezingPoint.Value Then
            ret = satVWC 'sat uvwc is actually the satVWC!
        Else
            If ParamA IsNot Nothing AndAlso ParamB IsNot Nothing Then
                ret = (ParamA.Value * System.Math.Pow(System.Math.Abs(temp), -ParamB.Value)) * WcRatio
            Else
                Throw New Exception(GlobalSettings.Language.Translate("MissingTiceFittingParamAForMaterial", Nothing, Nothing, Nothing, Nothing, Nothing))
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' The curve value acts as an upper bound. With a curve value of 0.25, a vwc of 0.30 gives 0.25
    ''' and a vwc of 0.20 gives 0.20.
    ''' </summary>
    Public Function CalculateUVWC(svDataSource As SYMENIAFrontEndModelSource, thermalMaterial As SOIL_SVHEAT, ByVal temperature As Double, ByVal vwc As Double, ByVal satVWC As Double) As Double
        Return Math.Min(CaclulateSatUVWC(svDataSource, thermalMaterial, temperature, satVWC), vwc)
    End Function

    ''' <summary>
    ''' Applies the power law at any temperature, with no freezing-point cut-off and no cap at a
    ''' water content. The dry density is passed in rather than read from a material, and both
    ''' parameters must be set.
    ''' </summary>
    Public Function CalculateUVWCForSatSoil(svDataSource As SYMENIAFrontEndModelSource, temperature As Double, soilDryDensity As Single) As Double
        Dim temp As Double = temperature
        If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            temp = GeneralDEF.UNITS.ConvertUnits("temperature", True, temperature)
        End If
        Dim WcRatio As Double = 1
        If GravimetricUwcBased = True Then
            WcRatio = soilDryDensity / svDataSource.GlobalModelSettings.ModelSettings.PW
        End If

        Return ParamA.Value * System.Math.Pow(System.Math.Abs(temp), -ParamB.Value) * WcRatio
    End Function

    ''' <summary>
    ''' Returns ParamB · curve / |T|, the absolute slope of ParamA · |T|^(−ParamB), multiplied by
    ''' the unit factor for "m2i". The result is 0 outside PhaseEndTemperature to SoilFreezingPoint.
    ''' It is also 0 when the curve value exceeds vwc, since CalculateUVWC then returns vwc, which
    ''' does not change with temperature. For example, curve 0.25, ParamB 0.5 and temperature −4
    ''' give 0.03125 before the factor.
    ''' </summary>
    Public Function CalculateM2I(svDataSource As SYMENIAFrontEndModelSource, thermalMaterial As SOIL_SVHEAT, ByVal temperature As Double, ByVal vwc As Double, ByVal satVWC As Double) As Double
        Dim ret As Double

        Dim vwcUnit As Double = GeneralDEF.UNITS.ConvertUnits("m2i", False, 1)
        Dim temp As Double = temperature
        If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            temp = GeneralDEF.UNITS.ConvertUnits("temperature", True, temperature)
        End If

        If temperature > thermalMaterial.SoilFreezingPoint.Value OrElse temperature < thermalMaterial.PhaseEndTemperature.Value Then
            ret = 0
        Else
            Dim satUWC As Double = CaclulateSatUVWC(svDataSource, thermalMaterial, temperature, satVWC)
            Dim m2I As Single = satUWC * ParamB.Value / Math.Abs(temp) * vwcUnit
            If satUWC <= vwc Then
                ret = m2I
            Else
                ret = 0
            End If
        End If

        Return ret
    End Function

    Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)

    End Sub
End Class
End Namespace
