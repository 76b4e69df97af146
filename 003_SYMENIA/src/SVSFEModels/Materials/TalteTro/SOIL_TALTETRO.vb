' Stores the soil parameters used by the pile model: basic weight and Poisson ratio, settlement
' moduli, vertical-equilibrium and bearing coefficients, cohesive and cohesionless strength
' values, lateral subgrade inputs and non-linear lateral coefficients. All are plain properties
' without range checks. Field initialisers give metric defaults, and Initialization reapplies the
' defaults for a chosen unit system. PileSoilHelper turns the nested enums into display labels and
' shows a message box for values it does not recognise.
Imports System.Windows.Forms

Namespace SVSFEModels.Materials.TalteTro
<Serializable()>
Public Class SOIL_TALTETRO
    Implements AcceptsVisitors
    Public Const DefaultPoissonRatio As Double = 0.3
    Public Const DefaultEoed As Double = 10000
    Public Const DefaultEdef As Double = 10000
    Public Const DefaultEs As Double = 20000.0
    Public Const DefaultDispersionAngle As Double = 10.0

    <Serializable()> Public Enum SETTLEMENT_ANALYSIS_TYPE
        EOED = 0
        EDEF
    End Enum

    ''' <summary>
    ''' STANDARD is 0, matching the default uplift mode set by both the field initialiser and
    ''' Initialization.
    ''' </summary>
    <Serializable()> Public Enum UPLIFT_MODE
        STANDARD = 0
        CALC_FROM_POROSITY
    End Enum

    'TalteTro basic Soil properties
    Private _MaterialType As TALTETRO_SOIL_TYPE = TALTETRO_SOIL_TYPE.COHESIONLESS
    ''' <summary>
    ''' The field initialisers hold the metric set: unit weight 20, moduli 10000 and 20000, and
    ''' dispersion angle 10, matching the METRIC branch of Initialization.
    ''' </summary>
    Private _UnitWeight As Double = 20.0
    Private _PoissonRatio As Double = DefaultPoissonRatio
    'Settlement_properties
    Private _SettlementType As SETTLEMENT_ANALYSIS_TYPE = SETTLEMENT_ANALYSIS_TYPE.EOED
    Private _Eoed As Double = DefaultEoed
    Private _Edef As Double = DefaultEdef
    'Vertical Equilibrium properties
    Private _ElasticModulus As Double = DefaultEs
    Private _UpliftCalcMode As UPLIFT_MODE = UPLIFT_MODE.STANDARD
    ''' <summary>
    ''' Backs DispersionAngle, whose name differs from this field's.
    ''' </summary>
    Private _AngleB As Double = DefaultDispersionAngle
    'Bearing Capacity coefficient
    Private _BearingCoef As Double
    Private _BetaP As Double

    ' ====== Cohesive properties ===========
    Private _cohesion As Double
    Private _adhensionFactor As Double
    'Cohesionless properties
    Private _frictionAngle As Double
    Private _skinFriction As Double    'bearing coefficient
    Private _lateralStressCoef As Double 'bearing_coefficient

    ''' <summary>
    ''' CONSTANT is 0 and the other members follow in order, so an unset value reads as CONSTANT,
    ''' which is also the _kh_type initialiser.
    ''' </summary>
    <Serializable()> Public Enum KH_INPUT_TYPE
        CONSTANT = 0
        LINEAR
        C_METHOD
        USER_INPUT
    End Enum

    ' ======= Laterally loaded pile model ============
    Private _kh_type As KH_INPUT_TYPE = KH_INPUT_TYPE.CONSTANT
    Private _kh As Double
    Private _kh_c As Double
    Private _kh_m As Double
    ''' <summary>
    ''' Both lists start as Nothing and are never created in this class, so callers must assign them
    ''' before adding entries.
    ''' </summary>
    Private _kh_depthlst As List(Of Double)
    Private _kh_valuelst As List(Of Double)
    Private _SoilModulusCoef As Double

    ' ======= Non-linear Laterally loaded pile model ============
    Private _a_nonlinear As Double
    Private _b_nonlinear As Double

    ''' <summary>
    ''' Leaves every field at its metric initialiser; call Initialization to switch the defaults to
    ''' another unit system.
    ''' </summary>
    Public Sub New()
        'temporaryly defined in metric unit within this class
        'the real material unit will be defined where the material will be add to geoModle material lilst
    End Sub
    ''' <summary>
    ''' Always resets the material type, settlement type, uplift mode and dispersion angle. The
    ''' unit-dependent values change only for METRIC or IMPERIAL, so any other unit type keeps its
    ''' current values.
    ''' </summary>
    Public Sub Initialization(UnitType As GeneralDEF.UNIT_TYPE)
        MaterialType = TALTETRO_SOIL_TYPE.COHESIONLESS
        SettlementType = SETTLEMENT_ANALYSIS_TYPE.EOED
        UpliftCalcMode = UPLIFT_MODE.STANDARD
        DispersionAngle = DefaultDispersionAngle
        If UnitType = GeneralDEF.UNIT_TYPE.METRIC Then
            UnitWeight = 20.0
            PoissonRatio = DefaultPoissonRatio
            Eoed = 10000
            Edef = 10000
            ElasticModulus = DefaultEs
        ElseIf UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            ' The imperial ElasticModulus is exactly twice the imperial Eoed, keeping the 2:1
            ' ratio of the metric pair 20000 and 10000. Poisson ratio and dispersion angle are the
            ' same in both systems.
            UnitWeight = 127.0
            PoissonRatio = DefaultPoissonRatio
            Eoed = 208850.00228881836
            Edef = 208850.00228881836
            ElasticModulus = 417700.0045776367
        End If

    End Sub
    Public Property UnitWeight() As Double
        Get
            Return _UnitWeight
        End Get
        Set(ByVal value As Double)
            _UnitWeight = value
        End Set
    End Property
    ''' <summary>
    ''' No range check is applied here, unlike in SOIL_SVSEISMIC, so a ratio of 0.5 or a negative
    ''' ratio is stored as given.
    ''' </summary>
    Public Property PoissonRatio() As Double
        Get
            Return _PoissonRatio
        End Get
        Set(ByVal value As Double)
            _PoissonRatio = value
        End Set
    End Property
    Public Property SettlementType() As SETTLEMENT_ANALYSIS_TYPE
        Get
            Return _SettlementType
        End Get
        Set(ByVal value As SETTLEMENT_ANALYSIS_TYPE)
            _SettlementType = value
        End Set
    End Property
    ''' <summary>
    ''' Eoed and Edef are kept side by side; setting one never changes the other, whichever
    ''' SettlementType is selected.
    ''' </summary>
    Public Property Eoed() As Double
        Get
            Return _Eoed
        End Get
        Set(ByVal value As Double)
            _Eoed = value
        End Set
    End Property
    Public Property Edef() As Double
        Get
            Return _Edef
        End Get
        Set(ByVal value As Double)
            _Edef = value
        End Set
    End Property
    Public Property ElasticModulus() As Double
        Get
            Return _ElasticModulus
        End Get
        Set(ByVal value As Double)
            _ElasticModulus = value
        End Set
    End Property
    Public Property UpliftCalcMode() As UPLIFT_MODE
        Get
            Return _UpliftCalcMode
        End Get
        Set(ByVal value As UPLIFT_MODE)
            _UpliftCalcMode = value
        End Set
    End Property
    Public Property DispersionAngle() As Double
        Get
            Return _AngleB
        End Get
        Set(ByVal value As Double)
            _AngleB = value
        End Set
    End Property
    Public Property BearingCoef() As Double
        Get
            Return _BearingCoef
        End Get
        Set(ByVal value As Double)
            _BearingCoef = value
        End Set
    End Property
    Public Property BetaP() As Double
        Get
            Return _BetaP
        End Get
        Set(ByVal value As Double)
            _BetaP = value
        End Set
    End Property
    'cohensive property
    Public Property Cohesion() As Double
        Get
            Return _cohesion
        End Get
        Set(ByVal value As Double)
            _cohesion = value
        End Set
    End Property
    Public Property AdhensionFactor() As Double
        Get
            Return _adhensionFactor
        End Get
        Set(ByVal value As Double)
            _adhensionFactor = value
        End Set
    End Property
    Public Property FrictionAngle() As Double
        Get
            Return _frictionAngle
        End Get
        Set(ByVal value As Double)
            _frictionAngle = value
        End Set
    End Property
    Public Property SkinFriction() As Double
        Get
            Return _skinFriction
        End Get
        Set(ByVal value As Double)
            _skinFriction = value
        End Set
    End Property
    Public Property LateralStressCoef() As Double
        Get
            Return _lateralStressCoef
        End Get
        Set(ByVal value As Double)
            _lateralStressCoef = value
        End Set
    End Property
    Public Property MaterialType() As TALTETRO_SOIL_TYPE
        Get
            Return _MaterialType
        End Get
        Set(ByVal value As TALTETRO_SOIL_TYPE)
            _MaterialType = value
        End Set
    End Property
    ''' <summary>
    ''' Kh_type is stored independently of Kh, Kh_c, Kh_m and the two lists; setting it neither
    ''' clears nor fills any of them.
    ''' </summary>
    Public Property Kh_type() As KH_INPUT_TYPE
        Get
            Return _kh_type
        End Get
        Set(ByVal value As KH_INPUT_TYPE)
            _kh_type = value
        End Set
    End Property
    Public Property Kh() As Double
        Get
            Return _kh
        End Get
        Set(ByVal value As Double)
            _kh = value
        End Set
    End Property
    Public Property Kh_c() As Double
        Get
            Return _kh_c
        End Get
        Set(ByVal value As Double)
            _kh_c = value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the stored list itself, so any change a caller makes to it also changes
    ''' this material.
    ''' </summary>
    Public Property Kh_depthlst() As List(Of Double)
        Get
            Return _kh_depthlst
        End Get
        Set(ByVal value As List(Of Double))
            _kh_depthlst = value
        End Set
    End Property
    Public Property Kh_valuelst() As List(Of Double)
        Get
            Return _kh_valuelst
        End Get
        Set(ByVal value As List(Of Double))
            _kh_valuelst = value
        End Set
    End Property
    Public Property SoilModulusCoef() As Double
        Get
            Return _SoilModulusCoef
        End Get
        Set(ByVal value As Double)
            _SoilModulusCoef = value
        End Set
    End Property
    Public Property Kh_m() As Double
        Get
            Return _kh_m
        End Get
        Set(ByVal value As Double)
            _kh_m = value
        End Set
    End Property
    Public Property A_nonlinear() As Double
        Get
            Return _a_nonlinear
        End Get
        Set(ByVal value As Double)
            _a_nonlinear = value
        End Set
    End Property
    Public Property B_nonlinear() As Double
        Get
            Return _b_nonlinear
        End Get
        Set(ByVal value As Double)
            _b_nonlinear = value
        End Set
    End Property
