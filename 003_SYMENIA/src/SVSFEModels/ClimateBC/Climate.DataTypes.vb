' Holds the record types for the climate boundary-condition time series of the partial Climate
' class, together with helpers that resample a point series. Each *_DATA structure exposes one
' ordering axis through ElementTime and one to three values through ElementValue members. For most
' structures the axis is time, but THORNTHWAITE_DATA uses month and EBC_PLF_DATA uses suction, so
' one comparer can sort any of them and three formatters can print them as tuples. STEP_FUNCTION
' turns points into a smoothed staircase using SimulatedSWAGEFunction's tanh blend,
' AVERAGE_STEP_FUNCTION averages two such staircases, and SPLINE_FUNCTION resamples through a
' spline. The nested CBC class gathers per-boundary settings and series lists, and attributes fix
' the XML element names XmlSerializer uses for those lists.
Imports System.Xml.Serialization
Imports System.Collections.Generic
Imports SYMENIA.SVSFEModels
Imports System.Data.OleDb

Imports SYMENIA.SYMENIAUtilities.Miscelllaneous
Imports SYMENIA.SYMENIAObjects.Utility
Imports SYMENIA.SVSFEModels.ClimateBC.Snow
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.Boundary

Namespace SVSFEModels.ClimateBC
    Partial Public Class Climate

