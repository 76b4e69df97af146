' Keeps the optional parameters A and B and the minimum snow density for the Jansson linear
' compaction model, each empty until set, while public constants give metric values for them.
' ConvertUnit rescales whichever values are set when the unit system changes, and GetSVWCPramA
' returns the fixed SUVWC_A in the requested unit system.
Namespace SVSFEModels.ClimateBC.Snow

    ''' <summary>
    ''' A snow compaction approach from Jansson et al. 1998
    ''' </summary>
    <Serializable()> Public Class SnowCompactionLinearModelJansson1998
        Public Const PARAM_A As Single = 200 'kg/m2
        Public Const PARAM_B As Single = 500 'kg/m2
        Public Const MIN_SNOW_DENSITY As Single = 100 'kg/m3
        Public Const SUVWC_A As Single = 100 'kg/m2
        Private _paramA As Single?
        Private _paramB As Single?
        Private _minSnowDensity As Single?
        Private _snowUnfrozenWater As Single

        Public Sub New()
        End Sub
        Public Sub New(ByVal obj As SnowCompactionLinearModelJansson1998)
            If obj Is Nothing Then Throw New ArgumentNullException
            _paramA = obj._paramA
            _paramB = obj._paramB
            _minSnowDensity = obj._minSnowDensity
            ' Every field is a value type or a nullable value type, so the copy shares nothing
            ' with obj.
            _snowUnfrozenWater = obj._snowUnfrozenWater
        End Sub
        Public Property MinSnowDensity() As Single?
            Get
                Return _minSnowDensity
            End Get
            Set(ByVal Value As Single?)
                _minSnowDensity = Value
            End Set
        End Property
        Public Property ParamA() As Single?
            Get
                Return _paramA
            End Get
            Set(ByVal Value As Single?)
                _paramA = Value
            End Set
        End Property
        Public Property ParamB() As Single?
            Get
                Return _paramB
            End Get
            Set(ByVal Value As Single?)
                _paramB = Value
            End Set
        End Property
        Public Function GetSVWCPramA(ByVal UnitType As GeneralDEF.UNIT_TYPE) As Single
            ' The False flag treats SUVWC_A as metric and converts it into imperial; metric
            ' callers get 100 unchanged.
            If UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then Return GeneralDEF.UNITS.ConvertUnits("m2i", False, SUVWC_A)
            Return SUVWC_A
        End Function

        Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
            Dim ImperialUnit As Boolean = (oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL)
            ' Time units are ignored. All three fields go through the density conversion with the
            ' old system's flag, and empty ones stay empty.
            If oldUnit <> newUnit Then
                If MinSnowDensity.HasValue Then _minSnowDensity = GeneralDEF.UNITS.ConvertUnits("density", ImperialUnit, MinSnowDensity.Value)
                If ParamA.HasValue Then _paramA = GeneralDEF.UNITS.ConvertUnits("density", ImperialUnit, ParamA.Value)
                If ParamB.HasValue Then _paramB = GeneralDEF.UNITS.ConvertUnits("density", ImperialUnit, ParamB.Value)
            End If
        End Sub
        Public Function Validate(ByVal climateBC As Climate.CBC) As Boolean
            ' Returns False for any input, so SnowCompactionProperties.Validate reports failure
            ' whenever this model is the selected method.
            Return False
        End Function
    End Class
End Namespace
