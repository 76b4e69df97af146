Namespace SVSFEModels.ClimateBC
Partial Public Class Climate

    'N-Factor_Freezing		N-Factor_Thawing
    Public Structure HEAT_N_FACTOR
        Dim description As String
        Dim freezing As String
        Dim thawing As String
    End Structure

    Structure EBC_VARIABLE
        Dim Variable As String
        Dim Description As String
        Dim ShortForm As String
        Dim Type As EBC_VARIABLE_TYPE
        Dim UnitType As String
        Dim FBC As Boolean
        Dim Evaporation As Boolean
        Dim Penman As Boolean
        Dim Thornthwaite As Boolean
        Dim Potential As Boolean
        Dim Evapotranspiration As Boolean
        Dim SnowCoverIncluded As Boolean
        Dim ForSVFlux As Boolean
        Dim ForSVHeat As Boolean
        Dim IsSummaryPlot As Boolean
        Dim IsAccumSummaryPlot As Boolean
        Dim Rate As Boolean
        Dim AreaIntegral As Boolean
        Dim TimeIntegral As Boolean
        Dim PlotNegative As Boolean
        Dim SVCoreVar As Boolean
        Dim FlexPDEVar As Boolean
    End Structure

    ''' <summary>
    ''' The integer values are fixed explicitly. Keep each name and number as it is when adding
    ''' members, because saved settings and other code may refer to them.
    ''' </summary>
    <Serializable()> Public Enum POTENTIAL_EVAP_METHOD
        Potential_Constant = 0
        Potential_Expression = 1
        Potential_Data = 2
        Potential_Penman = 3
        Potnetial_Spline_Data = 4
        Potential_Smooth_Data = 5
        Potential_Step_Data = 6
        Potential_Thornthwaite = 7
        Potential_Priestley_Taylor = 8
        NO_POTENTIAL_EVAP_OPTION = -1
    End Enum

    ''' <summary>
    ''' The numbering skips 1 and 2, so never compute a member by counting from zero.
    ''' </summary>
    <Serializable()> Public Enum ACTUAL_EVAP_METHOD
        EqualsPE = 0
        NO_MOISTURE_FLUX_CALCULATION = 1
        Wilson_Penman = 3
        Wilson_Limiting_Equation = 4
        Wilson_Empirical_Equation = 5
        Tran_And_Monteith = 6
    End Enum

    ''' <summary>
    ''' When an N-factor table is read, LINEAR and SPLINE both pass records through as plain points.
    ''' STEP_FUNCTION turns each record into a short ramp. Every other member adds no points.
    ''' </summary>
    <Serializable()> Public Enum INTERPOLATION_METHOD
        CONSTANT = 0
        SIMPLE = 1
        LINEAR = 2
        STEP_FUNCTION = 3
        AVERAGE = 4
        SIN_FUNCTION = 5
        SPLINE = 6
        SMOOTH_COS_FUNCTION = 7
        SMOOTH = 8
        CUBIC_SPLINE_FUNCTION = 9
        LAGRANGE_QUADRADIC_ALL_POINTS = 10
        LAGRANGE_QUADRADIC_INCLUDING_NEXT_POINT = 11
        LAGRANGE_QUADRADIC_INCLUDING_PREVIOUS_POINT = 12
    End Enum

    <Serializable()> Public Enum FBC_CORRECTION_OPTIONS
        NONE
        GLOBAL_SPECIFICATION
        DAILY_SPECIFICATION
    End Enum


    ''' <summary>
    ''' The members start at 1, so the default value 0 matches neither of them. The CBCThermosyphon
    ''' setter then leaves the performance method unchanged.
    ''' </summary>
    <Serializable()> Public Enum HEAT_REMOVAL_OPTIONS
        ''' <summary>
        '''INT.NE.1 THERMAL COEFFICIENT CONSTANT
        ''' </summary>
        ''' <remarks></remarks>
        USER_DEFINED_CONSTANT_OR_EQUATION = 1

        ''' <summary>
        ''' INT.EQ.1 USE ARTIC FOUNDATIONS, INC. METHOD
        ''' </summary>
        ''' <remarks></remarks>
        ARTIC_FOUNDATIONS_METHOD = 2


    End Enum
    <Serializable()> Public Enum FBC_DIType
        'Daily_Intensity (1=only trapezoid, 2 use also parabolic)
        DAILY_INTENSITY_trapezoid = 0
        DAILY_INTENSITY_parabolic = 1
        CONSTANT_LENGTH_INTERVAL = 2
    End Enum

    <Serializable()> Public Enum LAI_OPTIONS
        EXCELLENT = 1   ' TYPELAI == 1
        GOOD = 2        ' TYPELAI == 2
        POOR = 3        ' TYPELAI == 3
    End Enum

    <Serializable()> Public Enum RAD_OPTIONS
        penman_approximation = 1
        Qn_Index = 2
    End Enum

    <Serializable()> Public Enum ROOT_DEPTH_METHOD
        TRIANGULAR = 1
        RECTANGULAR = 2
    End Enum
    ''' <summary>
    ''' A field that was never set holds none, because it is 0.
    ''' </summary>
    <Serializable()> Public Enum DATA_SOURCE_TYPE
        none = 0        'this two is added only for VEdit to work without change the code;SVSnew.FEAnalysis will return an stop
        predefined_function = 1
        constant_OR_expression = 2
        data = 3
        constant = 4
    End Enum


    ''' <summary>
    ''' This format is only converted into EBC_Potential_DATA by CBC.EBC_Actual_Data_List. Each AE
    ''' value becomes a PE value at the same Time.
    ''' </summary>
    <Serializable()> Public Structure EBC_Actual_DATA
        Dim Time As Single
        Dim AE As Single 'Actual ET (MM/DAY)
    End Structure

    <Serializable()> Public Enum RO_CORRECTION_OPTIONS
        GITIRANA2005
        CALCULATEDGRADIENT
        CUELLHP
    End Enum

    Public Enum EBC_VARIABLE_TYPE
        [GLOBAL] = 1
        PER_BOUNARY = 2
    End Enum

    <Serializable()> Public Enum CBC_DATA_TYPE
        NONE = 0
        CLIMATE_TEMPERATURE = 1
        AIR_TEMPERATURE = 2
        THERMOSYPHON = 3
        CONVECTION = 4
        WILSON_APPROXIMATION = 5
        RIGOROUS_THERMAL_BALANCE = 6
    End Enum