#Region "Spline and Step Functions"

        ''' <summary>
        ''' Shared by every Climate instance. It hands out the _NFactorList reference itself, so
        ''' ReadOnly only blocks replacing the list; callers can still add, remove or clear its
        ''' items.
        ''' </summary>
        Public Shared ReadOnly Property NFactorList() As ArrayList
            Get
                Return _NFactorList
            End Get
        End Property

        ''' <summary>
        ''' Samples the spline through (x_input, y_input) at nPts evenly spaced x values from the
        ''' first input x. It returns False, with the output lists untouched, when the counts differ
        ''' or there are fewer than two points. Only indices 0..nPts-1 are produced while the step
        ''' is the whole range over nPts, so the last input x is not sampled: x from 0 to 10 with
        ''' nPts = 5 gives dx = 2 and samples 0, 2, 4, 6, 8.
        ''' </summary>
        Public Shared Function SPLINE_FUNCTION(x_input As ArrayList, y_input As ArrayList, ByRef x_output As ArrayList, ByRef y_output As ArrayList, nPts As Integer) As Boolean
            If x_input.Count = y_input.Count AndAlso x_input.Count >= 2 Then
                Dim x, dx, xOrig As Double

                ' The step comes from the first and last elements only, so the inputs are treated
                ' as ordered by x.
                dx = (CDbl(x_input(x_input.Count - 1)) - CDbl(x_input(0))) / nPts
                xOrig = CDbl(x_input(0))

                ' Built once and then queried for every sample in the loop below.
                Dim Spline_Interp As New SplineInterpolation(x_input.Count, Miscelllaneous.ConvertArraylistToListD(x_input), Miscelllaneous.ConvertArraylistToListD(y_input))

                ' The ByRef outputs are created when the caller passes Nothing and are otherwise
                ' emptied and refilled, so an existing caller list receives the samples.
                If x_output Is Nothing Then x_output = New ArrayList()
                If y_output Is Nothing Then y_output = New ArrayList()
                x_output.Clear()
                y_output.Clear()

                For i As Integer = 0 To nPts - 1
                    x = (i * dx) + xOrig
                    x_output.Add(x)
                    y_output.Add(Spline_Interp.GetY_BasedOnX(x))
                Next


                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Blends smoothly from minValue to maxValue as inputValue crosses zero. Level = 0.5 +
        ''' 0.5·tanh(inputValue/Width) lies strictly between 0 and 1, and a smaller Width makes the
        ''' switch sharper.
        ''' </summary>
        Public Shared Function SimulatedSWAGEFunction(inputValue As Double, Width As Double, minValue As Double, maxValue As Double) As Double
            ' With min 2, max 6 and Width 0.01: input 0 gives Level 0.5 and a result of 4. Input
            ' -0.05 gives tanh(-5) ≈ -0.9999, so Level ≈ 0.00005 and the result is ≈ 2. Input 1
            ' gives a result of ≈ 6.
            Dim Level As Double = 0.5 + 0.5 * System.Math.Tanh(inputValue / Width)
            Return (1 - Level) * minValue + Level * maxValue
        End Function

        ''' <summary>
        ''' Turns the points into a staircase whose jump from y(i) to y(i+1) is centred on x(i+1)
        ''' and smoothed by SimulatedSWAGEFunction. Worked case: x = 0, 10, 20, y = 1, 3, 5 and nPts
        ''' = 10. This gives 5 steps per segment and output (0,1). The first window is then 5, 7, 9
        ''' (≈1) and 11, 13, 15 (≈3). The last window is 15 through 19 (≈3) and then 20 (4), for 13
        ''' points in all.
        ''' </summary>
        Public Shared Function STEP_FUNCTION(x_input As ArrayList, y_input As ArrayList, ByRef x_output As ArrayList, ByRef y_output As ArrayList, nPts As Integer, Optional ByVal Width As Double = 0.01) As Boolean
            ' The outputs are emptied before the inputs are validated, so a False return always
            ' leaves both lists empty.
            If x_output Is Nothing Then x_output = New ArrayList()
            If y_output Is Nothing Then y_output = New ArrayList()
            x_output.Clear()
            y_output.Clear()

            ' nPts is turned into steps per segment. CInt rounds halves to even: 10 points over 3
            ' inputs gives 5, and 1 point over 3 inputs gives CInt(0.5) = 0, which the next line
            ' raises to 1.
            If x_input.Count >= 2 Then nPts = CInt(nPts / (x_input.Count - 1))
            If nPts = 0 Then nPts = 1
            If x_input.Count = y_input.Count AndAlso x_input.Count >= 2 Then
                ' The output starts with the raw first point. Sampling then resumes at the
                ' midpoint of the first two x values, so nothing lies between them.
                x_output.Add(x_input(0))
                y_output.Add(y_input(0))

                Dim x, y, xMid, xState, xTemp, dx As Double
                For i As Integer = 0 To x_input.Count - 2
                    ' An interior segment is sampled from the midpoint of x(i) and x(i+1) to the
                    ' midpoint of x(i+1) and x(i+2), with the jump at x(i+1).
                    If i < x_input.Count - 2 Then
                        xMid = 0.5 * (CDbl(x_input(i + 1)) + CDbl(x_input(i)))
                        xTemp = 0.5 * (CDbl(x_input(i + 2)) + CDbl(x_input(i + 1)))
                        xState = CDbl(x_input(i + 1))
                        dx = (xTemp - xMid) / nPts
                        ' The loop runs 0 to nPts inclusive, giving nPts+1 points. One window's
                        ' end equals the next window's start, so that x appears twice, both times
                        ' with y ≈ y(i+1).
                        For j As Integer = 0 To nPts
                            x = j * dx + xMid
                            ' Each half of the window is scaled by its own length, so the argument
                            ' runs from -1 to 0 on the left and from 0 to 1 on the right even when
                            ' the x spacing is uneven. With the default Width 0.01, nearly all of
                            ' the jump happens within about 5% of a half-window around x(i+1).
                            If (x < xState) Then
                                y = SimulatedSWAGEFunction(((x - xState) / (xState - xMid)), Width, CDbl(y_input(i)), CDbl(y_input(i + 1)))
                            Else
                                y = SimulatedSWAGEFunction(((x - xState) / (xTemp - xState)), Width, CDbl(y_input(i)), CDbl(y_input(i + 1)))
                            End If
                            x_output.Add(x)
                            y_output.Add(y)

                        Next
                    Else
                        ' The final segment stops exactly at the last x, which is also the jump
                        ' centre. Its argument only runs from -1 to 0, so the last output y is the
                        ' average of the last two y values, not y(last).
                        xMid = 0.5 * (CDbl(x_input(i + 1)) + CDbl(x_input(i)))
                        xTemp = CDbl(x_input(i + 1))
                        xState = xTemp
                        dx = (xTemp - xMid) / nPts
                        For j As Integer = 0 To nPts
                            x = j * dx + xMid
                            y = SimulatedSWAGEFunction(((x - xState) / (xState - xMid)), Width, CDbl(y_input(i)), CDbl(y_input(i + 1)))
                            x_output.Add(x)
                            y_output.Add(y)
                        Next
                    End If
                Next
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Builds step curves for the MIN and MAX series on the same x_input and nPts, then returns
        ''' their pointwise average. Both y lists must match x_input in count; otherwise it returns
        ''' False. For a MIN step of 2 and a MAX step of 6 at the same x, the result is 4.
        ''' </summary>
        Public Shared Function AVERAGE_STEP_FUNCTION(x_input As ArrayList, y_input_MIN As ArrayList, y_input_MAX As ArrayList, ByRef x_output As ArrayList, ByRef y_output As ArrayList, nPts As Integer, Optional ByVal Width As Double = 0.01) As Boolean
            If x_output Is Nothing Then x_output = New ArrayList()
            If y_output Is Nothing Then y_output = New ArrayList()
            x_output.Clear()
            y_output.Clear()

            Dim yMIN As ArrayList = New ArrayList()
            yMIN.Clear()
            ' The first call fills x_output and yMIN. The second call clears x_output and refills
            ' it with identical x values from the same inputs, so index i in y_output and in yMIN
            ' refers to the same x. A failure in either call returns False with both outputs
            ' empty.
            If STEP_FUNCTION(x_input, y_input_MIN, x_output, yMIN, nPts, Width) = True Then
                If STEP_FUNCTION(x_input, y_input_MAX, x_output, y_output, nPts, Width) = True Then
                    For i As Integer = 0 To x_output.Count - 1
                        y_output(i) = 0.5 * (CDbl(y_output(i)) + CDbl(yMIN(i)))
                    Next
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Function

#End Region

#Region "Climate Time Series comparer"

        ''' <summary>
        ''' Orders any ClimateTimeSeriesElement by ElementTime ascending, for example for
        ''' ArrayList.Sort. An object that does not implement the interface makes CType throw
        ''' InvalidCastException.
        ''' </summary>
        Public Class ClimateTimeSeriesElementTimeComparer
            Implements IComparer

            Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
                Dim cts_x As ClimateTimeSeriesElement = CType(x, ClimateTimeSeriesElement)
                Dim cts_y As ClimateTimeSeriesElement = CType(y, ClimateTimeSeriesElement)

                ' Equal times compare as 0. A NaN time fails both tests, so it also compares as
                ' equal to every element.
                If (cts_x.ElementTime < cts_y.ElementTime) Then
                    Return -1
                ElseIf (cts_x.ElementTime > cts_y.ElementTime) Then
                    Return 1
                Else
                    Return 0
                End If
            End Function
        End Class

