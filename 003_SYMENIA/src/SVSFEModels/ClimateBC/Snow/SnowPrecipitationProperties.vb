' Holds the snow precipitation settings of a climate boundary condition and turns them into flux
' series for totals, previews and solver input. Depending on CurrentMethod, the input is one of
' four kinds: a constant, an expression, a user list of time/flux events, or a list that
' PopulateSnowPrecipitation derives from the climate's precipitation and air temperature tables.
' ReadData and WriteData move the user list to and from a text file. For the data methods,
' CorrectSnowPrecipitationDataSet pads long gaps with zero-flux events, and ToDataList then turns
' them into linear or stepped points. For the temperature method, ToDataList and GetTotalSWE read
' the derived list, so it must be populated first.
Option Explicit On
Option Strict On
Option Compare Binary

Imports SYMENIA.SVSFEModels.ClimateBC.Snow

Namespace SVSFEModels.ClimateBC.Snow
''' <summary>
''' Marked Serializable and shaped for XML serialization through its public properties; the derived
''' snow list has no property, so it is rebuilt rather than stored.
''' </summary>
<Serializable()> Public Class SnowPrecipitationProperties

#Region "Const/Readonly"

    ''' <summary>
    ''' Used as a time gap: the resampling and the step output insert zero-flux points inside gaps
    ''' of at least 2. GetMaxPrecipitationLimit reuses the same number as a per-day rate converted
    ''' to model units.
    ''' </summary>
    Private Const MAX_PRECIPITATION_LIMIT As Double = 2

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Starts on the air temperature method with a 0.01 transition width and an empty derived list,
    ''' so GetTotalSWE and ToDataList can loop over it before any population.
    ''' </summary>
    Public Sub New()
        _curMethod = SNOW_PRECIPITATION_METHOD.Precipitation_Air_Temperature_Based
        _timeTransition = 0.01
        _populatedSnowEventData = New List(Of PrecipitationEvent)
    End Sub

    ''' <summary>
    ''' Builds new lists of new PrecipitationEvent objects from the source's lists, so editing
    ''' events in the copy leaves the source untouched; a source list that is Nothing stays Nothing
    ''' in the copy.
    ''' </summary>
    Public Sub New(obj As SnowPrecipitationProperties)
        _curMethod = obj._curMethod
        _constantSnowEvent = obj._constantSnowEvent
        _snowEventExpression = obj._snowEventExpression
        _repeatSnowEventData = obj._repeatSnowEventData
        If obj._snowEventData IsNot Nothing Then
            _snowEventData = New List(Of PrecipitationEvent)(obj._snowEventData.Count)
            For Each snowEvent As PrecipitationEvent In obj._snowEventData
                _snowEventData.Add(New PrecipitationEvent(snowEvent))
            Next
        End If
        _timeTransition = obj._timeTransition

        If obj._populatedSnowEventData IsNot Nothing Then
            _populatedSnowEventData = New List(Of PrecipitationEvent)(obj._populatedSnowEventData.Count)
            For Each snowEvent As PrecipitationEvent In obj._populatedSnowEventData
                _populatedSnowEventData.Add(New PrecipitationEvent(snowEvent))
            Next
        End If
    End Sub

#End Region

