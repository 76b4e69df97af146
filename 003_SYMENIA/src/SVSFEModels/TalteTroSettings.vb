' Collects the calculation options for a pile analysis: pile orientation, vertical and horizontal
' bearing methods, load-settlement curve type and pile technology. It also holds the numeric
' parameters H, eB and CriticalDepth, an optional water table level, and three parameters for the
' non-linear case. The constructor sets defaults for the option fields, while the water-table
' fields and the three non-linear parameters keep their declared values. Shared name functions map
' each option enum to its display text. Each shows a modal error box and returns an empty string
' for a value outside its cases. Clone copies the whole settings object through the shared
' utility.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities


Namespace SVSFEModels
    <Serializable>
    Public Class TalteTroSettings
        Implements ICloneable

        Sub New()
            Initialize()
        End Sub

        ''' <summary>
        ''' Gives each option a named default: vertical pile, elastic subsoil, effective stress,
        ''' linear floating curve and bored technology. Without this, most option fields would hold
        ''' 0, which is not a member of their enums.
        ''' </summary>
        Private Sub Initialize()
            PileType = PILE_TYPE.VERTICAL
            _horizontal_bearing_method = HORIZONTAL_BEARING_METHOD.ELASTIC_SUBSOIL
            _vertical_bearing_method = VERTICAL_BEARING_METHOD.EFFECTIVE_STRESS
            _load_settlement_curve = LOAD_SETTLEMENT_CURVE.LINEAR_FLOATING
            _H = 0
            _eB = 0.000001
            _PileTechnology = PILE_TECHNOLOGY.BORED
            _criticalDepth = 100
        End Sub

        ''' <summary>
        ''' ICloneable fixes the return type as Object, so callers must cast the result back to
        ''' TalteTroSettings.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return CType(SYMENIAUtilities.Miscelllaneous.CloneObject(Me), TalteTroSettings)
        End Function

        ''' <summary>
        ''' A Dim at class level declares a private field. PILE_TYPE starts at 0, so this field
        ''' would read VERTICAL even without Initialize.
        ''' </summary>
        Dim _pileType As PILE_TYPE

        Private _horizontal_bearing_method As HORIZONTAL_BEARING_METHOD
        Private _vertical_bearing_method As VERTICAL_BEARING_METHOD
        Private _load_settlement_curve As LOAD_SETTLEMENT_CURVE
        Private _H As Double
        Private _eB As Double
        Private _PileTechnology As PILE_TECHNOLOGY
        Private _criticalDepth As Double

        ''' <summary>
        ''' The property setters store any value without checks. An integer cast to an enum value
        ''' outside its members is kept and only surfaces when a name function is called.
        ''' </summary>
        Public Property VerticalBearingMethod() As VERTICAL_BEARING_METHOD
            Get
                Return _vertical_bearing_method
            End Get
            Set(value As VERTICAL_BEARING_METHOD)
                _vertical_bearing_method = value
            End Set
        End Property

        Public Property LoadSettlementCurve() As LOAD_SETTLEMENT_CURVE
            Get
                Return _load_settlement_curve
            End Get
            Set(value As LOAD_SETTLEMENT_CURVE)
                _load_settlement_curve = value
            End Set
        End Property

        Public Property PileTechnology() As PILE_TECHNOLOGY
            Get
                Return _PileTechnology
            End Get
            Set(value As PILE_TECHNOLOGY)
                _PileTechnology = value
            End Set
        End Property

        Public Property H() As Double
            Get
                Return _H
            End Get
            Set(value As Double)
                _H = value
            End Set
        End Property

        Public Property eB() As Double
            Get
                Return _eB
            End Get
            Set(value As Double)
                _eB = value
            End Set
        End Property

        Public Property CriticalDepth() As Double
            Get
                Return _criticalDepth
            End Get
            Set(value As Double)
                _criticalDepth = value
            End Set
        End Property

        ''' <summary>
        ''' The water table is off by default, with level 0. Nothing in this class links WaterTable
        ''' to EnableWaterTable, so a level can be stored while the table is disabled.
        ''' </summary>
        Private _enableWaterTable As Boolean = False

        Public Property EnableWaterTable() As Boolean
            Get
                Return _enableWaterTable
            End Get
            Set(value As Boolean)
                _enableWaterTable = value
            End Set
        End Property

        Private _WaterTable As Double = 0.0

        Public Property WaterTable() As Double
            Get
                Return _WaterTable
            End Get
            Set(value As Double)
                _WaterTable = value
            End Set
        End Property

        Public Property PileType() As PILE_TYPE
            Get
                Return _pileType
            End Get
            Set(ByVal value As PILE_TYPE)
                _pileType = value
            End Set
        End Property

        Public Property HorizontalBearingMethod() As HORIZONTAL_BEARING_METHOD
            Get
                Return _horizontal_bearing_method
            End Get
            Set(ByVal value As HORIZONTAL_BEARING_METHOD)
                _horizontal_bearing_method = value
            End Set
        End Property

        ''' <summary>
        ''' M2_nonlinear, E_nonlinear and F_nonlinear are not set in Initialize and start at 0.
        ''' Their backing fields are declared after the properties, which VB allows.
        ''' </summary>
        Public Property M2_nonlinear As Double
            Get
                Return _m2_nonlinear
            End Get
            Set(value As Double)
                _m2_nonlinear = value
            End Set
        End Property

        Public Property E_nonlinear As Double
            Get
                Return _e_nonlinear
            End Get
            Set(value As Double)
                _e_nonlinear = value
            End Set
        End Property

        Public Property F_nonlinear As Double
            Get
                Return _f_nonlinear
            End Get
            Set(value As Double)
                _f_nonlinear = value
            End Set
        End Property

        Private _m2_nonlinear As Double
        Private _e_nonlinear As Double
        Private _f_nonlinear As Double

        ''' <summary>
        ''' Returns Vertical or Horizontal. For any other value, it shows the WrongTechnologyName
        ''' error box titled GetPileType and returns an empty string.
        ''' </summary>
        Public Shared Function GetPileType(ByVal theID As PILE_TYPE) As String
            Dim theCurveName As String
            Select Case (theID)
                Case PILE_TYPE.VERTICAL
                    theCurveName = "Vertical"
                Case PILE_TYPE.HORIZONTAL
                    theCurveName = "Horizontal"
                Case Else
                    MessageBox.Show("WrongTechnologyName", "GetPileType", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    theCurveName = ""
            End Select
            Return theCurveName
        End Function

        ''' <summary>
        ''' Maps each technology to its display label. An unknown value shows the
        ''' WrongTechnologyName box titled GetTechnologyName and yields an empty string.
        ''' </summary>
        Public Shared Function GetTechnologyName(ByVal theID As PILE_TECHNOLOGY) As String
            Dim theCurveName As String
            Select Case (theID)
                Case PILE_TECHNOLOGY.BORED
                    theCurveName = "Bored Pile"
                Case PILE_TECHNOLOGY.DRIVEN
                    theCurveName = "Driven Pile"
                Case PILE_TECHNOLOGY.CFA
                    theCurveName = "CFA Pile"
                Case Else
                    MessageBox.Show("WrongTechnologyName", "GetTechnologyName", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    theCurveName = ""
            End Select
            Return theCurveName
        End Function

        ''' <summary>
        ''' The two linear options share one label pattern and differ only in Floating and
        ''' EndBearing. For an unknown value, the WrongSettlementCurve box appears before the empty
        ''' string is returned.
        ''' </summary>
        Public Shared Function GetSettlementCurve(ByVal theID As LOAD_SETTLEMENT_CURVE) As String
            Dim theCurveName As String
            Select Case (theID)
                Case LOAD_SETTLEMENT_CURVE.LINEAR_FLOATING
                    theCurveName = "Linear (Poulos) Floating Pile"
                Case LOAD_SETTLEMENT_CURVE.LINEAR_ENDBEARING
                    theCurveName = "Linear (Poulos) EndBearing Pile"
                Case LOAD_SETTLEMENT_CURVE.NONLINEAR
                    theCurveName = "Non-Linear Pile"
                Case Else
                    MessageBox.Show("WrongSettlementCurve", "GetSettlementCurve", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    theCurveName = ""
            End Select
            Return theCurveName
        End Function

        ''' <summary>
        ''' Unknown values show the WrongMethodID box titled GetMethodName. GetHorizontalMethodName
        ''' uses the same box and title, so the title alone does not tell which list failed.
        ''' </summary>
        Public Shared Function GetVerticalMethodName(ByVal theID As VERTICAL_BEARING_METHOD) As String
            Dim theMethodName As String
            Select Case (theID)
                Case VERTICAL_BEARING_METHOD.EFFECTIVE_STRESS
                    theMethodName = "Effective Stress"
                Case VERTICAL_BEARING_METHOD.TOMLINSON
                    theMethodName = "Tomlinson"
                Case VERTICAL_BEARING_METHOD.NAVFAC
                    theMethodName = "NAVFAC DM 7.2"
                Case Else
                    MessageBox.Show("WrongMethodID", "GetMethodName", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    theMethodName = ""
            End Select
            Return theMethodName
        End Function

        ''' <summary>
        ''' Covers only ELASTIC_SUBSOIL and BROMS, so a value cast from 0 or 3 ends in the error
        ''' box.
        ''' </summary>
        Public Shared Function GetHorizontalMethodName(ByVal theID As HORIZONTAL_BEARING_METHOD) As String
            Dim theMethodName As String
            Select Case (theID)
                Case HORIZONTAL_BEARING_METHOD.ELASTIC_SUBSOIL
                    theMethodName = "Elastic Subsoil"
                Case HORIZONTAL_BEARING_METHOD.BROMS
                    theMethodName = "Broms"
                Case Else
                    MessageBox.Show("WrongMethodID", "GetMethodName", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    theMethodName = ""
            End Select
            Return theMethodName
        End Function

        ''' <summary>
        ''' PILE_TYPE is the only option enum here that starts at 0. The bearing method, curve and
        ''' technology enums start at 1, so their zero value is never a named member.
        ''' </summary>
        <Serializable>
        Public Enum PILE_TYPE
            VERTICAL = 0
            HORIZONTAL = 1
        End Enum

        <Serializable>
        Public Enum VERTICAL_BEARING_METHOD
            EFFECTIVE_STRESS = 1
            TOMLINSON = 2
            NAVFAC = 3
        End Enum

        <Serializable>
        Public Enum HORIZONTAL_BEARING_METHOD
            ELASTIC_SUBSOIL = 1
            BROMS = 2
        End Enum

        <Serializable>
        Public Enum LOAD_SETTLEMENT_CURVE
            LINEAR_FLOATING = 1
            LINEAR_ENDBEARING = 2
            NONLINEAR = 3
        End Enum

        <Serializable>
        Public Enum PILE_TECHNOLOGY
            BORED = 1
            DRIVEN = 2
            CFA = 3
        End Enum
    End Class

End Namespace
