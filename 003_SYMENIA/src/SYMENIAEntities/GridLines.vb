' Holds grid line settings. Each of the X, Y and Z axes has a major and a minor template key, and
' there is a ShowMinor flag; all of these are saved with the entity. A second set of per-axis
' template keys is kept in memory only. The saved settings call MarkAsNeedingSaving when they
' change, and the in-memory keys do not. Clone fills a fresh instance through MemberCopy, which
' copies both sets.
Namespace SYMENIAEntities
<Serializable()>
Public Class GridLines

    Inherits EntityBase

    Public Const TypeName As String = "Grid Lines"
    Public Const TypeNamePlural As String = "Grid Lines'"

    ''' <summary>
    ''' All six saved keys start at 172 and are stored without any validation here.
    ''' </summary>
    Private _xMajorTemplateKey As Integer = 172
    Private _yMajorTemplateKey As Integer = 172
    Private _zMajorTemplateKey As Integer = 172
    Private _xMinorTemplateKey As Integer = 172
    Private _yMinorTemplateKey As Integer = 172
    Private _zMinorTemplateKey As Integer = 172

    ''' <summary>
    ''' These start at -1. XmlSerializer skips their properties, so an XML load leaves them at -1.
    ''' </summary>
    Private _xTemplateKey As Integer = -1          'these templates are not serialized
    Private _yTemplateKey As Integer = -1
    Private _zTemplateKey As Integer = -1

    Private _showMinor As Boolean = True

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor, and Clone uses it too.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(key As Integer, name As String)
        MyBase.New(key, name)

    End Sub

    ''' <summary>
    ''' The new GridLines comes back typed as EntityBase, so callers cast it back to reach the grid
    ''' members.
    ''' </summary>
    Public Overrides Function Clone() As EntityBase
        Dim temp As New GridLines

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

    Public Property XMajorTemplateKey As Integer
        Get
            Return _xMajorTemplateKey

        End Get

        Set(ByVal value As Integer)
            ' The entity is marked only on a real change, so assigning the same key leaves the
            ' save state alone.
            If _xMajorTemplateKey <> value Then
                _xMajorTemplateKey = value
                MarkAsNeedingSaving()

            End If

        End Set

    End Property

    Public Property YMajorTemplateKey As Integer
        Get
            Return _yMajorTemplateKey

        End Get

        Set(ByVal value As Integer)
            If _yMajorTemplateKey <> value Then
                _yMajorTemplateKey = value
                MarkAsNeedingSaving()

            End If

        End Set

    End Property

    Public Property ZMajorTemplateKey As Integer
        Get
            Return _zMajorTemplateKey

        End Get

        Set(ByVal value As Integer)
            If _zMajorTemplateKey <> value Then
                _zMajorTemplateKey = value
                MarkAsNeedingSaving()

            End If

        End Set

    End Property

    Public Property XMinorTemplateKey As Integer
        Get
            Return _xMinorTemplateKey

        End Get

        Set(ByVal value As Integer)
            If _xMinorTemplateKey <> value Then
                _xMinorTemplateKey = value
                MarkAsNeedingSaving()

            End If

        End Set

    End Property

    Public Property YMinorTemplateKey As Integer
        Get
            Return _yMinorTemplateKey

        End Get

        Set(ByVal value As Integer)
            If _yMinorTemplateKey <> value Then
                _yMinorTemplateKey = value
                MarkAsNeedingSaving()

            End If

        End Set

    End Property

    Public Property ZMinorTemplateKey As Integer
        Get
            Return _zMinorTemplateKey

        End Get

        Set(ByVal value As Integer)
            If _zMinorTemplateKey <> value Then
                _zMinorTemplateKey = value
                MarkAsNeedingSaving()

            End If

        End Set

    End Property

    ''' <summary>
    ''' This setter does not call MarkAsNeedingSaving, so changing this key never flags the entity
    ''' for saving from here.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property XTemplate As Integer
        Get
            Return _xTemplateKey

        End Get

        Set(ByVal value As Integer)
            If _xTemplateKey <> value Then
                _xTemplateKey = value

            End If

        End Set

    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property YTemplate As Integer
        Get
            Return _yTemplateKey

        End Get

        Set(ByVal value As Integer)
            If _yTemplateKey <> value Then
                _yTemplateKey = value

            End If

        End Set

    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property ZTemplate As Integer
        Get
            Return _zTemplateKey

        End Get

        Set(ByVal value As Integer)
            If _zTemplateKey <> value Then
                _zTemplateKey = value

            End If

        End Set

    End Property

    Public Property ShowMinor As Boolean
        Get
            Return _showMinor

        End Get

        Set(ByVal value As Boolean)
            If _showMinor <> value Then
                _showMinor = value
                MarkAsNeedingSaving()

            End If

        End Set

    End Property

    ''' <summary>
    ''' Base fields are copied first. Every field of this type then goes straight into its backing
    ''' field, including the in-memory X, Y and Z keys, so MarkAsNeedingSaving is not called.
    ''' Copying onto itself returns at once.
    ''' </summary>
    Public Overrides Sub MemberCopy(entity As EntityBase)
        If Object.ReferenceEquals(Me, entity) Then Exit Sub

        MyBase.MemberCopy(entity)

        ' Throws InvalidCastException if the entity is not a GridLines.
        Dim temp = DirectCast(entity, GridLines)

        _xMajorTemplateKey = temp._xMajorTemplateKey
        _yMajorTemplateKey = temp._yMajorTemplateKey
        _zMajorTemplateKey = temp._zMajorTemplateKey
        _xMinorTemplateKey = temp._xMinorTemplateKey
        _yMinorTemplateKey = temp._yMinorTemplateKey
        _zMinorTemplateKey = temp._zMinorTemplateKey
        ' The in-memory keys are copied even though they are not saved, so a clone starts with the
        ' same runtime templates as its source.
        _xTemplateKey = temp._xTemplateKey
        _yTemplateKey = temp._yTemplateKey
        _zTemplateKey = temp._zTemplateKey
        _showMinor = temp._showMinor


        temp = Nothing

    End Sub

End Class
End Namespace