#End Region

        ''' <summary>
        ''' Prints a single-value element as "(time, value)". Nothing gives an empty string, and a
        ''' type that does not implement ClimateTimeSeriesElementBasic throws InvalidCastException.
        ''' The numbers use ToString with the current culture's formatting.
        ''' </summary>
        Public Class ClimateTimeSeriesElementBasicFormatter
            Implements Algorithms.IFormatter

            Public Function Format(obj As Object) As String Implements Algorithms.IFormatter.Format
                If obj Is Nothing Then
                    Return ""
                End If
                Dim cts As ClimateTimeSeriesElementBasic = CType(obj, ClimateTimeSeriesElementBasic)
                If (cts Is Nothing) Then
                    Return ""
                Else
                    Return "(" + cts.ElementTime.ToString() + ", " + cts.ElementValue.ToString() + ")"
                End If
            End Function
        End Class

        ''' <summary>
        ''' Same scheme for two values, printed as "(time, value1, value2)". For the *_MINMAX_DATA
        ''' structures this prints minimum before maximum.
        ''' </summary>
        Public Class ClimateTimeSeriesElement_2DataFormatter
            Implements Algorithms.IFormatter

            Public Function Format(obj As Object) As String Implements Algorithms.IFormatter.Format
                If obj Is Nothing Then
                    Return ""
                End If
                Dim cts As ClimateTimeSeriesElement_2Data = CType(obj, ClimateTimeSeriesElement_2Data)
                If (cts Is Nothing) Then
                    Return ""
                Else
                    Return "(" + cts.ElementTime.ToString() + ", " + cts.ElementValue1.ToString() + ", " + cts.ElementValue2.ToString() + ")"
                End If
            End Function
        End Class

        ''' <summary>
        ''' Same scheme for three values, printed as "(time, value1, value2, value3)".
        ''' </summary>
        Public Class ClimateTimeSeriesElement_3DataFormatter
            Implements Algorithms.IFormatter

            Public Function Format(obj As Object) As String Implements Algorithms.IFormatter.Format
                If obj Is Nothing Then
                    Return ""
                End If
                Dim cts As ClimateTimeSeriesElement_3Data = CType(obj, ClimateTimeSeriesElement_3Data)
                If (cts Is Nothing) Then
                    Return ""
                Else
                    Return "(" + cts.ElementTime.ToString() + ", " + cts.ElementValue1.ToString() + ", " + cts.ElementValue2.ToString() + ", " + cts.ElementValue3.ToString() + ")"
                End If
            End Function
        End Class