#Region "Properties"
    Private _curMethod As SNOW_PRECIPITATION_METHOD

    Public Property CurrentMethod() As SNOW_PRECIPITATION_METHOD
        Get
            Return _curMethod
        End Get
        Set(ByVal value As SNOW_PRECIPITATION_METHOD)
            _curMethod = value
        End Set
    End Property

    Private _constantSnowEvent As Nullable(Of Double)

    Public Property ConstantSnowEvent() As Nullable(Of Double)
        Get
            Return _constantSnowEvent
        End Get
        Set(ByVal value As Nullable(Of Double))
            _constantSnowEvent = value
        End Set
    End Property

    Private _snowEventExpression As String

    Public Property SnowEventExpression() As String
        Get
            Return _snowEventExpression
        End Get
        Set(ByVal value As String)
            _snowEventExpression = value
        End Set
    End Property

    Private _repeatSnowEventData As Boolean

    Public Property RepeatSnowEventData() As Boolean
        Get
            Return _repeatSnowEventData
        End Get
        Set(ByVal value As Boolean)
            _repeatSnowEventData = value
        End Set
    End Property

    Private _snowEventData As List(Of PrecipitationEvent)

    ''' <summary>
    ''' These element names are what XML files store and read back; renaming either stops existing
    ''' files from loading their events.
    ''' </summary>
    <Xml.Serialization.XmlArray("SnowPrecipitationData")>
    <Xml.Serialization.XmlArrayItem("SnowEnvet", GetType(PrecipitationEvent))>
    Public Property SnowEventData() As List(Of PrecipitationEvent)
        Get
            ' Created on first read, so callers and the loops below never see Nothing, even after
            ' the setter was given Nothing.
            If _snowEventData Is Nothing Then
                _snowEventData = New List(Of PrecipitationEvent)
            End If
            Return _snowEventData
        End Get
        Set(ByVal value As List(Of PrecipitationEvent))
            _snowEventData = value
        End Set
    End Property

    ''' <summary>
    ''' Width of the ramp between two flux levels in step output; each change is spread over this
    ''' width, centred on the event time.
    ''' </summary>
    Private _timeTransition As Double

    Public Property TimeTransition() As Double
        Get
            Return _timeTransition
        End Get
        Set(ByVal value As Double)
            _timeTransition = value
        End Set
    End Property

    ''' <summary>
    ''' Snow events derived from precipitation and air temperature; private with no property, so XML
    ''' serialization skips it and PopulateSnowPrecipitation must rebuild it.
    ''' </summary>
    Private _populatedSnowEventData As List(Of PrecipitationEvent)

#End Region

