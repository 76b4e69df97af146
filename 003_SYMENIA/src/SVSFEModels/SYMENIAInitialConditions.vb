' Holds and resolves the initial conditions of a model. The outer serializable class keeps a list
' of INITIAL_CONDITIONS entries and a list of VARIABLE_GRID value grids, both written through
' XmlSerializer attributes. Entries are keyed by process plus a boundary index and a surface
' index, with -1 and -1 for the global entry. The default InitialCondition property returns the
' active entry, else the first match, else a new default entry it appends, so reads can grow the
' list; MarkInitialConditionActive and Remove_ICProcess edit the same list, and an entry refers to
' its grid only through VGKey. Shared helpers map enum values to labels, translation keys,
' defaults and the IC types offered for a model, while Calculate_Value_From_Grid and
' Calculate_Value_From_TBL interpolate a value at a point from a stored grid or from a table file.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSBEMesh
Imports SYMENIA.CalroTec.Importers

Namespace SVSFEModels

#Region " Initial Condition Class "

''' <summary>
''' The serialized state is InitialConditionList and VariableGridList; the nested types are declared
''' inside this class, which lets them read the private SINGLETOLERANCE constant, as Visual Basic
''' allows nested types to reach private members of the enclosing type.
''' </summary>
<Serializable()> Public Class SYMENIAInitialConditions

    ''' <summary>
    ''' Threshold for unset Single values: every constant setter in this file stores NaN instead of
    ''' any value at or below it, and the matching Is...Valid functions then report False. Example:
    ''' setting ICConstant to -2E30 stores NaN, while -5 is stored as -5.
    ''' </summary>
    Private Const SINGLETOLERANCE As Single = -1000000000000000000000000000000.0F

    ''' <summary>
    ''' PER_MODEL marks a global entry. PER_REGION makes Remove_ICProcess clear the region's ICList
    ''' and makes Has_ICTypeBeenSelected look at each region's entries instead of the global one.
    ''' </summary>
    <Serializable()> Public Enum IC_SCOPE
        NONE = -1
        PER_MODEL = 0
        PER_REGION = 1
    End Enum

    ''' <summary>
    ''' Process an entry belongs to, and part of the lookup key used by InitialCondition,
    ''' MarkInitialConditionActive and Remove_ICProcess. Values are explicit and not contiguous, so
    ''' a new member needs its own explicit value that does not collide with these; XmlSerializer
    ''' writes enum members by name, so renaming one changes the stored XML form.
    ''' </summary>
    <Serializable()> Public Enum IC_VARIABLE_TYPE
        NONE = -1
        IC = 0
        SVFlux_Head = 1
        ChemFlux_Concentration = 2
        SVSolid_Stress = 4
        SVHeat_Temperature = 6
        SVHeat_VWC = 7
        SVAirFlow_Pressure = 8
        SVAirFlow_Temperature = 12
        EvneRa_Stress = 14
        EvneRa_PWP = 15
        SVAirFlow_VWC = 18
        ChemFlux_Gas_Concentration = 25
        Static_Water = 26
        BC = 29
        LEGACY = 30
    End Enum

    ''' <summary>
    ''' Quantity an initial condition is given in. NONE is the zero value, which is also what an
    ''' omitted optional IC_VARIABLE argument becomes, since Nothing converts to an enum's zero
    ''' member.
    ''' </summary>
    <Serializable()> Public Enum IC_VARIABLE
        NONE = 0
        HEAD = 1
        PWP = 2
        SATURATION = 3
        TOTALSTRESS = 4
        EFFECTIVESTRESS = 5
        VR = 6
        CONCENTATION = 7
        GASCONCENTRATION = 8
        TEMPERATURE = 9
        VWC = 10
        AIRPRESSURE = 11
        NORMALFLUX = 12
        SUCTION = 13
        PRESSUREHEAD = 14
    End Enum

    ''' <summary>
    ''' How the values of an entry are supplied. Get_AvailableICTypes walks these members in numeric
    ''' order, so its result follows these numbers; BY_SOIL, SATURATION_BY_REGION, LEGACY, KRIGING
    ''' and KRIGING_VERSION_2 have no case there and are never offered by it.
    ''' </summary>
    <Serializable()> Public Enum INITIAL_CONDITION_TYPES
        NONE = 0
        CONSTANT = 1
        EXPRESSION = 2
        GRID = 3
        CALCULATED = 4
        BY_SOIL = 5
        K0_LOADING = 6
        WATER_SURFACES = 7
        STATICWATERLEVELS = 8
        DEFORMEDSTATICWATERLEVELS = 9
        GSDEFORMEDSTATICWATERLEVEL = 10
        RU_COEFFICIENT = 11
        DISCRETE_POINTS = 12
        WATERSURFACES_DISCRETE_POINTS = 13
        PRIMARY_TRN = 14
        TRANSFER_FILE = 15
        TABLE_FILE = 16
        ABSOLUTEPATH = 17
        ACUMESH_DAT_FILE_1D = 18
        DAT_FILE = 19
        ABSOLUTEPATH_DAT_FILE = 20
        REFERENCE_LINK = 21
        FEHM_INIT = 22
        SATURATION_BY_REGION = 23
        LEGACY = 24
        KRIGING = 25
        KRIGING_VERSION_2 = 26
    End Enum

    ''' <summary>
    ''' Chooses how the added value of an entry or a region is given: nothing, the added constant,
    ''' or the added expression, through ICAddedType and BRAddedType.
    ''' </summary>
    <Serializable()> Public Enum IC_CONSTANT_EXPRESSION_TYPE
        None = 0
        Constant = 1
        Expression = 2
    End Enum

    <Serializable()> Public Enum STRESS_CONVERSION_CHOICE
        NOT_SPECIFIED = 0
        CALCULATE_TOTAL_STRESS_FROM_UW_EFF = 1
        USE_EFFECTIVE_STRESS = 2
        USE_TOTAL_STRESS = 3
    End Enum

    <Serializable()> Public Enum COORDINATE_CONVERSION_CHOICE
        NOT_SPECIFIED = 0
        USE_NORMAL = 1
        USE_DEFORMED = 2

    End Enum

    ''' <summary>
    ''' Stored on each entry and on BY_REGION_INFO together with Max_Suction; no_maximum is the
    ''' default a new INITIAL_CONDITIONS entry starts with.
    ''' </summary>
    <Serializable()> Public Enum SUCTION_OPTIONS
        no_maximum = 1 'Default value
        constant_suction_above_max = 2
        zero_suction_above_max = 3
    End Enum

    ''' <summary>
    ''' Members take the implicit values 0, 1 and 2, so CurrentGeometry is both the zero value and
    ''' the default of a new entry; Get_KoGSTypeName maps each member to its label key.
    ''' </summary>
    <Serializable()> Public Enum KOLOADINGGROUNDSURFACETYPE
        CurrentGeometry
        Constant
        Expression
    End Enum

    ''' <summary>
    ''' getDiscretePointsDisplayOptionName labels these; a new entry starts with
    ''' DISCRETE_POINTS_ONLY rather than the zero member NONE.
    ''' </summary>
    <Serializable()> Public Enum DISCRETE_POINTS_HYBRID_DISPLAY
        NONE
        WATER_SURFACES_ONLY
        DISCRETE_POINTS_ONLY
    End Enum

    ''' <summary>
    ''' The second member takes the value 1 implicitly; GetSurfaceOptionTypes returns both members
    ''' in this order and getTopCoordRefTypeName gives their translated labels.
    ''' </summary>
    <Serializable()> Public Enum TOP_COORD_REFERENCE
        USERINPUT_FIXED_ELEVATION = 0
        FIXED_ELEVATION_IN2D_AT_X_COORD
    End Enum

    ''' <summary>
    ''' Implicit values start at 0 with DAY, which is also the IC_ACUMESDATFILE default;
    ''' GetTimeUnit_String turns each member into a short unit string.
    ''' </summary>
    <Serializable()> Public Enum TIME_UNIT_ACUMESH
        DAY
        SECOND
        MINUTE
        HOUR
        YEAR

    End Enum

    ''' <summary>
    ''' A value grid with N x, M y and, in 3D, P z coordinates, plus one DATA_VALUE per node in
    ''' dataValueList. Calculate_Value_From_Grid reads node (i, j, k) at index N*M*k + N*j + i, so x
    ''' varies fastest, then y, then z; with N = 4 and M = 3, node (1, 2, 0) sits at index 9. Being
    ''' a Structure, every read from VariableGridList is a copy, so changes must be written back by
    ''' index, as ChangeKey_VariableGrid does.
    ''' </summary>
    <Serializable()> Public Structure VARIABLE_GRID

        ''' <summary>
        ''' Identity used by Get_VariableGrid, Delete_VariableGrid and ChangeKey_VariableGrid and
        ''' referenced from INITIAL_CONDITIONS.VGKey; lookups return the first grid with a key, so
        ''' keys need to be unique within VariableGridList.
        ''' </summary>
        Public Key As Integer

        ' Grid Coordinate
        <XmlArray("Grid_Xs")>
        <XmlArrayItem("Grid_X", GetType(Double))>
        Public gridX As ArrayList '  : <double> "X" coordinates : gridX.Count      = N
        ''' <summary>
        ''' Calculate_Value_From_Grid brackets a point between consecutive coordinates using
        ''' Math.Min and Math.Max, so ascending or descending order both work there, and an axis
        ''' with a single coordinate is padded to two equal ones before the search.
        ''' </summary>
        <XmlArray("Grid_Ys")>
        <XmlArrayItem("Grid_Y", GetType(Double))>
        Public gridY As ArrayList '  : <double> "Y" coordinates : gridY.Count      = M
        <XmlArray("Grid_Zs")>
        <XmlArrayItem("Grid_Z", GetType(Double))>
        Public gridZ As ArrayList '  : <double> "Z" coordinates : gridZ.Count      = P

        ''' <summary>
        ''' Node values in the x-fastest order described on the structure. Every item must be a
        ''' DATA_VALUE, because readers unbox items with CType, and IsSet = 0 marks a node with no
        ''' data for VG_CheckMissingDataFlex.
        ''' </summary>
        <XmlArray("Data_Values")>
        <XmlArrayItem("Value", GetType(DATA_VALUE))>
        Public dataValueList As ArrayList

        <XmlArray("Scatt_Ys")>
        <XmlArrayItem("s_Y", GetType(Double))>
        Public LegacySY As List(Of Double) ' : <double> "Y" coordinates
        <XmlArray("Scatt_Zs")>
        <XmlArrayItem("s_Z", GetType(Double))>
        Public LegacySZ As List(Of Double) ' : <double> "Z" coordinates
        <XmlArray("Scatt_Vs")>
        <XmlArrayItem("s_V", GetType(Double))>
        Public LegacyVS As List(Of Double) '  : <double> Value at "X"-"Y"
        Public ScatterKey As Integer

        Public HeadGrid_Index As Integer
        Public InterpolationMethod As GeneralDEF.GRID_INTERPOLATION_METHOD
        Public interpolationGridType As GeneralDEF.INTERPOLATION_GRID_TYPE

        ''' <summary>
        ''' Kriging settings. InitializeIfRequired treats kRange, kZeroValue, kSill, kPowerSlope and
        ''' kPowerExponent all being 0.0 as never set and then fills every kriging field with
        ''' defaults.
        ''' </summary>
        Public kRange As Double '    : <double> Range
        Public kZeroValue As Double '    : <double> Zero Value
        Public kSill As Double '   : <double> Constant
        Public kNumberOfPoints As Integer '    : <double> Constant
        Public kPointRadius As Double ': <double> Radius used to select points
        Public RadiusElevScale As Double ': <double> Scale used for Z used to select points
        Public kPowerSlope As Double '    : <double> Constant
        Public kPowerExponent As Double '    : <double> Constant
        Public kVariogram As GeneralDEF.KRIGGING_VARIOGRAM
        Public kDrift As GeneralDEF.KRIGGING_DRIFT
        Public kPointSelection As GeneralDEF.KRIGGING_POINT_SELECTION
        Public BlockDataFileName As String
        Public BlockColumns As List(Of Integer)
        Public BlockSGValues As List(Of Single)


        ''' <summary>
        ''' Fills defaults only when all five double parameters are zero, so a grid with any one of
        ''' them set keeps every value, even a zero kNumberOfPoints. Since the structure is a value
        ''' type, calling this on a copy read from VariableGridList changes only the copy until it
        ''' is stored back by index.
        ''' </summary>
        Public Sub InitializeIfRequired()
            If kRange = 0.0 AndAlso
                kZeroValue = 0.0 AndAlso
                kSill = 0.0 AndAlso
                kPowerSlope = 0.0 AndAlso
                kPowerExponent = 0.0 Then

                ' Besides the kriging parameters this also overwrites InterpolationMethod, so a
                ' grid whose five parameters are still zero loses any method chosen for it
                ' earlier.
                Me.InterpolationMethod = GeneralDEF.GRID_INTERPOLATION_METHOD.KRIGGING_2 'default to 2D kriging
                Me.kRange = 0.3 'Default to 0.3
                Me.kZeroValue = 0.0
                Me.kSill = 1.0
                Me.kNumberOfPoints = 6
                Me.kPointRadius = 1.0
                Me.RadiusElevScale = 1.0
                Me.kPowerSlope = 1.0
                Me.kPowerExponent = 1.0
                Me.kVariogram = GeneralDEF.KRIGGING_VARIOGRAM.SPHERICAL
                Me.kDrift = GeneralDEF.KRIGGING_DRIFT.NO_DRIFT
                Me.kPointSelection = GeneralDEF.KRIGGING_POINT_SELECTION.NEAREST_N
            End If
        End Sub

    End Structure

    ''' <summary>
    ''' Both fields are written as XML attributes; IsSet is 0 for a node without data, which
    ''' VG_CheckMissingDataFlex counts as missing.
    ''' </summary>
    <Serializable()> Public Structure DATA_VALUE

        <System.Xml.Serialization.XmlAttribute()> Public Value As Double
        <System.Xml.Serialization.XmlAttribute()> Public IsSet As Byte
    End Structure

    ''' <summary>
    ''' Region or layer form of an initial condition: variable, type, constant, expression or file,
    ''' suction settings, and an added constant or expression chosen by BRAddedType. BRAddedConstant
    ''' follows the same NaN-for-unset rule as the INITIAL_CONDITIONS constants.
    ''' </summary>
    <Serializable()> Public Class BY_REGION_INFO

        Public BRVariableID As IC_VARIABLE_TYPE
        Public LayerNumber As Integer

        Public BRType As INITIAL_CONDITION_TYPES
        Public Active As Boolean
        Public BRExpression As String
        Public BROriginalFile As String
        Public BRFile As String
        Public BRConstant As Single
        Public Suction_Option As SUCTION_OPTIONS
        Public Max_Suction As Single


        ''' <summary>
        ''' Kept out of XML; BRAddedConstantFromSVM carries the same backing field under the element
        ''' name BRAddedConstant.
        ''' </summary>
        <XmlIgnore()> _
        Public Property BRAddedConstant As Single
            Get
                BRAddedConstant = _BRAddedConstant
            End Get
            Set(value As Single)
                ' Any value at or below SINGLETOLERANCE is stored as NaN, meaning unset, and the
                ' setter stops there.
                If value <= SINGLETOLERANCE Then
                    _BRAddedConstant = System.Single.NaN
                    Exit Property
                End If
                _BRAddedConstant = value
            End Set
        End Property

        ''' <summary>
        ''' String face of _BRAddedConstant for XmlSerializer: the getter returns Nothing for NaN,
        ''' which leaves the element out of the XML, and the setter maps an empty or missing element
        ''' back to NaN.
        ''' </summary>
        <XmlElement("BRAddedConstant")> _
        Public Property BRAddedConstantFromSVM As String
            Get
                If Single.IsNaN(_BRAddedConstant) Then
                    Return Nothing
                Else
                    ' ToString uses the thread culture, so the decimal separator written depends
                    ' on the culture at save time, just as CSng in the setter parses with the
                    ' culture at load time.
                    Return _BRAddedConstant.ToString
                End If
            End Get
            Set(value As String)
                ' In Visual Basic Nothing compares equal to an empty string, so a missing value
                ' also lands in the first branch, and OrElse keeps CSng from running on it. A
                ' non-numeric string makes CSng throw. Example: "-1E31" is at or below the
                ' threshold and becomes NaN, while "2.5" is stored as 2.5.
                If value = "" OrElse CSng(value) <= SINGLETOLERANCE Then
                    _BRAddedConstant = System.Single.NaN
                Else
                    _BRAddedConstant = CSng(value)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Starts as NaN, so a new region entry has no added constant until one is set.
        ''' </summary>
        Private _BRAddedConstant As Single = Single.NaN
        Public BRAddedExpression As String
        Public BRAddedType As IC_CONSTANT_EXPRESSION_TYPE

    End Class

    ''' <summary>
    ''' One initial condition entry, identified by ICProcess together with ICBNIndex and
    ''' ICBCSurfaceIndex. The list may hold several entries with the same key, and Active marks the
    ''' one in use; ICType selects how values are supplied, and the members below hold the data for
    ''' the different kinds.
    ''' </summary>
    <Serializable()> Public Class INITIAL_CONDITIONS

        Private Const INVALID_KEY As Integer = -1

        ''' <summary>
        ''' ICBNIndex and ICBCSurfaceIndex of -1 mark the global entry; InitialCondition derives
        ''' variable and type defaults only when ICBNIndex is -1, and uses the caller's BC values
        ''' otherwise.
        ''' </summary>
        Public ICBNIndex As Integer = -1
        Public ICBCSurfaceIndex As Integer = -1
        Public ICProcess As IC_VARIABLE_TYPE
        ''' <summary>
        ''' New entries default to PER_MODEL, and InitialCondition also forces PER_MODEL on every
        ''' entry it creates.
        ''' </summary>
        Public ICScope As IC_SCOPE = IC_SCOPE.PER_MODEL
        Public ICVariable As IC_VARIABLE = IC_VARIABLE.NONE
        Public ICType As INITIAL_CONDITION_TYPES = INITIAL_CONDITION_TYPES.NONE
        Public Active As Boolean
        Public ICExpression As String
        Public ICPWPDisplayOptions As DISCRETE_POINTS_HYBRID_DISPLAY = DISCRETE_POINTS_HYBRID_DISPLAY.DISCRETE_POINTS_ONLY

        <XmlIgnore()> _
        Public Property ICConstant As Single
            Get
                ICConstant = _ICConstant
            End Get
            Set(value As Single)
                ' Same NaN-for-unset rule as the other constant setters: a value at or below
                ' SINGLETOLERANCE becomes NaN, and IsICConstantValid then returns False.
                If value <= SINGLETOLERANCE Then
                    _ICConstant = System.Single.NaN
                    Exit Property
                End If
                _ICConstant = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized under the element name ICConstant; a NaN constant is returned as Nothing so
        ''' the element is left out, and loading an empty or missing element sets NaN again.
        ''' </summary>
        <XmlElement("ICConstant")> _
        Public Property ICConstantFromSVM As String
            Get
                If Single.IsNaN(_ICConstant) Then
                    Return Nothing
                Else
                    Return _ICConstant.ToString
                End If
            End Get
            Set(value As String)
                If value = "" OrElse CSng(value) <= SINGLETOLERANCE Then
                    _ICConstant = System.Single.NaN
                Else
                    _ICConstant = CSng(value)
                End If
            End Set
        End Property
        ''' <summary>
        ''' NaN by default, but InitialCondition and MarkInitialConditionActive always assign a
        ''' default constant to the entries they create, 25 for temperature and 0 otherwise, so
        ''' those entries start valid.
        ''' </summary>
        Private _ICConstant As Single = Single.NaN
        ''' <summary>
        ''' Valid means only "not NaN"; any value stored above the threshold counts, including zero.
        ''' </summary>
        Public Function IsICConstantValid() As Boolean
            Return Not _
                (Single.IsNaN(_ICConstant))
        End Function


        ' FEHM - leave here, it would also fit well in the FehmTemperatureIC Class
        ''' FEHM - Setup the storage for fehm temperature and pressure data (not values but the command keywords and parameter keywords)


        Public Property FehmHeatIC As SVHeat.FehmHeatInitialConditions 'for Fehm IC
            Get
                ' Plain accessor over _fehmHeatIC; the field is Nothing on a new entry, and
                ' nothing in this class creates the object.
                Return _fehmHeatIC
            End Get
            Set(value As SVHeat.FehmHeatInitialConditions)
                _fehmHeatIC = value
            End Set
        End Property

        ''' <summary>
        ''' Requires both the ApplyRu flag and one of the four listed types, so switching ICType to
        ''' CONSTANT turns Ru off without clearing ApplyRu; e.g. ApplyRu True with RU_COEFFICIENT
        ''' gives True, with CONSTANT gives False.
        ''' </summary>
        Public Function EnabledRu() As Boolean
            Return ApplyRu AndAlso (ICType = INITIAL_CONDITION_TYPES.WATERSURFACES_DISCRETE_POINTS OrElse
                                    ICType = INITIAL_CONDITION_TYPES.WATER_SURFACES OrElse
                                    ICType = INITIAL_CONDITION_TYPES.DISCRETE_POINTS OrElse
                                    ICType = INITIAL_CONDITION_TYPES.RU_COEFFICIENT)
        End Function

        ''' <summary>
        ''' Created in the constructor, so every entry has settings for the 1D DAT file option;
        ''' IC_ACUMESDATFILE.Replace copies values into this existing object rather than swapping
        ''' the reference.
        ''' </summary>
        Public ICAcumesh As IC_ACUMESDATFILE
        Public ICFile_New As String 'This holds the temporary File Name, as we use this while running the analysis
        Public ICOriginalFile_New As String  'This holds the original file name as selected from the browse control on the interface
        Public ICAbsolutePath As String = ""
        Public ICReferenceLinking As SYMENIAModelLink
        Public ICReferenceGUID As Guid

        ''' Instance of the FEHM Heat Flow IC Class 
        ''' FEHM - Will create this class when needed, only temperature is not constant in FEHM heat problems
        Private _fehmHeatIC As SVHeat.FehmHeatInitialConditions

        '''' Suction Option information for PWP
        Public Suction_Option As SUCTION_OPTIONS = SUCTION_OPTIONS.no_maximum
        Public Max_Suction As Single

        '''' Am'I applying any Ru function here?
        Public ApplyRu As Boolean = False

        '''' Should I apply Bbar when computing (S.Parameters) ? - most cases this would check to see if the below option is checked, but if you add a control here then the below control would be read depending on this
        Public ApplyBbar As Boolean = False
        Public ApplyBbarWhenPWPisNegative As Boolean = False

        '''' Interpolation method used for discrete points
        Public DiscreteInterpolationIndex As SYMENIA.SVSFEModels.EvneRa.Common.Constant.DISCRETE_INTERPOLATION_METHOD_INDEX = SVSFEModels.EvneRa.Common.Constant.DISCRETE_INTERPOLATION_METHOD_INDEX.Kriging

        ''' <summary>
        ''' Kept out of XML; ICAddedConstantFromSVM serializes the same backing field under the
        ''' element name ICAddedConstant.
        ''' </summary>
        <XmlIgnore()> _
        Public Property ICAddedConstant As Single
            Get
                ICAddedConstant = _ICAddedConstant
            End Get
            Set(value As Single)
                If value <= SINGLETOLERANCE Then
                    _ICAddedConstant = System.Single.NaN
                    Exit Property
                End If
                _ICAddedConstant = value
            End Set
        End Property

        <XmlElement("ICAddedConstant")> _
        Public Property ICAddedConstantFromSVM As String
            Get
                If Single.IsNaN(_ICAddedConstant) Then
                    Return Nothing
                Else
                    Return _ICAddedConstant.ToString
                End If
            End Get
            Set(value As String)
                ' Load path for the added constant: empty, missing or threshold values become NaN,
                ' and other text is parsed by CSng in the current culture.
                If value = "" OrElse CSng(value) <= SINGLETOLERANCE Then
                    _ICAddedConstant = System.Single.NaN
                Else
                    _ICAddedConstant = CSng(value)
                End If
            End Set
        End Property
        ''' <summary>
        ''' NaN until set, and neither InitialCondition nor MarkInitialConditionActive assigns it,
        ''' so a new entry reports IsICAddedConstantValid as False.
        ''' </summary>
        Private _ICAddedConstant As Single = Single.NaN
        Public Function IsICAddedConstantValid() As Boolean
            Return Not _
                (Single.IsNaN(_ICAddedConstant))
        End Function
        Public ICAddedExpression As String
        ''' <summary>
        ''' Starts at None; GetICConstantExpressionTypeName gives the label for whichever choice is
        ''' stored here.
        ''' </summary>
        Public ICAddedType As IC_CONSTANT_EXPRESSION_TYPE = IC_CONSTANT_EXPRESSION_TYPE.None


        'Stress
        Public sigmaX As Single = 1.0
        ''' <summary>
        ''' Stress components default to 1 on the three normal terms and 0 on the three shear terms,
        ''' so a new entry holds an isotropic unit stress until it is changed.
        ''' </summary>
        Public sigmaY As Single = 1.0
        Public sigmaZ As Single = 1.0
        Public sigmaXY As Single = 0.0
        Public sigmaXZ As Single = 0.0
        Public sigmaYZ As Single = 0.0


        ''' <summary>
        ''' Chooses between the model geometry, KoLoading_GroundSurfaceConstant and
        ''' KoLoading_GroundSurfaceExpression, one for each KOLOADINGGROUNDSURFACETYPE member.
        ''' </summary>
        Public KoLoading_GroundSurface_Type As KOLOADINGGROUNDSURFACETYPE = KOLOADINGGROUNDSURFACETYPE.CurrentGeometry
        <XmlIgnore()> _
        Public Property KoLoading_GroundSurfaceConstant As Single
            Get
                KoLoading_GroundSurfaceConstant = _KoLoading_GroundSurfaceConstant
            End Get
            Set(value As Single)
                If value <= SINGLETOLERANCE Then
                    _KoLoading_GroundSurfaceConstant = System.Single.NaN
                    Exit Property
                End If
                _KoLoading_GroundSurfaceConstant = value
            End Set
        End Property

        <XmlElement("KoLoading_GroundSurfaceConstant")> _
        Public Property KoLoading_GroundSurfaceConstantFromSVM As String
            Get
                If Single.IsNaN(_KoLoading_GroundSurfaceConstant) Then
                    Return Nothing
                Else
                    Return _KoLoading_GroundSurfaceConstant.ToString
                End If
            End Get
            Set(value As String)
                If value = "" OrElse CSng(value) <= SINGLETOLERANCE Then
                    _KoLoading_GroundSurfaceConstant = System.Single.NaN
                Else
                    _KoLoading_GroundSurfaceConstant = CSng(value)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Unlike the other constants this one starts at 0.0, not NaN, so
        ''' IsKoLoading_GroundSurfaceConstantValid is True on a new entry and the value 0 is
        ''' serialized.
        ''' </summary>
        Private _KoLoading_GroundSurfaceConstant As Single = 0.0
        Public Function IsKoLoading_GroundSurfaceConstantValid() As Boolean
            Return Not _
                (Single.IsNaN(_KoLoading_GroundSurfaceConstant))
        End Function
        Public KoLoading_GroundSurfaceExpression As String

        ''' <summary>
        ''' Key of the VARIABLE_GRID holding this entry's grid values; INVALID_KEY (-1) means no
        ''' grid, and Remove_ICProcess deletes a grid only when the key differs from -1.
        ''' </summary>
        Public VGKey As Integer = INVALID_KEY
        ''' <summary>
        ''' The DAT file structures are XmlIgnore fields, so after deserialization they are Nothing
        ''' and have to be filled again before GetDatFileStructure_WATERIndex or
        ''' GetDatFileStructure_TemperatureIndex read them.
        ''' </summary>
        <XmlIgnore()> Public DATFileStructure_WATER As EvneRa.Common.Slope_DEF.DATFILESTRUCTURE
        <XmlIgnore()> Public PWP_SplineCoefficient As EvneRa.Common.Slope_DEF.SPLINE_COEFFICIENT
        ''' <summary>
        ''' DiscretePoints is serialized, unlike the DAT structures; MarkInitialConditionActive
        ''' creates it for the two discrete point types, while InitialCondition leaves it Nothing.
        ''' </summary>
        Public DiscretePoints As EvneRa.Common.Slope_DEF.DiscretePoints = Nothing
        <XmlIgnore()> Public DATFileStructure_Stress As EvneRa.Common.Slope_DEF.DATFILESTRUCTURE
        ''' FEHM - leave here, this read in uses the same CAcumesh Settings, Acumesh Is now only used for a temperature IC, there is the original fehm file read for other initial conditions
        ''' FEHM - If only considering temperatures, then of course this would have to retain the acumesh specific settings, and the temperatures values that were also read in.
        <XmlIgnore()> Public DATFileStructure_Temperature As EvneRa.Common.Slope_DEF.DATFILESTRUCTURE
        <XmlIgnore()> Public DATFileStructure_Concentration As EvneRa.Common.Slope_DEF.DATFILESTRUCTURE

        ''' <summary>
        ''' XmlSerializer calls this parameterless constructor as well, so a loaded entry has an
        ''' ICAcumesh object even when the XML holds none.
        ''' </summary>
        Sub New()
            ICAcumesh = New IC_ACUMESDATFILE()
        End Sub
        ''' <summary>
        ''' Returns the DAT file column index for water values, or -1. EvneRa_Stress always gives
        ''' -1, and SVSolid_Stress gives -1 when DATFileStructure_WATER is Nothing; every other
        ''' process reads the water structure.
        ''' </summary>
        Public Function GetDatFileStructure_WATERIndex() As Integer
            Dim DatFileIndex As Integer = -1
            If ICProcess <> IC_VARIABLE_TYPE.EvneRa_Stress AndAlso (Me.DATFileStructure_WATER IsNot Nothing OrElse ICProcess <> IC_VARIABLE_TYPE.SVSolid_Stress) Then
                ' EvneRa_PWP reads indexUw directly; processes that Get_ICProcessIsWATERVariable
                ' accepts try indexHp first, and any remaining process also reads indexUw.
                If ICProcess = IC_VARIABLE_TYPE.EvneRa_PWP Then
                    DatFileIndex = Me.DATFileStructure_WATER.indexUw
                ElseIf SYMENIAInitialConditions.Get_ICProcessIsWATERVariable(Me.ICProcess, Me.ICVariable) Then
                    DatFileIndex = Me.DATFileStructure_WATER.indexHp
                    ' When indexHp is -1 the fallback checks indexUw and then indexH, and the
                    ' later test wins: with indexHp -1, indexUw 3 and indexH 5 the result is 5,
                    ' and with indexH -1 it is 3.
                    If (DatFileIndex = -1) Then
                        If (Me.DATFileStructure_WATER.indexUw <> -1) Then
                            DatFileIndex = Me.DATFileStructure_WATER.indexUw
                        End If
                        If (Me.DATFileStructure_WATER.indexH <> -1) Then
                            DatFileIndex = Me.DATFileStructure_WATER.indexH
                        End If
                    End If
                Else
                    DatFileIndex = Me.DATFileStructure_WATER.indexUw
                End If
            End If
            Return DatFileIndex
        End Function

        ''' <summary>
        ''' Returns indexTe only for SVHeat_Temperature entries whose temperature structure is
        ''' present, and -1 in every other case.
        ''' </summary>
        Public Function GetDatFileStructure_TemperatureIndex() As Integer

            Dim DatFileIndex As Integer = -1
            If Me.DATFileStructure_Temperature IsNot Nothing AndAlso Me.ICProcess = IC_VARIABLE_TYPE.SVHeat_Temperature Then
                DatFileIndex = Me.DATFileStructure_Temperature.indexTe
            End If
            Return DatFileIndex
        End Function

    End Class
    ''' <summary>
    ''' Settings for reading initial values from a 1D DAT results file: the file path, a chosen time
    ''' with its index and unit, an elevation reference with its values, and a grid key.
    ''' validateAcumeshDatFile checks the file and Replace copies settings from another instance.
    ''' </summary>
    <Serializable()> Public Class IC_ACUMESDATFILE
        ''''FEHM - no need for fehm for this region, keep for acumesh 1d temperatures
        Public lstSurfaceOption As List(Of TOP_COORD_REFERENCE) = New List(Of TOP_COORD_REFERENCE)
        Public SurfaceOption As TOP_COORD_REFERENCE = TOP_COORD_REFERENCE.USERINPUT_FIXED_ELEVATION
        Public ChosenTime As Double = 0.0
        Public AbsoluteFilePath As String = ""
        Public timeUnit As TIME_UNIT_ACUMESH = TIME_UNIT_ACUMESH.DAY
        Public timeIndex As Integer = 0
        Public dataGridKey As Integer = -1
        Public ElevationValue As Double = 0.0
        Public XCoordinate As Double = 0.0

        ''' <summary>
        ''' True only when the path is non-empty, the file exists, the data source reports
        ''' ONE_DIMENSION_V after the variable names are assigned, and Variables.Check_aVariable
        ''' accepts the second variable name; every other path, including a missing file, returns
        ''' False.
        ''' </summary>
        Public Function validateAcumeshDatFile(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel) As Boolean
            If AbsoluteFilePath = "" Then
                Return False
            ElseIf File.Exists(AbsoluteFilePath) Then
                Dim theDATFileImporter As New ImportAcuMeshDATFile()
                Dim theDataSourceAcumesh As New SVSBEMeshDataSource()
                theDATFileImporter.Read(AbsoluteFilePath, Nothing, Nothing)
                theDataSourceAcumesh.VariableNames = theDATFileImporter.Variables
                If (theDataSourceAcumesh.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) Then
                    ' Item(1) takes the second name in the variable list, so the first name is
                    ' never the one checked.
                    Dim theVariable As String = theDataSourceAcumesh.VariableNames.Item(1)
                    If Variables.Check_aVariable(objSYMENIAModel.ApplicationID, objSYMENIAModel.svFEModelDataSource, theVariable, True, True, "", "") Then
                        Return True
                    End If
                Else
                    Return False
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Copies every scalar setting from input into this instance, leaving lstSurfaceOption as
        ''' it is, and does nothing for a Nothing input. Copying into the existing object keeps any
        ''' holder of this instance, such as INITIAL_CONDITIONS.ICAcumesh, seeing the new values.
        ''' </summary>
        Public Sub Replace(ByVal input As IC_ACUMESDATFILE)
            If Not IsNothing(input) Then
                SurfaceOption = input.SurfaceOption
                ChosenTime = input.ChosenTime
                AbsoluteFilePath = input.AbsoluteFilePath
                timeUnit = input.timeUnit
                timeIndex = input.timeIndex
                dataGridKey = input.dataGridKey
                ElevationValue = input.ElevationValue
                XCoordinate = input.XCoordinate
            End If
        End Sub

        ''' <summary>
        ''' Short unit labels for the chosen time; a value outside the enum falls back to day, the
        ''' same as DAY.
        ''' </summary>
        Public Function GetTimeUnit_String() As String
            Select Case timeUnit
                Case TIME_UNIT_ACUMESH.DAY
                    Return "day"
                Case TIME_UNIT_ACUMESH.HOUR
                    Return "hr"
                Case TIME_UNIT_ACUMESH.MINUTE
                    Return "min"
                Case TIME_UNIT_ACUMESH.SECOND
                    Return "s"
                Case TIME_UNIT_ACUMESH.YEAR
                    Return "yr"
                Case Else
                    Return "day"
            End Select
        End Function
    End Class


