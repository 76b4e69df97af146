Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF


Namespace SYMENIAEntities

  ''' <summary>
  ''' Arrow annotation with exactly two local points, start and end. Older files stored the start
  ''' and end as XML points instead, and Validate turns them into local points.
  ''' </summary>
  <Serializable()>
  Public Class ArtArrow
    Inherits ArtEntityBase

#Region "Fields"

    Public Const TypeName As String = "Art Arrow"
    Public Const TypeNamePlural As String = "Art Arrows"

    ' points
    Public Const START_POINT As Integer = 0
    ''' <summary>
    ''' Indices into LocalPoints and ModelPointsCache. They also serve as the point and segment ids
    ''' in the selection trees.
    ''' </summary>
    Public Const END_POINT As Integer = 1
    Public Const NumPoints As Integer = 2

    ''' <summary>
    ''' A private legacy variable to hold the starting point of the entity prior to the new local points system.
    ''' </summary>
    Private _legacyStartPoint As Vector3d

    ''' <summary>
    ''' A private legacy variable to hold the ending point of the entity prior to the new local points system.
    ''' </summary>
    Private _legacyEndPoint As Vector3d

    ''' <summary>
    ''' A private variable to hold the arrow head template.
    ''' </summary>
    Private _arrowHeadTemplate As Integer = -1

    ''' <summary>
    ''' A private variable to hold if their is a special case
    ''' </summary>
    Private _specialCase As Boolean = False

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Default parameterless constructor
    ''' </summary>
    Sub New()
      ' do nothing
    End Sub

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    ''' <param name="key">This entity key.</param>
    ''' <param name="name">The name of this entity.</param>
    Public Sub New(ByVal key As Integer, ByVal name As String, ByVal canvasKey As Integer)
      MyBase.New(key, name, canvasKey)
    End Sub

#End Region

#Region "New Class Overrides"

    ''' <summary>
    ''' Creates a clone of this entity.
    ''' </summary>
    ''' <returns>The new entity copy.</returns>
    Public Overrides Function Clone() As EntityBase
      Dim n As New ArtArrow
      n.MemberCopy(Me)
      Return n
    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Sets or gets the start point of the arrow.
    ''' </summary>
    ''' <returns>The current start point.</returns>
    ''' <remarks>This is marked as deprecated.</remarks>
    <XmlElement("StartPoint")>
    Public Property XMLStartPoint As Vector3d
      Get
        ' The getter always returns Nothing, so the serializer writes no StartPoint element. The
        ' setter exists only to read older files.
        Return Nothing
      End Get
      Set(value As Vector3d)
        If _legacyStartPoint = value Then Exit Property
        ' do what ever you need to do to the legacy variables
        _legacyStartPoint = value
      End Set
    End Property

    ''' <summary>
    ''' Sets Or gets the end point of the arrow.
    ''' </summary>
    ''' <returns>The current end point of the arrow.</returns>
    ''' <remarks>This is marked as deprecated.</remarks>
    <XmlElement("EndPoint")>
    Public Property XMLEndPoint As Vector3d
      Get
        ' Same as XMLStartPoint: nothing is written back, and the legacy value is only accepted on
        ' load.
        Return Nothing
      End Get
      Set(value As Vector3d)
        If _legacyEndPoint = value Then Exit Property
        _legacyEndPoint = value
      End Set
    End Property

    ''' <summary>
    ''' Sets or gets the arrow head text template for this arrow.
    ''' </summary>
    Public Property ArrowHeadTemplate As Integer
      Get
        Return _arrowHeadTemplate
      End Get
      Set(value As Integer)
        If _arrowHeadTemplate = value Then Exit Property
        _arrowHeadTemplate = value
        ' Only a real change marks the entity as needing saving. Filling the default in Validate
        ' goes through here, so an upgraded arrow is marked.
        Me.MarkAsNeedingSaving()
      End Set
    End Property

    ''' <summary>
    ''' Sets or gets a special case tag for this entity.
    ''' </summary>
    <XmlIgnore>
    Public Property SpecialCase As Boolean
      Get
        Return _specialCase
      End Get
      Set(value As Boolean)
        ' Not serialized and not copied by MemberCopy, so clones and reloaded arrows start with
        ' False.
        _specialCase = value
      End Set
    End Property

    ''' <summary>
    ''' Gets the entity type name for this class.
    ''' </summary>
    <XmlIgnore>
    Public Overrides ReadOnly Property EntityTypeName As String
      Get
        Return TypeName
      End Get
    End Property

    ''' <summary>
    ''' Gets the plural version of the entity type name for this class.
    ''' </summary>
    <XmlIgnore>
    Public Overrides ReadOnly Property EntityTypeNamePlural As String
      Get
        Return TypeNamePlural
      End Get
    End Property
#End Region

#Region "Core Entity Methods"

    ''' <summary>
    ''' Rebuilds the geometry cache.
    ''' </summary>
    Public Overrides Sub RebuildGeometryCache()
      ' call the base class implementation first
      MyBase.RebuildGeometryCache()

      ' allocate and cache the bounding box
      internalBoundingBox = Me.GetBoundingBox()

      ' cache the geometry to speed up selection and rendering
      ' the arrow has two points, so allocate memory for them
      ResizeSelectionArrays(NumPoints, 0, 0)
      ResetRtcData()
      ' The arrays are resized and reset before this check, so an arrow without model points is
      ' left with empty selection data, not stale data.
      If Me.ModelPointsCache Is Nothing Then Return

      ' Indexes 0 and 1 directly, so ModelPointsCache must hold at least two points here.
      pointsTree.AddPoint(START_POINT, ModelPointsCache(START_POINT).ToVec3)
      pointsTree.AddPoint(END_POINT, ModelPointsCache(END_POINT).ToVec3)
      meshTree.AddSegment(START_POINT, ModelPointsCache(START_POINT).ToVec3, ModelPointsCache(END_POINT).ToVec3)
    End Sub

    Public Overrides Sub MemberCopy(ByVal entity As EntityBase)
      MyBase.MemberCopy(entity)
      ' Implicit conversion: an entity that is not an ArtArrow raises InvalidCastException here.
      Dim a1 As ArtArrow = entity
      _arrowHeadTemplate = a1._arrowHeadTemplate
    End Sub

    ''' <summary>
    ''' Upgrades the legacy points to local points and sets the default arrow head template if none is set.
    ''' </summary>
    Public Overrides Sub Validate()
      ' The upgrade runs only when both legacy points were read; with just one, LocalPoints is
      ' left as it is. Legacy Z is dropped because local points lie on the canvas plane with Z =
      ' 0.
      If _legacyStartPoint IsNot Nothing And _legacyEndPoint IsNot Nothing Then
        ' upgrade the arrow's local points from the legacy points
        Me.LocalPoints = New Geometry.Polygon3d
        Me.LocalPoints.Add(New Vector3d(_legacyStartPoint.X, _legacyStartPoint.Y, 0))
        Me.LocalPoints.Add(New Vector3d(_legacyEndPoint.X, _legacyEndPoint.Y, 0))
      End If

      ' Cleared every time, so a later Validate cannot overwrite points edited since loading.
      _legacyStartPoint = Nothing
      _legacyEndPoint = Nothing
      ' -1 means unset. 188 is stored as a plain template key. Setting it through the property
      ' marks the entity as needing saving.
      If Me.ArrowHeadTemplate = -1 Then
        ' this value represents the default arrow head template, which was formerly a constant, if the arrow
        ' head template is not set, then we set it to the default arrow head template
        Me.ArrowHeadTemplate = 188
      End If
      ' Runs after the upgrade, so the base class sees the new local points.
      MyBase.Validate()
    End Sub


    ''' <summary>
    ''' Gets this entities bounding box.
    ''' </summary>
    ''' <returns>The newly allocate bounding box for this entity.</returns>
    Public Overloads Function GetBoundingBox() As BoundingBox3d
      ' Built from model-space points, so it is only current once ModelPointsCache has been
      ' refreshed.
      Return New BoundingBox3d(Me.ModelPointsCache)
    End Function

#End Region

  End Class

End Namespace