#Region "FBC"

        ''' <summary>
        ''' Unlike the other *_SIMPLE classes, Constant here is a String, not a number.
        ''' </summary>
        <Serializable()>
        Public Class FBC_SIMPLE
            Public Expression As String
            Public Constant As String
        End Class
        ''' <summary>
        ''' Flux series point: time on the ordering axis, flux as the single value.
        ''' </summary>
        <Serializable()>
        Public Structure FBC_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElementBasic

            Public time As Double
            Public flux As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return time
                End Get
                Set(value As Double)
                    time = value
                End Set
            End Property

            Public Property ElementValue() As Single Implements ClimateTimeSeriesElementBasic.ElementValue
                Get
                    Return flux
                End Get
                Set(value As Single)
                    flux = value
                End Set
            End Property
        End Structure
        ''' <summary>
        ''' Maps ElementValue1 to flux, ElementValue2 to start and ElementValue3 to duration, which
        ''' is also the order the three-value formatter prints.
        ''' </summary>
        <Serializable()>
        Public Structure FBC_DailyDATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElement_3Data

            Public time As Double
            Public flux As Single
            Public start As Single
            Public duration As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return time
                End Get
                Set(value As Double)
                    time = value
                End Set
            End Property

            Public Property ElementValue1() As Single Implements ClimateTimeSeriesElement_3Data.ElementValue1
                Get
                    Return flux
                End Get
                Set(value As Single)
                    flux = value
                End Set
            End Property

            Public Property ElementValue2() As Single Implements ClimateTimeSeriesElement_3Data.ElementValue2
                Get
                    Return start
                End Get
                Set(value As Single)
                    start = value
                End Set
            End Property

            Public Property ElementValue3() As Single Implements ClimateTimeSeriesElement_3Data.ElementValue3
                Get
                    Return duration
                End Get
                Set(value As Single)
                    duration = value
                End Set
            End Property
        End Structure

#End Region

#Region "CT"
        ''' <summary>
        ''' Constant is nullable, so "no constant set" can be told apart from a constant of 0.
        ''' </summary>
        <Serializable()>
        Public Class CT_SIMPLE
            Public Expression As String
            Public Constant As Nullable(Of Single)
        End Class
        ''' <summary>
        ''' Temperature series point: Time on the ordering axis, Temperature as the value.
        ''' </summary>
        <Serializable()>
        Public Structure CT_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElementBasic

            Public Time As Double
            Public Temperature As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return Time
                End Get
                Set(value As Double)
                    Time = value
                End Set
            End Property

            Public Property ElementValue() As Single Implements ClimateTimeSeriesElementBasic.ElementValue
                Get
                    Return Temperature
                End Get
                Set(value As Single)
                    Temperature = value
                End Set
            End Property
        End Structure
        ''' <summary>
        ''' The fields are declared Max first, but ElementValue1 is MinTemp and ElementValue2 is
        ''' MaxTemp. Generic code therefore always sees minimum then maximum.
        ''' </summary>
        <Serializable()>
        Public Structure CT_MINMAX_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElement_2Data

            Public Time As Double
            Public MaxTemp, MinTemp As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return Time
                End Get
                Set(value As Double)
                    Time = value
                End Set
            End Property

            Public Property ElementValue1() As Single Implements ClimateTimeSeriesElement_2Data.ElementValue1
                Get
                    Return MinTemp
                End Get
                Set(value As Single)
                    MinTemp = value
                End Set
            End Property

            Public Property ElementValue2() As Single Implements ClimateTimeSeriesElement_2Data.ElementValue2
                Get
                    Return MaxTemp
                End Get
                Set(value As Single)
                    MaxTemp = value
                End Set
            End Property
        End Structure

#End Region

#Region "RNA"

        ''' <summary>
        ''' Relative humidity settings: an expression string and a numeric constant.
        ''' </summary>
        <Serializable()>
        Public Class RHA_SIMPLE
            Public Expression As String
            Public Constant As Single
        End Class
        <Serializable()>
        Public Structure RHA_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElementBasic

            Public Time As Double
            Public RHA As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return Time
                End Get
                Set(value As Double)
                    Time = value
                End Set
            End Property

            Public Property ElementValue() As Single Implements ClimateTimeSeriesElementBasic.ElementValue
                Get
                    Return RHA
                End Get
                Set(value As Single)
                    RHA = value
                End Set
            End Property
        End Structure
        ''' <summary>
        ''' Like CT_MINMAX_DATA, ElementValue1 is MinRH and ElementValue2 is MaxRH.
        ''' </summary>
        <Serializable()>
        Public Structure RHA_MINMAX_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElement_2Data

            Public Time As Double
            Public MaxRH, MinRH As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return Time
                End Get
                Set(value As Double)
                    Time = value
                End Set
            End Property

            Public Property ElementValue1() As Single Implements ClimateTimeSeriesElement_2Data.ElementValue1
                Get
                    Return MinRH
                End Get
                Set(value As Single)
                    MinRH = value
                End Set
            End Property

            Public Property ElementValue2() As Single Implements ClimateTimeSeriesElement_2Data.ElementValue2
                Get
                    Return MaxRH
                End Get
                Set(value As Single)
                    MaxRH = value
                End Set
            End Property
        End Structure

