' Defines small value types for 2D and 3D points, in Single and Double precision, for XML
' serialization and conversion to and from the vector types. Coordinates are written as XML
' attributes, while SELECTED is excluded from XML. The copy constructors copy only coordinates, so
' SELECTED starts as False in a copy. IsValid treats a coordinate equal to the type's MinValue as
' not set. SIMPLE_2D_POINT_D can also read coordinates from child elements but writes only
' attributes.
Imports System.IO
Imports System.Xml.Serialization

Namespace CalroTec.Geometry
    ''' <summary>
    ''' Simple Point class used for serialization, conversion and I/O purposes
    ''' </summary>
    <Serializable, XmlRoot("Point")> Public Structure SIMPLE_2D_POINT_F
        ''' <summary>
        ''' Written as XML attributes named after the fields, for example X="1.5".
        ''' </summary>
        <XmlAttribute> Public X As Single
        <XmlAttribute> Public Y As Single
        <XmlIgnore> Public SELECTED As Boolean

        Public Sub New(x As Single, y As Single)
            Me.X = x
            Me.Y = y
        End Sub
        Public Sub New(p As SIMPLE_2D_POINT_F)
            X = p.X
            Y = p.Y
        End Sub
        Public Sub New(p As Vector2f)
            X = p.X
            Y = p.Y
        End Sub
        Public Overrides Function ToString() As String
            ' The default format is three fixed decimals, so (1.5, 2) prints as 1.500, 2.000. The
            ' decimal separator follows the current culture.
            Return ToString("F3")
        End Function
        Public Overloads Function ToString(format As String) As String
            Return X.ToString(format) & ", " & Y.ToString(format)
        End Function
        Public Function ToVector2f() As Vector2f
            Return New Vector2f(Me)
        End Function
        ''' <summary>
        ''' A point is invalid if either coordinate equals Single.MinValue. The default (0, 0)
        ''' counts as valid.
        ''' </summary>
        Public Function IsValid() As Boolean
            If Me.X = Single.MinValue Then
                Return False
            End If
            If Me.Y = Single.MinValue Then
                Return False
            End If
            Return True
        End Function
        Public Sub SetValues(x As Single, y As Single)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure
    ''' <summary>
    ''' Simple Point class used for serialization, conversion and I/O purposes
    ''' </summary>
    <Serializable, XmlRoot("Point")> Public Structure SIMPLE_2D_POINT_D
        <XmlAttribute> Public X As Double
        <XmlAttribute> Public Y As Double
        <XmlIgnore> Public SELECTED As Boolean
        ''' <summary>
        ''' Older model files hold a point as child elements x, y (and z, Key): these read them and
        ''' are never written.
        ''' </summary>
        <XmlElement("x")> Public Property ElementX As Double
            Get
                Return X
            End Get
            Set(value As Double)
                X = value
            End Set
        End Property
        <XmlElement("y")> Public Property ElementY As Double
            Get
                Return Y
            End Get
            Set(value As Double)
                Y = value
            End Set
        End Property
        ''' <summary>
        ''' XmlSerializer calls a ShouldSerialize method named after the property before writing it.
        ''' Returning False keeps these elements out of the output while still allowing them to be
        ''' read.
        ''' </summary>
        Public Function ShouldSerializeElementX() As Boolean
            Return False
        End Function
        Public Function ShouldSerializeElementY() As Boolean
            Return False
        End Function

        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub
        Public Sub New(p As SIMPLE_2D_POINT_D)
            X = p.X
            Y = p.Y
        End Sub
        Public Sub New(p As Vector2d)
            X = p.X
            Y = p.Y
        End Sub
        ''' <summary>
        ''' Rounds both coordinates to three decimals, so 12.34567 becomes 12.346. Math.Round
        ''' without a mode sends exact midpoints to the even digit.
        ''' </summary>
        Public Sub RoundToGeoDec()
            X = Math.Round(X, 3)
            Y = Math.Round(Y, 3)
        End Sub
        Public Overrides Function ToString() As String
            Return ToString("F3")
        End Function
        Public Overloads Function ToString(format As String) As String
            Return X.ToString(format) & ", " & Y.ToString(format)
        End Function
        Public Function ToVector2d() As Vector2d
            Return New Vector2d(Me)
        End Function
        Public Function IsValid() As Boolean
            If Me.X = Double.MinValue Then
                Return False
            End If
            If Me.Y = Double.MinValue Then
                Return False
            End If
            Return True
        End Function
    End Structure
    <Serializable, XmlRoot("Point")> Public Structure SIMPLE_3D_POINT_F
        <XmlAttribute> Public X As Single
        <XmlAttribute> Public Y As Single
        <XmlAttribute> Public Z As Single
        <XmlIgnore> Public SELECTED As Boolean

        Public Sub New(x As Single, y As Single, z As Single)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
        Public Sub New(p As SIMPLE_3D_POINT_F)
            X = p.X
            Y = p.Y
            Z = p.Z
        End Sub
        Public Sub New(p As Vector3f)
            X = p.X
            Y = p.Y
            Z = p.Z
        End Sub
        ''' <summary>
        ''' The array must hold exactly X, Y and Z in that order, the same layout that Flatten
        ''' returns.
        ''' </summary>
        Public Sub New(p As Single())
            If Not (p.Length = 3) Then
                Throw New InvalidDataException("Array p{" & p.Length & "} must contain exactly three elements")
            End If
            X = p(0)
            Y = p(1)
            Z = p(2)
        End Sub
        Public Function Flatten() As Single()
            Return New Single() {X, Y, Z}
        End Function

        Public Overrides Function ToString() As String
            Return ToString("F3")
        End Function
        Public Overloads Function ToString(format As String) As String
            Return X.ToString(format) & ", " & Y.ToString(format) & ", " & Z.ToString(format)
        End Function
        Public Function ToVector3f() As Vector3f
            Return New Vector3f(Me)
        End Function
        ''' <summary>
        ''' Widens each Single to Double. The widened value can show more digits than the Single
        ''' printed, for example 0.1 becomes 0.100000001490116.
        ''' </summary>
        Public Function ToSimplePoint3d() As SIMPLE_3D_POINT_D
            Return New SIMPLE_3D_POINT_D(X, Y, Z)
        End Function
        Public Overloads Function IsValid() As Boolean
            If Me.X = Single.MinValue Then
                Return False
            End If
            If Me.Y = Single.MinValue Then
                Return False
            End If
            If Me.Z = Single.MinValue Then
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' Compares only X, Y and Z with exact equality, so SELECTED does not affect the result.
        ''' Any object that is not a SIMPLE_3D_POINT_F, including Nothing, is unequal.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj Is SIMPLE_3D_POINT_F Then
                Dim other As SIMPLE_3D_POINT_F = CType(obj, SIMPLE_3D_POINT_F)
                Return X = other.X AndAlso Y = other.Y AndAlso Z = other.Z
            Else
                Return False
            End If
        End Function
    End Structure
End Namespace
