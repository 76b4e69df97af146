Imports System.Xml.Serialization
Imports SYMENIA.ClimateBC
Imports SYMENIA.Utility
Namespace SVSFEModels.ClimateBC.Snow
    ''' <summary>
    ''' Holds the variable names that identify each snow quantity in the output files. The bracketed
    ''' letters give each quantity's dimension.
    ''' </summary>
    Public Class SnowCoverVariables
        ''' <summary>
        ''' Variable name for Snow Water Equivalent in the output files.
        ''' </summary>
        <XmlIgnore>
        Public Const varSnowWaterEquivalent As String = "SWE"

        ''' <summary>
        ''' Variable name for Initial Snow Water Equivalent [F].
        ''' </summary>
        <XmlIgnore>
        Public Const varInitialSnowWaterEquivalent As String = "SWE0"

        ''' <summary>
        ''' Name of variable snow precipitation rate [L/T].
        ''' </summary>
        <XmlIgnore>
        Public Const varSnowPrecipitationRate As String = "SPR"
        <XmlIgnore>
        Public Const varTotalSnowPrecipitation As String = "TSP"

        ''' <summary>
        ''' Name of snow precipitation flux variable [F/L2/T].
        ''' </summary>
        <XmlIgnore>
        Public Const varSnowPrecipitationFlux As String = "SPF"

        ''' <summary>
        ''' Name of the accumulative snow precipitation flux variable [F/L2]
        ''' </summary>
        <XmlIgnore>
        Public Const varAccumSnowPrecipitationFlux As String = "TSPF"

        ''' <summary>
        ''' Name of variable snow depth [L].
        ''' </summary>
        <XmlIgnore>
        Public Const varSnowDepth As String = "DSnow"

        ''' <summary>
        ''' Name of variable snow depth rate [L/T].
        ''' </summary>
        <XmlIgnore>
        Public Const varSnowDepthRate As String = "DSnowRate"

        ''' <summary>
        ''' Name of variable snow density [M/L3].
        ''' </summary>
        <XmlIgnore>
        Public Const varSnowDensity As String = "psnow"

        ''' <summary>
        ''' Name of variable for the density of the new snow which falls on the top of the snowpack [M/L3]
        ''' </summary>
        <XmlIgnore>
        Public Const varNewSnowDensity As String = "pns"

        ''' <summary>
        ''' Name of variable snow melt rate [L/T].
        ''' </summary>
        <XmlIgnore>
        Public Const varSnowMeltRate As String = "SMR"

        <XmlIgnore>
        Public Const varPotentialSnowMeltRate As String = "PSMR"
        <XmlIgnore>
        Public Const varTotalSnowMelt As String = "TSM"

        ''' <summary>
        ''' Name of variable snow melt flux [F/L2/T].
        ''' </summary>
        <XmlIgnore>
        Public Const varSnowMeltFlux As String = "SMF"

        <XmlIgnore>
        Public Const varAccumSnowMeltFlux As String = "TSMF"

        ''' <summary>
        ''' Name of variable snow melt degree-day factor [L/D/T]
        ''' </summary>
        <XmlIgnore>
        Public Const varSnowMeltFactor As String = "SMFactor"

        ''' <summary>
        ''' Name of variable snow melt temperature threshold [D].
        ''' </summary>
        <XmlIgnore>
        Public Const varSnowMeltTemperature As String = "SMTemperature"

        ''' <summary>
        ''' Name of variable snow temperature [D].
        ''' </summary>
        <XmlIgnore>
        Public Const varSnowTemperature As String = "TeSnow"

        ''' <summary>
        ''' Name of variable Snow Surface Temperature [D]
        ''' </summary>
        <XmlIgnore>
        Public Const varSnowSurfaceTemperature As String = "TeSSnow"

        <XmlIgnore>
        Public Const varMaxSnowTemperature As String = "MaxTSnow"
        <XmlIgnore>
        Public Const varMinRainTemperature As String = "MinTRain"

        ''' <summary>
        ''' Name of variable Thermal Quality [D]
        ''' </summary>
        <XmlIgnore>
        Public Const varThermalQuality As String = "Qp"
        <XmlIgnore>
        Public Const varSnowUnfrozenVWC As String = "SUVWC"

        ''' <summary>
        ''' Name of variable Snow thermal conductivity
        ''' </summary>
        <XmlIgnore>
        Public Const varSnowThermalConductivity As String = "ktsnow"

        ''' <summary>
        ''' Name of variable Thermal Resistance
        ''' </summary>
        <XmlIgnore>
        Public Const varSnowThermalResistance As String = "Rsnow"

    End Class
    ''' <summary>
    ''' One measured snow depth record. Every field may be empty, and the snow depth method decides
    ''' which fields must be set for the record to be written out.
    ''' </summary>
    <Serializable>
    Public Class SnowDepthDistribution
        Implements IComparable(Of SnowDepthDistribution)
        ''' <summary>
        ''' Leaves time, depth and all coordinates empty.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(ByVal time As Single, ByVal depth As Single)
            _time = time
            _snowDepth = depth
        End Sub
        ''' <summary>
        ''' Copies all five values. Passing Nothing throws ArgumentNullException.
        ''' </summary>
        Public Sub New(obj As SnowDepthDistribution)
            If obj Is Nothing Then
                Throw New ArgumentNullException
            End If
            _time = obj._time
            _snowDepth = obj._snowDepth
            _coordX = obj._coordX
            _coordY = obj._coordY
            _coordZ = obj._coordZ
        End Sub
        Private _time As Single?
        Private _snowDepth As Single?

        Private _coordX As Single?
        Private _coordY As Single?
        Private _coordZ As Single?
        ''' <summary>
        ''' Time in relative to the begining time of simulation [T]
        ''' </summary>
        Public Property Time As Single?
            Set(value As Single?)
                _time = value
            End Set
            Get
                Return _time
            End Get
        End Property
        ''' <summary>
        ''' Snow depth [L]
        ''' </summary>
        Public Property Depth As Single?
            Set(value As Single?)
                _snowDepth = value
            End Set
            Get
                Return _snowDepth
            End Get
        End Property

        ''' <summary>
        ''' Coordinate X of the station [L]
        ''' </summary>
        Public Property CoordX As Single?
            Set(value As Single?)
                _coordX = value
            End Set
            Get
                Return _coordX
            End Get
        End Property

        ''' <summary>
        ''' Coordinate Y of the station [L]
        ''' </summary>
        Public Property CoordY As Single?
            Set(value As Single?)
                _coordY = value
            End Set
            Get
                Return _coordY
            End Get
        End Property

        ''' <summary>
        ''' Coordinate Z of the station [L]
        ''' </summary>
        Public Property CoordZ As Single?
            Set(value As Single?)
                _coordZ = value
            End Set
            Get
                Return _coordZ
            End Get
        End Property
        ''' <summary>
        ''' Builds one table row with the columns the method expects, in this order: time, X, Y, Z,
        ''' depth. Columns the method does not use are left out. If any required value is empty,
        ''' every cell stays an empty string, so the row keeps its width but holds no data.
        ''' </summary>
        Public Function ToArrayTimeDepth(snowDepthMethod As HWANG_SNOW_COVER_METHOD) As String()
            If snowDepthMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_Data Then
                Dim data As String() = {"", ""}
                If Me.Time.HasValue Then
                    If Me.Depth.HasValue Then
                        data(0) = CStr(Me.Time.Value)
                        data(1) = CStr(Me.Depth.Value)
                    End If
                End If
                Return data
            ElseIf snowDepthMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_LocationXY_Data Then
                Dim data As String() = {"", "", "", ""}
                If Me.Time.HasValue AndAlso Me.Depth.HasValue AndAlso Me.CoordX.HasValue AndAlso Me.CoordY.HasValue Then
                    data(0) = CStr(Me.Time.Value)
                    data(1) = CStr(Me.CoordX.Value)
                    data(2) = CStr(Me._coordY.Value)
                    data(3) = CStr(Me.Depth.Value)
                End If
                Return data
            ElseIf snowDepthMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_LocationXYZ_Data Then
                Dim data As String() = {"", "", "", "", ""}
                If Me.Time.HasValue AndAlso Me.Depth.HasValue AndAlso Me.CoordX.HasValue AndAlso Me.CoordY.HasValue AndAlso Me._coordZ.HasValue Then
                    data(0) = CStr(Me.Time.Value)
                    data(1) = CStr(Me.CoordX.Value)
                    data(2) = CStr(Me._coordY.Value)
                    data(3) = CStr(Me.CoordZ.Value)
                    data(4) = CStr(Me.Depth.Value)
                End If
                Return data
            ElseIf snowDepthMethod = HWANG_SNOW_COVER_METHOD.Linear_LocationXY_Data Then
                Dim data As String() = {"", "", ""}
                If Me.Depth.HasValue AndAlso Me.CoordX.HasValue AndAlso Me.CoordY.HasValue Then
                    data(0) = CStr(Me.CoordX.Value)
                    data(1) = CStr(Me._coordY.Value)
                    data(2) = CStr(Me.Depth.Value)
                End If
                Return data
            ElseIf snowDepthMethod = HWANG_SNOW_COVER_METHOD.Linear_LocationXYZ_Data Then
                Dim data As String() = {"", "", "", ""}
                If Me.Depth.HasValue AndAlso Me.CoordX.HasValue AndAlso Me.CoordY.HasValue AndAlso Me._coordZ.HasValue Then
                    data(0) = CStr(Me.CoordX.Value)
                    data(1) = CStr(Me._coordY.Value)
                    data(2) = CStr(Me.CoordZ.Value)
                    data(3) = CStr(Me.Depth.Value)

                End If
                Return data

            Else
                ' Any method not handled above throws, so a new enum member needs its own branch
                ' here.
                Throw New Exception("Invalid snow depth method: " & CInt(snowDepthMethod))
            End If
        End Function
        ''' <summary>
        ''' Two records are equal when their times are equal, including when both times are empty.
        ''' Depth and coordinates are not compared.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If Me Is obj Then Return True
            If obj IsNot Nothing AndAlso TypeOf (obj) Is SnowDepthDistribution Then
                Dim other As SnowDepthDistribution = CType(obj, SnowDepthDistribution)
                Return Me.Time.Equals(other.Time)
            End If
            Return False
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return GetType(SnowDepthDistribution).GetHashCode() Xor Me.Time.GetHashCode()

        End Function

        ''' <summary>
        ''' Orders records by time, and a Nothing argument sorts first. A record whose own time is
        ''' empty always returns -1, so it sorts before every other record.
        ''' </summary>
        Public Function CompareTo(other As SnowDepthDistribution) As Integer Implements IComparable(Of SnowDepthDistribution).CompareTo
            If other Is Nothing Then Return 1

            ' Records compare equal when their times match or both have no time.
            If Me.Time.Equals(other.Time) Then Return 0
            If Me.Time.HasValue AndAlso (Not other.Time.HasValue OrElse Me.Time.Value > other.Time.Value) Then Return 1

            Return -1
        End Function
        ''' <summary>
        ''' Convert units when user changes units in Unit Setting Form.
        ''' </summary>
        ''' <param name="oldUnit">Old unit</param>
        ''' <param name="oldTimeUnit">Old time unit</param>
        ''' <param name="newUnit">New unit</param>
        ''' <param name="newTimeUnit">New time unit</param>
        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
            ' The direction of conversion comes from the old unit system alone. So this must be
            ' called with the unit settings that were in effect before the change.
            Dim isImperial As Boolean = oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL
            ' Lengths change only when the unit system changes. A change of time unit alone leaves
            ' depth and coordinates as they are.
            If oldUnit <> newUnit Then
                If Me.Depth.HasValue Then
                    Me.Depth = GeneralDEF.UNITS.ConvertUnits("length", isImperial, Me.Depth.Value)
                End If
                If Me.CoordX.HasValue Then
                    Me.CoordX = GeneralDEF.UNITS.ConvertUnits("length", isImperial, Me.CoordX.Value)
                End If
                If Me.CoordY.HasValue Then
                    Me.CoordY = GeneralDEF.UNITS.ConvertUnits("length", isImperial, Me.CoordY.Value)
                End If
                If Me.CoordZ.HasValue Then
                    Me.CoordZ = GeneralDEF.UNITS.ConvertUnits("length", isImperial, Me.CoordZ.Value)
                End If
            End If

            'Convert unit time.
            If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
                If Me.Time.HasValue Then
                    Me.Time = GeneralDEF.UNITS.ConvertTime(oldTimeUnit, newTimeUnit, Me.Time.Value)
                End If
            End If

        End Sub
    End Class

    ''' <summary>
    ''' Snow-melt settings for all four methods. Only the values belonging to CurrentMethod are
    ''' checked by Validate.
    ''' </summary>
    <Serializable>
    Public Class SnowMeltingProperties
        Public Sub New()

            ' New settings start on the degree-day method.
            _curMethod = SNOW_MELTING_METHOD.Degree_Day_Factor
        End Sub

        ''' <summary>
        ''' Copies the method, constant, expression and degree-day object. The degree-day object is
        ''' assigned by reference, so the copy and the source share it. TransitionWidthSMR is not
        ''' copied, so the copy keeps the default width.
        ''' </summary>
        Public Sub New(obj As SnowMeltingProperties)
            If obj Is Nothing Then
                Throw New ArgumentNullException
            End If
            Me._curMethod = obj._curMethod
            Me._meltRateConstant = obj._meltRateConstant
            Me._meltRateExpression = obj._meltRateExpression
            Me._degreeDayMeltingFactor = obj._degreeDayMeltingFactor
        End Sub


        Private _curMethod As SNOW_MELTING_METHOD
        Public Property CurrentMethod() As SNOW_MELTING_METHOD
            Set(ByVal value As SNOW_MELTING_METHOD)
                _curMethod = value
            End Set
            Get
                Return _curMethod
            End Get
        End Property

        Private _meltRateConstant As Single?
        Public Property MeltRateConstant As Single?
            Set(ByVal value As Single?)
                _meltRateConstant = value
            End Set
            Get
                Return _meltRateConstant
            End Get
        End Property

        Private _meltRateExpression As String
        Public Property MeltRateExpression As String
            Set(value As String)
                _meltRateExpression = value
            End Set
            Get
                Return _meltRateExpression
            End Get
        End Property

        Private _degreeDayMeltingFactor As DegreeDaySnowMelting

        Public Property DegreeDaySnowMelt() As DegreeDaySnowMelting
            Set(ByVal value As DegreeDaySnowMelting)
                _degreeDayMeltingFactor = value
            End Set
            Get
                ' Created on first read, so this property never returns Nothing, even after
                ' Nothing has been assigned.
                If _degreeDayMeltingFactor Is Nothing Then
                    _degreeDayMeltingFactor = New DegreeDaySnowMelting()
                End If
                Return _degreeDayMeltingFactor
            End Get
        End Property
        ''' <summary>
        ''' Convert units when user changes units in Unit Setting Form.
        ''' </summary>
        ''' <param name="oldUnit">Old unit</param>
        ''' <param name="oldTimeUnit">Old time unit</param>
        ''' <param name="newUnit">New unit</param>
        ''' <param name="newTimeUnit">New time unit</param>
        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
            ' As with depth records, the direction comes from the old unit system, so this must
            ' run before the new settings are applied.
            Dim isImperial As Boolean = oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL
            If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
                If oldUnit <> newUnit AndAlso Me.MeltRateConstant.HasValue Then
                    Me.MeltRateConstant = GeneralDEF.UNITS.ConvertUnits("hc", isImperial, Me.MeltRateConstant.Value)
                End If
                ' The expression is kept as text and scaled by wrapping it. If the factor for 1
                ' were f, "a+b" would become "(a+b)*f". Each later conversion wraps it again.
                If oldUnit <> newUnit AndAlso Me.MeltRateExpression IsNot Nothing AndAlso Me.MeltRateExpression.Trim.Length > 0 Then
                    Me.MeltRateExpression = "(" & Me.MeltRateExpression & ")*" & CStr(GeneralDEF.UNITS.ConvertUnits("hc", isImperial, 1.0F))
                End If
                ' The degree-day settings are converted even when a different method is current,
                ' so all stored values stay in the same units.
                Me.DegreeDaySnowMelt.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
            End If
        End Sub


        ''' <summary>
        ''' Missing required data throws ClimateException with a translated message. False is
        ''' returned only when the degree-day settings fail their own check. climateBC is read only
        ''' by the degree-day and energy-balance branches. A method not listed here passes.
        ''' </summary>
        Public Function Validate(climateBC As Climate.CBC) As Boolean
            If Me.CurrentMethod = SNOW_MELTING_METHOD.Constant Then
                If Not Me.MeltRateConstant.HasValue Then
                    Throw New ClimateException(GlobalSettings.Language.Translate("MissingConstantValueForSnowMelt", Nothing, Nothing, Nothing, Nothing, Nothing))
                End If
            ElseIf Me.CurrentMethod = SNOW_MELTING_METHOD.Expresion Then
                If Me.MeltRateExpression Is Nothing OrElse Me.MeltRateExpression.Trim.Length = 0 Then
                    Throw New ClimateException(GlobalSettings.Language.Translate("MissingExpressionForSnowMelt", Nothing, Nothing, Nothing, Nothing, Nothing))
                End If
            ElseIf Me.CurrentMethod = SNOW_MELTING_METHOD.Degree_Day_Factor Then
                ' Degree-day melt needs air temperature, so it is checked before the factor
                ' settings.
                If Not climateBC.CheckAllAirTemperature Then
                    Throw New ClimateException(GlobalSettings.Language.Translate("NoAirTemperatureAvailableForSnowPrecipitation", Nothing, Nothing, Nothing, Nothing, Nothing))
                End If
                If Not Me.DegreeDaySnowMelt.Validate(climateBC) Then
                    Return False
                End If
            ElseIf Me.CurrentMethod = SNOW_MELTING_METHOD.Energy_Balance Then
                ' Energy balance checks only that air temperature is present.
                If Not climateBC.CheckAllAirTemperature Then
                    Throw New ClimateException(GlobalSettings.Language.Translate("NoAirTemperatureAvailableForSnowPrecipitation", Nothing, Nothing, Nothing, Nothing, Nothing))
                End If
            End If

            Return True

        End Function

        ''' <summary>
        ''' Fallback width used whenever a non-positive value is assigned.
        ''' </summary>
        Public Const DefaultTransitionWidthSMR As Double = 0.0001

        Private _transitionWidthSMR As Double = DefaultTransitionWidthSMR
        ''' <summary>
        ''' Transition melt rate between no melt and melt rate. This transition affects snow melt rate when snow melt rate is compute by degree day factor(T. W. Ryan et al 1996 ASCE )
        ''' </summary>
        Public Property TransitionWidthSMR As Double
            Get
                Return _transitionWidthSMR
            End Get
            Set(value As Double)
                ' Any value that is not greater than zero is replaced by the default, including
                ' zero, negatives and NaN, because NaN > 0 is false. The stored width is therefore
                ' always positive.
                _transitionWidthSMR = value
                If Not IsTransitionWidthSMRValid() Then
                    _transitionWidthSMR = DefaultTransitionWidthSMR
                End If
            End Set
        End Property


        ''' <summary>
        ''' Check if the SMR transition width is valid.
        ''' </summary>
        Public Function IsTransitionWidthSMRValid() As Boolean
            ' Reads the stored value through the property. Because the setter already rejects bad
            ' widths, this only returns False if that rule changes.
            Return TransitionWidthSMR > 0
        End Function
    End Class

End Namespace