#Region "Accept Visitors"
    ''' <summary>
    ''' Double dispatch: the visitor receives this object typed as SOIL_TALTETRO.
    ''' </summary>
    Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
        visitor.Visit(Me)
    End Sub
#End Region
End Class

''' <summary>
''' Each lookup returns a fixed English label for a known enum value. An unrecognised value shows a
''' modal error box and then returns an empty string, so callers must handle "" after the dialog
''' closes.
''' </summary>
Public Class PileSoilHelper
    Public Shared Function GetPileSoilTypeName(theID As TALTETRO_SOIL_TYPE) As String
        Select Case theID
            Case TALTETRO_SOIL_TYPE.COHESIONLESS
                Return "Cohensionless"
            Case TALTETRO_SOIL_TYPE.COHESIVE
                Return "Cohensive"
            Case Else
                MessageBox.Show("WrongModelTypeID", "GetPileSoilTypeName",
                         MessageBoxButtons.OK,
                         MessageBoxIcon.Error)
                Return ""
        End Select
    End Function
    Public Shared Function GetSettlementAnalysisName(theID As SOIL_TALTETRO.SETTLEMENT_ANALYSIS_TYPE) As String
        Select Case theID
            Case SOIL_TALTETRO.SETTLEMENT_ANALYSIS_TYPE.EOED
                Return "Oedometric Modulus"
            Case SOIL_TALTETRO.SETTLEMENT_ANALYSIS_TYPE.EDEF
                Return "Deformation Modulus"
            Case Else
                MessageBox.Show("WrongModelTypeID", "GetSettlementAnalysisName",
                         MessageBoxButtons.OK,
                         MessageBoxIcon.Error)
                Return ""
        End Select
    End Function
    Public Shared Function GetUpliftModelName(theID As SOIL_TALTETRO.UPLIFT_MODE) As String
        Select Case theID
            Case SOIL_TALTETRO.UPLIFT_MODE.STANDARD
                Return "Standard"
            Case SOIL_TALTETRO.UPLIFT_MODE.CALC_FROM_POROSITY
                Return "From Porosity"
            Case Else
                MessageBox.Show("WrongModelTypeID", "GetUpliftModelName",
                         MessageBoxButtons.OK,
                         MessageBoxIcon.Error)
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Covers all four KH_INPUT_TYPE members in declaration order.
    ''' </summary>
    Public Shared Function GetKHSourceName(theID As SOIL_TALTETRO.KH_INPUT_TYPE) As String
        Select Case theID
            Case SOIL_TALTETRO.KH_INPUT_TYPE.CONSTANT
                Return "Constant"
            Case SOIL_TALTETRO.KH_INPUT_TYPE.LINEAR
                Return "Linear"
            Case SOIL_TALTETRO.KH_INPUT_TYPE.C_METHOD
                Return "C Method"
            Case SOIL_TALTETRO.KH_INPUT_TYPE.USER_INPUT
                Return "User Input"
            Case Else
                MessageBox.Show("WrongModelTypeID", "GetUpliftModelName",
                         MessageBoxButtons.OK,
                         MessageBoxIcon.Error)
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' The source argument is not read; both soil types are always offered, cohesive first.
    ''' </summary>
    Public Shared Function MaterialTypesAvailable(svDataSource As SYMENIAPileModelSource) As List(Of TALTETRO_SOIL_TYPE)
        Return New List(Of TALTETRO_SOIL_TYPE)() From {TALTETRO_SOIL_TYPE.COHESIVE, TALTETRO_SOIL_TYPE.COHESIONLESS}
    End Function
End Class
End Namespace