#End Region

#Region "QA"
        ''' <summary>
        ''' Expression starts as an empty string rather than Nothing, so string operations on a
        ''' fresh instance do not meet a null.
        ''' </summary>
        <Serializable()>
        Public Class QN_SIMPLE
            Public Expression As String = ""
            Public Constant As Single
        End Class
        <Serializable()>
        Public Structure QN_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElementBasic

            Public Time As Double
            Public Radiation As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return Time
                End Get
                Set(value As Double)
                    Time = value
                End Set
            End Property

            Public Property ElementValue() As Single Implements ClimateTimeSeriesElementBasic.ElementValue
                Get
                    Return Radiation
                End Get
                Set(value As Single)
                    Radiation = value
                End Set
            End Property
        End Structure
        ''' <summary>
        ''' ElementValue1 is MinRadiation and ElementValue2 is MaxRadiation, following the field
        ''' order.
        ''' </summary>
        <Serializable()>
        Public Structure QN_MINMAX_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElement_2Data

            Public Time As Double
            Public MinRadiation, MaxRadiation As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return Time
                End Get
                Set(value As Double)
                    Time = value
                End Set
            End Property

            Public Property ElementValue1() As Single Implements ClimateTimeSeriesElement_2Data.ElementValue1
                Get
                    Return MinRadiation
                End Get
                Set(value As Single)
                    MinRadiation = value
                End Set
            End Property

            Public Property ElementValue2() As Single Implements ClimateTimeSeriesElement_2Data.ElementValue2
                Get
                    Return MaxRadiation
                End Get
                Set(value As Single)
                    MaxRadiation = value
                End Set
            End Property
        End Structure

#End Region

