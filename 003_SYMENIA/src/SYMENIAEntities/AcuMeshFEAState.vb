' Groups zone members into one result state with change-tracked settings, per-variable ranges,
' deformation scale factors and per-member exploded-view offsets. RecalculateMaxMin folds each
' member zone's variable minimums and maximums into state-wide ranges. SetExplosionDistance fills
' the offset table that the three CalculatedExplosionDistance properties read. BuildSharedNodeList
' tags every zone node by member position and node number, inserts it into a spatial tree, and
' groups each node the tree rejects with its nearest stored match. GetSharedNodes reads those
' groups, so it needs a build after the members last changed.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.SYMENIADataSource
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels

Namespace SYMENIAEntities
<Serializable()>
Public Class AcuMeshFEAState
    Inherits GroupingEntity

    Public Sub New()

    End Sub

    Public Sub New(key As Integer, name As String)
        MyBase.New(key, name)
    End Sub

    ''' <summary>
    ''' The variable range arrays are assigned by reference, so the copy shares them, while the
    ''' offset table is copied element by element. Shared node data is not carried over, so the
    ''' clone reports NodeCount -1 until BuildSharedNodeList runs on it.
    ''' </summary>
    Public Overrides Function Clone() As EntityBase
        Dim final As New AcuMeshFEAState
        final.MemberCopy(Me)

        final._initialCondition = _initialCondition
        final._transient = _transient
        final._time = _time
        final._timeTotal = _timeTotal
        final._timeUnit = _timeUnit
        final._stage = _stage
        final._stageTotal = _stageTotal
        final._friendlyDescription = _friendlyDescription
        final._variableMin = _variableMin
        final._variableMax = _variableMax
        final._deformationScalingX = _deformationScalingX
        final._deformationScalingY = _deformationScalingY
        final._deformationScalingZ = _deformationScalingZ
        final._center1D = _center1D
        final._width1D = _width1D

        If Not _calculatedExplosionDistance Is Nothing Then
            final._calculatedExplosionDistance = New Double(_calculatedExplosionDistance.GetLength(0) - 1, _calculatedExplosionDistance.GetLength(1) - 1) {}
            For i As Integer = 0 To _calculatedExplosionDistance.GetLength(0) - 1
                For j As Integer = 0 To _calculatedExplosionDistance.GetLength(1) - 1
                    final._calculatedExplosionDistance(i, j) = _calculatedExplosionDistance(i, j)
                Next
            Next
        End If

        Return final
    End Function

    ''' <summary>
    ''' The setters below call MarkAsNeedingSaving only when the value changes.
    ''' </summary>
    Private _initialCondition As Boolean = False
    Public Property InitialCondition As Boolean
        Get
            Return _initialCondition
        End Get
        Set
            If _initialCondition <> Value Then
                _initialCondition = Value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Private _transient As Boolean = False
    Public Property Transient As Boolean
        Get
            Return _transient
        End Get
        Set
            If _transient <> Value Then
                _transient = Value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Starts as NaN, and NaN compares unequal even to itself. So assigning NaN again still counts
    ''' as a change and marks the entity, and TimeTotal behaves the same way.
    ''' </summary>
    Private _time As Double = Double.NaN
    Public Property Time As Double
        Get
            Return _time
        End Get
        Set
            If _time <> Value Then
                _time = Value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


    Private _timeTotal As Double = Double.NaN
    Public Property TimeTotal As Double
        Get
            Return _timeTotal
        End Get
        Set
            If _timeTotal <> Value Then
                _timeTotal = Value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property


    Private _timeUnit As String = Nothing
    Public Property TimeUnit As String
        Get
            Return _timeUnit
        End Get
        Set
            ' VB string equality treats Nothing and an empty string as equal, so switching between
            ' them is no change.
            If _timeUnit = Value Then Return
            _timeUnit = Value
            MarkAsNeedingSaving()
        End Set
    End Property

    ''' <summary>
    ''' Stage starts at -1 and StageTotal at 0, and neither setter checks one against the other.
    ''' </summary>
    Private _stage As Integer = -1
    Public Property Stage As Integer
        Get
            Return _stage
        End Get
        Set
            If _stage <> Value Then
                _stage = Value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property
    Private _stageTotal As Integer = 0
    Public Property StageTotal As Integer
        Get
            Return _stageTotal
        End Get
        Set
            If _stageTotal <> Value Then
                _stageTotal = Value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Private _friendlyDescription As String = ""
    Public Property FriendlyDescription As String
        Get
            Return _friendlyDescription
        End Get
        Set
            If _friendlyDescription = Value Then Return
            _friendlyDescription = Value
            MarkAsNeedingSaving()
        End Set
    End Property


    ''' <summary>
    ''' Indexed by variable number. Nothing until RecalculateMaxMin runs, and Nothing again after it
    ''' runs on an empty collection.
    ''' </summary>
    Private _variableMin As Double()
    Public ReadOnly Property VariableMin As Double()
        Get
            Return _variableMin
        End Get
    End Property

    Private _variableMax As Double()
    Public ReadOnly Property VariableMax As Double()
        Get
            Return _variableMax
        End Get
    End Property

    ''' <summary>
    ''' The scale factors default to 1, are left out of XML and change only through
    ''' SetDeformationScaling, which marks nothing for saving.
    ''' </summary>
    Private _deformationScalingX As Single = 1
    <XmlIgnore()>
    Public ReadOnly Property DeformationScalingX As Single
        Get
            Return _deformationScalingX
        End Get
    End Property

    Private _deformationScalingY As Single = 1
    <XmlIgnore()>
    Public ReadOnly Property DeformationScalingY As Single
        Get
            Return _deformationScalingY
        End Get
    End Property

    Private _deformationScalingZ As Single = 1
    <XmlIgnore()>
    Public ReadOnly Property DeformationScalingZ As Single
        Get
            Return _deformationScalingZ
        End Get
    End Property

    ''' <summary>
    ''' Rows follow member positions as filled by SetExplosionDistance, and columns 0 to 2 hold X, Y
    ''' and Z. Without a table every axis reads 0 for any index.
    ''' </summary>
    Private _calculatedExplosionDistance As Double(,) = Nothing
    <XmlIgnore()>
    Default Public ReadOnly Property CalculatedExplosionDistanceX(index As Integer) As Double
        Get
            If _calculatedExplosionDistance Is Nothing Then
                Return 0
            End If
            Return _calculatedExplosionDistance(index, 0)
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property CalculatedExplosionDistanceY(index As Integer) As Double
        Get
            If _calculatedExplosionDistance Is Nothing Then
                Return 0
            End If
            Return _calculatedExplosionDistance(index, 1)
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property CalculatedExplosionDistanceZ(index As Integer) As Double
        Get
            If _calculatedExplosionDistance Is Nothing Then
                Return 0
            End If
            Return _calculatedExplosionDistance(index, 2)
        End Get
    End Property

    ''' <summary>
    ''' Changed only by Set1DParameters, with no save marking.
    ''' </summary>
    Private _center1D As Double = 0
    <XmlIgnore()>
    Public ReadOnly Property Center1D As Double
        Get
            Return _center1D
        End Get
    End Property

    Private _width1D As Double = 1
    <XmlIgnore()>
    Public ReadOnly Property Width1D As Double
        Get
            Return _width1D
        End Get
    End Property

    ''' <summary>
    ''' -1 until BuildSharedNodeList runs. After that it is the number of nodes the tree accepted,
    ''' so nodes for which InsertNode returned False are not counted.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property NodeCount As Integer
        Get
            Return _nodeCount
        End Get
    End Property

    ''' <summary>
    ''' Every member must be a ZoneNode, and the variable count comes from the first member's zone.
    ''' Each variable is seeded from that zone and then folded with Min and Max, so zone minimums
    ''' 2.0 and -1.5 give -1.5.
    ''' </summary>
    Public Sub RecalculateMaxMin()
        If Collection.Count = 0 Then
            _variableMin = Nothing
            _variableMax = Nothing
            Return
        End If
        Dim nv = DirectCast(Collection(0), ZoneNode).Zone.Variables.Count
        _variableMin = New Double(nv - 1) {}
        _variableMax = New Double(nv - 1) {}
        For v = 0 To nv - 1
            _variableMin(v) = DirectCast(Collection(0), ZoneNode).Zone.VariableMinimums(v)
            _variableMax(v) = DirectCast(Collection(0), ZoneNode).Zone.VariableMaximums(v)

            For i = 1 To Collection.Count - 1
                _variableMin(v) = Math.Min(_variableMin(v), DirectCast(Collection(i), ZoneNode).Zone.VariableMinimums(v))
                _variableMax(v) = Math.Max(_variableMax(v), DirectCast(Collection(i), ZoneNode).Zone.VariableMaximums(v))
            Next
        Next
    End Sub

    Public Sub SetDeformationScaling(xScaling As Single, yScaling As Single, zScaling As Single)
        _deformationScalingX = xScaling
        _deformationScalingY = yScaling
        _deformationScalingZ = zScaling
    End Sub

    ''' <summary>
    ''' distance is indexed by this state's position in Parent, then member position, then axis. A
    ''' Nothing argument keeps the previous table. Values are rounded to three decimals, so 1.23456
    ''' becomes 1.235. With showExplosions False the table is still sized to the members but holds
    ''' zeros.
    ''' </summary>
    Public Sub SetExplosionDistance(showExplosions As Boolean, distance As Single(,,))
        If distance Is Nothing Then
            Exit Sub
        End If

        Dim index = Parent.IndexOf(Me)
        _calculatedExplosionDistance = New Double(Collection.Count - 1, 2) {}
        For i As Integer = 0 To Collection.Count - 1
            For dimension As Integer = 0 To 2
                If showExplosions Then
                    _calculatedExplosionDistance(i, dimension) = Math.Round(CDbl(distance(index, i, dimension)), 3)
                Else
                    _calculatedExplosionDistance(i, dimension) = 0
                End If
            Next
        Next
    End Sub

    Public Sub Set1DParameters(center1D As Double, width1D As Double)
        _center1D = center1D
        _width1D = width1D
    End Sub

    ''' <summary>
    ''' Maps a node tag to its group in _sharedNodes. A tag is node number times member count plus
    ''' member position, so with 3 members node 4 of member 1 is 13.
    ''' </summary>
    Private _isSharedNode As Dictionary(Of Integer, Integer) = Nothing
    Private _sharedNodes As List(Of List(Of Integer)) = Nothing
    Private _nodeCount As Integer = -1

    ''' <summary>
    ''' When called, builds the shared node list. This must be called whenever the FEA state is initialized or modified in any way
    ''' </summary>
    Public Sub BuildSharedNodeList()
        If _isSharedNode Is Nothing Then
            _isSharedNode = New Dictionary(Of Integer, Integer)
        Else
            _isSharedNode.Clear()
        End If
        If _sharedNodes Is Nothing Then
            _sharedNodes = New List(Of List(Of Integer))
        Else
            _sharedNodes.Clear()
        End If
        _nodeCount = 0
        ' The tree lives only for this build; the tag map, the groups and the node count are what
        ' remain.
        Using tree As New CytaDex.IntegerKDTree3D
            Dim count = Collection.Count

            ' The position advances before the Nothing check, so members without a zone still use
            ' a position and tags stay aligned with Collection.
            Dim i = -1
            For Each z As ZoneNode In Collection
                i += 1
                If z.Zone Is Nothing Then
                    Continue For
                End If
                For j As Integer = 0 To z.Zone.NodeCount - 1
                    Dim index = j * count + i
                    Dim bestX As Double, bestY As Double, bestZ As Double, bestIndex As Integer = -1
                    ' Vertical one-dimensional zones use only Y, horizontal ones only X,
                    ' three-dimensional zones all axes, and other types X and Y. When InsertNode
                    ' returns False, FindNearest puts the stored tag into bestIndex.
                    Select Case z.Zone.SystemType

                        Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                            If tree.InsertNode(0, z.Zone.CoordinateY(j), 0, index) Then
                                _nodeCount += 1
                            Else
                                tree.FindNearest(0, z.Zone.CoordinateY(j), 0, bestX, bestY, bestZ, bestIndex)
                            End If

                        Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                            If tree.InsertNode(z.Zone.CoordinateX(j), z.Zone.CoordinateY(j), z.Zone.CoordinateZ(j), index) Then
                                _nodeCount += 1
                            Else
                                tree.FindNearest(z.Zone.CoordinateX(j), z.Zone.CoordinateY(j), z.Zone.CoordinateZ(j), bestX, bestY, bestZ, bestIndex)
                            End If

                        Case Else
                            If z.Zone.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                                If tree.InsertNode(z.Zone.CoordinateX(j), 0, 0, index) Then
                                    _nodeCount += 1
                                Else
                                    tree.FindNearest(z.Zone.CoordinateX(j), 0, 0, bestX, bestY, bestZ, bestIndex)
                                End If
                            Else
                                If tree.InsertNode(z.Zone.CoordinateX(j), z.Zone.CoordinateY(j), 0, index) Then
                                    _nodeCount += 1
                                Else
                                    tree.FindNearest(z.Zone.CoordinateX(j), z.Zone.CoordinateY(j), 0, bestX, bestY, bestZ, bestIndex)
                                End If
                            End If
                    End Select

                    ' If the match is already in a group, the new tag joins that group. Otherwise
                    ' a new group starts with the lower member position first, and bestIndex first
                    ' on a tie. With 3 members, tag 13 matching tag 5 gives [13, 5].
                    If bestIndex <> -1 Then
                        If _isSharedNode.ContainsKey(bestIndex) Then
                            Dim e = _isSharedNode(bestIndex)
                            _sharedNodes(e).Add(index)
                            _isSharedNode.Add(index, e)
                        Else
                            Dim l As New List(Of Integer)
                            If index Mod count < bestIndex Mod count Then
                                l.Add(index)
                                l.Add(bestIndex)
                            Else
                                l.Add(bestIndex)
                                l.Add(index)
                            End If

                            _sharedNodes.Add(l)
                            _isSharedNode.Add(index, _sharedNodes.Count - 1)
                            _isSharedNode.Add(bestIndex, _sharedNodes.Count - 1)
                        End If
                    End If
                Next
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Returns a list of kv pair with key = zoneindex and value = nodeindex
    ''' </summary>
    Public Function GetSharedNodes(zoneIndex As Integer, nodeIndex As Integer) As List(Of KeyValuePair(Of Integer, Integer))
        ' Decodes each tag with Mod for member position and integer division for node number, so
        ' with 3 members tag 13 gives (1, 4). The result includes the queried node, and a node in
        ' no group gives an empty list.
        Dim count = Collection.Count
        Dim index = -1
        Dim retVal As New List(Of KeyValuePair(Of Integer, Integer))
        If _isSharedNode.TryGetValue(nodeIndex * count + zoneIndex, index) Then
            For Each v In _sharedNodes(index)
                retVal.Add(New KeyValuePair(Of Integer, Integer)(v Mod count, v \ count))
            Next
        End If
        Return retVal
    End Function

End Class
End Namespace
