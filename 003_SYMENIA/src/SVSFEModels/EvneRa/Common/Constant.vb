' Shared constants, enumerations and lookup helpers for the analysis models: numeric tolerances
' and counts, category labels for material types, enums whose ordinals double as plain Integer
' indices, and Shared functions that turn enum members or indices into display text and back. The
' probability helpers rely on one numbering: a PROBABILITY_INDEX ordinal names a property in
' Get_Soil_Prob_Property_Name, is recovered from that name by Get_PropertyIndex, selects a soil
' value in Get_PropertyMeanValue_Material and is filtered per strength model by
' Valid_Random_Variables, so all four must agree on each number. The 3D search helpers rewrite
' legacy combined SEARCH_METHOD values into one of six plain values plus checkbox flags on
' AnalysisSettings. Several functions read the process-wide GlobalSettings.SoftwareID, so the same
' index can give a different name or value depending on which software ID is set.
Imports System.Windows

Namespace SVSFEModels.EvneRa.Common
<Serializable>
Public Class Constant

#Region "Instance Member Declarations"

    ''' <summary>
    ''' Const values are copied into referencing code when that code is compiled, so a change here
    ''' reaches callers in other assemblies only after they are rebuilt; the Shared fields further
    ''' down are read at run time instead.
    ''' </summary>
    Public Const TotalSupportForcePoints As Integer = 51  'SVDEFINE_TotalSupportForcePoints

    Public Const lineLoadLength As Integer = 45

    Public Const Search_DP_Slice_Total_Mass As Integer = 5

    ''' <summary>
    ''' These three counts are Shared rather than Const, so they are process-wide and writable; a
    ''' value assigned by any caller is seen by every later reader in the same process.
    ''' </summary>
    Public Shared EntryExitLIncrNum As Integer = 4
    Public Shared EntryExitRIncrNum As Integer = 4
    Public Shared EntryExitRadiusIncrNum As Integer = 4

    '----------------------GLOBAL CONSTANTS-------------------
    Public Shared MaxShapeRatio As Double = 0.98
    ''' <summary>
    ''' Equals the number of METHOD_INDEX members (14, from Ordinay to Sarma_NV), but it is a
    ''' separate literal, so adding or removing a method member leaves this value unchanged.
    ''' </summary>
    Public Shared TotalMethodNumber As Integer = 14

    ''' <summary>
    ''' A character and a repeat count that together describe an indent of four spaces.
    ''' </summary>
    Public Shared XmlIndentStr As Char = " "c
    Public Shared XmlIndentNum As Integer = 4
    ''' <summary>
    ''' The tolerances from here to ValidFoS are plain writable Shared Doubles; no function in this
    ''' class reads them, and assigning one changes it for every caller in the process.
    ''' </summary>
    Public Shared EqualLimit As Double = 0.0001
    Public Shared ValidSlideElevation As Double = 0.1
    Public Shared FuzzyMAlpha As Double = 0.000001
    Public Shared calculate_error As Double = 0.0001
    Public Shared error_Geometry As Double = 0.0000001
    Public Shared ConvergenceTolerance As Double = 0.01
    Public Shared ValidFoS As Double = 0.1

    ''' <summary>
    ''' These labels are the values of the two material-type dictionaries built further down; those
    ''' dictionaries are rebuilt on every call, so reassigning one of these fields shows up in the
    ''' next dictionary returned.
    ''' </summary>
    Public Shared Rock As String = "Rock"
    Public Shared Bedrock As String = "Bedrock"
    Public Shared Soil As String = "Soil - Drained"
    Public Shared SoilUndrained As String = "Soil - Undrained"
    Public Shared UnSatSoil As String = "Unsaturated Soil"
    Public Shared Water As String = "Fluid"

    <Serializable>
    Public Enum VARIABLE_NUMBER
        PoreWaterPressure
        PoreWaterHead
        PoreAirPressure
        Stress
    End Enum
    <Serializable>
    Enum LINE_LOCATION_OPTION
        NONE
        MEAN
        MAX
        MIN
    End Enum
    <Serializable>
    Enum DISCRETE_INTERPOLATION_METHOD_INDEX
        Spline
        Kriging
    End Enum
    <Serializable>
    Enum TENSION_CRACK_TYPE_3D
        NONE
        BY_X
        BY_DEPTH
        BY_Surface
        BY_Location
    End Enum
    <Serializable>
    Enum SPATIAL_VARIABILITY_TYPE
        None
        One_D
        Two_D
    End Enum
    <Serializable>
    Enum PROBABILITY_INDEX_NO_SOIL
        NONE
        SEISMIC_H
        SEISMIC_V
        SEISMIC_Kh0
        TENSION_LOCATION
        TENSION_WATER_PERCENTAGE
    End Enum

    <Serializable>
    Enum PROBABILITY_INDEX_SUPPORT
        NONE
        Anchor_Capacity
        Spacing
        Adhesion
        Friction_Angle
        Strip_Coverage
        Tensile_Strength
        Bond_Strength
        Bonded_Length
        Plate_Capacity
        Tensile_Capacity
        Grout_Diameter
        Pile_Shear_Strength
        Bond_Diameter
    End Enum

    <Serializable>
    Enum PROBABILITY_INDEX_SVFLUX
        ksat
        vwcsat
        p
        af
        nf
        NONE
    End Enum


    <Serializable>
    Enum PROBABILITY_INDEX
        c
        Phi
        UnitWeight
        BB_JRC
        BB_JCS
        BB_Phir
        DDU_Cu
        DDU_RationChange
        HB_UCS
        HB_mi
        HB_mb
        HB_s
        HB_GSI
        HBG_UCS
        HBG_mi
        HBG_mb
        HBG_s
        HBG_GSI
        HBG_a
        Ani_S_C1
        Ani_S_Phi1
        Ani_S_C2
        Ani_S_Phi2
        Ani_S_Angle
        Bilinear_C
        Bilinear_phi1
        Bilinear_phi2
        Bilinear_SigmaN
        VSR_K
        VSR_Cmin
        SHANSEP_Cmin
        SHANSEP_k
        SHANSEP_m
        FU_c
        FU_phi
        FU_Cmax
        PC1_a
        PC1_b
        PC1_c
        PC2_a
        PC2_b
        PC2_c
        PC2_d
        ALM1_c1
        ALM1_c2
        ALM1_A
        ALM1_B
        ALM1_Phi1
        ALM1_Phi2
        ALM1_Angle
        ALM2_A1
        ALM2_A2
        ALM2_B1
        ALM2_B2
        ALM2_Angle
        ALM3_A1
        ALM3_A2
        ALM3_B1
        ALM3_B2
        ALM3_Angle
        ALM3_C1
        ALM3_C2
        ALM3_C3
        ALM3_D
        ALM3_lamda
        ALM4_Angle
        Unsat_Phib_c
        Unsat_Phib_phi
        Unsat_Phib_PhiB
        Unsat_NL_c
        Unsat_NL_phi
        Unsat_NL_k
        Unsat_NL_VWC
        Unsat_VP_c
        Unsat_VP_phi
        Unsat_VP_VWCR
        Unsat_VP_VWC
        Unsat_VL_c
        Unsat_VL_phi
        Unsat_VL_a
        Unsat_VL_b
        Unsat_KL_c
        Unsat_KL_phi
        Unsat_KL_aev
        Unsat_KL_resSuc
        Unsat_Bao_c
        Unsat_Bao_phi
        Unsat_Bao_aev
        Unsat_Bao_resSuc
        ''' <summary>
        ''' Ru is 89, the last index that any of the property tables below recognise; NONE (90) has
        ''' no name, value or validity case.
        ''' </summary>
        Ru
        NONE
    End Enum
    <Serializable>
    Enum Sarma_Slice_Angle
        BISECTION
        WEIGHTED_NORMAL
        VERTICAL
        OPTIMIZED_MIN
        OPTIMIZED_ALL
    End Enum
    <Serializable>
    Enum SPATIAL_TYPE
        Each_Slice
        Distance
    End Enum
    <Serializable>
    Enum BASE_COMPOSITE
        circular
        Composite
    End Enum
    <Serializable>
    Enum CorpsAssumption
        ONE = 1
        TWO = 2
    End Enum

    <Serializable>
    Enum FULLY_SPECIFIED_METHOD
        LINEAR_SEGMENTS
        THREE_POINT
        CENTER_RADIUS
    End Enum

    <Serializable>
    Enum LOAD_ORIENTATION
        Normal_to_Boundary
        Vertical
        Horizontal
        Angle_from_Horizontal
        Angle_from_Boundary
        [NONE]
    End Enum
    <Serializable>
    Enum REINFORCE_SPACE_MEASURED
        Along_Bundary
        Horizontal
        Vertical
    End Enum
    <Serializable>
    Enum REINFORCE_SHEAR_OPTION
        No_Shear_Load
        Parallel_To_SlipSurface
        Perpendicular_To_Reinf
    End Enum
    <Serializable>
    Enum STRESS_FILE_SOURCE
        SVSOLID
        FLAC3D_Elena_UA
        Prinotec
    End Enum
    <Serializable>
    Enum STRESS_TYPE
        Total
        Effective
    End Enum
    <Serializable>
    Enum CRITICAL_SLIPSURFACE_LOCATION
        Fixed
        Variable
    End Enum
    <Serializable>
    Enum ENTRYEXIT_TYPE
        Range
        Point
    End Enum
    <Serializable>
    Enum LIQUEFACTION_MSF_METHODS
        Boudlanger_Idriss
        Seed_Idriss_revised
    End Enum
    <Serializable>
    Enum LIQUEFACTION_STAGES
        None
        Susceptive_Stage
        Triggering_Stage
        Post_Triggering_Stage
        Minimum_Stage
    End Enum
    <Serializable>
    Enum LIQUEFACTION_rd_METHODS
        Youd_Idriss
        Boudlanger_Idriss
        Liao_Whitman
    End Enum
    <Serializable>
    Enum MATERIAL_STRENGTH_INDEX
        Non_Strength = 0
        Mohr_Coulomb = 1
        Undrained_Strength = 2
        Bedrock = 3
        Bilinear = 4
        Anisotropic_Strength = 5
        Frictional_Undrained = 6
        Depth_Dependent_UndrainedStrength = 7
        Anisotropic_Function = 8
        Vertical_Stress_Ratio = 9
        Shear_Normal_Function = 10
        Hoek_Brown_Model = 11
        Unsaturated_Soil_Phib = 12
        Unsaturated_Soil_NonLinear = 13
        Unsaturated_Soil_Vanapalli = 14
        Unsaturated_Soil_Vilar = 15
        Power_Curve_1 = 16
        Power_Curve_2 = 17
        Hoek_Brown_Gen = 18
        Fluid = 19
        Curved_Mohr_Coulomb = 20
        Anisotropic_Linear_1 = 21
        Anisotropic_Linear_2 = 22
        Anisotropic_Linear_3 = 23
        Anisotropic_Linear_4 = 24
        Unsaturated_Soil_Khalili = 25
        Unsaturated_Soil_Bao = 26
        Barton_Bandis = 27
        SHANSEP = 28
        Unsaturated_User_Defined = 29
    End Enum
    <Serializable>
    Enum METHOD_INDEX
        Ordinay
        Bishop
        Janbu
        JanbuGen
        CorpsEngOne
        CorpsEngTwo
        LK
        Spencer
        MP
        GLE
        Sarma
        Kulhawy
        SAFE
        Sarma_NV
    End Enum
    ''' <summary>
    ''' Strength function of a shear-normal (bedding or rock) direction: 0 is the Mohr-Coulomb strength function.
    ''' </summary>
    <Serializable>
    Enum SHEAR_NORMAL_FUNCTION_TYPE
        MOHR_COULOMB_STRENGTH = 0
    End Enum
    <Serializable>
    Enum NON_LINEAR_SHEARSTRENGTH_TYPE
        Peltatra
        Vanapalli
        Vilar
    End Enum
    <Serializable>
    Enum PEM_CORRELATED_INDEX
        None
        OnePlus
        OneMinus
        Two
    End Enum
    <Serializable>
    Enum PIEZLINE_TYPE
        None
        WaterTable
        Piezline
    End Enum
    <Serializable>
    Enum PROBABILITY_SAMPLE_METHOD
        Monte_Carlo
        Latin_Hypercube
        PEM
    End Enum
    <Serializable>
    Enum RAPID_DRAWDOWN_STAGES
        None
        First_Stage
        Second_Stage
        Third_Stage
    End Enum
    <Serializable>
    Enum REFERENCE_SOFTWARE_INDEX
        Slide
        SlopeW
        Talren
        Galena
        HandCalculation
        JournalPublication
        SYMENIAVerification
        Clara_w
    End Enum
    <Serializable>
    Enum SEARCH_METHOD
        GridRadius = 0
        EntryAndExit = 1
        Block = 2
        FullySpecified = 3
        GrecoMethod = 4
        GridandPoint = 5
        GridandLine = 6
        SlopeSearch = 7
        AutoRefineSearch = 8
        PathSearch = 9
        Dynamic = 10
        CuckooSearch_NonCircular = 11
        CuckooSearch_Circular = 12
        GridAndTangent = 30
        FullySpecified_Ellipsoid = 31
        FullySpecified_Wedges = 32
        FullySpecified_GeneralSlipSurface = 33
        FullySpecified_CompositeEllipsoidWedge = 34
        FullySpecified_CompositeGeneralSurfaceWedge = 35
        MovingWedges = 36
        EntryAndExit3D = 37
        EntryAndExitAndWedge = 38
        GridAndTangentAndWedge = 39
        GridAndTangentAndGeneralSlipSurface = 40
        GridAndTangentAndWedgeAndGeneralSlipSurface = 41
        SlopeSearch3D = 42
        CuckooSearch_Ellipsoid = 43
        FullySpecified3D = 44
    End Enum
    <Serializable>
    Enum SENSITIVITY_Global
        SliceNumber
        Tolerance
        MaxIterations
    End Enum
    <Serializable>
    Enum SENSITIVITY_TYPE
        Material
        Global_S
    End Enum
    <Serializable>
    Enum SIDE_FUNCTION_TYPE
        Constant
        Half_sine
        Clipped_sine
        Trapezoid
        PeltaTra_Wilson
        User_specified
    End Enum
    <Serializable>
    Enum SLIP_TYPE
        Circular
        NonCircular
    End Enum
    <Serializable>
    Enum SLOPE_DIRECTION
        Left_To_Right = 1
        Right_To_Left = -1
    End Enum
    <Serializable>
    Enum SLOPE_DIRECTION_DYNAMIC
        Left_To_Right
        Right_To_Left
    End Enum
    <Serializable>
    Enum SOLVER_3D_OPTION
        CLARA_W
        CHENG_YIP
    End Enum
    <Serializable>
    Enum STATISTIC_METHOD
        None
        ''' <summary>
        ''' None is 0, so an unassigned value means no statistical analysis.
        ''' </summary>
        Sensitivity
        Probability
    End Enum
    <Serializable>
    Enum TENSION_OPTION
        Notension
        Search
        Line
        AutoSearch
    End Enum
    <Serializable>
    Enum TORNADO_TYPE
        Point_Estimate
        Deterministic
        Probabilistic
    End Enum

#End Region


#Region "Functions"
    ''' <summary>
    ''' Takes a nullable so that callers can pass a material index that may be unset. Nothing is
    ''' checked first and returns False; comparing a Nothing nullable would otherwise give a
    ''' nullable result instead of True or False. The result is True only for the four
    ''' Anisotropic_Linear members (21 to 24).
    ''' </summary>
    Shared Function IsAlm(material As MATERIAL_STRENGTH_INDEX?) As Boolean
        If material Is Nothing Then Return False
        Return material = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1 OrElse material = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 OrElse
                material = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3 OrElse material = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4
    End Function
    ''' <summary>
    ''' The Select has no Case Else, so a value outside the six members, for example an Integer 6
    ''' cast to SIDE_FUNCTION_TYPE, leaves the function with its String default, Nothing, not an
    ''' empty string.
    ''' </summary>
    Shared Function SideFnName(SideFnType As SIDE_FUNCTION_TYPE) As String
        'name of the side function type
        Select Case SideFnType
            Case SIDE_FUNCTION_TYPE.Constant : Return "Constant"
            Case SIDE_FUNCTION_TYPE.Half_sine : Return "Half-sine"
            Case SIDE_FUNCTION_TYPE.Clipped_sine : Return "Clipped-sine"
            Case SIDE_FUNCTION_TYPE.Trapezoid : Return "Trapezoid"
            Case SIDE_FUNCTION_TYPE.PeltaTra_Wilson : Return "Peltatra-Wilson"
            Case SIDE_FUNCTION_TYPE.User_specified : Return "User-specified"
        End Select
    End Function
    ''' <summary>
    ''' The result is assigned to the function name rather than returned. A value with no case, such
    ''' as an Integer outside 0 to 13 cast to METHOD_INDEX, ends with Nothing. Several texts differ
    ''' from the member names: CorpsEngOne gives Corps#1, and Janbu gives Janbu Simplified.
    ''' </summary>
    Public Shared Function getAanalysisName(MethodIndex As METHOD_INDEX) As String

        Select Case MethodIndex
            Case METHOD_INDEX.Bishop
                getAanalysisName = "Bishop"
            Case METHOD_INDEX.CorpsEngOne
                getAanalysisName = "Corps#1"
            Case METHOD_INDEX.CorpsEngTwo
                getAanalysisName = "Corps#2"
            Case METHOD_INDEX.GLE
                getAanalysisName = "GLE"
            Case METHOD_INDEX.Janbu
                getAanalysisName = "Janbu Simplified"
            Case METHOD_INDEX.JanbuGen
                getAanalysisName = "Janbu Generalized"
            Case METHOD_INDEX.Kulhawy
                getAanalysisName = "Kulhawy"
            Case METHOD_INDEX.LK
                getAanalysisName = "Lowe-Karafiath"
            Case METHOD_INDEX.MP
                getAanalysisName = "M-P"
            Case METHOD_INDEX.Ordinay
                getAanalysisName = "Ordinary"
            Case METHOD_INDEX.SAFE
                getAanalysisName = "SAFE"
            Case METHOD_INDEX.Sarma
                getAanalysisName = "Sarma"
            Case METHOD_INDEX.Spencer
                getAanalysisName = "Spencer"
            Case METHOD_INDEX.Sarma_NV
                getAanalysisName = "Sarma Non-Vertical"
        End Select

    End Function

    ''' <summary>
    ''' Inverse of get3D_SolverOption. The two strings here are the only ones that function
    ''' recognises, so editing one text without the other breaks the round trip, and the parsed
    ''' option then falls back to CLARA_W without any error.
    ''' </summary>
    Public Shared Function get3D_SolverName(Solver As SOLVER_3D_OPTION) As String
        Select Case Solver
            Case SOLVER_3D_OPTION.CLARA_W
                Return "One Directional Method"
            Case SOLVER_3D_OPTION.CHENG_YIP
                Return "Two Directional Method"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Matches the display text exactly and, under the default Option Compare Binary,
    ''' case-sensitively. Anything else, including Nothing, an empty string or a translated label,
    ''' gives CLARA_W.
    ''' </summary>
    Public Shared Function get3D_SolverOption(Solver As String) As SOLVER_3D_OPTION
        Select Case Solver
            Case "Two Directional Method"
                Return SOLVER_3D_OPTION.CHENG_YIP
            Case "One Directional Method"
                Return SOLVER_3D_OPTION.CLARA_W
            Case Else
                Return SOLVER_3D_OPTION.CLARA_W
        End Select
    End Function

    ''' <summary>
    ''' Several members share a label: GridRadius and GridAndTangent both give Grid and Tangent, the
    ''' 2D and 3D entry-and-exit and slope-search values share texts, and both non-ellipsoid cuckoo
    ''' values give Cuckoo Search, so the text cannot be mapped back to a single member. The
    ''' combined 3D values 31 to 35 and 38 to 41 have no case and return Nothing.
    ''' </summary>
    Public Shared Function getSearchMethodName(SearchMethod As SEARCH_METHOD) As String

        Select Case SearchMethod
            Case SEARCH_METHOD.GridRadius
                getSearchMethodName = "Grid and Tangent"
            Case SEARCH_METHOD.EntryAndExit
                getSearchMethodName = "Entry and Exit"
            Case SEARCH_METHOD.Block
                getSearchMethodName = "Block"
            Case SEARCH_METHOD.FullySpecified
                getSearchMethodName = "Fully Specified"
            Case SEARCH_METHOD.GrecoMethod
                getSearchMethodName = "Greco Search"
            Case SEARCH_METHOD.GridandPoint
                getSearchMethodName = "Grid and Point"
            Case SEARCH_METHOD.GridandLine
                getSearchMethodName = "Grid and Line"
            Case SEARCH_METHOD.SlopeSearch
                getSearchMethodName = "Slope Search"
            Case SEARCH_METHOD.AutoRefineSearch
                getSearchMethodName = "Auto Refine"
            Case SEARCH_METHOD.PathSearch
                getSearchMethodName = "Path Search"
            Case SEARCH_METHOD.Dynamic
                getSearchMethodName = "Dynamic Programming"
            Case SEARCH_METHOD.CuckooSearch_NonCircular
                getSearchMethodName = "Cuckoo Search"
            Case SEARCH_METHOD.CuckooSearch_Circular
                getSearchMethodName = "Cuckoo Search"
                'EVNERA 3D
            Case SEARCH_METHOD.GridAndTangent
                getSearchMethodName = "Grid and Tangent"
            Case SEARCH_METHOD.MovingWedges
                getSearchMethodName = "Moving Wedges"
            Case SEARCH_METHOD.EntryAndExit3D
                getSearchMethodName = "Entry and Exit"
            Case SEARCH_METHOD.SlopeSearch3D
                getSearchMethodName = "Slope Search"
            Case SEARCH_METHOD.CuckooSearch_Ellipsoid
                getSearchMethodName = "Cuckoo Search - Ellipsoid"
            Case SEARCH_METHOD.FullySpecified3D
                getSearchMethodName = "Fully Specified Only"
        End Select

    End Function
    ''' <summary>
    ''' Builds a new list on each call, so callers may change it freely. These six values are
    ''' exactly the ones ConvertOld3DSearchMethods leaves untouched.
    ''' </summary>
    Public Shared Function get3DSearchMethod_list() As List(Of SEARCH_METHOD)
        Return New List(Of SEARCH_METHOD) From {SEARCH_METHOD.GridAndTangent, SEARCH_METHOD.EntryAndExit3D, SEARCH_METHOD.SlopeSearch3D, SEARCH_METHOD.CuckooSearch_Ellipsoid, SEARCH_METHOD.MovingWedges, SEARCH_METHOD.FullySpecified3D}
    End Function

    ''' <summary>
    ''' for convert to new UI adjusting
    ''' </summary>
    Public Shared Function getOld3DSearchMethod(theAna As AnalysisSettings) As Constant.SEARCH_METHOD
        ' The checks run in a fixed order and the first match wins. Combined values that contain
        ' grid-and-tangent map to GridAndTangent even when they also carry wedges or general
        ' surfaces, and EntryAndExitAndWedge maps to EntryAndExit3D; only after that are the plain
        ' 3D values and the fully specified families tried. For example,
        ' FullySpecified_CompositeEllipsoidWedge fails the first six tests and the general-surface
        ' test, then matches the ellipsoid test and becomes FullySpecified3D.
        If old3DSearchMethodHasGridAndTangent(theAna) Then
            Return SEARCH_METHOD.GridAndTangent
        ElseIf old3DSearchMethodHasEntryAndExit(theAna) Then
            Return SEARCH_METHOD.EntryAndExit3D
        ElseIf theAna.SearchMethod = SEARCH_METHOD.SlopeSearch3D Then
            Return SEARCH_METHOD.SlopeSearch3D
        ElseIf theAna.SearchMethod = SEARCH_METHOD.CuckooSearch_Ellipsoid Then
            Return SEARCH_METHOD.CuckooSearch_Ellipsoid
        ElseIf theAna.SearchMethod = SEARCH_METHOD.MovingWedges Then
            Return SEARCH_METHOD.MovingWedges
        ElseIf theAna.SearchMethod = SEARCH_METHOD.FullySpecified3D Then
            Return SEARCH_METHOD.FullySpecified3D
        ElseIf old3DSearchMethodHasGeneralSurface(theAna) Then
            Return SEARCH_METHOD.FullySpecified3D
        ElseIf old3DSearchMethodHasFullySpecEllipsoid(theAna) Then
            Return SEARCH_METHOD.FullySpecified3D
        ElseIf old3DSearchMethodHasStaticWedges(theAna) Then
            ' If no branch matches, for instance for a 2D value, execution reaches End Function
            ' and the result is the default SEARCH_METHOD value 0, GridRadius.
            Return SEARCH_METHOD.FullySpecified3D
        End If
    End Function
    ''' <summary>
    ''' Changes the passed settings in place. A value already in get3DSearchMethod_list makes it
    ''' exit at once, so a second call on the same settings changes nothing.
    ''' </summary>
    Public Shared Sub ConvertOld3DSearchMethods(theAna As AnalysisSettings)
        If get3DSearchMethod_list().Contains(theAna.SearchMethod) Then
            Exit Sub
        Else
            ' The flags are set before SearchMethod is overwritten because each predicate reads
            ' SearchMethod; done in the other order, the predicates would test the new value and
            ' set no flags. Flags are only raised here and never cleared, so earlier True values
            ' persist. For example, FullySpecified_CompositeGeneralSurfaceWedge raises
            ' blnChecked_Wedges and blnChecked_GeneralSurfaces, and SearchMethod then becomes
            ' FullySpecified3D.
            If old3DSearchMethodHasFullySpecEllipsoid(theAna) Then theAna.blnChecked_Ellipsoid = True
            If old3DSearchMethodHasStaticWedges(theAna) Then theAna.blnChecked_Wedges = True
            If old3DSearchMethodHasGeneralSurface(theAna) Then theAna.blnChecked_GeneralSurfaces = True
            ' A value that none of the predicates recognise, such as the 2D Block (2), comes back
            ' from getOld3DSearchMethod as GridRadius (0), and that value is stored here.
            theAna.SearchMethod = getOld3DSearchMethod(theAna)
        End If
    End Sub
    ''' <summary>
    ''' FullySpecified (3) appears both here and in the non-circular list, so membership in one list
    ''' does not exclude the other; CuckooSearch_Circular is here and CuckooSearch_NonCircular is in
    ''' the other list. Each call returns a new list.
    ''' </summary>
    Public Shared Function get2DSearchMethod_Circular_list() As List(Of Constant.SEARCH_METHOD)
        Return New List(Of SEARCH_METHOD) From {SEARCH_METHOD.GridRadius, SEARCH_METHOD.EntryAndExit, SEARCH_METHOD.FullySpecified, SEARCH_METHOD.GridandPoint, SEARCH_METHOD.GridandLine, SEARCH_METHOD.SlopeSearch, SEARCH_METHOD.AutoRefineSearch, SEARCH_METHOD.CuckooSearch_Circular}
    End Function
    Public Shared Function get2DSearchMethod_NonCircular_list() As List(Of Constant.SEARCH_METHOD)
        Return New List(Of SEARCH_METHOD) From {SEARCH_METHOD.Block, SEARCH_METHOD.FullySpecified, SEARCH_METHOD.GrecoMethod, SEARCH_METHOD.PathSearch, SEARCH_METHOD.CuckooSearch_NonCircular, SEARCH_METHOD.Dynamic}
    End Function
    ''' <summary>
    ''' Each predicate compares only SearchMethod, so a surface kind recorded only through the
    ''' blnChecked flags does not make any of them return True. This one is also True for the plain
    ''' GridAndTangent value, which is itself one of the six plain 3D values.
    ''' </summary>
    Public Shared Function old3DSearchMethodHasGridAndTangent(slopeSettings As AnalysisSettings) As Boolean
        Return slopeSettings.SearchMethod = SEARCH_METHOD.GridAndTangent OrElse
                slopeSettings.SearchMethod = SEARCH_METHOD.GridAndTangentAndGeneralSlipSurface OrElse
                slopeSettings.SearchMethod = SEARCH_METHOD.GridAndTangentAndWedge OrElse
                slopeSettings.SearchMethod = SEARCH_METHOD.GridAndTangentAndWedgeAndGeneralSlipSurface
    End Function
    ''' <summary>
    ''' Also True for the plain EntryAndExit3D value, which is already one of the six plain 3D
    ''' values.
    ''' </summary>
    Public Shared Function old3DSearchMethodHasEntryAndExit(slopeSettings As AnalysisSettings) As Boolean
        Return slopeSettings.SearchMethod = SEARCH_METHOD.EntryAndExit3D OrElse
                slopeSettings.SearchMethod = SEARCH_METHOD.EntryAndExitAndWedge
    End Function
    ''' <summary>
    ''' True for every legacy value that carries a general slip surface, including the two
    ''' grid-and-tangent combinations; ConvertOld3DSearchMethods turns a True result into
    ''' blnChecked_GeneralSurfaces.
    ''' </summary>
    Public Shared Function old3DSearchMethodHasGeneralSurface(slopeSettings As AnalysisSettings) As Boolean
        Return slopeSettings.SearchMethod = SEARCH_METHOD.FullySpecified_GeneralSlipSurface OrElse
                slopeSettings.SearchMethod = SEARCH_METHOD.FullySpecified_CompositeGeneralSurfaceWedge OrElse
                slopeSettings.SearchMethod = SEARCH_METHOD.GridAndTangentAndGeneralSlipSurface OrElse
                slopeSettings.SearchMethod = SEARCH_METHOD.GridAndTangentAndWedgeAndGeneralSlipSurface
    End Function
    ''' <summary>
    ''' True only for the two values with an ellipsoid; ConvertOld3DSearchMethods turns a True
    ''' result into blnChecked_Ellipsoid.
    ''' </summary>
    Public Shared Function old3DSearchMethodHasFullySpecEllipsoid(slopeSettings As AnalysisSettings) As Boolean
        Return slopeSettings.SearchMethod = SEARCH_METHOD.FullySpecified_Ellipsoid OrElse
                slopeSettings.SearchMethod = SEARCH_METHOD.FullySpecified_CompositeEllipsoidWedge
    End Function
    ''' <summary>
    ''' Covers every legacy value that includes a wedge, including those that getOld3DSearchMethod
    ''' maps to GridAndTangent or EntryAndExit3D, so the wedge flag is kept even when the method
    ''' itself becomes a plain search.
    ''' </summary>
    Public Shared Function old3DSearchMethodHasStaticWedges(slopeSettings As AnalysisSettings) As Boolean
        Return slopeSettings.SearchMethod = SEARCH_METHOD.EntryAndExitAndWedge OrElse
                slopeSettings.SearchMethod = SEARCH_METHOD.FullySpecified_CompositeEllipsoidWedge OrElse
                slopeSettings.SearchMethod = SEARCH_METHOD.FullySpecified_CompositeGeneralSurfaceWedge OrElse
                slopeSettings.SearchMethod = SEARCH_METHOD.FullySpecified_Wedges OrElse
                slopeSettings.SearchMethod = SEARCH_METHOD.GridAndTangentAndWedge OrElse
                slopeSettings.SearchMethod = SEARCH_METHOD.GridAndTangentAndWedgeAndGeneralSlipSurface OrElse
                slopeSettings.SearchMethod = SEARCH_METHOD.EntryAndExitAndWedge
    End Function
    ''' <summary>
    ''' Builds a new dictionary on every call from the current values of the category fields. The
    ''' collection initializer calls Add for each pair, so a key listed twice would throw
    ''' ArgumentException when the function runs. The keys cover every MATERIAL_STRENGTH_INDEX
    ''' member except Fluid.
    ''' </summary>
    Shared Function MaterialTypesAvailableWithCategory() As Dictionary(Of MATERIAL_STRENGTH_INDEX, String)
        Return New Dictionary(Of MATERIAL_STRENGTH_INDEX, String) From {
                    {MATERIAL_STRENGTH_INDEX.Mohr_Coulomb, Constant.Soil},
                    {MATERIAL_STRENGTH_INDEX.Anisotropic_Strength, Constant.Soil},
                    {MATERIAL_STRENGTH_INDEX.Anisotropic_Function, Constant.Soil},
                    {MATERIAL_STRENGTH_INDEX.Bilinear, Constant.Soil},
                    {MATERIAL_STRENGTH_INDEX.Power_Curve_1, Constant.Soil},
                    {MATERIAL_STRENGTH_INDEX.Power_Curve_2, Constant.Soil},
                    {MATERIAL_STRENGTH_INDEX.Curved_Mohr_Coulomb, Constant.Soil},
                    {MATERIAL_STRENGTH_INDEX.Undrained_Strength, Constant.SoilUndrained},
                    {MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength, Constant.SoilUndrained},
                    {MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio, Constant.SoilUndrained},
                    {MATERIAL_STRENGTH_INDEX.SHANSEP, Constant.SoilUndrained},
                    {MATERIAL_STRENGTH_INDEX.Frictional_Undrained, Constant.SoilUndrained},
                    {MATERIAL_STRENGTH_INDEX.Non_Strength, Constant.Water},
                    {MATERIAL_STRENGTH_INDEX.Bedrock, Constant.Bedrock},
                    {MATERIAL_STRENGTH_INDEX.Shear_Normal_Function, Constant.Rock},
                    {MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model, Constant.Rock},
                    {MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen, Constant.Rock},
                    {MATERIAL_STRENGTH_INDEX.Barton_Bandis, Constant.Rock},
                    {MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1, Constant.Rock},
                    {MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2, Constant.Rock},
                    {MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3, Constant.Rock},
                    {MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4, Constant.Rock},
                    {MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib, Constant.UnSatSoil},
                    {MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear, Constant.UnSatSoil},
                    {MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli, Constant.UnSatSoil},
                    {MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar, Constant.UnSatSoil},
                    {MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili, Constant.UnSatSoil},
                    {MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao, Constant.UnSatSoil},
                    {MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined, Constant.UnSatSoil}
                }
    End Function
    ''' <summary>
    ''' A six-entry subset of the map above, with the same category for each key it shares; it is
    ''' also rebuilt on each call.
    ''' </summary>
    Shared Function MaterialTypesAvailableWithCategorySVSOILS() As Dictionary(Of MATERIAL_STRENGTH_INDEX, String)
        Return New Dictionary(Of MATERIAL_STRENGTH_INDEX, String) From {
                    {MATERIAL_STRENGTH_INDEX.Mohr_Coulomb, Constant.Soil},
                    {MATERIAL_STRENGTH_INDEX.Power_Curve_1, Constant.Soil},
                    {MATERIAL_STRENGTH_INDEX.Power_Curve_2, Constant.Soil},
                    {MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model, Constant.Rock},
                    {MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen, Constant.Rock},
                    {MATERIAL_STRENGTH_INDEX.Barton_Bandis, Constant.Rock}
                }
    End Function
    ''' <summary>
    ''' Only informs: it shows a modal warning box but neither blocks the choice nor changes
    ''' theDataType, so what happens next is up to the caller. The licensed product is looked up
    ''' afresh on every call from GlobalSettings.SoftwareID and the data source's CurrentSolver.
    ''' </summary>
    Shared Sub MaterialTypeAuthWarning(svDataSource As SYMENIAFrontEndModelSource, theDataType As MATERIAL_STRENGTH_INDEX)
        Select Case SYMENIA.SYMENIAAuthorization.LicenseManager.GetLicensedProductID(GlobalSettings.SoftwareID, svDataSource.CurrentSolver)
            ' When the lookup returns the NULL product ID, every type other than Mohr_Coulomb,
            ' Non_Strength and Bedrock raises the warning. The message is built from translated
            ' resource keys and the strength name from MaterialStrength.GetShearStrengthName. For
            ' any other product ID no case matches and nothing is shown.
            Case VendorCode.BENTLEY_PRODUCT_ID.NULL
                If theDataType <> MATERIAL_STRENGTH_INDEX.Mohr_Coulomb AndAlso
                 theDataType <> MATERIAL_STRENGTH_INDEX.Non_Strength AndAlso
                 theDataType <> MATERIAL_STRENGTH_INDEX.Bedrock Then
                    MessageBox.Show("2D EVNERA " & GlobalSettings.Language.Translate("TR_LicenseIsRequiredFor") &
                                    MaterialStrength.GetShearStrengthName(theDataType) & " " & GlobalSettings.Language.Translate("TR_MaterialType"), GlobalSettings.SoftwareName & " " & GlobalSettings.Language.Translate("TR_LicensingCriteria"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Case VendorCode.BENTLEY_PRODUCT_ID.NULL
                If theDataType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib _
                    OrElse theDataType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear _
                    OrElse theDataType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli _
                    OrElse theDataType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar _
                    OrElse theDataType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili _
                    OrElse theDataType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao _
                    OrElse theDataType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined _
                    OrElse theDataType = MATERIAL_STRENGTH_INDEX.Curved_Mohr_Coulomb _
                    OrElse (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso Constant.IsAlm(theDataType)) Then
                    MessageBox.Show("2D EVNERA " & GlobalSettings.Language.Translate("TR_LicenseIsRequiredFor") &
                                    MaterialStrength.GetShearStrengthName(theDataType) & " " & GlobalSettings.Language.Translate("TR_MaterialType"), GlobalSettings.SoftwareName & " " & GlobalSettings.Language.Translate("TR_LicensingCriteria"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' IDs 0 to 7 follow REFERENCE_SOFTWARE_INDEX order, so passing CInt of any member gives its
    ''' name; the texts for IDs 1 and 7 are spelled differently from the member names. An ID outside
    ''' that range opens a modal error box before returning an empty string, so a loop over bad IDs
    ''' shows one box per call.
    ''' </summary>
    Public Shared Function Get_ReferenceSoftware_Name(ReferenceID As Integer) As String
        Select Case ReferenceID
            Case 0
                Get_ReferenceSoftware_Name = "Slide"
            Case 1
                Get_ReferenceSoftware_Name = "Slope/W"
            Case 2
                Get_ReferenceSoftware_Name = "Talren"
            Case 3
                Get_ReferenceSoftware_Name = "Galena"
            Case 4
                Get_ReferenceSoftware_Name = "Hand Calculation"
            Case 5
                Get_ReferenceSoftware_Name = "Journal Publication"
            Case 6
                Get_ReferenceSoftware_Name = "SYMENIA Verification"
            Case 7
                Get_ReferenceSoftware_Name = "CLARA_W"
            Case Else
                MessageBox.Show("Wrong Reference SoftwareID", "getReferenceSoftwareName", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Returns the property label with a leading space so it can be appended to another name;
    ''' Get_PropertyIndex trims that space, so the two round-trip, e.g. 14 gives " Hoek Brown Gen.
    ''' mi" and that text gives back 14. The number is read as a PROBABILITY_INDEX_SVFLUX or
    ''' PROBABILITY_INDEX ordinal depending on GlobalSettings.SoftwareID. Unknown indices, including
    ''' the NONE values 5 and 90, and any other software ID fall through to the empty string.
    ''' </summary>
    Public Shared Function Get_Soil_Prob_Property_Name(i As Integer) As String
        Select Case GlobalSettings.SoftwareID
            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                Select Case i
                    Case 0 : Return " ksat"
                    Case 1 : Return " vwcsat"
                    Case 2 : Return " p"
                    Case 3 : Return " af"
                    Case 4 : Return " nf"
                End Select
            ' Three software IDs share these property names, while Get_PropertyIndex and
            ' Get_PropertyMeanValue_Material handle only the EVNERA ID in their matching branch;
            ' under the two ACUMESH IDs a name is produced here, but Get_PropertyIndex returns 0
            ' for it.
            Case GlobalSettings.SYMENIA_SOFTWARE.EVNERA, GlobalSettings.SYMENIA_SOFTWARE.ACUMESH, GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND
                ' The cases are not in numeric order, but each index from 0 to 89 appears exactly
                ' once, so their order has no effect on the result.
                Select Case i
                    Case 0 : Return " c"
                    Case 1 : Return " Phi"
                    Case 2 : Return " Unit Weight"
                    Case 4 : Return " JCS"
                    Case 3 : Return " JRC"
                    Case 5 : Return " Phir"
                    Case 9 : Return " Hoek Brown mi"
                    Case 10 : Return " Hoek Brown mb"
                    Case 11 : Return " Hoek Brown s"
                    Case 8 : Return " Hoek Brown Sigci"
                    Case 12 : Return " Hoek Brown GSI"
                    Case 18 : Return " Hoek Brown Gen. a"
                    Case 14 : Return " Hoek Brown Gen. mi"
                    Case 15 : Return " Hoek Brown Gen. mb"
                    Case 16 : Return " Hoek Brown Gen. s"
                    Case 13 : Return " Hoek Brown Gen. Sigci"
                    Case 17 : Return " Hoek Brown Gen. GSI"
                    Case 6 : Return " Cu"
                    Case 7 : Return " Cohesion Change"
                    Case 19 : Return " C1"
                    Case 21 : Return " C2"
                    Case 20 : Return " Phi1"
                    Case 22 : Return " Phi2"
                    Case 23 : Return " Angle"
                    Case 24 : Return " bl_C"
                    Case 25 : Return " bl_Phi1"
                    Case 26 : Return " bl_Phi2"
                    Case 27 : Return " bl_N"
                    Case 28 : Return " VSR_k"
                    Case 29 : Return " VSR_Cmin"
                    Case 30 : Return " SHANSEP_Cmin"
                    Case 32 : Return " SHANSEP_m"
                    Case 31 : Return " SHANSEP_k"
                    Case 33 : Return " FU_c"
                    Case 34 : Return " FU_phi"
                    Case 35 : Return " FU_Cmax"
                    Case 36 : Return " PC1_a"
                    Case 37 : Return " PC1_b"
                    Case 38 : Return " PC1_c"
                    Case 39 : Return " PC2_a"
                    Case 40 : Return " PC2_b"
                    Case 41 : Return " PC2_c"
                    Case 42 : Return " PC2_d"
                    Case 45 : Return " ALM1_A"
                    Case 49 : Return " ALM1_Angle"
                    Case 46 : Return " ALM1_B"
                    Case 43 : Return " ALM1_c1"
                    Case 44 : Return " ALM1_c2"
                    Case 47 : Return " ALM1_Phi1"
                    Case 48 : Return " ALM1_Phi2"
                    Case 50 : Return " ALM2_A1"
                    Case 51 : Return " ALM2_A2"
                    Case 52 : Return " ALM2_B1"
                    Case 53 : Return " ALM2_B2"
                    Case 54 : Return " ALM2_Angle"
                    Case 55 : Return " ALM3_A1"
                    Case 56 : Return " ALM3_A2"
                    Case 57 : Return " ALM3_B1"
                    Case 58 : Return " ALM3_B2"
                    Case 60 : Return " ALM3_C1"
                    Case 61 : Return " ALM3_C2"
                    Case 62 : Return " ALM3_C3"
                    Case 63 : Return " ALM3_D"
                    Case 64 : Return " ALM3_lamda"
                    Case 59 : Return " ALM3_Angle"
                    Case 65 : Return " ALM4_Angle"
                    Case 66 : Return " Unsat_Phib_c"
                    Case 67 : Return " Unsat_Phib_phi"
                    Case 68 : Return " Unsat_Phib_PhiB"
                    Case 87 : Return " Unsat_Bao_aev"
                    Case 85 : Return " Unsat_Bao_c"
                    Case 86 : Return " Unsat_Bao_phi"
                    Case 88 : Return " Unsat_Bao_resSuc"
                    Case 83 : Return " Unsat_KL_aev"
                    Case 81 : Return " Unsat_KL_c"
                    Case 82 : Return " Unsat_KL_phi"
                    Case 84 : Return " Unsat_KL_resSuc"
                    Case 69 : Return " Unsat_NL_c"
                    Case 71 : Return " Unsat_NL_k"
                    Case 70 : Return " Unsat_NL_phi"
                    Case 72 : Return " Unsat_NL_VWC"
                    Case 79 : Return " Unsat_VL_a"
                    Case 80 : Return " Unsat_VL_b"
                    Case 77 : Return " Unsat_VL_c"
                    Case 78 : Return " Unsat_VL_phi"
                    Case 73 : Return " Unsat_VP_c"
                    Case 74 : Return " Unsat_VP_phi"
                    Case 75 : Return " Unsat_VP_VWCR"
                    Case 76 : Return " Unsat_VP_VWC"
                    Case 89 : Return " Ru"
                End Select
        End Select

        Return ""
    End Function
    ''' <summary>
    ''' Reverse of Get_Soil_Prob_Property_Name. The SVFLUX branch trims and lower-cases the name, so
    ''' " KSat " gives 0; the other branch trims but matches case exactly, so "phi" finds nothing.
    ''' An unmatched name, or a software ID other than SVFLUX or EVNERA, reaches End Function with
    ''' the Integer default 0, which is also the index of c and ksat, so a result of 0 does not by
    ''' itself show that the name was found.
    ''' </summary>
    Public Shared Function Get_PropertyIndex(aName As String) As Integer
        Select Case GlobalSettings.SoftwareID
            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                Select Case Trim(aName).ToLower
                    Case "ksat" : Return 0
                    Case "vwcsat" : Return 1
                    Case "p" : Return 2
                    Case "af" : Return 3
                    Case "nf" : Return 4
                End Select
            Case GlobalSettings.SYMENIA_SOFTWARE.EVNERA
                Select Case Trim(aName)
                    Case "c" : Return 0
                    Case "Phi" : Return 1
                    Case "Unit Weight" : Return 2
                    Case "JCS" : Return 4
                    Case "JRC" : Return 3
                    Case "Phir" : Return 5
                    Case "Hoek Brown mi" : Return 9
                    Case "Hoek Brown mb" : Return 10
                    Case "Hoek Brown s" : Return 11
                    Case "Hoek Brown Sigci" : Return 8
                    Case "Hoek Brown GSI" : Return 12
                    Case "Hoek Brown Gen. a" : Return 18
                    Case "Hoek Brown Gen. mi" : Return 14
                    Case "Hoek Brown Gen. mb" : Return 15
                    Case "Hoek Brown Gen. s" : Return 16
                    Case "Hoek Brown Gen. Sigci" : Return 13
                    Case "Hoek Brown Gen. GSI" : Return 17
                    Case "Cu" : Return 6
                    Case "Cohesion Change" : Return 7
                    Case "C1" : Return 19
                    Case "C2" : Return 21
                    Case "Phi1" : Return 20
                    Case "Phi2" : Return 22
                    Case "Angle" : Return 23
                    Case "bl_C" : Return 24
                    Case "bl_Phi1" : Return 25
                    Case "bl_Phi2" : Return 26
                    Case "bl_N" : Return 27
                    Case "VSR_k" : Return 28
                    Case "VSR_Cmin" : Return 29
                    Case "SHANSEP_Cmin" : Return 30
                    Case "SHANSEP_m" : Return 32
                    Case "SHANSEP_k" : Return 31
                    Case "FU_c" : Return 33
                    Case "FU_phi" : Return 34
                    Case "FU_Cmax" : Return 35
                    Case "PC1_a" : Return 36
                    Case "PC1_b" : Return 37
                    Case "PC1_c" : Return 38
                    Case "PC2_a" : Return 39
                    Case "PC2_b" : Return 40
                    Case "PC2_c" : Return 41
                    Case "PC2_d" : Return 42
                    Case "ALM1_A" : Return 45
                    Case "ALM1_Angle" : Return 49
                    Case "ALM1_B" : Return 46
                    Case "ALM1_c1" : Return 43
                    Case "ALM1_c2" : Return 44
                    Case "ALM1_Phi1" : Return 47
                    Case "ALM1_Phi2" : Return 48
                    Case "ALM2_A1" : Return 50
                    Case "ALM2_A2" : Return 51
                    Case "ALM2_B1" : Return 52
                    Case "ALM2_B2" : Return 53
                    Case "ALM2_Angle" : Return 54
                    Case "ALM3_A1" : Return 55
                    Case "ALM3_A2" : Return 56
                    Case "ALM3_B1" : Return 57
                    Case "ALM3_B2" : Return 58
                    Case "ALM3_C1" : Return 60
                    Case "ALM3_C2" : Return 61
                    Case "ALM3_C3" : Return 62
                    Case "ALM3_D" : Return 63
                    Case "ALM3_lamda" : Return 64
                    Case "ALM3_Angle" : Return 59
                    Case "ALM4_Angle" : Return 65
                    Case "Unsat_Phib_c" : Return 66
                    Case "Unsat_Phib_phi" : Return 67
                    Case "Unsat_Phib_PhiB" : Return 68
                    Case "Unsat_Bao_aev" : Return 87
                    Case "Unsat_Bao_c" : Return 85
                    Case "Unsat_Bao_phi" : Return 86
                    Case "Unsat_Bao_resSuc" : Return 88
                    Case "Unsat_KL_aev" : Return 83
                    Case "Unsat_KL_c" : Return 81
                    Case "Unsat_KL_phi" : Return 82
                    Case "Unsat_KL_resSuc" : Return 84
                    Case "Unsat_NL_c" : Return 69
                    Case "Unsat_NL_k" : Return 71
                    Case "Unsat_NL_phi" : Return 70
                    Case "Unsat_NL_VWC" : Return 72
                    Case "Unsat_VL_a" : Return 79
                    Case "Unsat_VL_b" : Return 80
                    Case "Unsat_VL_c" : Return 77
                    Case "Unsat_VL_phi" : Return 78
                    Case "Unsat_VP_c" : Return 73
                    Case "Unsat_VP_phi" : Return 74
                    Case "Unsat_VP_VWCR" : Return 75
                    Case "Unsat_VP_VWC" : Return 76
                    Case "Ru" : Return 89
                End Select
        End Select
    End Function
    ''' <summary>
    ''' Reads the current value of property iProperty directly from the soil; the index has to refer
    ''' to the same property as in Get_Soil_Prob_Property_Name. An unmatched index or software ID
    ''' returns the Double default 0. Nested members such as aSoil.aSlopeSoil.MaterialStrength are
    ''' dereferenced without checks, so they must exist whatever strength model the soil actually
    ''' uses.
    ''' </summary>
    Public Shared Function Get_PropertyMeanValue_Material(iProperty As Integer, aSoil As Materials.OneSoil) As Double
        Select Case GlobalSettings.SoftwareID
            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                Select Case iProperty
                    Case 0 : Return aSoil.SoilSettings_SVFlux.ksatUser
                    Case 1 : Return aSoil.SoilSettings_General.satVWC
                    ' IIf evaluates both arguments before choosing, so p is read even when
                    ' IspValid is False, and an invalid p is replaced by the literal 5. IIf
                    ' returns Object, which is converted to Double on return.
                    Case 2 : Return IIf(Not aSoil.SeepPermeabilityMcamp.IspValid(), 5, aSoil.SeepPermeabilityMcamp.p)
                    Case 3 : Return aSoil.SeepSoilFX.af
                    Case 4 : Return aSoil.SeepSoilFX.nf
                End Select
            Case GlobalSettings.SYMENIA_SOFTWARE.EVNERA
                Select Case iProperty
                    Case 0 : Return aSoil.SoilSettings_General.Cohesion
                    Case 1 : Return aSoil.SoilSettings_General.FrictionAngle
                    Case 2 : Return aSoil.SoilSettings_General.UnitWeight

                    Case 4 : Return aSoil.aSlopeSoil.MaterialStrength.BartonBandis.JCS
                    Case 3 : Return aSoil.aSlopeSoil.MaterialStrength.BartonBandis.JRC
                    Case 5 : Return aSoil.aSlopeSoil.MaterialStrength.BartonBandis.phir

                    Case 6 : Return aSoil.aSlopeSoil.MaterialStrength.DepthDependent.Topc 'Cu
                    Case 7 : Return aSoil.aSlopeSoil.MaterialStrength.DepthDependent.Ratio

                    Case 9 : Return aSoil.aSlopeSoil.MaterialStrength.HoekBrown.mi
                    Case 10 : Return aSoil.aSlopeSoil.MaterialStrength.HoekBrown.mb
                    Case 11 : Return aSoil.aSlopeSoil.MaterialStrength.HoekBrown.s
                    Case 8 : Return aSoil.aSlopeSoil.MaterialStrength.HoekBrown.UCS 'sigci
                    Case 12 : Return aSoil.aSlopeSoil.MaterialStrength.HoekBrown.GSI

                    Case 18 : Return aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.a
                    Case 14 : Return aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.mi
                    Case 15 : Return aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.mb
                    Case 16 : Return aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.s
                    Case 13 : Return aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.UCS
                    Case 17 : Return aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.GSI

                    Case 19 : Return aSoil.aSlopeSoil.MaterialStrength.Anisotropic.ch
                    Case 21 : Return aSoil.aSlopeSoil.MaterialStrength.Anisotropic.cv
                    Case 20 : Return aSoil.aSlopeSoil.MaterialStrength.Anisotropic.Phih
                    Case 22 : Return aSoil.aSlopeSoil.MaterialStrength.Anisotropic.Phiv
                    Case 23 : Return aSoil.aSlopeSoil.MaterialStrength.Anisotropic.theta

                    Case 24 : Return aSoil.aSlopeSoil.MaterialStrength.Bilinear.c
                    Case 25 : Return aSoil.aSlopeSoil.MaterialStrength.Bilinear.Phi1
                    Case 26 : Return aSoil.aSlopeSoil.MaterialStrength.Bilinear.Phi2
                    Case 27 : Return aSoil.aSlopeSoil.MaterialStrength.Bilinear.SigmaN

                    Case 29 : Return aSoil.aSlopeSoil.MaterialStrength.VerticalStressRatio.sngMinStrength
                    Case 28 : Return aSoil.aSlopeSoil.MaterialStrength.VerticalStressRatio.Ratio

                    Case 30 : Return aSoil.aSlopeSoil.MaterialStrength.shanSEP.sngMinStrength
                    Case 31 : Return aSoil.aSlopeSoil.MaterialStrength.shanSEP.Ratio
                    Case 32 : Return aSoil.aSlopeSoil.MaterialStrength.shanSEP.m


                    Case 33 : Return aSoil.aSlopeSoil.MaterialStrength.FrictionalUndrained.c
                    Case 35 : Return aSoil.aSlopeSoil.MaterialStrength.FrictionalUndrained.Cu
                    Case 34 : Return aSoil.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi

                    Case 36 : Return aSoil.aSlopeSoil.MaterialStrength.PowerCurve_1.a
                    Case 37 : Return aSoil.aSlopeSoil.MaterialStrength.PowerCurve_1.b
                    Case 38 : Return aSoil.aSlopeSoil.MaterialStrength.PowerCurve_1.c
                    Case 39 : Return aSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.a
                    Case 40 : Return aSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.b
                    Case 41 : Return aSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.c
                    Case 42 : Return aSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.d

                    Case 45 : Return aSoil.aSlopeSoil.MaterialStrength.ALM1.A
                    Case 46 : Return aSoil.aSlopeSoil.MaterialStrength.ALM1.B
                    Case 43 : Return aSoil.aSlopeSoil.MaterialStrength.ALM1.c1
                    Case 44 : Return aSoil.aSlopeSoil.MaterialStrength.ALM1.c2
                    Case 47 : Return aSoil.aSlopeSoil.MaterialStrength.ALM1.Phai1
                    Case 48 : Return aSoil.aSlopeSoil.MaterialStrength.ALM1.Phai2
                    Case 49 : Return aSoil.aSlopeSoil.MaterialStrength.ALM1.theta

                    Case 50 : Return aSoil.aSlopeSoil.MaterialStrength.ALM2.A1
                    Case 51 : Return aSoil.aSlopeSoil.MaterialStrength.ALM2.A2
                    Case 52 : Return aSoil.aSlopeSoil.MaterialStrength.ALM2.B1
                    Case 53 : Return aSoil.aSlopeSoil.MaterialStrength.ALM2.B2
                    Case 54 : Return aSoil.aSlopeSoil.MaterialStrength.ALM2.theta

                    Case 55 : Return aSoil.aSlopeSoil.MaterialStrength.ALM3.A1
                    Case 56 : Return aSoil.aSlopeSoil.MaterialStrength.ALM3.A2
                    Case 57 : Return aSoil.aSlopeSoil.MaterialStrength.ALM3.B1
                    Case 58 : Return aSoil.aSlopeSoil.MaterialStrength.ALM3.B2
                    Case 60 : Return aSoil.aSlopeSoil.MaterialStrength.ALM3.C1
                    Case 61 : Return aSoil.aSlopeSoil.MaterialStrength.ALM3.C2
                    Case 62 : Return aSoil.aSlopeSoil.MaterialStrength.ALM3.C3
                    Case 63 : Return aSoil.aSlopeSoil.MaterialStrength.ALM3.D
                    Case 64 : Return aSoil.aSlopeSoil.MaterialStrength.ALM3.lamda
                    Case 59 : Return aSoil.aSlopeSoil.MaterialStrength.ALM3.theta

                    Case 65 : Return aSoil.aSlopeSoil.MaterialStrength.ALM4.theta

                    Case 87 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.aev
                    Case 85 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.c
                    Case 86 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.Phi
                    Case 88 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.resSuc

                    Case 83 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.aev
                    Case 81 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.c
                    Case 82 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.Phi
                    Case 84 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.resSuc

                    Case 69 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c
                    Case 71 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.k
                    Case 70 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi
                    ' Indices 72 (Unsat_NL_VWC) and 76 (Unsat_VP_VWC) both read satVWC from the
                    ' general settings rather than a field of the strength model, so both report
                    ' the same value.
                    Case 72 : Return aSoil.SoilSettings_General.satVWC

                    Case 66 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c
                    Case 67 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi
                    Case 68 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedPhib.PhiB

                    Case 79 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.a
                    Case 80 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.b
                    Case 77 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c
                    Case 78 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi

                    Case 73 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c
                    Case 74 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi
                    Case 75 : Return aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.VWCR
                    Case 76 : Return aSoil.SoilSettings_General.satVWC

                    ' Ru is read from aSlopeSoil itself rather than from MaterialStrength.
                    Case 89 : Return aSoil.aSlopeSoil.RuValue
                End Select
        End Select
    End Function

    ''' <summary>
    ''' is valid random variable for each Random Variable Selection TYPE
    ''' </summary>
    Public Shared Function Valid_Random_Variables(aSoil As Materials.OneSoil, varIndex As Integer, theCase As Integer) As Boolean
        'remarks: Case 1 = random field
        'remarks: Case 2 = probability
        'remarks: Case 3 = user specified 
        If varIndex = PROBABILITY_INDEX.UnitWeight AndAlso
            aSoil.MaterialStrengthIndex <> MATERIAL_STRENGTH_INDEX.Bedrock Then Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)

        ' Unit weight has already been handled at this point: for every material except Bedrock it
        ' skips the model table and goes straight to the per-case check, which is why materials
        ' with no case below, such as Non_Strength or Fluid, can still offer UnitWeight. Ru is
        ' then refused outright when theCase is 2.
        If theCase = 2 AndAlso varIndex = PROBABILITY_INDEX.Ru Then Return False

        ' Each strength model accepts only its own PROBABILITY_INDEX members plus Ru, and none of
        ' the unsaturated models list Ru. A listed model with an unlisted variable drops out of
        ' the Select to the final Return False. Example: Hoek_Brown_Model with varIndex 9 (HB_mi)
        ' goes on to the per-case check, while varIndex 14 (HBG_mi) returns False.
        Select Case (aSoil.MaterialStrengthIndex)
            ' The UnitWeight test in this list is never the deciding one, because the first check
            ' in the function has already returned for UnitWeight on any non-Bedrock material.
            Case MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
                If varIndex = PROBABILITY_INDEX.c OrElse
                    varIndex = PROBABILITY_INDEX.Phi OrElse
                    varIndex = PROBABILITY_INDEX.UnitWeight OrElse
                    varIndex = PROBABILITY_INDEX.Ru Then _
                    Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Undrained_Strength
                If varIndex = PROBABILITY_INDEX.c OrElse
                    varIndex = PROBABILITY_INDEX.Ru Then _
                    Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength
                If varIndex = PROBABILITY_INDEX.DDU_Cu OrElse
                varIndex = PROBABILITY_INDEX.DDU_RationChange OrElse
               varIndex = PROBABILITY_INDEX.Ru Then _
                   Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Anisotropic_Strength
                If varIndex = PROBABILITY_INDEX.Ani_S_C1 OrElse
                      varIndex = PROBABILITY_INDEX.Ani_S_C2 OrElse
                      varIndex = PROBABILITY_INDEX.Ani_S_Phi1 OrElse
                      varIndex = PROBABILITY_INDEX.Ani_S_Phi2 OrElse
                      varIndex = PROBABILITY_INDEX.Ani_S_Angle OrElse
                      varIndex = PROBABILITY_INDEX.Ru Then _
                      Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)

            Case MATERIAL_STRENGTH_INDEX.Bilinear
                If varIndex = PROBABILITY_INDEX.Bilinear_C OrElse
                    varIndex = PROBABILITY_INDEX.Bilinear_phi1 OrElse
                    varIndex = PROBABILITY_INDEX.Bilinear_phi2 OrElse
                    varIndex = PROBABILITY_INDEX.Bilinear_SigmaN OrElse
                    varIndex = PROBABILITY_INDEX.Ru Then _
                    Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio
                If varIndex = PROBABILITY_INDEX.VSR_Cmin OrElse
                    varIndex = PROBABILITY_INDEX.VSR_K OrElse
                    varIndex = PROBABILITY_INDEX.Ru Then _
                    Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.SHANSEP
                If varIndex = PROBABILITY_INDEX.SHANSEP_Cmin OrElse
                      varIndex = PROBABILITY_INDEX.SHANSEP_m OrElse
                      varIndex = PROBABILITY_INDEX.SHANSEP_k OrElse
                      varIndex = PROBABILITY_INDEX.Ru Then _
                   Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Frictional_Undrained
                If varIndex = PROBABILITY_INDEX.FU_c OrElse
                      varIndex = PROBABILITY_INDEX.FU_Cmax OrElse
                      varIndex = PROBABILITY_INDEX.FU_phi OrElse
                   varIndex = PROBABILITY_INDEX.Ru Then _
                   Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Power_Curve_1
                If varIndex = PROBABILITY_INDEX.PC1_a OrElse
                   varIndex = PROBABILITY_INDEX.PC1_b OrElse
                   varIndex = PROBABILITY_INDEX.PC1_c OrElse
                   varIndex = PROBABILITY_INDEX.Ru Then _
                   Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Power_Curve_2
                If varIndex = PROBABILITY_INDEX.PC2_a OrElse
                     varIndex = PROBABILITY_INDEX.PC2_b OrElse
                     varIndex = PROBABILITY_INDEX.PC2_c OrElse
                     varIndex = PROBABILITY_INDEX.PC2_d OrElse
                     varIndex = PROBABILITY_INDEX.Ru Then _
                     Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model
                If varIndex = PROBABILITY_INDEX.HB_GSI OrElse
                         varIndex = PROBABILITY_INDEX.HB_mi OrElse
                    varIndex = PROBABILITY_INDEX.HB_mb OrElse
                         varIndex = PROBABILITY_INDEX.HB_s OrElse
                         varIndex = PROBABILITY_INDEX.HB_UCS OrElse
                         varIndex = PROBABILITY_INDEX.Ru Then _
                     Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen
                If varIndex = PROBABILITY_INDEX.HBG_GSI OrElse
                    varIndex = PROBABILITY_INDEX.HBG_mi OrElse
                    varIndex = PROBABILITY_INDEX.HBG_mb OrElse
                    varIndex = PROBABILITY_INDEX.HBG_s OrElse
                    varIndex = PROBABILITY_INDEX.HBG_UCS OrElse
                    varIndex = PROBABILITY_INDEX.HBG_a OrElse
                   varIndex = PROBABILITY_INDEX.Ru Then _
                   Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Barton_Bandis
                If varIndex = PROBABILITY_INDEX.BB_JRC OrElse
               varIndex = PROBABILITY_INDEX.BB_JCS OrElse
               varIndex = PROBABILITY_INDEX.BB_Phir OrElse
              varIndex = PROBABILITY_INDEX.Ru Then _
                  Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1
                If varIndex = PROBABILITY_INDEX.ALM1_c1 OrElse
                    varIndex = PROBABILITY_INDEX.ALM1_c2 OrElse
                    varIndex = PROBABILITY_INDEX.ALM1_A OrElse
                    varIndex = PROBABILITY_INDEX.ALM1_B OrElse
                    varIndex = PROBABILITY_INDEX.ALM1_Angle OrElse
                    varIndex = PROBABILITY_INDEX.ALM1_Phi1 OrElse
                    varIndex = PROBABILITY_INDEX.ALM1_Phi2 OrElse
                   varIndex = PROBABILITY_INDEX.Ru Then _
                   Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2
                If varIndex = PROBABILITY_INDEX.ALM2_A1 OrElse
                    varIndex = PROBABILITY_INDEX.ALM2_A2 OrElse
                    varIndex = PROBABILITY_INDEX.ALM2_Angle OrElse
                    varIndex = PROBABILITY_INDEX.ALM2_B1 OrElse
                    varIndex = PROBABILITY_INDEX.ALM2_B2 OrElse
                   varIndex = PROBABILITY_INDEX.Ru Then _
                   Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3
                If varIndex = PROBABILITY_INDEX.ALM3_A1 OrElse
                    varIndex = PROBABILITY_INDEX.ALM3_A2 OrElse
                    varIndex = PROBABILITY_INDEX.ALM3_Angle OrElse
                    varIndex = PROBABILITY_INDEX.ALM3_C1 OrElse
                    varIndex = PROBABILITY_INDEX.ALM3_C2 OrElse
                    varIndex = PROBABILITY_INDEX.ALM3_C3 OrElse
                    varIndex = PROBABILITY_INDEX.ALM3_D OrElse
                    varIndex = PROBABILITY_INDEX.ALM3_lamda OrElse
                    varIndex = PROBABILITY_INDEX.ALM3_B1 OrElse
                    varIndex = PROBABILITY_INDEX.ALM3_B2 OrElse
                   varIndex = PROBABILITY_INDEX.Ru Then _
                   Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4
                If varIndex = PROBABILITY_INDEX.ALM4_Angle OrElse
                   varIndex = PROBABILITY_INDEX.Ru Then _
                  Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            ' From here on the unsaturated models list only their own parameters, without Ru.
            Case MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao
                If varIndex = PROBABILITY_INDEX.Unsat_Bao_aev OrElse
                    varIndex = PROBABILITY_INDEX.Unsat_Bao_c OrElse
                    varIndex = PROBABILITY_INDEX.Unsat_Bao_phi OrElse
                    varIndex = PROBABILITY_INDEX.Unsat_Bao_resSuc Then _
                    Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili
                If varIndex = PROBABILITY_INDEX.Unsat_KL_aev OrElse
                    varIndex = PROBABILITY_INDEX.Unsat_KL_c OrElse
                    varIndex = PROBABILITY_INDEX.Unsat_KL_phi OrElse
                    varIndex = PROBABILITY_INDEX.Unsat_KL_resSuc Then _
                    Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear
                If varIndex = PROBABILITY_INDEX.Unsat_NL_c OrElse
                    varIndex = PROBABILITY_INDEX.Unsat_NL_k OrElse
                    varIndex = PROBABILITY_INDEX.Unsat_NL_phi OrElse
                   varIndex = PROBABILITY_INDEX.Unsat_NL_VWC Then _
                   Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib
                If varIndex = PROBABILITY_INDEX.Unsat_Phib_c OrElse
                    varIndex = PROBABILITY_INDEX.Unsat_Phib_phi OrElse
                    varIndex = PROBABILITY_INDEX.Unsat_Phib_PhiB Then _
                    Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli
                If varIndex = PROBABILITY_INDEX.Unsat_VP_c OrElse
                    varIndex = PROBABILITY_INDEX.Unsat_VP_phi OrElse
                    varIndex = PROBABILITY_INDEX.Unsat_VP_VWCR OrElse
                   varIndex = PROBABILITY_INDEX.Unsat_VP_VWC Then _
                   Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            Case MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar
                If varIndex = PROBABILITY_INDEX.Unsat_VL_a OrElse
                     varIndex = PROBABILITY_INDEX.Unsat_VL_b OrElse
                         varIndex = PROBABILITY_INDEX.Unsat_VL_c OrElse
                         varIndex = PROBABILITY_INDEX.Unsat_VL_phi Then _
                     Return Valid_Random_Variables_For_Each_Case(aSoil, varIndex, theCase)
            ' Non_Strength, Bedrock, Anisotropic_Function, Shear_Normal_Function, Fluid,
            ' Curved_Mohr_Coulomb and Unsaturated_User_Defined land here, so apart from the
            ' unit-weight path above they offer no variable, and Bedrock is refused even for unit
            ' weight.
            Case Else
                Return False
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Returns True only while varIndex is still unchecked in the selections that matter for
    ''' theCase: cases 1 and 2 each need the variable unchecked in their own array and not
    ''' user-specified, and case 3 needs it unchecked for both probability and random field. Any
    ''' other theCase returns False. The random-field and probability arrays are indexed without a
    ''' bound check, so they must have at least varIndex + 1 elements; only the user-specified array
    ''' is guarded.
    ''' </summary>
    Private Shared Function Valid_Random_Variables_For_Each_Case(aSoil As Materials.OneSoil, varIndex As Integer, theCase As Integer) As Boolean
        Select Case theCase 'Case 1 = random field, Case 2 = probability, Case 3 = user specified
            Case 1
                If aSoil.ProbStatData.blnRandomFieldPropertyChecked(varIndex) = False Then
                    ' A user-specified array whose UBound is below varIndex is too short to hold
                    ' this variable, and that counts as not user-specified; OrElse stops before
                    ' the out-of-range element is read. For example, with UBound 5 and varIndex 89
                    ' the first test is True and the function returns True.
                    If UBound(aSoil.ProbStatData.blnUserSpecifiedFieldPropertyChecked) < varIndex OrElse
                        aSoil.ProbStatData.blnUserSpecifiedFieldPropertyChecked(varIndex) = False Then Return True
                End If
            Case 2
                If aSoil.ProbStatData.blnProbabilityPropertyChecked(varIndex) = False Then
                    If UBound(aSoil.ProbStatData.blnUserSpecifiedFieldPropertyChecked) < varIndex OrElse
                    aSoil.ProbStatData.blnUserSpecifiedFieldPropertyChecked(varIndex) = False Then Return True
                End If
            Case 3
                ' Case 3 ignores the user-specified array altogether.
                If (aSoil.ProbStatData.blnProbabilityPropertyChecked(varIndex) = False AndAlso aSoil.ProbStatData.blnRandomFieldPropertyChecked(varIndex) = False) Then Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Indices 0 and 1 follow SENSITIVITY_TYPE order (Material, Global_S); as in the other name
    ''' helpers the text carries a leading space, and any other value gives an empty string.
    ''' </summary>
    Public Shared Function Get_MaterialGlobalName(i As Integer) As String
        Select Case i
            Case 0
                Get_MaterialGlobalName = " Material"
            Case 1
                Get_MaterialGlobalName = " Global"
            Case Else
                Get_MaterialGlobalName = ""
        End Select
    End Function
    ''' <summary>
    ''' The Integer is compared against SENSITIVITY_Global members, so pass the enum ordinal: 0
    ''' gives Slice Number, 1 Tolerance, 2 Maximum Iterations, and anything else an empty string.
    ''' </summary>
    Public Shared Function Get_GlobalPropertyName(i As Integer) As String
        Select Case i
            Case Constant.SENSITIVITY_Global.MaxIterations
                Get_GlobalPropertyName = " Maximum Iterations"
            Case Constant.SENSITIVITY_Global.SliceNumber
                Get_GlobalPropertyName = " Slice Number"
            Case Constant.SENSITIVITY_Global.Tolerance
                Get_GlobalPropertyName = " Tolerance"
            Case Else
                Get_GlobalPropertyName = ""
        End Select
    End Function
    ''' <summary>
    ''' Returns text, not a number. G3 keeps three significant digits, so 50 slices print as 50 but
    ''' 1000 iterations print as 1E+03; F3 fixes three decimals, so a tolerance of 0.0001 prints as
    ''' 0.000. The decimal separator follows the current culture.
    ''' </summary>
    Public Shared Function Get_PropertyMeanValue_Global(iProperty As Integer, AnalysisSettings As AnalysisSettings) As String
        Select Case iProperty
            Case Constant.SENSITIVITY_Global.MaxIterations
                Return String.Format("{0:G3}", AnalysisSettings.MaxIterations)
            Case Constant.SENSITIVITY_Global.SliceNumber
                Return String.Format("{0:G3}", AnalysisSettings.NumberOfSlices)
            Case Constant.SENSITIVITY_Global.Tolerance
                Return String.Format("{0:F3}", AnalysisSettings.ConvergenceTolerance)
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Creates an empty PROB_STAT_DATA on the soil when it has none, so this query writes to its
    ''' argument. It loops over the property count reported for the NULL software ID and stops at
    ''' the first index that Valid_Random_Variables accepts; a count of 0 gives an empty loop and
    ''' returns False. It passes theCase 1.
    ''' </summary>
    Public Shared Function blnHasProperties_forProbability(aSoil As Materials.OneSoil) As Boolean
        If aSoil.ProbStatData Is Nothing Then aSoil.ProbStatData = New GeneralDEF.PROB_STAT_DATA
        For i = 0 To aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1
            If Valid_Random_Variables(aSoil, i, 1) = True Then Return True
        Next i
        Return False
    End Function
    ''' <summary>
    ''' The same scan as the function above, but with theCase 2, which in Valid_Random_Variables
    ''' also rules out Ru before any model is checked.
    ''' </summary>
    Public Shared Function blnHasProperties_forRandomField(aSoil As Materials.OneSoil) As Boolean
        If aSoil.ProbStatData Is Nothing Then aSoil.ProbStatData = New GeneralDEF.PROB_STAT_DATA
        For i = 0 To aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1
            If Valid_Random_Variables(aSoil, i, 2) = True Then Return True
        Next i
        Return False
    End Function
    ''' <summary>
    ''' The same scan with theCase 3: an index counts when it is unchecked for both probability and
    ''' random field, whatever the user-specified array holds.
    ''' </summary>
    Public Shared Function blnHasProperties_forUserSpecified(aSoil As Materials.OneSoil) As Boolean
        If aSoil.ProbStatData Is Nothing Then aSoil.ProbStatData = New GeneralDEF.PROB_STAT_DATA
        For i = 0 To aSoil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1
            If Valid_Random_Variables(aSoil, i, 3) = True Then Return True
        Next i
        Return False
    End Function


#End Region


End Class
End Namespace
