' Holds the snow thermal conductivity setting of a climate boundary condition, chosen among a
' constant, an expression and the Yen equation object. The density limits feed ToDataList, which
' samples the Yen equation across that range for a curve. SetConstantThermalConductivity and
' ConvertUnit keep stored values in the model's units, and Validate checks that the chosen method
' has its input.
Option Explicit On
Option Strict On
Option Compare Binary

Namespace SVSFEModels.ClimateBC.Snow
#Region "Thermal Conductivity"
<Serializable()> Public Class SnowThermalConductivityProperties

#Region "Const/Readonly"
    ''' <summary>
    ''' Density range sampled for the Yen curve, in the non-imperial system; for imperial models,
    ''' the two limit functions return converted values.
    ''' </summary>
    Private Const MIN_SNOW_DENSITY_LIMIT As Double = 50
    Private Const MAX_SNOW_DENSITY_LIMIT As Double = 500
#End Region

#Region "Constructors"

    Public Sub New()
        CurrentMethod = SNOW_THERMAL_CONDUCTIVITY_METHOD.Yen_Equation
    End Sub

    Public Sub New(obj As SnowThermalConductivityProperties)
        ' Throws ArgumentNullException on Nothing, then copies each backing field, including
        ' _minSnowDepth, which has no property here.
        If obj Is Nothing Then Throw New ArgumentNullException
        _curMethod = obj._curMethod
        _minSnowDepth = obj._minSnowDepth
        _thermalCoductivityConstant = obj._thermalCoductivityConstant
        _thermalConductivityExpression = obj._thermalConductivityExpression
        _yenEquation = obj._yenEquation
    End Sub

#End Region

#Region "Properties"
    Private _curMethod As SNOW_THERMAL_CONDUCTIVITY_METHOD

    Public Property CurrentMethod() As SNOW_THERMAL_CONDUCTIVITY_METHOD
        Get
            Return _curMethod
        End Get
        Set(ByVal value As SNOW_THERMAL_CONDUCTIVITY_METHOD)
            _curMethod = value
        End Set
    End Property

    Private _minSnowDepth As Nullable(Of Double)

    Private _thermalCoductivityConstant As Nullable(Of Double)

    Public Property ThermalConductivityConstant() As Nullable(Of Double)
        Get
            Return _thermalCoductivityConstant
        End Get
        Set(ByVal value As Nullable(Of Double))
            _thermalCoductivityConstant = value
        End Set
    End Property

    Private _thermalConductivityExpression As String

    Public Property ThermalConductivityExpression() As String
        Get
            Return _thermalConductivityExpression
        End Get
        Set(ByVal value As String)
            _thermalConductivityExpression = value
        End Set
    End Property

    Private _yenEquation As Materials.SVHeat.SnowThermalConductivity_Yen1965

    Public Property ThermalConductivityYenEquation() As Materials.SVHeat.SnowThermalConductivity_Yen1965
        Get
            ' Created on first read, so ToDataList, ConvertUnit and Validate can call it without a
            ' Nothing check.
            If _yenEquation Is Nothing Then _yenEquation = New Materials.SVHeat.SnowThermalConductivity_Yen1965
            Return _yenEquation
        End Get
        Set(ByVal value As Materials.SVHeat.SnowThermalConductivity_Yen1965)
            _yenEquation = value
        End Set
    End Property

#End Region

#Region "Private Variables"

    ''' <summary>
    ''' Default conductivity; SetConstantThermalConductivity converts it from unit type 1 with a
    ''' seconds time unit.
    ''' </summary>
    Private _defaultThermalConductivityConstant As Double = 0.026

#End Region