#Region "WindData"
        ''' <summary>
        ''' Expression also defaults to an empty string, as in QN_SIMPLE.
        ''' </summary>
        <Serializable()>
        Public Class Wind_SIMPLE
            Public Expression As String = ""
            Public Constant As Single
        End Class
        <Serializable()>
        Public Structure Wind_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElementBasic

            Public Time As Double
            Public Wind As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return Time
                End Get
                Set(value As Double)
                    Time = value
                End Set
            End Property

            Public Property ElementValue() As Single Implements ClimateTimeSeriesElementBasic.ElementValue
                Get
                    Return Wind
                End Get
                Set(value As Single)
                    Wind = value
                End Set
            End Property
        End Structure
        ''' <summary>
        ''' ElementValue1 is MinWind and ElementValue2 is MaxWind, even though MaxWind is declared
        ''' first.
        ''' </summary>
        <Serializable()>
        Public Structure Wind_MINMAX_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElement_2Data

            Public Time As Double
            Public MaxWind, MinWind As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return Time
                End Get
                Set(value As Double)
                    Time = value
                End Set
            End Property

            Public Property ElementValue1() As Single Implements ClimateTimeSeriesElement_2Data.ElementValue1
                Get
                    Return MinWind
                End Get
                Set(value As Single)
                    MinWind = value
                End Set
            End Property

            Public Property ElementValue2() As Single Implements ClimateTimeSeriesElement_2Data.ElementValue2
                Get
                    Return MaxWind
                End Get
                Set(value As Single)
                    MaxWind = value
                End Set
            End Property
        End Structure
#End Region

#Region "THORNTHWAITE"

        ''' <summary>
        ''' The ordering axis here is Month, not a time. ElementValue1 to 3 map to Temperature,
        ''' DaysInMonths and DaylightHours.
        ''' </summary>
        <Serializable()>
        Public Structure THORNTHWAITE_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElement_3Data

            Public Month As Double
            Public Temperature As Single
            Public DaysInMonths As Single
            Public DaylightHours As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return Month
                End Get
                Set(value As Double)
                    Month = value
                End Set
            End Property

            Public Property ElementValue1() As Single Implements ClimateTimeSeriesElement_3Data.ElementValue1
                Get
                    Return Temperature
                End Get
                Set(value As Single)
                    Temperature = value
                End Set
            End Property

            Public Property ElementValue2() As Single Implements ClimateTimeSeriesElement_3Data.ElementValue2
                Get
                    Return DaysInMonths
                End Get
                Set(value As Single)
                    DaysInMonths = value
                End Set
            End Property

            Public Property ElementValue3() As Single Implements ClimateTimeSeriesElement_3Data.ElementValue3
                Get
                    Return DaylightHours
                End Get
                Set(value As Single)
                    DaylightHours = value
                End Set
            End Property
        End Structure


#End Region

#Region "EBC"

        ''' <summary>
        ''' Potential series point. The comment on PE puts its values between 0.0 and 1.0.
        ''' </summary>
        <Serializable()>
        Public Structure EBC_Potential_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElementBasic

            Public Time As Double
            Public PE As Single ' [% 0.0 - 1.0]

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return Time
                End Get
                Set(value As Double)
                    Time = value
                End Set
            End Property

            Public Property ElementValue() As Single Implements ClimateTimeSeriesElementBasic.ElementValue
                Get
                    Return PE
                End Get
                Set(value As Single)
                    PE = value
                End Set
            End Property
        End Structure

        ''' <summary>
        ''' Radiation settings. Each field has a default, so a new instance works without any setup.
        ''' </summary>
        <Serializable()>
        Public Class EBC_Penman
            ''' <summary>
            ''' A constant, so it is the same for every instance and is not written by
            ''' XmlSerializer, which skips constants.
            ''' </summary>
            Public Const SOLAR_RAD As Single = 20 ' 20 MJ

            Public ReflectionCo As Single = 0.05 ' [%] Default
            Public nasnps As Single = 0.65 ' [%] Default
            ''' <summary>
            ''' Private, so XmlSerializer stores it only through the public SolarRad property.
            ''' Nothing means no value was given.
            ''' </summary>
            Private _solarRad As Nullable(Of Single)
            Public Suction_Cutoff As Single = 0.1

            Public Rad_Option As RAD_OPTIONS = RAD_OPTIONS.penman_approximation

            Public Property SolarRad As Nullable(Of Single)
                Get
                    Return _solarRad
                End Get
                Set(value As Nullable(Of Single))
                    _solarRad = value
                End Set
            End Property

        End Class
        ''' <summary>
        ''' Holds a suction cutoff with the same 0.1 default as EBC_Penman, plus an expression that
        ''' starts empty.
        ''' </summary>
        <Serializable()>
        Public Class EBC_Actual_Simple
            Public Suction_Cutoff As Single = 0.1
            Public Expression As String = ""
        End Class
        ''' <summary>
        ''' Same shape and defaults as EBC_Actual_Simple.
        ''' </summary>
        <Serializable()>
        Public Class EBC_Potential_Simple
            Public Suction_Cutoff As Single = 0.1
            Public Expression As String = ""
        End Class

        ''' <summary>
        ''' Serves both EBCLAIDataList and EBCDeadLAIDataList in CBC.
        ''' </summary>
        <Serializable()>
        Public Structure EBC_LAI_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElementBasic

            Public Time As Double
            Public LAI As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return Time
                End Get
                Set(value As Double)
                    Time = value
                End Set
            End Property

            Public Property ElementValue() As Single Implements ClimateTimeSeriesElementBasic.ElementValue
                Get
                    Return LAI
                End Get
                Set(value As Single)
                    LAI = value
                End Set
            End Property
        End Structure

        ''' <summary>
        ''' ElementTime here returns Suction. Sorting or stepping a PLF list therefore orders and
        ''' interpolates by suction, not by time.
        ''' </summary>
        <Serializable()>
        Public Structure EBC_PLF_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElementBasic

            Public Suction As Double
            Public PLF As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return Suction
                End Get
                Set(value As Double)
                    Suction = value
                End Set
            End Property

            Public Property ElementValue() As Single Implements ClimateTimeSeriesElementBasic.ElementValue
                Get
                    Return PLF
                End Get
                Set(value As Single)
                    PLF = value
                End Set
            End Property
        End Structure

        ''' <summary>
        ''' Shared by the root-depth and root-top lists; Depth is the value in both.
        ''' </summary>
        <Serializable()>
        Public Structure EBC_Root_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElementBasic

            Public Time As Double
            Public Depth As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return Time
                End Get
                Set(value As Double)
                    Time = value
                End Set
            End Property

            Public Property ElementValue() As Single Implements ClimateTimeSeriesElementBasic.ElementValue
                Get
                    Return Depth
                End Get
                Set(value As Single)
                    Depth = value
                End Set
            End Property
        End Structure
        ''' <summary>
        ''' N-factor series point: Time on the ordering axis, nfactor as the value.
        ''' </summary>
        <Serializable()>
        Public Structure NFACTOR_DATA
            Implements ClimateTimeSeriesElement
            Implements ClimateTimeSeriesElementBasic

            Public Time As Double
            Public nfactor As Single

            Public Property ElementTime() As Double Implements ClimateTimeSeriesElement.ElementTime
                Get
                    Return Time
                End Get
                Set(value As Double)
                    Time = value
                End Set
            End Property


            Public Property ElementValue() As Single Implements ClimateTimeSeriesElementBasic.ElementValue
                Get
                    Return nfactor
                End Get
                Set(value As Single)
                    nfactor = value
                End Set
            End Property
        End Structure

#End Region


#Region "CBC"

        ''' <summary>
        ''' Performance defaults to USER_DEFINED_CONSTANT_OR_EQUATION. UserPerf is a string, so it
        ''' can hold either a number or an equation.
        ''' </summary>
        <Serializable()>
        Public Class CBC_THERMOSYPHON
            Public MaxAirT As Single
            Public MinDiff As Single
            Public Performance As HEAT_REMOVAL_OPTIONS = HEAT_REMOVAL_OPTIONS.USER_DEFINED_CONSTANT_OR_EQUATION
            Public UserPerf As String
            Public RadSize As Single
        End Class

        <Serializable()>
        Partial Public Class CBC
#Region "const definition"

            ''' <summary>
            ''' Sentinel for "no ID"; -1 never collides with a non-negative index.
            ''' </summary>
            Public Const InvalidID As Integer = -1
            ''' <summary>
            ''' NaN compares unequal even to itself, so detecting this default needs Single.IsNaN,
            ''' not an = test.
            ''' </summary>
            Public Const DefaultPEConstant As Single = Single.NaN
            Public Const DefaultPrecSTEPTransition As Single = 0.1
            Public Const DefaultDailyTolerance As Single = 0.24
            Public Const DefaultRootTopType As DATA_SOURCE_TYPE = DATA_SOURCE_TYPE.constant
            Public Const DefaultRootTopExpression As String = "0"
            ''' <summary>
            ''' Also NaN, so Double.IsNaN is needed to detect it.
            ''' </summary>
            Public Const DefaultROGradientDepth As Double = Double.NaN
            Public Const DefaultAEOffTWidth As Single = 0.001

            ''' <summary>
            ''' Private constants, visible only inside CBC.
            ''' </summary>
            Private Const LargeSeriesThreshold As Integer = 50000
            Private Const default_NFactor_Trans_Width As Single = 0.1

