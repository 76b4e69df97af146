' Holds the settings of a degree-day snow-melt model and turns them into a melt factor series,
' range checks and unit conversions. The melt factor comes from one of four methods chosen by
' CurrentMeltFactorMethod: a constant, an expression string, a list of time/value points, or a
' sine curve over the year between a minimum and a maximum factor. Callers fill the properties or
' read points from a file, then call Validate to make sure the chosen method has its inputs. They
' then use the Check*Range methods, which compare against limits converted to the current unit
' settings. ConvertUnit rewrites every stored value when the model's unit system or time unit
' changes. WriteData and ToMeltFactorDataList export the Linear_Time_Data points or the
' daily-sampled sine curve as x/y series.
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.ClimateBC.GeneralDEF
Imports SYMENIA.SVSFEModels.ClimateBC.Snow
Imports SYMENIA.SVSFEModels.ClimateBC.Snow.SVSFEModels.ClimateData
Imports SYMENIA.SYMENIAUtilities


Namespace SVSFEModels.ClimateBC.Snow
<Serializable>
Public Class DegreeDaySnowMelting

    ''' <summary>
    ''' Bounds for the minimum melt temperature, in metric degrees; GetMin/GetMaxMeltingTempLimit
    ''' convert them to imperial when the model uses imperial units, and
    ''' CheckMeltingTemperatureRange tests against them inclusively.
    ''' </summary>
    Private Const METRIC_MIN_MELT_TEMP_LIMIT As Single = -5
    'Considered as max value limit (°M°/24Hr)
    'The maximum melting temperature for any timestep in the simulation period
    Private Const METRIC_MAX_MELT_TEMP_LIMIT As Single = 5

    'Default minimum value (°M°/24Hr)
    'The temperature above which melting occurs
    Public Const METRIC_MIN_MELT_TEMP As Single = 0
    ''' <summary>
    ''' Allowed range of the melt factor, in metric units per day; GetMin/GetMaxMeltingFactorLimit
    ''' convert these to the model's unit type and time unit before any comparison.
    ''' </summary>
    Private METRIC_MIN_MELT_FACTOR_LIMIT As Single = 0
    Private METRIC_MAX_MELT_FACTOR_LIMIT As Single = 0.01
    'Consistent with Global parameters Units Type
    Public Const METRIC_MELT_FACTOR As Single = 0.0025
    ''' <summary>
    ''' Default lower and upper values for the yearly sine curve, in metric units per day; both lie
    ''' inside the 0 to 0.01 factor limits above.
    ''' </summary>
    Public Const METRIC_MIN_MELT_FACTOR_IN_YEAR As Single = 0.001
    Public Const METRIC_MAX_MELT_FACTOR_IN_YEAR As Single = 0.003
    Private Const MONTH_OF_YEAR_AT_MIN_MELT_FACTOR As Integer = 1
    Private Const DAY_OF_MONTH_AT_MIN_MELT_FACTOR As Integer = 21
    ''' <summary>
    ''' Default length in days of one sine period, the initial value behind SinePeriod.
    ''' </summary>
    Private Const DAYS_OF_YEARS As Integer = 365

    ''' <summary>
    ''' Selects which of the melt-factor fields below is meaningful; Validate, WriteData,
    ''' ToMeltFactorDataList and CheckMeltFactorRange all branch on it.
    ''' </summary>
    Private _curMeltFactorMethod As SNOW_MELT_FACTOR_METHOD
    ''' <summary>
    ''' These nullable fields stay Nothing until set, so a missing input can be told apart from a
    ''' zero value; Validate and the range checks rely on HasValue.
    ''' </summary>
    Private _minMeltingTemperature As Nullable(Of Single)
    Private _meltingFactorConst As Nullable(Of Single)
    Private _meltingFactorExpr As String
    Private _meltingFactorData As List(Of TimeSerialData)
    Private _minMeltFactorInYear As Nullable(Of Single)
    Private _maxMeltFactorInYear As Nullable(Of Single)
    Private _minMeltFactorMonthOfYear As Nullable(Of Integer)
    Private _minMeltFactorDayOfMonth As Nullable(Of Integer)
    'defaul total day of Year 365 days 
    Private _totalDaysOfYear As Integer = DAYS_OF_YEARS
    ''' <summary>
    ''' Day of year at which the sine curve reaches its minimum; filled lazily by the
    ''' DateOfMinMeltFactor getter when still Nothing.
    ''' </summary>
    Private _dateOfMinMeltFactor As Nullable(Of Double)
    ''' <summary>
    ''' Must stay above zero; the property setter replaces any value that fails
    ''' IsTransitionWidthDDSnowMeltValid with the default.
    ''' </summary>
    Private _TransitionWidthDDSnowMelt As Double = DefaultTransitionWidthDDSnowMelt
    Public Const DefaultTransitionWidthDDSnowMelt As Double = 0.05
   
    ' Function: TransitionWidthDDSnowMelt
    ' Purpose:  To get/set value of the Degrees that variable TemDDPP will be transitioned within ±TW of the Threshold
    ' Assume:   TransitionWidthDDSnowMelt > 0.
    '           Default value is 0.05.
    'Other control values that affect control flow inside the function
    '       <none>
    ' Use:  DegreeDaySnowMelting.TransitionWidthDDSnowMelt
    ' Note:     Give it the transition width value if your design need it.
    '           Otherwise, follow the default value will be just fine.

    Public Property TransitionWidthDDSnowMelt() As Double
        Get
            Return _TransitionWidthDDSnowMelt
        End Get
        Set(value As Double)
            ' The value is stored first so the validity check, which reads the property, sees the
            ' new value; a zero, negative or NaN width falls back to 0.05, e.g. setting -1 leaves
            ' 0.05.
            _TransitionWidthDDSnowMelt = value
            If Not IsTransitionWidthDDSnowMeltValid() Then
                _TransitionWidthDDSnowMelt = DefaultTransitionWidthDDSnowMelt
            End If
        End Set
        End Property

    ' Function: IsTransitionWidthDDSnowMeltValid
    ' Purpose:  To check if user entered value is valid
    ' Assume:   TransitionWidthDDSnowMelt > 0.
    'Other control values that affect control flow inside the function
    '       <none>
    ' Use:  DegreeDaySnowMelting.IsTransitionWidthDDSnowMeltValid()
    Public Function IsTransitionWidthDDSnowMeltValid() As Boolean
        Return TransitionWidthDDSnowMelt > 0.0
    End Function


    Public Sub New()

        ' New instances default to the sine method, with every other input Nothing until assigned.
        _curMeltFactorMethod = SNOW_MELT_FACTOR_METHOD.Sine_Function
    End Sub


    Public Property CurrentMeltFactorMethod() As SNOW_MELT_FACTOR_METHOD
        Get
            Return _curMeltFactorMethod
        End Get
        Set(ByVal value As SNOW_MELT_FACTOR_METHOD)
            _curMeltFactorMethod = value
        End Set
    End Property

    ''' <summary>
    ''' Used by the Constant method; Validate requires it and CheckMeltFactorRange compares it with
    ''' the converted limits.
    ''' </summary>
    Public Property MeltingFactorConstant() As Nullable(Of Single)
        Get
            Return _meltingFactorConst
        End Get
        Set(ByVal value As Nullable(Of Single))
            _meltingFactorConst = value
        End Set
    End Property

    ''' <summary>
    ''' Used by the Expression method; it is kept as text and never evaluated here, and ConvertUnit
    ''' only wraps it with a scale factor.
    ''' </summary>
    Public Property MeltFactorExpression() As String
        Get
            Return _meltingFactorExpr
        End Get
        Set(ByVal value As String)
            _meltingFactorExpr = value
        End Set
    End Property
    ''' <summary>
    ''' Lower bound of the sine method; together with MaxMeltFactorInYear it must be set before
    ''' sampling or range checks.
    ''' </summary>
    Public Property MinMeltFactorInYear() As Nullable(Of Single)
        Get
            Return _minMeltFactorInYear
        End Get
        Set(ByVal value As Nullable(Of Single))
            _minMeltFactorInYear = value
        End Set
    End Property

    Public Property MaxMeltFactorInYear() As Nullable(Of Single)
        Get
            Return _maxMeltFactorInYear
        End Get
        Set(ByVal value As Nullable(Of Single))
            _maxMeltFactorInYear = value
        End Set
    End Property


    Public Property DateOfMinMeltFactor() As Nullable(Of Double)
        Get
            ' On first read the day is computed and cached, so later reads return the same stored
            ' value; a value set explicitly is never recomputed.
            If (Not _dateOfMinMeltFactor.HasValue) Then
                _dateOfMinMeltFactor = GetDayOfYearForMinMeltFactor()
            End If
            Return _dateOfMinMeltFactor
        End Get
        Set(ByVal value As Nullable(Of Double))
            _dateOfMinMeltFactor = value
        End Set
    End Property


    ''' <summary>
    ''' Serialized as a MeltFactorData element holding one MeltFactor element per point.
    ''' </summary>
    <XmlArray("MeltFactorData")>
    <XmlArrayItem("MeltFactor", GetType(TimeSerialData))>
    Public Property MeltingFactorData() As List(Of TimeSerialData)
        Get
            ' Creates the list on demand so callers can always add to it; assigning Nothing just
            ' yields a fresh empty list on the next read.
            If (_meltingFactorData Is Nothing) Then
                _meltingFactorData = New List(Of TimeSerialData)()
            End If
            Return _meltingFactorData
        End Get
        Set(ByVal value As List(Of TimeSerialData))
            _meltingFactorData = value
        End Set
    End Property

    ''' <summary>
    ''' Melting threshold temperature in the model's temperature unit; ConvertUnit converts it and
    ''' CheckMeltingTemperatureRange bounds it.
    ''' </summary>
    Public Property MinMeltTemperature() As Nullable(Of Single)
        Get
            Return _minMeltingTemperature
        End Get
        Set(ByVal value As Nullable(Of Single))
            _minMeltingTemperature = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the number of days of sine period
    ''' </summary>
    ''' <value>The total days in the year</value>
    Public Property SinePeriod As Integer
        Get
            ' Used as the divisor in GetMeltFactorSinValue, so it must not be zero; a zero period
            ' yields NaN factors, while 365 repeats the curve every 365 days.
            Return _totalDaysOfYear
        End Get
        Set(ByVal value As Integer)
            _totalDaysOfYear = value
        End Set
    End Property

    Public Sub AddMeltFactorData(ByVal time As Single, ByVal meltFactor As Single)
        ' Duplicates are judged by TimeSerialData equality through List.Contains; a duplicate
        ' raises an exception whose message ends with the point's KeyValue, and the list is left
        ' unchanged.
        Dim data As TimeSerialData = New TimeSerialData(time, meltFactor)
        If (Not MeltingFactorData.Contains(data)) Then
            MeltingFactorData.Add(data)
        Else
            Throw New System.Data.InvalidExpressionException(GlobalSettings.Language.Translate("DuplicatedTimeData") & CStr(data.KeyValue))
        End If
    End Sub


    Public Function ClearMeltFactorData() As Boolean
        ' The list object itself is kept and only emptied; the result is always True.
        MeltingFactorData.Clear()
        Return True
    End Function

    Public Function ReadData(ByVal fullFilename As String, ByVal isAppended As Boolean) As Boolean
        ' Loads points straight into MeltingFactorData, passing isAppended through; returns True
        ' whenever the call does not throw.
        TimeSerialDataUtils.ReadData(fullFilename, MeltingFactorData, isAppended)
        Return True
    End Function

    Public Function WriteData(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal fullFilename As String) As Boolean
        ' Axis labels carry the current time unit and the melt-factor unit for the model's unit
        ' type and time unit.
        Dim xlabel As String = "time(" & svDataSource.GlobalModelSettings.UnitS.time & ")"
        Dim ylabel As String = "snow_melt_factor(" & GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "meltfactor") & ")"

        ' Only the two series-based methods produce output; for Constant or Expression no file is
        ' written, yet True is still returned.
        If (CurrentMeltFactorMethod = SNOW_MELT_FACTOR_METHOD.Linear_Time_Data) Then
            TimeSerialDataUtils.WriteData(fullFilename, MeltingFactorData, ",", xlabel, ylabel)
        ElseIf (CurrentMeltFactorMethod = SNOW_MELT_FACTOR_METHOD.Sine_Function) Then
            Dim xList As List(Of Double) = New List(Of Double)()
            Dim yList As List(Of Double) = New List(Of Double)()
            ' The sine curve is sampled once per day by ToMeltFactorDataList before writing.
            ToMeltFactorDataList(svDataSource, xList, yList)
            TimeSerialDataUtils.WriteData(fullFilename, xList, yList, ",", xlabel, ylabel)
        End If
        Return True
    End Function

    Public Function ToMeltFactorDataList(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal xList As List(Of Double), ByVal yList As List(Of Double)) As Boolean
        ' Results are appended to the caller's lists, which are not cleared first.
        If (CurrentMeltFactorMethod = SNOW_MELT_FACTOR_METHOD.Linear_Time_Data) Then
            TimeSerialDataUtils.ToDataList(MeltingFactorData, xList, yList)
        ElseIf (CurrentMeltFactorMethod = SNOW_MELT_FACTOR_METHOD.Sine_Function) Then
            ' Without both bounds no sine points are added, and the method still returns True.
            If (MinMeltFactorInYear.HasValue AndAlso MaxMeltFactorInYear.HasValue) Then
                Dim totalDay As Integer = GetTotalDay(svDataSource)
                ' The loop is inclusive at both ends, so an end time of 365 yields 366 points,
                ' days 0 through 365.
                For day = 0 To totalDay
                    xList.Add(CDbl(day))
                    yList.Add(GetMeltFactorSinValue(day))
                Next
            End If
        End If
        Return True
    End Function


    Public Sub ConvertUnit(ByVal oldUnit As UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As UNIT_TYPE, ByVal newTimeUnit As String)
        ' Marks the source system as imperial for ConvertUnits, which decides the direction of the
        ' temperature conversion.
        Dim isOldImperial As Boolean = (oldUnit = UNIT_TYPE.IMPERIAL)

        ' Temperature depends only on the unit system, so a change of time unit alone leaves it
        ' untouched.
        If (oldUnit <> newUnit) Then
            If (MinMeltTemperature.HasValue) Then
                MinMeltTemperature = GeneralDEF.UNITS.ConvertUnits("temperature", isOldImperial, MinMeltTemperature.Value)
            End If
        End If

        ' Melt factors are amounts per time, so they convert when either the unit system or the
        ' time unit changes.
        If (oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit) Then

            If (MeltingFactorConstant.HasValue) Then
                MeltingFactorConstant = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "meltfactor", oldUnit, newUnit, oldTimeUnit, newTimeUnit, MeltingFactorConstant.Value)
            End If

            If (MeltFactorExpression IsNot Nothing AndAlso MeltFactorExpression.Trim.Length > 0) Then
                ' An expression cannot be converted numerically, so it is wrapped and multiplied
                ' by the conversion factor of 1; with factor k, "a+b" becomes "(a+b)*k", and a
                ' later conversion by m nests as "((a+b)*k)*m".
                MeltFactorExpression = "(" & MeltFactorExpression & ")*" & GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "meltfactor", oldUnit, newUnit, oldTimeUnit, newTimeUnit, 1)
            End If

            If (MinMeltFactorInYear.HasValue) Then
                MinMeltFactorInYear = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "meltfactor", oldUnit, newUnit, oldTimeUnit, newTimeUnit, MinMeltFactorInYear.Value)
            End If

            If (MaxMeltFactorInYear.HasValue) Then
                MaxMeltFactorInYear = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "meltfactor", oldUnit, newUnit, oldTimeUnit, newTimeUnit, MaxMeltFactorInYear.Value)
            End If

            ' Each stored point converts itself in place; the list is not replaced.
            For Each timeData In MeltingFactorData
                timeData.ConvertUnitWithTime(oldUnit, oldTimeUnit, newUnit, newTimeUnit, "meltfactor")
            Next

        End If

    End Sub


    Public Function Validate(ByVal climateBC As Climate.CBC) As Boolean
        ' Each method requires only its own inputs; failures are reported by throwing
        ' ClimateException, so a True return means the chosen method has what it needs.
        If (CurrentMeltFactorMethod = SNOW_MELT_FACTOR_METHOD.Constant) Then
            If (Not MeltingFactorConstant.HasValue) Then
                Throw New ClimateException(GlobalSettings.Language.Translate("MissingConstantMeltFactor"))
            End If
        ElseIf (CurrentMeltFactorMethod = SNOW_MELT_FACTOR_METHOD.Expression) Then
            If (MeltFactorExpression Is Nothing OrElse MeltFactorExpression.Trim.Length = 0) Then
                Throw New ClimateException(GlobalSettings.Language.Translate("MissingMeltFactorExpression"))
            End If
        ElseIf (CurrentMeltFactorMethod = SNOW_MELT_FACTOR_METHOD.Linear_Time_Data) Then
            ' A linear time series needs at least two points.
            If (MeltingFactorData.Count < 2) Then
                Throw New ClimateException(GlobalSettings.Language.Translate("MissingMeltFactorData"))
            End If
        ElseIf (CurrentMeltFactorMethod = SNOW_MELT_FACTOR_METHOD.Sine_Function) Then
            If (Not MinMeltFactorInYear.HasValue) Then
                Throw New ClimateException(GlobalSettings.Language.Translate("MissingMinimumMeltFactorSineFunction"))
            End If
            If (Not MaxMeltFactorInYear.HasValue) Then
                Throw New ClimateException(GlobalSettings.Language.Translate("MissingMaxMeltFactorSineFunction"))
            End If
        Else
            ' An unrecognised method is reported with its numeric enum value.
            Throw New ClimateException(GlobalSettings.Language.Translate("InvalidMeltFactorMethod") & ": " & CInt(CurrentMeltFactorMethod))
        End If

        Return True
    End Function


    Public Function GetDayOfYearForMinMeltFactor() As Single
        ' Only the year of today's date is used; since the date falls in January, the result is 21
        ' in every year, leap or not.
        Dim now As DateTime = Date.Now()
        Dim minMeltFactorDate As DateTime = New Date(now.Year, 1, DAY_OF_MONTH_AT_MIN_MELT_FACTOR)
        Return minMeltFactorDate.DayOfYear
    End Function

    Public Function GetMaxMeltingTempLimit(ByVal svDataSource As SYMENIAFrontEndModelSource) As Double
        Dim max As Double
        ' The limit is defined in metric and converted only for the imperial unit type, with False
        ' marking the source value as not imperial.
        If (svDataSource.GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL) Then
            max = GeneralDEF.UNITS.ConvertUnits("temperature", False, METRIC_MAX_MELT_TEMP_LIMIT)
        Else
            max = METRIC_MAX_MELT_TEMP_LIMIT
        End If
        Return (max)
    End Function

    Public Function GetMinMeltingTempLimit(ByVal svDataSource As SYMENIAFrontEndModelSource) As Double
        Dim min As Double
        If (svDataSource.GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL) Then
            min = GeneralDEF.UNITS.ConvertUnits("temperature", False, METRIC_MIN_MELT_TEMP_LIMIT)
        Else
            min = METRIC_MIN_MELT_TEMP_LIMIT
        End If
        Return (min)
    End Function

    Public Function GetMaxMeltingFactorLimit(ByVal svDataSource As SYMENIAFrontEndModelSource) As Double
        ' Converts the metric per-day limit, given with unit type 1 and time unit "day", to the
        ' model's unit type and time unit.
        Return GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "meltfactor", 1, svDataSource.GlobalModelSettings.UnitType, "day", svDataSource.GlobalModelSettings.UnitS.time, METRIC_MAX_MELT_FACTOR_LIMIT)
    End Function

    Public Function GetMinMeltingFactorLimit(ByVal svDataSource As SYMENIAFrontEndModelSource) As Double
        Return GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "meltfactor", 1, svDataSource.GlobalModelSettings.UnitType, "day", svDataSource.GlobalModelSettings.UnitS.time, METRIC_MIN_MELT_FACTOR_LIMIT)
    End Function

    Public Function CheckMeltingTemperatureRange(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
        ' An unset temperature counts as out of range; both bounds are inclusive.
        If (MinMeltTemperature.HasValue) Then
            Return (MinMeltTemperature.Value <= GetMaxMeltingTempLimit(svDataSource) AndAlso MinMeltTemperature.Value >= GetMinMeltingTempLimit(svDataSource))
        End If
        Return False
    End Function

    Public Function CheckMeltFactorRange(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
        ' An unset constant counts as out of range.
        If (CurrentMeltFactorMethod = SNOW_MELT_FACTOR_METHOD.Constant) Then
            Return (MeltingFactorConstant.HasValue AndAlso MeltingFactorConstant.Value <= GetMaxMeltingFactorLimit(svDataSource) AndAlso MeltingFactorConstant.Value >= GetMinMeltingFactorLimit(svDataSource))
        ElseIf (CurrentMeltFactorMethod = SNOW_MELT_FACTOR_METHOD.Linear_Time_Data) Then
            ' Every point must lie within the inclusive limits; an empty list passes.
            For Each item As TimeSerialData In MeltingFactorData
                If (item.VarValue < GetMinMeltingFactorLimit(svDataSource) OrElse item.VarValue > GetMaxMeltingFactorLimit(svDataSource)) Then
                    Return False
                End If
            Next
        ElseIf (CurrentMeltFactorMethod = SNOW_MELT_FACTOR_METHOD.Sine_Function) Then
            ' Needs both sine bounds set, as Validate checks; reading Value on an unset bound
            ' throws InvalidOperationException. Checking the two bounds is enough, since the sine
            ' curve never leaves the span between them.
            Return (MinMeltFactorInYear.Value >= GetMinMeltingFactorLimit(svDataSource) AndAlso
                    MinMeltFactorInYear.Value <= GetMaxMeltingFactorLimit(svDataSource) AndAlso
                    MaxMeltFactorInYear.Value >= GetMinMeltingFactorLimit(svDataSource) AndAlso
                        MaxMeltFactorInYear.Value <= GetMaxMeltingFactorLimit(svDataSource))
        End If
        ' Reached for the Expression method, whose values are not range-checked, and for a linear
        ' series whose points all passed.
        Return True
    End Function
    Public Function CheckMeltFactorRange(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal mfactor As Double) As Boolean
        ' Checks one value against the same inclusive limits.
        Return (mfactor <= GetMaxMeltingFactorLimit(svDataSource) AndAlso mfactor >= GetMinMeltingFactorLimit(svDataSource))
    End Function

    Private Function GetMeltFactorSinValue(ByVal time As Double) As Double
        ' The curve is the midpoint plus half the range times a sine shifted by -π/2, so it equals
        ' the minimum at DateOfMinMeltFactor and the maximum half a period later. Example with min
        ' 0.001, max 0.003, minimum day 21 and period 365: day 21 gives 0.002 + 0.001·sin(-π/2) =
        ' 0.001, and day 203.5 gives 0.002 + 0.001·sin(π/2) = 0.003.
        Return ((MaxMeltFactorInYear.Value + MinMeltFactorInYear.Value) / 2.0F + ((MaxMeltFactorInYear.Value - MinMeltFactorInYear.Value) / 2.0F) *
                    Math.Sin(2.0 * Math.PI * (time - DateOfMinMeltFactor.Value) / SinePeriod - Math.PI / 2.0))
    End Function
   
    Private Function GetTotalDay(ByVal svDataSource As SYMENIAFrontEndModelSource) As Integer
        ' CInt rounds EndTime to an integer, with halves going to the even number, e.g. 10.5 gives
        ' 10 and 11.5 gives 12.
        Return CInt(svDataSource.GlobalModelSettings.ModelSettings.EndTime)
    End Function

End Class

End Namespace
