Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels

Namespace SVSFEModels.Materials.SVHeat
    ''' <summary>
    ''' The class defines the SFCC based on a exponential function.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class ExponentialSFCC

        Private _paramW As Double?
        Private _residualUVWC As Double

        ''' <summary>
        ''' Simulated temperature change range (delta W). The transition from frozen state to unfrozen state happenes in this range.
        ''' </summary>
        Private _TransitionWidth As Double
        Public Const DefaultConstantTransitionWidth As Double = 0.01 'default width
        Public Shared SFCCMethodName As String = "SFCC - Exponential function"

        ''' <summary>
        ''' Simulated temperature change range (delta W). The transition from frozen state to unfrozen state happenes in this range.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TransitionWidth() As Double
            Get
                Return Me._TransitionWidth
            End Get
            Set(ByVal value As Double)
                Me._TransitionWidth = value
                If Not Me.IsTransitionWidthValid() Then
                    Me._TransitionWidth = DefaultConstantTransitionWidth
                End If
            End Set
        End Property

        ''' <summary>
        ''' Validate the TransitionWidth. Greater than zero.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsTransitionWidthValid() As Boolean
            Return Me.TransitionWidth > 0.0
        End Function

        Public Sub New()
            Me._TransitionWidth = DefaultConstantTransitionWidth
            ' The residual unfrozen water content defaults to 0.05.
            Me._residualUVWC = 0.05
        End Sub

        '''<summary>
        ''' Parameter W of the exponential SFCC.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ParamW() As Double?
            Get
                Return Me._paramW
            End Get
            Set(ByVal value As Double?)
                Me._paramW = value
            End Set
        End Property


        '''<summary>
        '''Defines the reduction in uwvc value.
        '''</summary>
        '''<value></value>
        '''<returns></returns>
        '''<remarks></remarks>
        Public Property ResidualUVWC() As Double
            Get
                Return Me._residualUVWC
            End Get
            Set(ByVal value As Double)
                Me._residualUVWC = value
            End Set
        End Property


        ''' <summary>
        ''' Validate SFCC expression values
        ''' </summary>
        ''' <param name="materialName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Validate(ByVal materialName As String) As Boolean
            Dim nonCalExists As Boolean = True

            ' Only a missing W is rejected. Its sign and zero are not checked. The failure is
            ' logged, then thrown.
            If (Not Me.ParamW.HasValue) Then
                SYMENIAUtilities.ErrorReportFactory.addError(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT,
                                                      "missing_sfcc_paramW",
                                                      "SVHEAT material",
                                                      GlobalSettings.Language.Translate("MissingParamWInExponentialSfccForMaterial{param1}", materialName),
                                                      GlobalSettings.Language.Translate("EditSFCCInMaterialPropertiesForSVHeat"))
                nonCalExists = False
                Throw New Exception(GlobalSettings.Language.Translate("MissingSfccExprForMaterial{param1}", materialName))

            End If

            Return nonCalExists
        End Function

        ''' <summary>
        ''' Calculates uwvc at a temperature level
        ''' </summary>
        ''' <param name="temperature"></param>
        ''' <param name="satVWC"></param>
        ''' <returns>uwvc at below the freezing point, or saturated vwc at above the freezing point</returns>
        ''' <remarks></remarks>
        Private Function PreviewUsat(ByVal thermalMaterial As SOIL_SVHEAT, ByVal temperature As Double, ByVal satVWC As Double) As Double

            Dim tempThreshold As Double   'below this temperature, it goes to the unfrozen state.
            Dim uVWC As Double

            ' The material must have a freezing point; otherwise .Value throws.
            tempThreshold = thermalMaterial.SoilFreezingPoint.Value

            ' At or above the freezing point, the unfrozen water content equals saturation, so the
            ' curve is continuous at the threshold.
            If (temperature > tempThreshold) Then
                uVWC = satVWC
            Else

                If Me.ParamW.HasValue Then
                    ' uVWC = (sat − residual)·exp(−((T − Tf)/W)^2) + residual. For example, sat
                    ' 0.4, residual 0.05, Tf 0, W 1 and T −1 give 0.35·0.368 + 0.05 ≈ 0.179.
                    uVWC = ((satVWC - Me.ResidualUVWC) * Math.Exp(-((temperature - tempThreshold) / Me.ParamW.Value) ^ 2) + Me.ResidualUVWC)
                Else
                    Throw New Exception(GlobalSettings.Language.Translate("MissingSfccExprForMaterial"))
                End If

            End If

            Return uVWC
        End Function

        ''' <summary>
        ''' Calculate the uwvc value based on temperature
        ''' </summary>
        ''' <param name="thermalMaterial"></param>
        ''' <param name="temperature"></param>
        ''' <param name="vwc"></param>
        ''' <param name="satVWC"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculateUVWC(ByVal thermalMaterial As SOIL_SVHEAT, ByVal temperature As Double, ByVal vwc As Double, ByVal satVWC As Double) As Double
            ' The result is capped by the actual water content, since a drier soil cannot hold
            ' more unfrozen water than it contains.
            Return Math.Min(Me.PreviewUsat(thermalMaterial, temperature, satVWC), vwc)
        End Function

        ''' <summary>
        ''' Calculate the m2i term.
        ''' </summary>
        ''' <param name="thermalMaterial"></param>
        ''' <param name="temperature"></param>
        ''' <param name="vwc"></param>
        ''' <param name="satVwc"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculateM2I(ByVal thermalMaterial As SOIL_SVHEAT, ByVal temperature As Double, ByVal vwc As Double, ByVal satVwc As Double) As Double
            Dim m2i As Double 'amount of ice generated due to 1 change of temperature [CM^3W/CM^{3{W}OC}]

            Dim freezeTemp As Double = thermalMaterial.SoilFreezingPoint.Value   ' Frozen temperature for the material
            ' A phase end temperature is also required.
            Dim transitionTemp As Double = thermalMaterial.PhaseEndTemperature.Value  ' Temperature at which phase is ended

            ' m2i is zero outside the range from the phase end temperature up to the freezing
            ' point.
            If temperature > freezeTemp Then 'CalcM2i is zero (Not between start and end of transition)
                m2i = 0
            ElseIf temperature < transitionTemp Then 'ice content = initialVWC
                m2i = 0
            Else 'Solves for between start and end of transition
                Dim uVWC As Double = Me.PreviewUsat(thermalMaterial, temperature, satVwc)
                Dim m2iTemp As Double

                ' This is the derivative of the curve with respect to temperature: −2(uVWC −
                ' residual)(T − Tf)/W². It is positive below freezing. With the example above at T
                ' = −1, it gives −2·0.129·(−1)/1 ≈ 0.258.
                m2iTemp = -2.0 * (uVWC - Me.ResidualUVWC) * (temperature - freezeTemp) / (Me.ParamW.Value ^ 2)

                ' While the curve is at or above the actual water content, CalculateUVWC returns
                ' vwc, which does not change with temperature, so m2i is zero.
                If uVWC < vwc Then
                    m2i = m2iTemp
                Else
                    m2i = 0
                End If
            End If

            Return m2i
        End Function

        ''' <summary>
        ''' Unit conversion (from oldUnit to newUnit unit)
        ''' </summary>
        ''' <param name="oldUnit"></param>
        ''' <param name="newUnit"></param>
        ''' <remarks></remarks>
        Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
            Dim isImp As Boolean = (oldUnit = UNIT_TYPE.IMPERIAL)
            If (oldUnit <> newUnit) Then
                If (Me.ParamW.HasValue) Then
                    ' W is divided by the "m2i" factor, obtained by converting 1.0. Only a change
                    ' of unit system triggers this.
                    Me.ParamW /= GeneralDEF.UNITS.ConvertUnits("m2i", isImp, 1.0)
                End If
            End If

        End Sub
    End Class
End Namespace
