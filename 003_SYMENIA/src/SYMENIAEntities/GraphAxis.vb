' Defines the graph-axis entity, which stores a template key, title, units, two cross positions
' and an axis direction, plus geometry for an arbitrary axis. Each setter for the persisted values
' calls MarkAsNeedingSaving only when the new value differs from the stored one. Clone builds a
' fresh instance and fills it through MemberCopy, which copies base state first and then the six
' persisted fields. The arbitrary-geometry properties are excluded from XML, do not mark the
' entity for saving, and are not copied by MemberCopy.
Imports System.Windows.Forms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Schema

Namespace SYMENIAEntities
<Serializable>
Public Class GraphAxis
    Inherits EntityBase


    Public Const TypeName = "Axis"
    Public Const TypeNamePlural = "Axes"


    ' List of default fonts and lines for using custom axis settings
    Public Const CUSTOM_TITLE_FONT_KEY_INDEX As Integer = 0
    Public Const CUSTOM_LABEL_FONT_KEY_INDEX As Integer = 1
    Public Const CUSTOM_AXIS_LINE_KEY_INDEX As Integer = 2
    Public Const CUSTOM_MAJOR_LINE_KEY_INDEX As Integer = 3
    Public Const CUSTOM_MINOR_LINE_KEY_INDEX As Integer = 4


    ' Flags for determining local axis of the graph
    <Serializable>
    Public Enum AxisDirection
        X = 0
        Y = 1
        Z = 2
        Arbitrary = 3
    End Enum

    Private _templateKey As Integer
    Private _title As String
    Private _units As String
    Private _crossPosition0 As Double = 0
    Private _crossPosition1 As Double = 0
    Private _axisType As AxisDirection
    ''' <summary>
    ''' The offset starts as NaN rather than 0, and the vectors start as Nothing, until a caller
    ''' assigns them.
    ''' </summary>
    Private _arbitraryOriginOffset As Double = Double.NaN
    Private _arbitraryOrigin As Vector3d = Nothing
    Private _arbitraryEndpoint As Vector3d = Nothing
    Private _arbitraryCrossDirection As Vector3d = Nothing
    Private _arbitraryCrossLength As Double = 0

    Public Sub New()
        MyBase.New()

        ' This gives one slot per CUSTOM_*_KEY_INDEX constant, each starting at -1.
        CustomKeys = New List(Of Int32) From {-1, -1, -1, -1, -1}
    End Sub
    ''' <summary>
    ''' The cross positions stay at 0 and the arbitrary-geometry fields keep their defaults.
    ''' </summary>
    Public Sub New(key As Integer, name As String, title As String, units As String, axisType As AxisDirection, templateKey As Integer)
        MyBase.New(key, name)

        _templateKey = templateKey
        _title = title
        _units = units
        _axisType = axisType

        CustomKeys = New List(Of Int32) From {-1, -1, -1, -1, -1}
    End Sub

    ''' <summary>
    ''' A clone taken from an axis whose ArbitraryOriginOffset is 2.5 gets NaN there, because
    ''' MemberCopy does not copy that field.
    ''' </summary>
    Public Overrides Function Clone() As EntityBase

        Dim newAxis As New GraphAxis()
        newAxis.MemberCopy(Me)

        Return newAxis
    End Function

    Public Overrides Sub MemberCopy(ByVal entity As EntityBase)
        MyBase.MemberCopy(entity)
        ' CType throws InvalidCastException if the entity passed in is not a GraphAxis.
        With CType(entity, GraphAxis)
            _templateKey = ._templateKey
            _title = ._title
            _units = ._units
            _crossPosition0 = ._crossPosition0
            _crossPosition1 = ._crossPosition1
            _axisType = ._axisType
        End With

    End Sub

    Public Overrides ReadOnly Property EntityTypeName As String
        Get
            Return GraphAxis.TypeName
        End Get
    End Property

    Public Overrides ReadOnly Property EntityTypeNamePlural As String
        Get
            Return TypeNamePlural
        End Get
    End Property

    Public Property TemplateKey As Integer
        Get
            Return _templateKey
        End Get
        Set(value As Integer)
            ' The value is compared before it is assigned, so re-setting the same key does not
            ' flag the entity for saving.
            If _templateKey <> value Then
                _templateKey = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property Title As String
        Get
            Return _title
        End Get
        Set(value As String)
            ' The VB string <> operator treats Nothing and "" as equal, so replacing a Nothing
            ' title with "" does not mark the entity.
            If _title <> value Then
                _title = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property Units As String
        Get
            Return _units
        End Get
        Set(value As String)
            If _units <> value Then
                _units = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property CrossPosition0 As Double
        Get
            Return _crossPosition0
        End Get
        Set(value As Double)
            ' NaN never equals itself, so assigning NaN here marks the entity every time, even
            ' when NaN is already stored.
            If _crossPosition0 <> value Then
                _crossPosition0 = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property CrossPosition1 As Double
        Get
            Return _crossPosition1
        End Get
        Set(value As Double)
            If _crossPosition1 <> value Then
                _crossPosition1 = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property
    Public Property AxisType As AxisDirection
        Get
            Return _axisType
        End Get
        Set(value As AxisDirection)
            ' The enum values are compared as their integer values 0 to 3.
            If _axisType <> value Then
                _axisType = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore keeps this value out of XML serialization, and the setter skips
    ''' MarkAsNeedingSaving, so a change here does not flag the entity as needing to be saved.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property ArbitraryOrigin As Vector3d
        Get
            Return _arbitraryOrigin
        End Get
        Set(value As Vector3d)
            _arbitraryOrigin = value
        End Set
    End Property
    ''' <summary>
    ''' Assigning a new offset here is neither serialized to XML nor reported through
    ''' MarkAsNeedingSaving.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property ArbitraryOriginOffset As Double
        Get
            Return _arbitraryOriginOffset
        End Get
        Set(value As Double)
            _arbitraryOriginOffset = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()> _
    Public Property ArbitraryEndpoint As Vector3d
        Get
            Return _arbitraryEndpoint
        End Get
        Set(value As Vector3d)
            _arbitraryEndpoint = value
        End Set
    End Property
    ''' <summary>
    ''' This is stored as given, with no normalization or null check in the setter.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property ArbitraryCrossDirection As Vector3d
        Get
            Return _arbitraryCrossDirection
        End Get
        Set(value As Vector3d)
            _arbitraryCrossDirection = value
        End Set
    End Property
    ''' <summary>
    ''' This length defaults to 0 and, like the other arbitrary fields, is kept out of XML.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property ArbitraryCrossLength As Double
        Get
            Return _arbitraryCrossLength
        End Get
        Set(value As Double)
            _arbitraryCrossLength = value
        End Set
    End Property


End Class
End Namespace
