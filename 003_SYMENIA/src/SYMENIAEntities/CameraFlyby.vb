' Stores a camera flight as keyframes (a location plus Euler angles each) and cubic Bézier
' segments, where Paths(i) joins Positions(i) to Positions(i + 1), so Positions needs one more
' entry than Paths whenever paths exist. CachePolylinePath samples every segment into points,
' blends the angles, and adds up time as distance over the segment's velocity. GetPositionAtTime,
' GetPathPolyline and FinalTime only read the caches that CachePolylinePath fills, so it must run
' after the lists change. RebuildGeometryCache loads the keyframes and straight
' keyframe-to-keyframe segments into a point tree and a segment tree, which QueryRayTraceCache
' traces for picking.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utilities
Imports CytaDex
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SCG = System.Collections.Generic

Namespace SYMENIAEntities

    <Serializable> Public Class CameraFlyby : Inherits EntityBase

        Public Const TypeName As String = "Camera Path"
        Public Const TypeNamePlural As String = "Camera Paths"
        ''' <summary>
        ''' Used by MakeDefaultPath and as the cache capacity hint; the samples actually taken per
        ''' segment come from each path's numSubdividions.
        ''' </summary>
        Const DefaultSubdivisions As Integer = 20

        <Serializable>
        Public Class CameraPosition
            Public Property position As Vector3d
            Public Property eulerAngles As Vector3d
        End Class

        ''' <summary>
        ''' Holds only the two inner control points of a segment; its end points are read from the
        ''' neighbouring entries of Positions.
        ''' </summary>
        <Serializable>
        Public Class CameraPath
            ''' <summary>
            ''' Control points for the Bézier curve.
            ''' </summary>
            Public Property startHandle As Vector3d
            ''' <summary>
            ''' Control points for the Bézier curve.
            ''' </summary>
            Public Property endHandle As Vector3d
            ''' <summary>
            ''' Number of subdivisions to approximate the path
            ''' </summary>
            Public Property numSubdividions As Integer
            ''' <summary>
            ''' Acceleration to go from the start to the end of this path.
            ''' </summary>
            Public Property acceleration As Double
            ''' <summary>
            ''' Velocity to obsereve at the end of this path
            ''' </summary>
            Public Property velocity As Double
        End Class

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(key As Integer, name As String)
            MyBase.New(key, name)
        End Sub

        ''' <summary>
        ''' Starts from an empty flyby and lets MemberCopy rebuild both lists, so the clone shares
        ''' no list or entry objects with this entity.
        ''' </summary>
        Public Overrides Function Clone() As SYMENIAEntities.EntityBase
            Dim cf = New CameraFlyby()
            cf.MemberCopy(Me)
            Return cf
        End Function

        Private _positions As New List(Of CameraPosition)
        Public Property Positions As List(Of CameraPosition)
            Get
                Return _positions
            End Get
            Set(value As List(Of CameraPosition))
                ' Only replacing the list marks the entity as needing saving; editing the returned
                ' list in place does not.
                _positions = value
                MarkAsNeedingSaving()
            End Set
        End Property
        Private _paths As New List(Of CameraPath)
        Public Property Paths As List(Of CameraPath)
            Get
                Return _paths
            End Get
            Set(value As List(Of CameraPath))
                _paths = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Puts the handles at fractions 0.2 and 0.8 between the two points, so the first curve
        ''' lies on the straight line; e.g. (0,0,0) to (10,0,0) gives handles (2,0,0) and (8,0,0).
        ''' </summary>
        Public Shared Function MakeDefaultPath(startPoint As Vector3d, endPoint As Vector3d) As CameraFlyby.CameraPath
            Return New CameraFlyby.CameraPath() With {
                .acceleration = 1.0,
                .velocity = 1.0,
                .numSubdividions = DefaultSubdivisions,
                .startHandle = startPoint.Lerp(0.2, endPoint),
                .endHandle = startPoint.Lerp(0.8, endPoint)
            }
        End Function

        ''' <summary>
        ''' De Casteljau evaluation: each call blends neighbouring points at t, so the list loses
        ''' one point per pass; four control points take three passes (3, 2, 1 points). Needs at
        ''' least two points.
        ''' </summary>
        Private Shared Function BezierLocation(points As Polygon3d, t As Double) As Vector3d
            Dim points2 As New Polygon3d(points.Count - 1)
            For i As Integer = 0 To points.Count - 2
                points2.Add(points(i).Lerp(t, points(i + 1)))
            Next
            If (points2.Count = 1) Then
                Return points2(0)
            Else
                Return BezierLocation(points2, t)
            End If
        End Function

        ''' <summary>
        ''' Parallel to _timeCache: entry k of that list is the time at which the camera reaches
        ''' entry k of this one.
        ''' </summary>
        Private _positionCache As List(Of CameraPosition)
        Private _timeCache As List(Of Double)
        Public Sub CachePolylinePath()
            ' Capacity is only a hint, since segments can use more or fewer samples than
            ' DefaultSubdivisions.
            _positionCache = New List(Of CameraPosition)(_paths.Count * DefaultSubdivisions)
            _timeCache = New List(Of Double)(_paths.Count * DefaultSubdivisions)
            ' With no paths both caches stay empty, so GetPositionAtTime returns Nothing for every
            ' time.
            If _paths.Count < 1 Then
                Return
            End If

            ' The first sample is a copy of keyframe 0 at time 0. Each segment then adds samples
            ' from j = 1 only, because its start is the previous segment's final sample.
            Dim first = New CameraPosition()
            first.position = New Vector3d(_positions(0).position)
            first.eulerAngles = New Vector3d(_positions(0).eulerAngles)
            _positionCache.Add(first)
            _timeCache.Add(0.0)

            Dim elapsed As Double = 0.0
            For i As Integer = 0 To _paths.Count - 1
                Dim path As CameraPath = _paths(i)
                ' Build control points
                Dim bezierPoints As New Polygon3d From {_positions(i).position, path.startHandle, path.endHandle, _positions(i + 1).position}
                ' t runs from 1/n up to exactly 1; with n = 20 that is 0.05, 0.10 … 1.0, so the
                ' last sample lands on Positions(i + 1).
                For j As Integer = 1 To path.numSubdividions
                    Dim position = New CameraPosition()
                    ' Bézier Curve
                    position.position = BezierLocation(bezierPoints, j / path.numSubdividions)
                    ' Slerp
                    position.eulerAngles = _positions(i).eulerAngles.LerpEulerRotation(j / path.numSubdividions, _positions(i + 1).eulerAngles)
                    ' timing data: x = d / v
                    elapsed += _positionCache.Last.position.DistanceTo(position.position) / path.velocity
                    _positionCache.Add(position)
                    _timeCache.Add(elapsed)
                Next
            Next
        End Sub

        Public Function GetPositionAtTime(time As Double) As CameraPosition
            ' Times below zero or past the last cached time return Nothing; 0 and FinalTime
            ' themselves are accepted.
            If (time < 0) OrElse (_timeCache.Count = 0) OrElse (time > _timeCache.Last) Then
                Return Nothing
            End If
            Dim first As Integer = 0
            Dim last As Integer = _timeCache.Count - 1
            ' Binary search keeping _timeCache(first) <= time <= _timeCache(last) until the
            ' indices are adjacent. With times [0,1,2,3] and time 1.5, middle 1 moves first to 1,
            ' then middle 2 moves last to 2.
            While first + 1 < last
                Dim middle As Integer = (first + last) \ 2
                If time < _timeCache(middle) Then
                    last = middle
                Else
                    first = middle
                End If
            End While
            ' Fraction of the way between the two bracketing samples, 0.5 in that example.
            ' Position and angles are blended linearly within each sample step.
            Dim partialTime As Double = (time - _timeCache(first)) / (_timeCache(last) - _timeCache(first))
            Return New CameraPosition() With {
                .position = _positionCache(first).position.Lerp(partialTime, _positionCache(last).position),
                .eulerAngles = _positionCache(first).eulerAngles.LerpEulerRotation(partialTime, _positionCache(last).eulerAngles)
            }
        End Function

        ''' <summary>
        ''' Copies every cached sample location, giving the sampled curve as drawn, not the control
        ''' polygon.
        ''' </summary>
        Public Function GetPathPolyline() As Polygon3d
            Dim polyline As New Polygon3d(_positionCache.Count)
            _positionCache.ForEach(Sub(x) polyline.Add(New Vector3d(x.position)))
            Return polyline
        End Function

        ''' <summary>
        ''' Time of the last cached sample, i.e. the total flight duration.
        ''' </summary>
        Public ReadOnly Property FinalTime As Double
            Get
                Return _timeCache.Last
            End Get
        End Property

#Region "System"

        ''' <inheritdocs/>
        <Xml.Serialization.XmlIgnore>
        Public Overrides ReadOnly Property EntityTypeName() As String
            Get
                Return TypeName
            End Get
        End Property

        ''' <inheritdocs/>
        <Xml.Serialization.XmlIgnore>
        Public Overrides ReadOnly Property EntityTypeNamePlural() As String
            Get
                Return TypeNamePlural
            End Get
        End Property


        ''' <inheritdocs/>
        <Xml.Serialization.XmlIgnore>
        Public Overrides ReadOnly Property SelectionPoints(selectedOnly As Boolean) As SCG.List(Of Vector3d)
            Get
                ' Point selection index i maps to keyframe i.
                Dim selectedPoints As New SCG.List(Of Vector3d)
                For i As Integer = 0 To _positions.Count - 1
                    If Me.Selected(SelectionMode.Points, i) Then
                        selectedPoints.Add(New Vector3d(_positions(i).position))
                    End If
                Next
                Return selectedPoints
            End Get
        End Property

