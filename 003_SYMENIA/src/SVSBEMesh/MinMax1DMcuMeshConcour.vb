' Builds and queries per-node time histories of one selected result variable across all
' finite-element states and zones of the model. LoadData walks every state and zone and works out
' each zone's frame time, which is the transient time or the stage number. It records node
' elevations from the first state and feeds the selected variable's values into varNodeInfoMap
' through AddVariableValue; CalculateStatistics then fills the global value and Y ranges. The
' query methods reach the data through GetMinMaxNodeInfoList, which reloads when the selected
' variable has no entry. They read the selStartTime/selEndTime window, which the constructor sets
' to the first and last recorded frame times.
Imports System.Collections.Generic
Imports System.Linq
Imports SYMENIA.SYMENIAEntities

Namespace SVSBEMesh
    Public Class MinMax1DMcuMeshConcour
        Inherits SVSBEMesh.MinMax1DContour

        Private _objSYMENIAModel As Model.LanroRenModel = Nothing

        Public Sub New(objSYMENIAModel As Model.LanroRenModel)
            MyBase.New(objSYMENIAModel)

            _objSYMENIAModel = objSYMENIAModel
            ' The names come from the boundary-element mesh source, and LoadData pairs each name's
            ' index with the same column of zone.Datum, so this order must match the data columns.
            Me.variableNames = New List(Of String)()

            For Each varName As String In objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNames
                Me.variableNames.Add(varName)
            Next

            ' Must run before LoadData, because LoadData loads only the variable selected at that
            ' moment.
            Me.SetDefaultVarName(objSYMENIAModel.svFEModelDataSource)

            LoadData()
            ' The window starts as the first and last frame times in the order LoadData recorded
            ' them; if no frame was recorded, indexing the empty list throws.
            Me.selStartTime = availFrameTime(0)
            Me.selEndTime = availFrameTime(availFrameTime.Count - 1)
        End Sub

        Protected Overrides Sub LoadData()
            ' Each variable is loaded once, and a map entry (even an empty list) marks it as done.
            If varNodeInfoMap.ContainsKey(Me.SelectedVarName) Then Return

            ' treat elevation as a variable
            Dim firstFE As Boolean = True
            ' Falls back to column 0, the plain elevation column, when no 'ym' column exists.
            Dim elevationVarsIndex As Integer = Me.GetIndexOfDeformedY()
            ' Only the first state fills the initial node coordinate table; firstFE is cleared
            ' after all of a state's zones are processed.
            For Each feaState As AcuMeshFEAState In _objSYMENIAModel.svFEModelDataSource.FEAStates
                For Each zoneN As ZoneNode In feaState.Collection
                    Dim zone As SYMENIA.CalroTec.Geometry.Zoned = zoneN.Zone
                    ' VB keeps the value of a loop-body local that has no initializer between
                    ' iterations, so a non-transient zone with StageNumber -1 reuses the previous
                    ' zone's frame time (0 for the very first zone).
                    Dim frameTime As Single

                    ' check if we have a transient run
                    If _objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                        If zone.HasTimeIndex Then
                            frameTime = CSng(zone.CurrentTime)
                        Else
                            Throw New System.Exception("Invalid data found: no time value in " & zone.FullTitle)
                        End If
                    Else
                        If zone.StageNumber <> -1 Then
                            frameTime = CSng(zone.StageNumber)
                        End If
                    End If

                    ' Frame times keep first-seen order with repeats dropped; for example, states
                    ' at 0, 5, 5 and 10 give {0, 5, 10}.
                    If Not availFrameTime.Contains(frameTime) Then
                        availFrameTime.Add(frameTime)
                    End If

                    For iNode = 0 To zone.NodeCount - 1
                        ' With large strain the deformed 'ym' column replaces column 0, so each
                        ' frame uses the node's moved position.
                        Dim elevation As Single = CSng(zone.Datum(iNode, 0))
                        If HasLargeStrain Then elevation = CSng(zone.Datum(iNode, elevationVarsIndex))

                        ' Node numbers are 1-based positions within a zone, so nodes at the same
                        ' position in different zones share one number and one MinMaxNodeInfo.
                        Dim nodeNum As Integer = iNode + 1
                        ' Rounding to 3 decimals gives GetSelectedNode a fixed undeformed
                        ' elevation to compare against, and ContainsKey keeps the first zone's
                        ' value for a repeated number.
                        If firstFE AndAlso Not intialNodeCoordTable.ContainsKey(nodeNum) Then
                            intialNodeCoordTable.Add(nodeNum, CSng(Math.Round(elevation, 3)))
                        End If
                        ' Every column is read, but only the one named SelectedVarName is stored.
                        For d = 0 To _objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNames.Count - 1 ' includes VarName and YDeformed
                            Dim varName As String = variableNames(d)
                            Dim varValue As Double = zone.Datum(iNode, d)

                            If varName = Me.SelectedVarName Then AddVariableValue(varName, nodeNum, elevation, varValue, frameTime)
                        Next
                    Next
                Next
                firstFE = False
            Next
            ' Guarantees an entry even when nothing matched, so GetMinMaxNodeInfoList won't call
            ' LoadData again and its lookup always succeeds.
            If Not varNodeInfoMap.ContainsKey(Me.SelectedVarName) Then
                varNodeInfoMap.Add(Me.SelectedVarName, New List(Of MinMaxNodeInfo))
            End If
            ' Runs after loading because it reads the statistics of the node infos that were just
            ' filled.
            Me.CalculateStatistics()
        End Sub

        ''' <summary>
        ''' Compares node nodeIdx with nodes nodeIdx-1 and nodeIdx-2 in one column. If its relative
        ''' change from nodeIdx-1 exceeds 50%, the value is overwritten in the zone data with a
        ''' linear extrapolation against elevation. Example: values 8 and 10 at elevations 1 and 2,
        ''' and a checked value of 30 at elevation 3, give |30-10|/30 ≈ 0.67, so 10 +
        ''' (10-8)/(2-1)*(3-2) = 12 is written and returned. Otherwise the function returns 0.
        ''' </summary>
        Private Function RemoveAbnormalVarValue(nodeIdx As Integer, varIdx As Integer, elevIdx As Integer, soilZone As SYMENIA.CalroTec.Geometry.Zoned) As Double
            ' Nodes 0, 1 and the last node are skipped because two lower neighbours are needed;
            ' Exit Function then returns 0.
            If nodeIdx <= 1 OrElse nodeIdx >= soilZone.NodeCount - 1 Then Exit Function

            Dim priorVarVal As Double = soilZone.Datum(nodeIdx - 1, varIdx)
            Dim checkVarVal As Double = soilZone.Datum(nodeIdx, varIdx)
            Dim nextVarVal As Double = soilZone.Datum(nodeIdx - 2, varIdx)
            Dim fixedVarVal As Double

            Dim priorElevVal As Double = soilZone.Datum(nodeIdx - 1, elevIdx)
            Dim checkElevVal As Double = soilZone.Datum(nodeIdx, elevIdx)
            Dim nextElevVal As Double = soilZone.Datum(nodeIdx - 2, elevIdx)

            ' A zero checked value or a zero prior elevation is left untouched and the function
            ' returns 0.
            If checkVarVal = 0 OrElse priorElevVal = 0 Then Exit Function ' found corrupted data

            Dim growthRate As Double = 0.0
            If checkVarVal <> 0 Then
                growthRate = Math.Abs(((checkVarVal - priorVarVal) / checkVarVal))
            Else
                growthRate = Math.Abs(((checkVarVal - priorVarVal) / priorVarVal))
            End If

            ' arbitary set threshold -- 50%
            If growthRate > 0.5 Then ' do linear approx.
                fixedVarVal = priorVarVal + (priorVarVal - nextVarVal) / (priorElevVal - nextElevVal) * (checkElevVal - priorElevVal)
                soilZone.Datum(nodeIdx, varIdx) = fixedVarVal
                Return fixedVarVal
            End If
        End Function

        ''' <summary>
        ''' Every query goes through here, and LoadData always leaves an entry for the selected
        ''' variable, so the indexer below finds one.
        ''' </summary>
        Private Function GetMinMaxNodeInfoList() As List(Of MinMaxNodeInfo)
            If Not varNodeInfoMap.ContainsKey(Me.SelectedVarName) Then
                ' Try to load the data 
                Me.LoadData()
            End If
            Return varNodeInfoMap(Me.SelectedVarName)
        End Function

        Private Function GetIndexOfDeformedY() As Integer
            For iCol = 0 To _objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNames.Count - 1
                If variableNames(iCol).ToLower() = "ym" Then Return iCol
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Matches against the undeformed first-state elevations, and the first key in dictionary
        ''' order within tolerance wins; for example, with a tolerance of 0.01 a selection of 4.995
        ''' finds a node at 5.0.
        ''' </summary>
        Private Function GetSelectedNode() As Integer
            For Each nodeNumber As Integer In intialNodeCoordTable.Keys
                Dim nodeCoordVal = intialNodeCoordTable(nodeNumber)
                If Math.Abs(Me.SelectedElevation - nodeCoordVal) <= ELEV_ERR_TOLERENCE Then Return nodeNumber
            Next
            Throw New InvalidOperationException("The selected elevation is out of model domain")
        End Function

        ''' <summary>
        ''' Under large strain a node's stored Y is only the elevation of its first value, so the
        ''' node is found by number from the undeformed table; otherwise its stored Y is compared
        ''' directly.
        ''' </summary>
        Private Function GetAppliedNodeInfo() As MinMaxNodeInfo
            Dim nodeInfoList As List(Of MinMaxNodeInfo) = Me.GetMinMaxNodeInfoList()
            For Each nodeInfo As MinMaxNodeInfo In nodeInfoList
                If Me.HasLargeStrain Then
                    If nodeInfo.NodeNumber = Me.GetSelectedNode() Then Return nodeInfo
                Else
                    If Math.Abs(nodeInfo.NodeCoordinateY - Me.SelectedElevation) <= Me.ELEV_ERR_TOLERENCE Then Return nodeInfo
                End If
            Next
            Throw New InvalidOperationException("The selected elevation is out of model domain")
        End Function

        ''' <summary>
        ''' Appends to the caller's lists without clearing them. Each node contributes its min and
        ''' max over values whose time lies in the inclusive window; a node with no value in the
        ''' window still holds its Double sentinels and is left out.
        ''' </summary>
        Public Sub CalculateNodeVarMinMax(nodeMinVarList As List(Of Double), nodeMinElevList As List(Of Double), nodeMaxValList As List(Of Double), nodeMaxElevList As List(Of Double))
            ' Retrieve the time serial data from a selected node at a selected elevation for all time frames
            Dim nodeInfoList As List(Of MinMaxNodeInfo) = Me.GetMinMaxNodeInfoList()

            Dim nodeMinList As New List(Of SYMENIA.SYMENIAUtilities.TimeSerialData)
            Dim nodeMaxList As New List(Of SYMENIA.SYMENIAUtilities.TimeSerialData)

            For Each nodeInfo As MinMaxNodeInfo In nodeInfoList
                Dim allNodeValues As List(Of SYMENIA.SYMENIAUtilities.TimeSerialData) = nodeInfo.GetNodeValues()

                Dim selectedMinVarVal As Double = Double.MaxValue
                Dim selectedMaxVarVal As Double = Double.MinValue
                For Each varVal As SYMENIA.SYMENIAUtilities.TimeSerialData In allNodeValues
                    If varVal.KeyValue >= Me.selStartTime AndAlso varVal.KeyValue <= Me.selEndTime Then
                        If varVal.VarValue > selectedMaxVarVal Then selectedMaxVarVal = varVal.VarValue
                        If varVal.VarValue < selectedMinVarVal Then selectedMinVarVal = varVal.VarValue
                    End If
                Next

                If selectedMinVarVal <> Double.MaxValue Then nodeMinList.Add(New SYMENIA.SYMENIAUtilities.TimeSerialData(nodeInfo.NodeCoordinateY, selectedMinVarVal))
                If selectedMaxVarVal <> Double.MinValue Then nodeMaxList.Add(New SYMENIA.SYMENIAUtilities.TimeSerialData(nodeInfo.NodeCoordinateY, selectedMaxVarVal))
            Next

            ' sort the node variable list based on the node's elevation, this will be done by sorting based on y coordinate
            SYMENIA.SYMENIAUtilities.TimeSerialData.SortBy = AddressOf SYMENIA.SYMENIAUtilities.TimeSerialData.SortByKey
            ' SortBy is shared on TimeSerialData, so this setting also governs later sorts
            ' elsewhere; here the key is the node elevation.
            nodeMinList.Sort()
            nodeMaxList.Sort()

            ' populate the minamx node info
            For Each tsd In nodeMinList
                nodeMinElevList.Add(tsd.KeyValue)
                nodeMinVarList.Add(tsd.VarValue)
            Next

            For Each tsd In nodeMaxList
                nodeMaxElevList.Add(tsd.KeyValue)
                nodeMaxValList.Add(tsd.VarValue)
            Next
        End Sub

        ''' <summary>
        ''' Builds the profile at selStartTime only, taking a node value when its time equals the
        ''' start exactly, then sorts the pairs by elevation and appends them to the caller's lists.
        ''' </summary>
        Public Sub CalculateProfiles(varValues As List(Of Double), yElevations As List(Of Double))
            Dim nodeInfoList As List(Of MinMaxNodeInfo) = Me.GetMinMaxNodeInfoList()

            ' Retrieve the soil profile from all nodes selected
            Dim soilProfileValueList As New List(Of SYMENIA.SYMENIAUtilities.TimeSerialData)
            For Each nodeInfo As MinMaxNodeInfo In nodeInfoList
                Dim allNodeValues As List(Of SYMENIA.SYMENIAUtilities.TimeSerialData) = nodeInfo.GetNodeValues()
                For Each varVal As SYMENIA.SYMENIAUtilities.TimeSerialData In allNodeValues
                    If varVal.KeyValue = Me.selStartTime Then soilProfileValueList.Add(New SYMENIA.SYMENIAUtilities.TimeSerialData(nodeInfo.NodeCoordinateY, varVal.VarValue))
                Next
            Next
            SYMENIA.SYMENIAUtilities.TimeSerialData.SortBy = AddressOf SYMENIA.SYMENIAUtilities.TimeSerialData.SortByKey

            soilProfileValueList.Sort()
            For Each tsd In soilProfileValueList
                varValues.Add(tsd.VarValue)
                yElevations.Add(tsd.KeyValue)
            Next
        End Sub

        Public Function GetTimeSerialVarData() As List(Of SYMENIA.SYMENIAUtilities.TimeSerialData)
            Dim appliedNodeInfo As MinMaxNodeInfo = Me.GetAppliedNodeInfo()
            ' When the window spans the first and last recorded frames, the node's own stored list
            ' is returned, so a caller that changes it changes the loaded data; a narrower window
            ' returns a filtered copy.
            If Me.selStartTime = availFrameTime(0) AndAlso Me.selEndTime = availFrameTime(availFrameTime.Count - 1) Then
                Return appliedNodeInfo.GetNodeValues()
            End If
            Return appliedNodeInfo.GetFrameNodeInfo(Me.selStartTime, Me.selEndTime).GetNodeValues()
        End Function

        Public Function GetStatisticHistoryData() As SYMENIA.SYMENIAUtilities.StatisticsData
            Dim appliedNodeInfo As MinMaxNodeInfo = Me.GetAppliedNodeInfo()
            ' The full window reuses the node's cached statistics, while a narrower one analyses a
            ' newly filtered copy on every call.
            If Me.selStartTime = availFrameTime(0) AndAlso Me.selEndTime = availFrameTime(availFrameTime.Count - 1) Then
                Return appliedNodeInfo.GetStatisticalInfo()
            End If
            Return appliedNodeInfo.GetFrameNodeInfo(Me.selStartTime, Me.selEndTime).GetStatisticalInfo()
        End Function

        Private Function GetExistedMinMaxNodeInfo(varName As String, nodeNum As Integer) As MinMaxNodeInfo
            ' Searches the selected variable's list by node number, which is a linear scan for
            ' each added value.
            Dim nodeInfoList As List(Of MinMaxNodeInfo) = Me.GetMinMaxNodeInfoList()
            For Each nodeInfo As MinMaxNodeInfo In nodeInfoList
                If nodeInfo.NodeNumber = nodeNum Then Return nodeInfo
            Next

            Return Nothing
        End Function

        Private Sub AddVariableValue(varName As String, nodeNum As Integer, nodeCoordinateY As Single, nodeVarValue As Double, time As Double)
            ' The entry is created before GetExistedMinMaxNodeInfo runs, so GetMinMaxNodeInfoList
            ' finds it instead of re-entering LoadData.
            If Not varNodeInfoMap.ContainsKey(varName) Then
                varNodeInfoMap.Add(varName, New List(Of MinMaxNodeInfo))
            End If

            Dim nodeInfoList As List(Of MinMaxNodeInfo) = varNodeInfoMap(varName)
            Dim existedNodeInfo As MinMaxNodeInfo = GetExistedMinMaxNodeInfo(varName, nodeNum)
            If existedNodeInfo Is Nothing Then
                ' A node's Y coordinate is fixed by its first value; later frames only append,
                ' which also clears that node's cached statistics.
                existedNodeInfo = New MinMaxNodeInfo(nodeNum, nodeCoordinateY, New SYMENIA.SYMENIAUtilities.TimeSerialData(time, nodeVarValue), histogramIntervalCount)
                nodeInfoList.Add(existedNodeInfo)
            Else
                ' update the min/max if needed
                existedNodeInfo.AddNodeValue(New SYMENIA.SYMENIAUtilities.TimeSerialData(time, nodeVarValue))
            End If
        End Sub


        Private Sub CalculateStatistics()
            ' Ranges are computed once per variable and kept in globalMinMaxVarValue.
            If globalMinMaxVarValue.ContainsKey(Me.SelectedVarName) Then Return

            ' Ranges of variables loaded before are kept, and the Y bounds are recomputed.
            globalMinMaxY(0) = Single.PositiveInfinity
            ' Starting from the infinities means an empty node list leaves the bounds at +∞ and
            ' −∞.
            globalMinMaxY(1) = Single.NegativeInfinity

            Dim nodeInfoList As List(Of MinMaxNodeInfo) = Me.GetMinMaxNodeInfoList()
            ' With no nodes, the stored pair keeps these starting values.
            Dim minMaxVarValue As Double() = {Single.MaxValue, Double.MinValue}
            For Each nodeInfo As MinMaxNodeInfo In nodeInfoList
                ' Uses each node's statistics over all of its frames, not over the selected
                ' window.
                Dim statData As SYMENIA.SYMENIAUtilities.StatisticsData = nodeInfo.GetStatisticalInfo()

                If statData.MinValue < minMaxVarValue(0) Then minMaxVarValue(0) = statData.MinValue
                If statData.MaxValue > minMaxVarValue(1) Then minMaxVarValue(1) = statData.MaxValue

                If nodeInfo.NodeCoordinateY < globalMinMaxY(0) Then globalMinMaxY(0) = nodeInfo.NodeCoordinateY
                If nodeInfo.NodeCoordinateY > globalMinMaxY(1) Then globalMinMaxY(1) = nodeInfo.NodeCoordinateY
            Next

            globalMinMaxVarValue.Add(Me.SelectedVarName, minMaxVarValue)
        End Sub
    End Class
End Namespace
