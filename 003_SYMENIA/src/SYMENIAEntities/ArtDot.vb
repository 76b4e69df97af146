Imports SYMENIA.CalroTec.Geometry
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SYMENIAEntities
  ''' <summary>
  ''' Single-point marker whose image is chosen by PointKey. Older files stored its position in the
  ''' Position element, which Validate converts.
  ''' </summary>
  <Serializable()>
  Public Class ArtDot
    Inherits ArtEntityBase

#Region "Fields"
    Public Const TypeName As String = "Art Dot"
    Public Const TypeNamePlural As String = "Art Dots"

    ''' <summary>
    ''' A private legacy variable to hold the position of the entity prior to the new local points system.
    ''' </summary>
    Private _legacyPosition As Vector3d

#End Region

#Region "Constructors"
    Sub New()
      ' Both constructors set the default image key 398, stored as a plain number. Validate only
      ' needs to cover a PointKey of -1.
      MyBase.PointKey = 398
    End Sub
    Sub New(ByVal key As Integer, name As String, canvasKey As Integer)
      MyBase.New(key, name, canvasKey)
      MyBase.PointKey = 398
    End Sub

#End Region

#Region "New Class Overrides"

    ''' <summary>
    ''' Creates a clone of this entity.
    ''' </summary>
    ''' <returns>The new entity copy.</returns>
    Public Overrides Function Clone() As EntityBase
      Dim n As New ArtDot
      n.MemberCopy(Me)
      Return n
    End Function


#End Region

#Region "Properties"

    ''' <summary>
    ''' Sets and gets the position of this 
    ''' </summary>
    ''' <returns></returns>
    <XmlElement("Position")>
    Public Property XMLPosition As Vector3d
      Get
        ' Unlike ArtArrow, the getter returns the field, so the legacy Position is written back
        ' until Validate clears it.
        Return Me._legacyPosition
      End Get
      Set(value As Vector3d)
        If _legacyPosition = value Then Exit Property
        ' do what ever you need to do to the legacy variables
        _legacyPosition = value
        ' Reading a legacy position from a file marks the entity as needing saving.
        Me.MarkAsNeedingSaving()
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
      ResizeSelectionArrays(1, 0, 0)
      ResetRtcData()
      ' Only the first model point is used; any extra points are ignored.
      If Me.ModelPointsCache Is Nothing Then Return
      pointsTree.AddPoint(0, Me.ModelPointsCache(0).ToVec3)
    End Sub

    Public Overrides Sub Validate()

      ' Z is dropped because local points lie on the canvas plane with Z = 0.
      If _legacyPosition IsNot Nothing Then
        ' upgrade the dots's local points from the legacy points
        Me.LocalPoints = New Polygon3d
        Me.LocalPoints.Add(New Vector3d(_legacyPosition.X, _legacyPosition.Y, 0))
      End If
      ' Cleared every time, so a later Validate cannot move the dot back to its loaded position.
      _legacyPosition = Nothing

      If Me.PointKey = -1 Then
        ' this value represents the default dot spot image, which was formerly a constant, if the dot spot key is not set, then we set it to the default value
        Me.PointKey = 398
      End If

      ' Runs after the upgrade, so the base class sees the new local point.
      MyBase.Validate()
    End Sub

    ''' <summary>
    ''' Gets this entities bounding box.
    ''' </summary>
    ''' <returns>The newly allocate bounding box for this entity.</returns>
    Public Overloads Function GetBoundingBox() As BoundingBox3d
      Return New BoundingBox3d(Me.ModelPointsCache)
    End Function

#End Region

  End Class

End Namespace
