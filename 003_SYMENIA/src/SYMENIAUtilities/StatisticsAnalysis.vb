Namespace SYMENIAUtilities
    ''' <summary>
    ''' Summary of a series of time values (MinMaxNodeInfo.GetStatisticalInfo).
    ''' </summary>
    <Serializable()>
    Public Class StatisticsData
        ''' <summary>
        ''' NaN means no value has been seen yet, so an empty series leaves both bounds as NaN.
        ''' </summary>
        Public MinValue As Double = Double.NaN
        Public MaxValue As Double = Double.NaN
    End Class

    ''' <summary>
    ''' Builds a StatisticsData from the VarValue of each TimeSerialData.
    ''' </summary>
    Public Class StatisticsAnalysis
        Private ReadOnly _values As List(Of TimeSerialData)
        Private ReadOnly _histogramIntervalCount As Integer

        ''' <summary>
        ''' The list is kept by reference, so Analyze sees any changes made to it after
        ''' construction.
        ''' </summary>
        Public Sub New(values As List(Of TimeSerialData), histogramIntervalCount As Integer)
            _values = values
            _histogramIntervalCount = histogramIntervalCount
        End Sub

        Public Function Analyze() As StatisticsData
            Dim result As New StatisticsData
            ' A single pass finds both bounds. A Nothing list throws here.
            For Each v As TimeSerialData In _values
                ' The NaN test lets the first value seed each bound. For example, values 3, 1, 4
                ' give MinValue 1 and MaxValue 4.
                If Double.IsNaN(result.MinValue) OrElse v.VarValue < result.MinValue Then result.MinValue = v.VarValue
                If Double.IsNaN(result.MaxValue) OrElse v.VarValue > result.MaxValue Then result.MaxValue = v.VarValue
            Next
            Return result
        End Function
    End Class
End Namespace
