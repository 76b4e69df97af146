' Holds the three coefficients for the thermosyphon performance calculation. Each is nullable, so
' an unset value can be told apart from zero. ParamA and ParamB are rescaled as convection
' quantities when the unit system or time unit changes, while ParamC falls back to a fixed default
' the first time it is read. Validate throws a ClimateException for a missing coefficient, and
' GetRefWind gives the reference wind speed in the model's units.
Imports SYMENIA.SYMENIAGlobals

Namespace SVSFEModels.ClimateBC
    <Serializable()> Public Class ThermoSyphonAFIPerformance
        'This condition only applies to the metric units
        Public Const METRIC_PARAM_A As Single = 2.54 'This is the metric
        Public Const METRIC_PARAM_B As Single = 4.0
        ''' <summary>
        ''' Default for ParamC; the ParamC getter writes it into the field the first time the field
        ''' is read while unset.
        ''' </summary>
        Private Const PARAM_C As Single = 0.62
        ''' <summary>
        ''' Reference wind speed in metric units with a per-second time base; GetRefWind converts it
        ''' to the model's units.
        ''' </summary>
        Private Const METRIC_WIND_REF As Single = 1.0
        Private _paramA As Single?
        Private _paramB As Single?
        Private _paramC As Single?

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Copies the stored field values, so a ParamC that has never been read stays unset in the
        ''' copy until its getter runs there.
        ''' </summary>
        Public Sub New(ByVal obj As ThermoSyphonAFIPerformance)
            _paramA = obj._paramA
            _paramB = obj._paramB
            _paramC = obj._paramC
        End Sub

        Public Property ParamA() As Single?
            Get
                Return _paramA
            End Get
            Set(ByVal value As Single?)
                _paramA = value
            End Set
        End Property
        Public Property ParamB() As Single?
            Get
                Return _paramB
            End Get
            Set(ByVal value As Single?)
                _paramB = value
            End Set
        End Property
        Public Property ParamC() As Single?
            Get
                ' Reading ParamC while it is unset stores 0.62 in the field, so this getter never
                ' returns Nothing.
                If _paramC Is Nothing Then
                    _paramC = PARAM_C
                End If
                Return _paramC
            End Get
            Set(ByVal value As Single?)
                _paramC = value
            End Set
        End Property
        Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, _
                               ByVal newTimeUnit As String)
            ' Nothing is rescaled when both the unit system and the time unit are unchanged, and
            ' ParamC is never rescaled. ParamA and ParamB must both hold values here, because
            ' their Value is read without a check.
            If (oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit) Then
                ParamA = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, _
                                                               "convection", oldUnit, newUnit, oldTimeUnit, newTimeUnit, _
                                                              ParamA.Value)
                ParamB = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, _
                                                               "convection", oldUnit, newUnit, oldTimeUnit, newTimeUnit, _
                                                               ParamB.Value)
            End If
        End Sub
        ''' <summary>
        ''' Throws at the first missing coefficient instead of returning False, so a True result
        ''' means ParamA and ParamB are set.
        ''' </summary>
        Public Function Validate(ByVal climateBC As Climate.CBC) As Boolean
            Dim cbcName As String = climateBC.CBCName
            If ParamA Is Nothing Then
                Throw New ClimateException("Paramer A is not specified to calculate thermosyphon performance")
            End If

            If ParamB Is Nothing Then
                Throw New ClimateException("Paramer B is not specified to calculate thermosyphon performance")
            End If
            If ParamC Is Nothing Then
                Throw New ClimateException("Paramer C is not specified to calculate thermosyphon performance")

            End If
            Return True

        End Function

        Public Function GetRefWind(ByVal svDataSource As SYMENIAFrontEndModelSource) As Single
            ' Converts the 1.0 reference from metric per second into the unit system and time unit
            ' held in the model's global settings.
            Return GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "velocity", GeneralDEF.UNIT_TYPE.METRIC, _
                                                         svDataSource.GlobalModelSettings.UnitType, "s", svDataSource.GlobalModelSettings.UnitS.time, METRIC_WIND_REF)

        End Function


    End Class
End Namespace
