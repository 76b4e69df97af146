Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.DotSpatialHelpers
Imports SYMENIA.CalroTec.Geometry
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SYMENIAEntities

  ''' <summary>
  ''' XmlInclude lets the serializer write and read the concrete view type behind a property
  ''' declared as ArtCanvasViewBase.
  ''' </summary>
  <Serializable()>
  <XmlInclude(GetType(ArtCanvasViewBase))>
  <XmlInclude(GetType(ArtCanvasPlanView))>
  <XmlInclude(GetType(ArtCanvasXZSliceView))>
  <XmlInclude(GetType(ArtCanvasYZSliceView))>
  <XmlInclude(GetType(ArtCanvasSDSliceView))>
  Public MustInherit Class ArtCanvasViewBase
    ''' <summary>
    ''' Fixed by each subclass constructor and not serialized. The concrete type restores it on
    ''' load.
    ''' </summary>
    Private _displayView As SYMENIADataSource.DisplayView 'set only
    <XmlIgnore()>
    Public ReadOnly Property DisplayView As SYMENIADataSource.DisplayView
      Get
        Return _displayView
      End Get
    End Property

    ''' <summary>
    ''' Slice coordinates within 0.0005 of each other compare equal, so two canvases that close
    ''' together are treated as the same view.
    ''' </summary>
    Protected Const GEODEC_TOLERANCE As Double = 0.0005

    Sub New(displayView As SYMENIADataSource.DisplayView)
      _displayView = displayView
    End Sub
    Public MustOverride Function Clone() As ArtCanvasViewBase
  End Class
  <Serializable()>
  Public Class ArtCanvasPlanView
    Inherits ArtCanvasViewBase
    Implements IEquatable(Of ArtCanvasPlanView)

    Private _DrapeKey As Integer
    ''' <summary>
    ''' This is the key of the model to drape onto (If using a model to drape onto this is set)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlAttribute()>
    Public Property DrapeKey As Integer
      Get
        Return _DrapeKey
      End Get
      Set(value As Integer)
        _DrapeKey = value
      End Set
    End Property

    ''' <summary>
    ''' Not serialized. After loading it stays 0 from the constructor until something sets it, and
    ''' FromLocal then uses 0 as the fallback elevation.
    ''' </summary>
    Private _ModelBaseElevation As Double
    ''' <summary>
    ''' No serialization because this is loaded from the artcache that holds the model specs
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public Property ModelBaseElevation As Double
      Get
        Return _ModelBaseElevation
      End Get
      Set(value As Double)
        _ModelBaseElevation = value
      End Set
    End Property
    Public Sub New()
      MyBase.New(SYMENIADataSource.DisplayView.PlanView)
      ' -1 means no drape model, and UpdateReferencingMap skips it.
      Me.DrapeKey = -1 'Default
      Me.ModelBaseElevation = 0
    End Sub

    ''' <summary>
    ''' Also copies ModelBaseElevation, which serialization does not carry.
    ''' </summary>
    Public Overrides Function Clone() As ArtCanvasViewBase
      Return New ArtCanvasPlanView With {
         .DrapeKey = Me.DrapeKey,
         .ModelBaseElevation = Me.ModelBaseElevation
       }
    End Function

    Public Overloads Function Equals(other As ArtCanvasPlanView) As Boolean Implements IEquatable(Of ArtCanvasPlanView).Equals
      If other Is Nothing Then Return False
      Return Me.DrapeKey = other.DrapeKey 'The drape model determines the canvas
    End Function

    Public Overloads Overrides Function Equals(obj As Object) As Boolean
      If obj Is Nothing Then Return False
      If TypeOf obj Is ArtCanvasPlanView Then Return Equals(DirectCast(obj, ArtCanvasPlanView))
      Return False
    End Function
  End Class

  <Serializable()>
  Public Class ArtCanvasXZSliceView
    Inherits ArtCanvasViewBase
    Implements IEquatable(Of ArtCanvasXZSliceView)

    ''' <summary>
    ''' Fixed model Y of an XZ slice. FromLocal puts it into every output point; ToLocal ignores
    ''' model Y.
    ''' </summary>
    Private _Y As Double
    ''' <summary>
    ''' This is the Y value all X-Z points will get transformed to
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlAttribute()>
    Public Property Y As Double
      Get
        Return _Y
      End Get
      Set(value As Double)
        _Y = value
      End Set
    End Property

    Public Sub New()
      MyBase.New(SYMENIADataSource.DisplayView.XZSlice)
    End Sub

    Public Overrides Function Clone() As ArtCanvasViewBase
      Return New ArtCanvasXZSliceView With {
       .Y = Me.Y
     }
    End Function

    Public Overloads Function Equals(other As ArtCanvasXZSliceView) As Boolean Implements IEquatable(Of ArtCanvasXZSliceView).Equals
      If other Is Nothing Then Return False
      Return Me.Y.IsWithinTolerance(other.Y, GEODEC_TOLERANCE)
    End Function

    Public Overloads Overrides Function Equals(obj As Object) As Boolean
      If obj Is Nothing Then Return False
      If TypeOf obj Is ArtCanvasXZSliceView Then Return Equals(DirectCast(obj, ArtCanvasXZSliceView))
      Return False
    End Function
  End Class

  <Serializable()>
  Public Class ArtCanvasYZSliceView
    Inherits ArtCanvasViewBase
    Implements IEquatable(Of ArtCanvasYZSliceView)

    ''' <summary>
    ''' Fixed model X of a YZ slice. FromLocal puts it into every output point; ToLocal ignores
    ''' model X.
    ''' </summary>
    Private _X As Double
    ''' <summary>
    ''' This is the X value all Y-Z points will get transformed to
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlAttribute()>
    Public Property X As Double
      Get
        Return _X
      End Get
      Set(value As Double)
        _X = value
      End Set
    End Property

    Public Sub New()
      MyBase.New(SYMENIADataSource.DisplayView.YZSlice)
    End Sub

    Public Overrides Function Clone() As ArtCanvasViewBase
      Return New ArtCanvasYZSliceView With {
       .X = Me.X
     }
    End Function

    Public Overloads Function Equals(other As ArtCanvasYZSliceView) As Boolean Implements IEquatable(Of ArtCanvasYZSliceView).Equals
      If other Is Nothing Then Return False
      Return Me.X.IsWithinTolerance(other.X, GEODEC_TOLERANCE)
    End Function

    Public Overloads Overrides Function Equals(obj As Object) As Boolean
      If obj Is Nothing Then Return False
      If TypeOf obj Is ArtCanvasYZSliceView Then Return Equals(DirectCast(obj, ArtCanvasYZSliceView))
      Return False
    End Function
  End Class

  <Serializable()>
  Public Class ArtCanvasSDSliceView
    Inherits ArtCanvasViewBase
    Implements IEquatable(Of ArtCanvasSDSliceView)

    ''' <summary>
    ''' Conversion for this view uses the canvas transform matrices; the key is only used in Equals.
    ''' </summary>
    Private _SliceKey As Integer
    ''' <summary>
    ''' This is the key of the slice to use for cross-section view
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlAttribute()>
    Public Property SliceKey As Integer
      Get
        Return _SliceKey
      End Get
      Set(value As Integer)
        _SliceKey = value
      End Set
    End Property

    Public Sub New()
      MyBase.New(SYMENIADataSource.DisplayView.SDSlice)
    End Sub

    Public Overrides Function Clone() As ArtCanvasViewBase
      Return New ArtCanvasSDSliceView With {
       .SliceKey = Me.SliceKey
     }
    End Function

    Public Overloads Function Equals(other As ArtCanvasSDSliceView) As Boolean Implements IEquatable(Of ArtCanvasSDSliceView).Equals
      If other Is Nothing Then Return False
      Return Me.SliceKey = other.SliceKey
    End Function

    Public Overloads Overrides Function Equals(obj As Object) As Boolean
      If obj Is Nothing Then Return False
      If TypeOf obj Is ArtCanvasSDSliceView Then Return Equals(DirectCast(obj, ArtCanvasSDSliceView))
      Return False
    End Function
  End Class
  ''' <summary>
  ''' An entity to represent the canvas objects are placed onto, originally designed as the oriented plane their art point will
  ''' live, but could potentially hold many more properties useful when representing text, lines, and symbols on that plane
  ''' </summary>
  <Serializable()>
  Public Class ArtCanvas
    Inherits EntityBase
    Implements IEquatable(Of ArtCanvas)

    Sub New() 'Needed for serialization
    End Sub
    Sub New(key As Integer, name As String, viewSpec As ArtCanvasViewBase, softwareID As GlobalSettings.SYMENIA_SOFTWARE)
      MyBase.New(key, name)
      _viewSpec = viewSpec
      _softwareID = softwareID
    End Sub


  
    ''' <summary>
    ''' Creates a clone of this entity
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone() As EntityBase
      Dim n As New ArtCanvas
      n.MemberCopy(Me)
      Return n
    End Function

    ''' <summary>
    ''' The getter returns Nothing, so no Plane is written back. On load, a plane with both point
    ''' and normal is turned into TransformToLocal, which also sets the inverse.
    ''' </summary>
    <Obsolete()>
    Public Property Plane As Plane3d 'For legacy support
      Get
        Return Nothing
      End Get
      Set(value As Plane3d)
        'only compute it if something else is setting it
        If value.Point IsNot Nothing AndAlso value.Normal IsNot Nothing Then
          TransformToLocal = value.GetTransformToLocalCoords
        End If
      End Set
    End Property


    Private _transformToLocal As Matrix4d
    ''' <summary>
    ''' The transform used to get the local position of model data. Setting it also computes the inverse transform
    ''' used to return local points to model coordinates.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TransformToLocal As Matrix4d
      Get
        Return _transformToLocal
      End Get
      Set(value As Matrix4d)
        ' The inverse is first set to the same value, so assigning Nothing clears both matrices.
        ' Otherwise the inverse is a separate copy, so Invert leaves the forward matrix untouched.
        _transformToLocal = value
        _transformFromLocal = value
        If _transformToLocal IsNot Nothing Then
          _transformFromLocal = New Matrix4d(_transformToLocal)
          _transformFromLocal.Invert()
        End If
        ' Marks the entity as needing saving even when the same matrix is assigned again.
        Me.MarkAsNeedingSaving()
      End Set
    End Property

    Private _transformFromLocal As Matrix4d

    Private _softwareID As GlobalSettings.SYMENIA_SOFTWARE
    Public Property SoftwareID As GlobalSettings.SYMENIA_SOFTWARE
      Get
        Return _softwareID
      End Get
      Set(value As GlobalSettings.SYMENIA_SOFTWARE)
        If _softwareID = value Then Exit Property
        _softwareID = value
        Me.MarkAsNeedingSaving()
      End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property IsBackEnd As Boolean
      Get
        ' ACUMESH is 0, the field's default when nothing sets it, and also counts as back end.
        Return Me._softwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH OrElse Me._softwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND
      End Get
    End Property

    Private _viewSpec As ArtCanvasViewBase
    Public Property ViewSpec As ArtCanvasViewBase
      Get
        Return Me._viewSpec
      End Get
      Set(value As ArtCanvasViewBase)
        If (Me._viewSpec Is Nothing AndAlso value IsNot Nothing) OrElse (Me._viewSpec IsNot Nothing AndAlso Me._viewSpec.Equals(value) = False) Then
          Me._viewSpec = value
          Me.MarkAsNeedingSaving()
        End If
      End Set
    End Property

    ''' <summary>
    ''' Only FromLocal reads it. Without it, plan-view points get ModelBaseElevation.
    ''' </summary>
    Private _cachedGeometryNode As GeometryNode
    <XmlIgnore()>
    Public WriteOnly Property CachedGeometryNode As GeometryNode
      Set(value As GeometryNode)
        _cachedGeometryNode = value
      End Set
    End Property


    <XmlIgnore()>
    Public Overrides ReadOnly Property EntityTypeName As String
      Get
        Return TypeName
      End Get
    End Property
    Public Const TypeName As String = "Art Canvas"

    <XmlIgnore()>
    Public Overrides ReadOnly Property EntityTypeNamePlural As String
      Get
        Return TypeNamePlural
      End Get
    End Property
    Public Const TypeNamePlural As String = "Art Canvases"


    ''' <summary>
    ''' Turns the point passed into gobal coordinates
    ''' </summary>
    ''' <param name="localPoint">localPoint, if given for a 3Dview, only X, and Y are used (z is ignored)</param>
    ''' <param name="lookupFailure">Only valid for canvasOnModel,  returns True if base model elevation was used instead of actual elevation</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FromLocal(localPoint As Vector3d, Optional ByRef lookupFailure As Boolean = False) As Vector3d
      ' Reset first, so a caller reusing the variable never sees a stale True.
      lookupFailure = False

      If TypeOf Me.ViewSpec Is ArtCanvasPlanView Then
        Dim canvasOnModel = DirectCast(Me.ViewSpec, ArtCanvasPlanView)
        If _cachedGeometryNode IsNot Nothing Then
          ' In plan view, local X and Y equal model X and Y, so the surface is sampled directly at
          ' them.
          Dim z As Double = _cachedGeometryNode.GetInterpolatedElevation(localPoint.X, localPoint.Y, False)
          If Double.IsNaN(z) Then
            'Fall back to model base elevation
            lookupFailure = True
            z = canvasOnModel.ModelBaseElevation
          End If
          Return New Vector3d(localPoint.X, localPoint.Y, z)
        Else
          'fall back to model base elevation
          Return New Vector3d(localPoint.X, localPoint.Y, canvasOnModel.ModelBaseElevation)
        End If
      ElseIf TypeOf Me.ViewSpec Is ArtCanvasXZSliceView Then
        Dim canvasXZView = DirectCast(Me.ViewSpec, ArtCanvasXZSliceView)
        ' Local Y becomes model Z. Example: local (10, 5) on a canvas at Y = 200 gives model (10,
        ' 200, 5).
        Return New Vector3d(localPoint.X, canvasXZView.Y, localPoint.Y)
      ElseIf TypeOf Me.ViewSpec Is ArtCanvasYZSliceView Then
        Dim canvasYZView = DirectCast(Me.ViewSpec, ArtCanvasYZSliceView)
        ' Example: local (10, 5) on a canvas at X = 300 gives model (300, 10, 5).
        Return New Vector3d(canvasYZView.X, localPoint.X, localPoint.Y)
      ElseIf TypeOf Me.ViewSpec Is ArtCanvasSDSliceView Then
        ' Uses the inverse computed when TransformToLocal was set.
        Return _transformFromLocal * localPoint
      Else
        ' An unset or unrecognised view spec yields Nothing.
        Return Nothing
      End If
    End Function
    ''' <summary>
    ''' Turns the point passed into local coordinates to this art canvas
    ''' </summary>
    ''' <param name="modelPoint">Model point to transform</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToLocal(modelPoint As Vector3d) As Vector3d

      If TypeOf Me.ViewSpec Is ArtCanvasPlanView Then
        ' Model Z is dropped. Going back through FromLocal takes Z from the surface or base
        ' elevation, not from this point.
        Return New Vector3d(modelPoint.X, modelPoint.Y, 0)
      ElseIf TypeOf Me.ViewSpec Is ArtCanvasXZSliceView Then
        Dim canvasXZView = DirectCast(Me.ViewSpec, ArtCanvasXZSliceView)
        ' Model Y is dropped without checking the canvas Y, so points off the slice are projected
        ' onto it.
        Return New Vector3d(modelPoint.X, modelPoint.Z, 0)
      ElseIf TypeOf Me.ViewSpec Is ArtCanvasYZSliceView Then
        Dim canvasYZView = DirectCast(Me.ViewSpec, ArtCanvasYZSliceView)
        Return New Vector3d(modelPoint.Y, modelPoint.Z, 0)
      ElseIf TypeOf Me.ViewSpec Is ArtCanvasSDSliceView Then
        Return _transformToLocal * modelPoint
      Else
        Return Nothing
      End If

    End Function

    ''' <summary>
    ''' Turns the vector passed from local coordinates to this art entities model coordinates.  Requires this art entities local planes '_transformFromLocal'
    ''' </summary>
    ''' <param name="localDirection">Delta between two local points</param>
    ''' <returns>A vector direction indicating the change from one model point to the next</returns>
    ''' <remarks></remarks>
    Public Function FromLocalDirection(localDirection As Vector3d) As Vector3d
      ' Subtracting the image of the origin removes the offset. Example on an XZ slice at Y = 200:
      ' (1, 2, 0) gives (1, 200, 2) - (0, 200, 0) = (1, 0, 2). In plan view with a surface, Z is
      ' the difference of two sampled elevations.
      Return FromLocal(localDirection) - FromLocal(New Vector3d(0, 0, 0))
    End Function

    ''' <summary>
    ''' Transforms a local direction to be a model direction.  Useful in angles this arrow is projected on.  Requires the entities points to have been transformed before calling 
    ''' </summary>
    ''' <param name="modelDirection">Delta between two points</param>
    ''' <returns>a local vector indicating the change from one model point to the next</returns>
    ''' <remarks></remarks>
    Public Function ToLocalDirection(modelDirection As Vector3d) As Vector3d
      ' Example on an XZ slice: model (1, 2, 3) gives (1, 3, 0) - (0, 0, 0) = (1, 3, 0). The model
      ' Y component is lost.
      Return ToLocal(modelDirection) - ToLocal(New Vector3d(0, 0, 0))
    End Function

    ''' <summary>
    ''' Returns the passed local coordinates to model coordinates
    ''' </summary>
    ''' <param name="localPolygon"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FromLocal(localPolygon As Polygon3d) As Polygon3d
      Dim retPoly As New Polygon3d
      ' Points are converted one by one, keeping count and order. Lookup failures are not
      ' reported.
      For Each p In localPolygon
        retPoly.Add(FromLocal(p))
      Next
      Return retPoly
    End Function

    ''' <summary>
    ''' Returns the passed model coordinates to local coordinates
    ''' </summary>
    ''' <param name="modelPolygon"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToLocal(modelPolygon As Polygon3d) As Polygon3d
      Dim retPoly As New Polygon3d
      For Each p In modelPolygon
        retPoly.Add(ToLocal(p))
      Next
      Return retPoly
    End Function


    ''' <summary>
    ''' Gets every reference this Canvas to any other entity in the project.
    ''' </summary>
    ''' <param name="referencingMap">The referencing map, by character key then, referencing character key.</param>
    Public Overrides Sub UpdateReferencingMap(referencingMap As Dictionary(Of Integer, List(Of Integer)))
      ' Only a plan view with a drape model references another entity. The map is keyed by the
      ' drape model's key, with the canvases that drape onto it.
      If TypeOf _viewSpec Is ArtCanvasPlanView Then
        Dim planView = DirectCast(_viewSpec, ArtCanvasPlanView)

        If planView.DrapeKey <> -1 Then
          If Not referencingMap.ContainsKey(planView.DrapeKey) Then
            referencingMap.Add(planView.DrapeKey, New List(Of Integer) From {Me.Key})
          Else
            ' Repeated calls add this key again; the list is not de-duplicated.
            referencingMap(planView.DrapeKey).Add(Me.Key)
          End If
        End If

      End If
      ' query the base class
      MyBase.UpdateReferencingMap(referencingMap)

    End Sub

    Public Overrides Sub MemberCopy(entity As EntityBase)
      MyBase.MemberCopy(entity)
      Dim n As ArtCanvas = entity
      _softwareID = n._softwareID
      ' View spec and matrices are copied, so edits to the clone leave the source alone. The
      ' cached geometry node is not copied, so the clone uses base elevation until one is set.
      _viewSpec = If(n._viewSpec Is Nothing, Nothing, n._viewSpec.Clone)
      _transformToLocal = If(n._transformToLocal Is Nothing, Nothing, New Matrix4d(n._transformToLocal))
      _transformFromLocal = If(n._transformFromLocal Is Nothing, Nothing, New Matrix4d(n._transformFromLocal))
    End Sub
#Region "Equality Requirements"
    ''' <summary>
    ''' Custom comparison to see if 2 canvases are the same, meaning their view is the same (this canvas is the same in model as the other)
    ''' Useful in making sure a triangulation view does not already exist to update
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function Equals(other As ArtCanvas) As Boolean Implements System.IEquatable(Of ArtCanvas).Equals
      If other Is Nothing Then Return False
      'if not the same type of canvas entity, return false
      If Me._softwareID <> other._softwareID OrElse Not Object.Equals(Me._viewSpec, other._viewSpec) Then Return False
      'Adding another thing to check (triangulation), just add more ifs and returns false here
      Return True
    End Function
    Public Overloads Overrides Function Equals(obj As Object) As Boolean
      If obj Is Nothing Then Return False
      If TypeOf obj Is ArtCanvas Then Return Equals(DirectCast(obj, ArtCanvas))
      Return False
    End Function
#End Region
  End Class
End Namespace
