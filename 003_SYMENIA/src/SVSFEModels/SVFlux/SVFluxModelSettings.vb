' Holds the settings for a flux model: numeric coefficients, boundary formulation choices, front
' options, density, viscosity and porosity switches, surface suction correction options and the
' fluid material. The constructor sets defaults that the field initializers do not cover. The
' fluid material is created on first read, so unit conversion and validation always have one to
' work on. Three formulation-type fields control the well, tunnel and review formula builders,
' which share one private routine that writes the formula text. The string compatibility
' properties set those same three fields from formula text by checking it for a squared exponent.
Namespace SVSFEModels.SVFlux
    <Serializable()> _
    Public Class SVFluxModelSettings


#Region "Member Variables"
        ''' <summary>
        ''' Shared fields hold one value for the whole process rather than one per instance, so
        ''' assigning any of them changes what every settings object reads.
        ''' </summary>
        Public Shared BIG_TUNNEL As Single = 10000
        Public Shared BIG_WELL As Single = 10000
        ''' <summary>
        ''' These two shared defaults are copied into the nullable thermal fields by the
        ''' constructor, so a new instance reports values instead of Nothing.
        ''' </summary>
        Public Shared DEFAULT_THERMAL_EXPANSION As Single = 0.000207
        Public Shared DEFAULT_TEMPERATURE_AT_MAX_DENSITY As Single = 4
        Public TemporalCoeff As Single = 100 'TRANS(49)
        Public SpatialCoeff As Single = 0.06 'TRANS(50)
        Public Suction_Cutoff As Single = 0.01 'SUPCUTOFF 'TRANS(54)
        Public BIG As Single = 10000
        ''' <summary>
        ''' Each of the three formulation-type fields decides whether its formula builder appends a
        ''' squared exponent. All three start as squared and can also be set from formula text
        ''' through the compatibility properties at the end of the class.
        ''' </summary>
        Public ReviewFormulationType As BC_WELL_TUNNEL = BC_WELL_TUNNEL.SQUARED 'BCREVTYPE true for squared
        Public TunnelFormulationType As BC_WELL_TUNNEL = BC_WELL_TUNNEL.SQUARED ' TUNNEL(1)
        Public WellFormulationType As BC_WELL_TUNNEL = BC_WELL_TUNNEL.SQUARED 'BCWELLTP
        Public PrimaryVariable As PRIMARY_VARIABLE_SVFLUX = PRIMARY_VARIABLE_SVFLUX.HEAD 'SV_TPVAR read in TPVAR in SVSETUP
        Public FRONT_Apply As Boolean = False 'TRANS(46)
        ''' <summary>
        ''' The constructor gives FRONT_Criterion its working text and overwrites the -1 initializer
        ''' of FRONT_Delta with 0.1.
        ''' </summary>
        Public FRONT_Criterion As String 'partly done TRANS(42, 43, 44, 45)
        Public FRONT_Delta As Single = -1       'partly deal TRANS(40, 41)
        Public SpatialVariabilityType As EvneRa.Common.Constant.SPATIAL_VARIABILITY_TYPE = EvneRa.Common.Constant.SPATIAL_VARIABILITY_TYPE.None
        Public RandomFieldSettings As EvneRa.Common.RFEM.RandomField_Settings
        Public SpatiaVariability As EvneRa.Common.Slope_DEF.SPATIAL_VARIABILITY
#End Region

#Region "Properties"
        ''' <summary>
        ''' Field initializers run before the constructor body, so this value is already -1.2 when
        ''' the constructor copies it into _surfaceSuctionCorrectionFactor, which has no initializer
        ''' of its own.
        ''' </summary>
        Private DEFAULT_SURF_SUCTION_CORRECT_FACTOR As Single = -1.2 'SDRYDT(7)
        Private _formulation As T_FORMULATION = T_FORMULATION.Mixed_Mass_Conservative
        Private _applyDensityDependentFlow As Boolean = False
        Private _applyViscousFlow As Boolean = False
        Private _applyDualPorosity As Boolean = False
        Private _applyDpdp As Boolean = False
        ''' <summary>
        ''' These are nullable, so a caller can clear either value. The constructor fills both from
        ''' the shared thermal defaults.
        ''' </summary>
        Private _thermalExpansionCoefficient As Nullable(Of Single)
        Private _temperatureAtMaxDensity As Nullable(Of Single)
        Private _surfRHsCorrectionMethod As SurfRHsCorrectMethod
        Private _maxGradEvap As Single = 100   'UNLIM(3)
        Private _applyGradientLimit As Boolean = False ' UNLIM(1)
        Private _surfaceSuctionCorrectionFactor As Single ' UNLIM(2)
        Private _fluidMaterialProperties As Materials.SVFluid.Material_SVFluid
        Private _applySurfSuctionFactor As Boolean = True  'mod file UNLIM(5) 
        Private _surfSuctionCorrectionOption As SurfSuctionCorrectionOption = SurfSuctionCorrectionOption.SurfSuctionFactor  'mod file UNLIM(6)

        ''' <summary>
        ''' The getter never returns Nothing. If no material is set, the first read creates a
        ''' default one, and assigning Nothing only means the next read creates a fresh default.
        ''' </summary>
        Public Property FluidMaterialProperties() As Materials.SVFluid.Material_SVFluid
            Get
                If _fluidMaterialProperties Is Nothing Then _fluidMaterialProperties = New Materials.SVFluid.Material_SVFluid()
                Return _fluidMaterialProperties
            End Get
            Set(value As Materials.SVFluid.Material_SVFluid)
                _fluidMaterialProperties = value
            End Set
        End Property

        Public Property ThermalExpansionCoefficient As Nullable(Of Single)
            Get
                Return _thermalExpansionCoefficient
            End Get
            Set(value As Nullable(Of Single))
                _thermalExpansionCoefficient = value
            End Set
        End Property

        Public Property TemperatureAtMaxDensity As Nullable(Of Single)
            Get
                Return _temperatureAtMaxDensity
            End Get
            Set(value As Nullable(Of Single))
                _temperatureAtMaxDensity = value
            End Set
        End Property

        Public Property ApplyDensityDependentFlow As Boolean
            Get
                Return _applyDensityDependentFlow
            End Get
            Set(value As Boolean)
                _applyDensityDependentFlow = value
            End Set
        End Property

        Public Property ApplyViscousFlow As Boolean
            Get
                Return _applyViscousFlow
            End Get
            Set(value As Boolean)
                _applyViscousFlow = value
            End Set
        End Property

        Public Property ApplyDualPorosity As Boolean
            Get
                Return _applyDualPorosity
            End Get
            Set(value As Boolean)
                _applyDualPorosity = value
            End Set
        End Property

        Public Property ApplyDPDP As Boolean
            Get
                Return _applyDpdp
            End Get
            Set(value As Boolean)
                _applyDpdp = value
            End Set
        End Property

        Public Property SurfaceRHsCorrectionMethod() As SurfRHsCorrectMethod
            Get
                Return _surfRHsCorrectionMethod
            End Get
            Set(value As SurfRHsCorrectMethod)
                _surfRHsCorrectionMethod = value
            End Set
        End Property

        Public Property maxGradEvap As Single
            Get
                Return _maxGradEvap
            End Get
            Set(value As Single)
                _maxGradEvap = value
            End Set
        End Property

        Public Property SurfaceSuctionCorrectionFactor As Single
            Get
                Return _surfaceSuctionCorrectionFactor
            End Get
            Set(value As Single)
                _surfaceSuctionCorrectionFactor = value
            End Set
        End Property

        Public Property ApplyGradientLimit As Boolean
            Get
                Return _applyGradientLimit
            End Get
            Set(value As Boolean)
                _applyGradientLimit = value
            End Set
        End Property

        Public Property ApplySurfSuctionFactor As Boolean
            Get
                Return _applySurfSuctionFactor
            End Get
            Set(value As Boolean)
                _applySurfSuctionFactor = value
            End Set
        End Property

        Public Property SurfSuctionCorrectionProperty As SurfSuctionCorrectionOption
            Get
                Return _surfSuctionCorrectionOption
            End Get
            Set(value As SurfSuctionCorrectionOption)
                _surfSuctionCorrectionOption = value
            End Set
        End Property
        Public Property Formulation() As T_FORMULATION
            Get
                Return _formulation
            End Get
            Set(value As T_FORMULATION)
                _formulation = value
            End Set
        End Property

