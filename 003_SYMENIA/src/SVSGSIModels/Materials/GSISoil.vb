' Holds one soil material's parameters for seepage, stress, slope-strength and thermal settings as
' a mutable bag of properties with no cross-property checks. Most properties simply store and
' return a backing field, but SatVWC and the strength group from unitWeight through
' StrengthFunction fill in a default on read and write it back, so reading one of them changes the
' object. The constructor fills the Hydraulic and Thermal index arrays with -1. Several scalars
' also start at -1, while others start as Nothing, 0.0 or 1.0, so each property's unset state has
' to be checked separately.
Namespace SVSGSIModels.Materials
Public Class GSISoil
    ''' <summary>
    ''' Field initialisers run before this body, so the zero-filled arrays created at the _hydraulic
    ''' and _thermal declarations are replaced at once. After New, Hydraulic is {-1, -1} and Thermal
    ''' is {-1, -1, -1}, and both go through the property setters.
    ''' </summary>
    Public Sub New()
        Hydraulic = New Integer() {-1, -1}
        Thermal = New Integer() {-1, -1, -1}
    End Sub

    Private _id As Integer
    Public Property ID() As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            _id = value
        End Set
    End Property
    Private _color As Color
    Public Property Color() As Color
        Get
            Return _color
        End Get
        Set(value As Color)
            _color = value
        End Set
    End Property

    Private _name As String
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property

    ''' <summary>
    ''' This field backs SeepModel, not SigmaModel, which sits right below it; SigmaModel reads and
    ''' writes _sigmaModel, declared further down. VB lets a member use a field declared later in
    ''' the class, so the pairing works despite the order.
    ''' </summary>
    Private _seepModel As SVSFEModels.Materials.SVFlux.SEEP_MATERIAL_TYPE
    Public Property SigmaModel() As SVSFEModels.Materials.SVSolid.MODEL_THEORY
        Get
            Return _sigmaModel
        End Get
        Set(value As SVSFEModels.Materials.SVSolid.MODEL_THEORY)
            _sigmaModel = value
        End Set
    End Property
    Private _sigmaModel As SVSFEModels.Materials.SVSolid.MODEL_THEORY
    Public Property SeepModel() As SVSFEModels.Materials.SVFlux.SEEP_MATERIAL_TYPE
        Get
            Return _seepModel
        End Get
        Set(ByVal value As SVSFEModels.Materials.SVFlux.SEEP_MATERIAL_TYPE)
            _seepModel = value
        End Set
    End Property

    Private _slopeModel As SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX
    Public Property SlopeModel() As SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX
        Get
            Return _slopeModel
        End Get
        Set(ByVal value As SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX)
            _slopeModel = value
        End Set
    End Property
    Private _tempModel As String
    Public Property TempModel() As String
        Get
            Return _tempModel
        End Get
        Set(value As String)
            _tempModel = value
        End Set
    End Property
    Private _stressStrain As Double
    Public Property StressStrain() As Double
        Get
            Return _stressStrain
        End Get
        Set(value As Double)
            _stressStrain = value
        End Set
    End Property
    ''' <summary>
    ''' New Integer(1) {} gives an upper bound of 1, so two elements, both zero. The constructor
    ''' replaces this array at once.
    ''' </summary>
    Private _hydraulic As Integer() = New Integer(1) {}

    ''' <summary>
    ''' The getter hands out the stored array itself, so a caller that changes an element changes
    ''' this soil. The setter keeps the caller's array as given, with no length check and no
    ''' rejection of Nothing, so later code cannot assume two elements.
    ''' </summary>
    Public Property Hydraulic() As Integer()
        Get
            Return _hydraulic
        End Get
        Set(ByVal value As Integer())
            _hydraulic = value
        End Set
    End Property
    ''' <summary>
    ''' Starts at -1, the same starting value the constructor gives each Hydraulic and Thermal slot.
    ''' </summary>
    Private _air As Integer = -1
    Public Property Air() As Integer
        Get
            Return _air
        End Get
        Set(ByVal value As Integer)
            _air = value
        End Set
    End Property
    ''' <summary>
    ''' Upper bound 2 gives three zero elements, again overwritten by the constructor's three -1
    ''' values.
    ''' </summary>
    Private _thermal As Integer() = New Integer(2) {}

    Public Property Thermal() As Integer()
        Get
            Return _thermal
        End Get
        Set(value As Integer())
            _thermal = value
        End Set
    End Property
    ''' <summary>
    ''' Like the other GSISoilFn properties, this starts as Nothing and is never created here, so
    ''' callers must check for Nothing before using it.
    ''' </summary>
    Private _hydKFn As GSISoilFn
    Public Property HydKFn() As GSISoilFn
        Get
            Return _hydKFn
        End Get
        Set(ByVal value As GSISoilFn)
            _hydKFn = value
        End Set
    End Property
    Private _hydVolWCFN As GSISoilFn
    Public Property HydVolWCFn() As GSISoilFn
        Get
            Return _hydVolWCFN
        End Get
        Set(ByVal value As GSISoilFn)
            _hydVolWCFN = value
        End Set
    End Property
    Private _airKFn As GSISoilFn
    Public Property AirKFn() As GSISoilFn
        Get
            Return _airKFn
        End Get
        Set(ByVal value As GSISoilFn)
            _airKFn = value
        End Set
    End Property
    Private _mv As Double
    Public Property MV() As Double
        Get
            Return _mv
        End Get
        Set(ByVal value As Double)
            _mv = value
        End Set
    End Property
    ''' <summary>
    ''' Starts at 0.0, unlike DryDensity and LongDisp below, which start at -1.0.
    ''' </summary>
    Private _hdyKSat As Double = 0.0
    Public Property HdyKSat() As Double
        Get
            Return _hdyKSat
        End Get
        Set(ByVal value As Double)
            _hdyKSat = value
        End Set
    End Property
    ''' <summary>
    ''' LongDisp starts at -1.0 while TransDisp starts at 1.0, so the two dispersion values do not
    ''' share a starting value.
    ''' </summary>
    Private _longDisp As Double = -1.0
    Public Property LongDisp() As Double
        Get
            Return _longDisp
        End Get
        Set(ByVal value As Double)
            _longDisp = value
        End Set
    End Property
    Private _transDisp As Double = 1.0
    Public Property TransDisp() As Double
        Get
            Return _transDisp
        End Get
        Set(ByVal value As Double)
            _transDisp = value
        End Set
    End Property
    Private _dryDensity As Double = -1.0
    Public Property DryDensity() As Double
        Get
            Return _dryDensity
        End Get
        Set(ByVal value As Double)
            _dryDensity = value
        End Set
    End Property
    Private _decayHalfLife As Double
    Public Property DecayHalfLife() As Double
        Get
            Return _decayHalfLife
        End Get
        Set(ByVal value As Double)
            _decayHalfLife = value
        End Set
    End Property
    ''' <summary>
    ''' The nullable thermal values from here to FrozenSpecHeat return Nothing until set, because
    ''' their getters have no default, unlike the strength properties further down.
    ''' </summary>
    Private _kUnfrozen As Double?
    Public Property KUnfrozen() As Double?
        Get
            Return _kUnfrozen
        End Get
        Set(ByVal value As Double?)
            _kUnfrozen = value
        End Set
    End Property
    Private _kFrozen As Double?
    Public Property KFrozen() As Double?
        Get
            Return _kFrozen
        End Get
        Set(ByVal value As Double?)
            _kFrozen = value
        End Set
    End Property
    Private _unfrozenSpecHeat As Double?
    Public Property UnfrozenSpecHeat() As Double?
        Get
            Return _unfrozenSpecHeat
        End Get
        Set(ByVal value As Double?)
            _unfrozenSpecHeat = value
        End Set
    End Property
    Private _frozenSpecHeat As Double?
    Public Property FrozenSpecHeat() As Double?
        Get
            Return _frozenSpecHeat
        End Get
        Set(ByVal value As Double?)
            _frozenSpecHeat = value
        End Set
    End Property
    ''' <summary>
    ''' This integer and the KFnTemp object below are stored separately; nothing in this class keeps
    ''' them consistent with each other.
    ''' </summary>
    Private _kFnTempNum As Integer = -1
    Public Property KFnTempNum() As Integer
        Get
            Return _kFnTempNum
        End Get
        Set(ByVal value As Integer)
            _kFnTempNum = value
        End Set
    End Property
    Private _kFnTemp As GSISoilFn
    Public Property KFnTemp() As GSISoilFn
        Get
            Return _kFnTemp
        End Get
        Set(ByVal value As GSISoilFn)
            _kFnTemp = value
        End Set
    End Property
    ''' <summary>
    ''' KRatio starts at 1.0 and KDirection at 0.0, so an untouched soil has a ratio of one and a
    ''' direction of zero.
    ''' </summary>
    Private _kRatio As Double = 1.0
    Public Property KRatio() As Double
        Get
            Return _kRatio
        End Get
        Set(ByVal value As Double)
            _kRatio = value
        End Set
    End Property
    Private _kDirection As Double = 0.0
    Public Property KDirection() As Double
        Get
            Return _kDirection
        End Get
        Set(ByVal value As Double)
            _kDirection = value
        End Set
    End Property
    Private _satVWC As Double?
    Public Property SatVWC() As Double?
        Get
            ' The getter replaces both a missing value and any negative value with 0.35 and stores
            ' it. For example, after SatVWC = -0.1 a read returns 0.35 and the field now holds
            ' 0.35. A value of 0 is kept, and no read returns Nothing.
            If (Not _satVWC.HasValue) OrElse _satVWC.Value < 0 Then
                _satVWC = 0.35
            End If
            Return _satVWC
        End Get
        Set(ByVal value As Double?)
            _satVWC = value
        End Set
    End Property
    Private _unitWeight As Double?
    Public Property unitWeight() As Double?
        Get
            ' Only a missing value becomes 0.0 here; a negative weight is returned as set, unlike
            ' the negative check in SatVWC. After the first read, a never-set value looks the same
            ' as an explicit zero.
            If (Not _unitWeight.HasValue) Then
                _unitWeight = 0.0
            End If
            Return _unitWeight
        End Get
        Set(ByVal value As Double?)
            _unitWeight = value
        End Set
    End Property
    Private _Cohesion As Double?
    ''' <summary>
    ''' The property name is spelled Cohension while its field is _Cohesion; callers must use the
    ''' property name as written. From here through StrengthFunction, each getter turns Nothing into
    ''' 0.0 and stores it.
    ''' </summary>
    Public Property Cohension() As Double?
        Get
            If (Not _Cohesion.HasValue) Then
                _Cohesion = 0.0
            End If
            Return _Cohesion
        End Get
        Set(ByVal value As Double?)
            _Cohesion = value
        End Set
    End Property
    Private _phi As Double?
    Public Property phi() As Double?
        Get
            ' Same lazy default: if phi was never set, the first read stores 0.0, so a later
            ' HasValue check on the property is always True.
            If (Not _phi.HasValue) Then
                _phi = 0.0
            End If
            Return _phi
        End Get
        Set(ByVal value As Double?)
            _phi = value
        End Set
    End Property
    Private _Cohesion1 As Double?
    Public Property Cohesion1() As Double?
        Get
            ' Cohesion1 and Cohesion2 follow the same pattern, so neither getter returns Nothing.
            If (Not _Cohesion1.HasValue) Then
                _Cohesion1 = 0.0
            End If
            Return _Cohesion1
        End Get
        Set(ByVal value As Double?)
            _Cohesion1 = value
        End Set
    End Property
    Private _Cohesion2 As Double?
    Public Property Cohesion2() As Double?
        Get
            If (Not _Cohesion2.HasValue) Then
                _Cohesion2 = 0.0
            End If
            Return _Cohesion2
        End Get
        Set(ByVal value As Double?)
            _Cohesion2 = value
        End Set
    End Property
    Private _FrictionAngle1 As Double?
    Public Property FrictionAngle1() As Double?
        Get
            ' FrictionAngle1 and FrictionAngle2 also store 0.0 on their first unset read.
            If (Not _FrictionAngle1.HasValue) Then
                _FrictionAngle1 = 0.0
            End If
            Return _FrictionAngle1
        End Get
        Set(ByVal value As Double?)
            _FrictionAngle1 = value
        End Set
    End Property
    Private _FrictionAngle2 As Double?
    Public Property FrictionAngle2() As Double?
        Get
            If (Not _FrictionAngle2.HasValue) Then
                _FrictionAngle2 = 0.0
            End If
            Return _FrictionAngle2
        End Get
        Set(ByVal value As Double?)
            _FrictionAngle2 = value
        End Set
    End Property
    Private _Angle As Double?
    Public Property Angle() As Double?
        Get
            ' Angle gets the same 0.0 default on read.
            If (Not _Angle.HasValue) Then
                _Angle = 0.0
            End If
            Return _Angle
        End Get
        Set(ByVal value As Double?)
            _Angle = value
        End Set
    End Property
    Private _minStrength As Double?
    Public Property MinStrength() As Double?
        Get
            ' MinStrength gets the same 0.0 default on read.
            If (Not _minStrength.HasValue) Then
                _minStrength = 0.0
            End If
            Return _minStrength
        End Get
        Set(ByVal value As Double?)
            _minStrength = value
        End Set
    End Property
    Private _tauSigmaRatio As Double?
    Public Property TauSigmaRatio() As Double?
        Get
            ' TauSigmaRatio gets the same 0.0 default on read.
            If (Not _tauSigmaRatio.HasValue) Then
                _tauSigmaRatio = 0.0
            End If
            Return _tauSigmaRatio
        End Get
        Set(ByVal value As Double?)
            _tauSigmaRatio = value
        End Set
    End Property
    Private _StrengthFunction As Double?
    Public Property StrengthFunction() As Double?
        Get
            ' StrengthFunction is a nullable Double, not a GSISoilFn, and like the values above it
            ' becomes 0.0 on its first unset read.
            If (Not _StrengthFunction.HasValue) Then
                _StrengthFunction = 0.0
            End If
            Return _StrengthFunction
        End Get
        Set(ByVal value As Double?)
            _StrengthFunction = value
        End Set
    End Property
    ''' <summary>
    ''' From YoungModulus through RF the getters have no default, so these return Nothing until set
    ''' and callers must check HasValue before using Value.
    ''' </summary>
    Private _YoungModulus As Double?
    Public Property YoungModulus() As Double?
        Get
            Return _YoungModulus
        End Get
        Set(ByVal value As Double?)
            _YoungModulus = value
        End Set
    End Property
    Private _PoissonRatio As Double?
    Public Property PoissonRatio() As Double?
        Get
            Return _PoissonRatio
        End Get
        Set(ByVal value As Double?)
            _PoissonRatio = value
        End Set
    End Property
    Private _GravityLoad As Double?
    Public Property GravityLoad() As Double?
        Get
            Return _GravityLoad
        End Get
        Set(ByVal value As Double?)
            _GravityLoad = value
        End Set
    End Property
    Private _YoungsPrimeModulus As Double?
    Public Property YoungsPrimeModulus() As Double?
        Get
            Return _YoungsPrimeModulus
        End Get
        Set(ByVal value As Double?)
            _YoungsPrimeModulus = value
        End Set
    End Property
    Private _EffectivePoissonsRatio As Double?
    Public Property EffectivePoissonsRatio() As Double?
        Get
            Return _EffectivePoissonsRatio
        End Get
        Set(ByVal value As Double?)
            _EffectivePoissonsRatio = value
        End Set
    End Property
    ''' <summary>
    ''' InitPWP follows the same rule and returns Nothing until a caller sets it.
    ''' </summary>
    Private _InitPWP As Double?
    Public Property InitPWP() As Double?
        Get
            Return _InitPWP
        End Get
        Set(ByVal value As Double?)
            _InitPWP = value
        End Set
    End Property
    ''' <summary>
    ''' RF is stored and returned unchanged, including Nothing.
    ''' </summary>
    Private _RF As Double?
    Public Property RF() As Double?
        Get
            Return _RF
        End Get
        Set(ByVal value As Double?)
            _RF = value
        End Set
    End Property
End Class
End Namespace
