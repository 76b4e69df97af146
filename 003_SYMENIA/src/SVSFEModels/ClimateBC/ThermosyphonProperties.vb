' Stores the settings for a thermosyphon climate boundary condition. These are the chosen
' performance method and that method's data: a constant, an expression string, or a radiator area
' plus AFI coefficients. They also include an air-temperature threshold, a minimum temperature
' difference and the evaporator size. ConvertUnit rewrites the stored quantities when the unit
' system or time unit changes, and passes the change on to the nested ThermoSyphonAFIPerformance
' object. Validate checks only the data the selected method needs and reports a gap by throwing a
' ClimateException. Two helpers build the option lists for choosing the method and for the
' variables an expression may use.
Imports SYMENIA.SYMENIAGlobals

Namespace SVSFEModels.ClimateBC
    <Serializable()> Public Class ThermosyphonProperties
        Public Const METRIC_THRESHOLD_AIR_TEMPERATURE As Single = 0.0
        ''' <summary>
        ''' Used by the MinTemperatureDiff getter when no difference has been set.
        ''' </summary>
        Private Const DEFAULT_TEMPERATURE_DIFF As Single = 0.3
        Public Const METRIC_RADIATOR_AREA As Double = 6.5
        Public Const DEFAULT_EVAPORATOR_LENGTH As Double = 1.0
        Public Const DEFAULT_EVAPORATOR_DIAMETER As Double = 0.1

        Private _performanceMethod As THERMOSYPHON_PERFORMANCE_METHOD
        Private _maxAirTemp As Single?
        Private _minTempDiff As Single?
        Private _radatorSize As Double?
        ''' <summary>
        ''' Field initializers run before either constructor body, so a new object starts with
        ''' length 1.0 and diameter 0.1; the copy constructor then overwrites both.
        ''' </summary>
        Private _evaporatorLength As Double? = 1.0
        Private _evaporatorDiameter As Double? = DEFAULT_EVAPORATOR_DIAMETER
        Private _performanceConstant As Single?
        Private _performanceExpression As String
        Private _AFIPerformance As ThermoSyphonAFIPerformance
        Private _implemnentedAsWELL As Boolean = False

        ''' <summary>
        ''' Starts as USER_INPUT and is only stored and copied here.
        ''' </summary>
        Private _curThermosyphonTableValue As TABLE_THERMOSYPHON_LIST = TABLE_THERMOSYPHON_LIST.USER_INPUT

        Public Property CurThermosyphonTableValue() As TABLE_THERMOSYPHON_LIST
            Get
                Return _curThermosyphonTableValue
            End Get
            Set(ByVal value As TABLE_THERMOSYPHON_LIST)
                _curThermosyphonTableValue = value
            End Set
        End Property


        Public Sub New()
            MyBase.New()
            ' New objects default to the AFI method, which Validate expects to come with a
            ' radiator area and AFI coefficients.
            _performanceMethod = THERMOSYPHON_PERFORMANCE_METHOD.ArticFoundationsInc
            _implemnentedAsWELL = False
        End Sub
        Public Sub New(ByVal obj As ThermosyphonProperties)
            _curThermosyphonTableValue = obj._curThermosyphonTableValue
            _performanceMethod = obj._performanceMethod
            _maxAirTemp = obj._maxAirTemp
            _minTempDiff = obj._minTempDiff
            _radatorSize = obj._radatorSize
            _evaporatorLength = obj._evaporatorLength
            _evaporatorDiameter = obj._evaporatorDiameter
            _performanceConstant = obj._performanceConstant
            _performanceExpression = obj._performanceExpression
            ' Reads the source's field rather than its lazily creating property, so the source
            ' must already hold an AFI object. The copy gets its own separate instance, so later
            ' edits to one do not reach the other.
            _AFIPerformance = New ThermoSyphonAFIPerformance(obj._AFIPerformance)
            _implemnentedAsWELL = obj._implemnentedAsWELL

        End Sub

        Public Property PerformanceMethod() As THERMOSYPHON_PERFORMANCE_METHOD
            Get
                Return _performanceMethod
            End Get
            Set(ByVal value As THERMOSYPHON_PERFORMANCE_METHOD)
                _performanceMethod = value
            End Set
        End Property
        Public Property MaxAirTemperature() As Single?
            Get
                Return _maxAirTemp
            End Get
            Set(ByVal value As Single?)
                _maxAirTemp = value
            End Set
        End Property
        Public Property MinTemperatureDiff() As Single?

            Get
                ' Reading while unset stores 0.3 in the field, so this getter never returns
                ' Nothing and a copy made after a read keeps 0.3.
                If _minTempDiff Is Nothing Then
                    _minTempDiff = DEFAULT_TEMPERATURE_DIFF
                End If
                Return _minTempDiff
            End Get
            Set(ByVal value As Single?)
                _minTempDiff = value
            End Set
        End Property
        Public Property PerformanceConstant() As Single?
            Get
                Return _performanceConstant
            End Get
            Set(ByVal value As Single?)
                _performanceConstant = value
            End Set
        End Property
        Public Property PerformanceExpression() As String
            Get
                Return _performanceExpression
            End Get
            Set(ByVal value As String)
                _performanceExpression = value
            End Set
        End Property

        Public Property AFIPerformance As ThermoSyphonAFIPerformance
            Get
                ' The AFI object is created on first read, so ConvertUnit and Validate can always
                ' call into it. Setting Nothing makes the next read create a fresh one.
                If _AFIPerformance Is Nothing Then
                    _AFIPerformance = New ThermoSyphonAFIPerformance
                End If
                Return _AFIPerformance
            End Get
            Set(ByVal value As ThermoSyphonAFIPerformance)
                _AFIPerformance = value
            End Set
        End Property

        Public Property RadiatorSize() As Double?
            Get
                Return _radatorSize
            End Get
            Set(ByVal value As Double?)
                _radatorSize = value
            End Set
        End Property
        Public Property EvaporatorLength() As Double?
            Get
                Return _evaporatorLength
            End Get
            Set(ByVal value As Double?)
                _evaporatorLength = value
            End Set
        End Property
        Public Property EvaporatorDiameter() As Double?
            Get
                Return _evaporatorDiameter
            End Get
            Set(ByVal value As Double?)
                _evaporatorDiameter = value
            End Set
        End Property

        Public Property ImplemnentedAsWELL() As Boolean
            Get
                Return _implemnentedAsWELL
            End Get
            Set(ByVal value As Boolean)
                _implemnentedAsWELL = value
            End Set
        End Property

        ''' <summary>
        ''' Maps each of the three performance methods to the text key shown for it.
        ''' </summary>
        Public Shared Function GetPerformanceOptions() As SYMENIA.SYMENIAUtilities.SVOptions(Of THERMOSYPHON_PERFORMANCE_METHOD)
            Dim options As New SYMENIA.SYMENIAUtilities.SVOptions(Of THERMOSYPHON_PERFORMANCE_METHOD)
            options.Add(THERMOSYPHON_PERFORMANCE_METHOD.Constant, "TR_Constant")
            options.Add(THERMOSYPHON_PERFORMANCE_METHOD.Expression, "TR_Expression")
            options.Add(THERMOSYPHON_PERFORMANCE_METHOD.ArticFoundationsInc, "ArcticFoundations")
            Return options
        End Function
        ''' <summary>
        ''' Time and air temperature use fixed names, while the wind variable's name comes from the
        ''' given climate boundary condition.
        ''' </summary>
        Public Function GetVariablesToBuildExpressoin(ByVal climateCBC As Climate.CBC) As SYMENIA.SYMENIAUtilities.SVOptions(Of String)
            Dim options As New SYMENIA.SYMENIAUtilities.SVOptions(Of String)
            options.Add("Ta", "AirTemperature")
            options.Add("t", "Time")
            options.Add(climateCBC.GetBCVarName("Wind"), "Wind")
            Return options

        End Function
        Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, _
                              ByVal newTimeUnit As String)
            ' ConvertUnits takes only a flag for the source system, so the direction is derived
            ' from oldUnit alone.
            Dim isImperial As Boolean = (oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL)
            If (oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit) Then
                ' Temperature, area and lengths depend only on the unit system, so a change of
                ' time unit alone leaves them as they are.
                If oldUnit <> newUnit AndAlso MaxAirTemperature IsNot Nothing Then
                    MaxAirTemperature = GeneralDEF.UNITS.ConvertUnits("temperature", isImperial, MaxAirTemperature.Value)
                End If

                If PerformanceConstant IsNot Nothing Then
                    PerformanceConstant = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "performance", oldUnit, _
                                                                                 newUnit, oldTimeUnit, newTimeUnit, _
                                                                      PerformanceConstant.Value)
                End If

                If PerformanceExpression IsNot Nothing Then
                    ' A numeric string is converted directly and stored back as text. Any other
                    ' expression is wrapped with the factor obtained by converting 1. For example,
                    ' "Ta*2" becomes "(Ta*2) * f", where f is that factor. Each later conversion
                    ' adds another wrapping layer.
                    If SYMENIA.SYMENIAUtilities.Validator.ValidateNumber(PerformanceExpression) Then
                        PerformanceExpression = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "performance", oldUnit, _
                                                                               newUnit, oldTimeUnit, newTimeUnit, _
                                                                        CSng(PerformanceExpression))
                    Else
                        PerformanceExpression = "(" & PerformanceExpression & ") * " & GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "performance", oldUnit, _
                                                                               newUnit, oldTimeUnit, newTimeUnit, _
                                                                        1)
                    End If
                End If

                If oldUnit <> newUnit AndAlso RadiatorSize IsNot Nothing Then
                    RadiatorSize = GeneralDEF.UNITS.ConvertUnits("area", isImperial, RadiatorSize.Value)
                End If

                If oldUnit <> newUnit AndAlso EvaporatorDiameter IsNot Nothing Then
                    EvaporatorDiameter = GeneralDEF.UNITS.ConvertUnits("length", isImperial, EvaporatorDiameter.Value)
                End If
                If oldUnit <> newUnit AndAlso EvaporatorLength IsNot Nothing Then
                    EvaporatorLength = GeneralDEF.UNITS.ConvertUnits("length", isImperial, EvaporatorLength.Value)
                End If

                ' Runs inside the same change check, so the AFI coefficients follow the same unit
                ' and time change as the fields above.
                AFIPerformance.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
            End If
        End Sub
        Public Function Validate(ByVal climateBC As Climate.CBC) As Boolean
            Dim cbcName As String = climateBC.CBCName
            ' Only the data of the selected method is required. A method outside these three
            ' branches passes without any check.
            If PerformanceMethod = THERMOSYPHON_PERFORMANCE_METHOD.Constant Then
                If PerformanceConstant Is Nothing Then
                    Throw New ClimateException("Please specify the constant value for Thermosyphon performance for the climate: " & cbcName)
                End If
            ElseIf PerformanceMethod = THERMOSYPHON_PERFORMANCE_METHOD.Expression Then
                If PerformanceExpression Is Nothing Then
                    Throw New ClimateException("Please specify the expression value for Thermosyphon performance for the climate: " & cbcName)
                End If
            ElseIf PerformanceMethod = THERMOSYPHON_PERFORMANCE_METHOD.ArticFoundationsInc Then
                If RadiatorSize Is Nothing Then
                    Throw New ClimateException("Please specify the radiator area for the Thermosyphon for the climate: " & cbcName)
                End If
                ' Throws a ClimateException if ParamA or ParamB is missing; its Boolean result is
                ' not used.
                Call AFIPerformance.Validate(climateBC)
            End If
            If Not ImplemnentedAsWELL Then
                If EvaporatorLength Is Nothing Then
                End If
                If EvaporatorDiameter Is Nothing Then
                End If

            End If
            ' Every failure above throws, so a returned value is always True.
            Return True
        End Function


    End Class
End Namespace
