' Holds one view's camera placement and per-entity visibility for the 3-D display, and is
' serialized to XML. LookAt rebuilds Rotation from an eye point and a target point, and
' DefaultRotation gives a fixed oblique orientation. IsEntityVisible resolves visibility from the
' CustomVisibility overrides first and DefaultVisibility second. CustomVisibility reaches XML only
' through XMLCustomVisibility.
Option Strict On

Imports SYMENIA.CalroTec

Namespace View
<Serializable()>
Public Class CustomView
    Public Translation As New Geometry.Vector3d(0.0, 0.0, 2.0)
    Public Rotation As Geometry.Matrix4d = Geometry.Matrix4d.Identity
    Public Scale As New Geometry.Vector3d(1.0, 1.0, 1.0)
    Public ViewType As ViewTypeOptions = ViewTypeOptions.Perspective
    Public RulerTransform As Geometry.Matrix4d = Geometry.Matrix4d.Identity
    Public PlaneConstraint As Geometry.Plane3d
    Public DefaultVisibility As DefaultVisibilityOptions = DefaultVisibilityOptions.EntityVisibility
    <Xml.Serialization.XmlIgnore()> Public CustomVisibility As New Dictionary(Of Integer, Boolean)

    ''' <summary>
    ''' The getter hands the serializer a new list copied from the dictionary, so changing that list
    ''' leaves CustomVisibility untouched. The setter adds into the existing dictionary, and a key
    ''' already present there makes Dictionary.Add throw.
    ''' </summary>
    <Xml.Serialization.XmlElement("Dictionary")> Public Property XMLCustomVisibility() As List(Of KeyValuePair(Of Integer, Boolean))
        Get
            Return New List(Of KeyValuePair(Of Integer, Boolean))(CustomVisibility)
        End Get
        Set(ByVal value As List(Of KeyValuePair(Of Integer, Boolean)))
            For Each Custom As KeyValuePair(Of Integer, Boolean) In value
                CustomVisibility.Add(Custom.Key, Custom.Value)
            Next
        End Set
    End Property

    <Serializable()>
    Public Enum ViewTypeOptions
        Perspective = 0
        Orthographic
        PlaneConstrained
    End Enum

    Public Sub New()
    End Sub

    Public Sub LookAt(ByVal pFrom As Geometry.Vector3d, ByVal pTo As Geometry.Vector3d)
        'Object targeting/rotation matrix

        Dim Forward As Geometry.Vector3d = (pTo - pFrom).Normalize
        ' pTo must differ from pFrom and must not lie straight above or below it, or the cross
        ' product with world Z is zero. For example, looking from (0,0,0) to (1,0,0) gives Forward
        ' (1,0,0) and Right (0,-1,0), and Up is then recomputed as (0,0,1).
        Dim Up As New Geometry.Vector3d(0.0, 0.0, 1.0)
        Dim Right As Geometry.Vector3d = Forward.Cross(Up).Normalize
        Up = Right.Cross(Forward)

        'Matrix(Right.x,   Up.x,   Forward.x,   translation.x)
        '      (Right.y,   Up.y,   Forward.y,   translation.y)
        '      (Right.z,   Up.z,   Forward.z,   translation.z)
        '      (0,          0,           0,              1)
        Rotation = New Geometry.Matrix4d(Right, Up, Forward, pFrom)
    End Sub

    Public Function IsEntityVisible(ByVal entKey As Integer) As Boolean

        ' An explicit entry wins over DefaultVisibility, even when it says visible under Hidden.
        ' Without an entry, only Hidden returns False.
        If CustomVisibility.ContainsKey(entKey) Then
            Return CustomVisibility.Item(entKey)
        Else
            If DefaultVisibility = DefaultVisibilityOptions.Hidden Then
                Return False
            Else
                ' Visible, and EntityVisibility, which leaves the choice to the entity's own flag.
                Return True
            End If
        End If

    End Function

    <Serializable()>
    Public Enum DefaultVisibilityOptions
        EntityVisibility = 0
        Hidden
        Visible
    End Enum

    Public Shared Function DefaultRotation() As Geometry.Matrix3d
        Dim X As Geometry.Matrix3d = Geometry.Matrix3d.Identity()
        ' Rotations do not commute, so the product order X * Z decides the resulting orientation.
        ' The angles are -30 degrees about Y and -135 degrees about Z.
        X.SetYRotationFromAngle(-(Math.PI / 6.0))
        Dim Z As Geometry.Matrix3d = Geometry.Matrix3d.Identity()
        Z.SetZRotationFromAngle(-135.0 * (Math.PI / 180.0))
        Return X * Z
    End Function

End Class

End Namespace