#Region "Public Function"

    ''' <summary>
    ''' Rebuilds the derived list from the climate tables first; if either table is empty, the
    ''' result is 0 for every method, even when user event data exists.
    ''' </summary>
    Public Function GetTotalSWE(ByVal climateBC As Climate.CBC) As Double
        If PopulateSnowPrecipitation(climateBC) Then
            Return GetTotalSWE()
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Sums fluxes: the raw events for linear or step data, the derived list for the air
    ''' temperature method, and 0 for every other method.
    ''' </summary>
    Public Function GetTotalSWE() As Double
        Dim totalSWE As Double = 0
        If CurrentMethod = SNOW_PRECIPITATION_METHOD.Linear_Time_Data OrElse CurrentMethod = SNOW_PRECIPITATION_METHOD.Step_Time_Data Then
            For Each snowPrecipitation In SnowEventData
                totalSWE += snowPrecipitation.Flux.Value
            Next
        ElseIf CurrentMethod = SNOW_PRECIPITATION_METHOD.Precipitation_Air_Temperature_Based Then
            For Each snowPrecipitation In _populatedSnowEventData
                totalSWE += snowPrecipitation.Flux.Value
            Next
        End If
        Return totalSWE
    End Function

    ''' <summary>
    ''' Rejects an event equal to one already in the list, as decided by PrecipitationEvent's
    ''' equality, with a translated message ending in the time; ReadData relies on this throw for
    ''' repeated rows.
    ''' </summary>
    Public Sub AddSnowEvent(ByVal time As Double, ByVal precipitation As Double)
        Dim snowEvent As PrecipitationEvent = New PrecipitationEvent(time, precipitation)
        If Not SnowEventData.Contains(snowEvent) Then
            SnowEventData.Add(snowEvent)
        Else
            Throw New InvalidExpressionException(GlobalSettings.Language.Translate("DuplicatedTimeData") & snowEvent.Time.Value)
        End If
    End Sub

    Public Sub ClearSnowEventData()
        SnowEventData.Clear()
    End Sub

    ''' <summary>
    ''' Converts the limit as a velocity from unit type 1 per day into the model's unit type and
    ''' time unit.
    ''' </summary>
    Public Function GetMaxPrecipitationLimit(ByVal svDataSource As SYMENIAFrontEndModelSource) As Double
        Return GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "velocity", 1, svDataSource.GlobalModelSettings.UnitType, "day", svDataSource.GlobalModelSettings.UnitS.time, MAX_PRECIPITATION_LIMIT)
    End Function

    ''' <summary>
    ''' Fills xList and yList and always returns True. Linear data passes the padded events through
    ''' unchanged. Step data turns each flux change into two points TimeTransition apart. The
    ''' temperature method copies the derived list. A HashSet of emitted times drops any step or
    ''' temperature point whose x was already added.
    ''' </summary>
    Public Function ToDataList(ByVal xList As List(Of Double), ByVal yList As List(Of Double), ByVal isFlexPDE As Boolean) As Boolean
        Dim proceesdTimeList As HashSet(Of Double) = New HashSet(Of Double)
        If xList Is Nothing Then xList = New List(Of Double)
        If yList Is Nothing Then yList = New List(Of Double)
        Dim xValue As Double
        Dim slopePlus As Double = 1
        Dim slopeMinus As Double = 1
        If _curMethod = SNOW_PRECIPITATION_METHOD.Linear_Time_Data OrElse _curMethod = SNOW_PRECIPITATION_METHOD.Step_Time_Data Then
            ' Works on the padded copy, so a long gap reads as zero flux instead of a straight
            ' line between two distant events.
            Dim curDataSet As IList(Of PrecipitationEvent) = CorrectSnowPrecipitationDataSet()
            For i As Integer = 0 To curDataSet.Count - 1
                Dim curSnow As PrecipitationEvent = curDataSet.Item(i)
                Dim curFlux As Double = curSnow.Flux.Value
                Dim prevSnow As PrecipitationEvent = Nothing
                Dim nextSnow As PrecipitationEvent = Nothing
                If i > 0 Then
                    prevSnow = curDataSet.Item(i - 1)
                End If
                If i < curDataSet.Count - 1 Then
                    nextSnow = curDataSet.Item(i + 1)
                End If

                If _curMethod = SNOW_PRECIPITATION_METHOD.Linear_Time_Data Then
                    xList.Add(curSnow.Time.Value)
                    yList.Add(curSnow.Flux.Value)
                ElseIf _curMethod = SNOW_PRECIPITATION_METHOD.Step_Time_Data Then
                    If prevSnow IsNot Nothing Then
                        ' In the padded list, such a gap lies between two inserted zero events;
                        ' the two extra zero points hold 0 flat, e.g. with prev at 1 and width
                        ' 0.01 they fall at 2.005 and 2.995.
                        If (curSnow.Time.Value - prevSnow.Time.Value) >= MAX_PRECIPITATION_LIMIT Then
                            xValue = prevSnow.Time.Value + 1 + TimeTransition / 2
                            If proceesdTimeList.Add(xValue) Then
                                xList.Add(xValue)
                                yList.Add(0)
                            End If
                            xValue = prevSnow.Time.Value + MAX_PRECIPITATION_LIMIT - TimeTransition / 2
                            If proceesdTimeList.Add(xValue) Then
                                xList.Add(xValue)
                                yList.Add(0)
                            End If
                        End If
                    End If

                    If prevSnow Is Nothing Then
                        If proceesdTimeList.Add(curSnow.Time.Value) Then
                            xList.Add(curSnow.Time.Value)
                            yList.Add(curSnow.Flux.Value)
                        End If
                    Else

                        ' Each later event emits the previous flux just before its time and its
                        ' own flux just after. Example with width 0.01 on padded events
                        ' (0,5),(1,0),(4,0),(5,3): (0,5), (0.995,5), (1.005,0), (2.005,0),
                        ' (2.995,0), (3.995,0), (4.005,0), (4.995,0), (5.005,3), then (5.995,3).
                        xValue = curSnow.Time.Value - TimeTransition / 2
                        If proceesdTimeList.Add(xValue) Then
                            xList.Add(xValue)
                            yList.Add(prevSnow.Flux.Value)
                        End If

                        xValue = curSnow.Time.Value + TimeTransition / 2
                        If proceesdTimeList.Add(xValue) Then
                            xList.Add(xValue)
                            yList.Add(curSnow.Flux.Value)
                        End If

                        ' The last event keeps its flux for one more time unit, ending half a
                        ' transition before time+1.
                        If nextSnow Is Nothing Then
                            xValue = curSnow.Time.Value + 1 - TimeTransition / 2
                            If proceesdTimeList.Add(xValue) Then
                                xList.Add(xValue)
                                yList.Add(curSnow.Flux.Value)
                            End If
                        End If
                    End If
                End If
            Next

        ElseIf CurrentMethod = SNOW_PRECIPITATION_METHOD.Precipitation_Air_Temperature_Based Then
            ' When derived events share a time, only the first one is kept.
            For Each snowEvent In _populatedSnowEventData
                If proceesdTimeList.Add(snowEvent.Time.Value) Then
                    xList.Add(snowEvent.Time.Value)
                    yList.Add(snowEvent.Flux.Value)
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Resampled precipitation data set to create more data points that reflect cyclic nature of the snow data set.
    ''' </summary>
    Private Function CorrectSnowPrecipitationDataSet() As IList(Of PrecipitationEvent)
        Dim correctedDataSet As List(Of PrecipitationEvent) = New List(Of PrecipitationEvent)
        For i As Integer = 0 To SnowEventData.Count - 1
            Dim curSnow As PrecipitationEvent = SnowEventData.Item(i)
            Dim curFlux As Double = curSnow.Flux.Value
            Dim prevSnow As PrecipitationEvent = Nothing
            Dim nextSnow As PrecipitationEvent = Nothing
            If i > 0 Then
                prevSnow = SnowEventData.Item(i - 1)
            End If


            If i < SnowEventData.Count - 1 Then
                nextSnow = SnowEventData.Item(i + 1)
            End If

            If prevSnow IsNot Nothing Then
                ' For a gap of at least 2, adds a zero event at prev+1, and another at cur-1 once
                ' the gap reaches 2.001; the tolerance stops a gap of exactly 2 from getting two
                ' zeros at the same time. Example: (0,5),(5,3) becomes (0,5),(1,0),(4,0),(5,3),
                ' while (0,5),(2,3) becomes (0,5),(1,0),(2,3).
                If curSnow.Time.Value - prevSnow.Time.Value >= MAX_PRECIPITATION_LIMIT Then
                    Dim x As PrecipitationEvent = New PrecipitationEvent(prevSnow.Time.Value + 1, 0)
                    correctedDataSet.Add(x)
                    If curSnow.Time.Value - prevSnow.Time.Value >= MAX_PRECIPITATION_LIMIT + 0.001 Then
                        x = New PrecipitationEvent(curSnow.Time.Value - 1, 0)
                        correctedDataSet.Add(x)
                    End If
                End If
            End If
            ' The stored event objects themselves go into the result; only the inserted zeros are
            ' new.
            correctedDataSet.Add(curSnow)
        Next

        Return correctedDataSet
    End Function

