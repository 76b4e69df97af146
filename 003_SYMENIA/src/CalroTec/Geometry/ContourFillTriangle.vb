Option Explicit On
Option Infer Off

Namespace CalroTec.Geometry

    ''' <summary>
    ''' Represents a triangle in a 3D triangulation used for contour fill.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' The ContourFillTriangled class is used to store the geometric properties of each triangle, such as its vertices and color. 
    ''' The vertices are stored as double precision values for high precision.
    ''' </para>
    ''' <para>
    ''' This class also handles scaling, surface normal and translation.
    ''' It ensures that the properties of the triangle are always up to date.
    ''' </para>
    ''' </remarks>
    <Serializable(), System.Xml.Serialization.XmlRootAttribute("ContourFillTriangle")>
    Public Class ContourFillTriangled

        ''' <summary>
        ''' Starts True, and neither the constructors nor MemberCopy clear it, so a new or copied
        ''' triangle reports NeedsSaving until MarkAsSaved is called.
        ''' </summary>
        Private _notSaved As Boolean = True

        Private _sourceID As Integer = -1
        ''' <summary>
        ''' Gets or sets the source ID of the contour fill triangle.
        ''' </summary>
        ''' <value>
        ''' The source ID of the contour fill triangle. 
        ''' </value>
        Public Property SourceID() As Integer
            Get
                Return _sourceID
            End Get
            Set(ByVal Value As Integer)
                If (_sourceID <> Value) Then
                    _sourceID = Value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Layout of _data: raw vertices in 0–8, scaled vertices in 9–17 and the face normal in
        ''' 18–20. Data serializes all 21 values in this order.
        ''' </summary>
        Private Const I_X0 As Integer = 0
        Private Const I_Y0 As Integer = 1
        Private Const I_Z0 As Integer = 2
        Private Const I_X1 As Integer = 3
        Private Const I_Y1 As Integer = 4
        Private Const I_Z1 As Integer = 5
        Private Const I_X2 As Integer = 6
        Private Const I_Y2 As Integer = 7
        Private Const I_Z2 As Integer = 8
        Private Const I_X0SCALED As Integer = 9
        Private Const I_Y0SCALED As Integer = 10
        Private Const I_Z0SCALED As Integer = 11
        Private Const I_X1SCALED As Integer = 12
        Private Const I_Y1SCALED As Integer = 13
        Private Const I_Z1SCALED As Integer = 14
        Private Const I_X2SCALED As Integer = 15
        Private Const I_Y2SCALED As Integer = 16
        Private Const I_Z2SCALED As Integer = 17
        Private Const I_XN As Integer = 18
        Private Const I_YN As Integer = 19
        Private Const I_ZN As Integer = 20
        Private _data(20) As Double
        ''' <summary>
        ''' Gets or sets the data of the contour fill triangle.
        ''' </summary>
        ''' <value>
        ''' The data of the triangle, represented as a string.
        ''' </value>
        Public Property Data() As String
            Get
                ' Writes all 21 values, so the scaled vertices and the normal are stored along
                ' with the raw ones.
                Return SVCommon.Utilities.Conversion.Array1DToString(_data, -1)
            End Get
            Set(ByVal Value As String)
                Dim a() As Double = SVCommon.Utilities.Conversion.StringToArray1D_Double(Value)
                Dim c As Integer = 0
                If a IsNot Nothing Then
                    ' A shorter array fills only the leading slots; the rest are zeroed by the
                    ' next loop. A longer one is truncated to 21 values. A null parse result
                    ' zeroes everything.
                    c = Math.Min(_data.Length, a.Length)
                End If
                For i As Integer = 0 To c - 1
                    _data(i) = a(i)
                Next i
                ' Zeroing rather than keeping old values means a string carrying only the 9 raw
                ' coordinates leaves the scaled vertices and normal at 0 until RescaleNormal runs.
                For i As Integer = c To _data.Length - 1
                    _data(i) = 0
                Next i
                _notSaved = True
            End Set
        End Property

        Public ReadOnly Property X0() As Double
            Get
                ' The public vertex properties expose the scaled copy, not the raw input, so
                ' callers see the result of the last RescaleNormal.
                Return _data(I_X0SCALED)
            End Get
        End Property

        Public ReadOnly Property Y0() As Double
            Get
                Return _data(I_Y0SCALED)
            End Get
        End Property

        Public ReadOnly Property Z0() As Double
            Get
                Return _data(I_Z0SCALED)
            End Get
        End Property

        Public ReadOnly Property X1() As Double
            Get
                Return _data(I_X1SCALED)
            End Get
        End Property

        Public ReadOnly Property Y1() As Double
            Get
                Return _data(I_Y1SCALED)
            End Get
        End Property

        Public ReadOnly Property Z1() As Double
            Get
                Return _data(I_Z1SCALED)
            End Get
        End Property

        Public ReadOnly Property X2() As Double
            Get
                Return _data(I_X2SCALED)
            End Get
        End Property

        Public ReadOnly Property Y2() As Double
            Get
                Return _data(I_Y2SCALED)
            End Get
        End Property

        Public ReadOnly Property Z2() As Double
            Get
                Return _data(I_Z2SCALED)
            End Get
        End Property

        ''' <summary>
        ''' The normal is valid only after RescaleNormal; an all-zero normal is reported as invalid
        ''' by IsNormalValid.
        ''' </summary>
        Public ReadOnly Property XN() As Double
            Get
                Return _data(I_XN)
            End Get
        End Property

        Public ReadOnly Property YN() As Double
            Get
                Return _data(I_YN)
            End Get
        End Property

        Public ReadOnly Property ZN() As Double
            Get
                Return _data(I_ZN)
            End Get
        End Property

        Private _color(2) As Byte
        ''' <summary>
        ''' Gets or sets the color of the contour fill triangle.
        ''' </summary>
        ''' <value>
        ''' An array of 3 bytes representing the red, green, and blue components of the color, respectively.
        ''' </value>
        Public Property Color() As Byte()
            Get
                ' Returns the internal array, so writing its elements directly bypasses the change
                ' check and does not set _notSaved.
                Return _color
            End Get
            Set(ByVal Value As Byte())
                ' Reads Value(0) to Value(2), so the array needs at least three elements. The
                ' values are copied, so the caller's array is not kept.
                If (_color(0) <> Value(0)) OrElse (_color(1) <> Value(1)) OrElse (_color(2) <> Value(2)) Then
                    _color(0) = Value(0)
                    _color(1) = Value(1)
                    _color(2) = Value(2)
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Default constructor
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Constructor for 2D triangle class
        ''' </summary>
        ''' <param name="sourceID">source grid number</param>
        ''' <param name="c">color</param>
        ''' <param name="x0">1st vertex X location</param>
        ''' <param name="y0">1st vertex Y location</param>
        ''' <param name="x1">2nd vertex X location</param>
        ''' <param name="y1">2nd vertex Y location</param>
        ''' <param name="x2">3rd vertex X location</param>
        ''' <param name="y2">3rd vertex Y location</param>
        Public Sub New(ByVal sourceID As Integer, ByVal c() As Byte, ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
            _sourceID = sourceID
            _data(I_X0) = x0
            _data(I_Y0) = y0
            ' The 2D form stores Z as 0 in both the raw and scaled slots. The normal keeps its
            ' default of 0, so IsNormalValid is False until RescaleNormal runs.
            _data(I_Z0) = 0
            _data(I_X1) = x1
            _data(I_Y1) = y1
            _data(I_Z1) = 0
            _data(I_X2) = x2
            _data(I_Y2) = y2
            _data(I_Z2) = 0
            ' Scaled slots start equal to the raw ones, so the vertex properties are usable before
            ' any rescale.
            _data(I_X0SCALED) = x0
            _data(I_Y0SCALED) = y0
            _data(I_Z0SCALED) = 0
            _data(I_X1SCALED) = x1
            _data(I_Y1SCALED) = y1
            _data(I_Z1SCALED) = 0
            _data(I_X2SCALED) = x2
            _data(I_Y2SCALED) = y2
            _data(I_Z2SCALED) = 0
            ' Requires c to have at least three elements; the values are copied, not referenced.
            _color(0) = c(0)
            _color(1) = c(1)
            _color(2) = c(2)
        End Sub

        ''' <summary>
        ''' Constructor for 3D triangle class
        ''' </summary>
        ''' <param name="sourceID">source grid number</param>
        ''' <param name="c">color</param>
        ''' <param name="x0">1st vertex X location</param>
        ''' <param name="y0">1st vertex Y location</param>
        ''' <param name="z0">1st vertex Z location</param>
        ''' <param name="x1">2nd vertex X location</param>
        ''' <param name="y1">2nd vertex Y location</param>
        ''' <param name="z1">2nd vertex Z location</param>
        ''' <param name="x2">3rd vertex X location</param>
        ''' <param name="y2">3rd vertex Y location</param>
        ''' <param name="z2">3rd vertex Z location</param>
        Public Sub New(ByVal sourceID As Integer, ByVal c() As Byte, ByVal x0 As Double, ByVal y0 As Double, ByVal z0 As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double)
            _sourceID = sourceID
            _data(I_X0) = x0
            _data(I_Y0) = y0
            _data(I_Z0) = z0
            _data(I_X1) = x1
            _data(I_Y1) = y1
            _data(I_Z1) = z1
            _data(I_X2) = x2
            _data(I_Y2) = y2
            _data(I_Z2) = z2
            _data(I_X0SCALED) = x0
            _data(I_Y0SCALED) = y0
            _data(I_Z0SCALED) = z0
            _data(I_X1SCALED) = x1
            _data(I_Y1SCALED) = y1
            _data(I_Z1SCALED) = z1
            _data(I_X2SCALED) = x2
            _data(I_Y2SCALED) = y2
            _data(I_Z2SCALED) = z2
            _data(I_XN) = 0
            _data(I_YN) = 0
            _data(I_ZN) = 0
            _color(0) = c(0)
            _color(1) = c(1)
            _color(2) = c(2)
        End Sub

        ''' <summary>
        ''' Copy constructor for ContourFillTriangled object
        ''' </summary>
        ''' <param name="s">Object to copy data from</param>
        Public Sub New(ByVal s As ContourFillTriangled)
            MemberCopy(s)
        End Sub

        ''' <summary>
        ''' Rescales the normal of the contour fill triangle.
        ''' </summary>
        ''' <param name="scaleX">The scaling factor for the x-axis.</param>
        ''' <param name="scaleY">The scaling factor for the y-axis.</param>
        ''' <param name="scaleZ">The scaling factor for the z-axis.</param>
        ''' <param name="scaleOrigin">The origin point for the scaling.</param>
        Public Sub RescaleNormal(ByVal scaleX As Double, ByVal scaleY As Double, ByVal scaleZ As Double, ByVal scaleOrigin As Vector3d)
            RescaleNormal(scaleX, scaleY, scaleZ, scaleOrigin, 0.0, 0.0, 0.0)
        End Sub

        ''' <summary>
        ''' Rescales the normal of the contour fill triangle.
        ''' </summary>
        ''' <param name="scaleX">The scaling factor for the x-axis.</param>
        ''' <param name="scaleY">The scaling factor for the y-axis.</param>
        ''' <param name="scaleZ">The scaling factor for the z-axis.</param>
        ''' <param name="scaleOrigin">The origin point for the scaling.</param>
        ''' <param name="offsetX">The offset for the x-axis.</param>
        ''' <param name="offsetY">The offset for the y-axis.</param>
        ''' <param name="offsetZ">The offset for the z-axis.</param>
        Public Sub RescaleNormal(ByVal scaleX As Double, ByVal scaleY As Double, ByVal scaleZ As Double, ByVal scaleOrigin As Vector3d, ByVal offsetX As Double, ByVal offsetY As Double, ByVal offsetZ As Double)

            ' With a scale of exactly 1 the origin term cancels, so only the offset is applied and
            ' scaleOrigin.X is not read. If all three scales are 1, scaleOrigin may be Nothing.
            If scaleX = 1.0 Then
                _data(I_X0SCALED) = _data(I_X0) - offsetX

                _data(I_X1SCALED) = _data(I_X1) - offsetX

                _data(I_X2SCALED) = _data(I_X2) - offsetX
            Else
                ' Scales about the origin and then subtracts the offset: origin X 10, raw x 12,
                ' scale 2 and offset 1 give 10 + 2·2 − 1 = 13.
                _data(I_X0SCALED) = scaleOrigin.X + (_data(I_X0) - scaleOrigin.X) * scaleX - offsetX

                _data(I_X1SCALED) = scaleOrigin.X + (_data(I_X1) - scaleOrigin.X) * scaleX - offsetX

                _data(I_X2SCALED) = scaleOrigin.X + (_data(I_X2) - scaleOrigin.X) * scaleX - offsetX
            End If

            If scaleY = 1.0 Then
                _data(I_Y0SCALED) = _data(I_Y0) - offsetY

                _data(I_Y1SCALED) = _data(I_Y1) - offsetY

                _data(I_Y2SCALED) = _data(I_Y2) - offsetY
            Else
                _data(I_Y0SCALED) = scaleOrigin.Y + (_data(I_Y0) - scaleOrigin.Y) * scaleY - offsetY

                _data(I_Y1SCALED) = scaleOrigin.Y + (_data(I_Y1) - scaleOrigin.Y) * scaleY - offsetY

                _data(I_Y2SCALED) = scaleOrigin.Y + (_data(I_Y2) - scaleOrigin.Y) * scaleY - offsetY
            End If

            If scaleZ = 1.0 Then
                _data(I_Z0SCALED) = _data(I_Z0) - offsetZ

                _data(I_Z1SCALED) = _data(I_Z1) - offsetZ

                _data(I_Z2SCALED) = _data(I_Z2) - offsetZ
            Else
                _data(I_Z0SCALED) = scaleOrigin.Z + (_data(I_Z0) - scaleOrigin.Z) * scaleZ - offsetZ

                _data(I_Z1SCALED) = scaleOrigin.Z + (_data(I_Z1) - scaleOrigin.Z) * scaleZ - offsetZ

                _data(I_Z2SCALED) = scaleOrigin.Z + (_data(I_Z2) - scaleOrigin.Z) * scaleZ - offsetZ
            End If

            'get new normal based on scaled values
            Dim temp() As Double = SYMENIAUtilities.Geometry.GetFaceNormal(_data(I_X0SCALED), _data(I_Y0SCALED), _data(I_Z0SCALED), _data(I_X1SCALED), _data(I_Y1SCALED), _data(I_Z1SCALED), _data(I_X2SCALED), _data(I_Y2SCALED), _data(I_Z2SCALED))

            _data(I_XN) = temp(0)

            _data(I_YN) = temp(1)

            _data(I_ZN) = temp(2)
        End Sub

        ''' <summary>
        ''' Invalidates the normal of the contour fill triangle.
        ''' </summary>
        Public Sub InvalidateNormal()
            ' Zero in all three components is the marker IsNormalValid treats as invalid.
            _data(I_XN) = 0.0

            _data(I_YN) = 0.0

            _data(I_ZN) = 0.0
        End Sub

        ''' <summary>
        ''' Checks if the normal of the contour fill triangle is valid.
        ''' </summary>
        ''' <returns>True if the normal is valid, otherwise False.</returns>
        Public Function IsNormalValid() As Boolean
            If _data(I_XN) <> 0.0 OrElse _data(I_YN) <> 0.0 OrElse _data(I_ZN) <> 0.0 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Indicates whether or not the contour fill triangle needs to be saved.
        ''' </summary>
        ''' <returns>True indicates data needs to be saved, false otherwise</returns>
        Public Overridable Function NeedsSaving() As Boolean
            Return _notSaved
        End Function

        ''' <summary>
        ''' Marks contour fill triangle as saved
        ''' </summary>
        Public Overridable Sub MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Copies information between objects of the same class into current instance.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            ' Self-copy returns early, before the cast.
            If Object.ReferenceEquals(Me, obj) Then
                Exit Sub
            End If
            'cast to the correct class
            Dim source As ContourFillTriangled = CType(obj, ContourFillTriangled)

            'if we are here then we are using different instances
            _sourceID = source._sourceID

            ' Copies raw, scaled and normal values, so the copy needs no rescale. _notSaved is not
            ' copied.
            For i As Integer = 0 To _data.Length - 1
                _data(i) = source._data(i)
            Next

            For i As Integer = 0 To _color.Length - 1
                _color(i) = source._color(i)
            Next
        End Sub

        ''' <summary>
        ''' Validates contour fill triangled data to make sure it is consistent
        ''' </summary>
        Public Sub Validate()

        End Sub

    End Class

    ''' <summary>
    ''' Orders triangles by RGB color with red as the most significant byte, so triangles of the
    ''' same color become adjacent after sorting.
    ''' </summary>
    Public Class ContourFillTriangledByColorComparer
        Implements IComparer
        Implements IComparer(Of ContourFillTriangled)

        ''' <summary>
        ''' Compares color of triangles stored in objects for sorting by color. Normally only used for layers.
        ''' </summary>
        ''' <param name="a">First object to compare</param>
        ''' <param name="b">Second object to compare</param>
        ''' <returns>0 if equal, 1 if first larger by color, -1 if first smaller by color</returns>
        Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim t1 As ContourFillTriangled = CType(a, ContourFillTriangled)
            Dim t2 As ContourFillTriangled = CType(b, ContourFillTriangled)
            Return Compare(t1, t2)
        End Function

        ''' <summary>
        ''' Compares colors of triangles for sorting by color
        ''' </summary>
        ''' <param name="a">First object to compare</param>
        ''' <param name="b">Second object to compare</param>
        ''' <returns>0 if equal, 1 if first larger by color, -1 if first smaller by color</returns>
        Public Function Compare(ByVal a As ContourFillTriangled, ByVal b As ContourFillTriangled) As Integer Implements System.Collections.Generic.IComparer(Of ContourFillTriangled).Compare
            ' Packs the color into one 24-bit integer: (1,2,3) gives 65536 + 512 + 3 = 66051. The
            ' maximum, 16,777,215, fits in Integer. A null triangle throws here.
            Dim ac As Integer = a.Color(0) * 256 * 256 + a.Color(1) * 256 + a.Color(2)
            Dim bc As Integer = b.Color(0) * 256 * 256 + b.Color(1) * 256 + b.Color(2)

            Return ac.CompareTo(bc)
        End Function


    End Class

End Namespace
