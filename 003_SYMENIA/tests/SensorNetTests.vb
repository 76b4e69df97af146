Imports Newtonsoft.Json.Linq
Imports Xunit
Imports SYMENIA.SensorNet
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels

''' <summary>
''' Each test starts a local sensor service inside Using, so it is stopped and disposed at the end,
''' and talks to it through SenseMetrics. Task results are awaited with Wait or Result.
''' </summary>
Public Class SensorNetTests

    <Fact>
    Public Sub ReadsSensorsAndATimeSeriesFromTheServiceIntoAPiezometer()
        Using service As New SensorService.SensorServiceStandIn()
            ' The key the client is built with maps to the user name that Authenticate returns.
            service.Users("key-1") = "alice"
            service.Sensors.Add(JObject.Parse("{id:'S1',device:'D1',type:'VW_PIEZO',props:{Name:'PZ-1',Depth:12.0,Collar_Elevation:100.0,Location_XYZ:{type:'Point',coordinates:[5.0,7.0,100.0]}}}"))
            service.AddReading("S1", "el_water", New Date(2024, 1, 1), 95.5)
            service.AddReading("S1", "el_water", New Date(2024, 1, 2), 95.0)
            ' This third reading lies outside the range DownloadData requests below, so it must
            ' not reach the piezometer.
            service.AddReading("S1", "el_water", New Date(2024, 3, 1), 90.0)
            service.Start()
            ' This test reaches the service through these environment variables, while the other
            ' tests set Host and Port on the client itself.
            Environment.SetEnvironmentVariable("SENSORNET_HOST", service.Host)
            Environment.SetEnvironmentVariable("SENSORNET_PORT", service.Port.ToString())

            Using net As New SenseMetrics("key-1")
                net.Connect().Wait()
                Assert.Equal("alice", net.Authenticate().Result)
                Dim sensors = net.GetSensors().Result
                Assert.Single(sensors)

                ' A VW_PIEZO sensor becomes a Piezometer whose Length is taken from Depth, 12 in
                ' metric units.
                Dim ent = SensemetricsToEntity.MakeFromSensorNet(sensors(0), 1, 0, GeneralDEF.UNIT_TYPE.METRIC, GeneralDEF.TimeUnits.Days)
                Dim piezo = Assert.IsType(Of Piezometer)(ent)
                Assert.Equal(12.0, piezo.Length)
                Assert.True(SensemetricsToEntity.DownloadData(ent, sensors(0), net, 0, GeneralDEF.UNIT_TYPE.METRIC, New Date(2024, 1, 1), New Date(2024, 1, 31)).Result)
                ' Sorting makes the check independent of the order in which the two samples
                ' arrive.
                Assert.Equal({95.5, 95.0}, piezo.Samples.Select(Function(s) s.value).OrderByDescending(Function(v) v))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AWrongApiKeyIsRefusedWithTheServiceError()
        Using service As New SensorService.SensorServiceStandIn()
            service.Start()
            Using net As New SenseMetrics("bad") With {.Host = service.Host, .Port = service.Port}
                net.Connect().Wait()
                ' Authenticate().Wait wraps the service's refusal in an AggregateException, and
                ' its inner exception carries code 401.
                Dim ex = Assert.Throws(Of AggregateException)(Sub() net.Authenticate().Wait())
                Assert.Equal(401, DirectCast(ex.InnerException, SenseMetrics.ResponseErrorException).code)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ASessionOfTwentyRequestsIsAnsweredThroughout()
        Using service As New SensorService.SensorServiceStandIn()
            service.Users("key-1") = "alice"
            service.AddReading("S1", "el_water", New Date(2024, 1, 1), 95.5)
            service.Start()
            Using net As New SenseMetrics("key-1") With {.Host = service.Host, .Port = service.Port}
                net.Connect().Wait()
                Assert.Equal("alice", net.Authenticate().Result)
                ' Authenticate is the first request, so the 19 data requests of this loop bring
                ' the session to 20. Each waits at most 10 s and reports its number if unanswered.
                For i As Integer = 2 To 20
                    Dim data = net.GetData("S1", "el_water", "m", New Date(2024, 1, 1), New Date(2024, 1, 31))
                    Assert.True(data.Wait(10000), "request " & i & " unanswered")
                    Assert.Equal("S1", data.Result.Single().sensorId)
                Next
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AnImperialPiezometerWithALongitudeLatitudeLocationKeepsItsDegrees()
        ' This sensor gives Location with two coordinates instead of Location_XYZ, and they pass
        ' through as X and Y unchanged.
        Dim sen = JObject.Parse("{id:'S2',device:'D2',type:'VW_PIEZO',props:{Name:'PZ-2',Depth:10.0,Collar_Elevation:100.0,Location:{type:'Point',coordinates:[-120.5,49.25]}}}").ToObject(Of SenseMetrics.Sensor)()
        Dim piezo = Assert.IsType(Of Piezometer)(SensemetricsToEntity.MakeFromSensorNet(sen, 2, 0, GeneralDEF.UNIT_TYPE.IMPERIAL, GeneralDEF.TimeUnits.Days))
        Assert.Equal(-120.5, piezo.Position.X, 9)
        Assert.Equal(49.25, piezo.Position.Y, 9)
        ' In imperial units, Depth 10 becomes 10 × 3.28084 = 32.8084.
        Assert.Equal(32.8084, piezo.Length, 6)
    End Sub

    <Fact>
    Public Sub ASensorNameWithAQuoteAndABackslashComesBackWhole()
        Using service As New SensorService.SensorServiceStandIn()
            service.Users("key-1") = "alice"
            ' The name holds quotes, a backslash and braces. It is built through JObject so that
            ' the service sends it as JSON with escapes, and the client must undo them.
            service.Sensors.Add(New JObject(New JProperty("id", "S1"), New JProperty("props", New JObject(New JProperty("Name", "PZ ""1"" at 2"" C:\{A}")))))
            service.Start()
            Using net As New SenseMetrics("key-1") With {.Host = service.Host, .Port = service.Port}
                net.Connect().Wait()
                Assert.Equal("alice", net.Authenticate().Result)
                Dim sensors = net.GetSensors()
                Assert.True(sensors.Wait(10000), "the sensor list never arrives")
                Assert.Equal("PZ ""1"" at 2"" C:\{A}", sensors.Result.Single().props.Name)
            End Using
        End Using
    End Sub

End Class
