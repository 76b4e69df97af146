' Top-level snow settings: whether snow is applied, whether cover comes from precipitation or an
' explicit depth, rain and snow temperature thresholds, a minimum depth, a snow water equivalent
' threshold, and nested objects for each sub-process. Getters create the nested objects on first
' read, and the copy constructor deep-copies those that exist. Shared functions supply option
' lists pairing each method with a label key, metric limits converted to the active unit system,
' and the thermal quality used by NewSnowDensityProperties.Preview. ConvertUnit and Validate both
' pass down to the nested objects.
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.ClimateBC.Snow
    <Serializable()> Public Class SnowCover
        ''' <summary>
        ''' Returned by GetMaxSnowWaterContent and used as the divisor in both Jansson new-snow
        ''' density formulas.
        ''' </summary>
        Private Const MAX_SNOW_WATER_CONTENT As Double = 0.5 '--Maximum suspended snow water content      0 to 1 L/L     0.500   SuCapacity Distrib      DU           kg m-2 s-1 /kg m-2 s-1
        ''' <summary>
        ''' Metric limit returned by GetMinRainTemperatureLimit, converted on request for imperial
        ''' models.
        ''' </summary>
        Private Const MIN_RAIN_TEMPERATURE_LIMIT As Double = 4 'Celsius
        Public Const METRIC_MIN_RAIN_TEMPERATURE As Double = 2 'Celsius
        Public Const METRIC_MAX_SNOW_TEMPERATURE As Double = 0 'Celsius
        Public Const METRIC_MIN_SNOW_DEPTH As Double = 0.003 'meter
        ''' <summary>
        ''' Fallback for SWEThreshold whenever the stored value is not positive.
        ''' </summary>
        Private Const DEFAULT_SWE_THRESHOLD As Double = 0.001
        Private _minRainTemperature As Double?
        Private _maxSnowTemerature As Double?

        Private _isApplied As Boolean
        ''' <summary>
        ''' New objects default to precipitation-driven cover.
        ''' </summary>
        Private _curMethod As SNOW_COVER_TYPE = SNOW_COVER_TYPE.Snow_Precipitation
        Private _swe As Double
        Private _sweThreshold As Double
        Private _hwangApproach As HWangSnowCover
        Private _snowPrecipitation As SnowPrecipitationProperties
        Private _compactionProperties As SnowCompactionProperties
        Private _meltingProperties As SnowMeltingProperties
        Private _minSnowDepth As Double?
        Private _thermalConductivity As SnowThermalConductivityProperties

        Public Property IsApplied As Boolean
            Get
                Return _isApplied
            End Get
            Set(value As Boolean)
                _isApplied = value
            End Set
        End Property

        Public Property CurrentMethod As SNOW_COVER_TYPE
            Get
                Return _curMethod
            End Get
            Set(value As SNOW_COVER_TYPE)
                _curMethod = value
            End Set
        End Property

        Public Property SnowPrecipitationProperties As SnowPrecipitationProperties
            Get
                If _snowPrecipitation Is Nothing Then _snowPrecipitation = New SnowPrecipitationProperties
                Return _snowPrecipitation
            End Get
            Set(value As SnowPrecipitationProperties)
                _snowPrecipitation = value
            End Set
        End Property
        Public Property HWangSnowCover As HWangSnowCover
            Get
                If _hwangApproach Is Nothing Then _hwangApproach = New HWangSnowCover
                Return _hwangApproach
            End Get
            Set(value As HWangSnowCover)
                _hwangApproach = value
            End Set
        End Property
        ''' <summary>
        ''' Both thresholds are stored in the active unit system, and ConvertUnit rescales them as
        ''' temperatures.
        ''' </summary>
        Public Property MinRainTemperature As Double?
            Get
                Return _minRainTemperature
            End Get
            Set(ByVal value As Double?)
                _minRainTemperature = value
            End Set
        End Property
        Public Property MaxSnowTemperature As Double?
            Get
                Return _maxSnowTemerature
            End Get
            Set(ByVal value As Double?)
                _maxSnowTemerature = value
            End Set
        End Property

        Public Property CompactionProperties As SnowCompactionProperties
            Get
                If _compactionProperties Is Nothing Then _compactionProperties = New SnowCompactionProperties()
                Return _compactionProperties
            End Get
            Set(ByVal value As SnowCompactionProperties)
                _compactionProperties = value
            End Set
        End Property

        Public Property MeltingProperties As SnowMeltingProperties
            Get
                If _meltingProperties Is Nothing Then _meltingProperties = New SnowMeltingProperties
                Return _meltingProperties
            End Get
            Set(ByVal value As SnowMeltingProperties)
                _meltingProperties = value
            End Set
        End Property
        Public Property MinSnowDepth As Double?
            Get
                Return _minSnowDepth
            End Get
            Set(value As Double?)
                _minSnowDepth = value
            End Set
        End Property
        Public Property ThermalConductivtyProperties() As SnowThermalConductivityProperties
            Get
                If _thermalConductivity Is Nothing Then _thermalConductivity = New SnowThermalConductivityProperties
                Return _thermalConductivity
            End Get
            Set(value As SnowThermalConductivityProperties)
                _thermalConductivity = value
            End Set
        End Property

        ''' <summary>
        ''' The field starts at 0, so a fresh object reports 0.001. The setter also replaces any
        ''' non-positive value: setting -2 or 0 stores 0.001, while 0.005 is kept.
        ''' </summary>
        Public Property SWEThreshold As Double
            Get
                If Not IsSWEThresholdValid() Then Return DEFAULT_SWE_THRESHOLD
                Return _sweThreshold
            End Get
            Set(value As Double)
                _sweThreshold = value
                If Not IsSWEThresholdValid() Then _sweThreshold = DEFAULT_SWE_THRESHOLD
            End Set
        End Property
        ''' <summary>
        ''' Checks only that the value is positive; there is no upper bound.
        ''' </summary>
        Public Function IsSWEThresholdValid() As Boolean
            Return _sweThreshold > 0
        End Function


        Public Sub New()
        End Sub
        ''' <summary>
        ''' Nested objects are rebuilt through their copy constructors when present, and absent ones
        ''' stay null for the getters to create later.
        ''' </summary>
        Public Sub New(ByVal obj As SnowCover)
            If obj Is Nothing Then Throw New ArgumentNullException
            _isApplied = obj._isApplied
            _curMethod = obj._curMethod
            _swe = obj._swe
            _sweThreshold = obj._sweThreshold
            If Not obj._hwangApproach Is Nothing Then _hwangApproach = New HWangSnowCover(obj._hwangApproach)
            If Not obj._snowPrecipitation Is Nothing Then _snowPrecipitation = New SnowPrecipitationProperties(obj._snowPrecipitation)
            If Not obj._compactionProperties Is Nothing Then _compactionProperties = New SnowCompactionProperties(obj._compactionProperties)
            If Not obj._meltingProperties Is Nothing Then _meltingProperties = New SnowMeltingProperties(obj._meltingProperties)
            _minSnowDepth = obj._minSnowDepth
            _minRainTemperature = obj._minRainTemperature
            _maxSnowTemerature = obj._maxSnowTemerature
            If Not obj._thermalConductivity Is Nothing Then _thermalConductivity = New SnowThermalConductivityProperties(obj._thermalConductivity)
        End Sub

        ''' <summary>
        ''' Each option list pairs an enum value with a label key; this one offers the two cover
        ''' types that Validate distinguishes.
        ''' </summary>
        Public Shared Function GetSnowCoverTypesOptions() As SVOptions(Of SNOW_COVER_TYPE)
            Return New SVOptions(Of SNOW_COVER_TYPE) From {
                {SNOW_COVER_TYPE.Snow_Precipitation, "TR_Precipitation"},
                {SNOW_COVER_TYPE.Expilicit_Depth_HWang_1976, "ExplicitSnowDepth"}
            }
        End Function
        Public Shared Function GetSnowPrecipitationOptions() As SVOptions(Of SNOW_PRECIPITATION_METHOD)
            Return New SVOptions(Of SNOW_PRECIPITATION_METHOD) From {
               {SNOW_PRECIPITATION_METHOD.Constant, "TR_Constant"},
               {SNOW_PRECIPITATION_METHOD.Expression, "TR_Expression"},
               {SNOW_PRECIPITATION_METHOD.Linear_Time_Data, "DataLinear"},
               {SNOW_PRECIPITATION_METHOD.Step_Time_Data, "DataStepFunction"},
               {SNOW_PRECIPITATION_METHOD.Precipitation_Air_Temperature_Based, "PrecipitationAndAirTemperature"}
            }
        End Function
        Public Shared Function GetHWangSnowCoverOptions() As SVOptions(Of HWANG_SNOW_COVER_METHOD)
            Return New SVOptions(Of HWANG_SNOW_COVER_METHOD) From {
               {HWANG_SNOW_COVER_METHOD.Constant, "TR_Constant"},
               {HWANG_SNOW_COVER_METHOD.Expression, "TR_Expression"},
               {HWANG_SNOW_COVER_METHOD.Linear_Time_Data, "DataLinear"}
            }
        End Function
        ''' <summary>
        ''' Offers three compaction methods, while SnowCompactionProperties.Validate also handles
        ''' New_Snow_Density, Linear_Model_Jansson_1998 and Jordan_Anderson_Densification_1991.
        ''' </summary>
        Public Shared Function GetSnowCompactionOptions() As SVOptions(Of SNOW_COMPACTION_METHOD)
            Return New SVOptions(Of SNOW_COMPACTION_METHOD) From {
              {SNOW_COMPACTION_METHOD.Density_Constant, "ConstantDensity"},
              {SNOW_COMPACTION_METHOD.Density_Expression, "DensityExpression"},
              {SNOW_COMPACTION_METHOD.Linear_Time_Density, "LinearTimeDensity"}
            }
        End Function
        ''' <summary>
        ''' Lists the three formulas that NewSnowDensityProperties.Preview computes.
        ''' </summary>
        Public Shared Function GetNewSnowDensityOptions() As SVOptions(Of NEW_SNOW_DENSITY_METHOD)
            Return New SVOptions(Of NEW_SNOW_DENSITY_METHOD) From {
             {NEW_SNOW_DENSITY_METHOD.Anderson_1976, "NewSnowDensityAnderson1976"},
             {NEW_SNOW_DENSITY_METHOD.Linear_Jansson_etal, "NewSnowDensityJanssonEtal"},
             {NEW_SNOW_DENSITY_METHOD.Exponent_Jansson_etal, "NewSnowDensityExponentJanssonEtal"}
            }
        End Function
        Public Shared Function GetSnowMeltingOptions() As SVOptions(Of SNOW_MELTING_METHOD)
            Return New SVOptions(Of SNOW_MELTING_METHOD) From {
              {SNOW_MELTING_METHOD.None, "None"},
              {SNOW_MELTING_METHOD.Constant, "TR_Constant"},
              {SNOW_MELTING_METHOD.Expresion, "TR_Expression"},
              {SNOW_MELTING_METHOD.Degree_Day_Factor, "DegreeDayFactor"}
            }
        End Function
        Public Shared Function GetSnowMeltFactorOptions() As SVOptions(Of SNOW_MELT_FACTOR_METHOD)
            Return New SVOptions(Of SNOW_MELT_FACTOR_METHOD) From {
             {SNOW_MELT_FACTOR_METHOD.Constant, "TR_Constant"},
             {SNOW_MELT_FACTOR_METHOD.Expression, "TR_Expression"},
             {SNOW_MELT_FACTOR_METHOD.Linear_Time_Data, "DataLinear"},
             {SNOW_MELT_FACTOR_METHOD.Sine_Function, "DataSinFunction"}
            }
        End Function
        Public Shared Function GetSnowThermalConductivityOptions() As SVOptions(Of SNOW_THERMAL_CONDUCTIVITY_METHOD)
            Return New SVOptions(Of SNOW_THERMAL_CONDUCTIVITY_METHOD) From {
             {SNOW_THERMAL_CONDUCTIVITY_METHOD.Constant, "TR_Constant"},
             {SNOW_THERMAL_CONDUCTIVITY_METHOD.Expression, "TR_Expression"},
             {SNOW_THERMAL_CONDUCTIVITY_METHOD.Yen_Equation, "YenEquation(1969)"}
            }
        End Function
        ''' <summary>
        ''' Appends an underscore and the index; for example, ("swe", 3) gives "swe_3".
        ''' </summary>
        Public Shared Function GetBCVarName(ByVal varName As String, ByVal bcIndex As Integer) As String
            Return varName & "_" & bcIndex
        End Function
        ''' <summary>
        ''' When the data source uses imperial units, the metric limit is converted into imperial
        ''' with the False flag; otherwise the constant is returned unchanged.
        ''' </summary>
        Public Shared Function GetMinRainTemperatureLimit(ByVal svDataSource As SYMENIAFrontEndModelSource) As Double
            If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then Return GeneralDEF.UNITS.ConvertUnits("temperature", False, MIN_RAIN_TEMPERATURE_LIMIT)
            Return MIN_RAIN_TEMPERATURE_LIMIT
        End Function
        ''' <summary>
        ''' Same pattern, using the metric snow temperature of 0 degrees Celsius as the limit.
        ''' </summary>
        Public Shared Function GetMaxSnowTemperatureLimit(ByVal svDataSource As SYMENIAFrontEndModelSource) As Double
            If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then Return GeneralDEF.UNITS.ConvertUnits("temperature", False, METRIC_MAX_SNOW_TEMPERATURE)
            Return METRIC_MAX_SNOW_TEMPERATURE
        End Function
        Public Shared Function GetMaxSnowWaterContent() As Double
            'Assume SU, SuCapacity Distrib DU
            Return MAX_SNOW_WATER_CONTENT
        End Function
        ''' <summary>
        ''' Returns 0 above MinRainTemperature. Otherwise Q rises linearly from 0.5 at
        ''' MinRainTemperature to 1 at MaxSnowTemperature and is capped at 1 beyond that. Example
        ''' with 2 and 0: T = 1 gives 0.5 + 0.5*(-1)/(-2) = 0.75, T = -1 gives 1.25 capped to 1, and
        ''' T = 2.1 gives 0. The two temperatures must differ, or the divisor is zero.
        ''' </summary>
        Public Shared Function CalculateThermalQuality(ByVal airTemperature As Double, ByVal MinRainTemperature As Double, ByVal MaxSnowTemperature As Double) As Double
            'Q=min(1,max(0,0.5+0.5*(T-Tr)/(Ts-Tr)))
            If airTemperature > MinRainTemperature Then
                Return 0
            Else
                Return Math.Min(1, 0.5 + 0.5 * (airTemperature - MinRainTemperature) / (MaxSnowTemperature - MinRainTemperature))
            End If
        End Function
        ''' <summary>
        ''' Every nested object receives the call and decides for itself whether anything changed,
        ''' except thermal conductivity, which is converted only when svDataSource is given. The
        ''' temperatures and minimum depth held here are then converted with the old system's flag,
        ''' only when the unit system changes, and empty values stay empty.
        ''' </summary>
        Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String, Optional ByVal svDataSource As SYMENIAFrontEndModelSource = Nothing)
            HWangSnowCover.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
            SnowPrecipitationProperties.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
            Me.CompactionProperties.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
            Me.MeltingProperties.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
            If Not svDataSource Is Nothing Then ThermalConductivtyProperties.ConvertUnit(svDataSource, oldUnit, oldTimeUnit, newUnit, newTimeUnit)
            If oldUnit <> newUnit Then
                Dim isOldImperial As Boolean = (oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL)
                If _minRainTemperature.HasValue Then _minRainTemperature = GeneralDEF.UNITS.ConvertUnits("temperature", isOldImperial, _minRainTemperature.Value)
                If _maxSnowTemerature.HasValue Then _maxSnowTemerature = GeneralDEF.UNITS.ConvertUnits("temperature", isOldImperial, _maxSnowTemerature.Value)
                If _minSnowDepth.HasValue Then _minSnowDepth = GeneralDEF.UNITS.ConvertUnits("length", isOldImperial, _minSnowDepth.Value)
            End If
        End Sub

        ''' <summary>
        ''' Explicit-depth cover checks the depth input and compaction; precipitation-based cover
        ''' checks precipitation, compaction and melting. AndAlso stops at the first False, and
        ''' exceptions thrown by the nested Validate calls propagate to the caller.
        ''' </summary>
        Public Function Validate(ByVal climateCBC As Climate.CBC) As Boolean
            If CurrentMethod = SNOW_COVER_TYPE.Expilicit_Depth_HWang_1976 Then
                Return Me.HWangSnowCover.Validate(climateCBC) AndAlso CompactionProperties.Validate(climateCBC)
            Else
                Return SnowPrecipitationProperties.Validate(climateCBC) AndAlso CompactionProperties.Validate(climateCBC) AndAlso MeltingProperties.Validate(climateCBC)
            End If
        End Function
    End Class
End Namespace
