Imports System.IO
Imports System.Xml.Serialization

Namespace CalroTec.Geometry
    ''' <summary>
    ''' Double twin of SIMPLE_3D_POINT_F, used for serialization, conversion and I/O purposes.
    ''' </summary>
    <Serializable, XmlRoot("Point")> Public Structure SIMPLE_3D_POINT_D
        <XmlAttribute> Public X As Double
        <XmlAttribute> Public Y As Double
        <XmlAttribute> Public Z As Double
        ''' <summary>
        ''' SELECTED is XmlIgnore, so serialized XML carries only the X, Y and Z attributes, and
        ''' Equals ignores this flag as well.
        ''' </summary>
        <XmlIgnore> Public SELECTED As Boolean

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
        Public Sub New(p As SIMPLE_3D_POINT_D)
            X = p.X
            Y = p.Y
            Z = p.Z
        End Sub
        Public Sub New(p As Vector3d)
            X = p.X
            Y = p.Y
            Z = p.Z
        End Sub
        ''' <summary>
        ''' The array must hold exactly three values, X, Y, Z in that order, which is the layout
        ''' Flatten produces; a Nothing array throws NullReferenceException when Length is read.
        ''' </summary>
        Public Sub New(p As Double())
            If Not (p.Length = 3) Then
                Throw New InvalidDataException("Array p{" & p.Length & "} must contain exactly three elements")
            End If
            X = p(0)
            Y = p(1)
            Z = p(2)
        End Sub
        Public Function Flatten() As Double()
            Return New Double() {X, Y, Z}
        End Function
        ''' <summary>
        ''' Rounds each coordinate in place to three decimals, with midpoints going to even; for
        ''' example (1.23456, 2, -0.0004) becomes (1.235, 2, 0).
        ''' </summary>
        Public Sub RoundToGeoDec()
            X = Math.Round(X, 3)
            Y = Math.Round(Y, 3)
            Z = Math.Round(Z, 3)
        End Sub

        ''' <summary>
        ''' Each value gets three decimals with the current culture's separator, so (1, 2.5, -3)
        ''' gives "1.000, 2.500, -3.000" under an invariant culture.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ToString("F3")
        End Function
        Public Overloads Function ToString(format As String) As String
            Return X.ToString(format) & ", " & Y.ToString(format) & ", " & Z.ToString(format)
        End Function
        Public Function ToVector3d() As Vector3d
            Return New Vector3d(Me)
        End Function
        ''' <summary>
        ''' A coordinate equal to Double.MinValue marks the point as invalid; any other value in all
        ''' three coordinates counts as valid.
        ''' </summary>
        Public Overloads Function IsValid() As Boolean
            If Me.X = Double.MinValue Then
                Return False
            End If
            If Me.Y = Double.MinValue Then
                Return False
            End If
            If Me.Z = Double.MinValue Then
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' Compares X, Y and Z exactly, with no tolerance; any object that is not a
        ''' SIMPLE_3D_POINT_D, including Nothing, gives False.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj Is SIMPLE_3D_POINT_D Then
                Dim other As SIMPLE_3D_POINT_D = CType(obj, SIMPLE_3D_POINT_D)
                Return X = other.X AndAlso Y = other.Y AndAlso Z = other.Z
            Else
                Return False
            End If
        End Function
    End Structure

    ''' <summary>
    ''' Simple 4D point (X, Y, Z, W) used for serialization, conversion and I/O purposes.
    ''' </summary>
    <Serializable, XmlRoot("Point")> Public Structure SIMPLE_4D_POINT_D
        ''' <summary>
        ''' All three structures in this file share the XML root name "Point", with every coordinate
        ''' stored as an attribute.
        ''' </summary>
        <XmlAttribute> Public X As Double
        <XmlAttribute> Public Y As Double
        <XmlAttribute> Public Z As Double
        <XmlAttribute> Public W As Double

        Public Sub New(x As Double, y As Double, z As Double, w As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
            Me.W = w
        End Sub
        Public Sub New(p As Vector4d)
            X = p.X
            Y = p.Y
            Z = p.Z
            W = p.W
        End Sub
        ''' <summary>
        ''' Always uses the fixed F3 format; unlike the 3D point, there is no overload that takes a
        ''' format.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return X.ToString("F3") & ", " & Y.ToString("F3") & ", " & Z.ToString("F3") & ", " & W.ToString("F3")
        End Function
    End Structure

    ''' <summary>
    ''' Single-precision counterpart of SIMPLE_4D_POINT_D, with the same attribute layout and
    ''' ToString output.
    ''' </summary>
    <Serializable, XmlRoot("Point")> Public Structure SIMPLE_4D_POINT_F
        <XmlAttribute> Public X As Single
        <XmlAttribute> Public Y As Single
        <XmlAttribute> Public Z As Single
        <XmlAttribute> Public W As Single

        Public Sub New(x As Single, y As Single, z As Single, w As Single)
            Me.X = x
            Me.Y = y
            Me.Z = z
            Me.W = w
        End Sub
        Public Sub New(p As Vector4f)
            X = p.X
            Y = p.Y
            Z = p.Z
            W = p.W
        End Sub
        Public Overrides Function ToString() As String
            Return X.ToString("F3") & ", " & Y.ToString("F3") & ", " & Z.ToString("F3") & ", " & W.ToString("F3")
        End Function
    End Structure
End Namespace