#End Region


#Region "Public Function"

    ''' <summary>
    ''' Reads time/flux rows into SnowEventData. Only the first two columns are used, and only for
    ''' the linear and step methods; for other methods the file is checked but nothing is stored.
    ''' </summary>
    Public Function ReadData(ByVal fileFullName As String, ByVal isAppended As Boolean) As Boolean
        Dim dataStreamReader As System.IO.StreamReader = Nothing
        Dim tData() As String
        Dim tSeparator As New List(Of String)
        ' When the culture writes decimals with a comma, the comma cannot also separate columns,
        ' so it is left out; WriteData writes a tab in that case to match.
        If System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "," Then
            tSeparator.Add(" ")
            tSeparator.Add(vbTab)
            tSeparator.Add(";")
            tSeparator.Add("|")
        Else
            tSeparator.Add(" ")
            tSeparator.Add(vbTab)
            tSeparator.Add(",")
            tSeparator.Add(";")
            tSeparator.Add("|")
        End If
        Dim tUnicodeSeparator() As String = tSeparator.ToArray
        Try
            dataStreamReader = New System.IO.StreamReader(fileFullName)
            Dim lineCount As Integer = 0
            Dim Invalid As Boolean = False
            If Not isAppended Then
                ' Cleared before reading, so events added before a failure stay in the list.
                ClearSnowEventData()
            End If
            Do While Not dataStreamReader.EndOfStream
                Dim dataStr As String = dataStreamReader.ReadLine.Trim
                lineCount += 1
                tData = dataStr.Split(tUnicodeSeparator, StringSplitOptions.RemoveEmptyEntries)
                For i As Integer = 0 To tData.Length - 1
                    If Not SYMENIAUtilities.Validator.ValidateNumber(tData(i)) Then
                        ' A non-numeric token on the first line marks it as a header to skip; on
                        ' any later line it aborts the read.
                        If lineCount > 1 Then
                            Throw New System.IO.InvalidDataException("Data file contains invalid data {" & dataStr & "}")
                        Else
                            Invalid = True
                        End If
                    Else
                        Invalid = False
                    End If
                Next

                If Not Invalid AndAlso tData.Length > 0 Then
                    If CurrentMethod = SNOW_PRECIPITATION_METHOD.Linear_Time_Data OrElse CurrentMethod = SNOW_PRECIPITATION_METHOD.Step_Time_Data Then
                        ' A row holding one number fails on tData(1), and a repeated time fails in
                        ' AddSnowEvent; both end in the catch below.
                        AddSnowEvent(CDbl(tData(0)), CDbl(tData(1)))
                    End If
                End If
            Loop
            Return True

        Catch ex As Exception
            ' Every failure, including invalid data and repeated times, is replaced by one
            ' translated message naming the file.
            Throw New Exception(GlobalSettings.Language.Translate("FailedToReadSnowDataFromFile") & ": " & fileFullName)
        Finally
            ' Closes the file whether reading succeeded or failed.
            If Not dataStreamReader Is Nothing Then dataStreamReader.Close()
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the file. For the linear and step methods, it writes a header naming the time and
    ''' flux units, then one row per event. For other methods, the file is left empty. Numbers
    ''' follow the current culture, matching what ReadData splits on.
    ''' </summary>
    Public Function WriteData(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal fileFullName As String) As Boolean
        Dim dataStreamWriter As System.IO.StreamWriter = Nothing
        Dim fluxUnit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "FluxPerArea")
        Try
            dataStreamWriter = New System.IO.StreamWriter(fileFullName, False)
            If CurrentMethod = SNOW_PRECIPITATION_METHOD.Linear_Time_Data OrElse CurrentMethod = SNOW_PRECIPITATION_METHOD.Step_Time_Data Then
                dataStreamWriter.WriteLine("time(" & svDataSource.GlobalModelSettings.UnitS.time & ") snow_precipitation(" & fluxUnit & ")")
            End If
            For Each snowData As PrecipitationEvent In SnowEventData
                If CurrentMethod = SNOW_PRECIPITATION_METHOD.Linear_Time_Data OrElse CurrentMethod = SNOW_PRECIPITATION_METHOD.Step_Time_Data Then
                    dataStreamWriter.WriteLine(snowData.Time.Value & If(System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = ",", vbTab, ", ") & snowData.Flux.Value)
                End If
            Next
        Catch ex As Exception
            Throw New Exception(GlobalSettings.Language.Translate("FailedToWriteSnowDataToFile") & ": " & fileFullName)
        Finally
            If Not dataStreamWriter Is Nothing Then dataStreamWriter.Close()
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Skips all work when unit type and time unit are unchanged. The constant is converted
    ''' directly. An expression cannot be evaluated here, so it is wrapped and scaled by the factor
    ''' for 1: a factor f turns "2*t" into "(2*t)*f". Each stored event converts itself.
    ''' </summary>
    Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
        If oldUnit = newUnit AndAlso oldTimeUnit = newTimeUnit Then Exit Sub
        If ConstantSnowEvent IsNot Nothing Then
            ConstantSnowEvent = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "velocity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, ConstantSnowEvent.Value)
        End If

        If Not SnowEventExpression Is Nothing AndAlso SnowEventExpression.Trim.Length > 0 Then
            SnowEventExpression = "(" & SnowEventExpression & ")*" & GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "velocity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, 1)
        End If

        For Each instance In SnowEventData
            instance.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
        Next

    End Sub

    ''' <summary>
    ''' Returns False and leaves the derived list as it was when either climate table is empty;
    ''' otherwise uses the snow cover's two temperature limits.
    ''' </summary>
    Public Function PopulateSnowPrecipitation(ByVal climateCBC As Climate.CBC) As Boolean
        Dim precipitationData As List(Of PrecipitationEvent) = climateCBC.Read_PrecipitationTableData(False)
        Dim airTemperatureData As List(Of AirTemperatureRecord) = climateCBC.ReadAirTemperatureTableData()
        If precipitationData.Count > 0 AndAlso airTemperatureData.Count > 0 Then
            Return PopulateSnowPrecipitation(climateCBC.SnowCover.MinRainTemperature.Value, climateCBC.SnowCover.MaxSnowTemperature.Value, precipitationData, airTemperatureData)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Replaces the derived list with one new event per precipitation event whose air temperature
    ''' can be found. At or below MaxSnowTemperature, all of the flux counts as snow; below
    ''' MinRainTemperature, the flux is scaled by the thermal quality; otherwise it is 0. Events
    ''' with no temperature are dropped. Always returns True.
    ''' </summary>
    Public Function PopulateSnowPrecipitation(ByVal MinRainTemperature As Double, ByVal MaxSnowTemperature As Double, ByVal precipitationData As List(Of PrecipitationEvent), ByVal airTemperatureData As List(Of AirTemperatureRecord)) As Boolean
        _populatedSnowEventData = New List(Of PrecipitationEvent)
        For Each precipitationEvent In precipitationData
            Dim airTemperature As Nullable(Of Double) = GetAirTemperature(precipitationEvent.Time.Value, airTemperatureData)
            If airTemperature IsNot Nothing Then
                If airTemperature.Value <= MaxSnowTemperature Then
                    _populatedSnowEventData.Add(New PrecipitationEvent(precipitationEvent.Time.Value, precipitationEvent.Flux.Value))
                ElseIf airTemperature.Value < MinRainTemperature Then
                    Dim thermalQuality As Double = SnowCover.CalculateThermalQuality(airTemperature.Value, MinRainTemperature, MaxSnowTemperature)
                    Dim precipitation As Double = precipitationEvent.Flux.Value * thermalQuality
                    _populatedSnowEventData.Add(New PrecipitationEvent(precipitationEvent.Time.Value, precipitation))
                Else
                    _populatedSnowEventData.Add(New PrecipitationEvent(precipitationEvent.Time.Value, 0))
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Finds the temperature at a time from records in ascending time order. An exact match is
    ''' returned as stored, a time between records is interpolated linearly, and a time outside the
    ''' records is extrapolated from the nearest two. Returns Nothing for Nothing or empty input, or
    ''' for a single record whose time differs.
    ''' </summary>
    Private Function GetAirTemperature(ByVal timeOfPrecipitation As Double, ByVal airTemperatureData As List(Of AirTemperatureRecord)) As Nullable(Of Double)
        If airTemperatureData Is Nothing Then Return Nothing

        Dim firstIndex As Integer = 0
        Dim lastIndex As Integer = airTemperatureData.Count - 1
        ' Binary search narrows the window to at most two indices around the last record at or
        ' before the time; it depends on the ascending order.
        While lastIndex - firstIndex > 1
            Dim midIndex As Integer = (firstIndex + lastIndex) \ 2
            Dim midDate As Double = airTemperatureData.Item(midIndex).Time.Value
            If timeOfPrecipitation < midDate Then
                lastIndex = midIndex - 1
            ElseIf timeOfPrecipitation >= midDate Then
                firstIndex = midIndex
            End If
        End While

        Dim preciseIndex As Integer = -1
        ' preciseIndex becomes the last record at or before the time, or -1 when the time precedes
        ' every record in the window.
        If (lastIndex - firstIndex = 1) Then
            If airTemperatureData.Item(lastIndex).Time.Value <= timeOfPrecipitation Then
                preciseIndex = lastIndex
            ElseIf airTemperatureData.Item(firstIndex).Time.Value <= timeOfPrecipitation Then
                preciseIndex = firstIndex
            End If
        ElseIf (lastIndex = firstIndex) Then
            If airTemperatureData.Item(firstIndex).Time.Value <= timeOfPrecipitation Then
                preciseIndex = firstIndex
            End If
        End If

        If preciseIndex <> -1 AndAlso airTemperatureData.Item(preciseIndex).Time.Value = timeOfPrecipitation Then
            Return airTemperatureData.Item(preciseIndex).Temperature
        End If

        'Interpolation
        Dim prevIndex As Integer = -1
        Dim nextIndex As Integer = -1
        If preciseIndex <> -1 Then
            prevIndex = preciseIndex - 1
            nextIndex = preciseIndex + 1
            If nextIndex = airTemperatureData.Count Then
                nextIndex = -1
            End If
        End If

        If preciseIndex <> -1 AndAlso nextIndex <> -1 Then
            Dim preciseRecord As AirTemperatureRecord = airTemperatureData.Item(preciseIndex)
            Dim nextRecord As AirTemperatureRecord = airTemperatureData.Item(nextIndex)
            ' Example: records (0,-2) and (10,4) at time 5 give -2 + 0.6*5 = 1.
            Return preciseRecord.Temperature.Value + (nextRecord.Temperature.Value - preciseRecord.Temperature.Value) / (nextRecord.Time.Value - preciseRecord.Time.Value) * (timeOfPrecipitation - preciseRecord.Time.Value)
        ElseIf prevIndex <> -1 AndAlso nextIndex = -1 Then
            Dim preciseRecord As AirTemperatureRecord = airTemperatureData.Item(preciseIndex)
            Dim prevRecord As AirTemperatureRecord = airTemperatureData.Item(prevIndex)
            ' After the last record, the slope of the last two extends it: time 12 with the
            ' records above gives 4 + 0.6*2 = 5.2.
            Return preciseRecord.Temperature.Value + (preciseRecord.Temperature.Value - prevRecord.Temperature.Value) / (preciseRecord.Time.Value - prevRecord.Time.Value) * (timeOfPrecipitation - preciseRecord.Time.Value)
        ElseIf preciseIndex <> -1 AndAlso prevIndex = -1 AndAlso nextIndex = -1 Then
            Return Nothing
        ElseIf airTemperatureData.Count >= 2 Then
            ' Before the first record, the first two set the slope: time -5 gives -2 + 0.6*(-5) =
            ' -5.
            Dim firstRecord As AirTemperatureRecord = airTemperatureData.Item(0)
            Dim secondRecord As AirTemperatureRecord = airTemperatureData.Item(1)
            Return firstRecord.Temperature.Value + (secondRecord.Temperature.Value - firstRecord.Temperature.Value) / (secondRecord.Time.Value - firstRecord.Time.Value) * (timeOfPrecipitation - firstRecord.Time.Value)
        Else
            Return Nothing
        End If
    End Function

