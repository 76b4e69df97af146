' Holds settings for a grid of dots: a point template key, an automatic flag and a spacing for
' each axis, on top of EntityBase. Each setter calls MarkAsNeedingSaving only when the value
' really changes. Clone copies everything through MemberCopy into a fresh instance.
Namespace SYMENIAEntities
<Serializable()>
Public Class GridDots

    Inherits EntityBase

    Public Const TypeName As String = "Grid Dots"
    Public Const TypeNamePlural As String = "Grid Dots'"

    Private _pointTemplate As Integer = 398
    Private _automatic As Boolean = True
    Private _spacingX As Double = 1
    Private _spacingY As Double = 1
    Private _spacingZ As Double = 1


    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor, and Clone uses it too.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(key As Integer, name As String)
        MyBase.New(key, name)

    End Sub

    Public Overrides Function Clone() As EntityBase
        Dim temp As New GridDots

        temp.MemberCopy(Me)

        Return temp

    End Function

    <Xml.Serialization.XmlIgnore>
    Public Overrides ReadOnly Property EntityTypeName As String
        Get
            Return TypeName

        End Get

    End Property

    <Xml.Serialization.XmlIgnore>
    Public Overrides ReadOnly Property EntityTypeNamePlural As String
        Get
            Return TypeNamePlural

        End Get

    End Property

    ''' <summary>
    ''' The key starts at 398 and is stored as given, with no check against any list here.
    ''' </summary>
    Public Property PointTemplate As Integer
        Get
            Return _pointTemplate

        End Get

        Set(ByVal value As Integer)
            If _pointTemplate <> value Then
                _pointTemplate = value
                MarkAsNeedingSaving()

            End If

        End Set

    End Property

    Public Property Automatic As Boolean
        Get
            Return _automatic

        End Get

        Set(ByVal value As Boolean)
            If _automatic <> value Then
                _automatic = value
                MarkAsNeedingSaving()

            End If

        End Set

    End Property

    Public Property SpacingX As Double
        Get
            Return _spacingX

        End Get

        Set(ByVal value As Double)
            ' Spacing is stored as given, and zero or negative values are not rejected here. NaN
            ' never compares equal, so setting NaN again marks the entity each time.
            If _spacingX <> value Then
                _spacingX = value
                MarkAsNeedingSaving()

            End If

        End Set

    End Property

    Public Property SpacingY As Double
        Get
            Return _spacingY

        End Get

        Set(ByVal value As Double)
            If _spacingY <> value Then
                _spacingY = value
                MarkAsNeedingSaving()

            End If

        End Set

    End Property

    Public Property SpacingZ As Double
        Get
            Return _spacingZ

        End Get

        Set(ByVal value As Double)
            If _spacingZ <> value Then
                _spacingZ = value
                MarkAsNeedingSaving()

            End If

        End Set

    End Property

    ''' <summary>
    ''' Base fields are copied first. This type's fields then go straight into their backing fields,
    ''' so MarkAsNeedingSaving is not called. Copying onto itself returns at once.
    ''' </summary>
    Public Overrides Sub MemberCopy(entity As EntityBase)
        If Object.ReferenceEquals(Me, entity) Then Exit Sub

        MyBase.MemberCopy(entity)

        ' Throws InvalidCastException if the entity is not a GridDots.
        Dim temp = DirectCast(entity, GridDots)

        _pointTemplate = temp._pointTemplate
        _automatic = temp._automatic
        _spacingX = temp._spacingX
        _spacingY = temp._spacingY
        _spacingZ = temp._spacingZ


        temp = Nothing

    End Sub

End Class
End Namespace