#End Region
#Region "RayTracing"


        ''' <summary>
        ''' Point ids are keyframe indices. Segment ids are path indices, and the segments are
        ''' straight chords between keyframes, not the sampled curve.
        ''' </summary>
        Protected pointsTree As PointTree = Nothing
        Protected segmentsTree As GeometryTree = Nothing

        Public Overrides Function QueryRayTraceCache(config As RayTraceQueryConfig, origin As Vec3, direction As Vec3, frustum As Mat4) As (Double, Integer, SYMENIAEntities.EntityBase)
            Select Case config.selectionMode
                Case SelectionMode.EntireObject
                    ' Whole-object picking traces both trees and always reports id 0.
                    Dim segHit As GeometryTree.ManagedResult = Me.segmentsTree.TraceFrustumSingle(origin, frustum)
                    Dim pointHit As PointTree.ManagedResult = Me.pointsTree.TraceFrustumSingle(origin, frustum)
                    ' The nearer non-negative hit wins; the segment hit also wins a tie or a
                    ' missed point. Otherwise the point hit's t is returned as is.
                    Return New ValueTuple(Of Double, Integer, EntityBase)(If(segHit.t >= 0 AndAlso (pointHit.t < 0 OrElse segHit.t <= pointHit.t), segHit.t, pointHit.t), 0, Me)
                Case SelectionMode.LineSegments
                    Dim result As GeometryTree.ManagedResult = Me.segmentsTree.TraceFrustumSingle(origin, frustum)
                    Return New ValueTuple(Of Double, Integer, EntityBase)(result.t, CInt(result.id), Me)
                Case SelectionMode.Points
                    Dim result As PointTree.ManagedResult = Me.pointsTree.TraceFrustumSingle(origin, frustum)
                    Return New ValueTuple(Of Double, Integer, EntityBase)(result.t, CInt(result.id), Me)
            End Select
            ' Selection modes not listed return -1 as a miss.
            Return New ValueTuple(Of Double, Integer, EntityBase)(-1.0, -1, Me)
        End Function

        Public Overrides Sub RebuildGeometryCache()
            MyBase.RebuildGeometryCache()
            ' Sizes the point selection to the keyframe count and the segment selection to the
            ' path count, matching the tree ids added below.
            Me.ResizeSelectionArrays(_positions.Count, _paths.Count, 0)
            ' A bounding box must exist before the trees are reallocated against it.
            If (Me.internalBoundingBox Is Nothing) Then
                Me.internalBoundingBox = New BoundingBox3d()
            End If
            ReallocatePointsTree(Me.pointsTree, Me.internalBoundingBox)
            ReallocateGeometryTree(Me.segmentsTree, Me.internalBoundingBox)
            For i As Integer = 0 To _positions.Count - 1
                Me.pointsTree.AddPoint(CULng(i), _positions(i).position.ToVec3)
            Next
            For i As Integer = 0 To _paths.Count - 1
                Me.segmentsTree.AddSegment(CULng(i), _positions(i).position.ToVec3, _positions(i + 1).position.ToVec3)
            Next
        End Sub

