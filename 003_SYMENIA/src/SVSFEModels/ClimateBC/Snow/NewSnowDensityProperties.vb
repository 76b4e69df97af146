' Holds the chosen new-snow density formula and its minimum density, and turns an air temperature
' into a new-snow density through Preview. ToDataList and WriteData both sample 50 evenly spaced
' temperatures across a range and pass each one to Preview: ToDataList fills chart lists and
' WriteData writes a comma-separated file. ConvertUnit rescales the stored minimum when the unit
' system changes, and Validate requires air temperature data. Preview reads
' MinNewSnowDensity.Value, so the minimum must be set before either sampling method runs, or
' Nullable throws InvalidOperationException.
Namespace SVSFEModels.ClimateBC.Snow
    <Serializable()> Public Class NewSnowDensityProperties
        Public Const METRIC_MIN_NEW_SNOW_DENSITY As Double = 50 'kg/m3
        Private _curMethod As NEW_SNOW_DENSITY_METHOD = NEW_SNOW_DENSITY_METHOD.Anderson_1976
        Private _minNewSnowDensity As Double?

        Public Property CurrentMethod As NEW_SNOW_DENSITY_METHOD
            Get
                Return _curMethod
            End Get
            Set(value As NEW_SNOW_DENSITY_METHOD)
                _curMethod = value
            End Set
        End Property
        Public Property MinNewSnowDensity As Double?
            Get
                Return _minNewSnowDensity
            End Get
            Set(value As Double?)
                _minNewSnowDensity = value
            End Set
        End Property

        Public Sub New()
        End Sub
        Public Sub New(ByVal obj As NewSnowDensityProperties)
            If obj Is Nothing Then Throw New ArgumentNullException
            _curMethod = obj._curMethod
            _minNewSnowDensity = obj._minNewSnowDensity
        End Sub

        ''' <summary>
        ''' Appends to xList and yList without clearing them. The spacing is dx, so the first point
        ''' is fromTemperature and the last is toTemperature; for example, -20 to 5 gives dx =
        ''' 25/49, about 0.51. Equal bounds give 50 identical points. The result is always True.
        ''' </summary>
        Public Function ToDataList(ByVal fromTemperature As Double, ByVal toTemperature As Double, ByVal MinRainTemperature As Double, ByVal MaxSnowTemperature As Double,
                                   ByVal xList As List(Of Double), ByVal yList As List(Of Double), ByVal UnitType As GeneralDEF.UNIT_TYPE) As Boolean
            Dim nPoints As Integer = 50
            Dim dx As Double = (toTemperature - fromTemperature) / (nPoints - 1)
            Dim ix As Integer
            Dim airTemperature As Double
            For ix = 0 To nPoints - 1
                airTemperature = fromTemperature + dx * ix
                xList.Add(airTemperature)
                yList.Add(Preview(airTemperature, MinRainTemperature, MaxSnowTemperature, UnitType))
            Next
            Return True
        End Function
        ''' <summary>
        ''' For imperial input, the temperatures and the minimum are first converted to metric (the
        ''' True flag marks the value as imperial), and the formula runs in metric. The result is
        ''' then multiplied by threshold, which is one metric density unit expressed in imperial; in
        ''' metric, threshold stays 1.
        ''' </summary>
        Public Function Preview(ByVal airTemperature As Double, ByVal MinRainTemperature As Double, ByVal MaxSnowTemperature As Double, ByVal UnitType As GeneralDEF.UNIT_TYPE) As Double
            Dim threshold As Double = 1
            Dim airTempValue As Double = airTemperature
            Dim minsnowDensity As Double = MinNewSnowDensity.Value
            Dim minRainTempValue As Double = MinRainTemperature
            If UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                threshold = GeneralDEF.UNITS.ConvertUnits("density", False, 1)
                airTempValue = GeneralDEF.UNITS.ConvertUnits("temperature", True, airTemperature)
                minRainTempValue = GeneralDEF.UNITS.ConvertUnits("temperature", True, MinRainTemperature)
                minsnowDensity = GeneralDEF.UNITS.ConvertUnits("density", True, MinNewSnowDensity.Value)
            End If
            ' Dispatches on CurrentMethod. The linear Jansson branch gets Q from
            ' SnowCover.CalculateThermalQuality using the unconverted temperatures and divides by
            ' the maximum snow water content of 0.5. With a minimum of 50, Q = 0 gives 50 +
            ' 181/0.5 = 412 and Q = 1 gives 50.
            If Me.CurrentMethod = NEW_SNOW_DENSITY_METHOD.Anderson_1976 Then
                'rho_kgm3=50+1.7 (T+15)^1.5
                If airTempValue > minRainTempValue Then
                    ' Above the minimum rain temperature the formula is held at that temperature,
                    ' and below -15 only the minimum is returned, so the curve is flat at both
                    ' ends. For example, in metric with a minimum of 50 and a minimum rain
                    ' temperature of 2, 0 degrees gives 50 + 1.7*15^1.5 ≈ 148.8, 5 degrees gives
                    ' 50 + 1.7*17^1.5 ≈ 169.2, and -20 degrees gives 50.
                    Return (minsnowDensity + 1.7 * Math.Pow(minRainTempValue + 15.0, 1.5)) * threshold
                ElseIf airTempValue < -15 Then
                    Return minsnowDensity * threshold
                Else
                    Return (minsnowDensity + 1.7 * Math.Pow(airTempValue + 15.0, 1.5)) * threshold
                End If

            ElseIf Me.CurrentMethod = NEW_SNOW_DENSITY_METHOD.Linear_Jansson_etal Then
                'rho_wsmin + 181* (1-Q)/SWCmax
                Return (minsnowDensity + 181 * (1 - SnowCover.CalculateThermalQuality(airTemperature, MinRainTemperature, MaxSnowTemperature)) / SnowCover.GetMaxSnowWaterContent()) * threshold
            ElseIf Me.CurrentMethod = NEW_SNOW_DENSITY_METHOD.Exponent_Jansson_etal Then
                ' The temperature is capped at the minimum rain temperature. At 0 degrees the
                ' bracket is 67.92 + 51.25 = 119.17, so the result reduces to minimum/0.5, for
                ' example 100 for a minimum of 50.
                If airTempValue > minRainTempValue Then airTempValue = minRainTempValue
                'rho_wsmin/119.17*(67.92+51.25*exp(T/2.59))
                Return (minsnowDensity / (119.17 * SnowCover.GetMaxSnowWaterContent()) * (67.92 + 51.25 * Math.Exp(airTempValue / 2.59))) * threshold

            End If
            ' Reached only when CurrentMethod matches none of the three formulas.
            Return 0
        End Function
        ''' <summary>
        ''' Overwrites the file, writing a header with the temperature and density units taken from
        ''' the data source, then the same 50 samples as ToDataList, computed in the data source's
        ''' unit system. Any failure is replaced by an exception with the translated message and the
        ''' file name, without the original as inner exception, and Finally closes the writer either
        ''' way.
        ''' </summary>
        Public Function WriteData(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal fileFullName As String, ByVal fromTemperature As Double, ByVal toTemperature As Double,
                                  ByVal MinRainTemperature As Double, ByVal MaxSnowTemperature As Double) As Boolean
            Dim sw As System.IO.StreamWriter = Nothing
            Dim unit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "temperature")
            Dim densityUnit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "density")
            Try
                sw = New System.IO.StreamWriter(fileFullName, False)
                Dim nPoints As Integer = 50
                Dim dx As Double = (toTemperature - fromTemperature) / (nPoints - 1)
                Dim ix As Integer

                Dim airTemperature As Double
                sw.WriteLine("air_temperature(" & unit & "), new_snow_density(" & densityUnit & ")")
                For ix = 0 To nPoints - 1
                    airTemperature = fromTemperature + dx * ix
                    sw.WriteLine(airTemperature & ", " & Preview(airTemperature, MinRainTemperature, MaxSnowTemperature, svDataSource.GlobalModelSettings.UnitType))
                Next
            Catch ex As Exception
                Throw New Exception(GlobalSettings.Language.Translate("FailedToWriteSnowDataToFile") & ": " & fileFullName)
            Finally
                If Not sw Is Nothing Then sw.Close()
            End Try
            Return True
        End Function
        ''' <summary>
        ''' Time units are ignored here; an empty minimum stays empty.
        ''' </summary>
        Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
            Dim isImperial As Boolean = (oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL)
            If oldUnit <> newUnit Then
                If MinNewSnowDensity.HasValue Then MinNewSnowDensity = GeneralDEF.UNITS.ConvertUnits("density", isImperial, MinNewSnowDensity.Value)
            End If
        End Sub
        ''' <summary>
        ''' Checks air temperature regardless of CurrentMethod and throws ClimateException when it
        ''' is missing.
        ''' </summary>
        Public Function Validate(ByVal climateBC As Climate.CBC) As Boolean
            If Not climateBC.CheckAllAirTemperature Then
                Throw New ClimateException("MissingAirTemperatureToCalculateNewSnowDensity")
            End If
            Return True
        End Function
    End Class
End Namespace
