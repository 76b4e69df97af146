' Represents an infinite plane as a point on it plus a unit normal, with the equation coefficients
' A, B, C and D derived from them. The plane can be built from a copy, a point and normal, three
' points, dip angles or an equation. Queries (evaluating a coordinate, signed distance,
' intersection, projection) use the equation, and transforms (matrix, Z rotation, translation)
' produce planes. Because the Normal setter normalizes, A·x+B·y+C·z+D is a true signed distance.
Imports System.Math
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SYMENIAUtilities.Geometry

Namespace CalroTec.Geometry

    <Serializable>
    Public Structure Plane3d
        ''' <summary>
        ''' Any point lying on the plane; together with Normal it fixes the offset D.
        ''' </summary>
        Public Point As Vector3d
        ''' <summary>
        ''' Kept unit length by the Normal setter, so every coefficient read through A, B and C is
        ''' normalized.
        ''' </summary>
        Private _normal As Vector3d
        Public Property Normal As Vector3d
            Get
                Return _normal
            End Get
            Set(value As Vector3d)
                _normal = value.Normalize
            End Set
        End Property
        <Xml.Serialization.XmlIgnore> Public Property A As Double
            Get
                Return Normal.X
            End Get
            Set(value As Double)
                Normal.X = value
            End Set
        End Property
        <Xml.Serialization.XmlIgnore> Public Property B As Double
            Get
                Return Normal.Y
            End Get
            Set(value As Double)
                Normal.Y = value
            End Set
        End Property
        <Xml.Serialization.XmlIgnore> Public Property C As Double
            Get
                Return Normal.Z
            End Get
            Set(value As Double)
                Normal.Z = value
            End Set
        End Property
        <Xml.Serialization.XmlIgnore> Public Property D As Double
            Get
                ' For a point P on the plane, N·P + D = 0, so D = -N·Point.
                Return -Point.Dot(Normal)
            End Get
            Private Set(value As Double)
                'D = -Point.Dot(Normal)
                'so we alter one of the Point coords
                If Math.Abs(Normal.Z) > Math.Abs(Normal.X) Then
                    ' The Point coordinate on the largest normal component is solved for, to avoid
                    ' dividing by a tiny value. Example: normal (0,0,1), Point (0,0,0) and value
                    ' -3 give Point.Z = 3.
                    Point.Z = -(value + Normal.X * Point.X + Normal.Y * Point.Y) / Normal.Z
                ElseIf Math.Abs(Normal.Y) > Math.Abs(Normal.X) Then
                    Point.Y = -(value + Normal.X * Point.X + Normal.Z * Point.Z) / Normal.Y
                Else
                    Point.X = -(value + Normal.Y * Point.Y + Normal.Z * Point.Z) / Normal.X
                End If
            End Set
        End Property
        <Xml.Serialization.XmlIgnore> Public ReadOnly Property Dip As Double
            Get
                ' The angle of the normal from vertical: a horizontal plane with normal (0,0,±1)
                ' gives asin(1) = 90°, so dip 0; a vertical plane with Normal.Z = 0 gives dip 90.
                Return 90 - Asin(Math.Abs(Normal.Z)).ToDegreesFromRadians
            End Get
        End Property
        <Xml.Serialization.XmlIgnore> Public ReadOnly Property DipDirection As Double
            Get
                Return Normal.GetRotationAngleXY.ToDegreesFromRadians
            End Get
        End Property
        <Xml.Serialization.XmlIgnore> Public ReadOnly Property Right As Vector3d
            Get
                Dim result As Vector3d
                ' When the normal is (0,0,1), both X and Y are 0 and the formula would give a zero
                ' vector, so the X axis is used instead.
                If Normal.Z = 1 Then
                    result = New Vector3d(1, 0, 0)
                Else
                    ' (Ny, -Nx, 0) dotted with the normal is Nx·Ny - Ny·Nx = 0, so this horizontal
                    ' vector lies in the plane.
                    result = New Vector3d(Normal.Y, -Normal.X, 0)
                End If
                Return result
            End Get
        End Property
        Public Sub New(plane As Plane3d)
            Me.New
            Me.Point = New Vector3d(plane.Point)
            Me.Normal = New Vector3d(plane.Normal)
        End Sub
        Public Sub New(point As Vector3d, normal As Vector3d)
            Me.New
            Me.Point = New Vector3d(point)
            Me.Normal = New Vector3d(normal)
        End Sub
        Public Sub New(p1 As Vector3d, p2 As Vector3d, p3 As Vector3d)
            Me.New
            Dim _A, _B, _C, _D As Double
            CalculatePlaneEquation(p1.X, p1.Y, p1.Z,
                                   p2.X, p2.Y, p2.Z,
                                   p3.X, p3.Y, p3.Z,
                                   _A, _B, _C, _D)
            ' _D is not needed: p1 fixes the offset, and the setter normalizes (_A,_B,_C).
            Me.Normal = New Vector3d(_A, _B, _C)
            Me.Point = New Vector3d(p1)
        End Sub
        Public Sub New(point As Vector3d, dipAngle As Double, dipDirection As Double)
            Me.New(point, DipToNormal(dipAngle, dipDirection))
        End Sub

        ''' <summary>
        ''' Constructs Plane3d from its equation A,B,C,D where A,B,C are normal components
        ''' </summary>
        Public Sub New(a As Double, b As Double, c As Double, d As Double)
            Me.New
            Me.Normal = New Vector3d(a, b, c)
            Me.Point = New Vector3d(0, 0, 0)
            ' Assigning D after Normal (already normalized) and the origin Point moves one
            ' coordinate of Point so that -Point·Normal equals d.
            Me.D = d
        End Sub
        ''' <summary>
        ''' For given points p1 and p2 constructs plane with normal lying in original plane xy.
        ''' </summary>
        Public Shared Function FromTwoPointsVertical(p1 As Vector3d, p2 As Vector3d) As Plane3d
            ' Only the XY direction from p1 to p2 is used. Turned by Rotate90, it becomes a
            ' horizontal normal, so the plane is vertical through p1.
            Dim v As Vector2d = (p2 - p1).ToVector2d
            v.Rotate90()
            v = v.Normalize
            Return New Plane3d(p1, v.ToVector3d)
        End Function
        ''' <summary>
        ''' For a given normal gets two other orthonormal vectors (forming orthonormal basis of space 
        ''' together with normalized input Normal)
        ''' </summary>
        Public Function GetTangentAndBinormal() As Tuple(Of Vector3d, Vector3d)
            Dim n As Vector3d = Normal
            Dim b1 As Vector3d
            ' b1 is perpendicular to n: n·b1 = nx·nz + ny·nz - nz·nx - nz·ny = 0.
            b1 = New Vector3d(n.Z, n.Z, -n.X - n.Y)
            If b1.X = 0 AndAlso b1.Y = 0 AndAlso b1.Z = 0 Then
                ' The first choice vanishes only when nz = 0 and nx = -ny, e.g. n ∝ (1,-1,0). This
                ' alternative, also perpendicular to n, then gives (a,a,a) and cannot also be zero
                ' for a nonzero normal.
                b1 = New Vector3d(-n.Y - n.Z, n.X, n.X)
            End If
            b1 = b1.Normalize
            ' b1 and n are unit and perpendicular, so their cross product is unit and completes
            ' the basis; normalizing absorbs rounding.
            Dim b2 As Vector3d = b1.Cross(n)
            b2 = b2.Normalize
            Return New Tuple(Of Vector3d, Vector3d)(b1, b2)
        End Function
        ''' <summary>
        ''' Plane:[Z,Dz]. Z=(-Dz-x*A-y*B)/C
        ''' </summary>
        Public Function GetZ(x As Double, y As Double) As Double
            ' Solves the equation for z; a plane with C = 0 yields infinity or NaN under Double
            ' division.
            Return (-D - x * A - y * B) / C
        End Function
        ''' <summary>
        ''' Plane:[Y,Dy]. Y=(-Dy-x*A-z*C)/B
        ''' </summary>
        Public Function GetY(x As Double, z As Double) As Double
            Return (-D - x * A - z * C) / B
        End Function
        ''' <summary>
        ''' Plane:[X,Dx]. X=(-Dx-y*B-z*C)/A
        ''' </summary>
        Public Function GetX(y As Double, z As Double) As Double
            Return (-D - y * B - z * C) / A
        End Function

        Public Function DistanceToPoint(p As Vector3d) As Double
            ' Because the normal is unit length, the equation value is the real distance.
            Return Math.Abs(A * p.X + B * p.Y + C * p.Z + D)
        End Function
        Public Function DistanceToPointSigned(p As Vector3d) As Double
            ' Positive on the side the normal points to. Example: Point (0,0,0) and normal (0,0,1)
            ' give 5 for (0,0,5).
            Return A * p.X + B * p.Y + C * p.Z + D
        End Function
        Public Function IsPointOnPositiveSide(p As Vector3d) As Boolean
            Return A * p.X + B * p.Y + C * p.Z + D >= 0
        End Function
        Public Function IntersectWithPlanes(plane1 As Plane3d, plane2 As Plane3d) As Vector3d
            Dim intersectionPoint As New Vector3d
            ' The combined equations of this plane and the two others are solved, writing the
            ' point into intersectionPoint; when the helper reports failure, Nothing is returned.
            If ThreePlanesIntersection(A, B, C, D,
                                      plane1.A, plane1.B, plane1.C, plane1.D,
                                      plane2.A, plane2.B, plane2.C, plane2.D,
                                       intersectionPoint.X, intersectionPoint.Y, intersectionPoint.Z) Then
                Return intersectionPoint
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Intersection with the segment from lineStart to lineEnd. Returns Nothing if they are parallel
        ''' or the intersection lies outside the segment
        ''' </summary>
        Public Function IntersectWithLine(lineStart As Vector3d, lineEnd As Vector3d) As Vector3d
            Dim p1p2 As Vector3d = lineEnd - lineStart
            ' Substituting S + t·(E - S) into the equation gives t = (-D - N·S) / (N·(E - S)).
            ' Example: plane z = 0 with S = (0,0,-1) and E = (0,0,3) gives D1 = 1, D2 = 4, t =
            ' 0.25 and the point (0,0,0).
            Dim D1 As Double = -D - (A * lineStart.X + B * lineStart.Y + C * lineStart.Z)
            Dim D2 As Double = A * p1p2.X + B * p1p2.Y + C * p1p2.Z
            'line is parallel or embedded into the plane
            If Math.Abs(D2) < 0.00000000000001 Then Return Nothing
            Dim t As Double = D1 / D2
            ' t between 0 and 1 limits the hit to the segment itself, endpoints included.
            If t >= 0 AndAlso t <= 1 Then
                Return lineStart + p1p2 * t
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' returns matrix that transforms global coord system
        ''' to local plane origin at X0,(1,0,*), X0Y0,(1,1,*), X0+Y0,(*,1,1) 
        ''' </summary>
        Public Function GetTransformToLocalCoords() As Matrix4d
            ' The local axes are: the horizontal projection of the normal, world up, and their
            ' cross product running horizontally along the plane.
            Dim newX = New Vector3d(A, B, 0).Normalize
            Dim newZ = New Vector3d(0, 0, 1)
            Dim newY = newX.Cross(newZ).Normalize
            Dim d1 As Double
            If Math.Abs(A) > Math.Abs(B) Then
                ' newX.X / A equals 1/√(A²+B²), so either branch gives d1 = D/√(A²+B²). The larger
                ' of A and B is the divisor, keeping it away from zero.
                d1 = newX.X * D / A
            Else
                d1 = newX.Y * D / B
            End If
            ' The rows map world points to (along-plane horizontal, z, horizontal offset); for a
            ' vertical plane the third row is the signed distance, zero on the plane.
            Return New Matrix4d(newY.X, newY.Y, newY.Z, 0,
                                newZ.X, newZ.Y, newZ.Z, 0,
                                newX.X, newX.Y, newX.Z, d1,
                                0, 0, 0, 1)
        End Function
        ''' <summary>
        ''' From:ProximousClipper
        ''' </summary>
        Public Function PlanePointNearestPoint(point As Vector3d) As Vector3d
            Dim distancre As Double = DistanceToPointSigned(point)
            ' Stepping back along the unit normal by the signed distance lands on the plane:
            ' (0,0,5) projects to (0,0,0) on z = 0.
            Return point - distancre * Normal
        End Function
        Public Function TransformBy(matrix As Matrix4d) As Plane3d
            ' The normal uses the inverse transpose of the rotation part, so it stays
            ' perpendicular when the matrix scales unevenly.
            Return New Plane3d(matrix * Point, (matrix.GetRotation.Inverse.Transpose * Normal).Normalize)
        End Function
        Public Sub RotateZ(origin As Vector2d, angle As Double)
            Me.Point.RotateZ(origin, angle)
            Me.Normal.RotateZ(angle)
        End Sub
        Public Function Translate(direction As Vector3d) As Plane3d
            ' Translation moves only the point; orientation is unchanged.
            Return New Plane3d(Me.Point + direction, Me.Normal)
        End Function
        Private Shared Function DipToNormal(dipAngle As Double, dipDirection As Double) As Vector3d
            Dim vResult As New Vector3d(1, 0, 0)
            ' A dipAngle of 90 gives no Y rotation, so the normal stays horizontal and the plane
            ' is vertical, matching Dip returning 90 when Normal.Z is 0.
            vResult.RotateY(0, 0, 90 - dipAngle)
            vResult.RotateZ(-dipDirection)
            Return vResult
        End Function
    End Structure

End Namespace
