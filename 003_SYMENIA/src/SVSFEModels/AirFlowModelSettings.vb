' Holds the serializable air-flow model settings: suction cutoff and front options, tunnel and
' well boundary formulation choices, gravity and compressibility flags, and a fluid material that
' is created lazily. The string-typed properties only accept writes, and each one pushes a parsed
' number into that fluid material. Because of this, the first write creates the material if it is
' absent. The formulation types set through FORMULATION_TUNNEL and FORMULATION_WELL drive
' GetTunnelFormula and GetWellFormula, which both build their expression text through one shared
' private builder.
Namespace SVSFEModels
    Namespace SVAirFlow
        <Serializable()> _
        Public Class AirFlowModelSettings
            Public Suction_Cutoff As Single = 0.01
            Public FRONT_Apply As Boolean = False
            Public FRONT_Criterion As String
            Public FRONT_Delta As Single = -1

            ''' <summary>
            ''' These are Shared, so a change reaches every instance at once, and as static fields
            ''' they are not part of an instance's serialized state.
            ''' </summary>
            Public Shared BIG_TUNNEL As Single = 10000.0
            Public Shared BIG_WELL As Single = 10000.0
            Public TunnelFormulationType As GeneralDEF.BC_WELL_TUNNEL = GeneralDEF.BC_WELL_TUNNEL.SQUARED
            Public WellFormulationType As GeneralDEF.BC_WELL_TUNNEL = GeneralDEF.BC_WELL_TUNNEL.SQUARED

            ''' <summary>
            ''' This is the metric value. GetNormalTemperature converts it when another unit system
            ''' is active.
            ''' </summary>
            Private Const DEFAULT_NORM_TEMPERATURE As Single = 20.0
            Private _airCompressible As Boolean
            Private _includeGravity As Boolean = False
            Private _fluidMaterialProperties As Materials.SVFluid.Material_SVFluid
            Public Property FluidMaterialProperties() As Materials.SVFluid.Material_SVFluid
                Get
                    ' The viscosity constant is seeded from the gas normal viscosity only here, at
                    ' creation. Later writes to GasNormalViscosity do not change
                    ' FluidViscosityConstant.
                    If IsNothing(_fluidMaterialProperties) Then
                        _fluidMaterialProperties = New Materials.SVFluid.Material_SVFluid
                        _fluidMaterialProperties.ViscosityProperties.FluidViscosityConstant = _fluidMaterialProperties.ViscosityProperties.GasNormalViscosity
                    End If
                    Return _fluidMaterialProperties
                End Get
                Set(ByVal value As Materials.SVFluid.Material_SVFluid)
                    _fluidMaterialProperties = value
                End Set
            End Property

            Public Property IncludeAirGravity() As Boolean
                Set(ByVal value As Boolean)
                    _includeGravity = value
                End Set
                Get
                    Return _includeGravity
                End Get
            End Property

            Public Property IsGasCompressible() As Boolean
                Set(ByVal value As Boolean)
                    _airCompressible = value
                End Set
                Get
                    Return _airCompressible
                End Get
            End Property



            ''' <summary>
            ''' This default is separate from DEFAULT_NORM_TEMPERATURE, and ConvertUnit does not
            ''' touch it.
            ''' </summary>
            Private _ReferenceTemp As Double = 20
            Public Property ReferenceTemp() As Double
                Get
                    Return _ReferenceTemp
                End Get
                Set(ByVal value As Double)
                    _ReferenceTemp = value
                End Set
            End Property

            ''' <summary>
            ''' This overrides the False field initializer for _includeGravity, so every instance
            ''' built through this constructor starts with both gravity and compressibility on.
            ''' </summary>
            Public Sub New()
                _airCompressible = True
                _includeGravity = True

            End Sub

            ''' <summary>
            ''' Metric returns 20 directly. Any other unit type sends the same 20 through the
            ''' library's temperature conversion.
            ''' </summary>
            Public Function GetNormalTemperature(ByVal UnitType As GeneralDEF.UNIT_TYPE) As Single
                If UnitType = GeneralDEF.UNIT_TYPE.METRIC Then
                    Return DEFAULT_NORM_TEMPERATURE
                Else
                    Return GeneralDEF.UNITS.ConvertUnits("temperature", False, DEFAULT_NORM_TEMPERATURE)
                End If
            End Function


            Public Function GetGasConstant(ByVal UnitType As GeneralDEF.UNIT_TYPE) As Single
                Return GeneralDEF.UNITS.GetUniversalGasConstant(UnitType)
            End Function

            ''' <summary>
            ''' Any type other than SQUARED yields the linear form. Example: name "BIG", pressure
            ''' "P", SQUARED, not inverted gives "-BIG*(Ua-P)^2"; inverted gives "BIG*(P-Ua)^2";
            ''' LINEAR drops the trailing "^2".
            ''' </summary>
            Private Function GetGenericFormula(ByVal bigVariableName As String, ByVal pressureVariableName As String, ByVal formulationType As GeneralDEF.BC_WELL_TUNNEL,
                                               ByVal invertFormula As Boolean) As String
                Dim additionalFormula As String = ""
                If formulationType = GeneralDEF.BC_WELL_TUNNEL.SQUARED Then
                    additionalFormula = "^2"
                End If
                If invertFormula Then
                    Return bigVariableName & "*(" & pressureVariableName & "-Ua)" & additionalFormula
                Else
                    Return "-" & bigVariableName & "*(Ua-" & pressureVariableName & ")" & additionalFormula
                End If
            End Function

            ''' <summary>
            ''' The result depends on TunnelFormulationType at call time, so a later
            ''' FORMULATION_TUNNEL write changes what this returns.
            ''' </summary>
            Public Function GetTunnelFormula(ByVal bigVariableName As String, ByVal pressureVariableName As String, Optional ByVal invertFormula As Boolean = False) As String
                Return GetGenericFormula(bigVariableName, pressureVariableName, TunnelFormulationType, invertFormula)
            End Function

            Public Function GetWellFormula(ByVal bigVariableName As String, ByVal pressureVariableName As String, Optional ByVal invertFormula As Boolean = False) As String
                Return GetGenericFormula(bigVariableName, pressureVariableName, WellFormulationType, invertFormula)
            End Function


            ''' <summary>
            ''' Only the fluid material is converted; ReferenceTemp and the other fields keep their
            ''' values. Reading FluidMaterialProperties here creates the material if none exists
            ''' yet.
            ''' </summary>
            Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
                If oldUnit <> newUnit Or oldTimeUnit <> newTimeUnit Then
                    'convert some properties
                    FluidMaterialProperties.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
                End If
            End Sub

            ''' <summary>
            ''' The getter returns Nothing, so the property works only as a text input. Text that
            ''' fails ValidateNumber is dropped without error, and the previous value stays.
            ''' </summary>
            Public Property AirSolubility_test() As String
                Get
                    Return Nothing
                End Get
                Set(ByVal Value As String)
                    If SYMENIAUtilities.Validator.ValidateNumber(Value) Then
                        FluidMaterialProperties.GasSolubility = CSng(Value)
                    End If
                End Set
            End Property

            Public Property NormalAirDensity() As String
                Get
                    Return Nothing
                End Get
                Set(ByVal Value As String)
                    If SYMENIAUtilities.Validator.ValidateNumber(Value) Then
                        FluidMaterialProperties.NormalDensity = CSng(Value)
                    End If
                End Set
            End Property

            Public Property AtmPressure() As String
                Get
                    Return Nothing
                End Get
                Set(ByVal Value As String)
                    If SYMENIAUtilities.Validator.ValidateNumber(Value) Then
                        FluidMaterialProperties.AtmPressure = CSng(Value)
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Unlike the validated setters above, this one passes the text straight to CSng, so
            ''' non-numeric text raises InvalidCastException instead of being ignored.
            ''' </summary>
            Public Property NormalAirViscosity() As String
                Get
                    Return Nothing
                End Get
                Set(ByVal Value As String)
                    FluidMaterialProperties.ViscosityProperties.GasNormalViscosity = CSng(Value)
                End Set
            End Property

            Public Property NormalWaterViscosity() As String
                Get
                    Return Nothing
                End Get
                Set(ByVal Value As String)
                    FluidMaterialProperties.ViscosityProperties.WaterNormalViscosity = CSng(Value)
                End Set
            End Property

            Public Property Patm() As String
                Get
                    Return Nothing
                End Get
                Set(ByVal Value As String)

                End Set
            End Property

            ''' <summary>
            ''' Any text containing "^2" selects SQUARED, and anything else selects LINEAR. So
            ''' "-BIG*(Ua-P)^2" from GetTunnelFormula maps back to SQUARED, and a Nothing value
            ''' throws on Contains.
            ''' </summary>
            Public Property FORMULATION_TUNNEL As String
                Get
                    Return Nothing
                End Get
                Set(ByVal value As String)
                    If value.Contains("^2") Then
                        TunnelFormulationType = GeneralDEF.BC_WELL_TUNNEL.SQUARED
                    Else
                        TunnelFormulationType = GeneralDEF.BC_WELL_TUNNEL.LINEAR
                    End If
                End Set
            End Property

            ''' <summary>
            ''' This uses the same "^2" test as FORMULATION_TUNNEL, applied to the well formulation.
            ''' </summary>
            Public Property FORMULATION_WELL As String
                Get
                    Return Nothing
                End Get
                Set(ByVal value As String)
                    If value.Contains("^2") Then
                        WellFormulationType = GeneralDEF.BC_WELL_TUNNEL.SQUARED
                    Else
                        WellFormulationType = GeneralDEF.BC_WELL_TUNNEL.LINEAR
                    End If
                End Set
            End Property
        End Class

    End Namespace
End Namespace
