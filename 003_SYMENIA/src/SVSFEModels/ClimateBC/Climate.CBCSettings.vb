' Holds the settings of one climate boundary condition and moves groups of them to and from
' container objects. Each Clone method builds a container from the current fields, and the
' matching Set method writes a container's values back. Several properties check or normalise what
' they are given, and the sub-objects (convection, radiation, snow cover, crust, thermosyphon) are
' created on first read. Precipitation is read record by record through ReadSingleFBCTableRecord
' into parallel time and flux lists, which become PrecipitationEvent objects; the min, max and
' total helpers re-read the whole table on every call. CBCIndex must be set before ConvectionBC or
' RadiationBC is first read, because creating them reads the index.
Imports Microsoft.VisualBasic.FileIO
Imports System.Linq
Imports NLOG_API = NLog
Imports System.Windows.Forms
Imports SYMENIA.SVSFEModels.ClimateBC
Imports SYMENIA.SVSFEModels.ClimateBC.Snow
Imports SYMENIA.SVSFEModels.Result
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.SLOPEModel
Imports SYMENIA.SVSFEModels.Boundary
Namespace SVSFEModels.ClimateBC

Partial Public Class Climate
    Partial Public Class CBC


        ''' <summary>
        ''' Copies every evapotranspiration setting from the container field by field. The five EBC
        ''' data lists are assigned by reference, so this instance and the container share the same
        ''' ArrayList objects afterwards.
        ''' </summary>
        Public Sub SetET(et As ETContainer)
            Me.IncludeET = et.IncludeET
            Me.LAIFunctionType = et.LAIFunctionType
            Me.LAIType = et.LAIType
            Me.StartET = et.StartET
            Me.EndET = et.EndET
            Me.IntervalET = et.IntervalET
            Me.LAIExpression = et.LAIExpression
            Me.LAIConstant = et.LAIConstant
            Me.IncludeDeadLAI = et.IncludeDeadLAI
            Me.DeadLAIFunctionType = et.DeadLAIFunctionType
            Me.DeadLAIExpression = et.DeadLAIExpression
            Me.PLFType = et.PLFType
            Me.WiltingPoint = et.WiltingPoint
            Me.LimitingPoint = et.LimitingPoint
            Me.PLFExpression = et.PLFExpression
            Me.PLFConstant = et.PLFConstant
            Me.RootDepthMethod = et.RootDepthMethod
            Me.RootDepthType = et.RootDepthType
            Me.RootDepthExpression = et.RootDepthExpression
            Me.RootDepthConstant = et.RootDepthConstant
            ' Root-top type and expression are written to the backing fields, so the fallbacks in
            ' the RootTopType and RootTopExpression setters do not run here. The RootTopType
            ' getter still turns an unknown type into constant when it is read.
            Me._RootTopType = et.RootTopType
            Me._RootTopExpression = et.RootTopExpression
            Me.RootTopConstant = et.RootTopConstant
            Me.EBCDeadLAIDataList = et.EBCDeadLAIDataList
            Me.EBCLAIDataList = et.EBCLAIDataList
            Me.EBCPLFDataList = et.EBCPLFDataList
            Me.EBCRootDepthDataList = et.EBCRootDepthDataList
            Me.EBCRootTopDataList = et.EBCRootTopDataList
            Me.RepeatEBCLAIData = et.RepeatEBCLAIData
            Me.RepeatRootDepthData = et.RepeatRootDepthData
            Me.RepeatRootTopData = et.RepeatRootTopData
        End Sub
        ''' <summary>
        ''' Builds a new option set on each call, pairing each of the three limit modes with its
        ''' text key in a fixed order: none, larger-than, smaller-than.
        ''' </summary>
        Public Shared Function GetNFactorLimitOptions() As SVOptions(Of NFACTORLIMIT_LIST)
            Dim lvWhatToPlotOptions As New SVOptions(Of NFACTORLIMIT_LIST)() From
                {
                {NFACTORLIMIT_LIST.NONE, "TR_None"},
                {NFACTORLIMIT_LIST.LARGER_THAN, "TR_NFactorLimitLargerThan"},
                {NFACTORLIMIT_LIST.SMALLER_THAN, "TR_NFactorLimitSmallerThan"}
                        }
            Return lvWhatToPlotOptions
        End Function
        ''' <summary>
        ''' Starts at NONE, so no n-factor limit applies until one is chosen.
        ''' </summary>
        Private _NFACTOR_LIMIT As NFACTORLIMIT_LIST = NFACTORLIMIT_LIST.NONE
        Public Property NFACTOR_LIMIT As NFACTORLIMIT_LIST
            Get
                Return _NFACTOR_LIMIT
            End Get
            Set(ByVal Value As NFACTORLIMIT_LIST)
                _NFACTOR_LIMIT = Value
            End Set
        End Property

        Public Property NFACTOR_AIR_TRIGGER_VALUE As Single
            Get
                Return _NFACTOR_AIR_TRIGGER_VALUE
            End Get
            Set(ByVal Value As Single)
                _NFACTOR_AIR_TRIGGER_VALUE = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts at default_NFactor_Trans_Width. CloneNFactor and SetNFactor carry it between
        ''' instances together with the limit mode and the air trigger value.
        ''' </summary>
        Private _NFACTOR_TRANS_WIDTH As Single = default_NFactor_Trans_Width
        Public Property NFACTOR_TRANS_WIDTH As Single
            Get
                Return _NFACTOR_TRANS_WIDTH
            End Get
            Set(ByVal Value As Single)
                _NFACTOR_TRANS_WIDTH = Value
            End Set
        End Property



        ''' <summary>
        ''' Takes a snapshot of all n-factor settings, including the limit mode, air trigger value
        ''' and transition width, so that SetNFactor can later restore them.
        ''' </summary>
        Public Function CloneNFactor() As NFactorContainer

            Dim lvNFactorContainer As New NFactorContainer()

            lvNFactorContainer.NFactor = Me.NFactor
            lvNFactorContainer.SmoothWeight = Me._smoothWeight
            lvNFactorContainer.NFACTORType = Me._NFACTORType
            lvNFactorContainer.NFactorExpression = Me._NFactorExpression

            ' Nothing is kept as Nothing because the ArrayList copy constructor throws on a null
            ' collection. Otherwise the copy is a new list, so rows added to or removed from the
            ' container's list do not change this instance's list.
            If (Me._NFACTORDataList Is Nothing) Then
                lvNFactorContainer.NFACTORDataList = Nothing
            Else
                lvNFactorContainer.NFACTORDataList = New ArrayList(Me._NFACTORDataList)
            End If

            lvNFactorContainer.RepeatNFactorData = Me.RepeatNFactorData

            lvNFactorContainer.NFACTOR_LIMIT = Me._NFACTOR_LIMIT
            lvNFactorContainer.NFACTOR_AIR_TRIGGER_VALUE = Me._NFACTOR_AIR_TRIGGER_VALUE
            lvNFactorContainer.NFACTOR_TRANS_WIDTH = Me._NFACTOR_TRANS_WIDTH

            Return lvNFactorContainer

        End Function

        ''' <summary>
        ''' Restores the n-factor settings from a container. Unlike CloneNFactor it does not copy
        ''' the data list: this instance keeps the container's own list object.
        ''' </summary>
        Public Sub SetNFactor(ByVal nFactor As NFactorContainer)

            Me.NFactor = nFactor.NFactor
            Me._smoothWeight = nFactor.SmoothWeight
            Me._NFACTORType = nFactor.NFACTORType
            ' Written to the backing field, so an empty expression stays empty here. The
            ' NFactorExpression getter still reports it as "1".
            Me._NFactorExpression = nFactor.NFactorExpression
            Me._NFACTORDataList = nFactor.NFACTORDataList
            Me.RepeatNFactorData = nFactor.RepeatNFactorData

            Me._NFACTOR_LIMIT = nFactor.NFACTOR_LIMIT
            Me._NFACTOR_AIR_TRIGGER_VALUE = nFactor.NFACTOR_AIR_TRIGGER_VALUE
            Me._NFACTOR_TRANS_WIDTH = nFactor.NFACTOR_TRANS_WIDTH

        End Sub

        ''' <summary>
        ''' The snow cover goes through Miscelllaneous.CloneObject before it is stored in the new
        ''' container.
        ''' </summary>
        Public Function CloneSnowCover() As SnowCoverContainer
            Dim lvSnowCoverContainer As New SnowCoverContainer
            lvSnowCoverContainer.SnowCover = Miscelllaneous.CloneObject(Me._snowCover)
            Return lvSnowCoverContainer
        End Function

        ''' <summary>
        ''' Stores the container's snow cover object directly, without the CloneObject step used by
        ''' CloneSnowCover.
        ''' </summary>
        Public Sub SetSnowCover(ByVal sc As SnowCoverContainer)
            Me._snowCover = sc.SnowCover
        End Sub

        ''' <summary>
        ''' Pairs the cloned convection boundary with its applied flag, so that SetConvectionBC can
        ''' restore both together.
        ''' </summary>
        Public Function CloneConvectionBC() As ConvectionBCContainer
            Dim lvConvectionBCContainer As New ConvectionBCContainer

            lvConvectionBCContainer.ConvectionBC = Miscelllaneous.CloneObject(Me._convectionBC)
            lvConvectionBCContainer.ConvectionApplied = Me._convectionApplied

            Return lvConvectionBCContainer

        End Function
        ''' <summary>
        ''' Takes the container's boundary object as is, along with its applied flag.
        ''' </summary>
        Public Sub SetConvectionBC(ByVal cbcc As ConvectionBCContainer)

            Me._convectionBC = cbcc.ConvectionBC
            Me._convectionApplied = cbcc.ConvectionApplied

        End Sub

        ''' <summary>
        ''' Same pattern as CloneConvectionBC, for the radiation boundary and its applied flag.
        ''' </summary>
        Public Function CloneRadiationBC() As RadiationBCContainer
            Dim lvRadiationBCContainer As New RadiationBCContainer

            lvRadiationBCContainer.RadiationBC = Miscelllaneous.CloneObject(Me._radiationBC)
            lvRadiationBCContainer.RadiationApplied = Me._radiationApplied

            Return lvRadiationBCContainer

        End Function
        ''' <summary>
        ''' Takes the container's radiation boundary object as is, along with its applied flag.
        ''' </summary>
        Public Sub SetRadiationBC(ByVal rbcc As RadiationBCContainer)

            Me._radiationBC = rbcc.RadiationBC
            Me._radiationApplied = rbcc.RadiationApplied

        End Sub

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Starts at InvalidID, which the getter treats as "not yet assigned".
        ''' </summary>
        Private _CBCIndex As Integer = InvalidID

        Public Property CBCIndex As Integer
            Get
                ' Reading the index before it has been assigned throws. The lazy ConvectionBC and
                ' RadiationBC getters read it, so they throw too when called first.
                If Me._CBCIndex = InvalidID Then
                    Throw New Exception("Invalid climate index ID!")
                End If
                Return Me._CBCIndex
            End Get
            Set(ByVal Value As Integer)
                Me._CBCIndex = Value
            End Set
        End Property

        ''' <summary>
        ''' The four daily-time properties share a two-element array. Index 1 backs both max
        ''' temperature and min humidity; index 0 backs both min temperature and max humidity.
        ''' </summary>
        Public Property TimeAtDailyMaxTemperature As Single
            Get
                Return _timeAtDailyMaxMinValue(1)
            End Get
            Set(ByVal Value As Single)
                _timeAtDailyMaxMinValue(1) = Value
            End Set
        End Property

        Public Property TimeAtDailyMinTemperature As Single
            Get
                Return _timeAtDailyMaxMinValue(0)
            End Get
            Set(ByVal Value As Single)
                _timeAtDailyMaxMinValue(0) = Value
            End Set
        End Property

        ''' <summary>
        ''' Shares index 0 with TimeAtDailyMinTemperature. Setting this to 5, for example, also
        ''' makes TimeAtDailyMinTemperature read 5.
        ''' </summary>
        Public Property TimeAtDailyMaxHumidity As Single
            Get
                Return _timeAtDailyMaxMinValue(0)
            End Get
            Set(ByVal Value As Single)
                _timeAtDailyMaxMinValue(0) = Value
            End Set
        End Property

        ''' <summary>
        ''' Shares index 1 with TimeAtDailyMaxTemperature, so writing either one changes both.
        ''' </summary>
        Public Property TimeAtDailyMinHumidity As Single
            Get
                Return _timeAtDailyMaxMinValue(1)
            End Get
            Set(ByVal Value As Single)
                _timeAtDailyMaxMinValue(1) = Value
            End Set
        End Property

    ''' <summary>
    ''' When set, Read_PrecipitationTableData treats the precipitation table as repeating, whatever
    ''' the precipitation-specific repeat flags say.
    ''' </summary>
    Public RepeatAllClimateData As Boolean = False
    Public IncludePrec As Boolean = False
    Public IncludeEvap As Boolean = False
    Public IncludeET As Boolean = False
    Public EvapOffDuringPrec As Boolean = False

    Private _AEOffTWidth As Single = DefaultAEOffTWidth
    'Public Const DefaultAEOffTWidth As Single = 0.001F


    Public FBCType As INTERPOLATION_METHOD = INTERPOLATION_METHOD.SIN_FUNCTION
    ''' <summary>
    ''' Picks how Read_PrecipitationTableData sizes the table. NONE and GLOBAL_SPECIFICATION use
    ''' FBCDataList; DAILY_SPECIFICATION uses FBCDailyDataList.
    ''' </summary>
    Public CorrectionOption As FBC_CORRECTION_OPTIONS = FBC_CORRECTION_OPTIONS.NONE
    Public DIType As FBC_DIType = FBC_DIType.DAILY_INTENSITY_parabolic
    Public Tolerance As Single = 0.01
    Private _DailyTolerance As Single = DefaultDailyTolerance
    Private _PrecSTEPTolerance As Single = DefaultPrecSTEPTransition
    'Public Const DefaultDailyTolerance As Single = 0.24F
    Public RCF As Integer = 10000
    Public TransitionWidth As Double = 1.0
    Public PondHeight As Double = 0.0
    Public ROCorrectionOption As RO_CORRECTION_OPTIONS = RO_CORRECTION_OPTIONS.CUELLHP
    Private _ROGradientDepth As Double = Double.NaN

    ''' <summary>
    ''' Read only for the NONE and GLOBAL_SPECIFICATION options. RepeatFBCDailyData plays the same
    ''' part for the daily option.
    ''' </summary>
    Public RepeatFBCData As Boolean = False
    Public RepeatFBCDailyData As Boolean = False

    Public CTType As INTERPOLATION_METHOD = INTERPOLATION_METHOD.CONSTANT
    Public MaxCTOffset As Single = 0
    Public MinCTOffset As Single = 0
    Public RHAType As INTERPOLATION_METHOD = INTERPOLATION_METHOD.CONSTANT
    Public MaxRHOffset As Single = 0
    Public MinRHOffset As Single = 0
    ''' <summary>
    ''' A suction value in kPa, as its trailing note says.
    ''' </summary>
    Public Suction_Cutoff As Single = 0.01 'kpa

    Public WindType As INTERPOLATION_METHOD = INTERPOLATION_METHOD.CONSTANT
    Public WindScale1 As Single = 100
    Public WindScale2 As Single = 100
    Public ThornthwaiteScale1 As Single = 100
    Public ThornthwaiteScale2 As Single = 100
    Public ThornthwaiteScale3 As Single = 100
    Public ThornthwaiteScale4 As Single = 100

    Public QNType As INTERPOLATION_METHOD = INTERPOLATION_METHOD.CONSTANT
    Public QNScale1 As Single = 100
    Public QNScale2 As Single = 100
    Private _currentActualEvapMethod As ACTUAL_EVAP_METHOD = ACTUAL_EVAP_METHOD.Wilson_Penman
    Private _currentPotentialEvapMethod As POTENTIAL_EVAP_METHOD = POTENTIAL_EVAP_METHOD.Potential_Penman
    Private _PEConstant As Single = Single.NaN

    Private OldAEData As Boolean = False
    Private OldAEExp As Boolean = False
    Public Property CurrentActualEvapMethod() As ACTUAL_EVAP_METHOD
        Get
            Return _currentActualEvapMethod
        End Get
        Set(ByVal Value As ACTUAL_EVAP_METHOD)
            _currentActualEvapMethod = Value
        End Set
    End Property
    Public Property CurrentPotentialEvapMethod() As POTENTIAL_EVAP_METHOD
        Get
            Return _currentPotentialEvapMethod
        End Get
        Set(ByVal Value As POTENTIAL_EVAP_METHOD)
            _currentPotentialEvapMethod = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the value and then falls back to NaN when it is not a valid constant. For example,
    ''' 3.5 is kept, while 0 or -2 become NaN.
    ''' </summary>
    Public Property PEConstant As Single
        Get
            Return _PEConstant
        End Get
        Set(ByVal value As Single)
            _PEConstant = value
            If IsPEConstantValid() = False Then
                _PEConstant = Single.NaN
            End If
        End Set
    End Property

    ''' <summary>
    ''' True only when the constant is greater than zero and not NaN. The NaN default counts as not
    ''' set.
    ''' </summary>
    Public Function IsPEConstantValid() As Boolean
        Return Me._PEConstant > 0 AndAlso Not Single.IsNaN(Me._PEConstant)
    End Function

    Private _smoothPEWeight As Single = 0.2

    ''' <summary>
    ''' The setter always builds a fresh object instead of keeping the one passed in. When OldAEExp
    ''' is set, it takes the expression and suction cutoff from _EBCActualSimple and ignores the
    ''' argument. Otherwise it copies them from the argument, which must then not be Nothing.
    ''' </summary>
    Property EBCPotentialSimple As EBC_Potential_Simple
        Get
            Return _EBCPotentialSimple
        End Get
        Set(ByVal value As EBC_Potential_Simple)
            _EBCPotentialSimple = New EBC_Potential_Simple
            If OldAEExp Then
                _EBCPotentialSimple.Expression = _EBCActualSimple.Expression
                _EBCPotentialSimple.Suction_Cutoff = _EBCActualSimple.Suction_Cutoff
            Else
                _EBCPotentialSimple.Expression = value.Expression
                _EBCPotentialSimple.Suction_Cutoff = value.Suction_Cutoff
            End If

        End Set
    End Property
    Public Property SmoothPEWeight As Single
        Get
            Return _smoothPEWeight
        End Get
        Set(ByVal value As Single)
            _smoothPEWeight = value
        End Set
    End Property
    Public PETransition As Single = 0.01
    ''' <summary>
    ''' The LAI, dead LAI, PLF and root fields from here on are what SetET copies in from an
    ''' ETContainer.
    ''' </summary>
    Public LAIFunctionType As DATA_SOURCE_TYPE = DATA_SOURCE_TYPE.data
    Public LAIType As LAI_OPTIONS = LAI_OPTIONS.EXCELLENT
    ''' <summary>
    ''' StartET and EndET both default to -1, and IntervalET defaults to 365.
    ''' </summary>
    Public StartET As Single = -1.0
    Public EndET As Single = -1.0
    Public IntervalET As Single = 365.0
    Public LAIExpression As String = ""
    Public IncludeDeadLAI As Boolean = False
    Public DeadLAIFunctionType As DATA_SOURCE_TYPE = DATA_SOURCE_TYPE.data
    Public DeadLAIExpression As String = ""

    Public PLFType As DATA_SOURCE_TYPE = DATA_SOURCE_TYPE.data
    ''' <summary>
    ''' Wilting and limiting points are in kPa, per the trailing notes, with wilting at 1500 and
    ''' limiting at 100 by default.
    ''' </summary>
    Public WiltingPoint As Single = 1500 '(kpa)
    Public LimitingPoint As Single = 100 '(kpa)
    Public PLFExpression As String = ""
    Public RootDepthMethod As ROOT_DEPTH_METHOD = ROOT_DEPTH_METHOD.TRIANGULAR 'Methods: uniform, triangular
    Public RootDepthType As DATA_SOURCE_TYPE = DATA_SOURCE_TYPE.data
    Public RootDepthExpression As String = ""
    Private _RootTopType As DATA_SOURCE_TYPE = DATA_SOURCE_TYPE.constant
    ''' <summary>
    ''' The getter and setter both force any type other than constant_OR_expression, data or
    ''' constant back to constant. The getter needs this because SetET writes the backing field
    ''' directly.
    ''' </summary>
    Public Property RootTopType As DATA_SOURCE_TYPE
        Get
            If IsRootTopTypeValid() = False Then
                _RootTopType = DATA_SOURCE_TYPE.constant
            End If
            Return _RootTopType
        End Get
        Set(ByVal Value As DATA_SOURCE_TYPE)
            _RootTopType = Value
            If IsRootTopTypeValid() = False Then
                _RootTopType = DATA_SOURCE_TYPE.constant
            End If
        End Set
    End Property
    Private Function IsRootTopTypeValid() As Boolean
        Return Me._RootTopType = DATA_SOURCE_TYPE.constant_OR_expression OrElse Me._RootTopType = DATA_SOURCE_TYPE.data OrElse Me._RootTopType = DATA_SOURCE_TYPE.constant
    End Function

    Private _RootTopExpression As String = DefaultRootTopExpression
    ''' <summary>
    ''' The getter reports an empty expression as Nothing. The setter replaces Nothing or "" with
    ''' DefaultRootTopExpression, so empty values only reach the field by direct writes such as
    ''' SetET.
    ''' </summary>
    Public Property RootTopExpression As String
        Get
            If _RootTopExpression = "" Then
                Return Nothing
            Else
                Return Me._RootTopExpression
            End If
        End Get
        Set(ByVal Value As String)
            Me._RootTopExpression = Value
            If IsRootTopExpressionValid() = False Then
                Me._RootTopExpression = DefaultRootTopExpression
            End If
        End Set
    End Property

    ''' <summary>
    ''' Valid means neither Nothing nor an empty string. Whitespace alone still counts as valid.
    ''' </summary>
    Function IsRootTopExpressionValid() As Boolean
        Return Not IsNothing(Me._RootTopExpression) AndAlso Me._RootTopExpression <> ""
    End Function

    Public RootTopConstant As Single = 0
    ''' <summary>
    ''' The XmlArray and XmlArrayItem names fix the element names in saved XML. Renaming them means
    ''' existing files no longer fill these lists.
    ''' </summary>
    '<System.Xml.Serialization.XmlArray("EBC_Dead_LAI_Data_List")>
    '<System.Xml.Serialization.XmlArrayItem("EBC_Dead_LAI_DATA", GetType(EBC_LAI_DATA))>
    'Public EBCDeadLAIDataList As ArrayList

    Public RepeatEBCLAIData As Boolean = False
        '<System.Xml.Serialization.XmlArray("EBC_LAI_Data_List")>
        '<System.Xml.Serialization.XmlArrayItem("EBC_LAI_DATA", GetType(EBC_LAI_DATA))>
        'Public EBCLAIDataList As ArrayList

        '<System.Xml.Serialization.XmlArray("EBC_PLF_Data_List")>
        '<System.Xml.Serialization.XmlArrayItem("EBC_PLF_DATA", GetType(EBC_PLF_DATA))>
        'Public EBCPLFDataList As ArrayList

        Public RepeatRootDepthData As Boolean = False
        '<System.Xml.Serialization.XmlArray("EBC_Root_Depth_Data_List")>
        '<System.Xml.Serialization.XmlArrayItem("EBC_Root_Depth_DATA", GetType(EBC_Root_DATA))>
        'Public EBCRootDepthDataList As ArrayList

        Public RepeatRootTopData As Boolean = False
        '<System.Xml.Serialization.XmlArray("EBC_Root_Top_Data_List")>
        '<System.Xml.Serialization.XmlArrayItem("EBC_Root_Top_DATA", GetType(EBC_Root_DATA))>
        'Public EBCRootTopDataList As ArrayList
        'Climate Boundary Condition
        Public NFactor As Single = 1.0F
        'Thermo syphone properties
        Private _smoothWeight As Single = 0.5F
        Private _NFACTORType As INTERPOLATION_METHOD = INTERPOLATION_METHOD.CONSTANT
        ''' <summary>
        ''' Starts at "1". NFactorExpression also maps an empty value back to "1", so the expression
        ''' is never seen as empty through the property.
        ''' </summary>
        Private _NFactorExpression As String = "1"


        ''' <summary>
        ''' The XmlArray and XmlArrayItem names fix the element names of this list in saved XML.
        ''' </summary>
        <System.Xml.Serialization.XmlArray("NFACTOR_Data_List")>
        <System.Xml.Serialization.XmlArrayItem("NFACTOR_Data", GetType(NFACTOR_DATA))>
        Public Property NFACTORDataList() As ArrayList
            Get
                Return _NFACTORDataList
            End Get
            Set(ByVal Value As ArrayList)
                _NFACTORDataList = Value
            End Set
        End Property
        Public Property SmoothWeight() As Single

            Get
                Return Me._smoothWeight
            End Get
            Set(ByVal Value As Single)
                Me._smoothWeight = Value
            End Set
        End Property

        Public RepeatNFactorData As Boolean = False
        ''' <summary>
        ''' Created on first read, so the getter does not return Nothing even after Nothing has been
        ''' assigned.
        ''' </summary>
        Public Property ThermoSyphonProp() As ThermosyphonProperties
            Get
                If _thermosyphonProp Is Nothing Then
                    _thermosyphonProp = New ThermosyphonProperties
                End If
                Return _thermosyphonProp
            End Get
            Set(ByVal Value As ThermosyphonProperties)
                _thermosyphonProp = Value
            End Set
        End Property
        Public Property CBCType() As CBC_DATA_TYPE
            Get
                Return _CBCType
            End Get
            Set(ByVal Value As CBC_DATA_TYPE)
                _CBCType = Value
            End Set
        End Property


        ''' <summary>
        ''' Created on first read, taking CBCIndex and CBCName at that moment. Later changes to the
        ''' index or name are not carried into an existing boundary.
        ''' </summary>
        Public Property ConvectionBC() As ConvectionBoundary
            Get
                If (Me._convectionBC Is Nothing) Then
                    Me._convectionBC = New ConvectionBoundary()
                    Me._convectionBC.BCIndex = Me.CBCIndex
                    Me._convectionBC.BCName = Me.CBCName
                End If
                Return Me._convectionBC
            End Get
            Set(ByVal Value As ConvectionBoundary)
                Me._convectionBC = Value
            End Set
        End Property
        Public Property ApplyConvectionBC() As Boolean
            Get
                Return Me._convectionApplied
            End Get
            Set(ByVal Value As Boolean)
                Me._convectionApplied = Value
            End Set
        End Property

        ''' <summary>
        ''' Same lazy creation as ConvectionBC, and it has the same requirement that CBCIndex is
        ''' already set.
        ''' </summary>
        Public Property RadiationBC() As RadiationBoundary
            Get
                If (Me._radiationBC Is Nothing) Then
                    Me._radiationBC = New RadiationBoundary()
                    Me._radiationBC.BCIndex = Me.CBCIndex
                    Me._radiationBC.BCName = Me.CBCName
                End If
                Return Me._radiationBC
            End Get
            Set(ByVal Value As RadiationBoundary)
                Me._radiationBC = Value
            End Set
        End Property
        Public Property ApplyRadiationBC() As Boolean
            Get
                Return Me._radiationApplied
            End Get
            Set(ByVal Value As Boolean)
                Me._radiationApplied = Value
            End Set
        End Property
        Public Property NFactorType() As INTERPOLATION_METHOD
            Get
                Return Me._NFACTORType
            End Get
            Set(ByVal Value As INTERPOLATION_METHOD)
                Me._NFACTORType = Value
            End Set
        End Property
        ''' <summary>
        ''' In VB, comparing Nothing with "" is true. So both Nothing and "" read back as "1" and
        ''' are stored as "1" by the setter.
        ''' </summary>
        Public Property NFactorExpression() As String
            Get
                If (Me._NFactorExpression = "") Then
                    Return "1"
                Else
                    Return Me._NFactorExpression
                End If
            End Get
            Set(ByVal Value As String)
                If (Value = "") Then
                    Me._NFactorExpression = "1"
                Else
                    Me._NFactorExpression = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Created on first read. Setting Nothing just means a new SnowCover is made on the next
        ''' read.
        ''' </summary>
        Public Property SnowCover() As SnowCover
            Get
                If (Me._snowCover Is Nothing) Then
                    Me._snowCover = New SnowCover()
                End If
                Return Me._snowCover
            End Get
            Set(ByVal Value As SnowCover)
                Me._snowCover = Value
            End Set
        End Property

        ''' <summary>
        ''' Lazily created in the same way as SnowCover.
        ''' </summary>
        Public Property Crust() As ClimateCrust
            Get
                If (Me._crust Is Nothing) Then
                    Me._crust = New ClimateCrust
                End If
                Return Me._crust
            End Get
            Set(ByVal Value As ClimateCrust)
                Me._crust = Value
            End Set
        End Property

        ''' <summary>
        ''' Index 0 holds 6.0, the default for min temperature and max humidity. Index 1 holds 13.0,
        ''' the default for max temperature and min humidity.
        ''' </summary>
        Private _timeAtDailyMaxMinValue() As Single = {6.0, 13.0}

        ''' <summary>
        ''' Takes the time of the last event in the table as read, so it relies on the reader
        ''' returning events in time order. An empty table makes the list index -1 and throws.
        ''' </summary>
        Public Function GetMaxTimePrecipitation() As Double

            Dim lvPrecExpList As List(Of PrecipitationEvent) = Read_PrecipitationTableData(False)

            Dim lvMaxTimePrecipitation As Double = lvPrecExpList(lvPrecExpList.Count - 1).Time.Value

            Return lvMaxTimePrecipitation

        End Function


        ''' <summary>
        ''' Takes the time of the first event in the table as read. An empty table throws on index
        ''' 0.
        ''' </summary>
        Public Function GetMinTimePrecipitation() As Double

            Dim lvPrecExpList As List(Of PrecipitationEvent) = Read_PrecipitationTableData(False)

            Dim lvMinTimePrecipitation As Double = lvPrecExpList(0).Time.Value

            Return lvMinTimePrecipitation

        End Function

        ''' <summary>
        ''' Sums the flux of every event in a fresh read of the table. For example, fluxes 2, 0 and
        ''' 3 give 5, and an empty table gives 0.
        ''' </summary>
        Public Function GetTotalPrecipitation(ByVal svDataSource As SYMENIAFrontEndModelSource) As Double

            Dim lvPrecExpList As List(Of PrecipitationEvent) = Read_PrecipitationTableData(False)

            Dim lvTotalPrecipitation As Double = 0
            For Each prec As PrecipitationEvent In lvPrecExpList

                lvTotalPrecipitation += prec.Flux.Value

            Next prec

            Return lvTotalPrecipitation

        End Function

        ''' <summary>
        ''' Reads the table into parallel time and flux lists, then pairs entries at the same index
        ''' into events. If the reader returns False, no events are built and the result is an empty
        ''' list.
        ''' </summary>
        Public Function Read_PrecipitationTableData(ByVal blnFlexPDE As Boolean) As List(Of PrecipitationEvent)


            Dim x_values As New List(Of Double)
            Dim y_values As New List(Of Double)
            Dim lvPrecExpList As New List(Of PrecipitationEvent)

            If Me.Read_PrecipitationTableData(blnFlexPDE, x_values, y_values) Then

                For i As Integer = 0 To x_values.Count - 1
                    lvPrecExpList.Add(New PrecipitationEvent(x_values(i), y_values(i)))
                Next i
            End If

            Return lvPrecExpList

        End Function

        ''' <summary>
        ''' Fills x_values with times and y_values with fluxes by reading each table record in turn
        ''' through ReadSingleFBCTableRecord.
        ''' </summary>
        Public Function Read_PrecipitationTableData(ByVal blnFlexPDE As Boolean, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double)) As Boolean


            'format 
            'year 1
            'time flux

            'year 2, etc

            Dim last_prec_index As Integer 'Index of last fbc entry to read

            ' Passed to every record read. It is set only when a repeat flag applies to the chosen
            ' correction option.
            Dim repeat_records As Boolean = False


            If CorrectionOption = FBC_CORRECTION_OPTIONS.NONE Or
                    CorrectionOption = FBC_CORRECTION_OPTIONS.GLOBAL_SPECIFICATION Then
                'Check for end of table
                If RepeatAllClimateData Or RepeatFBCData Then
                    'see if last table index needs to be infinity
                    repeat_records = True
                    ' With repeating on, the last index comes from GetMaxVirtualFBCIndex(True)
                    ' instead of from the list size.
                    last_prec_index = Me.GetMaxVirtualFBCIndex(True)  'this is the last record in the table
                Else
                    'All data must be read
                    last_prec_index = Me.FBCDataList.Count - 1
                End If
            ElseIf CorrectionOption = FBC_CORRECTION_OPTIONS.DAILY_SPECIFICATION Then
                ' The daily option uses its own repeat flag and the daily list, but
                ' RepeatAllClimateData turns repeating on here as well.
                If RepeatAllClimateData Or RepeatFBCDailyData Then
                    'see if last table index needs to be infinity
                    repeat_records = True
                    last_prec_index = Me.GetMaxVirtualFBCDailyIndex(True)  'this is the last record in the table
                Else
                    'All data must be read
                    last_prec_index = Me.FBCDailyDataList.Count - 1
                End If
            End If

            ' Starts at -1 and is passed to every record read in the loop below.
            Dim lvFirstPrecValue As Double = -1

            ' For correction options not handled above, last_prec_index keeps its Integer default
            ' of 0, so only record 0 is read. With an empty list and no repeating, the bound is
            ' -1, the loop does not run, and the method returns True with nothing added.
            For pcpt_id As Integer = 0 To last_prec_index

                ' Stops at the first record that fails to read and returns False. Values appended
                ' by earlier records remain in the lists.
                If Me.ReadSingleFBCTableRecord(blnFlexPDE, pcpt_id, x_values, y_values, lvFirstPrecValue, repeat_records) = False Then
                    Return False
                End If

            Next pcpt_id

            Return True

        End Function

    End Class

End Class

End Namespace