#End Region
#Region "Public Methods"
        ''' <summary>
        ''' Fills the defaults that the field initializers leave out. The surface relative-humidity
        ''' method starts as the suction-correction option, and the two thermal values come from the
        ''' shared constants.
        ''' </summary>
        Sub New()
            FRONT_Criterion = "Sat-0.5"
            FRONT_Delta = 0.1
            _thermalExpansionCoefficient = DEFAULT_THERMAL_EXPANSION
            _temperatureAtMaxDensity = DEFAULT_TEMPERATURE_AT_MAX_DENSITY
            _surfaceSuctionCorrectionFactor = DEFAULT_SURF_SUCTION_CORRECT_FACTOR
            _surfRHsCorrectionMethod = SurfRHsCorrectMethod.SurfSuctionCorrection
        End Sub
        ''' <summary>
        ''' Builds a formula string from variable names. With BIG as the big name, y as the head
        ''' name and a squared type, the normal form is -BIG*(h-y)^2 and the inverted form is
        ''' BIG*(y-h)^2. A linear type drops the ^2 from either form.
        ''' </summary>
        Private Function GetGenericFormula(svDataSource As SYMENIAFrontEndModelSource,
                                           bigVariableName As String,
                                           headVariableName As String,
                                           formulationType As BC_WELL_TUNNEL,
                                           invertFormula As Boolean) As String
            ' An empty head name is replaced by whatever vertical variable name the data source
            ' returns, which is why each public builder makes this argument optional.
            If headVariableName = "" Then
                headVariableName = svDataSource.GetVerticalVariableName()
            End If
            Dim retValue As String

            Dim exponentChar As String = ""
            If formulationType = BC_WELL_TUNNEL.SQUARED Then exponentChar = "^2"
            If invertFormula Then
                retValue = bigVariableName & "*(" & headVariableName & "-h)" & exponentChar
            Else
                retValue = "-" & bigVariableName & "*(h-" & headVariableName & ")" & exponentChar
            End If

            Return retValue
        End Function
        ''' <summary>
        ''' The three public builders differ only in which formulation-type field they pass.
        ''' Changing that field therefore changes the exponent of every formula built afterwards by
        ''' that builder.
        ''' </summary>
        Public Function GetReviewFormula(svDataSource As SYMENIAFrontEndModelSource,
                                         bigVariableName As String,
                                         Optional headVariableName As String = "",
                                         Optional invertFormula As Boolean = False) As String
            Return GetGenericFormula(svDataSource, bigVariableName, headVariableName, ReviewFormulationType, invertFormula)
        End Function

        Public Function GetTunnelFormula(svDataSource As SYMENIAFrontEndModelSource,
                                            bigVariableName As String,
                                            Optional headVariableName As String = "",
                                            Optional invertFormula As Boolean = False) As String
            Return GetGenericFormula(svDataSource, bigVariableName, headVariableName, TunnelFormulationType, invertFormula)
        End Function

        Public Function GetWellFormula(svDataSource As SYMENIAFrontEndModelSource,
                                            bigVariableName As String,
                                            Optional headVariableName As String = "",
                                            Optional invertFormula As Boolean = False) As String
            Return GetGenericFormula(svDataSource, bigVariableName, headVariableName, WellFormulationType, invertFormula)
        End Function

        ''' <summary>
        ''' The fluid material is converted only when the length unit or the time unit differs, so
        ''' identical units leave it untouched. Reading the property here creates a default material
        ''' if none was set.
        ''' </summary>
        Public Sub ConvertUnit(oldUnit As UNIT_TYPE,
                               oldTimeUnit As String,
                               newUnit As UNIT_TYPE,
                               newTimeUnit As String)
            If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
                Me.FluidMaterialProperties.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
            End If
        End Sub

        ''' <summary>
        ''' Runs the fluid material's own validation for its effects. This method returns True in
        ''' every case.
        ''' </summary>
        Public Function Validate() As Boolean
            Me.FluidMaterialProperties.Validate()
            Return True
        End Function