#End Region

#Region "Validation"

    ''' <summary>
    ''' Throws a translated error when the chosen method lacks its input: a constant value, a
    ''' non-null expression, at least two events, or air temperature on the climate. For the
    ''' temperature method, it also rebuilds the derived list without checking whether that
    ''' succeeded. Any other method passes.
    ''' </summary>
    Public Function Validate(ByVal climateBC As Climate.CBC) As Boolean
        If CurrentMethod = SNOW_PRECIPITATION_METHOD.Constant Then
            If ConstantSnowEvent Is Nothing Then Throw New NullReferenceException(GlobalSettings.Language.Translate("MissingConstantSnowPrecipitation"))
        ElseIf CurrentMethod = SNOW_PRECIPITATION_METHOD.Expression Then
            If SnowEventExpression Is Nothing Then Throw New NullReferenceException(GlobalSettings.Language.Translate("MissingExpressionForSnowPrecipitation"))
        ElseIf CurrentMethod = SNOW_PRECIPITATION_METHOD.Linear_Time_Data OrElse CurrentMethod = SNOW_PRECIPITATION_METHOD.Step_Time_Data Then
            If SnowEventData.Count < 2 Then Throw New Exception(GlobalSettings.Language.Translate("AtLeast2DataForSnowPrecipitation"))
        ElseIf CurrentMethod = SNOW_PRECIPITATION_METHOD.Precipitation_Air_Temperature_Based Then
            If Not climateBC.CheckAllAirTemperature Then Throw New Exception(GlobalSettings.Language.Translate("NoAirTemperatureAvailableForSnowPrecipitation"))
            PopulateSnowPrecipitation(climateBC)
        End If
        Return True
    End Function

#End Region

End Class
End Namespace
