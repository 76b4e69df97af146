' Gathers the snow compaction settings: the chosen method plus the input each method needs, namely
' a constant density, a density expression, a time–density series, and nested objects for new-snow
' density, the Jansson linear model and the Jordan model. Getters create the series and the nested
' objects on first read, so callers never get null from them, while the copy constructor
' deep-copies only what the source has already created. ConvertUnit applies a unit change to its
' own values and then to the nested objects. Validate checks only the input that CurrentMethod
' needs and hands the nested methods to their own Validate.
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.ClimateBC.Snow

    <Serializable()> Public Class SnowCompactionProperties
        ''' <summary>
        ''' These limits are metric and are reported through GetMaxSnowDensity and
        ''' GetMinSnowDensity, converted on request.
        ''' </summary>
        Private Const MAX_SNOW_DENSITY_LIMIT As Double = 500 'kg/m3
        Private Const MIN_SNOW_DENSITY_LIMIT As Double = 50 'kg/m3
        Public Const DEFAULT_SNOW_DENSITY_CONSTANT As Double = 300 'kg/m3

        Private _curMethod As SNOW_COMPACTION_METHOD = SNOW_COMPACTION_METHOD.Density_Constant

        'Density and Time Data pair
        Private _snowDensityConstant As Double?
        ''' <summary>
        ''' A free-text formula; this class never parses it and only wraps it during unit
        ''' conversion.
        ''' </summary>
        Private _snowDensityExpr As String
        Private _snowDensityData As List(Of TimeSerialData)

        Private _newSnowDensity As NewSnowDensityProperties
        Private _janssonLinearModel As SnowCompactionLinearModelJansson1998
        Private _jordanCompaction As SnowCompactionJordan1991
        Public Property CurrentMethod As SNOW_COMPACTION_METHOD
            Get
                Return _curMethod
            End Get
            Set(value As SNOW_COMPACTION_METHOD)
                _curMethod = value
            End Set
        End Property
        Public Property SnowDensityConstant As Double?
            Get
                Return _snowDensityConstant
            End Get
            Set(value As Double?)
                _snowDensityConstant = value
            End Set
        End Property
        Public Property SnowDensityExpression As String
            Get
                Return _snowDensityExpr
            End Get
            Set(value As String)
                _snowDensityExpr = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as a SnowDensityData element holding SnowDensity items. The getter creates an
        ''' empty list on first read, so ReadData, WriteData, ToDataList and ConvertUnit always have
        ''' a list to work on.
        ''' </summary>
        <Xml.Serialization.XmlArray("SnowDensityData"), Xml.Serialization.XmlArrayItem("SnowDensity", GetType(TimeSerialData))>
        Public Property SnowDensityData As List(Of TimeSerialData)
            Get
                If _snowDensityData Is Nothing Then _snowDensityData = New List(Of TimeSerialData)
                Return _snowDensityData
            End Get
            Set(value As List(Of TimeSerialData))
                _snowDensityData = value
            End Set
        End Property
        Public Property NewSnowDensity As NewSnowDensityProperties
            Get
                If _newSnowDensity Is Nothing Then _newSnowDensity = New NewSnowDensityProperties
                Return _newSnowDensity
            End Get
            Set(value As NewSnowDensityProperties)
                _newSnowDensity = value
            End Set
        End Property

        Public Property LinearModelJansson1998 As SnowCompactionLinearModelJansson1998
            Get
                If _janssonLinearModel Is Nothing Then _janssonLinearModel = New SnowCompactionLinearModelJansson1998()
                Return _janssonLinearModel
            End Get
            Set(value As SnowCompactionLinearModelJansson1998)
                _janssonLinearModel = value
            End Set
        End Property
        Public Property CompactionJordan91 As SnowCompactionJordan1991
            Get
                If _jordanCompaction Is Nothing Then _jordanCompaction = New SnowCompactionJordan1991()
                Return _jordanCompaction
            End Get
            Set(value As SnowCompactionJordan1991)
                _jordanCompaction = value
            End Set
        End Property
        Public Sub New()
        End Sub
        Public Sub New(ByVal obj As SnowCompactionProperties)
            If obj Is Nothing Then Throw New ArgumentNullException
            _curMethod = obj._curMethod
            _snowDensityConstant = obj._snowDensityConstant
            _snowDensityExpr = obj._snowDensityExpr
            ' A null source list stays null here, and the getter builds an empty one later. Each
            ' item is rebuilt with the TimeSerialData copy constructor instead of being shared.
            If obj._snowDensityData IsNot Nothing Then
                _snowDensityData = New List(Of TimeSerialData)(obj._snowDensityData.Count)
                For Each tempData As TimeSerialData In obj._snowDensityData
                    _snowDensityData.Add(New TimeSerialData(tempData))
                Next
            End If

            If Not obj._newSnowDensity Is Nothing Then _newSnowDensity = New NewSnowDensityProperties(obj._newSnowDensity)
            If Not obj._janssonLinearModel Is Nothing Then _janssonLinearModel = New SnowCompactionLinearModelJansson1998(obj._janssonLinearModel)
            If Not obj._jordanCompaction Is Nothing Then _jordanCompaction = New SnowCompactionJordan1991(obj._jordanCompaction)
        End Sub

        ''' <summary>
        ''' For imperial, the False flag converts the metric limit into imperial; GetMinSnowDensity
        ''' follows the same pattern.
        ''' </summary>
        Public Function GetMaxSnowDensity(ByVal UnitType As GeneralDEF.UNIT_TYPE) As Double
            If UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then Return GeneralDEF.UNITS.ConvertUnits("density", False, MAX_SNOW_DENSITY_LIMIT)
            Return MAX_SNOW_DENSITY_LIMIT
        End Function
        Public Function GetMinSnowDensity(ByVal UnitType As GeneralDEF.UNIT_TYPE) As Double
            If UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then Return GeneralDEF.UNITS.ConvertUnits("density", False, MIN_SNOW_DENSITY_LIMIT)
            Return MIN_SNOW_DENSITY_LIMIT
        End Function


        ''' <summary>
        ''' Rejects a point that Contains reports as already present, which depends on how
        ''' TimeSerialData defines equality; the message ends with the point's time key. Accepted
        ''' points are appended in call order.
        ''' </summary>
        Public Sub AddSnowDensityData(ByVal time As Double, ByVal density As Double)
            Dim newData As New TimeSerialData(time, density)
            If Not SnowDensityData.Contains(newData) Then
                SnowDensityData.Add(newData)
            Else
                Throw New System.Data.InvalidExpressionException(GlobalSettings.Language.Translate("DuplicatedTimeData") & newData.KeyValue)
            End If
        End Sub
        ''' <summary>
        ''' Empties the series in place and always reports True.
        ''' </summary>
        Public Function ClearSnowDensityData() As Boolean
            SnowDensityData.Clear()
            Return True
        End Function
        ''' <summary>
        ''' Fills the series from a file through TimeSerialDataUtils, passing isAppended along;
        ''' always returns True.
        ''' </summary>
        Public Function ReadData(ByVal fullFilename As String, ByVal isAppended As Boolean) As Boolean
            TimeSerialDataUtils.ReadData(fullFilename, SnowDensityData, isAppended)
            Return True
        End Function
        Public Function WriteData(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal fullFilename As String) As Boolean
            ' The column labels come from the data source: time uses its time unit, and density
            ' uses the density unit of its unit system.
            TimeSerialDataUtils.WriteData(fullFilename, SnowDensityData, ",", "time(" & svDataSource.GlobalModelSettings.UnitS.time & ")", "Snow_Density(" & GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "density") & ")")
            Return True
        End Function
        Public Function ToDataList(ByVal xList As List(Of Double), ByVal yList As List(Of Double)) As Boolean
            Return TimeSerialDataUtils.ToDataList(SnowDensityData, xList, yList)
        End Function
        ''' <summary>
        ''' Time keys are converted whenever either the unit system or the time unit changes, but
        ''' densities only when the unit system changes. The expression is not parsed: with f as one
        ''' old density unit converted to the new system, an expression such as 300+t becomes
        ''' (300+t)*f. The nested objects are called only inside this branch, so when both units are
        ''' unchanged nothing is touched.
        ''' </summary>
        Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
            Dim ImperialUnit As Boolean = (oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL)
            If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
                If oldUnit <> newUnit AndAlso SnowDensityConstant.HasValue Then SnowDensityConstant = GeneralDEF.UNITS.ConvertUnits("density", ImperialUnit, SnowDensityConstant.Value)
                If oldUnit <> newUnit AndAlso SnowDensityExpression IsNot Nothing AndAlso SnowDensityExpression.Trim().Length > 0 Then
                    SnowDensityExpression = "(" & SnowDensityExpression & ")*" & GeneralDEF.UNITS.ConvertUnits("density", ImperialUnit, 1.0)
                End If
                For Each tempData As TimeSerialData In SnowDensityData
                    tempData.KeyValue = GeneralDEF.UNITS.ConvertTime(oldTimeUnit, newTimeUnit, tempData.KeyValue)
                    If oldUnit <> newUnit Then tempData.VarValue = GeneralDEF.UNITS.ConvertUnits("density", ImperialUnit, tempData.VarValue)
                Next
                'Convert units for included classes
                NewSnowDensity.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
                LinearModelJansson1998.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
                CompactionJordan91.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
            End If
        End Sub
        ''' <summary>
        ''' Constant, expression and series each throw ClimateException when their input is missing,
        ''' and the series needs at least two points. The nested methods return their own result
        ''' instead, and any other method value passes.
        ''' </summary>
        Public Function Validate(ByVal climateBC As Climate.CBC) As Boolean
            If CurrentMethod = SNOW_COMPACTION_METHOD.Density_Constant Then
                If Not Me.SnowDensityConstant.HasValue Then Throw New ClimateException("MissingConstantSnowDensity")
            ElseIf CurrentMethod = SNOW_COMPACTION_METHOD.Density_Expression Then
                If Me.SnowDensityExpression Is Nothing OrElse Me.SnowDensityExpression.Trim().Length = 0 Then Throw New ClimateException("MissingExpressionForSnowDensity")
            ElseIf CurrentMethod = SNOW_COMPACTION_METHOD.Linear_Time_Density Then
                If SnowDensityData.Count < 2 Then Throw New ClimateException("AtLeat2DataToEnterForSnowDensity")
            ElseIf CurrentMethod = SNOW_COMPACTION_METHOD.New_Snow_Density Then
                Return NewSnowDensity.Validate(climateBC)
            ElseIf CurrentMethod = SNOW_COMPACTION_METHOD.Linear_Model_Jansson_1998 Then
                Return LinearModelJansson1998.Validate(climateBC)
            ElseIf CurrentMethod = SNOW_COMPACTION_METHOD.Jordan_Anderson_Densification_1991 Then
                Return CompactionJordan91.Validate(climateBC)
            End If
            Return True
        End Function
    End Class

End Namespace
