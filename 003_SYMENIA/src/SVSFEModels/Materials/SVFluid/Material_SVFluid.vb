' Holds a pore-gas material's properties (normal density, molecular weight, atmospheric pressure,
' gas solubility, a transition width and a viscosity object) and computes gas density with the
' ideal gas law. CalcGasDensity delegates to CalcMetricGasDensity, which reads AtmPressure and
' MolecularWeight through Value, so both must be set first. ConvertUnit rescales the stored values
' when the unit system changes and passes unit or time-unit changes on to the viscosity object.
' Validate reports missing required values by throwing, not by returning False.
Imports SYMENIA.Utilities.Utilities
Imports SYMENIA.SVSFEModels.Materials.SVFluid.Viscosity

Namespace SVSFEModels.Materials.SVFluid
<Serializable>
Public Class Material_SVFluid
    Public Const DEFAULT_ATM_PRESSURE As Single = 101.325 'kn/m2
    Public Const DEFAULT_NORMAL_AIR_DENSITY As Single = 1.1969641 'kg/m3
    Public Const DEFAILT_AIR_SOLUBILITY As Single = 0.0000205
    Dim _normalDensity As Single?
    Dim _normalAtmPressure As Single?
    Dim _molecularWeight As Single?
    Dim _viscosityProperties As FluidViscosityProperties
    Dim _gasSolubility As Single = DEFAILT_AIR_SOLUBILITY
    Dim _TransitionWidthPMA As Double = DefaultTransitionWidthPMA

    Public Const DefaultTransitionWidthPMA As Double = 0.001 'm
    Public Property TransitionWidthPMA() As Double
        Get
            Return _TransitionWidthPMA
        End Get
        Set(value As Double)
            ' The value is stored first and then checked through the getter, so zero, negative or
            ' NaN falls back to the default; setting -0.5 leaves 0.001.
            _TransitionWidthPMA = value
            If Not IsTransitionWidthPMAValid() Then
                _TransitionWidthPMA = DefaultTransitionWidthPMA
            End If
        End Set
    End Property

    Public Function IsTransitionWidthPMAValid() As Boolean

        If Me.TransitionWidthPMA > 0.0 Then Return True
        Return False


    End Function
    Public Property GasSolubility() As Single
        Get
            Return _gasSolubility
        End Get
        Set(value As Single)
            _gasSolubility = value
        End Set
    End Property
    Public Property NormalDensity() As Single?
        Get
            Return _normalDensity
        End Get
        Set(value As Single?)
            _normalDensity = value
        End Set
    End Property
    Public Property MolecularWeight() As Single?
        Get
            Return _molecularWeight
        End Get
        Set(value As Single?)
            _molecularWeight = value
        End Set
    End Property
    ''' <summary>
    ''' The getter creates an empty object whenever the field is Nothing, so ConvertUnit and
    ''' Validate never receive Nothing, even after Nothing is assigned.
    ''' </summary>
    Public Property ViscosityProperties() As FluidViscosityProperties
        Get
            If _viscosityProperties Is Nothing Then
                _viscosityProperties = New FluidViscosityProperties
            End If
            Return _viscosityProperties
        End Get
        Set(value As FluidViscosityProperties)
            _viscosityProperties = value
        End Set
    End Property
    Public Property AtmPressure() As Single?
        Get
            Return _normalAtmPressure
        End Get
        Set(value As Single?)
            _normalAtmPressure = value
        End Set
    End Property


    Public Function CalcGasDensity(UnitType As UNIT_TYPE, temperature As Single, gasPressure As Single) As Single
        If UnitType = UNIT_TYPE.METRIC Then
            CalcGasDensity = CalcMetricGasDensity(UnitType, temperature, gasPressure)
        Else
            ' For non-metric output, the metric density is scaled by the conversion of 1 with the
            ' False flag.
            CalcGasDensity = CalcMetricGasDensity(UnitType, temperature, gasPressure) * UNITS.ConvertUnits("density", False, 1)
        End If
    End Function
    Public Function CalcMetricGasDensity(UnitType As UNIT_TYPE, temperature As Single, poreAirPressure As Single) As Single

        ' Adds pore air pressure to atmospheric pressure to give absolute pressure; reading Value
        ' throws InvalidOperationException if AtmPressure or MolecularWeight is empty.
        Dim normalAtmPressure As Single = Me.AtmPressure.Value + poreAirPressure
        Dim gasMolecularWeight As Single = Me.MolecularWeight.Value
        Dim universalGasConstant As Single = UNITS.GetUniversalGasConstant(UNIT_TYPE.METRIC) '8314 'J/K/Kmol
        Dim celsiusTemperature As Single = temperature
        Dim zeroCelsiusInKelvin As Single = 273.15

        ' Imperial inputs are converted with the True flag, because the formula below works in
        ' metric units.
        If UnitType = UNIT_TYPE.IMPERIAL Then
            normalAtmPressure = UNITS.ConvertUnits("pressure", True, normalAtmPressure)
            gasMolecularWeight = UNITS.ConvertUnits("wa", True, gasMolecularWeight)
            celsiusTemperature = UNITS.ConvertUnits("temperature", True, temperature)
        End If

        Dim kelvinTemperature As Single = celsiusTemperature + zeroCelsiusInKelvin
        ' Computes rho = M P / (R T), where the 1000 turns kN/m2 into N/m2. For example, M 28.97,
        ' P 101.325, 20 degrees and R 8314 give 1000*28.97*101.325/(8314*293.15), about 1.204.
        CalcMetricGasDensity = 1000 * gasMolecularWeight * normalAtmPressure / (universalGasConstant * kelvinTemperature)

    End Function

    Public Sub ConvertUnit(ByVal oldUnit As UNIT_TYPE, ByVal oldTimeUnit As String, newUnit As UNIT_TYPE, newTimeUnit As String)

        Dim oldImperial = (oldUnit = UNIT_TYPE.IMPERIAL)

        ' AtmPressure is read without a HasValue check, so it must already be set; an empty
        ' density or molecular weight stays empty.
        If oldUnit <> newUnit Then
            If NormalDensity.HasValue Then NormalDensity = UNITS.ConvertUnits("density", oldImperial, NormalDensity.Value)
            AtmPressure = UNITS.ConvertUnits("pressure", oldImperial, AtmPressure.Value)
            If MolecularWeight.HasValue Then MolecularWeight = UNITS.ConvertUnits("wa", oldImperial, MolecularWeight.Value)
        End If

        ' Viscosity also depends on the time unit, so a change of time unit alone still reaches
        ' it.
        If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
            ViscosityProperties.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
        End If

    End Sub

    Public Function Validate() As Boolean

        ' AtmPressure is not checked here.
        If Not NormalDensity.HasValue Then Throw New SVMaterialException("MissingGasNormalDensity", True, Nothing, Nothing, Nothing, Nothing)
        If Not MolecularWeight.HasValue Then Throw New SVMaterialException("MissingMolecularWeight", True, Nothing, Nothing, Nothing, Nothing)
        ViscosityProperties.Validate()
        Return True
    End Function
End Class
End Namespace