#Region "Interfaces"
    ''' <summary>
    ''' Defines methods and properties for a common element in a time series.
    ''' </summary>
    ''' <remarks>
    ''' This interface defines a common time element, used by all non-dimensional time series data
    ''' elements.
    ''' </remarks>
    Public Interface ClimateNDTimeSeriesElement
        ''' <summary>
        ''' Nullable, so an element may exist without a time.
        ''' </summary>
        Property ElementTime() As Nullable(Of Double)
    End Interface

    Public Interface ClimateTimeSeriesElement
        Property ElementTime() As Double
    End Interface

    Public Interface ClimateTimeSeriesElement_2Data
        Inherits ClimateTimeSeriesElement
        Property ElementValue1() As Single
        Property ElementValue2() As Single
    End Interface

    Public Interface ClimateTimeSeriesElement_3Data
        Inherits ClimateTimeSeriesElement
        Property ElementValue1() As Single
        Property ElementValue2() As Single
        Property ElementValue3() As Single
    End Interface
    Public Interface ClimateTimeSeriesElementBasic
        Inherits ClimateTimeSeriesElement
        Property ElementValue() As Single
    End Interface
#End Region

#Region "Classes"

    Public Class PE_DATA
        Public time As Double
        ''' <summary>
        ''' Clear resets the same fields, to the same values, as the constructor, so a cleared
        ''' instance matches a new one.
        ''' </summary>
        Public value As Double 'this varable is common for PE,CT and others (the name does not mean Potential Evaporation)
        Public Sub New()
            time = 0
            value = 0
        End Sub
        Public Sub Clear()
            time = 0
            value = 0
        End Sub
    End Class

#End Region

End Class

''' <summary>
''' Exception class used for climate errors.
''' </summary>
''' <remarks></remarks>
Public Class ClimateException
    Inherits Exception
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Parameterized constructor that is used to create an custom exception class.
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal msg As String)
        MyBase.New(msg)
    End Sub

    Public Sub New(ByVal msg As String, ByVal innerException As Exception)
        MyBase.New(msg, innerException)
    End Sub

    ''' <summary>
    ''' Overriden ToString method that is used to get the exception message.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Return Me.Message
    End Function

End Class
End Namespace
