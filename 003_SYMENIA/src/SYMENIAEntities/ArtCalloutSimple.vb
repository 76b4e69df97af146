Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SYMENIAEntities
  ''' <summary>
  ''' Callout drawn as a polyline through its local points. Older files stored these in the
  ''' LinePoints element, which Validate converts.
  ''' </summary>
  <Serializable()>
  Public Class ArtCalloutSimple
    Inherits ArtCalloutBase

#Region "Fields"

    Public Const TypeName As String = "Simple Art Callout"
    Public Const TypeNamePlural As String = "Simple Art Callouts"
    ' the legacy line points for this callout, these are points at which lines will be drawn
    Private _legacyLinePoints As Polygon3d

    ''' <summary>
    ''' A private variable to hold the arrow head template.
    ''' </summary>
    Private _arrowheadTemplate As Integer = -1

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Default parameterless constructor
    ''' </summary>
    Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Default Constructor.
    ''' </summary>
    ''' <param name="key">This entity's key.</param>
    ''' <param name="name">The name of this entity.</param>
    Public Sub New(ByVal key As Integer, ByVal name As String, canvasKey As Integer, text As String)
      ' call the base class Sub
      MyBase.New(key, name, canvasKey, text)
      FontTemplate = key
    End Sub

#End Region

#Region "New Class Overrides"

    ''' <summary>
    ''' Creates a clone of this entity.
    ''' </summary>
    ''' <returns>The new entity copy.</returns>
    Public Overrides Function Clone() As EntityBase
      Dim n As New ArtCalloutSimple
      n.MemberCopy(Me)
      Return n
    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Sets or gets the legacy points used for this simple callout.
    ''' </summary>
    <XmlArray("LinePoints")>
    Public Property XmlLinePoints As Polygon3d
      Get
        ' Unlike the arrow and dot legacy getters, this one returns the field. Until Validate
        ' clears it, the legacy LinePoints are written back on save.
        Return _legacyLinePoints
      End Get
      Set(value As Polygon3d)
        _legacyLinePoints = value
      End Set
    End Property

    ''' <summary>
    ''' Sets or gets the arrow head text template for this callout.
    ''' </summary>
    Public Property ArrowheadTemplate As Integer
      Get
        Return _arrowheadTemplate
      End Get
      Set(value As Integer)
        If _arrowheadTemplate = value Then Exit Property
        _arrowheadTemplate = value
        Me.MarkAsNeedingSaving()
      End Set
    End Property

#End Region

#Region "Core Entity Methods"

    <XmlIgnore>
    Public Overrides ReadOnly Property EntityTypeName As String
      Get
        Return TypeName
      End Get
    End Property

    <XmlIgnore>
    Public Overrides ReadOnly Property EntityTypeNamePlural As String
      Get
        Return TypeNamePlural
      End Get
    End Property

    Public Overrides Sub RebuildGeometryCache()
      ' call the base class implementation first
      MyBase.RebuildGeometryCache()

      ' allocate and cache the bounding box
      internalBoundingBox = Me.GetBoundingBox()

      ' cache the geometry to speed up selection and rendering
      ResizeSelectionArrays(LocalPoints.Count, LocalPoints.Count - 1, 0)
      ResetRtcData()
      AddPointsToRTC(ModelPointsCache)
      AddSegmentsToRTC(ModelPointsCache, False, True, 1)

    End Sub

    Public Overrides Sub MemberCopy(ByVal entity As EntityBase)
      MyBase.MemberCopy(entity)
      Dim sc As ArtCalloutSimple = entity
      ' Text and font template are copied by the base class.
      _arrowheadTemplate = sc._arrowheadTemplate

    End Sub

    ''' <summary>
    ''' Upgrades the legacy line points to local points and sets the default arrow head template if none is set.
    ''' </summary>
    Public Overrides Sub Validate()
      ' An empty legacy list counts as absent and leaves LocalPoints unchanged. Z is dropped
      ' because local points lie on the canvas plane.
      If _legacyLinePoints IsNot Nothing AndAlso _legacyLinePoints.Count > 0 Then
        ' upgrade the callout's local points from the legacy points
        Me.LocalPoints = New Polygon3d
        For Each p In Me._legacyLinePoints
          Me.LocalPoints.Add(New Vector3d(p.X, p.Y, 0))
        Next
      End If
      ' Cleared every time, so a later Validate cannot overwrite edited points.
      _legacyLinePoints = Nothing

      ' Writes the field directly, so unlike ArtArrow, filling the default does not mark the
      ' entity as needing saving. 188 is stored as a plain template key.
      If Me._arrowheadTemplate = -1 Then
        ' this value represents the default arrow head template, which was formerly a constant, if the arrow
        ' head template is not set, then we set it to the default arrow head template
        Me._arrowheadTemplate = 188
      End If
      ' The base class then fills the font template default.
      MyBase.Validate()
    End Sub

    ''' <summary>
    ''' Gets this entities bounding box.
    ''' </summary>
    ''' <returns>The newly allocate bounding box for this entity.</returns>
    Public Overloads Function GetBoundingBox() As BoundingBox3d
      Return New BoundingBox3d(Me.ModelPointsCache)
    End Function

    ''' <summary>
    ''' Gets if we can delete the selected points from this callout.
    ''' </summary>
    ''' <returns>True if the callout has enough points to be valid after deleting the selected points,
    ''' false otherwise.</returns>
    Public Function CanDeleteSelectedPoints() As Boolean
      ' Example: with 3 points and 2 selected, 3 - 2 = 1, which is below 2, so deletion is
      ' refused. At least two points must remain to keep one segment.
      Dim n As Integer = Me.NumSelectedValues(SelectionMode.Points)
      If n = 0 Then Return False ' no points are selected
      If Me.LocalPoints.Count - n < 2 Then Return False ' this will remove too many points
      Return True
    End Function

#End Region
  End Class
End Namespace
