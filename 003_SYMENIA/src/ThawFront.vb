Imports SYMENIA.SVSFEModels

Public Class ThawFronts
    'Public Property to set in below
    Private _pathToDataFile As String = ""
    Private _TopCoord As Double
    Private _BottomCoord As Double
    Private _systemType As GeneralDEF.SYSTEM_TYPE
    Private _StartTime As Double
    Private _FinalTime As Double
    Private _TxtTempData As List(Of TxtTempData)
    Private _xTime As List(Of Double)
    Private _yThawDepth As List(Of Double)
    Private _ThawTemp As Double
    Private _ThawContour As List(Of ThawContourStructure)
    Private _PlotName As String
    Private _ElevationOption As GeneralDEF.ELEVATIONPLOT_RANGE_OPTIONS
    Private _unitType As GeneralDEF.UNIT_TYPE
    ''' <summary>
    ''' DAY is used when timeUnit is never assigned.
    ''' </summary>
    Private _timeUnit As SYMENIAInitialConditions.TIME_UNIT_ACUMESH = SYMENIAInitialConditions.TIME_UNIT_ACUMESH.DAY
    Private _timeIndex As Integer
    Private timelength As Double
    Private thawdepthlength As Double
    Private _FreezeOrThaw As Boolean
    'Add the timeConst for loading specific time range
    Private _TimeConst As Double = 365
    ''' <summary>
    ''' Holds one entry per loaded time step, with its crossing depths. DetThawFront rebuilds it on
    ''' every call.
    ''' </summary>
    Public Data As New List(Of ThawPointStructure)
    Public Property SystemType() As GeneralDEF.SYSTEM_TYPE
        Get
            Return _systemType
        End Get
        Set(ByVal value As GeneralDEF.SYSTEM_TYPE)
            _systemType = value
        End Set
    End Property
    Public Property FreezeOrThaw() As Boolean
        Get
            Return _FreezeOrThaw
        End Get
        Set(ByVal value As Boolean)
            _FreezeOrThaw = value
        End Set
    End Property
    Public Property timeIndex() As Integer
        Get
            Return _timeIndex
        End Get
        Set(ByVal value As Integer)
            _timeIndex = value
        End Set
    End Property
    'Set time unit
    Public WriteOnly Property timeUnit() As String
        Set(ByVal valueStr As String)
            Call GetTimeUnitFromAcumeshDatFile(valueStr, _timeUnit)
        End Set
    End Property
    Private Sub GetTimeUnitFromAcumeshDatFile(ByVal titleLine As String, ByRef curTimeUnitAcumesh As SYMENIAInitialConditions.TIME_UNIT_ACUMESH)
        With titleLine
            ' The checks run in this order and the first substring match wins. A title that
            ' matches none of them gives YEAR.
            If (.Contains("min")) Then
                curTimeUnitAcumesh = SYMENIAInitialConditions.TIME_UNIT_ACUMESH.MINUTE
            ElseIf (.Contains("hr") OrElse .Contains("hour")) Then
                curTimeUnitAcumesh = SYMENIAInitialConditions.TIME_UNIT_ACUMESH.HOUR
            ElseIf (.Contains("day")) Then
                curTimeUnitAcumesh = SYMENIAInitialConditions.TIME_UNIT_ACUMESH.DAY
            ElseIf (.Contains("s")) Then
                curTimeUnitAcumesh = SYMENIAInitialConditions.TIME_UNIT_ACUMESH.SECOND
            Else
                curTimeUnitAcumesh = SYMENIAInitialConditions.TIME_UNIT_ACUMESH.YEAR
            End If
        End With
    End Sub
    'Turn one of the plot. We should set this in order to get the correct coordinate.
    Public WriteOnly Property unitType() As GeneralDEF.UNIT_TYPE
        Set(ByVal value As GeneralDEF.UNIT_TYPE)
            _unitType = value
        End Set
    End Property
    'return the surface that has the tyep of List(of Thawcontour)
    Public ReadOnly Property ThawContour() As List(Of ThawContourStructure)
        Get
            Return _ThawContour
        End Get
    End Property
    'Add the option based on the range
    Public WriteOnly Property ElevationOption() As GeneralDEF.ELEVATIONPLOT_RANGE_OPTIONS
        Set(ByVal value As GeneralDEF.ELEVATIONPLOT_RANGE_OPTIONS)
            _ElevationOption = value
        End Set
    End Property
    'Set the Name of The Plot
    Public Property PlotName() As String
        Get
            Return _PlotName
        End Get
        Set(ByVal Value As String)
            _PlotName = Value
        End Set
    End Property
    'Input the ThawTemp
    Public Property ThawTemp() As Double
        Get
            Return _ThawTemp
        End Get
        Set(ByVal Value As Double)
            _ThawTemp = Value
        End Set
    End Property
    'To Output The Array which contains the time and thawdepth
    Public ReadOnly Property xTime() As List(Of Double)
        Get
            Return _xTime
        End Get
    End Property
    Public ReadOnly Property yThawDepth() As List(Of Double)
        Get
            Return _yThawDepth
        End Get
    End Property
    'Set StartTime
    Public WriteOnly Property StartTime() As Double
        Set(ByVal Value As Double)
            _StartTime = Value
        End Set
    End Property
    'Set FinalTime
    Public WriteOnly Property FinalTime() As Double
        Set(ByVal Value As Double)
            _FinalTime = Value
        End Set
    End Property
    'Set the upper and lowerbound
    'bottom has smaller value
    Public WriteOnly Property TopCoord() As Double
        Set(ByVal Value As Double)
            _TopCoord = Value
        End Set
    End Property
    Public WriteOnly Property BottomCoord() As Double
        Set(ByVal Value As Double)
            _BottomCoord = Value
        End Set
    End Property
    'Set the base path of the data files
    Public WriteOnly Property PathToDataFile() As String
        Set(ByVal Value As String)
            _pathToDataFile = Value
            ' Setting this reads every result file at once, so StartTime, FinalTime and SystemType
            ' must already be set; the two time bounds pick which files are loaded and SystemType
            ' picks the depth column.
            Call GetAllTxtDataFromFiles()
        End Set
    End Property
    'private subroutine
    'Remove The Same One
    'Make the same one thaw temp into a same group and same thawfront into a same group
    Private Sub DelDuplicate(ByRef inputArraylist As List(Of Double), ByRef DataGrid As List(Of Double))
        Dim PassArraylist As New List(Of Double)
        Dim PassDataGrid As New List(Of Double)
        For Each tmp As Single In inputArraylist
            If (Not PassArraylist.Contains(tmp)) Then
                'Add data into passdatagrid
                PassDataGrid.Add(DataGrid(inputArraylist.IndexOf(tmp)))
                PassArraylist.Add(tmp)
            End If
        Next
        'Clear inputlist and its data, and pass the delete duplicate
        inputArraylist.Clear()
        inputArraylist = PassArraylist
        DataGrid.Clear()
        DataGrid = PassDataGrid
    End Sub
    Private Sub GetAllTxtDataFromFiles()
        Dim defaulttime As Double = _StartTime
        Dim filepath As String
        _TxtTempData = New List(Of TxtTempData)
        Dim OneTxtTempData As New TxtTempData       'set one txttempdata
        Dim count As Integer
        Dim beginbook As Boolean = False
        'Begin to find out the completely thawed timestamp
        count = 0
        ' Files are named <path>_1.txt, <path>_2.txt and so on. This loop reads only the Time line
        ' of each file until it finds one at or after StartTime, and count is left on that file so
        ' the next loop starts there.
        While defaulttime <= _StartTime
            count += 1  'Begin with file 1
            filepath = _pathToDataFile & "_" & count.ToString & ".txt"
            Dim objReader As New System.IO.StreamReader(filepath)
            While objReader.Peek() <> -1
                Dim mystr As String = objReader.ReadLine()  'Intialize
                mystr = System.Text.RegularExpressions.Regex.Replace(mystr, "\s{2,}", " ")  'Collapse repeated whitespace
                If mystr.Contains("Time") Then
                    Dim s() As String = mystr.Split(New Char() {" ", ",", ":", vbTab}) 'Split by spaces, commas, :, tabs
                    ' The third token after splitting is taken as the time. The string is
                    ' converted to Double by assignment.
                    OneTxtTempData.TimeStamp = s(2) 'Set time, which is the only one that is a number
                    Exit While
                End If
            End While
            objReader.Close()
            'Determine whether the start time is reached
            If (OneTxtTempData.TimeStamp >= _StartTime) Then
                defaulttime = OneTxtTempData.TimeStamp
                Exit While
            End If
        End While
        ' Files are loaded until one has a time at or past FinalTime, and that file is still
        ' included.
        While defaulttime < _FinalTime
            filepath = _pathToDataFile & "_" & count.ToString & ".txt"
            Try
                Using objReader As New System.IO.StreamReader(filepath)
                While objReader.Peek() <> -1
                    Dim mystr As String = objReader.ReadLine()  'Operate the initial Line of Txt Data
                    mystr = System.Text.RegularExpressions.Regex.Replace(mystr, "\s{2,}", " ")  'Collapse repeated whitespace
                    If mystr.Contains("Time") Then
                        Dim s() As String = mystr.Split(New Char() {" ", ",", ":", vbTab})
                        OneTxtTempData.TimeStamp = s(2)
                    End If
                    If beginbook Then   'This is the same part of the old results
                        Dim s() As String = mystr.Split(New Char() {" ", ",", ":", vbTab})
                        ' The temperature is always column 1. The depth is column 3 in 1D, column
                        ' 5 (the Y coordinate) in plan, 2D and axisymmetric models, and column 7
                        ' otherwise.
                        If (_systemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) Then
                            OneTxtTempData.TempList.Add(s(1))
                            OneTxtTempData.DepthList.Add(s(3))
                        ElseIf (_systemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D OrElse _systemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION OrElse _systemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) Then
                            OneTxtTempData.TempList.Add(s(1))
                            OneTxtTempData.DepthList.Add(s(5)) 'Y coord
                        Else
                            OneTxtTempData.TempList.Add(s(1))
                            OneTxtTempData.DepthList.Add(s(7))
                        End If
                    End If
                    ' Temperature rows begin on the line after the one holding "}". beginbook is
                    ' reset after each file.
                    If (mystr.Contains("}")) Then   'Begin reading new data
                        beginbook = True
                    End If
                End While
                count += 1
                defaulttime = OneTxtTempData.TimeStamp
                End Using
                _TxtTempData.Add(OneTxtTempData)
                ' Each step gets its own TxtTempData, so steps never share temperature or depth
                ' lists.
                OneTxtTempData = New TxtTempData
                beginbook = False
            Catch ex As System.IO.FileNotFoundException
                MsgBox("Data File Does Not Exist")
                Exit Sub
            Catch ex As Exception
                MsgBox("Data File Could Not Be Read: " & ex.Message)
                Throw
            End Try
        End While
    End Sub
    'new Thawfronts
    Sub New()
        _xTime = New List(Of Double)
        _yThawDepth = New List(Of Double)
        _ThawContour = New List(Of ThawContourStructure)
        _timeIndex = 0
        ' This overrides the field initializer of 365, so every instance works with 1.
        _TimeConst = 1
    End Sub
    Private Sub BubbleSortAscending2(ByRef xData As List(Of Double), ByRef yData As List(Of Double))
        Dim i As Integer
        Dim j As Integer
        Dim temp As Double
        For i = xData.Count - 1 To 0 Step -1
            For j = 0 To i - 1
                If (xData(j) > xData(j + 1)) Then
                    temp = xData(j)
                    xData(j) = xData(j + 1)
                    xData(j + 1) = temp
                    temp = yData(j)
                    yData(j) = yData(j + 1)
                    yData(j + 1) = temp
                End If
            Next j
        Next i
    End Sub
    'You cannot find a same timestamp in one thaw depth, but you can find the same timestamp and both found a point
    Private Sub BubbleSortAscending()
        Dim i As Integer
        Dim j As Integer
        Dim temp As ThawPointStructure
        For i = Data.Count - 1 To 0 Step -1
            For j = 0 To i - 1
                If (Data(j).timeStamp > Data(j + 1).timeStamp) Then
                    temp = Data(j)
                    Data(j) = Data(j + 1)
                    Data(j + 1) = temp
                End If
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' Put the selected coordinates into the array.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DetThawData()
        Dim PassTimeStamp As List(Of Double) = New List(Of Double)
        Dim PassThawTemp As List(Of Double) = New List(Of Double)
        Dim oneTempData As ThawPointStructure
        Dim i As Integer
        PassThawTemp.Clear()
        PassTimeStamp.Clear()
        Data.Clear()
        Dim UseTop As Boolean = True
        Dim UseBottom As Boolean = True
        For i = 0 To _TxtTempData.Count - 1
            'Initialize the amount of temp for depthdata and tempdata
            Dim td As New TempData(_TopCoord, _BottomCoord)
            td.DepthData = _TxtTempData(i).DepthList    'Assign the depth and temp from txttempdata to tempdata
            td.cld = _TxtTempData(i).TempList
            td.ThawTemp = _ThawTemp     'Assign the thaw temp from property to tempdata
            'Choose the way to set the upper and lowerbound
            If (UseTop AndAlso _ElevationOption = GeneralDEF.ELEVATIONPLOT_RANGE_OPTIONS.ENTIREMODEL) Then  'Default type is AUTOMATICALLY DETERMINED RANGE
                _TopCoord = td.DepthData(td.DepthData.Count - 1)
                _BottomCoord = td.DepthData(0)
                td.TopCoord = _TopCoord
                td.BottomCoord = _BottomCoord
                UseTop = False
            End If
            ' Reading ThawPointList here computes this step's crossings with the bounds set on td
            ' above. The bottom change below only affects the steps after this one.
            oneTempData.ThawPointList = td.ThawPointList    'Assign type List(of double) to tempdatalist
            oneTempData.timeStamp = _TxtTempData(i).TimeStamp   ' Assign the time
            Data.Add(oneTempData)   'Add to Data
            'If the selection choice is automatically determined, it willl set the depth by the values in the selected coords
            If UseBottom Then
                ' This sorts a copy of the step's depth list. The bottom is raised to the lowest
                ' depth at most once, and the check repeats each step until that happens.
                Dim sortedDepth As New List(Of Double)(td.DepthData)
                sortedDepth.Sort()
                If _BottomCoord < sortedDepth(0) Then
                    _BottomCoord = sortedDepth(0)
                    UseBottom = False
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' If no step has a crossing, min and max keep the values the caller passed in, so the depth
    ''' range used for scaling is 0.
    ''' </summary>
    Private Sub DetMaxMin_xValue(ByRef min As Double, ByRef max As Double)
        Dim i As Integer
        Dim j As Integer
        For i = 0 To Data.Count - 1
            If (Data(i).ThawPointList.Count >= 1) Then  'If the thaw front is been calculated in tempdata prop List(Of thawtempdata)
                min = Data(i).ThawPointList(0)      'Point out the separated thawpointlist in tempdata prop, which is the list of thaw depth
                max = Data(i).ThawPointList(0)
                Exit For
            End If
        Next
        For i = 0 To Data.Count - 1
            If (Data(i).ThawPointList.Count >= 1) Then  'Record the highest and lowest
                For j = 0 To Data(i).ThawPointList.Count - 1
                    If (min > Data(i).ThawPointList(j)) Then
                        min = Data(i).ThawPointList(j)
                    End If
                    If (max < Data(i).ThawPointList(j)) Then
                        max = Data(i).ThawPointList(j)
                    End If
                Next
            End If
        Next
    End Sub
    Private Sub DetTimeLength(ByRef timelength As Double)
        Select Case _timeUnit
            Case SYMENIAInitialConditions.TIME_UNIT_ACUMESH.DAY
                ' _TimeConst is 1 after construction. This gives the divisor that turns time
                ' differences into days: HOUR 24, so 48 hours count as 2; MINUTE 1440; SECOND
                ' 86400; YEAR 1/365, so 0.5 year counts as 182.5.
                timelength = 1 * _TimeConst ' THIS VALUE WILL AFFECT THE RESULT OF OUTPUT
            Case SYMENIAInitialConditions.TIME_UNIT_ACUMESH.HOUR
                timelength = 24 * _TimeConst
            Case SYMENIAInitialConditions.TIME_UNIT_ACUMESH.MINUTE
                timelength = 1440 * _TimeConst
            Case SYMENIAInitialConditions.TIME_UNIT_ACUMESH.SECOND
                timelength = 86400 * _TimeConst
            Case SYMENIAInitialConditions.TIME_UNIT_ACUMESH.YEAR
                timelength = _TimeConst / 365
            Case Else

        End Select
    End Sub
    '''<summary>
    '''Public subroutine
    '''Determthawfront
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DetThawFront()
        DetTimeLength(timelength)   'Output double
        DetThawData()
        _xTime.Clear()  'Clear secondcontour x
        _yThawDepth.Clear() 'Clear second contour y
        _ThawContour.Clear()    'Clear thawfront contour as undetermined
        Dim min, max As Double  'define min and max as double
        DetMaxMin_xValue(min, max)  'Call this function (which is a private sub) to determine the min and max for zooming the graph
        thawdepthlength = Math.Abs(max - min)   'Determine the length of the maxmin depth range
        Dim firstcontour As New List(Of ThawPointStructure)     'Intialize firstcontour as a Type of ThawPointStructure
        Dim Store_Direction_Vector As List(Of ThawPointStructure) = Data   'Set for direction search
        Dim contourCloseFlag As Boolean = False 'Local variable for judging whether a new contour start point was found
        Dim isFirstContour As Boolean = False   'Local variable for judging whether it is still the first contour
        Dim StoreIndexList As New List(Of IndexList)    'Get a list and say it is  IndexList type
        StoreIndexList.Clear()  'clear the StoreIndexList first
        Dim current_Index As IndexList  'Set a current_Index varable as type of indexlist
        Dim current_time As Double
        ' These are read before the sort below, so the start and final times are the first and
        ' last steps as loaded. The boundary extension later uses them.
        Dim latest_time As Double = Data(Data.Count - 1).timeStamp  'Operate the last of time stamps data
        _StartTime = Data(0).timeStamp  'Record the first time and last time
        _FinalTime = latest_time
        'firstContour is the collection of points that represent the outermost as ThawFront curve (not sorted time).
        BubbleSortAscending()
        Dim i As Integer
        Dim th_outer_index As Integer
        Dim th_inner_index As Integer
        'Find first contour's first point.
        For i = 0 To Data.Count - 1 'Begin to count the total data. Count set by number of .txt file or the number of tempdata.
            If (Data(i).ThawPointList.Count >= 1) Then
                current_time = Data(i).timeStamp
                th_outer_index = i
                th_inner_index = 0
                _xTime.Add(Data(i).timeStamp)
                _yThawDepth.Add(Data(i).ThawPointList(th_inner_index))
                Exit For
            End If
        Next
        current_Index.OuterIndex = th_outer_index
        current_Index.InnerIndex = 0
        StoreIndexList.Add(current_Index)
        Dim findNextPoint As Boolean = True 'Variable for searching, it change value when it find one contour line
        '***********************************************'
        'Start define the route to walk and get thaw front here
        '***********************************************'
        While (current_time < latest_time And findNextPoint)
            isFirstContour = False
            Dim cur_mindistance As Double = 1.0E+20
            Dim d_time As Double
            Dim d_depth As Double
            Dim min_out_index As Integer
            Dim min_in_index As Integer
            findNextPoint = False
            'define the direction vectos
            For i = 0 To Data.Count - 1     'Operate the thaw point list only thawpoint.count>=1 these are the useful data
                If (Data(i).ThawPointList.Count >= 1) Then
                    Dim min_distance As Double = 1.0E+20
                    Dim NearestIndex As Integer
                    For j = 0 To Data(i).ThawPointList.Count - 1
                        ' CheckList is True for points not yet used in any contour, so each
                        ' crossing belongs to at most one contour.
                        If (CheckList(i, j, StoreIndexList)) Then 'Avoid the points that have already added
                            'Construct the direction vector
                            d_depth = (Data(th_outer_index).ThawPointList(th_inner_index) - Data(i).ThawPointList(j)) / thawdepthlength  'Calculated thaw depth - Thaw depth in tempdata list
                            ' Time differences are divided by timelength to put them in days, and
                            ' depth differences by the full crossing depth range. For example,
                            ' with a range of 10, a point 2 deeper and 3 days later is at
                            ' sqrt(0.2^2 + 3^2), about 3.007, so time dominates the choice.
                            d_time = (Data(th_outer_index).timeStamp - Data(i).timeStamp) / timelength    'Calculated thaw time depth _ Thaw time in tempdata list
                            'The current time vector is <= 0
                            If (Math.Abs(d_time) <= 0 AndAlso th_outer_index > 0) Then
                                d_time = (Data(th_outer_index).timeStamp - Data(th_outer_index - 1).timeStamp) / timelength     'Use the step to the previous time instead.
                            ElseIf (Math.Abs(d_time) <= 0) Then
                                d_time = (Data(th_outer_index + 1).timeStamp - Data(th_outer_index).timeStamp) / timelength     'At the first step use the step to the next time.
                            End If
                            'Dimension vector
                            Dim Vector_Dis As Double = Math.Pow(Math.Pow(d_time, 2) + Math.Pow(d_depth, 2), 0.5)
                            'Update the vector direction with smallest distance theoratically
                            If (Vector_Dis < min_distance) Then
                                min_distance = Vector_Dis
                                NearestIndex = j
                            End If
                        End If
                    Next
                    'Selected the nearest point from previous vector
                    'Record the minimum
                    If (min_distance < cur_mindistance) Then
                        cur_mindistance = min_distance
                        min_out_index = i   'Index is the time and NearestIndex is the depth
                        min_in_index = NearestIndex
                        findNextPoint = True
                    End If
                End If
            Next
            'define the current direction vectors
            If (_xTime.Count >= 2) Then     'begin define route when count >= 2 a contour line.
                d_time = (Data(th_outer_index).timeStamp - Data(th_outer_index + 1).timeStamp) / timelength
                d_depth = (Data(th_outer_index).ThawPointList(th_inner_index) - _TopCoord) / thawdepthlength
                Dim CurrentDirection_mindistance As Double = Math.Pow(Math.Pow(d_time, 2) + Math.Pow(d_depth, 2), 0.5)
                If (cur_mindistance > CurrentDirection_mindistance) Then
                    isFirstContour = True
                End If
            End If
            ' cur_mindistance is still at its start value when no unvisited point was found, and
            ' then nothing is added.
            If (isFirstContour = False And (Not (cur_mindistance = 1.0E+20))) Then
                'add this index into outputindex
                _xTime.Add(Data(min_out_index).timeStamp)
                _yThawDepth.Add(Data(min_out_index).ThawPointList(min_in_index))
                current_Index.InnerIndex = min_in_index
                current_Index.OuterIndex = min_out_index
                StoreIndexList.Add(current_Index)
                'Set current coordinates
                th_outer_index = min_out_index
                th_inner_index = min_in_index
                current_time = Data(min_out_index).timeStamp
            End If
            '***********************************************'
            'Start define the second contour line here
            '***********************************************'
            'end find one contour
            If (findNextPoint = False) Then 'It alrealdy explored the first contour
                Dim oneThawContour As New ThawContourStructure
                oneThawContour.xTime = New List(Of Double)
                oneThawContour.yThawDepth = New List(Of Double)
                oneThawContour.xTime.AddRange(_xTime)
                oneThawContour.yThawDepth.AddRange(_yThawDepth)
                _ThawContour.Add(oneThawContour)    'Generate the firstcontour
                Exit While
            End If
            ''''''begin find a new contour
            If ((current_time = latest_time Or isFirstContour)) Then   'First contour end
                Dim oneThawContour As New ThawContourStructure      'Start to plot the second contour
                oneThawContour.xTime = New List(Of Double)      'Redeclare in every plot
                oneThawContour.yThawDepth = New List(Of Double)
                oneThawContour.xTime.AddRange(_xTime)       'Add the range of time
                oneThawContour.yThawDepth.AddRange(_yThawDepth)     'Add the range of depth
                _ThawContour.Add(oneThawContour)        'Add one contour's time and depth data
                contourCloseFlag = False
                For i = 0 To Data.Count - 1     'Start searching the points that is not in the first contour
                    For j = 0 To Data(i).ThawPointList.Count - 1
                        'Find those points not in the list
                        If (CheckList(i, j, StoreIndexList)) Then
                            current_time = Data(i).timeStamp
                            current_Index.InnerIndex = j    'Current Index is set by outerindex and innerindex and lies in storeInndexlist
                            current_Index.OuterIndex = i
                            th_outer_index = i
                            th_inner_index = j
                            StoreIndexList.Add(current_Index)
                            contourCloseFlag = True
                            'Initialization point list
                            _xTime.Clear()
                            _yThawDepth.Clear()
                            _xTime.Add(Data(th_outer_index).timeStamp)
                            _yThawDepth.Add(Data(th_outer_index).ThawPointList(th_inner_index))
                            Exit For
                        End If
                    Next
                    If (contourCloseFlag) Then
                        Exit For
                    End If
                Next
            End If
        End While
        'After one contour, do not forget to add last few second uncompelete data.
        For i = 0 To _ThawContour.Count - 1
            'Remove duplicate points from each contour
            Dim x As List(Of Double) = _ThawContour.Item(i).xTime
            Dim y As List(Of Double) = _ThawContour.Item(i).yThawDepth
            DelDuplicateThawData(x, y)
        Next
        'Find boundary
        'After find each contour, do not forget to look for more points that pass the boundaries
        FinalizeThawContour()    'Extend each contour end to its nearest boundary.
        'Delete placeholders
        Dim tempThawContour As New List(Of ThawContourStructure)
        For i = 0 To _ThawContour.Count - 1
            ' Contours left with a single point are dropped, and none of them was extended.
            If (_ThawContour(i).xTime.Count > 1) Then
                tempThawContour.Add(_ThawContour(i))
            End If
        Next
        _ThawContour.Clear()
        _ThawContour = tempThawContour
    End Sub
    ''' <summary>
    ''' Removes repeated (time, depth) pairs, keeps the first occurrence and keeps the order. It
    ''' runs in quadratic time.
    ''' </summary>
    Private Sub DelDuplicateThawData(ByRef xInput As List(Of Double), ByRef yInput As List(Of Double))
        Dim temp_x As List(Of Double) = New List(Of Double)
        Dim temp_y As List(Of Double) = New List(Of Double)
        temp_x.Clear()
        temp_y.Clear()
        For i = 0 To xInput.Count - 1
            If CheckContain(temp_x, temp_y, xInput(i), yInput(i)) = False Then
                temp_x.Add(xInput(i))
                temp_y.Add(yInput(i))
            End If
        Next
        xInput.Clear()
        xInput.AddRange(temp_x)
        yInput.Clear()
        yInput.AddRange(temp_y)
    End Sub
    Private Function CheckContain(ByVal xList As List(Of Double), ByVal yList As List(Of Double), ByVal xInput As Double, ByVal yInput As Double) As Boolean
        Dim i As Integer
        Dim isContain As Boolean = False
        For i = 0 To xList.Count - 1
            If (xList(i) = xInput AndAlso yList(i) = yInput) Then
                isContain = True
                Exit For
            End If
        Next
        Return isContain
    End Function
    ''' <summary>
    ''' Left and right distances use time alone. The top and bottom distances mix the previous
    ''' step's length with the raw depth gap, and neither is scaled.
    ''' </summary>
    Private Function nearLeftBoundary(ByVal time As Double, ByVal thawdepth As Double) As Double
        Dim depth As Double = 1
        Return Math.Abs((time - _StartTime) / depth)
    End Function
    Private Function nearRightBoundary(ByVal time As Double, ByVal thawdepth As Double) As Double
        Dim depth As Double = 1
        Return Math.Abs((_FinalTime - time) / depth)
    End Function
    ''' <summary>
    ''' Example: a point at time 30 with the previous step at 25 and 2 above the bottom gives
    ''' sqrt(25 + 4), about 5.39. With start 0 and final 100, the left distance is 30 and the right
    ''' is 70, so the bottom wins.
    ''' </summary>
    Private Function nearBottomBoundary(ByVal time As Double, ByVal thawdepth As Double) As Double
        Dim depth As Double = 1
        Dim times As Double = 1
        Dim preTime As Double = detPreviousTime(time)
        Return Math.Pow(Math.Pow((time - preTime) / depth, 2) + Math.Pow((thawdepth - _BottomCoord) / times, 2), 0.5)
    End Function
    Private Function nearTopBoundary(ByVal time As Double, ByVal thawdepth As Double) As Double
        Dim depth As Double = 1
        Dim times As Double = 1
        Dim preTime As Double = detPreviousTime(time)
        Return Math.Pow(Math.Pow((time - preTime) / depth, 2) + Math.Pow((thawdepth - _TopCoord) / times, 2), 0.5)
    End Function
    Private Sub AddPoint(ByVal DisToLeft As Double, ByVal DisToRight As Double, ByVal DisToTop As Double, ByVal DisToBottom As Double, ByVal contourIndex As Integer, ByVal FirstIndex As Boolean, ByVal curTime As Double)
        Dim DisArray As New List(Of Double)
        Dim minDisIndex As Integer = 0
        Dim minDis As Double = DisToLeft
        DisArray.Add(DisToLeft)
        DisArray.Add(DisToRight)
        DisArray.Add(DisToTop)
        DisArray.Add(DisToBottom)
        ' Ties go to the earlier entry in the order left, right, top, bottom, because only a
        ' strictly smaller distance replaces the current choice.
        For i = 1 To 3
            If (DisArray(i) < minDis) Then
                minDisIndex = i
                minDis = DisArray(i)
            End If
        Next
        ' maxIndex is taken before any change. It is used only by the Add branches, which append
        ' after it, so it still points at the old tail.
        Dim maxIndex As Integer = _ThawContour(contourIndex).xTime.Count - 1
        Select Case minDisIndex
            ' The left and right ends keep the end point's depth. The top and bottom ends are
            ' placed on that boundary at the previous step's time.
            Case 0
                ' FirstIndex inserts at the front of the contour. Otherwise the point is appended.
                If (FirstIndex) Then
                    _ThawContour(contourIndex).xTime.Insert(0, _StartTime)
                    _ThawContour(contourIndex).yThawDepth.Insert(0, _ThawContour(contourIndex).yThawDepth(0))
                Else
                    _ThawContour(contourIndex).xTime.Add(_StartTime)
                    _ThawContour(contourIndex).yThawDepth.Add(_ThawContour(contourIndex).yThawDepth(maxIndex))
                End If
                Exit Select
            Case 1
                If (FirstIndex) Then
                    _ThawContour(contourIndex).xTime.Insert(0, _FinalTime)
                    _ThawContour(contourIndex).yThawDepth.Insert(0, _ThawContour(contourIndex).yThawDepth(0))
                Else
                    _ThawContour(contourIndex).xTime.Add(_FinalTime)
                    _ThawContour(contourIndex).yThawDepth.Add(_ThawContour(contourIndex).yThawDepth(maxIndex))
                End If
                Exit Select
            Case 2
                Dim preTime As Double = detPreviousTime(curTime)
                If (FirstIndex) Then
                    _ThawContour(contourIndex).xTime.Insert(0, preTime)
                    _ThawContour(contourIndex).yThawDepth.Insert(0, _TopCoord)
                Else
                    _ThawContour(contourIndex).xTime.Add(preTime)
                    _ThawContour(contourIndex).yThawDepth.Add(_TopCoord)
                End If
                Exit Select
            Case 3
                Dim preTime As Double = detPreviousTime(curTime)
                If (FirstIndex) Then
                    _ThawContour(contourIndex).xTime.Insert(0, preTime)
                    _ThawContour(contourIndex).yThawDepth.Insert(0, _BottomCoord)
                Else
                    _ThawContour(contourIndex).xTime.Add(preTime)
                    _ThawContour(contourIndex).yThawDepth.Add(_BottomCoord)
                End If
                Exit Select
            Case Else
        End Select
    End Sub
    Private Sub FinalizeThawContour()
        For i = 0 To _ThawContour.Count - 1
            If (_ThawContour(i).yThawDepth.Count > 1) Then
                Dim todisToLeft As Double = nearLeftBoundary(_ThawContour(i).xTime(0), _ThawContour(i).yThawDepth(0))
                Dim todisToRight As Double = nearRightBoundary(_ThawContour(i).xTime(0), _ThawContour(i).yThawDepth(0))
                Dim todisToTop As Double = nearTopBoundary(_ThawContour(i).xTime(0), _ThawContour(i).yThawDepth(0))
                Dim todisToBottom As Double = nearBottomBoundary(_ThawContour(i).xTime(0), _ThawContour(i).yThawDepth(0))
                AddPoint(todisToLeft, todisToRight, todisToTop, todisToBottom, i, True, _ThawContour(i).xTime(0))

                Dim tailIndex As Integer = _ThawContour(i).xTime.Count - 1
                todisToLeft = nearLeftBoundary(_ThawContour(i).xTime(tailIndex), _ThawContour(i).yThawDepth(tailIndex))
                todisToRight = nearRightBoundary(_ThawContour(i).xTime(tailIndex), _ThawContour(i).yThawDepth(tailIndex))
                todisToTop = nearTopBoundary(_ThawContour(i).xTime(tailIndex), _ThawContour(i).yThawDepth(tailIndex))
                todisToBottom = nearBottomBoundary(_ThawContour(i).xTime(tailIndex), _ThawContour(i).yThawDepth(tailIndex))
                AddPoint(todisToLeft, todisToRight, todisToTop, todisToBottom, i, False, _ThawContour(i).xTime(_ThawContour(i).xTime.Count - 1))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the timestamp of the step before curTime in Data. It returns curTime itself for the
    ''' first step or when no step has that exact time.
    ''' </summary>
    Private Function detPreviousTime(ByVal curTime As Double) As Double
        Dim preTime As Double = curTime
        For i = 0 To Data.Count - 1
            If (Data(i).timeStamp = curTime) Then
                If (i = 0) Then
                    preTime = curTime
                Else
                    preTime = Data(i - 1).timeStamp
                End If
                Exit For
            End If
        Next
        Return preTime
    End Function
    ''' <summary>
    ''' Returns True when the pair is not in StoreIndexList. The search is linear, so the walk costs
    ''' grow with the number of points used.
    ''' </summary>
    Private Function CheckList(ByVal outerIndex As Integer, ByVal inderIndex As Integer, ByVal StoreIndexList As List(Of IndexList)) As Boolean
        Dim FindOne As Boolean = True
        For i = 0 To StoreIndexList.Count - 1
            If (inderIndex = StoreIndexList(i).InnerIndex AndAlso outerIndex = StoreIndexList(i).OuterIndex) Then
                FindOne = False
                Exit For
            End If
        Next
        CheckList = FindOne
    End Function
End Class
Public Class TxtTempData
    Public TempList As List(Of Double)
    Public DepthList As List(Of Double)
    Public TimeStamp As Double
    'Sub New
    Public Sub New()
        TempList = New List(Of Double)
        DepthList = New List(Of Double)
    End Sub
End Class
Public Class TempData
    Private _TempData As List(Of Double)
    Private _DepthData As List(Of Double)
    Private _FreezingTemp As Double
    Private _ThawTemp As Double
    Private _TimeStamp As Double
    Private _ThawPointList As List(Of Double)
    Private _TopCoord As Double
    Private _BottomCoord As Double
    Private CalFlag As Boolean = False
    'Set the BottomCoord
    Public WriteOnly Property BottomCoord() As Double
        Set(ByVal Value As Double)
            _BottomCoord = Value
        End Set
    End Property
    'Set the TopCoord
    Public WriteOnly Property TopCoord() As Double
        Set(ByVal Value As Double)
            _TopCoord = Value
        End Set
    End Property
    'Get the Thaw Front Point List
    'call detthawfront to determine the thaw front point and return the value.
    Public ReadOnly Property ThawPointList() As List(Of Double)
        Get
            ' The crossings are computed on first read and cached. Only assigning cld clears the
            ' cache, so DepthData, ThawTemp and the bounds must all be set before the first read
            ' or they are ignored.
            If (Not CalFlag) Then
                _ThawPointList = DetThawFront()
                CalFlag = True
            End If
            Return _ThawPointList
        End Get
    End Property
    Public Property TimeStamp() As Double
        Get
            Return _TimeStamp
        End Get
        Set(ByVal Value As Double)
            _TimeStamp = Value
        End Set
    End Property
    Public Property ThawTemp() As Double
        Get
            Return _ThawTemp
        End Get
        Set(ByVal Value As Double)
            _ThawTemp = Value
        End Set
    End Property
    Public Property FreezingTemp() As Double
        Get
            Return _FreezingTemp
        End Get
        Set(ByVal Value As Double)
            _FreezingTemp = Value
        End Set
    End Property
    'New TempData
    Public Sub New()
        _TempData = New List(Of Double)
        _DepthData = New List(Of Double)
        _ThawPointList = New List(Of Double)
    End Sub
    'New TempData with parameterized properties
    Public Sub New(ByVal topsurface As Double, ByVal bottomsurface As Double)
        _TopCoord = topsurface
        _BottomCoord = bottomsurface
        _TempData = New List(Of Double)
        _DepthData = New List(Of Double)
        _ThawPointList = New List(Of Double)
    End Sub
    'Initialize TempData and CLD
    'value assign equals the _tempdata
    Public Property cld() As List(Of Double)
        Get
            Return _TempData
        End Get
        Set(ByVal Value As List(Of Double))
            _TempData = Value
            CalFlag = False
        End Set
    End Property
    'Initialize Depth Data and set to its property
    Public Property DepthData() As List(Of Double)
        Get
            Return _DepthData
        End Get
        Set(ByVal Value As List(Of Double))
            _DepthData = Value
        End Set
    End Property
    'Private Function
    Private Function DetThawFront() As List(Of Double)
        Dim ThawDepths As List(Of Double) = New List(Of Double)
        ThawDepths.Clear()
        ' Fewer than two values give no crossings. The last value is only ever used as the second of
        ' a pair.
        If (_TempData.Count >= 2) Then
            For i = 0 To _TempData.Count - 2
                ' Only the first depth of the pair is tested, and it must lie strictly inside the
                ' bounds.
                If (_TempData(i) = _ThawTemp AndAlso _DepthData(i) < _TopCoord AndAlso _DepthData(i) > _BottomCoord) Then    'Only points between the top and bottom coordinates
                    ThawDepths.Add(_DepthData(i))
                ElseIf ((_TempData(i) > _ThawTemp AndAlso _TempData(i + 1) < _ThawTemp AndAlso _DepthData(i) < _TopCoord AndAlso _DepthData(i) > _BottomCoord) Or (_TempData(i) < _ThawTemp AndAlso _TempData(i + 1) > _ThawTemp AndAlso _DepthData(i) < _TopCoord AndAlso _DepthData(i) > _BottomCoord)) Then
                    Dim ratio As Double = (_ThawTemp - _TempData(i)) / (_TempData(i + 1) - _TempData(i))
                    ThawDepths.Add(ratio * (_DepthData(i + 1) - _DepthData(i)) + _DepthData(i))
                End If
                ' At most 10 crossings are kept per step.
                If (ThawDepths.Count >= 10) Then
                    Exit For
                End If
            Next
        End If
        Return ThawDepths
    End Function
End Class
