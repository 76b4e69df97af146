Imports SYMENIA.SensorNet
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels

Namespace SYMENIAEntities
    ''' <summary>
    ''' Turns sensor service records into model entities and imports their readings.
    ''' </summary>
    Public Module SensemetricsToEntity
        ''' <summary>
        ''' Creates a remote instrument entity from sensor information
        ''' </summary>
        ''' <param name="sen">Sensormetrics sensor information</param>
        ''' <param name="key">desired key for entity</param>
        ''' <param name="epsgCode">epsgCode of position of sensor</param>
        ''' <param name="unitType">Metric or Imperial</param>
        ''' <remarks>Does not populate data; use DownloadData to get data.</remarks>
        Public Function MakeFromSensorNet(sen As SenseMetrics.Sensor, key As Integer, epsgCode As Integer,
                                          unitType As SVSFEModels.GeneralDEF.UNIT_TYPE,
                                          timeUnit As GeneralDEF.TimeUnits) As RemoteInstrument
            ' Feet per metre for imperial, 1 for metric; for example, a 10 m depth becomes 32.8084
            ' ft.
            Dim converter = If(unitType = GeneralDEF.UNIT_TYPE.IMPERIAL, 3.28084, 1)
            Dim ret As RemoteInstrument
            Dim pos As New Vec3
            Dim sensorType As String
            ' Check location
            If sen.props.Location IsNot Nothing Then
                Dim coord = sen.props.Location.coordinates
                Dim lon = coord(0)
                Dim lat = coord(1)
                ' Coordinates are longitude then latitude. With an EPSG code they are projected;
                ' otherwise longitude becomes X and latitude Y.
                Dim xy = If(epsgCode > 0, General.ProjectLatLong(lat, lon, epsgCode), New Vec2(lon, lat))
                ' Elevation is NaN when only two coordinates are given.
                pos = New Vec3(xy.X, xy.Y, If(coord.Length >= 3, coord(2) * converter, Double.NaN))
            ElseIf sen.props.Location_XYZ IsNot Nothing Then
                Dim coord = sen.props.Location_XYZ.coordinates
                pos = New Vec3(coord(0), coord(1), If(coord.Length >= 3, coord(2), Double.NaN))
                pos *= converter
            End If
            sensorType = sen.type.ToLower
            ' A piezometer needs a nonzero depth. A zero-depth piezo goes on to the position check
            ' and otherwise throws.
            If sensorType.Contains("piezo") AndAlso sen.props.Depth <> 0 Then
                ret = New Piezometer(key) With {
                    .Position = New Vector2d(pos.X, pos.Y),
                    .TopElevationTracksReference = False,
                    .TopElevation = sen.props.Collar_Elevation * converter,
                    .Length = sen.props.Depth * converter,
                    .ValueType = Piezometer.ValueTypes.HydraulicHead
                }
            ElseIf sensorType.Contains("position") Then
                ret = New PositionSensor(key)
            Else
                Throw New Exception("Unsupported sensor")
            End If
            ret.Name = sen.props.Name
            ret.TimeUnit = timeUnit
            ret.TimeSystem = RemoteInstrument.TimeSystems.Absolute
            Return ret
        End Function

        Public Class Metric
            Public Sub New(name As String, unit As String)
                Me.name = name
                Me.unit = unit
            End Sub
            Public name As String
            Public unit As String
        End Class

        ''' <summary>
        ''' Downloads data from sensor; works only for supported types
        ''' </summary>
        ''' <returns>True if successful; false if sensor type is not supported</returns>
        Public Async Function DownloadData(ent As RemoteInstrument, sen As SenseMetrics.Sensor,
                                           net As SenseMetrics,
                                           epsgCode As Integer, unitType As GeneralDEF.UNIT_TYPE, startDate As Date, endDate As Date) As Task(Of Boolean)
            ' Any unit type other than metric asks the service for feet.
            Dim unitName = If(unitType = GeneralDEF.UNIT_TYPE.METRIC, "m", "ft")
            Dim metrics() As Metric
            ' Metric order sets the array index of each value: 0 = X or longitude, 1 = Y or
            ' latitude, 2 = elevation.
            If TypeOf (ent) Is Piezometer Then
                metrics = {New Metric("el_water", unitName)}
            ElseIf sen.type.Contains("SPIDER") Then
                metrics = {New Metric("lon", "deg"), New Metric("lat", "deg"), New Metric("el", unitName)}
            ElseIf sen.type.Contains("PRISM") OrElse sen.type.Contains("ENH") Then
                metrics = {New Metric("e", unitName), New Metric("n", unitName), New Metric("el", unitName)}
            Else
                Return False
            End If
            ' Every metric's readings go into one flat list and are regrouped by time below.
            Dim data As New List(Of (time As Double, Measurement As Double))
            ' Gets all the metric values for this sensor
            For i = 0 To metrics.Length - 1
                Dim m = metrics(i)
                For Each result As SenseMetrics.SensorDataResult In Await net.GetData(sen.id, m.name, m.unit, startDate, endDate)
                    For Each kvp In result.data
                        ' Entries without a timestamp are dropped.
                        If Not String.IsNullOrEmpty(kvp.Key) Then
                            ' OLE Automation date is time
                            Dim t As Double = Convert.ToDateTime(kvp.Key).ToOADate
                            Dim v As Double = CType(kvp.Value, Double)
                            ' x, y, or z value
                            data.Add((t, v))
                        End If
                    Next
                Next
            Next
            ' This will be our measurement into the entity
            ' Group the measurements by time, so each metric for
            ' a given time is in the array
            Dim xyzValues = data.GroupBy(Function(d) d.time).Select(Function(dg) (dg.Key, dg.Select(Function(foo) foo.Measurement).ToArray))

            ' Add data to entity if it doesn't exist
            Dim existing = ent.GetExistingTimes()
            ' Groups keep the order in which each time first appeared, and values within a group
            ' keep metric order. For example, time t gives {lon, lat, el}. Groups are added in
            ' reverse, so the first-seen time becomes the last sample.
            For Each val As (Double, Double()) In xyzValues.Reverse
                ' Times already stored are skipped, so an overlapping date range adds no
                ' duplicates.
                If Not existing.Contains(val.Item1) Then
                    If TypeOf (ent) Is Piezometer Then
                        ' A piezometer uses only its single metric.
                        Dim value = val.Item2.First
                        ' Readings at or below -1000 are not added.
                        If value > -1000 Then
                            CType(ent, Piezometer).AddSample(val.Item1, value)
                        End If
                    ElseIf TypeOf (ent) Is PositionSensor Then
                        ' A time missing any metric would shift the indices, so it is skipped.
                        If val.Item2.Length >= metrics.Length Then
                            Dim v As Vec2 = New Vec2(val.Item2(0), val.Item2(1))
                            ' May get lat/lon, in which case we need to project it
                            If epsgCode > 0 AndAlso metrics(0).unit = "deg" AndAlso metrics(1).unit = "deg" Then
                                v = General.ProjectLatLong(v.Y, v.X, epsgCode)
                            End If
                            CType(ent, PositionSensor).AddSample(val.Item1, New Vec3(v.X, v.Y, val.Item2(2)))
                        End If
                    End If
                End If
            Next
            ' True even when no new samples were added.
            Return True
        End Function
    End Module
End Namespace