#Region "Build Initial Condition"
    ''' <summary>
    ''' Serialized as Initial_Condition_List with One_Initial_Condition items. It may hold several
    ''' entries with the same process, boundary index and surface index; the readers below choose
    ''' among them by Active and by list order.
    ''' </summary>
    <XmlArray("Initial_Condition_List")>
    <XmlArrayItem("One_Initial_Condition", GetType(INITIAL_CONDITIONS))>
    Public InitialConditionList As New List(Of INITIAL_CONDITIONS)

    ''' <summary>
    ''' Default property that always returns an entry: the first active one matching process,
    ''' ICBNIndex and ICBCSurfaceIndex, otherwise the first match, which it marks Active, otherwise
    ''' a new entry appended to InitialConditionList. A read can therefore change the list and
    ''' Active flags. ICScope and ICVariable are not compared, and the solver, analysis flags and BC
    ''' arguments matter only when an entry is created.
    ''' </summary>
    <XmlIgnore()> _
    Default Public ReadOnly Property [InitialCondition](icProcess As IC_VARIABLE_TYPE, _
                                                theSolver As GlobalSettings.SOLVER, _
                                                blnTransient As Boolean, _
                                                blnConsolidation As Boolean, blnSatLSC As Boolean, _
                                                Optional intBNIndex As Integer = -1, _
                                                Optional intBCSurfaceIndex As Integer = -1, _
                                                Optional theBCICVariable As IC_VARIABLE = Nothing, _
                                                Optional theBCICType As INITIAL_CONDITION_TYPES = Nothing, _
                                                Optional isPseudo3DConsolidationAnalysis As Boolean = False) As INITIAL_CONDITIONS
        Get
            Dim newICP As INITIAL_CONDITIONS
            ' Two passes give an active entry precedence even when an inactive entry with the same
            ' key sits earlier in the list.
            If InitialConditionList.Count > 0 Then
                ' Return 1st Active OR the 1st match
                For ICNumber As Integer = 0 To InitialConditionList.Count - 1
                    newICP = InitialConditionList(ICNumber)

                    ' Return 1st Active
                    If newICP.ICProcess = icProcess AndAlso newICP.Active AndAlso newICP.ICBNIndex = intBNIndex AndAlso newICP.ICBCSurfaceIndex = intBCSurfaceIndex Then
                        Return newICP
                    End If
                Next

                For ICNumber As Integer = 0 To InitialConditionList.Count - 1
                    newICP = InitialConditionList(ICNumber)

                    ' Return 1st match
                    If newICP.ICProcess = icProcess AndAlso newICP.ICBNIndex = intBNIndex AndAlso newICP.ICBCSurfaceIndex = intBCSurfaceIndex Then
                        ' Mark it as Active and return
                        newICP.Active = True
                        ' No matching entry was active in the first pass, so after this assignment
                        ' the returned entry is the only active one for its key.
                        Return newICP
                    End If
                Next
            End If

            ' This Region doesn't have the needed IC-Process

            newICP = New INITIAL_CONDITIONS
            ' The new entry carries the requested key, so the next read with the same arguments
            ' finds it in the first pass instead of creating another.
            newICP.ICBNIndex = intBNIndex
            newICP.ICBCSurfaceIndex = intBCSurfaceIndex
            newICP.ICProcess = icProcess

            ' Because it is "CURRENTLY" not possible to specify different initial conditions for different regions, 
            ' all initial conditions set to global so that no information is lost, although the dialog presents the ic options "per model"

            newICP.ICScope = IC_SCOPE.PER_MODEL

            ' Pseudo 3D consolidation ignores the BC arguments and the default type rules: head
            ' starts with type NONE and every other process with CONSTANT, while the variable
            ' still comes from Get_ICProcess_DefaultICVariable.
            If isPseudo3DConsolidationAnalysis Then
                newICP.ICVariable = Get_ICProcess_DefaultICVariable(newICP.ICProcess, blnConsolidation, blnSatLSC)
                If newICP.ICProcess = IC_VARIABLE_TYPE.SVFlux_Head Then
                    newICP.ICType = INITIAL_CONDITION_TYPES.NONE
                Else
                    newICP.ICType = INITIAL_CONDITION_TYPES.CONSTANT
                End If
            Else
                ' For a BC entry the caller's variable and type are used unchanged; when omitted
                ' they are Nothing, which converts to IC_VARIABLE.NONE and
                ' INITIAL_CONDITION_TYPES.NONE.
                If intBNIndex = -1 Then 'check to see if a global initial condition type or bc initial condition type
                    newICP.ICVariable = Get_ICProcess_DefaultICVariable(newICP.ICProcess, blnConsolidation, blnSatLSC)
                    newICP.ICType = Get_ICVariableType_DefaultICType(newICP.ICProcess, theSolver, blnTransient, blnConsolidation)
                Else
                    newICP.ICVariable = theBCICVariable
                    newICP.ICType = theBCICType
                End If
            End If

            ' The default constant and expression follow the variable chosen above; e.g.
            ' TEMPERATURE gives 25 and an empty expression, HEAD gives 0 and an empty expression.
            newICP.ICConstant = Get_ICVariable_DefaultICConstant(newICP.ICVariable)
            newICP.ICExpression = Get_ICVariable_DefaultICExpression(newICP.ICVariable)

            ' No entry had this key, so the new active entry is the only one for it.
            newICP.Active = True
            InitialConditionList.Add(newICP)
            Return newICP
        End Get
    End Property

    ''' <summary>
    ''' Makes the entry with this exact process, scope, variable, type, boundary index and surface
    ''' index the active one for its process and indices, creating it if absent. Entries with the
    ''' same process and indices but another scope, variable or type are set inactive; other entries
    ''' with the full exact key keep their current Active flag.
    ''' </summary>
    Public Sub MarkInitialConditionActive(icProcess As IC_VARIABLE_TYPE _
            , ICScope As IC_SCOPE, ICVariable As IC_VARIABLE, icType As INITIAL_CONDITION_TYPES _
            , intBNIndex As Integer, intBCSurfaceIndex As Integer)
        Dim icExists As Boolean = False
        Dim newICP As INITIAL_CONDITIONS
        Dim UniqueICId As Integer
        ' The first loop prefers an exact match that is already active, so repeated calls keep the
        ' same entry rather than switching to an earlier inactive duplicate.
        If Me.InitialConditionList IsNot Nothing AndAlso Me.InitialConditionList.Count > 0 Then
            UniqueICId = -1
            ' First check if IC exists in the collection
            For ICNumber As Integer = 0 To InitialConditionList.Count - 1
                newICP = InitialConditionList(ICNumber)

                If (newICP.ICProcess = icProcess AndAlso _
                    newICP.ICScope = ICScope AndAlso _
                    newICP.ICVariable = ICVariable AndAlso _
                    newICP.ICType = icType AndAlso _
                    newICP.ICBNIndex = intBNIndex AndAlso _
                    newICP.ICBCSurfaceIndex = intBCSurfaceIndex AndAlso _
                    newICP.Active) Then
                    UniqueICId = ICNumber

                    icExists = True
                    Exit For
                End If
            Next

            'Now mark all other matching IC, inActive
            For ICNumber As Integer = 0 To InitialConditionList.Count - 1
                newICP = InitialConditionList(ICNumber)

                If (newICP.ICProcess = icProcess AndAlso _
                    newICP.ICScope = ICScope AndAlso _
                    newICP.ICVariable = ICVariable AndAlso _
                    newICP.ICType = icType AndAlso _
                    newICP.ICBNIndex = intBNIndex AndAlso _
                    newICP.ICBCSurfaceIndex = intBCSurfaceIndex) Then

                    ' Reached only when no exact match was active, so the first exact match in
                    ' list order is activated. Example: inactive exact matches at positions 2 and
                    ' 5 leave position 2 active and 5 unchanged.
                    If UniqueICId < 0 Then
                        ' Mark the 1st match as Active
                        UniqueICId = ICNumber
                        newICP.Active = True
                        icExists = True
                    End If
                ElseIf newICP.ICProcess = icProcess AndAlso _
                    newICP.ICBNIndex = intBNIndex AndAlso _
                    newICP.ICBCSurfaceIndex = intBCSurfaceIndex Then

                    ' Mark all others inActive
                    newICP.Active = False
                End If
            Next
        End If

        ' A new entry is built only when no exact match exists at all, and it keeps the caller's
        ' scope rather than the forced PER_MODEL used by InitialCondition.
        If Not icExists Then
            newICP = New INITIAL_CONDITIONS
            newICP.ICBNIndex = intBNIndex
            newICP.ICBCSurfaceIndex = intBCSurfaceIndex
            newICP.ICProcess = icProcess
            newICP.ICScope = ICScope
            newICP.ICVariable = ICVariable
            newICP.ICType = icType

            newICP.ICConstant = Get_ICVariable_DefaultICConstant(newICP.ICVariable)
            newICP.ICExpression = Get_ICVariable_DefaultICExpression(newICP.ICVariable)
            ' Discrete point types get an empty DiscretePoints object so the entry has a container
            ' for its points; other types leave it Nothing.
            If (newICP.ICType = INITIAL_CONDITION_TYPES.DISCRETE_POINTS OrElse newICP.ICType = INITIAL_CONDITION_TYPES.WATERSURFACES_DISCRETE_POINTS) Then
                newICP.DiscretePoints = New EvneRa.Common.Slope_DEF.DiscretePoints()
            End If

            newICP.Active = True

            ' The list may have been set to Nothing, so it is created before Add, matching the
            ' guard at the top of the method.
            If Me.InitialConditionList Is Nothing Then Me.InitialConditionList = New List(Of INITIAL_CONDITIONS)
            Me.InitialConditionList.Add(newICP)
        End If
    End Sub
    ''' <summary>
    ''' Deletes every entry with this process, boundary index and surface index regardless of
    ''' Active, scope or variable, together with the grid named by its VGKey. For a PER_REGION entry
    ''' it also clears the whole ICList of the region at currentRegionID - 1, so currentRegionID is
    ''' 1-based and must point at an existing region whenever such an entry is present.
    ''' </summary>
    Public Sub Remove_ICProcess(icProcess As IC_VARIABLE_TYPE, dataSource As SYMENIAFrontEndModelSource, _
                                currentRegionID As Integer, intBNIndex As Integer, intBCSurfaceIndex As Integer)
        'Remove all the IC of this process
        Dim oneIC As INITIAL_CONDITIONS
        If Me.InitialConditionList.Count > 0 Then
            ' Walks from the end so RemoveAt does not shift entries still to be visited; a forward
            ' loop would skip the entry that follows each removal.
            Dim i As Integer = Me.InitialConditionList.Count - 1
            Do While i >= 0
                oneIC = Me.InitialConditionList(i)

                If oneIC.ICProcess = icProcess AndAlso _
                    oneIC.ICBNIndex = intBNIndex AndAlso _
                    oneIC.ICBCSurfaceIndex = intBCSurfaceIndex Then
                    If oneIC.VGKey <> -1 Then

                        ' Remove from VariableGridList 
                        Me.Delete_VariableGrid(oneIC.VGKey)
                    End If
                    If oneIC.ICScope = IC_SCOPE.PER_REGION Then
                        Dim selectedRegion As OneRegion
                        selectedRegion = dataSource.RegionInfoList(currentRegionID - 1)

                        ' Every IC of the selected region is removed, not only those of this
                        ' process, and this runs once for each matching per-region entry.
                        For iRegionICIndex As Integer = selectedRegion.ICList.Count - 1 To 0 Step -1
                            selectedRegion.ICList.RemoveAt(iRegionICIndex)
                        Next
                    End If

                    InitialConditionList.RemoveAt(i)
                End If
                i -= 1
            Loop

        End If
    End Sub
    ''' <summary>
    ''' This goes through InitialCondition, so it creates and adds the entry when none exists.
    ''' EvneRa uses its PWP process, and every other software uses SVFlux head.
    ''' </summary>
    Public Function Get_GroundWaterInitialCondition(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, _
                                                    ByVal theSolver As GlobalSettings.SOLVER, ByVal blnTransient As Boolean, _
                                                    ByVal blnConsolidation As Boolean, ByVal blnSatLSC As Boolean) As INITIAL_CONDITIONS
        ' Both branches leave the BC index arguments at -1, so this always resolves the global
        ' entry, creating it when absent.
        If softwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
            Return InitialCondition(IC_VARIABLE_TYPE.EvneRa_PWP, theSolver, blnTransient, blnConsolidation, blnSatLSC)
        Else
            Return InitialCondition(IC_VARIABLE_TYPE.SVFlux_Head, theSolver, blnTransient, blnConsolidation, blnSatLSC)
        End If
    End Function
