' Stores the snow-cover settings for a climate model and its snow-depth point data, under one of
' several methods: a constant depth with seasonal ramps, an expression, or linear data by time, by
' time and location, or by location only. CurrentMethod picks which of three point lists
' SnowDepthData returns, and the add, clear, read, write and validate paths all route through it,
' so the method must be set before data is loaded. ReadData and WriteData move points to and from
' delimited text files. ToTimeDataList expands the settings into parallel time and depth lists,
' GetSnowDepthDistributionFromDepthvsTime turns such lists back into points, and
' GetAccumulationRate turns points into a stepped rate series. ConvertUnit rescales the stored
' values when model units change.
Imports System.Xml.Serialization
Imports SVCoreRedux
Namespace SVSFEModels.ClimateBC.Snow
    ''' <summary>
    ''' Snow cover object
    ''' </summary>
    <Serializable()> Public Class HWangSnowCover
        ''' <summary>
        ''' Maximum allowable snow depth in meters
        ''' </summary>
        Public Const MAX_SNOW_DEPTH_LIMIT As Double = 100.0

        Public Const VAR_SNOW_WINTER_START As String = "snow_winter_start"
        Public Const VAR_SNOW_SPRING_START As String = "snow_spring_start"
        Public Const VAR_SNOW_TIME_TRANS As String = "snow_depth_time_trans"
        Public Const VAR_DAY_OF_YEAR As String = "dayOfYear"

        ''' <summary>
        ''' Drives nearly every branch in the class: which list SnowDepthData returns, which file
        ''' columns ReadData expects and WriteData emits, and which check Validate applies.
        ''' </summary>
        Private _curMethod As HWANG_SNOW_COVER_METHOD
        ''' <summary>
        ''' Nullable so that "not entered" can be told apart from zero; Validate rejects the
        ''' Constant method without a value, and ToTimeDataList reads .Value, which throws
        ''' InvalidOperationException when the value is empty.
        ''' </summary>
        Private _constantSnowDepth As Nullable(Of Double)
        Private _modelStartDate As Date
        Private _winterStart As Date
        Private _springStart As Date
        ''' <summary>
        ''' Width in days of each linear ramp in the Constant series. Half of it falls before and
        ''' half after each of the winter and spring start days, so the default 7 gives 3.5 days
        ''' each side.
        ''' </summary>
        Private _timeTransForDepth As Single = 7
        Private _snowDepthExpr As String

        ''' <summary>
        ''' One list per data shape. Only the one that matches CurrentMethod is active; the others
        ''' keep their contents when the method changes.
        ''' </summary>
        Private _snowDepthTimeData As List(Of SnowDepthDistribution)
        Private _snowDepthTimeLocationData As List(Of SnowDepthDistribution)
        Private _snowDepthLocationData As List(Of SnowDepthDistribution)

        Public Sub New()
            _curMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_Data
            _snowDepthTimeData = New List(Of SnowDepthDistribution)
            _snowDepthTimeLocationData = New List(Of SnowDepthDistribution)
            _snowDepthLocationData = New List(Of SnowDepthDistribution)

            ' The defaults are built in the current year, but ToTimeDataList only uses their day
            ' of year, so the year matters only through leap years shifting days after February by
            ' one.
            _modelStartDate = New Date(Now.Year, 10, 1)
            _winterStart = New Date(Now.Year, 11, 3)
            _springStart = New Date(Now.Year, 4, 1)
        End Sub

        ''' <summary>
        ''' Deep copy: each point is cloned through the SnowDepthDistribution copy constructor, so
        ''' editing the copy's points leaves the source untouched. A source list that is Nothing
        ''' stays Nothing here, and the property getters then create it on demand.
        ''' </summary>
        Public Sub New(obj As HWangSnowCover)
            If obj Is Nothing Then Throw New ArgumentNullException
            _curMethod = obj._curMethod
            _constantSnowDepth = obj._constantSnowDepth
            _modelStartDate = obj._modelStartDate
            _winterStart = obj._winterStart
            _springStart = obj._springStart
            _timeTransForDepth = obj._timeTransForDepth
            _snowDepthExpr = obj._snowDepthExpr
            If obj._snowDepthTimeData IsNot Nothing Then
                ' Presized to the source count so the copy loop does not regrow the list.
                _snowDepthTimeData = New List(Of SnowDepthDistribution)(obj._snowDepthTimeData.Count)
                For Each item As SnowDepthDistribution In obj._snowDepthTimeData
                    _snowDepthTimeData.Add(New SnowDepthDistribution(item))
                Next
            End If
            If obj._snowDepthTimeLocationData IsNot Nothing Then
                _snowDepthTimeLocationData = New List(Of SnowDepthDistribution)(obj._snowDepthTimeLocationData.Count)
                For Each item As SnowDepthDistribution In obj._snowDepthTimeLocationData
                    _snowDepthTimeLocationData.Add(New SnowDepthDistribution(item))
                Next
            End If
            If obj._snowDepthLocationData IsNot Nothing Then
                _snowDepthLocationData = New List(Of SnowDepthDistribution)(obj._snowDepthLocationData.Count)
                For Each item As SnowDepthDistribution In obj._snowDepthLocationData
                    _snowDepthLocationData.Add(New SnowDepthDistribution(item))
                Next
            End If
        End Sub

        Public Property CurrentMethod As HWANG_SNOW_COVER_METHOD
            Get
                Return _curMethod
            End Get
            Set(value As HWANG_SNOW_COVER_METHOD)
                _curMethod = value
            End Set
        End Property

        Public Property SnowDepthConstant As Nullable(Of Double)
            Get
                Return _constantSnowDepth
            End Get
            Set(value As Nullable(Of Double))
                _constantSnowDepth = value
            End Set
        End Property

        Public Property ModelStartDate As Date
            Get
                Return _modelStartDate
            End Get
            Set(value As Date)
                _modelStartDate = value
            End Set
        End Property

        Public Property WinterStart As Date
            Get
                Return _winterStart
            End Get
            Set(value As Date)
                _winterStart = value
            End Set
        End Property

        Public Property SpringStart As Date
            Get
                Return _springStart
            End Get
            Set(value As Date)
                _springStart = value
            End Set
        End Property

        Public Property TimeTransForDepth As Single
            Get
                Return _timeTransForDepth
            End Get
            Set(value As Single)
                _timeTransForDepth = value
            End Set
        End Property

        Public Property SnowDepthExpression As String
            Get
                Return _snowDepthExpr
            End Get
            Set(value As String)
                _snowDepthExpr = value
            End Set
        End Property

        ''' <summary>
        ''' The getter never returns Nothing. It creates an empty list on demand, so XML
        ''' serialization and callers can append to it directly.
        ''' </summary>
        <XmlArray("SnowDepthTimeData"), XmlArrayItem("SnowDepthDistribution", GetType(SnowDepthDistribution))>
        Public Property SnowDepthTimeData As List(Of SnowDepthDistribution)
            Get
                If _snowDepthTimeData Is Nothing Then _snowDepthTimeData = New List(Of SnowDepthDistribution)
                Return _snowDepthTimeData
            End Get
            Set(value As List(Of SnowDepthDistribution))
                _snowDepthTimeData = value
            End Set
        End Property

        <XmlArray("SnowDepthTimeLocationData"), XmlArrayItem("SnowDepthDistribution", GetType(SnowDepthDistribution))>
        Public Property SnowDepthTimeLocationData As List(Of SnowDepthDistribution)
            Get
                If _snowDepthTimeLocationData Is Nothing Then _snowDepthTimeLocationData = New List(Of SnowDepthDistribution)
                Return _snowDepthTimeLocationData
            End Get
            Set(value As List(Of SnowDepthDistribution))
                _snowDepthTimeLocationData = value
            End Set
        End Property

        <XmlArray("SnowDepthLocationData"), XmlArrayItem("SnowDepthDistribution", GetType(SnowDepthDistribution))>
        Public Property SnowDepthLocationData As List(Of SnowDepthDistribution)
            Get
                If _snowDepthLocationData Is Nothing Then _snowDepthLocationData = New List(Of SnowDepthDistribution)
                Return _snowDepthLocationData
            End Get
            Set(value As List(Of SnowDepthDistribution))
                _snowDepthLocationData = value
            End Set
        End Property

        ''' <summary>
        ''' Maps the current method to its backing list. The two time-location methods share one
        ''' list and the two location methods share another. Constant, Expression and any other
        ''' value throw InvalidExpressionException, so every add or clear call fails under those
        ''' methods.
        ''' </summary>
        Public Function SnowDepthData() As List(Of SnowDepthDistribution)
            If CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_Data Then
                Return SnowDepthTimeData
            ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_LocationXY_Data OrElse CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_LocationXYZ_Data Then
                Return SnowDepthTimeLocationData
            ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_LocationXY_Data OrElse CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_LocationXYZ_Data Then
                Return SnowDepthLocationData
            End If
            Throw New InvalidExpressionException("Invalid data type for data grid of snow depth type: " & CurrentMethod)
        End Function

        ''' <summary>
        ''' Time-series point with no coordinates, for the Linear_Time_Data method.
        ''' </summary>
        Public Sub AddSnowDepthData(time As Single, snowDepth As Single)
            AddSnowDepthData(New SnowDepthDistribution(time, snowDepth))
        End Sub

        Public Sub AddSnowDepthData(time As Single, x As Single, y As Single, snowDepth As Single)
            Dim newData As New SnowDepthDistribution(time, snowDepth) With {
                .CoordX = x,
                .CoordY = y
            }
            AddSnowDepthData(newData)
        End Sub

        Public Sub AddSnowDepthData(time As Single, x As Single, y As Single, z As Single, snowDepth As Single)
            Dim newData As New SnowDepthDistribution(time, snowDepth) With {
                .CoordX = x,
                .CoordY = y,
                .CoordZ = z
            }
            AddSnowDepthData(newData)
        End Sub

        ''' <summary>
        ''' Location-only point: no time is given, only depth and coordinates.
        ''' </summary>
        Public Sub AddSnowDepthLocationData(x As Single, y As Single, snowDepth As Single)
            Dim newData As New SnowDepthDistribution With {
                .Depth = snowDepth,
                .CoordX = x,
                .CoordY = y
            }
            AddSnowDepthData(newData)
        End Sub

        Public Sub AddSnowDepthLocationData(x As Single, y As Single, z As Single, snowDepth As Single)
            Dim newData As New SnowDepthDistribution With {
                .Depth = snowDepth,
                .CoordX = x,
                .CoordY = y,
                .CoordZ = z
            }
            AddSnowDepthData(newData)
        End Sub

        ''' <summary>
        ''' The point goes into whichever list CurrentMethod selects, whatever overload built it, so
        ''' the caller must pick an overload that matches the method. Duplicates are found by
        ''' List.Contains, which uses SnowDepthDistribution's equality, and the error message
        ''' reports the point's Time.
        ''' </summary>
        Public Sub AddSnowDepthData(snowCoverDepth As SnowDepthDistribution)
            If snowCoverDepth Is Nothing Then Throw New NullReferenceException("The snowCoverDepth cannot be null")
            If Not SnowDepthData().Contains(snowCoverDepth) Then
                SnowDepthData.Add(snowCoverDepth)
            Else
                Throw New InvalidExpressionException(GlobalSettings.Language.Translate("DuplicatedTimeData") + CStr(snowCoverDepth.Time))
            End If
        End Sub

        ''' <summary>
        ''' Empties only the list for the current method; the other two lists are kept.
        ''' </summary>
        Public Sub ClearSnowDepthData()
            SnowDepthData.Clear()
        End Sub

        ''' <summary>
        ''' Convenience overload: the coordinate lists it passes are throwaway.
        ''' </summary>
        Public Function ToTimeDataList(svDataSource As SYMENIAFrontEndModelSource, timeList As IList(Of Double), depthList As IList(Of Double)) As Boolean
            Return ToTimeDataList(svDataSource, timeList, depthList, New List(Of Double), New List(Of Double), New List(Of Double))
        End Function

        ''' <summary>
        ''' Convenience overload: the time list it passes is throwaway, so the caller receives only
        ''' depths.
        ''' </summary>
        Public Function ToTimeDataList(svDataSource As SYMENIAFrontEndModelSource, depthList As IList(Of Double), xList As IList(Of Double), yList As IList(Of Double), zList As IList(Of Double)) As Boolean
            Return ToTimeDataList(svDataSource, New List(Of Double), depthList, xList, yList, zList)
        End Function

        ''' <summary>
        ''' Fills the caller's lists in place and appends to whatever they already hold. In Constant
        ''' mode it builds one value per whole day from the settings; in Linear_Time_Data mode it
        ''' copies the stored points in list order.
        ''' </summary>
        Public Function ToTimeDataList(svDataSource As SYMENIAFrontEndModelSource, timeList As IList(Of Double), depthList As IList(Of Double), xList As IList(Of Double), yList As IList(Of Double), zList As IList(Of Double)) As Boolean
            If timeList Is Nothing Then Throw New NullReferenceException("The argument timeList cannot be null.")
            If depthList Is Nothing Then Throw New NullReferenceException("The argument depthList cannot be null.")
            If CurrentMethod = HWANG_SNOW_COVER_METHOD.Constant Then
                Dim startTime As Double = svDataSource.GlobalModelSettings.ModelSettings.StartTime
                Dim endTime As Double = svDataSource.GlobalModelSettings.ModelSettings.EndTime
                ' Zero-based day of year, so 1 January is 0. With the defaults in a non-leap year,
                ' winter starts on day 306 and spring on day 90.
                Dim startDayOfYear As Integer = _modelStartDate.DayOfYear - 1
                Dim winterDayOfYear As Integer = _winterStart.DayOfYear - 1
                Dim springDayOfYear As Integer = _springStart.DayOfYear - 1
                ' Half the ramp width, the distance on each side of a boundary day; 7 gives 3.5.
                Dim numYears As Single = TimeTransForDepth / 2.0F

                ' Inclusive bounds give (endTime - startTime) + 2 entries; for example, start 0
                ' and end 10 produce days 0 to 11, which is 12 points.
                For d As Integer = 0 To CInt(endTime - startTime) + 1
                    timeList.Add(d)
                    ' Model day d is mapped onto the calendar by adding the start offset and
                    ' wrapping every 365 days.
                    Dim iDayOfYr As Integer = (d + startDayOfYear) Mod 365
                    If iDayOfYr >= winterDayOfYear + numYears AndAlso iDayOfYr <= springDayOfYear - numYears Then
                        depthList.Add(SnowDepthConstant.Value)
                    ElseIf iDayOfYr <= winterDayOfYear - numYears AndAlso iDayOfYr >= springDayOfYear + numYears Then
                        depthList.Add(0.0)
                    ElseIf iDayOfYr >= winterDayOfYear - numYears AndAlso iDayOfYr <= winterDayOfYear + numYears Then
                        depthList.Add(CSng(SnowDepthConstant.Value / TimeTransForDepth * (iDayOfYr - winterDayOfYear + numYears)))
                    ElseIf iDayOfYr >= springDayOfYear - numYears AndAlso iDayOfYr <= springDayOfYear + numYears Then
                        depthList.Add(CSng(SnowDepthConstant.Value * (1.0F - (1.0F / TimeTransForDepth) * (iDayOfYr - springDayOfYear + numYears))))
                    Else
                        depthList.Add(SnowDepthConstant.Value)
                    End If
                Next
            ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Expression Then
                ' Expression mode has no time series here; callers get NotSupportedException.
                Throw New NotSupportedException("Graph of snow expression not supported")
            Else
                'LINEAR: TIME-LOCATION-DEPTH distribution
                For Each item As SnowDepthDistribution In SnowDepthData()
                    If CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_Data Then
                        ' A repeated time value is rejected even if the list itself accepted the
                        ' point. Time.Value and Depth.Value throw if a point lacks either value.
                        If Not timeList.Contains(item.Time.Value) Then
                            timeList.Add(item.Time.Value)
                            depthList.Add(item.Depth.Value)
                        Else
                            Throw New InvalidExpressionException("Duplicated data found for time serial snow depth for time = " & item.Time.Value)
                        End If
                    ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_LocationXY_Data Then
                        ' The time-location and location methods throw on their first point; with
                        ' an empty list the loop never runs and the function returns True with
                        ' nothing added.
                        Throw New NotImplementedException("TODO: ToTimeDataList for Snow depth - Time-Location")
                    ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_LocationXYZ_Data Then
                        Throw New NotImplementedException("TODO: ToTimeDataList for Snow depth - Time-Location")
                    ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_LocationXY_Data Then
                        Throw New NotImplementedException("TODO: ToTimeDataList for Snow depth - Location")
                    ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_LocationXYZ_Data Then
                        Throw New NotImplementedException("TODO: ToTimeDataList for Snow depth - Location")
                    End If
                Next
            End If
            Return True
        End Function

        ''' <summary>
        ''' Loads points from a delimited text file into the list for the current method. Each
        ''' non-blank line must hold the columns that method needs: time and depth; time, X, Y and
        ''' depth; time, X, Y, Z and depth; X, Y and depth; or X, Y, Z and depth. With isAppended
        ''' False, the active list is cleared first.
        ''' </summary>
        Public Function ReadData(fileFullName As String, isAppended As Boolean) As Boolean
            Dim stmReader As IO.StreamReader = Nothing
            Dim lineData() As String
            Dim delimiters As New List(Of String)
            ' When the culture writes decimals with a comma, the comma is removed from the
            ' delimiters so that a token such as "1,5" stays one number.
            If System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "," Then
                delimiters.Add(" ")
                delimiters.Add(vbTab)
                delimiters.Add(";")
                delimiters.Add("|")
            Else
                delimiters.Add(" ")
                delimiters.Add(vbTab)
                delimiters.Add(",")
                delimiters.Add(";")
                delimiters.Add("|")
            End If

            Dim delimArray() As String = delimiters.ToArray
            Try
                stmReader = New IO.StreamReader(fileFullName)
                Dim recCount As Integer = 0
                Dim hasNonNumberCols As Boolean = False
                ' The clear happens inside the Try, so a file that fails partway leaves the list
                ' cleared and partly refilled.
                If Not isAppended Then ClearSnowDepthData()
                While Not stmReader.EndOfStream
                    Dim line As String = stmReader.ReadLine.Trim
                    ' Blank lines are skipped and do not count toward recCount, so a header on the
                    ' first non-blank line is still tolerated.
                    If line.Length = 0 Then Continue While
                    recCount += 1
                    lineData = line.Split(delimArray, StringSplitOptions.RemoveEmptyEntries)
                    For i As Integer = 0 To lineData.Length - 1
                        ' Only the first non-blank line may contain non-numeric tokens, which lets
                        ' a header such as the one WriteData emits be read back; a non-numeric
                        ' token on any later line aborts the read.
                        If Not SYMENIAUtilities.Validator.ValidateNumber(lineData(i)) Then
                            If recCount > 1 Then
                                Throw New IO.InvalidDataException("Data file contains invalid data {" & line & "}")
                            Else
                                hasNonNumberCols = True
                            End If
                        Else
                            ' The flag is overwritten for every token, so after the loop it
                            ' reflects only the last token of the line. It is also not reset
                            ' between lines.
                            hasNonNumberCols = False
                        End If
                    Next
                    ' The string tokens become Single through VB implicit conversion in the
                    ' current culture. A line with too few columns raises an index error, and a
                    ' repeated point raises the duplicate error from AddSnowDepthData.
                    If Not hasNonNumberCols Then
                        If CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_Data Then
                            AddSnowDepthData(lineData(0), lineData(1))
                        ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_LocationXY_Data Then
                            AddSnowDepthData(lineData(0), lineData(1), lineData(2), lineData(3))
                        ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_LocationXYZ_Data Then
                            AddSnowDepthData(lineData(0), lineData(1), lineData(2), lineData(3), lineData(4))
                        ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_LocationXY_Data Then
                            AddSnowDepthLocationData(lineData(0), lineData(1), lineData(2))
                        ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_LocationXYZ_Data Then
                            AddSnowDepthLocationData(lineData(0), lineData(1), lineData(2), lineData(3))
                        End If
                    End If
                End While
                Return True
            Catch ex As Exception
                ' Any failure, whether I/O, a format error, a missing column or a duplicate,
                ' surfaces as one translated message naming the file.
                Throw New Exception(GlobalSettings.Language.Translate("FailedToReadSnowDataFromFile") & ": " & fileFullName)
            Finally
                ' Runs on success and on failure, so the file handle is always released.
                If stmReader IsNot Nothing Then stmReader.Close()
            End Try
        End Function

        ''' <summary>
        ''' Writes the active points with a unit-labelled header line in the column order ReadData
        ''' expects for the same method. The length unit label comes from the shared unit tables for
        ''' the model's unit type.
        ''' </summary>
        Public Sub WriteData(svDataSource As SYMENIAFrontEndModelSource, fileFullName As String)
            Dim stmWriter As IO.StreamWriter = Nothing
            Dim timeUnit As String = svDataSource.GlobalModelSettings.UnitS.time
            Dim lengthUnit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType,
                                                                 svDataSource.GlobalModelSettings.UnitS.time, "length", "")
            ' With a comma decimal separator the columns are split by tabs, so ReadData can read the file back.
            Dim sep As String = If(System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = ",", vbTab, ", ")
            Try
                ' Opens the file for overwrite. Under Constant or Expression no branch below
                ' matches, so the file is left empty.
                stmWriter = New IO.StreamWriter(fileFullName, False)
                If CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_Data Then
                    ' The header tokens are separated by spaces and are non-numeric, so ReadData
                    ' skips this line when it is the first line of the file.
                    stmWriter.WriteLine("time(" & timeUnit & ") snow_depth(" & lengthUnit & ")")
                    For Each item As SnowDepthDistribution In SnowDepthData()
                        stmWriter.WriteLine(item.Time & sep & item.Depth)
                    Next
                ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_LocationXY_Data Then
                    stmWriter.WriteLine("time(" & timeUnit & ") X(" & lengthUnit & ") Y(" & lengthUnit & ") snow_depth(" & lengthUnit & ")")
                    For Each item As SnowDepthDistribution In SnowDepthData()
                        stmWriter.WriteLine(item.Time & sep & item.CoordX & sep & item.CoordY & sep & item.Depth)
                    Next
                ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_LocationXYZ_Data Then
                    stmWriter.WriteLine("time(" & timeUnit & ") X(" & lengthUnit & ") Y(" & lengthUnit & ") Z(" & lengthUnit & ") snow_depth(" & lengthUnit & ")")
                    For Each item As SnowDepthDistribution In SnowDepthData()
                        stmWriter.WriteLine(item.Time & sep & item.CoordX & sep & item.CoordY & sep & item.CoordZ & sep & item.Depth)
                    Next
                ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_LocationXY_Data Then
                    stmWriter.WriteLine("X(" & lengthUnit & ") Y(" & lengthUnit & ") snow_depth(" & lengthUnit & ")")
                    For Each item As SnowDepthDistribution In SnowDepthData()
                        stmWriter.WriteLine(item.CoordX & sep & item.CoordY & sep & item.Depth)
                    Next
                ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_LocationXYZ_Data Then
                    stmWriter.WriteLine("X(" & lengthUnit & ") Y(" & lengthUnit & ") Z(" & lengthUnit & ") snow_depth(" & lengthUnit & ")")
                    For Each item As SnowDepthDistribution In SnowDepthData()
                        stmWriter.WriteLine(item.CoordX & sep & item.CoordY & sep & item.CoordZ & sep & item.Depth)
                    Next
                End If
            Catch ex As Exception
                Throw New Exception(GlobalSettings.Language.Translate("FailedToWriteSnowDataToFile") & ": " & fileFullName)
            Finally
                If stmWriter IsNot Nothing Then stmWriter.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Returns the depth ceiling in the model's unit system: 100 as stored for metric, or the
        ''' value passed through the shared length conversion for imperial.
        ''' </summary>
        Public Function GetMaxSnowDepthLimit(UnitType As GeneralDEF.UNIT_TYPE) As Double
            If UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                Return GeneralDEF.UNITS.ConvertUnits("length", False, MAX_SNOW_DEPTH_LIMIT)
            Else
                Return MAX_SNOW_DEPTH_LIMIT
            End If
        End Function

        ''' <summary>
        ''' Rescales stored values when the unit system or time unit changes; when both are
        ''' unchanged it does nothing.
        ''' </summary>
        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String,
                               newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
            Dim toImperial As Boolean = oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL
            ' A change of time unit alone leaves the constant and the expression as they are and
            ' only reaches the points, whose own ConvertUnit handles time.
            If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
                If oldUnit <> newUnit AndAlso SnowDepthConstant.HasValue Then
                    SnowDepthConstant = GeneralDEF.UNITS.ConvertUnits("length", toImperial, CSng(SnowDepthConstant.Value))
                End If
                If oldUnit <> newUnit AndAlso SnowDepthExpression IsNot Nothing AndAlso SnowDepthExpression.Trim.Length > 0 Then
                    ' The expression is rescaled by wrapping rather than by rewriting it. For
                    ' example, "2*t" becomes "(2*t)*f", where f is the converted value of 1;
                    ' repeated conversions nest further parentheses.
                    SnowDepthExpression = "(" & SnowDepthExpression & ")*" & GeneralDEF.UNITS.ConvertUnits("length", toImperial, 1.0F)
                End If
                ' These loops read the fields directly and bypass the getters that create empty
                ' lists, so all three lists must be non-null at this point.
                For Each obj In _snowDepthTimeData
                    obj.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
                Next
                For Each obj In _snowDepthTimeLocationData
                    obj.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
                Next
                For Each obj In _snowDepthLocationData
                    obj.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Checks that the current method has its required input and throws ClimateException with a
        ''' translated message when it does not; it returns True otherwise.
        ''' </summary>
        Public Function Validate(climateBC As SYMENIA.SVSFEModels.ClimateBC.Climate.CBC) As Boolean
            Dim cumBoxName As String = climateBC.CBCName
            If CurrentMethod = HWANG_SNOW_COVER_METHOD.Constant Then
                If Not SnowDepthConstant.HasValue Then Throw New ClimateException(GlobalSettings.Language.Translate("MissingConstantSnowDepth"))
                ' A depth of zero passes; only negative values are rejected.
                If SnowDepthConstant.Value < 0 Then Throw New ClimateException(GlobalSettings.Language.Translate("EnterPositiveValueForSnowDepth"))
            ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Expression Then
                ' Only Nothing is rejected, so an empty expression string passes.
                If SnowDepthExpression Is Nothing Then Throw New ClimateException(GlobalSettings.Language.Translate("MissingExpressionSnowDepth"))
            ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_Data Then
                ' At least two points are needed because the rate and interpolation logic works on
                ' intervals between consecutive points.
                If SnowDepthData.Count < 2 Then Throw New ClimateException(GlobalSettings.Language.Translate("MissingSnowDepthData"))
            ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_LocationXY_Data Then
                If SnowDepthTimeLocationData.Count < 2 Then Throw New ClimateException(GlobalSettings.Language.Translate("MissingSnowDepthTimeLocationData"))
            ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_LocationXYZ_Data Then
                If SnowDepthTimeLocationData.Count < 2 Then Throw New ClimateException(GlobalSettings.Language.Translate("MissingSnowDepthTimeLocationData"))
            ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_LocationXY_Data Then
                If SnowDepthLocationData.Count < 2 Then Throw New ClimateException(GlobalSettings.Language.Translate("MissingSnowDepthLocationData"))
            ElseIf CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_LocationXYZ_Data Then
                If SnowDepthLocationData.Count < 2 Then Throw New ClimateException(GlobalSettings.Language.Translate("MissingSnowDepthLocationData"))
            Else
                Throw New ClimateException("InvalidSnowDepthMethod: " & CurrentMethod)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Turns depth-versus-time points into a stepped accumulation-rate series; each interval's
        ''' rate is Δdepth/Δtime. It works only for Linear_Time_Data and Constant and returns an
        ''' empty list for other methods. The points must be in time order with distinct times.
        ''' </summary>
        Public Function GetAccumulationRate(
                            svDataSource As SYMENIAFrontEndModelSource,
                            theSnowDepthData As List(Of SnowDepthDistribution)) As IList(Of SYMENIAUtilities.TimeSerialData)
            Dim distList As New List(Of SYMENIAUtilities.TimeSerialData)
            If CurrentMethod = HWANG_SNOW_COVER_METHOD.Linear_Time_Data OrElse
                    CurrentMethod = HWANG_SNOW_COVER_METHOD.Constant Then
                'From depth distribution to generate accumulation rate distribution
                Dim prevDataGrid As SnowDepthDistribution = Nothing
                Dim dataGrid As SnowDepthDistribution = Nothing
                Dim nextDataGrid As SnowDepthDistribution = Nothing
                Dim accumulatedRate As Double
                ' For example, points (0,0), (10,0.5) and (20,0.2) with EndTime 30 give (0,0.05),
                ' (9.9,0.05), (10.1,-0.03), (19.9,-0.03), (20,-0.03) and (20.1,-0.02). Fewer than
                ' two points leave the list empty.
                For i As Integer = 1 To theSnowDepthData.Count - 1
                    dataGrid = theSnowDepthData.Item(i)
                    prevDataGrid = theSnowDepthData.Item(i - 1)
                    accumulatedRate = (dataGrid.Depth.Value - prevDataGrid.Depth.Value) / (dataGrid.Time.Value - prevDataGrid.Time.Value)
                    'add duplicated time datapoint for every existing data intervals
                    If i = 1 Then distList.Add(New SYMENIAUtilities.TimeSerialData(prevDataGrid.Time.Value, accumulatedRate))
                    ' Each interior point is split into two entries, 0.1 time units before and
                    ' after it, so the rate switches sharply between intervals instead of being
                    ' blended.
                    distList.Add(New SYMENIAUtilities.TimeSerialData(CSng(dataGrid.Time.Value - 0.1), accumulatedRate))
                    If i < theSnowDepthData.Count - 1 Then
                        nextDataGrid = theSnowDepthData.Item(i + 1)
                        accumulatedRate = (nextDataGrid.Depth.Value - dataGrid.Depth.Value) / (nextDataGrid.Time.Value - dataGrid.Time.Value)
                        distList.Add(New SYMENIAUtilities.TimeSerialData(dataGrid.Time.Value + 0.1, accumulatedRate))
                    Else
                        nextDataGrid = dataGrid
                        distList.Add(New SYMENIAUtilities.TimeSerialData(nextDataGrid.Time.Value, accumulatedRate))
                        ' After the last point, the rate that brings the depth to 0 by the model
                        ' end time is added: (0 - 0.2)/(30 - 20) = -0.02 in the example.
                        If nextDataGrid.Time < svDataSource.GlobalModelSettings.ModelSettings.EndTime Then
                            accumulatedRate = (0.0F - nextDataGrid.Depth.Value) / (svDataSource.GlobalModelSettings.ModelSettings.EndTime - nextDataGrid.Time.Value)
                            distList.Add(New SYMENIAUtilities.TimeSerialData(nextDataGrid.Time.Value + 0.1, accumulatedRate))
                        End If
                    End If
                Next
                Return distList
            End If
            Return distList
        End Function

        ''' <summary>
        ''' Pairs the two lists by index into points, narrowing each value to Single, in the point
        ''' form GetAccumulationRate consumes. depthList must be at least as long as timeList.
        ''' </summary>
        Public Function GetSnowDepthDistributionFromDepthvsTime(
                            svDataSource As SYMENIAFrontEndModelSource,
                            timeList As IList(Of Double), depthList As IList(Of Double)) As List(Of SnowDepthDistribution)
            Dim distList As New List(Of SnowDepthDistribution)
            Dim snowDetpthDist As SnowDepthDistribution = Nothing
            For i As Integer = 0 To timeList.Count - 1
                snowDetpthDist = New SnowDepthDistribution
                snowDetpthDist.Time = CSng(timeList(i))
                snowDetpthDist.Depth = CSng(depthList(i))
                distList.Add(snowDetpthDist)
            Next
            Return distList
        End Function
    End Class
End Namespace