#Region "Public Function"

    ''' <summary>
    ''' Returns the lower limit converted by UNITS.ConvertUnits for imperial models, otherwise
    ''' unchanged.
    ''' </summary>
    Public Shared Function GetMinSnowDensityLimit(ByVal svDataSource As SYMENIAFrontEndModelSource) As Double
        If svDataSource.GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
            Return UNITS.ConvertUnits("density", False, MIN_SNOW_DENSITY_LIMIT)
        Else
            Return MIN_SNOW_DENSITY_LIMIT
        End If
    End Function

    Public Shared Function GetMaxSnowDensityLimit(ByVal svDataSource As SYMENIAFrontEndModelSource) As Double
        If svDataSource.GlobalModelSettings.UnitType = UNIT_TYPE.IMPERIAL Then
            Return UNITS.ConvertUnits("density", False, MAX_SNOW_DENSITY_LIMIT)
        Else
            Return MAX_SNOW_DENSITY_LIMIT
        End If
    End Function

    ''' <summary>
    ''' Adds density/conductivity points only for the Yen method; other methods add nothing, and the
    ''' result is always True.
    ''' </summary>
    Public Function ToDataList(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal xList As IList(Of Double), ByVal yList As IList(Of Double)) As Boolean

        Dim maxDataPoint As Integer = 50
        If CurrentMethod = SNOW_THERMAL_CONDUCTIVITY_METHOD.Yen_Equation Then
            Dim minLimit As Double = GetMinSnowDensityLimit(svDataSource)
            ' 50 evenly spaced points include both limits: (500-50)/49 ≈ 9.18 gives 50, 59.18, …
            ' ending at 500.
            Dim delta As Double = (GetMaxSnowDensityLimit(svDataSource) - minLimit) / (maxDataPoint - 1)
            For i As Integer = 0 To maxDataPoint - 1
                Dim x As Double = minLimit + delta * i
                Dim y As Double
                y = ThermalConductivityYenEquation.Preview(svDataSource, x)
                xList.Add(x)
                yList.Add(y)
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Overwrites any user constant with the default converted into the model's unit type and time
    ''' unit.
    ''' </summary>
    Public Sub SetConstantThermalConductivity(ByVal svDataSource As SYMENIAFrontEndModelSource)
        _thermalCoductivityConstant = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", 1, svDataSource.GlobalModelSettings.UnitType, "s", svDataSource.GlobalModelSettings.UnitS.time, _defaultThermalConductivityConstant)
    End Sub

    ''' <summary>
    ''' Skips all work when unit type and time unit are unchanged.
    ''' </summary>
    Public Sub ConvertUnit(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal oldUnit As UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As UNIT_TYPE, ByVal newTimeUnit As String)
        If oldUnit = newUnit AndAlso oldTimeUnit = newTimeUnit Then Exit Sub

        If ThermalConductivityConstant IsNot Nothing Then
            ' The value passes through CSng, so it is rounded to single precision before
            ' conversion.
            ThermalConductivityConstant = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, CSng(ThermalConductivityConstant.Value))
        End If

        If Not ThermalConductivityExpression Is Nothing AndAlso ThermalConductivityExpression.Trim.Length > 0 Then
            ' An expression is wrapped and multiplied by the conversion factor for 1; the Yen
            ' equation then converts itself using svDataSource.
            ThermalConductivityExpression = "(" & ThermalConductivityExpression & ")*" & GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, 1)
        End If

        ThermalConductivityYenEquation.ConvertUnit(svDataSource, oldUnit, oldTimeUnit, newUnit, newTimeUnit)
    End Sub

#End Region

#Region "Validation"

    ''' <summary>
    ''' Throws ClimateException when the chosen method lacks its input: a missing constant, a null
    ''' or blank expression, or a failing Yen validation. Any other method is rejected with the
    ''' method appended to the message.
    ''' </summary>
    Public Function Validate(ByVal climateBC As Climate.CBC) As Boolean
        If CurrentMethod = SNOW_THERMAL_CONDUCTIVITY_METHOD.Constant Then
            If ThermalConductivityConstant Is Nothing Then Throw New ClimateException(GlobalSettings.Language.Translate("MissingConstantValueOfSnowThermalConductivity"))
        ElseIf CurrentMethod = SNOW_THERMAL_CONDUCTIVITY_METHOD.Expression Then
            If ThermalConductivityExpression Is Nothing OrElse ThermalConductivityExpression.Trim.Length = 0 Then Throw New ClimateException(GlobalSettings.Language.Translate("MissingMeltExpressionForSnowThermalConductivity"))
        ElseIf CurrentMethod = SNOW_THERMAL_CONDUCTIVITY_METHOD.Yen_Equation Then
            ThermalConductivityYenEquation.Validate()
        Else
            Throw New ClimateException(GlobalSettings.Language.Translate("InvalidMeltFactorMethod") & ": " & CurrentMethod)
        End If
        Return True
    End Function

#End Region

End Class
#End Region
End Namespace