#End Region

#Region "Separate Function into Auxillary Functions"

#Region "Getters for the Enum Types"

    ''' <summary>
    ''' Maps a process to a translation key and translates it. For SVSolid_Stress the void ratio key
    ''' is used only when both blnConsolidation and blnLSC are set; processes without a case return
    ''' an empty string without calling Translate.
    ''' </summary>
    Public Shared Function Get_ICProcessName(ByVal theICProcess As IC_VARIABLE_TYPE, _
                                 ByVal blnConsolidation As Boolean, blnLSC As Boolean) As String
        'Important: To avoid any software compilation: Use local variable string values containing language keywords and translate in return statement
        Dim theString As String = ""
        Select Case theICProcess
            Case IC_VARIABLE_TYPE.IC
                theString = "TR_None"
            Case IC_VARIABLE_TYPE.SVFlux_Head
                theString = "TR_Head"
            Case IC_VARIABLE_TYPE.ChemFlux_Concentration
                theString = "TR_Concentration"
            Case IC_VARIABLE_TYPE.ChemFlux_Gas_Concentration
                theString = "TR_GaseousConcentration"
            Case IC_VARIABLE_TYPE.SVSolid_Stress
                If blnConsolidation Then
                    If blnLSC Then
                        theString = "TR_VoidRatio"
                    Else
                        theString = "TR_Stress"
                    End If
                Else
                    theString = "TR_Stress"
                End If
            Case IC_VARIABLE_TYPE.SVHeat_Temperature
                theString = "TR_Temperature"
            ' VWC and PWP are passed to Translate as plain words, unlike the TR_ keys of the other
            ' cases.
            Case IC_VARIABLE_TYPE.SVHeat_VWC
                theString = "VWC"
            Case IC_VARIABLE_TYPE.SVAirFlow_Pressure
                theString = "TR_AirPressure"
            Case IC_VARIABLE_TYPE.SVAirFlow_Temperature
                theString = "TR_Temperature"
            Case IC_VARIABLE_TYPE.EvneRa_Stress
                theString = "TR_Stress"
            Case IC_VARIABLE_TYPE.EvneRa_PWP
                theString = "PWP"
            Case IC_VARIABLE_TYPE.SVAirFlow_VWC
                theString = "VWC"
            Case IC_VARIABLE_TYPE.Static_Water
                theString = "TR_StaticWaterLevel"
            Case IC_VARIABLE_TYPE.BC
                theString = "TR_BoundaryCondition"
            Case Else
                theString = ""
        End Select

        If theString <> "" Then
            Return GlobalSettings.Language.Translate(theString, Nothing, Nothing, Nothing, Nothing, Nothing)
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' True for SVFlux_Head, EvneRa_PWP and Static_Water whatever the variable, and for BC only
    ''' when the variable is HEAD, so BC with NORMALFLUX gives False; GetDatFileStructure_WATERIndex
    ''' uses this to try indexHp first.
    ''' </summary>
    Public Shared Function Get_ICProcessIsWATERVariable(ByVal theICProcess As IC_VARIABLE_TYPE, theICVariable As IC_VARIABLE) As Boolean
        Select Case theICProcess
            Case IC_VARIABLE_TYPE.SVFlux_Head
                Return True
            Case IC_VARIABLE_TYPE.EvneRa_PWP
                Return True
            Case IC_VARIABLE_TYPE.Static_Water
                Return True
            Case IC_VARIABLE_TYPE.BC
                If (theICVariable = IC_VARIABLE.HEAD) Then
                    Return True
                End If
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Plain labels, not translated; the 3D wording adds layers, matching Has_ICTypeBeenSelected,
    ''' which checks several surfaces per region in 3D.
    ''' </summary>
    Public Shared Function Get_ICScopeName(ByVal theICScope As IC_SCOPE, ByVal theSystem As GeneralDEF.SYSTEM_TYPE) As String
        Select Case theICScope
            Case IC_SCOPE.PER_MODEL
                Return "Global"
            Case IC_SCOPE.PER_REGION
                If theSystem = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Return "Per Region/Layer"
                Else
                    Return "Per Region"
                End If
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Untranslated display labels; members without a case, including NONE, give an empty string.
    ''' </summary>
    Public Shared Function Get_ICInTermsOfVariableName(ByVal theICVariable As IC_VARIABLE) As String
        Select Case theICVariable
            Case IC_VARIABLE.HEAD
                Return "Head"
            Case IC_VARIABLE.PWP
                Return "PWP"
            Case IC_VARIABLE.SATURATION
                Return "Saturation"
            Case IC_VARIABLE.TOTALSTRESS
                Return "Total Stress"
            Case IC_VARIABLE.EFFECTIVESTRESS
                Return "Effective Stress"
            Case IC_VARIABLE.VR
                Return "Void Ratio"
            Case IC_VARIABLE.CONCENTATION
                Return "Concentration"
            Case IC_VARIABLE.GASCONCENTRATION
                Return "Gas Concentration"
            Case IC_VARIABLE.TEMPERATURE
                Return "Temperature"
            Case IC_VARIABLE.VWC
                Return "VWC"
            Case IC_VARIABLE.AIRPRESSURE
                Return "Pore-Air Pressure"
            Case IC_VARIABLE.NORMALFLUX
                Return "Normal Flux"
            Case IC_VARIABLE.SUCTION 'Tree name must match what is used for the data structure
                Return "Suction"
            Case IC_VARIABLE.PRESSUREHEAD 'Tree name must match what is used for the data structure
                Return "Pressure Head"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Short symbols such as h0 or uw0 for each variable; the two stress variables return phrases
    ''' instead of symbols, and NONE gives an empty string.
    ''' </summary>
    Public Shared Function Get_ICVariableString(ByVal theICVariable As IC_VARIABLE) As String
        Select Case theICVariable
            Case IC_VARIABLE.HEAD
                Return "h0"
            Case IC_VARIABLE.PWP
                Return "uw0"
            Case IC_VARIABLE.SATURATION
                Return "Sat0"
            Case IC_VARIABLE.TOTALSTRESS
                Return "Initial Total Stress"
            Case IC_VARIABLE.EFFECTIVESTRESS
                Return "Initial Effective Stress"
            Case IC_VARIABLE.VR
                Return "vr0"
            Case IC_VARIABLE.CONCENTATION
                Return "C0"
            Case IC_VARIABLE.GASCONCENTRATION
                Return "Cg0"
            Case IC_VARIABLE.TEMPERATURE
                Return "Te0"
            Case IC_VARIABLE.VWC
                Return "vwc0"
            Case IC_VARIABLE.AIRPRESSURE
                Return "ua0"
            Case IC_VARIABLE.NORMALFLUX
                Return "flux0"
            Case IC_VARIABLE.SUCTION
                Return "um0"
            Case IC_VARIABLE.PRESSUREHEAD
                Return "hp0"
            Case Else
                Return ""
        End Select
    End Function

#End Region

#Region "Getting Default Values for Enum Types"

    ''' <summary>
    ''' Temperature starts at 25; every other variable, including the concentration cases listed
    ''' explicitly, starts at 0.
    ''' </summary>
    Public Shared Function Get_ICVariable_DefaultICConstant(ByVal theICVariable As IC_VARIABLE) As Single
        Select Case theICVariable
            Case IC_VARIABLE.TEMPERATURE
                Return 25.0
            Case IC_VARIABLE.CONCENTATION
                Return 0.0
            Case IC_VARIABLE.GASCONCENTRATION
                Return 0.0
            Case Else
                Return 0.0
        End Select
    End Function
    ''' <summary>
    ''' Always returns an empty string, since the Select holds only a Case Else.
    ''' </summary>
    Public Shared Function Get_ICVariable_DefaultICExpression(ByVal theICVariable As IC_VARIABLE) As String
        'No default Initial condition at this point
        Select Case theICVariable
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Default variable per process. SVSolid_Stress depends on the analysis: TOTALSTRESS without
    ''' consolidation, EFFECTIVESTRESS with it, and VR when blnSatLSC is also set; IC, BC and LEGACY
    ''' fall to NONE.
    ''' </summary>
    Public Shared Function Get_ICProcess_DefaultICVariable(ByVal theICProcess As IC_VARIABLE_TYPE, ByVal blnConsolidation As Boolean, blnSatLSC As Boolean) As IC_VARIABLE
        'Important: No error check, must be called only if relevant
        Select Case theICProcess
            Case IC_VARIABLE_TYPE.SVFlux_Head
                Return IC_VARIABLE.HEAD
            Case IC_VARIABLE_TYPE.ChemFlux_Concentration
                Return IC_VARIABLE.CONCENTATION
            Case IC_VARIABLE_TYPE.ChemFlux_Gas_Concentration
                Return IC_VARIABLE.GASCONCENTRATION
            Case IC_VARIABLE_TYPE.SVSolid_Stress
                If blnConsolidation Then
                    If blnSatLSC Then
                        Return IC_VARIABLE.VR
                    Else
                        Return IC_VARIABLE.EFFECTIVESTRESS
                    End If
                Else
                    Return IC_VARIABLE.TOTALSTRESS
                End If
            Case IC_VARIABLE_TYPE.SVHeat_Temperature
                Return IC_VARIABLE.TEMPERATURE
            Case IC_VARIABLE_TYPE.SVHeat_VWC
                Return IC_VARIABLE.VWC
            Case IC_VARIABLE_TYPE.SVAirFlow_Pressure
                Return IC_VARIABLE.AIRPRESSURE
            Case IC_VARIABLE_TYPE.SVAirFlow_Temperature
                Return IC_VARIABLE.TEMPERATURE
            Case IC_VARIABLE_TYPE.EvneRa_Stress
                Return IC_VARIABLE.TOTALSTRESS
            Case IC_VARIABLE_TYPE.EvneRa_PWP
                Return IC_VARIABLE.PWP
            Case IC_VARIABLE_TYPE.SVAirFlow_VWC
                Return IC_VARIABLE.VWC
            Case IC_VARIABLE_TYPE.Static_Water
                Return IC_VARIABLE.HEAD
            Case Else
                Return IC_VARIABLE.NONE
        End Select
    End Function

    ''' <summary>
    ''' Variable a PRIMARY_TRN initial condition is expressed in; Get_AvailableICTypes offers
    ''' PRIMARY_TRN only when the requested variable equals this value, so a process returning NONE
    ''' gets it only for a NONE request.
    ''' </summary>
    Public Shared Function Get_PrimaryTRNICVariable(ByVal theICProcess As IC_VARIABLE_TYPE) As IC_VARIABLE
        Select Case theICProcess
            Case IC_VARIABLE_TYPE.SVFlux_Head
                Return IC_VARIABLE.HEAD
            Case IC_VARIABLE_TYPE.ChemFlux_Concentration
                Return IC_VARIABLE.CONCENTATION
            Case IC_VARIABLE_TYPE.ChemFlux_Gas_Concentration
                Return IC_VARIABLE.GASCONCENTRATION
            Case IC_VARIABLE_TYPE.SVSolid_Stress
                'Should either return effective stress or void ratio, return nothing to work around this
                Return IC_VARIABLE.NONE
            Case IC_VARIABLE_TYPE.SVHeat_Temperature
                Return IC_VARIABLE.TEMPERATURE
            Case IC_VARIABLE_TYPE.SVHeat_VWC
                Return IC_VARIABLE.VWC
            Case IC_VARIABLE_TYPE.SVAirFlow_Pressure
                Return IC_VARIABLE.AIRPRESSURE
            Case IC_VARIABLE_TYPE.SVAirFlow_Temperature
                Return IC_VARIABLE.TEMPERATURE
            Case IC_VARIABLE_TYPE.EvneRa_Stress
                Return IC_VARIABLE.NONE 'There is no Primary stress variable
            Case IC_VARIABLE_TYPE.EvneRa_PWP
                Return IC_VARIABLE.NONE 'There is no Primary PWP variable
            Case IC_VARIABLE_TYPE.SVAirFlow_VWC
                Return IC_VARIABLE.VWC
            Case IC_VARIABLE_TYPE.Static_Water
                Return IC_VARIABLE.HEAD
            Case Else
                Return IC_VARIABLE.NONE
        End Select
    End Function

    ''' <summary>
    ''' Variables that may be chosen for a process, with the default variable first for most
    ''' processes; an unlisted process gets a one-item list holding NONE rather than an empty list.
    ''' </summary>
    Public Shared Function Get_ICProcess_AvailableICVariables(ByVal theICProcess As IC_VARIABLE_TYPE, _
                                                              ByVal blnConsolidation As Boolean, blnSatLSC As Boolean) As List(Of IC_VARIABLE)
        Dim theVariableList As New List(Of IC_VARIABLE)
        Select Case theICProcess
            Case IC_VARIABLE_TYPE.SVFlux_Head
                theVariableList.Add(IC_VARIABLE.HEAD)
                theVariableList.Add(IC_VARIABLE.PWP)
            Case IC_VARIABLE_TYPE.ChemFlux_Concentration
                theVariableList.Add(IC_VARIABLE.CONCENTATION)
            Case IC_VARIABLE_TYPE.ChemFlux_Gas_Concentration
                theVariableList.Add(IC_VARIABLE.GASCONCENTRATION)
            Case IC_VARIABLE_TYPE.SVSolid_Stress
                ' With consolidation, VR is added after EFFECTIVESTRESS only when blnSatLSC is
                ' set; without consolidation TOTALSTRESS is the only choice.
                If blnConsolidation Then
                    theVariableList.Add(IC_VARIABLE.EFFECTIVESTRESS)
                    If (blnSatLSC) Then
                        theVariableList.Add(IC_VARIABLE.VR)
                    End If
                Else
                    theVariableList.Add(IC_VARIABLE.TOTALSTRESS)
                End If
            Case IC_VARIABLE_TYPE.SVHeat_Temperature
                theVariableList.Add(IC_VARIABLE.TEMPERATURE)
            Case IC_VARIABLE_TYPE.SVHeat_VWC
                theVariableList.Add(IC_VARIABLE.VWC)
            Case IC_VARIABLE_TYPE.SVAirFlow_Pressure
                theVariableList.Add(IC_VARIABLE.AIRPRESSURE)
            Case IC_VARIABLE_TYPE.SVAirFlow_Temperature
                theVariableList.Add(IC_VARIABLE.TEMPERATURE)
            Case IC_VARIABLE_TYPE.EvneRa_Stress
                theVariableList.Add(IC_VARIABLE.TOTALSTRESS)
            Case IC_VARIABLE_TYPE.EvneRa_PWP
                theVariableList.Add(IC_VARIABLE.PWP)
                theVariableList.Add(IC_VARIABLE.HEAD)
                theVariableList.Add(IC_VARIABLE.SUCTION)
                theVariableList.Add(IC_VARIABLE.PRESSUREHEAD)
            Case IC_VARIABLE_TYPE.SVAirFlow_VWC
                theVariableList.Add(IC_VARIABLE.VWC)
            Case IC_VARIABLE_TYPE.Static_Water
                theVariableList.Add(IC_VARIABLE.HEAD)
            Case IC_VARIABLE_TYPE.BC
                theVariableList.Add(IC_VARIABLE.HEAD)
                theVariableList.Add(IC_VARIABLE.NORMALFLUX)
            Case Else
                theVariableList.Add(IC_VARIABLE.NONE)
        End Select
        Return theVariableList
    End Function
    ''' <summary>
    ''' Types without a case keep an empty key, which is still passed to Translate. GRID is labelled
    ''' as discrete points under EvneRa, and PRIMARY_TRN uses the software name as its key.
    ''' </summary>
    Public Shared Function getICTypeName(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                         ByVal ICtype As INITIAL_CONDITION_TYPES,
                                         ByVal theSystem As GeneralDEF.SYSTEM_TYPE) As String 'Former Name was - Get_IC_Type_Name
        Dim theString As String = ""
        Select Case ICtype
            Case INITIAL_CONDITION_TYPES.EXPRESSION
                theString = "TR_Expression"
            Case INITIAL_CONDITION_TYPES.CONSTANT
                theString = "TR_Constant"
            Case INITIAL_CONDITION_TYPES.GRID
                If (softwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA) Then
                    theString = "TR_DiscretePoints"
                Else
                    theString = "TR_Grid"
                End If
            Case INITIAL_CONDITION_TYPES.NONE
                theString = "TR_None"
            Case INITIAL_CONDITION_TYPES.PRIMARY_TRN
                theString = GlobalSettings.GetSoftwareName(softwareID)
            Case INITIAL_CONDITION_TYPES.TABLE_FILE
                theString = "TR_TableFileTBL"
            Case INITIAL_CONDITION_TYPES.TRANSFER_FILE
                theString = "TR_TransferFileTRN"
            Case INITIAL_CONDITION_TYPES.ACUMESH_DAT_FILE_1D
                theString = "TR_ACUMESHResultsDATFile1D"
            Case INITIAL_CONDITION_TYPES.DAT_FILE
                theString = "TR_ACUMESHResultsDATFile"
            Case INITIAL_CONDITION_TYPES.REFERENCE_LINK
                theString = "TR_ResultFileLinking"
            Case INITIAL_CONDITION_TYPES.DISCRETE_POINTS
                theString = "Discrete Points"
            ' EVNERA and the other software share the water surface and water table wording; only
            ' SVSOLID switches to piezometric wording, with 3D giving a surface and other systems
            ' a line.
            Case INITIAL_CONDITION_TYPES.WATERSURFACES_DISCRETE_POINTS
                ' Has Discrete points option in SVOSlope and SVOSolid
                ' for SVSolid it displayed as piezometric surface/line
                If (softwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA) Then
                    If (theSystem = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        theString = "Water Surfaces - Discrete Points Hybrid"
                    Else
                        theString = "Water Table - Discrete Points Hybrid"
                    End If
                ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
                    If theSystem = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        theString = "Piezometric Surface - Discrete Points Hybrid"
                    Else
                        theString = "Piezometric Line - Discrete Points Hybrid"
                    End If
                Else

                    If (theSystem = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        theString = "Water Surfaces - Discrete Points Hybrid"
                    Else
                        theString = "Water Table - Discrete Points Hybrid"
                    End If
                End If
            ' Same split as the hybrid case but through TR_ keys: EVNERA and other software get
            ' water surfaces in 3D or water table otherwise, SVSOLID gets piezometric surface or
            ' lines.
            Case INITIAL_CONDITION_TYPES.WATER_SURFACES
                If softwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
                    If (theSystem = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        theString = "TR_WaterSurfaces"
                    Else
                        ''' this used to be water table in 2D
                        theString = "TR_WaterTable"
                    End If
                ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
                    If (theSystem = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        theString = "TR_PiezometricSurface"
                    Else
                        theString = "TR_PiezometericLines"
                    End If

                Else
                    If (theSystem = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        theString = "TR_WaterSurfaces"
                    Else
                        ''' this used to be water table in 2D
                        theString = "TR_WaterTable"
                    End If
                End If
            Case INITIAL_CONDITION_TYPES.STATICWATERLEVELS
                theString = "TR_StaticPiezometricLevel"
            Case INITIAL_CONDITION_TYPES.DEFORMEDSTATICWATERLEVELS
                theString = "TR_DeformedStaticPiezometricLevel"
            Case INITIAL_CONDITION_TYPES.GSDEFORMEDSTATICWATERLEVEL
                theString = "TR_DeformedGroundSurfaceStaticPiezometricLevel"
            Case INITIAL_CONDITION_TYPES.RU_COEFFICIENT
                theString = "Ru Coefficient Per Material"
            Case INITIAL_CONDITION_TYPES.K0_LOADING
                theString = "Ko-Loading"
            Case INITIAL_CONDITION_TYPES.ABSOLUTEPATH
                theString = "TR_TransferFileTRNAbsolutePath"
            Case INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE
                theString = "TR_ACUMESHResultsDATFileAbsolutePath"
                ''' FEHM Option to extract temperature .7o from fehm code (separate)
            Case INITIAL_CONDITION_TYPES.FEHM_INIT
                theString = "TR_TemperatureGradientEquation"
            Case INITIAL_CONDITION_TYPES.CALCULATED
                theString = "TR_Calculated"

        End Select
        Return GlobalSettings.Language.Translate(theString, Nothing, Nothing, Nothing, Nothing, Nothing)

    End Function
    ''' <summary>
    ''' Untranslated labels; WATER_SURFACES_ONLY reads as surfaces in 3D and as a table otherwise,
    ''' and an undefined value gives an empty string.
    ''' </summary>
    Public Shared Function getDiscretePointsDisplayOptionName(ByVal display_option As DISCRETE_POINTS_HYBRID_DISPLAY, ByVal bln3D As Boolean) As String
        Dim theString As String = ""

        Select Case display_option
            Case DISCRETE_POINTS_HYBRID_DISPLAY.DISCRETE_POINTS_ONLY
                theString = "Discrete Points only"
            Case DISCRETE_POINTS_HYBRID_DISPLAY.NONE
                theString = "None"
            Case DISCRETE_POINTS_HYBRID_DISPLAY.WATER_SURFACES_ONLY
                If (bln3D) Then
                    theString = "Water Surfaces only"
                Else
                    theString = "Water Table only"
                End If
        End Select
        Return theString
    End Function

    ''' <summary>
    ''' Translated name of a discrete points variable; only PWP, PRESSUREHEAD, HEAD and SUCTION have
    ''' names, and any other variable passes an empty key to Translate.
    ''' </summary>
    Public Shared Function getDiscretePointsVariableNameFromICType(ByVal ICVariable As IC_VARIABLE) As String
        Dim theString As String = ""
        Select Case ICVariable
            Case IC_VARIABLE.PWP
                theString = "Pore Water Pressure"
            Case IC_VARIABLE.PRESSUREHEAD
                theString = "Pressure Head"
            Case IC_VARIABLE.HEAD
                theString = "Total Head"
            Case IC_VARIABLE.SUCTION
                theString = "Suction"
            Case Else
                theString = ""
        End Select
        Return GlobalSettings.Language.Translate(theString, Nothing, Nothing, Nothing, Nothing, Nothing)

    End Function
    ''' <summary>
    ''' Unit category for the same four variables: pressure for PWP and SUCTION, length for the two
    ''' heads, empty otherwise; it gives the same answers as
    ''' getDiscretePointsVariableUnitsFromICVariable.
    ''' </summary>
    Public Shared Function getDiscretePointsVariableUnitsFromICType(ByVal ICVariable As IC_VARIABLE) As String
        Dim theString As String = ""
        Select Case ICVariable
            Case IC_VARIABLE.PWP
                theString = "pressure"
            Case IC_VARIABLE.PRESSUREHEAD
                theString = "length"
            Case IC_VARIABLE.HEAD
                theString = "length"
            Case IC_VARIABLE.SUCTION
                theString = "pressure"
            Case Else
                theString = ""
        End Select
        Return theString

    End Function
    Public Shared Function getDiscretePointsVariableUnitsFromICVariable(ByVal ICvariable As IC_VARIABLE) As String
        Dim theString As String = ""
        Select Case ICvariable
            Case IC_VARIABLE.PWP
                theString = "pressure"
            Case IC_VARIABLE.PRESSUREHEAD
                theString = "length"
            Case IC_VARIABLE.HEAD
                theString = "length"
            Case IC_VARIABLE.SUCTION
                theString = "pressure"
            Case Else
                theString = ""
        End Select
        Return theString
    End Function
    ''' <summary>
    ''' True for DAT_FILE, the three water surface and discrete point types, RU_COEFFICIENT and
    ''' NONE; e.g. DAT_FILE gives True and CONSTANT gives False.
    ''' </summary>
    Public Shared Function EvneRaPWPOption(ByVal ICType As INITIAL_CONDITION_TYPES) As Boolean
        If ((ICType = INITIAL_CONDITION_TYPES.DAT_FILE OrElse ICType = INITIAL_CONDITION_TYPES.DISCRETE_POINTS OrElse ICType = INITIAL_CONDITION_TYPES.WATERSURFACES_DISCRETE_POINTS OrElse ICType = INITIAL_CONDITION_TYPES.WATER_SURFACES OrElse ICType = INITIAL_CONDITION_TYPES.RU_COEFFICIENT) OrElse ICType = INITIAL_CONDITION_TYPES.NONE) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Default IC type for a new global entry. For SVFlux_Head consolidation takes precedence and
    ''' gives CALCULATED; otherwise a transient run gives CONSTANT under FEHM or GP and PRIMARY_TRN
    ''' under other solvers, and a steady run gives NONE. Example: head, transient, no
    ''' consolidation, FLEXPDE gives PRIMARY_TRN.
    ''' </summary>
    Public Shared Function Get_ICVariableType_DefaultICType(ByVal theICProcess As IC_VARIABLE_TYPE, _
                                                            theSolver As GlobalSettings.SOLVER, _
                                                            ByVal blnTransient As Boolean, ByVal blnConsolidation As Boolean) As INITIAL_CONDITION_TYPES
        Select Case theICProcess
            Case IC_VARIABLE_TYPE.IC
                Return INITIAL_CONDITION_TYPES.NONE
            Case IC_VARIABLE_TYPE.SVFlux_Head
                If blnConsolidation Then
                    Return INITIAL_CONDITION_TYPES.CALCULATED
                Else
                    If blnTransient Then
                        ''FEHM IC default is a constant value for all solvers of Fehm
                        If theSolver = GlobalSettings.SOLVER.FEHM Then
                            Return INITIAL_CONDITION_TYPES.CONSTANT
                        ElseIf theSolver = GlobalSettings.SOLVER.GP Then
                            Return INITIAL_CONDITION_TYPES.CONSTANT
                        Else
                            Return INITIAL_CONDITION_TYPES.PRIMARY_TRN
                        End If
                    Else
                        Return INITIAL_CONDITION_TYPES.NONE
                    End If
                End If
            Case IC_VARIABLE_TYPE.ChemFlux_Concentration
                Return INITIAL_CONDITION_TYPES.CONSTANT
            Case IC_VARIABLE_TYPE.ChemFlux_Gas_Concentration
                Return INITIAL_CONDITION_TYPES.CONSTANT
            Case IC_VARIABLE_TYPE.SVSolid_Stress
                If blnConsolidation Then
                    Return INITIAL_CONDITION_TYPES.CONSTANT
                Else
                    Return INITIAL_CONDITION_TYPES.NONE
                End If
            ' Temperature follows the same solver rule as transient head, without the
            ' consolidation branch.
            Case IC_VARIABLE_TYPE.SVHeat_Temperature
                If blnTransient Then
                    ' FEHM - different governing equation, will need to read Fehm 7o file for this type of fehm temperature IC 
                    If theSolver = GlobalSettings.SOLVER.FEHM Then
                        Return INITIAL_CONDITION_TYPES.CONSTANT
                    ElseIf theSolver = GlobalSettings.SOLVER.GP Then
                        Return INITIAL_CONDITION_TYPES.CONSTANT
                    Else
                        Return INITIAL_CONDITION_TYPES.PRIMARY_TRN
                    End If
                Else
                    Return INITIAL_CONDITION_TYPES.NONE
                End If
            ' SVHeat_VWC and SVAirFlow_VWC default to BY_SOIL regardless of the flags.
            Case IC_VARIABLE_TYPE.SVHeat_VWC
                Return INITIAL_CONDITION_TYPES.BY_SOIL
            Case IC_VARIABLE_TYPE.SVAirFlow_Pressure
                If blnTransient Then
                    Return INITIAL_CONDITION_TYPES.CONSTANT
                Else
                    Return INITIAL_CONDITION_TYPES.NONE
                End If
            Case IC_VARIABLE_TYPE.SVAirFlow_Temperature
                If blnTransient Then
                    Return INITIAL_CONDITION_TYPES.CONSTANT
                Else
                    Return INITIAL_CONDITION_TYPES.NONE
                End If
            Case IC_VARIABLE_TYPE.EvneRa_Stress
                Return INITIAL_CONDITION_TYPES.DAT_FILE
            Case IC_VARIABLE_TYPE.EvneRa_PWP
                'No default for PWP Initial condition at this point
                Return INITIAL_CONDITION_TYPES.NONE
            Case IC_VARIABLE_TYPE.SVAirFlow_VWC
                Return INITIAL_CONDITION_TYPES.BY_SOIL
            Case IC_VARIABLE_TYPE.Static_Water
                Return INITIAL_CONDITION_TYPES.GSDEFORMEDSTATICWATERLEVEL
            Case IC_VARIABLE_TYPE.BC
                Return INITIAL_CONDITION_TYPES.DAT_FILE
            Case Else
                Return INITIAL_CONDITION_TYPES.NONE
        End Select
    End Function

    ''' <summary>
    ''' True for the six listed types; every other type, including ACUMESH_DAT_FILE_1D and
    ''' REFERENCE_LINK, gives False.
    ''' </summary>
    Public Shared Function ICTypeRequiresInputFile(theICType As INITIAL_CONDITION_TYPES) As Boolean
        Select Case theICType
            Case INITIAL_CONDITION_TYPES.PRIMARY_TRN,
                INITIAL_CONDITION_TYPES.TABLE_FILE,
                INITIAL_CONDITION_TYPES.TRANSFER_FILE,
                INITIAL_CONDITION_TYPES.DAT_FILE,
                INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE,
                INITIAL_CONDITION_TYPES.ABSOLUTEPATH
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Builds the IC types offered for a process in three stages: a centrifuge model limits head to
    ''' CONSTANT; a pseudo 3D model offers NONE, CALCULATED for head, and CONSTANT; otherwise every
    ''' enum member is tested in numeric order. Most rules test SelectedSolver, but a few use the
    ''' data source's CurrentSolver, so results differ when those two solvers differ.
    ''' </summary>
    Public Shared Function Get_AvailableICTypes(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel,
                                                ByVal theICProcess As IC_VARIABLE_TYPE,
                                                ByVal theICVariable As IC_VARIABLE) As List(Of INITIAL_CONDITION_TYPES)
        Dim theICTypeList As New List(Of INITIAL_CONDITION_TYPES)

        ' If we have centrifuge analysis then allow only constant IC type on WATER IC processes
        If theICProcess = IC_VARIABLE_TYPE.SVFlux_Head _
            AndAlso objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis() Then
            theICTypeList.Add(INITIAL_CONDITION_TYPES.CONSTANT)
            Return theICTypeList
        End If

        ' Null-conditional access gives Nothing when a settings object is missing.
        ' GetValueOrDefault(True) lets Nothing into the block, but the inner test then needs
        ' HasValue, so the pseudo 3D list is used only when the flag is present and True and a
        ' Pseudo3DModel exists.
        Dim isPseudo3DAnalysis As Boolean? = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings?.SolidModelSettings?.Pseudo3DAnalysis
        If isPseudo3DAnalysis.GetValueOrDefault(True) Then
            If (objSYMENIAModel.svFEModelDataSource.Pseudo3DModel IsNot Nothing AndAlso
                isPseudo3DAnalysis.HasValue) Then
                theICTypeList.Add(INITIAL_CONDITION_TYPES.NONE)
                If theICProcess = IC_VARIABLE_TYPE.SVFlux_Head Then
                    theICTypeList.Add(INITIAL_CONDITION_TYPES.CALCULATED)
                End If
                theICTypeList.Add(INITIAL_CONDITION_TYPES.CONSTANT)
                Return theICTypeList
            End If
        End If

        ' Enum.GetValues returns members sorted by value, so the returned list keeps the enum's
        ' numeric order.
        Dim Values As Array = [Enum].GetValues(GetType(INITIAL_CONDITION_TYPES))
        ' Each case only filters: a Continue For drops the type and falling out of the Select adds
        ' it, while Case Else drops any member not named, so a new enum member is never offered
        ' until it gets its own case.
        For Each theICType As INITIAL_CONDITION_TYPES In Values
            Select Case theICType
                ' NONE is dropped for head in a transient run unless GP is selected, for head when
                ' GeneralCode.Check_ExcessPWPBCPresent reports True, for solid stress with general
                ' consolidation, for transient heat and air flow processes, and always for the two
                ' concentration processes, Static_Water and BC.
                Case INITIAL_CONDITION_TYPES.NONE
                    ' WATER Processes: Not available in Transient Seepage Analysis
                    If theICProcess = IC_VARIABLE_TYPE.SVFlux_Head AndAlso
                    objSYMENIAModel.svFEModelDataSource.TransientProblem AndAlso objSYMENIAModel.SelectedSolver <> GlobalSettings.SOLVER.GP Then Continue For 'Note: In the wizard case, we pass in the analysis which is currently being defined
                    If theICProcess = IC_VARIABLE_TYPE.SVFlux_Head AndAlso
                    GeneralCode.Check_ExcessPWPBCPresent(objSYMENIAModel.svFEModelDataSource, False, 0) Then Continue For

                    If (theICProcess = IC_VARIABLE_TYPE.SVSolid_Stress AndAlso objSYMENIAModel.svFEModelDataSource.HasGeneralConsolidation()) OrElse
                    (theICProcess = IC_VARIABLE_TYPE.SVHeat_Temperature AndAlso objSYMENIAModel.svFEModelDataSource.TransientProblem) OrElse
                    (theICProcess = IC_VARIABLE_TYPE.SVAirFlow_Pressure AndAlso objSYMENIAModel.svFEModelDataSource.TransientProblem) OrElse
                    (theICProcess = IC_VARIABLE_TYPE.SVAirFlow_Temperature AndAlso objSYMENIAModel.svFEModelDataSource.TransientProblem) Then
                        Continue For
                    End If

                    Select Case theICProcess
                        Case IC_VARIABLE_TYPE.ChemFlux_Concentration
                            Continue For
                        Case IC_VARIABLE_TYPE.ChemFlux_Gas_Concentration
                            Continue For
                    End Select
                    Select Case theICProcess
                        Case IC_VARIABLE_TYPE.Static_Water
                            Continue For
                        Case IC_VARIABLE_TYPE.BC
                            Continue For
                    End Select
                ' EXPRESSION, TABLE_FILE, ABSOLUTEPATH, PRIMARY_TRN and TRANSFER_FILE all require
                ' FLEXPDE as the selected solver and are never offered for BC.
                Case INITIAL_CONDITION_TYPES.EXPRESSION
                    'Expression not to be available in FEHM, yet
                    If objSYMENIAModel.SelectedSolver <> GlobalSettings.SOLVER.FLEXPDE Then Continue For
                    'Expression not to be available for BC
                    If theICProcess = IC_VARIABLE_TYPE.BC Then Continue For
                Case INITIAL_CONDITION_TYPES.CONSTANT
                    'A constant initial condition cannot be used for setting Trace Gas BC
                    If theICProcess = IC_VARIABLE_TYPE.BC Then Continue For
                ' GRID is dropped for BC, for head in a 1D system unless GP is selected, and for
                ' ChemFlux_Concentration when the data source's current solver is FEHM.
                Case INITIAL_CONDITION_TYPES.GRID
                    If (theICProcess = IC_VARIABLE_TYPE.SVFlux_Head AndAlso ((objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) AndAlso objSYMENIAModel.SelectedSolver <> GlobalSettings.SOLVER.GP)) OrElse
                    (theICProcess = IC_VARIABLE_TYPE.ChemFlux_Concentration AndAlso objSYMENIAModel.svFEModelDataSource.CurrentSolver = GlobalSettings.SOLVER.FEHM) Then Continue For
                    If theICProcess = IC_VARIABLE_TYPE.BC Then Continue For
                Case INITIAL_CONDITION_TYPES.TABLE_FILE
                    If objSYMENIAModel.SelectedSolver <> GlobalSettings.SOLVER.FLEXPDE Then Continue For
                    If theICProcess = IC_VARIABLE_TYPE.BC Then Continue For
                Case INITIAL_CONDITION_TYPES.ABSOLUTEPATH
                    'Absolute path not used in FEHM
                    If objSYMENIAModel.SelectedSolver <> GlobalSettings.SOLVER.FLEXPDE Then Continue For
                    If theICProcess = IC_VARIABLE_TYPE.BC Then Continue For
                ' PRIMARY_TRN is also dropped for SVAirFlow_Temperature and whenever theICVariable
                ' differs from Get_PrimaryTRNICVariable; head requested as PWP loses it, head
                ' requested as HEAD keeps it.
                Case INITIAL_CONDITION_TYPES.PRIMARY_TRN
                    'Not available for air flow temperature
                    If objSYMENIAModel.SelectedSolver <> GlobalSettings.SOLVER.FLEXPDE OrElse
                    (theICProcess = IC_VARIABLE_TYPE.SVAirFlow_Temperature) Then Continue For
                    If theICProcess = IC_VARIABLE_TYPE.BC Then Continue For 'Note: In the wizard case, we pass in the analysis which is currently being defined
                    Dim thePrimaryICVariable As IC_VARIABLE = Get_PrimaryTRNICVariable(theICProcess)
                    If theICVariable <> thePrimaryICVariable Then Continue For
                Case INITIAL_CONDITION_TYPES.TRANSFER_FILE
                    If objSYMENIAModel.SelectedSolver <> GlobalSettings.SOLVER.FLEXPDE Then Continue For
                    If theICProcess = IC_VARIABLE_TYPE.BC Then Continue For
                ' Needs FLEXPDE selected, a 2D or 3D system for the application, and one of the
                ' five listed heat, head and stress processes.
                Case INITIAL_CONDITION_TYPES.ACUMESH_DAT_FILE_1D
                    'Acumesh only available in 2D and 3D for the appropriate processes
                    If objSYMENIAModel.SelectedSolver <> GlobalSettings.SOLVER.FLEXPDE OrElse
                    Not (objSYMENIAModel.GetSystemType(objSYMENIAModel.ApplicationID) = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION OrElse
                    objSYMENIAModel.GetSystemType(objSYMENIAModel.ApplicationID) = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) OrElse
                    Not (theICProcess = IC_VARIABLE_TYPE.SVHeat_Temperature OrElse
                    theICProcess = IC_VARIABLE_TYPE.SVFlux_Head OrElse
                    theICProcess = IC_VARIABLE_TYPE.SVSolid_Stress OrElse
                    theICProcess = IC_VARIABLE_TYPE.EvneRa_PWP OrElse
                    theICProcess = IC_VARIABLE_TYPE.EvneRa_Stress) Then
                        Continue For
                    End If

                    If theICProcess = IC_VARIABLE_TYPE.ChemFlux_Concentration AndAlso
                        objSYMENIAModel.svFEModelDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
                        Continue For
                    End If
                ' The DAT file, absolute-path DAT file and reference link types share one filter.
                ' They are kept only for EvneRa_PWP, EvneRa_Stress, SVSolid_Stress, SVFlux_Head,
                ' Static_Water, SVHeat_Temperature, ChemFlux_Concentration and BC, then dropped
                ' for head, temperature and concentration under a selected FLEXPDE solver, for
                ' concentration under a current FEHM solver, and for BC under FLEXPDE. Example:
                ' SVFlux_Head with FEHM selected keeps all three.
                Case INITIAL_CONDITION_TYPES.DAT_FILE, INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE, INITIAL_CONDITION_TYPES.REFERENCE_LINK
                    If (theICProcess = IC_VARIABLE_TYPE.SVAirFlow_Pressure AndAlso objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEHM) OrElse
                    (theICProcess = IC_VARIABLE_TYPE.SVAirFlow_Temperature AndAlso objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEHM) OrElse
                    (theICProcess = IC_VARIABLE_TYPE.ChemFlux_Gas_Concentration AndAlso objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEHM) OrElse
                    (theICProcess <> IC_VARIABLE_TYPE.EvneRa_PWP AndAlso
                    theICProcess <> IC_VARIABLE_TYPE.EvneRa_Stress AndAlso
                    theICProcess <> IC_VARIABLE_TYPE.SVSolid_Stress AndAlso
                    theICProcess <> IC_VARIABLE_TYPE.SVFlux_Head AndAlso
                    theICProcess <> IC_VARIABLE_TYPE.Static_Water AndAlso theICProcess <> IC_VARIABLE_TYPE.SVHeat_Temperature AndAlso theICProcess <> IC_VARIABLE_TYPE.ChemFlux_Concentration AndAlso theICProcess <> IC_VARIABLE_TYPE.BC) OrElse
                    (theICProcess = IC_VARIABLE_TYPE.SVFlux_Head AndAlso objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FLEXPDE) OrElse
                    (theICProcess = IC_VARIABLE_TYPE.SVHeat_Temperature AndAlso objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FLEXPDE) OrElse
                    (theICProcess = IC_VARIABLE_TYPE.SVAirFlow_Pressure AndAlso objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FLEXPDE) OrElse
                    (theICProcess = IC_VARIABLE_TYPE.SVAirFlow_Temperature AndAlso objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FLEXPDE) OrElse
                    (theICProcess = IC_VARIABLE_TYPE.ChemFlux_Concentration AndAlso objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FLEXPDE) OrElse
                    (theICProcess = IC_VARIABLE_TYPE.ChemFlux_Gas_Concentration AndAlso objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FLEXPDE) OrElse
                    (theICProcess = IC_VARIABLE_TYPE.ChemFlux_Concentration AndAlso objSYMENIAModel.svFEModelDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM) Then
                        Continue For
                    End If
                    If theICProcess = IC_VARIABLE_TYPE.BC AndAlso objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FLEXPDE Then Continue For

                ' Offered only when the data source has EvneRa, the running software is EvneRa,
                ' and the global entry for the process is not per region.
                Case INITIAL_CONDITION_TYPES.DISCRETE_POINTS, INITIAL_CONDITION_TYPES.WATERSURFACES_DISCRETE_POINTS
                    'Only available for EvneRa with Per Model option
                    If objSYMENIAModel.svFEModelDataSource.HasEvneRa AndAlso
                    GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
                        ' The scope test reads the global entry through
                        ' svFEModelDataSource.InitialCondition, so the offered list depends on the
                        ' scope already stored for the process.
                        If objSYMENIAModel.svFEModelDataSource.InitialCondition(theICProcess, -1, -1).ICScope = IC_SCOPE.PER_REGION Then Continue For
                    Else
                        Continue For
                    End If
                ' WATER_SURFACES is kept only for EvneRa_PWP and SVFlux_Head outside the two 1D
                ' systems and PLAN_2D.
                Case INITIAL_CONDITION_TYPES.WATER_SURFACES
                    If (theICProcess <> IC_VARIABLE_TYPE.EvneRa_PWP AndAlso theICProcess <> IC_VARIABLE_TYPE.SVFlux_Head) OrElse
                        (objSYMENIAModel.svFEModelDataSource.SystemType() = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) Then Continue For
                    If objSYMENIAModel.svFEModelDataSource.SystemType() = GeneralDEF.SYSTEM_TYPE.PLAN_2D Then Continue For

                ' STATICWATERLEVELS follows the same system rule as WATER_SURFACES but only for
                ' Static_Water.
                Case INITIAL_CONDITION_TYPES.STATICWATERLEVELS
                    If theICProcess <> IC_VARIABLE_TYPE.Static_Water OrElse
                        (objSYMENIAModel.svFEModelDataSource.SystemType() = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) Then Continue For
                    If objSYMENIAModel.svFEModelDataSource.SystemType() = GeneralDEF.SYSTEM_TYPE.PLAN_2D Then Continue For
                ' DEFORMEDSTATICWATERLEVELS needs Static_Water in a TWO_DIMMENSION system, while
                ' GSDEFORMEDSTATICWATERLEVEL below needs only Static_Water.
                Case INITIAL_CONDITION_TYPES.DEFORMEDSTATICWATERLEVELS
                    If theICProcess <> IC_VARIABLE_TYPE.Static_Water Then Continue For
                    If objSYMENIAModel.svFEModelDataSource.SystemType() <> GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then Continue For
                Case INITIAL_CONDITION_TYPES.GSDEFORMEDSTATICWATERLEVEL
                    If theICProcess <> IC_VARIABLE_TYPE.Static_Water Then Continue For
                ' RU_COEFFICIENT is offered only for EvneRa_PWP.
                Case INITIAL_CONDITION_TYPES.RU_COEFFICIENT
                    If theICProcess <> IC_VARIABLE_TYPE.EvneRa_PWP Then Continue For
                ' K0_LOADING is offered only for SVSolid_Stress and only when the data source has
                ' no general consolidation.
                Case INITIAL_CONDITION_TYPES.K0_LOADING
                    If theICProcess <> IC_VARIABLE_TYPE.SVSolid_Stress Then Continue For
                    If (theICProcess = IC_VARIABLE_TYPE.SVSolid_Stress AndAlso objSYMENIAModel.svFEModelDataSource.HasGeneralConsolidation()) Then Continue For
                ' FEHM_INIT needs FEHM selected, the SVHeat_Temperature process, and a data source
                ' without SVFlux.
                Case INITIAL_CONDITION_TYPES.FEHM_INIT
                    If objSYMENIAModel.SelectedSolver <> GlobalSettings.SOLVER.FEHM Then Continue For
                    If theICProcess <> IC_VARIABLE_TYPE.SVHeat_Temperature Then Continue For
                    If objSYMENIAModel.svFEModelDataSource.HasSVFlux Then Continue For

                Case INITIAL_CONDITION_TYPES.CALCULATED
                    'Calculated only available for saturated consolidation problems on the head process
                    If (theICProcess <> IC_VARIABLE_TYPE.SVFlux_Head) OrElse
                    (objSYMENIAModel.svFEModelDataSource.HasSaturatedConsolidation = False) Then Continue For
                Case Else
                    Continue For
            End Select
            theICTypeList.Add(theICType)
        Next
        Return theICTypeList
    End Function

    ''' <summary>
    ''' Reports whether a type is in use for a process. A PER_MODEL global entry is compared
    ''' directly; otherwise each region is asked for its entry on each surface index from
    ''' intNSurfaces - 1 down to 1, and the first entry with the type returns True.
    ''' </summary>
    Public Shared Function Has_ICTypeBeenSelected(ByVal svDataSource As SYMENIAFrontEndModelSource,
                                                  ByVal theICProcess As IC_VARIABLE_TYPE, ByVal theICType As INITIAL_CONDITION_TYPES) As Boolean
        '' Manage the By Region settings
        Dim existingIC As INITIAL_CONDITIONS
        Dim existingICRegion As OneRegion
        existingIC = svDataSource.InitialCondition(theICProcess, -1, -1)
        If (existingIC Is Nothing) Then
            Return False
        Else
            If (existingIC.ICScope = IC_SCOPE.PER_MODEL) Then
                If (existingIC.ICType = theICType) Then
                    Return True
                Else
                    Return False
                End If
            Else 'By Region
                Dim intNSurfaces As Integer
                ' With 2 surfaces the loop below visits only index 1, so 1D and 2D check one entry
                ' per region; in 3D it visits SurfaceInfoList.Count - 1 indices and never index 0.
                intNSurfaces = 2 ''For 1D and 2D

                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    intNSurfaces = svDataSource.SurfaceInfoList.Count
                End If
                'Checking the initial condition of each region surface
                For iRegionIndex As Integer = 0 To svDataSource.RegionInfoList.Count - 1
                    existingICRegion = svDataSource.RegionInfoList(iRegionIndex)
                    For iSurfaceNumber As Integer = intNSurfaces - 1 To 1 Step -1
                        existingIC = existingICRegion(theICProcess, iSurfaceNumber, svDataSource.CurrentSolver(),
                                                          svDataSource.TransientProblem,
                                                          svDataSource.HasGeneralConsolidation,
                                                          svDataSource.HasSaturatedLargeStrainConsolidation())
                        If existingIC.ICType = theICType Then
                            Return True
                        End If
                    Next iSurfaceNumber
                Next
                Return False
            End If
        End If
    End Function

#End Region

#Region "IC Constant/ Expression Values"

    ''' <summary>
    ''' Returns Nothing for a value outside the three members.
    ''' </summary>
    Public Shared Function GetICConstantExpressionTypeName(ByVal ICConstantExpressionType As IC_CONSTANT_EXPRESSION_TYPE) As String
        Select Case ICConstantExpressionType
            Case IC_CONSTANT_EXPRESSION_TYPE.None
                Return "None"
            Case IC_CONSTANT_EXPRESSION_TYPE.Constant
                Return "Constant"
            Case IC_CONSTANT_EXPRESSION_TYPE.Expression
                Return "Expression"
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Builds a new list on each call, so callers may change it; all three choices are always
    ''' offered.
    ''' </summary>
    Public Shared Function ICConstantExpressionTypesAvailable() As List(Of IC_CONSTANT_EXPRESSION_TYPE)
        ''This logic may need to be adjusted depending on the IC Variable
        Return New List(Of IC_CONSTANT_EXPRESSION_TYPE) From {IC_CONSTANT_EXPRESSION_TYPE.None, IC_CONSTANT_EXPRESSION_TYPE.Constant, IC_CONSTANT_EXPRESSION_TYPE.Expression}
    End Function

    ''' <summary>
    ''' Returns the label key itself without translating, unlike Get_ICProcessName, so callers
    ''' translate it when they need display text.
    ''' </summary>
    Public Shared Function Get_KoGSTypeName(ByVal theKoGSType As KOLOADINGGROUNDSURFACETYPE) As String
        'Important: To avoid any software compilation: Use local variable string values containing language keywords and translate in return statement
        Dim theString As String = ""
        Select Case theKoGSType
            Case KOLOADINGGROUNDSURFACETYPE.CurrentGeometry
                theString = "TR_ModelGroundSurfaceElevation"
            Case KOLOADINGGROUNDSURFACETYPE.Constant
                theString = "TR_Constant"
            Case KOLOADINGGROUNDSURFACETYPE.Expression
                theString = "TR_Expression"
            Case Else
                theString = ""
        End Select
        Return theString
    End Function
#End Region

#Region "Surface Option Types"
    ''' <summary>
    ''' Returns every TOP_COORD_REFERENCE member in numeric order; the Select has empty branches, so
    ''' no member is filtered out.
    ''' </summary>
    Public Shared Function GetSurfaceOptionTypes(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel) As List(Of TOP_COORD_REFERENCE)
        Dim retVal As New List(Of TOP_COORD_REFERENCE)
        Dim Values As Array = System.Enum.GetValues(GetType(TOP_COORD_REFERENCE))
        For Each theType As TOP_COORD_REFERENCE In Values
            Select Case theType
                Case TOP_COORD_REFERENCE.USERINPUT_FIXED_ELEVATION
                Case Else
            End Select
            retVal.Add(theType)
        Next theType
        Return retVal
    End Function
    ''' <summary>
    ''' Translated label for each elevation reference; a value outside the enum passes an empty key
    ''' to Translate.
    ''' </summary>
    Public Shared Function getTopCoordRefTypeName(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                         ByVal ICtype As TOP_COORD_REFERENCE,
                                         ByVal theSystem As GeneralDEF.SYSTEM_TYPE) As String
        Dim theString As String = ""
        Select Case ICtype
            Case TOP_COORD_REFERENCE.USERINPUT_FIXED_ELEVATION
                theString = "TR_UserInputElevationAcumesh1D"
            Case TOP_COORD_REFERENCE.FIXED_ELEVATION_IN2D_AT_X_COORD
                theString = "TR_FixedElevationin2DatXCoordAcumesh1D"
        End Select
        Return GlobalSettings.Language.Translate(theString, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Function
#End Region

#Region "Grid Calculations"
    ''' <summary>
    ''' True only when the grid with this key has values and none of them has IsSet = 0. A key with
    ''' no grid gives a default structure whose dataValueList is Nothing, so it returns False
    ''' without a message; missing points return False and, when blnMessage is set, show a warning
    ''' with their count.
    ''' </summary>
    Public Function VG_CheckMissingDataFlex(ByVal Key As Integer, ByVal blnMessage As Boolean) As Boolean
        Dim VG As SYMENIAInitialConditions.VARIABLE_GRID
        VG = Me.Get_VariableGrid(Key)
        If Not IsNothing(VG) AndAlso Not IsNothing(VG.dataValueList) AndAlso (VG.dataValueList.Count > 0) Then

            Dim MissingDataCount As Integer = 0
            For Ix As Integer = 0 To VG.dataValueList.Count - 1
                ' Each item is unboxed as DATA_VALUE, so any other item type in the list makes
                ' CType throw.
                If CType(VG.dataValueList(Ix), SYMENIAInitialConditions.DATA_VALUE).IsSet = 0 Then
                    MissingDataCount += 1
                End If
            Next Ix

            If (MissingDataCount > 0) Then
                If blnMessage Then MessageBox.Show(GlobalSettings.Language.Translate("{param1}VariableGridPointsAreMissingData", MissingDataCount.ToString, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("CheckMissingData", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    <XmlArray("Variable_Grid_List")>
    <XmlArrayItem("Variable_Grids", GetType(VARIABLE_GRID))>
    Public VariableGridList As New List(Of VARIABLE_GRID)
    ''' <summary>
    ''' Linear search returning a copy of the first grid with this key. When none matches, or the
    ''' list is Nothing, Nothing becomes a default VARIABLE_GRID with Key 0 and Nothing lists, so
    ''' callers test its lists rather than the result itself.
    ''' </summary>
    Public Function Get_VariableGrid(ByVal Key As Integer) As VARIABLE_GRID
        If Me.VariableGridList Is Nothing Then Return Nothing
        For Ix As Integer = 0 To Me.VariableGridList.Count - 1
            Dim VG As SYMENIAInitialConditions.VARIABLE_GRID
            VG = Me.VariableGridList(Ix)
            If VG.Key = Key Then
                Return VG
            End If
        Next Ix
        Return Nothing
    End Function
    ''' <summary>
    ''' Removes every grid with this key, walking backwards so RemoveAt does not skip an element.
    ''' </summary>
    Public Sub Delete_VariableGrid(ByVal Key As Integer)
        If Me.VariableGridList Is Nothing Then Exit Sub
        For Ix As Integer = Me.VariableGridList.Count - 1 To 0 Step -1
            Dim VG As SYMENIAInitialConditions.VARIABLE_GRID = Me.VariableGridList(Ix)
            If VG.Key = Key Then
                Me.VariableGridList.RemoveAt(Ix)
            End If
        Next Ix
    End Sub
    ''' <summary>
    ''' Renames only the first grid with currentKey. The copy is written back by index because
    ''' changing the local structure alone would leave the list unchanged.
    ''' </summary>
    Public Sub ChangeKey_VariableGrid(ByVal currentKey As Integer, ByVal newKey As Integer)
        If Me.VariableGridList Is Nothing Then Exit Sub
        For Ix As Integer = 0 To Me.VariableGridList.Count - 1
            Dim VG As SYMENIAInitialConditions.VARIABLE_GRID
            VG = Me.VariableGridList(Ix)
            If VG.Key = currentKey Then
                VG.Key = newKey
                Me.VariableGridList(Ix) = VG
                Exit Sub
            End If
        Next Ix
    End Sub
    ''' <summary>
    ''' Finds the grid cell containing (x, y, and z in 3D) and interpolates its corner values into
    ''' theValue, returning False when there is no usable grid or the point lies outside. The grid
    ''' is read from svDataSource.InitialConditionSettings. 1D systems interpolate linearly along
    ''' one axis; 2D and 3D pass four or eight corners to SYMENIAUtilities.Geometry. theValue is
    ''' left unchanged on a False return.
    ''' </summary>
    Public Function Calculate_Value_From_Grid(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal theVGKey As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByRef theValue As Double) As Boolean
        Dim theVG As SYMENIAInitialConditions.VARIABLE_GRID
        theVG = svDataSource.InitialConditionSettings.Get_VariableGrid(theVGKey)

        ''  Care should be taken to make sure that the number of columns and rows should be >=2
        ''  Steps:
        ''    If (x,y) are out of the region defined by the grid
        ''       return false
        ''    Else
        ''       do Linear interpolation
        ''  Note: Verify the grid coordinates are sorted in ascending
        ''        order before getting into the Calculation

        Dim xCount, yCount, zCount As Integer

        Dim ii As Integer
        Dim firstX, secondX, firstY, secondY, firstZ, secondZ As Double
        Dim firstXIndex, firstYIndex, firstZIndex As Integer
        Dim isCoordinateFound As Boolean
        Dim tempSingle As Double
        isCoordinateFound = False
        ' A grid that was not found arrives as a default structure, and IsNothing on a structure
        ' is False, so the gridX and gridY checks that follow are what reject it.
        If (IsNothing(theVG)) Then
            Return False
        ElseIf (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) AndAlso theVG.gridX Is Nothing Then
            Return False
        ElseIf (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) AndAlso theVG.gridY Is Nothing Then
            Return False
        ElseIf (theVG.gridX Is Nothing OrElse theVG.gridY Is Nothing) Then
            Return False
        Else

            ' The padding works on new lists, so the stored grid is left as it is. After padding,
            ' the axis has two equal coordinates, and only a point exactly on that coordinate
            ' falls inside it. In 2D and 3D the values of the single row or column are repeated
            ' for the added coordinate, so the value indices below stay inside the list.
            Dim nX As Integer = theVG.gridX.Count
            Dim nY As Integer = theVG.gridY.Count
            If nX = 1 Then
                theVG.gridX = New ArrayList From {theVG.gridX(0), theVG.gridX(0)}
            End If
            If nY = 1 Then
                theVG.gridY = New ArrayList From {theVG.gridY(0), theVG.gridY(0)}
            End If
            xCount = theVG.gridX.Count
            yCount = theVG.gridY.Count
            ' Example: a 2D grid with nX = 1, nY = 3 and values v0, v1, v2 becomes xCount = 2,
            ' yCount = 3 with values v0, v0, v1, v1, v2, v2, so each row holds its single value at
            ' both padded x positions. The outer division counts z layers, repeating the same
            ' mapping for each layer in 3D.
            If (nX = 1 OrElse nY = 1) AndAlso (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION OrElse svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                Dim paddedValues As New ArrayList
                For ii = 0 To (theVG.dataValueList.Count \ (nX * nY)) * xCount * yCount - 1
                    paddedValues.Add(theVG.dataValueList((ii \ (xCount * yCount)) * nX * nY + Math.Min((ii \ xCount) Mod yCount, nY - 1) * nX + Math.Min(ii Mod xCount, nX - 1)))
                Next
                theVG.dataValueList = paddedValues
            End If
            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' zCount stays 0 outside 3D, and the z search below runs only in 3D.
                zCount = theVG.gridZ.Count
            End If
            ' The x interval is searched for every system type, including ONE_DIMENSION_V, so x
            ' must lie within gridX there too. Bounds are inclusive and the first bracketing pair
            ' wins: with gridX 0, 10, 20 and x = 10 the interval index is 0.
            For ii = 0 To xCount - 2
                tempSingle = CDbl(theVG.gridX(ii))
                ' Coordinates are rounded with RoundToFullDec for the comparison only; the
                ' interpolation below uses the unrounded grid values.
                firstX = SYMENIA.CalroTec.Extensions.MiscExtensions.RoundToFullDec(tempSingle)
                tempSingle = CDbl(theVG.gridX(ii + 1))
                secondX = SYMENIA.CalroTec.Extensions.MiscExtensions.RoundToFullDec(tempSingle)
                If (x >= Math.Min(firstX, secondX) AndAlso x <= Math.Max(firstX,
                                                                             secondX)) Then
                    isCoordinateFound = True
                    firstXIndex = ii
                    Exit For
                End If
            Next
            If (isCoordinateFound) Then
                isCoordinateFound = False
                ' The y search runs only after an x interval was found, and the flag is reset so a
                ' y miss returns False.
                For ii = 0 To yCount - 2
                    tempSingle = CDbl(theVG.gridY(ii))
                    firstY = SYMENIA.CalroTec.Extensions.MiscExtensions.RoundToFullDec(tempSingle)
                    tempSingle = CDbl(theVG.gridY(ii + 1))
                    secondY = SYMENIA.CalroTec.Extensions.MiscExtensions.RoundToFullDec(tempSingle)
                    If (y >= Math.Min(firstY, secondY) AndAlso y <= Math.Max(firstY,
                                                                                 secondY)) Then
                        isCoordinateFound = True
                        firstYIndex = ii
                        Exit For
                    End If
                Next
            End If

            If (isCoordinateFound And svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                isCoordinateFound = False
                For ii = 0 To zCount - 2
                    tempSingle = CDbl(theVG.gridZ(ii))
                    firstZ = SYMENIA.CalroTec.Extensions.MiscExtensions.RoundToFullDec(tempSingle)
                    tempSingle = CDbl(theVG.gridZ(ii + 1))
                    secondZ = SYMENIA.CalroTec.Extensions.MiscExtensions.RoundToFullDec(tempSingle)
                    If (z >= Math.Min(firstZ, secondZ) AndAlso z <= Math.Max(firstZ, secondZ)) Then
                        isCoordinateFound = True
                        firstZIndex = ii
                        Exit For
                    End If
                Next
            End If
            If (Not isCoordinateFound) Then
                Return False
            Else
                ' Now Interpolate Using x and y
                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                    Dim y2, y1 As Double
                    y1 = CType(theVG.dataValueList(firstYIndex), DATA_VALUE).Value
                    y2 = CType(theVG.dataValueList(firstYIndex + 1), DATA_VALUE).Value
                    Dim x1, x2 As Double
                    x1 = theVG.gridY(firstYIndex)
                    x2 = theVG.gridY(firstYIndex + 1)
                    theValue = y1 + ((y2 - y1) * (y - x1) / (x2 - x1))
                ElseIf (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                    Dim y2, y1 As Double
                    y1 = CType(theVG.dataValueList(firstXIndex), DATA_VALUE).Value
                    y2 = CType(theVG.dataValueList(firstXIndex + 1), DATA_VALUE).Value
                    Dim x1, x2 As Double
                    x1 = theVG.gridX(firstXIndex)
                    x2 = theVG.gridX(firstXIndex + 1)
                    theValue = y1 + ((y2 - y1) * (x - x1) / (x2 - x1))
                ElseIf (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION) Then
                    ' Corners are passed as (x0, y0), (x1, y0), (x1, y1), (x0, y1), each with its
                    ' value at index xCount * row + column; e.g. xCount = 4, column 1 and row 2
                    ' use indices 9, 10, 14 and 13.
                    theValue = SYMENIAUtilities.Geometry.GetZValueFromRectangle(x, y, CDbl(theVG.gridX(firstXIndex)),
                     CDbl(theVG.gridY(firstYIndex)),
                     CType(theVG.dataValueList(xCount * firstYIndex + firstXIndex), DATA_VALUE).Value,
                     CDbl(theVG.gridX(firstXIndex + 1)), CDbl(theVG.gridY(firstYIndex)),
                    CType(theVG.dataValueList(xCount * firstYIndex + firstXIndex + 1), DATA_VALUE).Value,
                       CDbl(theVG.gridX(firstXIndex + 1)), CDbl(theVG.gridY(firstYIndex + 1)),
                        CType(theVG.dataValueList(xCount * (firstYIndex + 1) + firstXIndex + 1), DATA_VALUE).Value,
                         CDbl(theVG.gridX(firstXIndex)), CDbl(theVG.gridY(firstYIndex + 1)),
                        CType(theVG.dataValueList(xCount * (firstYIndex + 1) + firstXIndex), DATA_VALUE).Value)
                ElseIf (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                    ' Bottom layer first, then top, each in the same corner order as 2D; the layer
                    ' offset is xCount * yCount * zIndex, so with xCount 4, yCount 3 and layer 1
                    ' every index grows by 12.
                    theValue =
                        SYMENIAUtilities.Geometry.GetZValueFromCubic(x, y, z, CDbl(theVG.gridX(firstXIndex)), CDbl(theVG.gridY(firstYIndex)), CDbl(theVG.gridZ(firstZIndex)),
                       CType(theVG.dataValueList(xCount * yCount * firstZIndex + xCount * firstYIndex + firstXIndex), DATA_VALUE).Value,
                            CDbl(theVG.gridX(firstXIndex + 1)), CDbl(theVG.gridY(firstYIndex)), CDbl(theVG.gridZ(firstZIndex)),
                       CType(theVG.dataValueList(xCount * yCount * firstZIndex + xCount * firstYIndex + firstXIndex + 1), DATA_VALUE).Value,
                      CDbl(theVG.gridX(firstXIndex + 1)), CDbl(theVG.gridY(firstYIndex + 1)), CDbl(theVG.gridZ(firstZIndex)),
                       CType(theVG.dataValueList(xCount * yCount * firstZIndex + xCount * (firstYIndex + 1) + firstXIndex + 1), DATA_VALUE).Value,
                         CDbl(theVG.gridX(firstXIndex)), CDbl(theVG.gridY(firstYIndex + 1)), CDbl(theVG.gridZ(firstZIndex)),
                       CType(theVG.dataValueList(xCount * yCount * firstZIndex + xCount * (firstYIndex + 1) + firstXIndex), DATA_VALUE).Value,
                         CDbl(theVG.gridX(firstXIndex)), CDbl(theVG.gridY(firstYIndex)), CDbl(theVG.gridZ(firstZIndex + 1)),
                       CType(theVG.dataValueList(xCount * yCount * (firstZIndex + 1) + xCount * firstYIndex + firstXIndex), DATA_VALUE).Value,
                             CDbl(theVG.gridX(firstXIndex + 1)), CDbl(theVG.gridY(firstYIndex)), CDbl(theVG.gridZ(firstZIndex + 1)),
                        CType(theVG.dataValueList(xCount * yCount * (firstZIndex + 1) + xCount * firstYIndex + firstXIndex + 1), DATA_VALUE).Value,
                      CDbl(theVG.gridX(firstXIndex + 1)), CDbl(theVG.gridY(firstYIndex + 1)), CDbl(theVG.gridZ(firstZIndex + 1)),
                       CType(theVG.dataValueList(xCount * yCount * (firstZIndex + 1) + xCount * (firstYIndex + 1) + firstXIndex + 1), DATA_VALUE).Value,
                         CDbl(theVG.gridX(firstXIndex)), CDbl(theVG.gridY(firstYIndex + 1)), CDbl(theVG.gridZ(firstZIndex + 1)),
                       CType(theVG.dataValueList(xCount * yCount * (firstZIndex + 1) + xCount * (firstYIndex + 1) + firstXIndex), DATA_VALUE).Value)

                End If
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' Reads a text table from Result_Files_Path + strFileName and interpolates a value at (x, y,
    ''' and z in 3D). The file needs a line starting with x and the count, then that many x values,
    ''' the same for y and, in 3D, z, then a line starting with data followed by the values with x
    ''' varying fastest. A missing section or a count mismatch returns False; exceptions are shown
    ''' in a message box and also return False.
    ''' </summary>
    Public Function Calculate_Value_From_TBL(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal strFileName As String, ByVal x As Double, ByVal y As Double, ByVal z As Double, ByRef theValue As Double) As Boolean
        Dim theValueList As New List(Of Single), strReadLine As String, strReadFields() As String
        Dim xList As New List(Of Double), yList As New List(Of Double), zList As New List(Of Double), xCount As Integer, yCount As Integer, zCount As Integer, ii As Integer
        Dim requiredCount As Integer
        Dim FileStr As FileStream = Nothing, TxtStr As StreamReader = Nothing
        Dim isSuccess As Boolean = False
        Dim InvarnOverflow As System.Globalization.CultureInfo = Nothing
        Try
            ' The file name is joined directly to Result_Files_Path, so that setting has to end
            ' with a path separator for the file to be found.
            strFileName = svDataSource.GlobalModelSettings.Result_Files_Path + strFileName
            If File.Exists(strFileName) Then
                ' Read the file
                InvarnOverflow = System.Globalization.CultureInfo.CurrentCulture
                Dim ci As System.Globalization.CultureInfo = CType(System.Threading.Thread.CurrentThread.CurrentCulture.Clone(), System.Globalization.CultureInfo)
                ci.NumberFormat = New System.Globalization.NumberFormatInfo()
                System.Threading.Thread.CurrentThread.CurrentCulture = ci

                FileStr = New FileStream(strFileName, FileMode.Open, FileAccess.Read)
                TxtStr = New StreamReader(FileStr)
                isSuccess = False
                ' Skips lines until one starts with x in either case, takes the first other
                ' non-empty field as xCount, and stops; e.g. "x 3" gives 3. Lines are split on
                ' single spaces, so runs of spaces leave empty fields, which are ignored.
                While TxtStr.Peek() > -1  'look for X here
                    strReadLine = Trim(TxtStr.ReadLine())
                    If strReadLine.StartsWith("x", StringComparison.CurrentCultureIgnoreCase) Then
                        strReadFields = strReadLine.Split(New Char() {" "c})
                        For ii = 0 To UBound(strReadFields)
                            If Trim(strReadFields(ii)) <> "" AndAlso Trim(strReadFields(ii)).ToLower <> "x" Then
                                xCount = Trim(strReadFields(ii))
                                isSuccess = True
                                Exit While ' Now that we found the counts, read the values
                            End If
                        Next
                    End If
                End While
                If isSuccess Then
                    ' Values may span several lines with several per line; reading stops once
                    ' xList holds at least xCount values, so extra values on the last line are
                    ' kept.
                    While TxtStr.Peek() > -1 AndAlso xList.Count < xCount
                        strReadLine = Trim(TxtStr.ReadLine())
                        strReadFields = strReadLine.Split(New Char() {" "c})
                        For ii = 0 To UBound(strReadFields)
                            If Trim(strReadFields(ii)) <> "" Then
                                xList.Add(Trim(strReadFields(ii)))
                            End If
                        Next
                    End While
                End If
                isSuccess = False
                ' The y header is searched after the x values, so it must follow them in the file,
                ' as z must follow y.
                While TxtStr.Peek() > -1
                    strReadLine = Trim(TxtStr.ReadLine())
                    If strReadLine.StartsWith("y", StringComparison.CurrentCultureIgnoreCase) Then
                        strReadFields = strReadLine.Split(New Char() {" "c})
                        For ii = 0 To UBound(strReadFields)
                            If Trim(strReadFields(ii)) <> "" AndAlso Trim(strReadFields(ii)).ToLower <> "y" Then
                                yCount = Trim(strReadFields(ii))
                                isSuccess = True
                                Exit While
                            End If
                        Next
                    End If
                End While
                If isSuccess Then
                    While TxtStr.Peek() > -1 AndAlso yList.Count < yCount
                        strReadLine = Trim(TxtStr.ReadLine())
                        strReadFields = strReadLine.Split(New Char() {" "c})
                        For ii = 0 To UBound(strReadFields)
                            If Trim(strReadFields(ii)) <> "" Then
                                yList.Add(Trim(strReadFields(ii)))
                            End If
                        Next
                    End While
                End If
                ' If this is 3D, then get zValues
                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

                    ' z coordinates are read only in 3D, so a z section in a 2D file is skipped
                    ' while searching for the data line.
                    isSuccess = False
                    While TxtStr.Peek() > -1
                        strReadLine = Trim(TxtStr.ReadLine())
                        If strReadLine.StartsWith("z", StringComparison.CurrentCultureIgnoreCase) Then
                            strReadFields = strReadLine.Split(New Char() {" "c})
                            For ii = 0 To UBound(strReadFields)
                                If Trim(strReadFields(ii)) <> "" AndAlso Trim(strReadFields(ii)).ToLower <> "z" Then
                                    zCount = Trim(strReadFields(ii))
                                    isSuccess = True
                                    Exit While
                                End If
                            Next
                        End If
                    End While
                    If isSuccess Then
                        While TxtStr.Peek() > -1 AndAlso zList.Count < zCount
                            strReadLine = Trim(TxtStr.ReadLine())
                            strReadFields = strReadLine.Split(New Char() {" "c})
                            For ii = 0 To UBound(strReadFields)
                                If Trim(strReadFields(ii)) <> "" Then
                                    zList.Add(Trim(strReadFields(ii)))
                                End If
                            Next
                        End While
                    End If
                End If

                ' Now Look for the Data
                isSuccess = False
                ' Any lines between the last coordinate block and the line starting with data are
                ' skipped.
                While TxtStr.Peek() > -1
                    strReadLine = Trim(TxtStr.ReadLine())
                    If strReadLine.StartsWith("data", StringComparison.CurrentCultureIgnoreCase) Then
                        isSuccess = True
                        Exit While
                    End If
                End While

                ' Now read the values
                If isSuccess Then
                    isSuccess = False
                    ' requiredCount is xCount * yCount, times zCount in 3D; e.g. 4 by 3 by 2 needs
                    ' 24 values, and reading 25 because the last line holds an extra value fails
                    ' the equality check below.
                    requiredCount = xCount * yCount
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then requiredCount *= zCount
                    While TxtStr.Peek() > -1 AndAlso theValueList.Count < requiredCount
                        strReadLine = Trim(TxtStr.ReadLine())
                        strReadFields = strReadLine.Split(New Char() {" "c})
                        For ii = 0 To UBound(strReadFields)
                            If Trim(strReadFields(ii)) <> "" Then
                                theValueList.Add(Trim(strReadFields(ii)))
                            End If
                        Next
                    End While
                End If
                If theValueList.Count = requiredCount Then
                    isSuccess = True
                End If
            End If

            ' Now Interpolate
            If (isSuccess) Then
                Dim x1Index As Integer, y1Index As Integer, z1Index As Integer
                Dim FlagFound As Boolean = False
                For ii = 0 To xCount - 2
                    ' Unlike the grid search this assumes ascending coordinates and widens each
                    ' interval by 0.001; with xList 0 and 1, x = 1.0005 still lands in interval 0.
                    If x >= xList(ii) - 0.001 AndAlso x <= xList(ii + 1) + 0.001 Then
                        FlagFound = True
                        x1Index = ii
                        Exit For
                    End If
                Next
                If FlagFound Then
                    FlagFound = False
                    For ii = 0 To yCount - 2
                        If y >= yList(ii) - 0.001 AndAlso y <= yList(ii + 1) + 0.001 Then
                            FlagFound = True
                            y1Index = ii
                            Exit For
                        End If
                    Next
                End If
                If FlagFound And svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    FlagFound = False
                    For ii = 0 To zCount - 2
                        If z >= zList(ii) - 0.001 AndAlso z <= zList(ii + 1) + 0.001 Then
                            FlagFound = True
                            z1Index = ii
                            Exit For
                        End If
                    Next
                End If

                If Not FlagFound Then
                    Return False
                Else
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        ' Corner order and index layout match Calculate_Value_From_Grid; CSng
                        ' narrows the interpolated Double to Single precision before it is stored
                        ' in theValue.
                        theValue = CSng(SYMENIAUtilities.Geometry.GetZValueFromCubic(x, y, z,
                            xList(x1Index), yList(y1Index), zList(z1Index), theValueList(xCount * yCount * z1Index + xCount * y1Index + x1Index),
                            xList(x1Index + 1), yList(y1Index), zList(z1Index), theValueList(xCount * yCount * z1Index + xCount * y1Index + x1Index + 1),
                            xList(x1Index + 1), yList(y1Index + 1), zList(z1Index), theValueList(xCount * yCount * z1Index + xCount * (y1Index + 1) + x1Index + 1),
                            xList(x1Index), yList(y1Index + 1), zList(z1Index), theValueList(xCount * yCount * z1Index + xCount * (y1Index + 1) + x1Index),
                            xList(x1Index), yList(y1Index), zList(z1Index + 1), theValueList(xCount * yCount * (z1Index + 1) + xCount * y1Index + x1Index),
                            xList(x1Index + 1), yList(y1Index), zList(z1Index + 1), theValueList(xCount * yCount * (z1Index + 1) + xCount * y1Index + x1Index + 1),
                            xList(x1Index + 1), yList(y1Index + 1), zList(z1Index + 1), theValueList(xCount * yCount * (z1Index + 1) + xCount * (y1Index + 1) + x1Index + 1),
                            xList(x1Index), yList(y1Index + 1), zList(z1Index + 1), theValueList(xCount * yCount * (z1Index + 1) + xCount * (y1Index + 1) + x1Index)))
                    Else
                        theValue = CSng(SYMENIAUtilities.Geometry.GetZValueFromRectangle(x, y,
                            xList(x1Index), yList(y1Index), theValueList(xCount * y1Index + x1Index),
                            xList(x1Index + 1), yList(y1Index), theValueList(xCount * y1Index + x1Index + 1),
                            xList(x1Index + 1), yList(y1Index + 1), theValueList(xCount * (y1Index + 1) + x1Index + 1),
                            xList(x1Index), yList(y1Index + 1), theValueList(xCount * (y1Index + 1) + x1Index)))
                    End If

                    Return True
                End If
            End If
        Catch ex As Exception
            ' The exception text itself is passed to Translate as the message, with
            ' ReadMultiplePWPFiles as the caption key.
            MessageBox.Show(GlobalSettings.Language.Translate(ex.ToString, Nothing, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("ReadMultiplePWPFiles", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Closes the reader and the stream and restores the culture on every path, including
            ' the early Return statements inside Try.
            If Not IsNothing(TxtStr) Then TxtStr.Close()
            If Not IsNothing(FileStr) Then FileStr.Close()
            If Not IsNothing(InvarnOverflow) Then System.Threading.Thread.CurrentThread.CurrentCulture = InvarnOverflow
        End Try
        Return False
    End Function

#End Region

#End Region

End Class

#End Region

End Namespace
