Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
''' <summary>
''' A triangle in the partition, given by three corners; their order sets which way the plane normal
''' points.
''' </summary>
Public Class BSPTriangle
    Implements IBspObject

    Private _pnt0 As Vector3d
    Private _pnt1 As Vector3d
    Private _pnt2 As Vector3d

    ''' <summary>
    ''' The triangle 0th point
    ''' </summary>
    Public ReadOnly Property Pnt0 As Vector3d
        Get
            Return _pnt0
        End Get
    End Property

    ''' <summary>
    ''' The triangle 1st point
    ''' </summary>
    Public ReadOnly Property Pnt1 As Vector3d
        Get
            Return _pnt1
        End Get
    End Property

    ''' <summary>
    ''' The triangle 2nd point
    ''' </summary>
    Public ReadOnly Property Pnt2 As Vector3d
        Get
            Return _pnt2
        End Get
    End Property

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    ''' <param name="pnt0">The triangle 0th point</param>
    ''' <param name="pnt1">The triangle 1st point</param>
    ''' <param name="pnt2">The triangle 2nd point</param>
    Public Sub New(ByVal pnt0 As Vector3d, ByVal pnt1 As Vector3d, ByVal pnt2 As Vector3d)
        _pnt0 = pnt0
        _pnt1 = pnt1
        _pnt2 = pnt2
    End Sub

    ''' <summary>
    ''' Determines whether any two of the triangle points are equivalent, so that the triangle is not a 2D figure
    ''' </summary>
    Public ReadOnly Property Degenerate As Boolean
        Get
            Return _pnt0.EquivalentTo(_pnt1, 3) OrElse _pnt1.EquivalentTo(_pnt2, 3) OrElse _pnt2.EquivalentTo(_pnt0, 3)
        End Get
    End Property

    ''' <summary>
    ''' Returns the bounding points
    ''' </summary>
    Public Function GetBounds() As System.Collections.Generic.List(Of Vector3d) Implements IBspObject.GetBounds
        Return New System.Collections.Generic.List(Of Vector3d) From {_pnt0, _pnt1, _pnt2}
    End Function

    ''' <summary>
    ''' Gets the triangle plane
    ''' </summary>
    Public Function GetPlane() As Vector4d Implements IBspObject.GetPlane
        Dim vec1 = _pnt1 - _pnt0
        Dim vec2 = _pnt2 - _pnt0
        ' The cross product of the two edges from pnt0 gives a normal that follows the winding
        ' pnt0, pnt1, pnt2.
        Dim nrm As Vector3d = vec1.Cross(vec2).Normalize
        ' W = -n·pnt0, so n·p + W is zero for every point p on the triangle's plane.
        Return New Vector4d(nrm.X, nrm.Y, nrm.Z, -nrm.Dot(_pnt0))
    End Function

    ''' <summary>
    ''' Splits the triangle according to the plane into 3 triangles where 2 lie on the same side
    ''' and 1 lies on the opposite side, and returns those which are not degenerate.
    ''' </summary>
    ''' <param name="plane">The plane used for intersection points calculation</param>
    ''' <returns>The list of resulting non-degenerate triangles</returns>
    Public Function Split(ByVal plane As Vector4d) As List(Of IBspObject) Implements IBspObject.Split

        'calculates the triangle points intersections with the plane
        Dim rayOrigin = New Vector3d(-plane.X * plane.W, -plane.Y * plane.W, -plane.Z * plane.W)
        ' With a unit normal, rayOrigin is the point of the plane nearest the origin. For example,
        ' x = 1 gives (1,0,0, -1) and the point (1,0,0).
        Dim rayDirection = plane.ToVector3d()
        ' t is where the edge meets the plane, as a fraction from its first corner. For pnt0
        ' (0,0,0), pnt1 (2,0,0) and the plane x = 1, t0 is 0.5.
        Dim t0 = rayDirection.Dot(rayOrigin - _pnt0) / rayDirection.Dot(_pnt1 - _pnt0)
        Dim t1 = rayDirection.Dot(rayOrigin - _pnt1) / rayDirection.Dot(_pnt2 - _pnt1)
        Dim t2 = rayDirection.Dot(rayOrigin - _pnt2) / rayDirection.Dot(_pnt0 - _pnt2)
        Dim cutPnt0 = _pnt0 + t0 * (_pnt1 - _pnt0)
        Dim cutPnt1 = _pnt1 + t1 * (_pnt2 - _pnt1)
        Dim cutPnt2 = _pnt2 + t2 * (_pnt0 - _pnt2)
        ' The edge whose t lies furthest from 0.5 is taken as the uncut edge. The corner opposite
        ' it is alone on its side.
        Dim dt0 = Math.Abs(t0 - 0.5)
        Dim dt1 = Math.Abs(t1 - 0.5)
        Dim dt2 = Math.Abs(t2 - 0.5)
        Dim result = New List(Of IBspObject)

        Dim frontTriangle1 As BSPTriangle
        Dim backTriangle As BSPTriangle
        Dim frontTriangle2 As BSPTriangle
        If dt0 < dt2 AndAlso dt1 < dt2 Then
            ' The first triangle holds the lone corner. The other two fill the quadrilateral on
            ' the other side.
            frontTriangle1 = CloneWithNewData(_pnt1, cutPnt1, cutPnt0)
            backTriangle = CloneWithNewData(_pnt0, cutPnt0, cutPnt1)
            frontTriangle2 = CloneWithNewData(_pnt0, cutPnt1, _pnt2)
        ElseIf dt1 < dt0 AndAlso dt2 < dt0 Then
            frontTriangle1 = CloneWithNewData(_pnt2, cutPnt2, cutPnt1)
            backTriangle = CloneWithNewData(_pnt1, cutPnt1, cutPnt2)
            frontTriangle2 = CloneWithNewData(_pnt1, cutPnt2, _pnt0)
        Else
            frontTriangle1 = CloneWithNewData(_pnt0, cutPnt0, cutPnt2)
            backTriangle = CloneWithNewData(_pnt2, cutPnt2, cutPnt0)
            frontTriangle2 = CloneWithNewData(_pnt2, cutPnt0, _pnt1)
        End If

        ' A cut through a corner makes a cut point equal that corner. Such pieces are dropped, so
        ' fewer than three may be returned.
        If Not frontTriangle1.Degenerate Then
            result.Add(frontTriangle1)
        End If
        If Not backTriangle.Degenerate Then
            result.Add(backTriangle)
        End If
        If Not frontTriangle2.Degenerate Then
            result.Add(frontTriangle2)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Derived classes can override this so that the split pieces are made as their own type.
    ''' </summary>
    Protected Overridable Function CloneWithNewData(ByVal pnt0 As Vector3d, ByVal pnt1 As Vector3d, ByVal pnt2 As Vector3d) As BSPTriangle
        Return New BSPTriangle(pnt0, pnt1, pnt2)
    End Function
End Class
End Namespace
