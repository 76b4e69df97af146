Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels


Namespace SYMENIAUtilities.algo
    Public Class DataInterpolation

        ''' <summary>
        ''' Create the daily changing pattern of relative humidity based on a sequence of selected weather data.
        ''' </summary>
        ''' <param name="dataColleciton"> A collection of key and value-paired data for interpolation.</param>
        ''' <param name="timeAtDailyMaxValue"> the time at which the daily maximum value occurs.</param>
        ''' <param name="timeAtDailyMinValue"> the time at which the daily minimum value occurs.</param>
        ''' <param name="x_values"> Key values of the interpolated data.</param>
        ''' <param name="y_values"> Variable values of the interpolated data. </param>
        Public Shared Sub InterpolateDailyPatternTempOrHumidity(ByVal dataColleciton As IList(Of TimeSerialData), ByVal timeAtDailyMaxValue As Single, ByVal timeAtDailyMinValue As Single, ByVal x_values As ArrayList, ByVal y_values As ArrayList, Optional nPts As Integer = 0)
            If dataColleciton Is Nothing Then
                Throw New ArgumentNullException("dataColleciton", "The dataColleciton cannot be Null or empty to interpolate daily changing pattern of relative humidity.")
            ElseIf dataColleciton.Count = 0 Then
                Throw New ArgumentException("The dataColleciton cannot be Null or empty to interpolate daily changing pattern of relative humidity.", "dataColleciton")
            End If

            If x_values Is Nothing Then x_values = New ArrayList
            If y_values Is Nothing Then y_values = New ArrayList


            ' Results are appended, so existing entries in x_values and y_values stay.
            Dim newCollection = DataInterpolation.InterpolateDailyPatternData(dataColleciton, timeAtDailyMaxValue, timeAtDailyMinValue, nPts)
            For Each item In newCollection
                x_values.Add(item.KeyValue)
                y_values.Add(item.VarValue)
            Next
        End Sub

        ''' <summary>
        ''' Create the daily changing pattern of relative humidity based on a sequence of selected weather data.
        ''' </summary>
        ''' <param name="dataColleciton"> A collection of key and value-paired data for interpolation.</param>
        ''' <param name="timeAtDailyMaxValue"> the time at which the daily maximum value occurs.</param>
        ''' <param name="timeAtDailyMinValue"> the time at which the daily minimum value occurs.</param>
        ''' <returns> Collection of data after interpolation </returns>
        Public Shared Function InterpolateDailyPatternData(ByVal dataColleciton As IList(Of TimeSerialData), ByVal timeAtDailyMaxValue As Single, ByVal timeAtDailyMinValue As Single, Optional nPts As Integer = 0) As IList(Of TimeSerialData)
            ' An empty collection is rejected like Nothing because the first and last entries are
            ' read below.
            If dataColleciton Is Nothing Then
                Throw New ArgumentNullException("dataColleciton", "The dataColleciton cannot be Null or empty to interpolate daily changing pattern of relative humidity.")
            ElseIf dataColleciton.Count = 0 Then
                Throw New ArgumentException("The dataColleciton cannot be Null or empty to interpolate daily changing pattern of relative humidity.", "dataColleciton")
            End If

            Dim lReturnList As New List(Of TimeSerialData)
            Dim currentData As TimeSerialData
            Dim nextData As TimeSerialData
            Dim preData As TimeSerialData
            Dim averageValue As Single
            Dim fMean_max As Single
            Dim fMean_min As Single
            Dim fAmp_min As Single
            Dim fAmp_avg As Single
            Dim fAmp_max As Single
            Dim nPoints As Integer = 24
            Dim nOut As Integer = If(nPts > 0, nPts, nPoints)

            Dim mall As New List(Of TimeSerialData)
            Dim currentKey As Double = dataColleciton(0).KeyValue
            Dim item As TimeSerialData
            ' The first entry is kept as given. Later entries come from interpolation at each
            ' stepped key.
            mall.Add(dataColleciton(0))
            ' Steps by 1 from the first key, and each step becomes one block of nOut outputs (24 by default).
            ' Keys 0 to 3 give 4 entries and 96 points.
            Do While currentKey < dataColleciton(dataColleciton.Count - 1).KeyValue
                currentKey = currentKey + 1 ' 1-hour interval
                item = New TimeSerialData()

                item = LinearInterpolation.LinearInterListTimeSerialData(currentKey, dataColleciton)
                mall.Add(item)
            Loop

            ' At the first and last entries the missing neighbour is the entry itself, so the edge
            ' segments use that day's own maximum and minimum.
            For PointIndx As Integer = 0 To mall.Count - 1
                currentData = mall(PointIndx)
                If PointIndx < mall.Count - 1 Then
                    nextData = mall(PointIndx + 1)
                Else
                    nextData = currentData
                End If

                If PointIndx > 0 Then
                    preData = mall(PointIndx - 1)
                Else
                    preData = currentData
                End If

                'calculate average, mean_max, mean_min, amp_max, amp_min
                averageValue = (currentData.MaxValue + currentData.MinValue) / 2 'daily average
                fAmp_avg = (currentData.MaxValue - currentData.MinValue) / 2

                ' Each day's extremes are joined to its neighbours' extremes. The segment before
                ' the first extreme starts at the previous day's opposite extreme, and the segment
                ' after the second ends at the next day's. Example with tMax = 6, tMin = 15, max
                ' 80, min 40: at i = 10 the middle segment gives 60 + 20 * cos(4π/9) ≈ 63.5.
                If timeAtDailyMaxValue < timeAtDailyMinValue Then
                    fMean_max = (currentData.MaxValue + preData.MinValue) / 2  ' at time 0
                    fMean_min = (currentData.MinValue + nextData.MaxValue) / 2  'at oine
                    fAmp_min = (currentData.MaxValue - preData.MinValue) / 2
                    fAmp_max = (nextData.MaxValue - currentData.MinValue) / 2
                Else
                    fMean_max = (currentData.MinValue + preData.MaxValue) / 2  ' at time 0
                    fMean_min = (currentData.MaxValue + nextData.MinValue) / 2  'at oine
                    fAmp_min = (preData.MaxValue - currentData.MinValue) / 2
                    fAmp_max = (currentData.MaxValue - nextData.MinValue) / 2
                End If


                For iPt As Integer = 0 To nOut - 1
                    Dim i As Single = CSng(iPt * nPoints / nOut)
                    'calculation of interpolating data at each time interval
                    Dim newData As New TimeSerialData
                    lReturnList.Add(newData)

                    ' Outputs are key + i/24 for evenly spaced hours i (0/24 through 23/24 by default), and i is the hour compared
                    ' against the max and min times.
                    newData.KeyValue = currentData.KeyValue + iPt / nOut

                    Dim fMean, fAmp, fContribution As Single
                    Dim phase_t0 As Single

                    If timeAtDailyMaxValue < timeAtDailyMinValue Then    ' for the case that temp by 19, relative humidity by 13
                        If i <= timeAtDailyMaxValue Then
                            fMean = fMean_max
                            fAmp = fAmp_min
                            ' This divisor is negative because it spans from the previous day's
                            ' minimum hour (tMin - 24) to tMax. The sign does not matter since
                            ' cosine is even.
                            fContribution = 1 / (timeAtDailyMinValue - nPoints - timeAtDailyMaxValue)
                            phase_t0 = timeAtDailyMaxValue
                        ElseIf (i > timeAtDailyMaxValue) AndAlso (i <= timeAtDailyMinValue) Then
                            fMean = averageValue
                            fAmp = fAmp_avg
                            fContribution = 1 / (timeAtDailyMinValue - timeAtDailyMaxValue)
                            phase_t0 = timeAtDailyMaxValue

                        Else
                            fMean = fMean_min
                            fAmp = fAmp_max
                            fContribution = 1 / (timeAtDailyMinValue - nPoints - timeAtDailyMaxValue)
                            phase_t0 = nPoints + timeAtDailyMaxValue
                        End If
                    Else
                        ' Here the minimum comes first. The early segment falls from the previous
                        ' day's maximum at tMax - 24 to today's minimum at tMin. The late segment
                        ' falls from today's maximum to the next day's minimum at 24 + tMin.
                        If i <= timeAtDailyMinValue Then
                            fMean = fMean_max
                            fAmp = fAmp_min
                            fContribution = 1 / (nPoints + timeAtDailyMinValue - timeAtDailyMaxValue)
                            phase_t0 = timeAtDailyMaxValue - nPoints
                        ElseIf (i > timeAtDailyMinValue) AndAlso (i <= timeAtDailyMaxValue) Then
                            fMean = averageValue
                            fAmp = fAmp_avg
                            fContribution = 1 / (timeAtDailyMaxValue - timeAtDailyMinValue)
                            phase_t0 = timeAtDailyMaxValue

                        Else
                            fMean = fMean_min
                            fAmp = fAmp_max
                            fContribution = 1 / (nPoints + timeAtDailyMinValue - timeAtDailyMaxValue)
                            phase_t0 = timeAtDailyMaxValue
                        End If
                    End If

                    ' Each segment is half a cosine wave. At i = phase_t0 the value is fMean +
                    ' fAmp, and half a period later it is fMean - fAmp, so neighbouring segments
                    ' meet exactly at the daily maximum and minimum without jumps.
                    newData.VarValue =
                        fMean + fAmp * CSng(Math.Cos(fContribution * 3.141592653589793 * (i - phase_t0)))

                Next
            Next

            Return lReturnList

        End Function


    End Class
End Namespace