#End Region

#Region "Common Properties"



#End Region

#Region "FBC"

            ''' <summary>
            ''' Private fields such as the two FBC lists below are not written by XmlSerializer,
            ''' which handles only public fields and properties.
            ''' </summary>
            Public FBCSimple As FBC_SIMPLE
            ' Daily Intensity 
            ' Runoff Correction 
            Public ApplyRunoff As Boolean
            Private _FBCDataList As ArrayList
            Private _FBCDailyDataList As ArrayList

#End Region

#Region "CT"

            Public ApplyCTOffset As Boolean
            Public CTSimple As CT_SIMPLE
            Public RepeatCTData As Boolean
            ''' <summary>
            ''' XmlArrayItem tells XmlSerializer the element type held in the untyped ArrayList.
            ''' Renaming an element here means previously written XML is no longer read into this
            ''' list.
            ''' </summary>
            <XmlArray("CT_Data_List")>
            <XmlArrayItem("CT_Data", GetType(CT_DATA))>
            Public CTDataList As ArrayList
            ''' <summary>
            ''' Each series has a Repeat flag alongside its list; the pair is set independently for
            ''' plain and min/max data.
            ''' </summary>
            Public RepeatCTMinMaxData As Boolean
            <XmlArray("CT_MinMax_Data_List")>
            <XmlArrayItem("CT_MinMax_Data", GetType(CT_MINMAX_DATA))>
            Public CTMinMaxDataList As ArrayList

#End Region

#Region "RNA"

            Public ApplyRHOffset As Boolean
            Public RHASimple As RHA_SIMPLE
            Public RepeatRHAData As Boolean
            ''' <summary>
            ''' The list element is named "RNA_Data_List", while its items are named "RHA_Data";
            ''' these exact names must be kept to read existing XML.
            ''' </summary>
            <XmlArray("RNA_Data_List")>
            <XmlArrayItem("RHA_Data", GetType(RHA_DATA))>
            Public RHADataList As ArrayList
            Public RepeatRHAMinMaxData As Boolean
            <XmlArray("RHA_MinMax_Data_List")>
            <XmlArrayItem("RHA_MinMax_Data", GetType(RHA_MINMAX_DATA))>
            Public RHAMinMaxDataList As ArrayList

#End Region

#Region "WIND"
            Public ApplyWindOffset As Boolean
            Public WindSimple As Wind_SIMPLE
            Public RepeatWindData As Boolean
            <XmlArray("Wind_Data_List")>
            <XmlArrayItem("Wind_Data", GetType(Wind_DATA))>
            Public WindDataList As ArrayList
            Public RepeatWindMinMaxData As Boolean
            <XmlArray("Wind_MinMax_Data_List")>
            <XmlArrayItem("Wind_MinMax_Data", GetType(Wind_MINMAX_DATA))>
            Public WindMinMaxDataList As ArrayList

#End Region

#Region "THORNTHWAITE"

            ''' <summary>
            ''' Holds a whole THORNTHWAITE_DATA structure rather than a *_SIMPLE class, so its
            ''' default is a zero-filled record, not Nothing.
            ''' </summary>
            Public ThornthwaiteSimple As THORNTHWAITE_DATA
            Public RepeatThornthwaiteData As Boolean
            <XmlArray("Thornthwaite_Data_List")>
            <XmlArrayItem("Thornthwaite_Data", GetType(THORNTHWAITE_DATA))>
            Public ThornthwaiteDataList As ArrayList

#End Region

#Region "QN"

            Public ApplyQNOffset As Boolean
            Public QNSimple As QN_SIMPLE
            Public RepeatQNData As Boolean
            <XmlArray("QN_Data_List")>
            <XmlArrayItem("QN_Data", GetType(QN_DATA))>
            Public QNDataList As ArrayList
            Public RepeatQNDetailedData As Boolean
            ''' <summary>
            ''' Although the field is called "Detailed", its items are QN_MINMAX_DATA records.
            ''' </summary>
            <XmlArray("QN_MINMAX_DATA_List")>
            <XmlArrayItem("QN_MINMAX_DATA", GetType(QN_MINMAX_DATA))>
            Public QNDetailedDataList As ArrayList

