' A geometry node that adds a list of ConstituentWedge items and fixed singular and plural type
' names. Cloning goes through MemberCopy, which copies the base members and gives the copy its own
' constituent list.
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIADataSource
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAEntities

Namespace SYMENIAEntities
<Serializable()>
Public Class SearchWedge
    Inherits GeometryNode

#Region " Property Aliases "
    Public Const TypeName As String = "Search Wedge"
    Public Const TypeNamePlural As String = "Search Wedges"
#End Region


    ''' <summary>
    ''' Leaves the constituent list Nothing; only the keyed constructor starts it as an empty list.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(key As Integer, name As String, dataType As GEOMETRY_DATA_TYPE, points As Geometry.Polygon3d)
        MyBase.New(key, name, dataType, points)
        _constituents = New List(Of ConstituentWedge)
    End Sub

    ''' <summary>
    ''' Relies on MemberCopy for every field, so a new field reaches clones only if MemberCopy
    ''' copies it.
    ''' </summary>
    Public Overrides Function Clone() As EntityBase
        Dim member = New SearchWedge()
        member.MemberCopy(Me)
        Return member
    End Function

    <XmlIgnore()>
    Public Overrides ReadOnly Property EntityTypeName() As String
        Get
            Return TypeName
        End Get
    End Property

    <XmlIgnore()>
    Public Overrides ReadOnly Property EntityTypeNamePlural() As String
        Get
            Return TypeNamePlural
        End Get
    End Property

    '--------------------------------------------------------------------------
    '--------------------------------------------------------------------------
    Private _constituents As List(Of ConstituentWedge)
    ''' <summary>
    ''' The setter stores the given list itself, with no copy and no save marking, so a caller that
    ''' keeps the list can still change it.
    ''' </summary>
    Public Property Constituents As List(Of ConstituentWedge)
        Get
            Return _constituents
        End Get
        Set(value As List(Of ConstituentWedge))
            _constituents = value
        End Set
    End Property

    Public Overrides Sub RebuildGeometryCache()
        MyBase.RebuildGeometryCache()
    End Sub

    Public Overrides Sub MemberCopy(entity As EntityBase)
        ' Copying onto itself returns at once, so neither the base members nor the list are
        ' touched.
        If ReferenceEquals(Me, entity) Then
            Return
        End If
        MyBase.MemberCopy(entity)
        ' The source must be a SearchWedge, otherwise DirectCast throws. A constituent list that is
        ' set is new but shares its elements with the source; an unset one stays Nothing.
        Dim s = DirectCast(entity, SearchWedge)
        _constituents = If(s._constituents Is Nothing, Nothing, New List(Of ConstituentWedge)(s._constituents))
    End Sub


End Class
End Namespace