#End Region

        Public Overrides Sub MemberCopy(entity As EntityBase)
            ' Copying onto itself would replace _positions and then iterate the new empty list,
            ' losing every keyframe.
            If ReferenceEquals(Me, entity) Then
                Return
            End If
            MyBase.MemberCopy(entity)
            ' CType throws if the entity is not a CameraFlyby.
            Dim other As CameraFlyby = CType(entity, CameraFlyby)
            ' Each keyframe and path is rebuilt with new objects, so edits to one entity do not
            ' affect the other.
            Me._positions = New List(Of CameraPosition)(other._positions.Count)
            For Each p As CameraPosition In other._positions
                Dim newp = New CameraPosition()
                newp.position = New Vector3d(p.position)
                newp.eulerAngles = New Vector3d(p.eulerAngles)
                Me._positions.Add(newp)
            Next
            Me._paths = New List(Of CameraPath)(other._paths.Count)
            For Each p In other._paths
                Dim newp As New CameraPath()
                newp.startHandle = New Vector3d(p.startHandle)
                newp.endHandle = New Vector3d(p.endHandle)
                newp.numSubdividions = p.numSubdividions
                newp.acceleration = p.acceleration
                newp.velocity = p.velocity
                Me._paths.Add(newp)
            Next
        End Sub

    End Class

End Namespace