#End Region

#Region "EBC"

            '<XmlArray("EBC_Potential_Data_List")>
            '<XmlArrayItem("EBC_Potential_Data", GetType(EBC_Potential_DATA))>
            'Public EBCPotentialDataList As ArrayList
            Public EBCPenman As EBC_Penman
            ''' <summary>
            ''' Private, so not serialized as a field, unlike the public EBCPenman next to it.
            ''' </summary>
            Private _EBCPotentialSimple As EBC_Potential_Simple

            Public LAIConstant As Single
            Public PLFConstant As Single
            Public RootDepthConstant As Single
            ''' <summary>
            ''' The dead-LAI and LAI lists share EBC_LAI_DATA and differ only in their XML names.
            ''' </summary>
            <XmlArray("EBC_Dead_LAI_Data_List")>
            <XmlArrayItem("EBC_Dead_LAI_DATA", GetType(EBC_LAI_DATA))>
            Public EBCDeadLAIDataList As ArrayList
            <XmlArray("EBC_LAI_Data_List")>
            <XmlArrayItem("EBC_LAI_DATA", GetType(EBC_LAI_DATA))>
            Public EBCLAIDataList As ArrayList
            <XmlArray("EBC_PLF_Data_List")>
            <XmlArrayItem("EBC_PLF_DATA", GetType(EBC_PLF_DATA))>
            Public EBCPLFDataList As ArrayList
            ''' <summary>
            ''' The root-depth and root-top lists share EBC_Root_DATA; only their XML names tell
            ''' them apart.
            ''' </summary>
            <XmlArray("EBC_Root_Depth_Data_List")>
            <XmlArrayItem("EBC_Root_Depth_DATA", GetType(EBC_Root_DATA))>
            Public EBCRootDepthDataList As ArrayList
            <XmlArray("EBC_Root_Top_Data_List")>
            <XmlArrayItem("EBC_Root_Top_DATA", GetType(EBC_Root_DATA))>
            Public EBCRootTopDataList As ArrayList

#End Region

#Region "CBC Type"

            Private _CBCType As CBC_DATA_TYPE
            ''' <summary>
            ''' Latitude and Longitude are Integers, so only whole values are stored.
            ''' </summary>
            Public Latitude As Integer
            Public Longitude As Integer
            Public MaxSnowT As Single
            Public MinRainT As Single
            ''' <summary>
            ''' DateTime is a value type, so an unset StartDate is DateTime.MinValue, not Nothing.
            ''' </summary>
            Public StartDate As DateTime

            ''' <summary>
            ''' Private; XmlSerializer does not store this field directly.
            ''' </summary>
            Private _thermosyphonProp As ThermosyphonProperties

#End Region

#Region "NFACTOR"

            Private _NFACTORDataList As ArrayList
            ''' <summary>
            ''' Private settings for the N-factor series, paired with _NFACTORDataList above.
            ''' </summary>
            Private _NFACTOR_AIR_TRIGGER_VALUE As Single


            Private _snowCover As SnowCover

            ''' <summary>
            ''' Each boundary object has a matching private Boolean flag next to it.
            ''' </summary>
            Private _convectionBC As ConvectionBoundary
            Private _convectionApplied As Boolean
            Private _radiationBC As RadiationBoundary
            Private _radiationApplied As Boolean


#End Region

        End Class


#End Region

    End Class


End Namespace