#End Region


#Region "Conversion Properties for Compatibility"
        ''' <summary>
        ''' The getter always returns Nothing, so only the setter matters: it turns formula text
        ''' into ReviewFormulationType. Text containing ^2, such as -BIG*(h-y)^2 from the builders,
        ''' gives SQUARED, and anything else gives LINEAR.
        ''' </summary>
        Public Property REVIEWFORMULATION As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
                If value.Contains("^2") Then
                    ReviewFormulationType = BC_WELL_TUNNEL.SQUARED
                Else
                    ReviewFormulationType = BC_WELL_TUNNEL.LINEAR
                End If

            End Set

        End Property

        ''' <summary>
        ''' Uses the same ^2 test as REVIEWFORMULATION but sets TunnelFormulationType, so
        ''' GetTunnelFormula then follows the imported text.
        ''' </summary>
        Public Property FORMULATION_TUNNEL As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
                If value.Contains("^2") Then
                    TunnelFormulationType = BC_WELL_TUNNEL.SQUARED
                Else
                    TunnelFormulationType = BC_WELL_TUNNEL.LINEAR
                End If

            End Set

        End Property

        ''' <summary>
        ''' Uses the same ^2 test again to set WellFormulationType, which GetWellFormula reads.
        ''' </summary>
        Public Property FORMULATION_WELL As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
                If value.Contains("^2") Then
                    WellFormulationType = BC_WELL_TUNNEL.SQUARED
                Else
                    WellFormulationType = BC_WELL_TUNNEL.LINEAR
                End If
            End Set

        End Property

#End Region


    End Class
End Namespace
