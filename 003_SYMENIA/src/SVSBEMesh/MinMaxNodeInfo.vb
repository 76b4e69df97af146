' Holds one node's time series for a variable together with its number and coordinates, and
' derives summary statistics from that series when they are first requested. Values arrive through
' a constructor or AddNodeValue, which clears the cached statistics so that GetStatisticalInfo
' analyses the series again on its next call. GetFrameNodeInfo returns a new instance holding only
' the values inside a time range. Sorting goes through CompareTo, which delegates to the shared
' CustomizedComparison, set by default to compare Y coordinates.
Imports System.Collections.Generic

Namespace SVSBEMesh
    <Serializable, System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1036")>
    Public Class MinMaxNodeInfo
        Implements IComparable(Of MinMaxNodeInfo)
        Private coordinateX As Single
        Private coordinateY As Single
        Private coordinateZ As Single
        ''' <summary>
        ''' Nullable, so an instance from the parameterless constructor has no number, and
        ''' GetFrameNodeInfo's .Value then throws InvalidOperationException.
        ''' </summary>
        Private _nodeNum As Integer?
        Private nodeValues As List(Of SYMENIA.SYMENIAUtilities.TimeSerialData)

        ''' <summary>
        ''' Valid only while hasCalculatedStat is True, and every added value clears that flag.
        ''' </summary>
        Private statisticalSummary As SYMENIA.SYMENIAUtilities.StatisticsData
        Private histogramIntervalCount As Integer
        Private hasCalculatedStat As Boolean = False
        Private lastAddedFrameTime As Double = -1

        ''' <summary>
        ''' Shared by all instances, so changing it changes every sort of MinMaxNodeInfo in the
        ''' process.
        ''' </summary>
        Public Shared CustomizedComparison As ComparisionDelegate = AddressOf ComparisonByCoordinateY

        Public Delegate Function ComparisionDelegate(this As MinMaxNodeInfo, other As MinMaxNodeInfo) As Integer
        ''' <summary>
        ''' Leaves nodeValues and NodeNumber as Nothing, so the list-based members and
        ''' GetFrameNodeInfo need one of the other constructors.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(nodeNum As Integer, yCoord As Single)
            Me.NodeNumber = nodeNum
            coordinateX = 0.0F
            coordinateY = yCoord
            coordinateZ = 0.0F
            nodeValues = New List(Of SYMENIA.SYMENIAUtilities.TimeSerialData)()
        End Sub

        ''' <summary>
        ''' The first value is added before histogramIntervalCount is set, which works because
        ''' statistics are computed only on demand.
        ''' </summary>
        Public Sub New(nodeNum As Integer, yValue As Single, varNodeValue As SYMENIA.SYMENIAUtilities.TimeSerialData, histoIntervalCount As Integer)
            Me.NodeNumber = nodeNum
            coordinateX = 0.0F
            coordinateY = yValue
            coordinateZ = 0.0F
            nodeValues = New List(Of SYMENIA.SYMENIAUtilities.TimeSerialData)()
            Me.AddNodeValue(varNodeValue)
            Me.histogramIntervalCount = histoIntervalCount
        End Sub

        ''' <summary>
        ''' Returns the live list, so adding to it directly bypasses AddNodeValue and the cached
        ''' statistics stay as they were.
        ''' </summary>
        Public Function GetNodeValues() As List(Of SYMENIA.SYMENIAUtilities.TimeSerialData)
            Return nodeValues
        End Function

        Public Function GetFrameNodeInfo(frameStartTime As Double) As MinMaxNodeInfo
            Return GetFrameNodeInfo(frameStartTime, Double.MaxValue)
        End Function

        ''' <summary>
        ''' Both bounds are inclusive; for example, values at times 0, 5 and 10 with a range of 5 to
        ''' 10 keep 5 and 10. The copy has the same number and Y, with X and Z at 0.
        ''' </summary>
        Public Function GetFrameNodeInfo(frameStartTime As Double, frameEndTime As Double) As MinMaxNodeInfo
            Dim selNodeValues = New List(Of SYMENIA.SYMENIAUtilities.TimeSerialData)()
            For Each nodeData As SYMENIA.SYMENIAUtilities.TimeSerialData In nodeValues
                If nodeData.KeyValue >= frameStartTime AndAlso nodeData.KeyValue <= frameEndTime Then selNodeValues.Add(nodeData)
            Next

            Dim frameNodeInfo = New MinMaxNodeInfo(NodeNumber.Value, NodeCoordinateY)
            frameNodeInfo.AddNodeValueRange(selNodeValues)
            frameNodeInfo.hasCalculatedStat = False
            Return frameNodeInfo
        End Function

        ''' <summary>
        ''' The analysis runs at most once between changes, and repeated calls return the same
        ''' summary object.
        ''' </summary>
        Public Function GetStatisticalInfo() As SYMENIA.SYMENIAUtilities.StatisticsData
            If hasCalculatedStat Then Return statisticalSummary
            Dim statAnalysis = New SYMENIA.SYMENIAUtilities.StatisticsAnalysis(nodeValues, histogramIntervalCount)
            statisticalSummary = statAnalysis.Analyze()
            hasCalculatedStat = True
            Return statisticalSummary
        End Function

        Public Sub AddNodeValue(varTimeData As SYMENIA.SYMENIAUtilities.TimeSerialData)
            Dim currentFrameTime As Double = varTimeData.KeyValue
            If currentFrameTime <> lastAddedFrameTime Then lastAddedFrameTime = currentFrameTime
            nodeValues.Add(varTimeData)
            hasCalculatedStat = False
        End Sub

        Public Property NodeNumber As Integer?
            Get
                Return _nodeNum
            End Get

            Set(value As Integer?)
                _nodeNum = value
            End Set
        End Property

        Public Property NodeCoordinateX As Single
            Get
                Return coordinateX
            End Get

            Set(value As Single)
                coordinateX = value
            End Set
        End Property

        Public Property NodeCoordinateY As Single
            Get
                Return coordinateY
            End Get

            Set(value As Single)
                coordinateY = value
            End Set
        End Property

        Public Property NodeCoordinateZ As Single
            Get
                Return coordinateZ
            End Get

            Set(value As Single)
                coordinateZ = value
            End Set
        End Property

        Public Function isEmpty() As Boolean
            Return nodeValues.Count = 0
        End Function

        ''' <summary>
        ''' Does not clear the cached statistics; its only caller is GetFrameNodeInfo on a fresh
        ''' copy, where the flag is already False.
        ''' </summary>
        Private Sub AddNodeValueRange(varNodeValues As List(Of SYMENIA.SYMENIAUtilities.TimeSerialData))
            nodeValues.AddRange(varNodeValues)
        End Sub

        ''' <summary>
        ''' Compare current node info's coordinate with the other one
        ''' </summary>
        ''' <param name="other">Another node info</param>
        ''' <returns>
        ''' An integer that indicates the relationship between the coordinate of the current 
        ''' and of the other object:
        ''' less than 0 - if the current object is before other object;
        ''' 0 - if the current object is in the same position;
        ''' larger than 0 - if the current object is after other object.
        ''' </returns>
        Public Function CompareTo(other As MinMaxNodeInfo) As Integer Implements IComparable(Of MinMaxNodeInfo).CompareTo
            ' When the shared delegate is Nothing, every pair compares as equal.
            If CustomizedComparison IsNot Nothing Then Return CustomizedComparison(Me, other)
            Return 0
        End Function


        Public Shared Function ComparisonByCoordinateY(this As MinMaxNodeInfo, other As MinMaxNodeInfo) As Integer
            ' Single.CompareTo puts NaN before every number, so nodes with a NaN Y sort first.
            Return this.coordinateY.CompareTo(other.coordinateY)
        End Function

        Public Shared Function ComparisonByCoordinateX(this As MinMaxNodeInfo, other As MinMaxNodeInfo) As Integer
            Return this.coordinateX.CompareTo(other.coordinateX)
        End Function

        Public Shared Function ComparisonByCoordinateZ(this As MinMaxNodeInfo, other As MinMaxNodeInfo) As Integer
            Return this.coordinateZ.CompareTo(other.coordinateZ)
        End Function
    End Class
End Namespace
