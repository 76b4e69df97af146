' Defines an entity that derives a bounding box from a template line, referenced by its key, and
' tracks integer ids for the XY, XZ, YZ and XYZ scenes. The template key is persisted, cloned and
' copied, and changing it marks the entity as needing saving. The scene ids default to -1, are not
' marked as changes and are not carried over by MemberCopy. Validate remaps one specific template
' key before running the base validation.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSCAD.Entities
Imports SYMENIA.SVSCAD.Graphics
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIALogging

Namespace SYMENIAEntities
    <Serializable> Public Class GraphBoundingBox
        Inherits EntityBase

#Region "Constructor"
        Public Const TypeName As String = "Bounding Box"
        Public Const TypeNamePlural As String = "Bounding Boxes"

#End Region

#Region "Members"

        ''' <summary>
        ''' Line ID of the LineString used to define the bounding box. This is typically the mapping boundary.
        ''' </summary>
        Private _lineTemplate As Integer = -1

        ''' <summary>
        ''' Each scene id starts at -1. The setters below store values without a change check or
        ''' MarkAsNeedingSaving.
        ''' </summary>
        Private _xyScene As Integer = -1
        Private _xzScene As Integer = -1
        Private _yzScene As Integer = -1
        Private _xyzScene As Integer = -1

#End Region

#Region "Constructors"

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Standard constructor.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <param name="name"></param>
        ''' <param name="lineKey">Line Key of LineString used to define the bounding box. This is typically the mapping boundary.</param>
        Public Sub New(key As Integer, name As String, lineKey As Integer)
            MyBase.New(key, name)
            _lineTemplate = lineKey
        End Sub

#End Region
        ''' <summary>
        ''' Clone builds an empty box and fills it through MemberCopy, so only the base members and
        ''' the template key reach the copy.
        ''' </summary>
        Public Overrides Function Clone() As EntityBase
            Dim newgbb = New GraphBoundingBox()
            newgbb.MemberCopy(Me)
            Return newgbb
        End Function
        ''' <summary>
        ''' CType throws if entity is not a GraphBoundingBox. The four scene ids are not copied.
        ''' </summary>
        Public Overrides Sub MemberCopy(entity As EntityBase)
            MyBase.MemberCopy(entity)
            Dim gbb = CType(entity, GraphBoundingBox)
            _lineTemplate = gbb._lineTemplate
            gbb = Nothing
        End Sub
        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property

        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property
        Public Property LineTemplate As Integer
            Get
                Return _lineTemplate
            End Get
            Set(value As Integer)
                If _lineTemplate <> value Then
                    _lineTemplate = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property XYScene As Integer
            Get
                Return _xyScene
            End Get
            Set(value As Integer)
                _xyScene = value
            End Set
        End Property
        Public Property XZScene As Integer
            Get
                Return _xzScene
            End Get
            Set(value As Integer)
                _xzScene = value
            End Set
        End Property
        Public Property YZScene As Integer
            Get
                Return _yzScene
            End Get
            Set(value As Integer)
                _yzScene = value
            End Set
        End Property
        Public Property XYZScene As Integer
            Get
                Return _xyzScene
            End Get
            Set(value As Integer)
                _xyzScene = value
            End Set
        End Property
        Public Overrides Sub Validate()
            ' A template key of 185 is replaced with 143 before the base validation runs. Every
            ' other key is left unchanged.
            If _lineTemplate = 185 Then
                _lineTemplate = 143
            End If
            MyBase.Validate()
        End Sub

    End Class

End Namespace
