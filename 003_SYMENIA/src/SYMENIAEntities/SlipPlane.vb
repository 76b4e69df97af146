' Represents a slip plane: one 3D plane plus a fan of copies turned about the vertical axis, each
' with crest and toe widths. The widths come either from one shared ManualLimits object or, in
' Polygon mode, from RebuildGeometryCache. That method cuts each rotated plane's horizontal trace
' against PolygonLimits and stores one SlopeLimits per rotation in _limitsFromPoly. GetCrestPoint
' and GetToePoint combine a rotated plane with those widths through LimitsForRotation. The setters
' of rotation count, angle range, automatic orientation and polygon each call
' RebuildGeometryCache, so the per-rotation limits follow those settings.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SVSFEModels.EvneRa

Namespace SYMENIAEntities
<Serializable>
Public Class SlipPlane
    Inherits FilledEntity
    Implements SYMENIA.CalroTec.Extensions.CloneExtensions.IDeepCopy

    ''' <summary>
    ''' Shared by every instance, so switching it changes EffectiveAutomaticOrientation, and with it
    ''' the rotation count, for all slip planes at once.
    ''' </summary>
    Public Shared Is3D As Boolean
    Public Plane As SYMENIA.CalroTec.Geometry.Plane3d
    Public Dirty As Boolean = False
    Public UserPrefix As String = String.Empty

    <Serializable>
    Public Enum DefinitionMethods
        Manual
        Polyline
        Elevation
    End Enum

    <Serializable>
    Public Enum SlopeLimitsModes
        Manual
        Polygon
    End Enum

    ''' <summary>
    ''' Holds two widths measured from the plane point along the plane's Right direction. Crest and
    ''' toe are the two sides, and which side is which depends on the slope direction. Until set,
    ''' both widths are Double.MaxValue.
    ''' </summary>
    <Serializable>
    Public Class SlopeLimits
        Public LeftWidth As Double = Double.MaxValue
        Public RightWidth As Double = Double.MaxValue

        Public Sub New()
        End Sub

        Public Sub New(other As SlopeLimits)
            LeftWidth = other.LeftWidth
            RightWidth = other.RightWidth
        End Sub

        ''' <summary>
        ''' For Left_To_Right the crest lies on the left side, so the crest width is stored in
        ''' LeftWidth. For any other direction it goes to RightWidth.
        ''' </summary>
        Public Sub SetCrestWidth(width As Double, slopeDirection As Common.Constant.SLOPE_DIRECTION)
            If slopeDirection = Common.Constant.SLOPE_DIRECTION.Left_To_Right Then
                LeftWidth = width
            Else
                RightWidth = width
            End If
        End Sub

        ''' <summary>
        ''' The toe is always on the side opposite the crest, so for Left_To_Right it is stored in
        ''' RightWidth.
        ''' </summary>
        Public Sub SetToeWidth(width As Double, slopeDirection As Common.Constant.SLOPE_DIRECTION)
            If slopeDirection = Common.Constant.SLOPE_DIRECTION.Left_To_Right Then
                RightWidth = width
            Else
                LeftWidth = width
            End If
        End Sub

        ''' <summary>
        ''' Reads the same side that SetCrestWidth writes, so setting and getting with the same
        ''' direction returns the stored value.
        ''' </summary>
        Public Function GetCrestWidth(slopeDirection As Common.Constant.SLOPE_DIRECTION) As Double
            If slopeDirection = Common.Constant.SLOPE_DIRECTION.Left_To_Right Then
                GetCrestWidth = LeftWidth
            Else
                GetCrestWidth = RightWidth
            End If
        End Function

        Public Function GetToeWidth(slopeDirection As Common.Constant.SLOPE_DIRECTION) As Double
            If slopeDirection = Common.Constant.SLOPE_DIRECTION.Left_To_Right Then
                GetToeWidth = RightWidth
            Else
                GetToeWidth = LeftWidth
            End If
        End Function

    End Class

    Public Const TypeName As String = "Slip Plane"
    Public Const TypeNamePlural As String = "Slip Planes"

    Private _automaticOrientation As Boolean = True
    ''' <summary>
    ''' Caches built outside this class and not persisted; binary deserialization leaves them
    ''' Nothing, which AmendRayTraceCache checks before use.
    ''' </summary>
    <NonSerialized>
    <XmlIgnore>
    Public CachedLineData As List(Of SYMENIA.CalroTec.Geometry.Polygon3d) = New List(Of SYMENIA.CalroTec.Geometry.Polygon3d)
    <NonSerialized>
    <XmlIgnore>
    Public CachedSphereMesh As SYMENIA.CalroTec.Geometry.Mesh
    <NonSerialized>
    <XmlIgnore>
    Public CachedLineBounds As SYMENIA.CalroTec.Geometry.BoundingBox3d
    <NonSerialized>
    <XmlIgnore>
    Public CachedGapData As SYMENIA.CalroTec.Geometry.Polygon3d

    ''' <summary>
    ''' True only when the shared Is3D flag and this plane's AutomaticOrientation are both set; in
    ''' 2D the per-plane flag has no effect.
    ''' </summary>
    Public ReadOnly Property EffectiveAutomaticOrientation As Boolean
        Get
            Return Is3D AndAlso AutomaticOrientation
        End Get
    End Property

    Public OrientationIterations As Integer = 2

    Public SlopeLimitMode As SlopeLimitsModes = SlopeLimitsModes.Manual
    Public UseSecondarySlopeLimits As Boolean = False
    Public ManualLimits As New SlopeLimits

    ''' <summary>
    ''' One entry per rotation, filled by RebuildGeometryCache and read only in Polygon mode; it
    ''' stays Nothing until a rebuild runs with a non-empty polygon.
    ''' </summary>
    Private _limitsFromPoly As SlopeLimits()

    Public ManualSlopeDirection As SYMENIA.SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION = SYMENIA.SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right
    Public DetectedSlopeDirection As SYMENIA.SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION = SYMENIA.SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right
    Public UseAutomaticSlopeDirection As Boolean = True

    Public SearchMethods As SYMENIA.SOLROTOR.SearchMethods = New SYMENIA.SOLROTOR.SearchMethods
    Public SearchMethods3d As SYMENIA.SOLROTOR.SearchMethods3d = New SYMENIA.SOLROTOR.SearchMethods3d

    Public DefinitionMethod As DefinitionMethods

    Private _numRotationAngles As Integer = 1
    Private _rotationAngleRange As Double = 12.0

    ''' <summary>
    ''' Spreads EffectiveNumRotationAngles planes evenly over RotationAngleRange, centred on zero.
    ''' Example: range 12 with 3 angles gives rotMin -6 and a step of 6, so the offsets are -6, 0
    ''' and +6. With one angle the list holds the Plane object itself.
    ''' </summary>
    Public Function GetRotatedPlanes() As List(Of SYMENIA.CalroTec.Geometry.Plane3d)
        GetRotatedPlanes = New List(Of SYMENIA.CalroTec.Geometry.Plane3d)
        If EffectiveNumRotationAngles <= 1 Then
            GetRotatedPlanes.Add(Plane)
        Else
            Dim rotMin As Double = -RotationAngleRange / 2
            Dim rotIncr As Double = RotationAngleRange / (EffectiveNumRotationAngles - 1)
            For i = 0 To EffectiveNumRotationAngles - 1
                Dim rotatedPlane As New SYMENIA.CalroTec.Geometry.Plane3d(Plane)
                rotatedPlane.Normal.RotateZ(rotMin + rotIncr * i)
                GetRotatedPlanes.Add(rotatedPlane)
            Next
        End If
    End Function

    ''' <summary>
    ''' Starts at the rotated plane's point and moves along its Right vector by the crest width:
    ''' backwards for Left_To_Right, forwards otherwise. The result is then dropped to 2D. The
    ''' rotation list is rebuilt on each call, and rotationInd must index both it and, in Polygon
    ''' mode, _limitsFromPoly.
    ''' </summary>
    Public Function GetCrestPoint(rotationInd As Integer) As SYMENIA.CalroTec.Geometry.Vector2d
        ' Return value
        Dim pt As SYMENIA.CalroTec.Geometry.Vector2d

        Dim rotPlane As SYMENIA.CalroTec.Geometry.Plane3d = GetRotatedPlanes()(rotationInd)
        If SlopeDirection = Common.Constant.SLOPE_DIRECTION.Left_To_Right Then
            pt = (rotPlane.Point - rotPlane.Right * LimitsForRotation(rotationInd).GetCrestWidth(SlopeDirection)).ToVector2d()
        Else
            pt = (rotPlane.Point + rotPlane.Right * LimitsForRotation(rotationInd).GetCrestWidth(SlopeDirection)).ToVector2d()
        End If

        Return (pt)
    End Function

    ''' <summary>
    ''' Mirror of GetCrestPoint: the toe lies on the opposite side, at the toe width.
    ''' </summary>
    Public Function GetToePoint(rotationInd As Integer) As SYMENIA.CalroTec.Geometry.Vector2d
        ' Return value
        Dim pt As SYMENIA.CalroTec.Geometry.Vector2d

        Dim rotPlane As SYMENIA.CalroTec.Geometry.Plane3d = GetRotatedPlanes()(rotationInd)
        If SlopeDirection = Common.Constant.SLOPE_DIRECTION.Left_To_Right Then
            pt = (rotPlane.Point + rotPlane.Right * LimitsForRotation(rotationInd).GetToeWidth(SlopeDirection)).ToVector2d()
        Else
            pt = (rotPlane.Point - rotPlane.Right * LimitsForRotation(rotationInd).GetToeWidth(SlopeDirection)).ToVector2d()
        End If

        Return (pt)
    End Function

    Public Sub New()

    End Sub

    Public Sub New(key As Integer, plane As SYMENIA.CalroTec.Geometry.Plane3d)
        ' The entity name is built from the key, e.g. key 70005 gives "SlipPlane70005".
        MyBase.New(key, "SlipPlane" & key)
        Me.Plane = plane
        LineKey = 207
        FillColor = Color.DarkGray
    End Sub

    Public ReadOnly Property DisplayId As Integer
        Get
            Return DisplayIdFromKey(Key)
        End Get
    End Property

    ''' <summary>
    ''' Prepends UserPrefix and a space when one is set, e.g. prefix "A" with key 70005 gives "A 5".
    ''' </summary>
    Public ReadOnly Property DisplayIdWithPrefix As String
        Get
            If String.IsNullOrEmpty(UserPrefix) Then
                Return DisplayId.ToString
            Else
                Return UserPrefix & " " & DisplayIdFromKey(Key).ToString
            End If
        End Get
    End Property

    ''' <summary>
    ''' Keys below 100000 are shifted down by 70000, so 70005 shows as 5. Keys of 100000 and above
    ''' are shown unchanged.
    ''' </summary>
    Public Shared Function DisplayIdFromKey(key As Integer) As Integer
        If key < 100000 Then
            ' V1 files used 70001 through ...
            Return key - 70000
        Else
            ' V2 files use 100001 through ...
            Return key
        End If
    End Function

    ''' <summary>
    ''' Inverse of DisplayIdFromKey for small ids, e.g. 5 becomes key 70005.
    ''' </summary>
    Public Shared Function KeyFromDisplayId(id As Integer) As Integer
        If id < 100000 Then
            Return id + 70000
        Else
            ' V2 files use 100001 through ...
            Return id
        End If
    End Function

    ''' <summary>
    ''' Number of rotation angles. If EffectiveAutomaticOrientation is True then
    ''' only max. orientation slip surface is with generated and this property
    ''' is ignored. Value less than 1 is converted to 1.
    ''' </summary>
    Public Property NumRotationAngles As Integer
        Get
            Return _numRotationAngles
        End Get
        Set(ByVal value As Integer)
            ' Values below 1 are raised to 1, so GetRotatedPlanes always has at least one plane to
            ' return.
            If value < 1 Then
                value = 1
            End If
            _numRotationAngles = value
            ' Rebuilds so that _limitsFromPoly is resized to the new rotation count.
            RebuildGeometryCache()
        End Set
    End Property

    Public ReadOnly Property EffectiveNumRotationAngles As Integer
        Get
            ' Automatic orientation collapses the fan to a single plane, whatever
            ' _numRotationAngles holds.
            If EffectiveAutomaticOrientation Then
                Return 1
            Else
                Return _numRotationAngles
            End If
        End Get
    End Property

    ''' <summary>
    ''' [Deg] Half of angle makes rotation around direction of planes normal. E.g. RotationAngleRange = 10
    ''' means rotation in range -5°..+5°.
    ''' </summary>
    Public Property RotationAngleRange As Double
        Get
            Return _rotationAngleRange
        End Get
        Set(ByVal value As Double)
            _rotationAngleRange = value
            RebuildGeometryCache()
        End Set
    End Property

    Public Property AutomaticOrientation As Boolean
        Get
            Return _automaticOrientation
        End Get
        Set(ByVal value As Boolean)
            _automaticOrientation = value
            RebuildGeometryCache()
        End Set
    End Property

    ''' <summary>
    ''' In Manual mode every rotation shares the same ManualLimits object. In Polygon mode a
    ''' negative index selects the middle entry, e.g. 5 entries give index 2. This path relies on
    ''' RebuildGeometryCache having filled _limitsFromPoly.
    ''' </summary>
    Public ReadOnly Property LimitsForRotation(rotationIndex As Integer) As SlopeLimits
        Get
            If SlopeLimitMode = SlopeLimitsModes.Manual Then
                Return ManualLimits
            Else
                Dim rotInd As Integer = If(rotationIndex >= 0, rotationIndex, _limitsFromPoly.Count \ 2)
                Return _limitsFromPoly(rotInd)
            End If
        End Get
    End Property

    Public ReadOnly Property LimitsForMainRotation As SlopeLimits
        Get
            If SlopeLimitMode = SlopeLimitsModes.Manual Then
                Return ManualLimits
            Else
                ' Picks the central rotation. For an odd count such as 5 with range 12, index 2
                ' has offset -6 + 3 * 2 = 0, which is the unrotated plane. Under automatic
                ' orientation there is only index 0.
                Dim rotInd As Integer = If(EffectiveAutomaticOrientation, 0, NumRotationAngles \ 2)
                Return _limitsFromPoly(rotInd)
            End If
        End Get
    End Property


    Private _polygonLimits As SYMENIA.CalroTec.Geometry.Polygon2d = Nothing

    Public Property PolygonLimits As SYMENIA.CalroTec.Geometry.Polygon2d
        Get
            PolygonLimits = _polygonLimits
        End Get
        Set(value As SYMENIA.CalroTec.Geometry.Polygon2d)
            _polygonLimits = value
            RebuildGeometryCache()
        End Set
    End Property

    Public ReadOnly Property SlopeDirection As SYMENIA.SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION
        Get
            If UseAutomaticSlopeDirection Then
                SlopeDirection = DetectedSlopeDirection
            Else
                SlopeDirection = ManualSlopeDirection
            End If
        End Get
    End Property

    Public Overrides Sub RebuildGeometryCache()
        MyBase.RebuildGeometryCache()

        ' Returns early when there is no plane point or no polygon vertices; _limitsFromPoly then
        ' keeps whatever it held before.
        If Plane.Point Is Nothing OrElse _polygonLimits Is Nothing OrElse
           _polygonLimits.Count = 0 Then Return

        Dim point As SYMENIA.CalroTec.Geometry.Vector2d = Plane.Point.ToVector2d()
        Dim poly As SYMENIA.CalroTec.Geometry.Polygon2d = _polygonLimits

        ' Allocate and init new limits array
        ReDim _limitsFromPoly(EffectiveNumRotationAngles - 1)
        For i = 0 To EffectiveNumRotationAngles - 1
            _limitsFromPoly(i) = New SlipPlane.SlopeLimits
        Next

        ' Check whether plane point is inside polygon
        If Not poly.PointInsidePolygon(point) Then
            For i = 0 To EffectiveNumRotationAngles - 1
                _limitsFromPoly(i).LeftWidth = 0.0
                _limitsFromPoly(i).RightWidth = 0.0
            Next
            Return
        End If

        Dim rotPlanes As List(Of SYMENIA.CalroTec.Geometry.Plane3d) = GetRotatedPlanes()
        For i = 0 To EffectiveNumRotationAngles - 1
            Dim rotatedPlane As SYMENIA.CalroTec.Geometry.Plane3d = rotPlanes(i)
            ' Turns the normal's XY part by -90 degrees, (nx, ny) -> (ny, -nx), to get the
            ' horizontal direction along which the plane meets the ground plan.
            Dim planeDir As New SYMENIA.CalroTec.Geometry.Vector2d(rotatedPlane.Normal.Y, -rotatedPlane.Normal.X)
            Dim intersects As List(Of SYMENIA.CalroTec.Geometry.Vector2d) = poly.IntersectWithLine(rotatedPlane.Point.ToVector2d(), planeDir)
            If intersects.Count >= 2 Then
                Dim leftPts As New List(Of SYMENIA.CalroTec.Geometry.Vector2d)
                Dim rightPts As New List(Of SYMENIA.CalroTec.Geometry.Vector2d)
                For Each pt In intersects
                    ' Sorts each crossing by the sign of its projection onto planeDir, measured
                    ' from the unrotated plane point. Negative values go left; zero and positive
                    ' values go right.
                    If planeDir.Dot(pt - point) < 0.0 Then
                        leftPts.Add(pt)
                    Else
                        rightPts.Add(pt)
                    End If
                Next
                ' The nearest crossing on each side sets that side's width. Example: point at the
                ' origin, planeDir (1,0), crossings at x = -3, 5 and 9 give LeftWidth 3 and
                ' RightWidth 5.
                Dim dist As Func(Of SYMENIA.CalroTec.Geometry.Vector2d, Double) = Function(p) (p - point).Length
                _limitsFromPoly(i).LeftWidth = dist(leftPts.OrderBy(dist).First())
                _limitsFromPoly(i).RightWidth = dist(rightPts.OrderBy(dist).First())
            End If
        Next
    End Sub

    ''' <summary>
    ''' Feeds the ray-trace trees: every consecutive pair of cached polyline vertices becomes a
    ''' segment in meshTree, and the sphere mesh is built into objectTree. Nothing happens unless
    ''' both the line data and its bounds are cached.
    ''' </summary>
    Public Overrides Sub AmendRayTraceCache(Optional cpc As SYMENIA.SYMENIAUtilities.Miscelllaneous.CalculationProgressCallback = Nothing)
        If CachedLineData IsNot Nothing AndAlso CachedLineBounds IsNot Nothing Then
            ReallocateGeometryTree(meshTree, CachedLineBounds)
            For Each polyLine As SYMENIA.CalroTec.Geometry.Polygon3d In CachedLineData
                For i = 0 To polyLine.Count - 2
                    Dim v1 As SYMENIA.CalroTec.Geometry.Vector3d = polyLine(i)
                    Dim v2 As SYMENIA.CalroTec.Geometry.Vector3d = polyLine(i + 1)
                    ' Zdvihnu linku o .001 aby neleZela pod meshem terenu a neprisel jsem tak o ni pri ray tracovani (viz. napr. slip surface SlipPlane_3d1.ssf)
                    meshTree.AddSegment(0, New SYMENIA.CalroTec.Geometry.Vec3(v1.X, v1.Y, v1.Z + 0.001), New SYMENIA.CalroTec.Geometry.Vec3(v2.X, v2.Y, v2.Z + 0.001))
                Next
            Next

            ' The object tree is sized from the sphere mesh's own bounds, not from the line bounds
            ' used for meshTree.
            ReallocateGeometryTree(objectTree, New SYMENIA.CalroTec.Geometry.BoundingBox3d(CachedSphereMesh.CalcBounds()))
            BuildMeshRtc(CachedSphereMesh, Nothing, objectTree, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Fields specific to SlipPlane are copied only from another SlipPlane, and nested objects get
    ''' new instances. The AutomaticOrientation setter runs a rebuild before the polygon and
    ''' rotation fields are copied. When the source has limits, the per-rotation copy at the end
    ''' replaces that rebuild's result.
    ''' </summary>
    Public Overrides Sub MemberCopy(entity As EntityBase)
        MyBase.MemberCopy(entity)
        If TypeOf entity Is SlipPlane Then
            Dim copyFrom As SlipPlane = CType(entity, SlipPlane)
            Plane = New SYMENIA.CalroTec.Geometry.Plane3d(copyFrom.Plane)
            ' Reset rather than copied, so a fresh copy starts clean.
            Dirty = False
            AutomaticOrientation = copyFrom.AutomaticOrientation
            OrientationIterations = copyFrom.OrientationIterations
            SlopeLimitMode = copyFrom.SlopeLimitMode
            UseSecondarySlopeLimits = copyFrom.UseSecondarySlopeLimits
            ManualLimits = New SlopeLimits(copyFrom.ManualLimits)
            ManualSlopeDirection = copyFrom.ManualSlopeDirection
            DetectedSlopeDirection = copyFrom.DetectedSlopeDirection
            UseAutomaticSlopeDirection = copyFrom.UseAutomaticSlopeDirection
            SearchMethods = copyFrom.SearchMethods.DeepClone(False)
            SearchMethods3d = copyFrom.SearchMethods3d.DeepClone(False)
            DefinitionMethod = copyFrom.DefinitionMethod
            UserPrefix = copyFrom.UserPrefix
            _polygonLimits = If(copyFrom._polygonLimits Is Nothing, Nothing, New SYMENIA.CalroTec.Geometry.Polygon2d(copyFrom._polygonLimits))
            _numRotationAngles = copyFrom._numRotationAngles
            _rotationAngleRange = copyFrom._rotationAngleRange
            If copyFrom._limitsFromPoly IsNot Nothing AndAlso copyFrom._limitsFromPoly.Length > 0 Then
                ReDim _limitsFromPoly(copyFrom._limitsFromPoly.Length - 1)
                For i = 0 To copyFrom._limitsFromPoly.Length - 1
                    _limitsFromPoly(i) = New SlopeLimits(copyFrom._limitsFromPoly(i))
                Next
            End If
        End If
    End Sub

    Public Overrides Function Clone() As EntityBase
        ' The constructor needs a key and plane; MemberCopy then replaces the plane with one built
        ' from this instance's plane, along with the other fields.
        Dim copy As New SlipPlane(Key, Plane)
        copy.MemberCopy(CType(Me, EntityBase))
        Return copy
    End Function

    ''' <summary>
    ''' Deep copying relies on Clone and MemberCopy building new nested objects.
    ''' </summary>
    Public Function DeepCopy() As Object Implements SYMENIA.CalroTec.Extensions.CloneExtensions.IDeepCopy.DeepCopy
        Return Clone()
    End Function

    Public Overrides ReadOnly Property EntityTypeName As String
        Get
            Return TypeName
        End Get
    End Property

    Public Overrides ReadOnly Property EntityTypeNamePlural As String
        Get
            Return TypeNamePlural
        End Get
    End Property
End Class
End Namespace
