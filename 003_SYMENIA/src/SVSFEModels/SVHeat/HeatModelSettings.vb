' Collects heat-model material and boundary settings: thermal conductivities, heat capacities, ice
' density, well and tunnel heat performance, process switches and freezing-front options. Material
' values are nullable Singles that stay Nothing until set, while the METRIC_ constants and the
' Default functions supply fallbacks converted into the model's units. The FORMULATION_ string
' setters pick the tunnel and well formulation types, which GetTunnelFormula and GetWellFormula
' then read to build expression text in terms of Te. ConvertUnit rescales stored values in place,
' so calling it twice for one unit change converts twice.
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.SVHeat
    <Serializable()>
    Public Class HeatModelSettings
        ''' <summary>
        ''' Value 5.67e-8 in single precision; private, and exposed only after unit conversion by
        ''' GetThermalRadiationCoefficient.
        ''' </summary>
        Const STEFAN_BOLTZMAN_CONSTANT As Single = 0.0000000567
        ''' <summary>
        ''' Water and ice capacities are given per volume: 1000 * 4187.0 = 4,187,000 and 2.094 *
        ''' 1000 * 1000 = 2,094,000. GetWaterSpecificHeatCapacity and GetIceSpecificHeatCapactiy
        ''' divide such values by a density.
        ''' </summary>
        Public Const METRIC_WATER_HEAT_CAPACITY As Single = 1000 * 4187.0
        Public Const METRIC_WATER_VAPOR_HEAT_CAPACITY As Single = 186.0
        Public Const METRIC_ICE_HEAT_CAPACITY As Single = 2.094 * 1000 * 1000
        Public Const METRIC_AIR_HEAT_CAPACITY As Single = 1173.26
        Public Const METRIC_ICE_DENSITY As Single = 920.0
        ''' <summary>
        ''' Well and tunnel performance share the value 70.0, which the Default functions treat as a
        ''' per-second quantity.
        ''' </summary>
        Public Const METRIC_WELL_HEAT_PERFORMANCE As Single = 70.0
        Public Const METRIC_TUNNEL_HEAT_PERFORMANCE As Single = 70.0
        ''' <summary>
        ''' Both formulations start LINEAR; only the FORMULATION_ setters or direct assignment
        ''' switch them to SQUARED.
        ''' </summary>
        Public TunnelFormulationType As GeneralDEF.BC_WELL_TUNNEL = GeneralDEF.BC_WELL_TUNNEL.LINEAR
        Public WellFormulationType As GeneralDEF.BC_WELL_TUNNEL = GeneralDEF.BC_WELL_TUNNEL.LINEAR
        Public FRONT_Apply As Boolean = False
        Public FRONT_Criterion As String
        Public FRONT_Delta As Single = -1
        ''' <summary>
        ''' Phase change and conduction are on by default; water and air convection and cryosuction
        ''' are off.
        ''' </summary>
        Private _inclPhaseChange As Boolean = True
        Private inclConduction As Boolean = True
        Private inclWaterFlowConvection As Boolean = False
        Private inclAirFlowConvection As Boolean = False
        Private inclCryosuction As Boolean = False

        ''' <summary>
        ''' Each material value is Nothing until set. ConvertUnit skips unset values, while the Get
        ''' methods call .Value, which throws InvalidOperationException when the value is unset.
        ''' </summary>
        Private _waterLamda As Single?
        Private _iceLamda As Single?
        Private _airLamda As Single?
        Private _vaporLamda As Single?

        Private _waterHC As Single?
        Private _waterVaporHC As Single?
        Private _iceHC As Single?
        Private _airHC As Single?

        Private _iceDensity As Single?
        Private _wellHeatPerformance As Single?
        Private _tunnelHeatPerformance As Single?

        ''' <summary>
        ''' Overwrites the -1 initializer with 0.1 and sets the criterion to Te, so a new instance
        ''' starts with these front settings.
        ''' </summary>
        Public Sub New()
            FRONT_Criterion = "Te"
            FRONT_Delta = 0.1
        End Sub

        Public Property WaterThermalConductivity() As Single?
            Get
                Return _waterLamda
            End Get
            Set(ByVal value As Single?)
                _waterLamda = value
            End Set
        End Property
        Public Property IceThermalConductivity() As Single?
            Get
                Return _iceLamda
            End Get
            Set(ByVal value As Single?)
                _iceLamda = value
            End Set
        End Property
        Public Property AirThermalConductivity() As Single?
            Get
                Return _airLamda
            End Get
            Set(ByVal value As Single?)
                _airLamda = value
            End Set
        End Property
        Public Property VaporThermalConductivity() As Single?
            Get
                Return _vaporLamda
            End Get
            Set(ByVal value As Single?)
                _vaporLamda = value
            End Set
        End Property

        Public Property AirHeatCapacity() As Single?
            Get
                Return _airHC
            End Get
            Set(ByVal value As Single?)
                _airHC = value
            End Set
        End Property
        Public Property WaterVaporHeatCapactiy() As Single?
            Get
                Return _waterVaporHC
            End Get
            Set(ByVal value As Single?)
                _waterVaporHC = value
            End Set
        End Property
        Public Property WaterHeatCapacity() As Single?
            Get
                Return _waterHC
            End Get
            Set(ByVal value As Single?)
                _waterHC = value
            End Set
        End Property
        Public Property IceHeatCapacity() As Single?
            Get
                Return _iceHC
            End Get
            Set(ByVal value As Single?)
                _iceHC = value
            End Set
        End Property
        Public Property sgldensity_ice() As Single?
            Get
                Return _iceDensity
            End Get
            Set(ByVal value As Single?)
                _iceDensity = value
            End Set
        End Property
        Public Property TunnelHeatPerformance() As Single?
            Get
                Return _tunnelHeatPerformance
            End Get
            Set(ByVal value As Single?)
                _tunnelHeatPerformance = value
            End Set
        End Property
        ''' <summary>
        ''' Converts the metric constant from unit type 1 per second into the model's unit type and
        ''' time unit; the stored TunnelHeatPerformance is neither read nor changed.
        ''' </summary>
        Public Shared Function DefaultTunnelHeatPerformance(svDataSource As SYMENIAFrontEndModelSource) As Single
            Return GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "performance", 1, svDataSource.GlobalModelSettings.UnitType, "s", svDataSource.GlobalModelSettings.UnitS.time, HeatModelSettings.METRIC_TUNNEL_HEAT_PERFORMANCE, "", "")
        End Function
        Public Property WellHeatPerformance() As Single?
            Get
                Return _wellHeatPerformance
            End Get
            Set(ByVal value As Single?)
                _wellHeatPerformance = value
            End Set
        End Property
        ''' <summary>
        ''' Same conversion as DefaultTunnelHeatPerformance, applied to the well constant.
        ''' </summary>
        Public Shared Function DefaultWellHeatPerformance(svDataSource As SYMENIAFrontEndModelSource) As Single
            Return GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "performance", 1, svDataSource.GlobalModelSettings.UnitType, "s", svDataSource.GlobalModelSettings.UnitS.time, HeatModelSettings.METRIC_WELL_HEAT_PERFORMANCE, "", "")
        End Function
        Public Property IncludePhaseChange() As Boolean
            Get
                Return _inclPhaseChange
            End Get
            Set(ByVal value As Boolean)
                _inclPhaseChange = value
            End Set
        End Property
        Public Property IncludeConduction() As Boolean
            Get
                Return inclConduction
            End Get
            Set(ByVal value As Boolean)
                inclConduction = value
            End Set
        End Property
        Public Property IncludeConvection() As Boolean
            Get
                Return inclWaterFlowConvection
            End Get
            Set(ByVal value As Boolean)
                inclWaterFlowConvection = value
            End Set
        End Property
        Public Property IncludeAirFlowConvection() As Boolean
            Get
                Return inclAirFlowConvection
            End Get
            Set(ByVal value As Boolean)
                inclAirFlowConvection = value
            End Set
        End Property
        Public Property IncludeCryosuction() As Boolean
            Get
                Return inclCryosuction
            End Get
            Set(ByVal value As Boolean)
                inclCryosuction = value
            End Set
        End Property

        ''' <summary>
        ''' Builds the heat-exchange term as text. With bigVariableName B and tempVariableName Tw,
        ''' linear gives -B*(Te-Tw) and inverted gives B*(Tw-Te); squared gives -B*(Te-Tw)^2 and
        ''' inverted gives B*(Tw-Te)^2. The two linear forms are algebraically equal, but the
        ''' squared forms differ in sign, so invertFormula changes the result only for SQUARED.
        ''' </summary>
        Private Function GetGenericFormula(ByVal bigVariableName As String, ByVal tempVariableName As String, ByVal formulationType As GeneralDEF.BC_WELL_TUNNEL, ByVal invertFormula As Boolean) As String
            Dim addSQUARED As String = ""
            If formulationType = GeneralDEF.BC_WELL_TUNNEL.SQUARED Then
                addSQUARED = "^2"
            End If
            If invertFormula Then
                Return bigVariableName & "*(" & tempVariableName & "-Te)" & addSQUARED
            End If
            ' The ^2 suffix follows the closing bracket, so it squares only the temperature
            ' difference, not the coefficient.
            Return "-" & bigVariableName & "*(Te-" & tempVariableName & ")" & addSQUARED
        End Function
        ''' <summary>
        ''' Divides the volumetric capacity by PW from the model settings, e.g. 4,187,000 / 1000 =
        ''' 4187; WaterHeatCapacity must be set.
        ''' </summary>
        Public Function GetWaterSpecificHeatCapacity(svDataSource As SYMENIAFrontEndModelSource) As Double
            Return WaterHeatCapacity.Value / svDataSource.GlobalModelSettings.ModelSettings.PW
        End Function
        ''' <summary>
        ''' Returns per-mass capacity in single precision, e.g. 2,094,000 / 920 ≈ 2276.1; both
        ''' IceHeatCapacity and sgldensity_ice must be set.
        ''' </summary>
        Public Function GetIceSpecificHeatCapactiy() As Single
            Return IceHeatCapacity.Value / sgldensity_ice.Value
        End Function
        Public Function GetTunnelFormula(ByVal bigVariableName As String, ByVal tempVariableName As String, Optional ByVal invertFormula As Boolean = False) As String
            Return GetGenericFormula(bigVariableName, tempVariableName, TunnelFormulationType, invertFormula)
        End Function
        Public Function GetWellFormula(ByVal bigVariableName As String, ByVal tempVariableName As String, Optional ByVal invertFormula As Boolean = False) As String
            Return GetGenericFormula(bigVariableName, tempVariableName, WellFormulationType, invertFormula)
        End Function
        ''' <summary>
        ''' Works only as input: the getter returns Nothing, and the setter looks only for ^2 in the
        ''' text. Any string without ^2, including a LINEAR formula from GetTunnelFormula, selects
        ''' LINEAR, and a Nothing value throws NullReferenceException.
        ''' </summary>
        Public Property FORMULATION_TUNNEL() As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
                If value.Contains("^2") Then
                    TunnelFormulationType = GeneralDEF.BC_WELL_TUNNEL.SQUARED
                Else : TunnelFormulationType = GeneralDEF.BC_WELL_TUNNEL.LINEAR
                End If
            End Set
        End Property
        ''' <summary>
        ''' Parses the well formulation with the same rule as FORMULATION_TUNNEL.
        ''' </summary>
        Public Property FORMULATION_WELL() As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
                If value.Contains("^2") Then
                    WellFormulationType = GeneralDEF.BC_WELL_TUNNEL.SQUARED
                Else : WellFormulationType = GeneralDEF.BC_WELL_TUNNEL.LINEAR
                End If
            End Set
        End Property
        ''' <summary>
        ''' Converts the radiation constant from unit type 1 per second into the model's units;
        ''' nothing is cached, so each call converts again.
        ''' </summary>
        Public Function GetThermalRadiationCoefficient(svDataSource As SYMENIAFrontEndModelSource) As Single
            Return GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "emit", 1, svDataSource.GlobalModelSettings.UnitType, "s", svDataSource.GlobalModelSettings.UnitS.time, STEFAN_BOLTZMAN_CONSTANT, "", "")
        End Function

        ''' <summary>
        ''' Rescales stored values in place from the old unit pair to the new one; nothing changes
        ''' when both the unit type and the time unit are unchanged.
        ''' </summary>
        Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
            ' Taken from the old unit, so for the capacity and density conversions true means
            ' converting out of imperial.
            Dim isImperial As Boolean = oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL
            If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
                ' Conductivity and performance units include time, so they are converted on either
                ' kind of change. For example, keeping the unit type but switching the time unit
                ' converts these six values and leaves capacities and density alone.
                If _waterLamda.HasValue Then _waterLamda = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, _waterLamda.Value, "", "")
                If _iceLamda.HasValue Then _iceLamda = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, _iceLamda.Value, "", "")
                If _airLamda.HasValue Then _airLamda = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, _airLamda.Value, "", "")
                If _vaporLamda.HasValue Then _vaporLamda = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, _vaporLamda.Value, "", "")
                If _wellHeatPerformance.HasValue Then _wellHeatPerformance = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "performance", oldUnit, newUnit, oldTimeUnit, newTimeUnit, _wellHeatPerformance.Value, "", "")
                If _tunnelHeatPerformance.HasValue Then _tunnelHeatPerformance = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "performance", oldUnit, newUnit, oldTimeUnit, newTimeUnit, _tunnelHeatPerformance.Value, "", "")

                ' Capacities and ice density have no time component and are converted only when
                ' the unit type itself changes.
                If oldUnit <> newUnit Then
                    If _waterHC.HasValue Then _waterHC = GeneralDEF.UNITS.ConvertUnits("vhc", isImperial, _waterHC.Value)
                    If _waterVaporHC.HasValue Then _waterVaporHC = GeneralDEF.UNITS.ConvertUnits("vhc", isImperial, _waterVaporHC.Value)
                    If _iceHC.HasValue Then _iceHC = GeneralDEF.UNITS.ConvertUnits("vhc", isImperial, _iceHC.Value)
                    If _airHC.HasValue Then _airHC = GeneralDEF.UNITS.ConvertUnits("vhc", isImperial, _airHC.Value)
                    If _iceDensity.HasValue Then _iceDensity = GeneralDEF.UNITS.ConvertUnits("density", isImperial, _iceDensity.Value)
                End If
            End If
        End Sub
        Public Function Validate() As Boolean
            Return True
        End Function
        ''' <summary>
        ''' Takes text input: a non-negative number is parsed into TunnelHeatPerformance, while any
        ''' other text is ignored and the previous value is kept; the getter returns Nothing.
        ''' </summary>
        Public Property BIG_TUNNEL() As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
                If Validator.ValidateNonNegativeNumber(value) Then TunnelHeatPerformance = CType(value, Single)
            End Set
        End Property
        ''' <summary>
        ''' Same parsing rule as BIG_TUNNEL, applied to WellHeatPerformance.
        ''' </summary>
        Public Property BIG_WELL() As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
                If Validator.ValidateNonNegativeNumber(value) Then WellHeatPerformance = CType(value, Single)
            End Set
        End Property


    End Class
End Namespace
