' Builds 3D skeleton curves that bridge two fence panels, separately for each surface index. Each
' SurfaceSkeleton holds match points that pair a position on fence 0 with one on fence 1.
' RecalculateSkeleton turns each pair into a Hermite spline whose end tangents come from
' DerivativeVec, which uses each fence's direction, azimuth rotation, inclination and strength.
' RebuildGeometryCache runs the pipeline: it checks the fences, refreshes the automatic match
' points, rebuilds the lines and grows the bounding box around them. SetNumSurfaces must size
' BySurface before any per-surface data is used, because every step loops over that array.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions

Namespace SYMENIAEntities
<Serializable>
Public Class InterpolationSkeleton
    Inherits FilledEntity
    Implements SVCommon.Extensions.CloneExtensions.IDeepCopy

    Public EnableAutoMatchPoints As Boolean = True
    Public NumSkeletonSteps As Integer = 11
    Public LineSampleInterval As Double = 0.5
    Public GapPenalty As Integer = 25
    Public LocalAngleDeltaThresh As Double = 10
    Public CumulativeAngleDeltaThresh As Double = 40
    Public OpenEndedDistance As Double = 100
    ''' <summary>
    ''' Holds exactly two entries, indexed 0 and 1; match points and derivatives refer to fences by
    ''' these indices.
    ''' </summary>
    Public Fences(1) As FenceDerivative
    Public BySurface(-1) As SurfaceSkeleton

    Public Const TypeName As String = "Interpolation Skeleton"
    Public Const TypeNamePlural As String = TypeName & "s"

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Only this constructor fills Fences; after the parameterless one both entries stay Nothing
    ''' until MemberCopy replaces them.
    ''' </summary>
    Public Sub New(key As Integer, name As String)
        MyBase.New(key, name)

        ShowFill = False
        ShowLines = True

        For i = 0 To Fences.Length - 1
            Fences(i) = New FenceDerivative
        Next
    End Sub

    Public Overrides Sub RebuildGeometryCache()
        MyBase.RebuildGeometryCache()

        ' The box is reset before the geometry is refreshed, so it covers only the current
        ' skeleton lines, or stays empty when the fences fail validation.
        internalBoundingBox = New Geometry.BoundingBox3d

        If AreFencesValid() Then
            UpdateAutoMatchPoints()
            ' Must follow UpdateAutoMatchPoints because the lines are rebuilt from whatever match
            ' points exist at that moment.
            RecalculateSkeleton()
            For Each surfSkel In BySurface
                For Each line In surfSkel.SkeletonLines
                    For Each p In line.P
                        internalBoundingBox.Combine(p)
                    Next
                Next
            Next
        End If
    End Sub

    Public Sub SetNumSurfaces(numSurfaces As Integer)
        ' An unchanged count keeps the existing match points; any other count discards every
        ' surface's data, and a count of 0 leaves an empty array.
        If BySurface.Length = numSurfaces Then Exit Sub
        ReDim BySurface(numSurfaces - 1)
        For i = 0 To numSurfaces - 1
            BySurface(i) = New SurfaceSkeleton
        Next
    End Sub

    ''' <summary>
    ''' Clears manual and automatic match points alike, unlike UpdateAutoMatchPoints, which replaces
    ''' only the automatic ones.
    ''' </summary>
    Public Sub ResetMatchPoints()
        For Each surfSkel In BySurface
            surfSkel.MatchPoints.Clear()
            surfSkel.SkeletonLines.Clear()
        Next
    End Sub

    Public Sub UpdateAutoMatchPoints()
        If AreFencesValid() = False Then Exit Sub

        For s = 0 To BySurface.Length - 1
            ' Drops previously generated points and keeps manual ones sorted by their fence-0 X,
            ' so the split positions below are ascending.
            BySurface(s).MatchPoints = (From mp In BySurface(s).MatchPoints Where mp.IsAuto = False Order By mp.Point2D0.X).ToList

            If EnableAutoMatchPoints AndAlso BySurface(s).DisableAutoPoints = False Then
                With BySurface(s).MatchPoints
                    If Fences(0).Fence IsNot Nothing AndAlso Fences(1).Fence IsNot Nothing Then
                        'Both fences need to be connected to contribute points along that part of the stream.
                        Dim cl0 = Fences(0).Fence.LineBySurfaceIndex(s)
                        Dim cl1 = Fences(1).Fence.LineBySurfaceIndex(s)

                        ' Both fence lines are cut at the manual points' X values, fence 0 using
                        ' Point2D0 and fence 1 using Point2D1, so that section i of each line lies
                        ' between the same pair of match points.
                        Dim l0s = cl0.Line.SplitAtXs(.Select(Function(mp) mp.Point2D0.X).ToList)
                        Dim l1s = cl1.Line.SplitAtXs(.Select(Function(mp) mp.Point2D1.X).ToList)

                        For i = 0 To l0s.Count - 1
                            Dim l0 = l0s(i)
                            Dim l1 = l1s(i)
                            ' Sections with fewer than two vertices cannot be sampled and are
                            ' skipped.
                            If l0.Count < 2 OrElse l1.Count < 2 Then Continue For

                            .AddRange(CalcAutoPointsForSection(l0, l1))
                        Next
                    Else
                        'If the interpolation points are open-ended we can do that on one of the fences.
                        Dim fd = (From f In Fences Where f.Fence IsNot Nothing AndAlso f.OpenEnded = False).FirstOrDefault
                        ' Exit Sub here returns from the whole method, so any later surfaces are
                        ' not processed.
                        If fd Is Nothing Then Exit Sub

                        Dim fenceLine = fd.Fence.LineBySurfaceIndex(s).Line

                        ' With one usable fence, the same line is passed as both sides of the
                        ' section.
                        .AddRange(CalcAutoPointsForSection(fenceLine, fenceLine))
                    End If
                End With
            End If
        Next
    End Sub

    Private Function CalcAutoPointsForSection(line0 As Geometry.Polyline2, line1 As Geometry.Polyline2) As List(Of MatchPoint)
        Dim interval = LineSampleInterval
        Dim intervalPoints0 = line0.IntervalPoints(interval, False)
        Dim intervalPoints1 = line1.IntervalPoints(interval, False)

        Dim angles0 As New List(Of Int16)
        Dim angles1 As New List(Of Int16)

        For Each details In {(intervalPoints0, angles0, line0), (intervalPoints1, angles1, line1)}
            Dim intervalPoints = details.Item1
            Dim angles = details.Item2
            Dim panelLine = details.Item3

            For p = 0 To intervalPoints.Count - 2
                Dim p0 = intervalPoints(p)
                Dim p1 = intervalPoints(p + 1)

                Dim minDistSq = Double.MaxValue
                Dim nearestOnLine = panelLine.P.WhereMinimized(Function(fp) fp.DistanceSqTo(p0), minDistSq)
                ' A sample snaps to the nearest line vertex when that vertex lies within just
                ' under half the interval; with the default 0.5 the limit is 0.24995, so the snap
                ' stays closer to this sample than to its neighbour.
                If nearestOnLine <> Nothing AndAlso nearestOnLine.DistanceTo(p0) <= interval * 0.4999 Then
                    p0 = nearestOnLine
                    intervalPoints(p) = p0
                End If
                minDistSq = Double.MaxValue
                nearestOnLine = panelLine.P.WhereMinimized(Function(fp) fp.DistanceSqTo(p1), minDistSq)
                If nearestOnLine <> Nothing AndAlso nearestOnLine.DistanceTo(p1) <= interval * 0.4999 Then
                    p1 = nearestOnLine
                    intervalPoints(p + 1) = p1
                End If

                Dim diff = p1 - p0
                ' Flipping the segment so X is not negative keeps the angle between -90 and 90
                ' degrees whatever the travel direction; (-1,-1) becomes (1,1), which gives 45.
                If diff.X < 0 Then diff = -diff
                Dim a = Math.Atan2(diff.Y, diff.X)
                angles.Add(CShort(a.ToDegreesFromRadians))
            Next
        Next

        Return New List(Of MatchPoint)
    End Function

    Private Function UnprojectPoint(p As Geometry.Vec2, fenceInd As Integer) As Geometry.Vec3
        Dim f = Fences(fenceInd)

        ' A closed fence unprojects directly; an open-ended one borrows the other fence's surface
        ' and then pushes the point off along that fence's derivative.
        If f.OpenEnded = False Then
            Return f.Fence.UnprojectPoint(p)
        Else
            'Find the derivative for the other fence if possible.
            Dim otherFenceInd = If(fenceInd <> 0, 0, 1)
            f = Fences(otherFenceInd)

            Dim derivVec = DerivativeVec(otherFenceInd)

            'The derivative for the other fence is reversed for
            'this fence.
            If fenceInd = 0 Then derivVec = -derivVec
            ' The unit derivative is scaled by OpenEndedDistance, so with the default 100 the
            ' point lands 100 units from the other fence.
            Dim p3d1 = derivVec.Unit * OpenEndedDistance
            Return f.Fence.UnprojectPoint(p) + p3d1
        End If
    End Function
    Private Function DerivativeVec(fenceInd As Integer) As Geometry.Vec3
        Dim dummy = Fences(fenceInd)
        ' Geometry comes from the other fence when this one is open-ended, while Reverse,
        ' rotation, inclination and strength stay this fence's own.
        Dim f = If(dummy.OpenEnded = False, dummy, Fences(If(fenceInd <> 0, 0, 1)))

        Dim dir2d = (f.Fence.EndPoint - f.Fence.StartPoint).ToVec2.Unit
        If dummy.Reverse Then dir2d = -dir2d

        Dim deriv2d = dir2d.GetRotated(New Geometry.Vec2, (-90 + dummy.AzimuthRotation))
        ' The vertical part is the slope of the inclination; 45 degrees gives 1, and a Strength of
        ' 2 then scales the vector to Z = 2.
        Dim inc = Math.Tan(dummy.Inclination.ToRadiansFromDegrees)
        Return New Geometry.Vec3(deriv2d.X, deriv2d.Y, inc) * dummy.Strength
    End Function

    Private Sub RecalculateSkeleton()
        If AreFencesValid() = False Then Exit Sub

        Dim scale = 1.1

        Dim intervals = BySurface.Length

        For Each surfaceSkeleton In BySurface
            surfaceSkeleton.SkeletonLines = New List(Of Geometry.Polyline3)
            For Each matchPoint In surfaceSkeleton.MatchPoints
                ' Tangent length follows the horizontal gap between the paired points; a gap of 20
                ' with the 1.1 scale gives 22.
                Dim derivLength = matchPoint.Point0.DistanceXyTo(matchPoint.Point1) * scale
                Dim derivs = {0, 1}.Select(Function(ind) DerivativeVec(ind) * derivLength).ToArray
                Dim spline = New Algorithms.HermiteSpline3(matchPoint.Point0, derivs(0), matchPoint.Point1, derivs(1))
                Dim line = New Geometry.Polyline3(NumSkeletonSteps)
                For pp = 0 To NumSkeletonSteps - 1
                    ' The parameter runs evenly from 0 to 1, so the default 11 steps sample at 0,
                    ' 0.1, ..., 1.0.
                    Dim space = pp / (NumSkeletonSteps - 1)
                    line(pp) = spline.Interpolate(space)
                Next
                surfaceSkeleton.SkeletonLines.Add(line)
            Next
        Next
    End Sub

    Private Function AreFencesValid() As Boolean
        If Fences Is Nothing Then Return False
        For Each f In Fences
            ' Open-ended entries are exempt; every other entry needs a fence that has connection
            ' lines.
            If f.OpenEnded = False Then
                If f.Fence Is Nothing Then Return False
                If f.Fence.ConnectionLines.IsNullOrEmpty Then Return False
            End If
        Next

        Return True
    End Function

    Public Overrides Sub Validate()
        ' Negative keys are replaced with fixed defaults before base validation runs.
        If LineKey < 0 Then LineKey = 168
        If PointKey < 0 Then PointKey = 400
        MyBase.Validate()
    End Sub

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

    Public Overrides Sub MemberCopy(entity As EntityBase)
        MyBase.MemberCopy(entity)

        ' The implicit cast expects another InterpolationSkeleton, and any other entity type fails
        ' here.
        Dim s As InterpolationSkeleton = entity

        EnableAutoMatchPoints = s.EnableAutoMatchPoints
        LineSampleInterval = s.LineSampleInterval
        GapPenalty = s.GapPenalty
        LocalAngleDeltaThresh = s.LocalAngleDeltaThresh
        CumulativeAngleDeltaThresh = s.CumulativeAngleDeltaThresh

        NumSkeletonSteps = s.NumSkeletonSteps
        OpenEndedDistance = s.OpenEndedDistance

        For f = 0 To Fences.Length - 1
            ' Settings are copied into new FenceDerivative objects, but Fence keeps pointing at
            ' the same panel object.
            Fences(f) = New FenceDerivative With {
                .Key = s.Fences(f).Key,
                .Inclination = s.Fences(f).Inclination,
                .AzimuthRotation = s.Fences(f).AzimuthRotation,
                .Strength = s.Fences(f).Strength,
                .Reverse = s.Fences(f).Reverse,
                .Fence = s.Fences(f).Fence,
                .OpenEnded = s.Fences(f).OpenEnded}
        Next

        ' Match points are deep-cloned, while SkeletonLines gets a new list that holds the
        ' source's existing line entries.
        ReDim BySurface(s.BySurface.Length - 1)
        For i = 0 To BySurface.Length - 1
            BySurface(i) = New SurfaceSkeleton With {
                .DisableAutoPoints = s.BySurface(i).DisableAutoPoints,
                .VisibleLines = s.BySurface(i).VisibleLines,
                .MatchPoints = s.BySurface(i).MatchPoints.DeepClone(False),
                .SkeletonLines = New List(Of Geometry.Polyline3)(s.BySurface(i).SkeletonLines)}
        Next
    End Sub

    Public Overrides Function Clone() As EntityBase
        Dim s As New InterpolationSkeleton
        ' The parameterless constructor leaves Fences empty, and MemberCopy then fills them from
        ' the source.
        s.MemberCopy(Me)

        Return s
    End Function

    Public Function DeepCopy() As Object Implements SVCommon.Extensions.CloneExtensions.IDeepCopy.DeepCopy
        Return Me.Clone
    End Function

    <Serializable>
    Public Class FenceDerivative
        ''' <summary>
        ''' Key is serialized while Fence is XmlIgnore, so after deserialization only the key
        ''' remains and Fence is Nothing.
        ''' </summary>
        Public Key As Integer = -1
        <XmlIgnore>
        Public Fence As FencePanel = Nothing
        Public Inclination As Double
        Public AzimuthRotation As Double
        Public Strength As Double = 1
        Public Reverse As Boolean
        Public OpenEnded As Boolean
    End Class

    <Serializable>
    Public Class MatchPoint
        ''' <summary>
        ''' The 3D point feeds spline building, and Point2D0.X gives the position along fence 0 used
        ''' for sorting and splitting; the ...1 fields serve fence 1 the same way.
        ''' </summary>
        Public Point0 As Geometry.Vec3
        Public Point2D0 As Geometry.Vec2
        Public Point1 As Geometry.Vec3
        Public Point2D1 As Geometry.Vec2
        ''' <summary>
        ''' Only points with this flag set are discarded on each UpdateAutoMatchPoints.
        ''' </summary>
        Public IsAuto As Boolean
    End Class

    <Serializable>
    Public Class SurfaceSkeleton
        Public DisableAutoPoints As Boolean
        Public MatchPoints As New List(Of MatchPoint)
        Public VisibleLines As Boolean = True
        <XmlIgnore>
        Public SkeletonLines As New List(Of Geometry.Polyline3)
    End Class
End Class
End Namespace
