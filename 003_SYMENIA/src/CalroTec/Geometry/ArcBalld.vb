Imports System.Xml.Serialization

Namespace CalroTec.Geometry

    ''' <summary>
    ''' An arcball class for 3D visualising
    ''' </summary>
    <Serializable, XmlRoot("ArcBall")>
    Public Class ArcBalld
        Implements ICloneable

        ''' <summary>
        ''' There is a balance between:
        ''' 
        ''' (a) This length must be sufficiently large for the iterative rotation to be done within 
        ''' the geometry of the surface coordinate system,
        ''' 
        ''' and 
        ''' 
        ''' (b) This length must be as small as possible because rotations in high resolution
        ''' situations should be done in small increments.
        ''' 
        ''' </summary>
        ''' <remarks></remarks>
        Private Const ArcBallEpsilon As Double = 0.00001

        ''' <summary>
        ''' A new arcball reports that it needs saving until MarkAsSaved is called. Only a change of
        ''' Radius sets the flag again.
        ''' </summary>
        Private _notSaved As Boolean = True

#Region "Constructors"

        ''' <summary>
        ''' Default constructor
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal radius As Double)
            Me._radius = radius
        End Sub

        ''' <summary>
        ''' New ArcBalld
        ''' </summary>
        ''' <param name="a"></param>
        Public Sub New(ByVal a As ArcBalld)
            ' Only the radius is copied. The copy starts with the identity rotation and its own
            ' click and drag vectors.
            MemberCopy(a)
        End Sub

#End Region

#Region "Calculator"

        ''' <summary>
        ''' The sphere rotation matrix
        ''' </summary>
        <XmlIgnore>
        Public Property SphereRotation As Matrix3d
            Get
                Return _sphereRotation
            End Get
            Set(ByVal value As Matrix3d)
                ' The rotation is marked XmlIgnore, and assigning it leaves the save flag as it
                ' was.
                If _sphereRotation <> value Then
                    _sphereRotation = value
                End If
            End Set
        End Property

        Private _radius As Double = 10.0

        <XmlAttribute>
        Public Property Radius() As Double
            Get
                Return _radius
            End Get
            Set(ByVal value As Double)
                If _radius <> value Then
                    _radius = value
                    _notSaved = True
                End If
            End Set
        End Property

        Private _asymptoteFactor As Double = 15.0

        ''' <summary>
        ''' Clone the ArcBalld
        ''' </summary>
        ''' <returns></returns>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New ArcBalld(Me)
        End Function

        Private _savedClickVector As New Vector3d
        Private _savedDragVector As New Vector3d
        Private _sphereRotation As Matrix3d = Matrix3d.Identity()

        ''' <summary>
        ''' Set the mouse click location in the arc ball
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <remarks></remarks>
        Public Sub MouseClick(ByVal x As Double, ByVal y As Double)
            _savedClickVector = MapToSphere(New Vector2d(x, y))
        End Sub

        ''' <summary>
        ''' Calculate the rotation associated with the mouse drag
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function MouseDrag(ByVal x As Double, ByVal y As Double) As Vector4d
            ' Returns the click × drag axis in X, Y, Z and the click · drag dot product in W.
            ' MouseClick must run first, because it sets the start vector.
            _savedDragVector = MapToSphere(New Vector2d(x, y))
            Dim PerpendicularVector As Vector3d = _savedClickVector.Cross(_savedDragVector)
            Dim LastResult As New Vector4d(0, 0, 0, 1.0)

            ' Nearly parallel sphere vectors give a cross product no longer than ArcBallEpsilon.
            ' In that case the identity (0, 0, 0, 1) is returned.
            If PerpendicularVector.Length() > ArcBallEpsilon Then
                LastResult.X = PerpendicularVector.X
                LastResult.Y = PerpendicularVector.Y
                LastResult.Z = PerpendicularVector.Z
                LastResult.W = _savedClickVector.Dot(_savedDragVector)
            End If
            Return LastResult
        End Function

        ''' <summary>
        ''' Map x to the surface of a sphere
        ''' </summary>
        ''' <param name="x"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function MappingFunction(ByVal x As Double) As Double
            Dim f As Double = _asymptoteFactor ' Factor.
            Dim f2 As Double = Math.Pow(f, 2.0) ' Useful later.

            ' With f = 15, r ≈ -0.9289 and s ≈ 0.9333. Together they make a distance of 0 map to
            ' 0, a distance equal to Radius map to about 0.94, and large distances approach 1.
            ' Staying below 1 keeps the square root in MapToSphere real.
            Dim r As Double = 1.0 / f - 1.0 + 1.0 / (f + f2 * (1.0 - 1.0 / f))

            Dim s As Double = 1.0 - 1.0 / f

            ' x is the distance of the mouse on the screen from the center.
            x += r

            Return 1.0 / (2.0 * f) * (1.0 + f * x - Math.Sqrt(Math.Pow(f * x, 2.0) - 2.0 * f * x + 5.0)) + s
        End Function

        ''' <summary>
        ''' Parameterize the point into the sphere
        ''' </summary>
        ''' <param name="p">The mouse location</param>
        ''' <returns>The normalised surface coordinate</returns>
        Private Function MapToSphere(p As Vector2d) As Vector3d
            Dim l As Double = p.Length

            ' Scale to fit in unit sphere.
            p = p.Normalize()
            p *= MappingFunction(l / Radius)

            ' The height above the screen plane goes into X, and screen x and y go into Y and Z.
            ' The current sphere rotation is applied after that.
            Return SphereRotation * New Vector3d(Math.Sqrt(1.0 - Math.Pow(p.X, 2.0) - Math.Pow(p.Y, 2.0)), p.X, p.Y)
        End Function

#End Region

#Region "Interface methods"

        ''' <summary>
        ''' Does the object need saving?
        ''' </summary>
        ''' <returns>true if the object needs saving</returns>
        Public Overridable Function NeedsSaving() As Boolean

            Return _notSaved

        End Function

        ''' <summary>
        ''' Mark this object as saved
        ''' </summary>
        Public Overridable Sub MarkAsSaved()

            Me._notSaved = False

        End Sub

        ''' <summary>
        ''' Copy member content from an object
        ''' </summary>
        ''' <param name="obj"></param>
        Public Overridable Sub MemberCopy(obj As Object)

            If Not (Me Is obj) Then

                ' DirectCast throws for an object of another type, and a Nothing argument fails
                ' when its radius is read.
                Dim source As ArcBalld = DirectCast(obj, ArcBalld)
                Me._radius = source._radius

            End If

        End Sub

#End Region

    End Class

End Namespace
