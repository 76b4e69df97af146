Imports NLog
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels
Imports CytaDex

Namespace CalroTec.Algorithms
    ''' <summary>
    ''' Builds a vertical cross-section surface from borehole logs and maps points between fence
    ''' coordinates and standard coordinates by ray tracing against that surface.
    ''' </summary>
    Public Class FenceProjection
        Implements IDisposable

        ' these are split into two coordinate systems.
        'The first is the actual fence.  The coordinate system of this is related to the coordinates of the fence on the EARTH, so that X-normal is the local vertical
        'and  Z-up is also the local Z-up direction
        'The next one is the standard coordinate system of X-east, Y-north, Z-up.
        'So when we draw the tin on the surface of the fence that will be on a vertical plane, it will just be flat in the X direction on the local coordinate system
        'we will still want to draw in the standard coordinate system's transform so the normal is correct, but the projection will be based on the flattened system

        'both of these origins are at pStart
        Public pStart, pEnd As Vec2
        ''' <summary>
        ''' Distance off the fence plane, in local Z, from which Unproject starts its rays.
        ''' </summary>
        Public Width As Double

        'these are on the LOCAL fence soordinate system, meaning that the relationship to the earth is taken away
        'these are the vectors directly ontot he EARTH though
        Private lengthVec As Vec2
        Private vNormal As Vec3

        Private bores() As Borehole
        'these are the ones that apply to the information. See below
        Private fenceTrans, standardTrans As Mat4

        'the mesh that contains all of the information
        'this is in the original coordinates, aka tranformable via standardTrans
        Private mesh As Mesh

        'the raytracer tree for the raysearch
        'this is the rtc for the inner rays, so you're going to trace these along the local X direction and have it view along the local direction
        Private rtc As GeometryTree

        'THIS IS IN THE ORIGINAL COORDINATE SYSTEM
        Private outerMesh As Mesh
        'this is the raytracer tree for the outer rays, which is what it checks if the inner rays dont yield any matches
        ' you're going to trace them along the local X direction and have it view along the local X direciton
        Private outerRtc As GeometryTree

        Private _logger As Logger = LogManager.GetCurrentClassLogger()

        'fence segments are starts and ends in 3D coordinates.  the actual end points off the earth, not the local coordinates!

        Sub New(ByVal fenceStart As Vec2, ByVal fenceEnd As Vec2, ByVal width As Double)
            Me.Width = width

            pStart = fenceStart
            pEnd = fenceEnd

            lengthVec = pEnd - pStart
            'vNormal is the vector NORMAL to the EARTH
            vNormal = New Vec3(lengthVec.X, lengthVec.Y, 0).Unit.GetRotated90Z()

            Me.UpdateTransform()

        End Sub

        Public ReadOnly Property HasData As Boolean
            Get
                ' Mesh is set whenever rtc is set, because BuildMesh assigns both together.
                Return rtc IsNot Nothing AndAlso mesh.Points.Count > 0
            End Get
        End Property

        Public Sub RebuildFenceData(ByVal bores() As Borehole)
            Me.bores = bores
            ' With fewer than two bores, any mesh and trees from an earlier rebuild are kept.
            If bores Is Nothing OrElse bores.Count < 2 Then Return
            _logger.Trace("Rebuilding fence data")
            Dim segPoints As New List(Of Vec3)
            ' Each litho index is joined between neighbouring bores. Every bore needs at least as
            ' many LithoPoints as bores(0).
            For i As Integer = 0 To bores(0).LithoPoints.Length - 1
                For j As Integer = 0 To bores.Length - 2
                    segPoints.Add(bores(j).LithoPoints(i))
                    segPoints.Add(bores(j + 1).LithoPoints(i))
                Next
            Next
            For j As Integer = 0 To bores.Length - 1
                For Each ln In bores(j).Segments
                    For k As Integer = 0 To ln.line.Count - 2
                        segPoints.Add(ln.line(k))
                        segPoints.Add(ln.line(k + 1))
                    Next
                Next
            Next
            ' segPoints is not cleared, so the outer mesh below also contains every inner segment.
            BuildMesh(segPoints, mesh, rtc, True)

            Dim OUTRAYLENGTH As Integer = 10
            Dim outerRayLengthV As Vec3 = New Vec3(0, 0, lengthVec.Length * OUTRAYLENGTH)
            Dim outerRayEndLengthLateralV = New Vec3(lengthVec.X, lengthVec.Y, 0) * OUTRAYLENGTH
            ' Each tuple is (sign, litho index): the first litho point is extended along +Z and
            ' the last along -Z, by ten times the fence length.
            For Each side In {(1, 0), (-1, bores(0).LithoPoints.Length - 1)}
                For j As Integer = 0 To bores.Length - 1
                    segPoints.Add(bores(j).LithoPoints(side.Item2) + outerRayLengthV * side.Item1)
                    segPoints.Add(bores(j).LithoPoints(side.Item2))
                Next
            Next
            'raytrace from the ends of the lines. Shooting left at the left end and shooting right at the right end
            For Each side In {(-1, 0), (1, bores.Length - 1)}
                For Each ln In bores(side.Item2).Segments
                    For k As Integer = 0 To ln.line.Count - 1
                        segPoints.Add(ln.line(k))
                        segPoints.Add(ln.line(k) + outerRayEndLengthLateralV * side.Item1)
                    Next
                Next
            Next

            ' The outer mesh is not refined; it only catches rays that miss the inner mesh.
            BuildMesh(segPoints, outerMesh, outerRtc, False)


        End Sub

        Function GetMesh() As Mesh
            Return mesh
        End Function

        Function GetTransformToFence() As Mat4
            Return fenceTrans
        End Function

        Function GetTransformToStandard() As Mat4
            Return standardTrans
        End Function


        ''' <summary>
        ''' This is used to project a point from the 3D space to the 2D space for text display and such
        ''' </summary>
        Public Function Project(ByVal point As Vec3) As Vec2
            ' Local Z, the offset across the fence, is dropped.
            Dim local As Vec3 = ToFence(point)
            Return New Vec2(local.X, local.Y)
        End Function

        ''' <summary>
        ''' this is used to "project" a point IN THE FENCE back into the 3D space so that you know where to put it on the screen
        ''' </summary>
        Public Function Unproject(ByVal point As Vec2) As Vec3
            Dim p3 As Vec3 = ToStandard(New Vec3(point.X, point.Y, 0))
            If rtc Is Nothing Then Return p3
            ' The ray starts Width off the fence plane in local Z and is traced along vNormal
            ' toward the surface.
            Dim start As Vec3 = ToStandard(New Vec3(point.X, point.Y, Width))
            Dim o As GeometryTree.ManagedResult = rtc.TraceRay(start, vNormal)
            ' A negative t means the ray missed.
            If o.t >= 0 Then
                Return o.hit
            End If

            'if the local rtc didnt find anything, then try the outer rtc,if not, then.... ugh, something's wrong
            o = outerRtc.TraceRay(start, vNormal)
            If o.t >= 0 Then
                Return o.hit
            End If

            'if both failed, try tracing a group to average the results
            Const OFF As Double = 0.000001
            Dim zOff = New Vec3(0, 0, OFF)
            Dim xOff = New Vec3(lengthVec.X, lengthVec.Y, 0) * OFF
            Dim toks() As Vec3 = {start + zOff + xOff, start - zOff + xOff, start - zOff - xOff, start + zOff - xOff}
            Dim tot As Integer = 0
            Dim acc = 0.0
            For Each tok In toks
                o = outerRtc.TraceRay(tok, vNormal)
                If o.t >= 0 Then
                    acc += o.t
                    tot += 1
                End If

            Next
            If tot > 0 Then
                ' vNormal is a unit vector, so the mean t is a distance along it from start.
                Return start + vNormal * (acc / tot)
            End If

            'if we couldnt trace a new one, then use the original one, even though it was  probably clipped or outside the fence 
            '(it didnt intersect with our rtc so it had to be beyond the left or right of the fence (theoretically it couldnt be too high or low)
            Return p3
        End Function

        ''' <summary>
        ''' Returns the first hit within the segment, checking the inner tree before the outer one,
        ''' or Nothing if no tree is built.
        ''' </summary>
        Function IntersectLine(ByVal seg As LineSegment3) As Vec3?
            'we project ourselves off the edge of our cube in the normal, so we should only search for intersections with our own RTC
            If rtc Is Nothing Then Return Nothing
            Dim toks As Vec3 = seg.EndPoint - seg.StartPoint
            ' The direction is the unscaled segment vector, so t from 0 to 1 covers exactly the
            ' segment.
            Dim firstTrace = rtc.TraceRay(seg.StartPoint, toks)
            If firstTrace.t >= 0 AndAlso firstTrace.t <= 1 Then Return seg.StartPoint + toks * firstTrace.t
            firstTrace = outerRtc.TraceRay(seg.StartPoint, toks)
            If firstTrace.t >= 0 AndAlso firstTrace.t <= 1 Then Return seg.StartPoint + toks * firstTrace.t
            Return Nothing

        End Function

        Function ToFence(ByVal p As Vec3) As Vec3
            Return fenceTrans * p
        End Function

        Function ToStandard(ByVal p As Vec3) As Vec3
            Return standardTrans * p
        End Function

        'function to build and mesh a point pool and assign it to the mesh and rtc
        Private Sub BuildMesh(ByVal segPoints As List(Of Vec3), ByRef mesh As Mesh, ByRef rtc As GeometryTree, ByVal refine As Boolean)
            'this is the points that will make the triangle for the SVC tin
            Dim pointPool As List(Of Vec3), wInds As List(Of Integer)

            Dim mix = Miscellaneous.MakeIndexedPoints(segPoints, GeneralDEF.FULLDECTHRESH)

            pointPool = mix.Item1
            wInds = mix.Item2
            ' Only the points and indices are kept; the third item is disposed here.
            mix.Item3?.Dispose()

            'we need to convert the transform
            'since we're going to free all of the actual 3D coordinates out of the pointPool, then we're golden

            Dim bBox As New BoundingBox3d

            ' The box is gathered in standard coordinates before each point is moved to fence
            ' coordinates, because the tree holds triangles in standard coordinates.
            For i As Integer = 0 To pointPool.Count - 1
                bBox.Combine(pointPool(i))
                pointPool(i) = ToFence(pointPool(i))
            Next


            ' MaxEdgeLength = fence length / ln(bore count) / 8. With length 800 and 4 bores that
            ' is 800 / 1.386 / 8 ≈ 72.1. The two-bore guard keeps the log above zero.
            Dim sett = New MesherSettings() With {.Refine = refine, .MaxEdgeLength = lengthVec.Length / Math.Log(bores.Length) / 8, .MinAngle = 0, .C1Continuous = False}

            Dim m As Mesh = Nothing
            Using mesher = New Mesher(sett, Not refine)
                mesher.Mesh(pointPool, wInds, Nothing)
                m = mesher.GetMesh()
            End Using
            ' Meshing happens in the flat fence coordinates; the points are moved back to standard
            ' coordinates so world-space rays can hit them.
            mesh = New Mesh(New Points3(m.Points), m.Inds, False)
            mesh.Points.Transform(standardTrans)
            ' The tree bounds are grown by 1 on every side of the point box.
            bBox.ExpandBy(1, 1, 1)
            rtc?.Dispose()
            rtc = New GeometryTree(bBox.MinX, bBox.MaxX, bBox.MinY, bBox.MaxY, bBox.MinZ, bBox.MaxZ)
            'raytracer is adding an infinitesimal bit of code so that I dont have to keep setting an epsilon
            For i As Integer = 0 To mesh.Inds.Count - 1 Step 3
                Dim ind0 = mesh.Inds(i), ind1 = mesh.Inds(i + 1), ind2 = mesh.Inds(i + 2)
                ' Every triangle gets id 0; callers use only the hit point and t.
                rtc.AddTriangle(CULng(0), mesh.Points(ind0), mesh.Points(ind1), mesh.Points(ind2))
            Next
        End Sub


        Private Sub UpdateTransform()
            Dim forwAndBack = MakeVerticalBasisTransforms(pStart, lengthVec)
            fenceTrans = forwAndBack.Item1
            standardTrans = forwAndBack.Item2
        End Sub

        'this is an important function
        'it'll create the transforms the are necessary to transform between the screen z-up direction, and the 3D coordinates of the screen
        Public Shared Function MakeVerticalBasisTransforms(ByVal origin As Vec2, ByVal xAxisVec As Vec2) As (Mat4, Mat4)
            Dim xDir = New Vec3(xAxisVec.X, xAxisVec.Y, 0).Unit
            Dim yDir = New Vec3(0, 0, 1) 'these directions are based on LOCAL coordinates, ie the screen's x, y, and z
            Dim zDir = xDir.GetRotatedNeg90Z()
            ' The columns are the local axes, so inverting gives the standard-to-local rotation.
            Dim t = New Mat4(xDir.X, yDir.X, zDir.X, 0, xDir.Y, yDir.Y, zDir.Y, 0, xDir.Z, yDir.Z, zDir.Z, 0, 0, 0, 0, 1).GetInverted()
            'If the transform has to deal with translations.. we're going to chop them out here (I dont have a problem with that assumption


            Dim o = t * New Vec3(origin.X, origin.Y, 0)
            ' The translation is set so that origin maps to local (0,0,0).
            t.m03 = -o.X
            t.m13 = -o.Y
            t.m23 = -o.Z
            Dim i = t.GetInverted()
            Return (t, i)
        End Function

#Region "disposal"
        Private disposedValue As Boolean

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                    ' outerRtc is disposed whenever rtc exists, because RebuildFenceData builds
                    ' both.
                    If rtc IsNot Nothing Then
                        rtc.Dispose()
                        outerRtc.Dispose()
                    End If
                End If
                rtc = Nothing
                outerRtc = Nothing
            End If
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in 'Dispose(disposing As Boolean)' method
            Dispose(True)
        End Sub

#End Region
    End Class

End Namespace
