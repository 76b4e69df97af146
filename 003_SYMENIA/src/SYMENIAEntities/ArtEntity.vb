Option Explicit On
Option Strict On

Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry

Namespace SYMENIAEntities

	'This abstract class defines the common properties for whiteboard annotations
	<Serializable()>
	Public MustInherit Class ArtEntityBase
		Inherits FilledEntity

		Public Sub New()
			MyBase.New
			Call Me.CommonInit()
		End Sub

		Public Sub New(key As Integer, name As String, canvasKey As Integer)
			MyBase.New(key, name)
			_canvasKey = canvasKey
			Call Me.CommonInit()
		End Sub

		''' <summary>
		''' Shared by both constructors. XmlSerializer uses the parameterless one, so loaded
		''' entities get the same defaults.
		''' </summary>
		Private Sub CommonInit()
			Layer = LAYER_TYPE.ARTWORK
			LineKey = 143
			Call Me.SetAllScenesVisibility(True)
		End Sub
#Region "Properties"
		Public Overrides Function AllowDeletionOfReferenced() As Boolean
			Return True
		End Function

		Private _canvasKey As Integer = -1
		<Xml.Serialization.XmlAttribute()>
		Public Property CanvasKey() As Integer
			Get
				Return _canvasKey
			End Get
			Set(value As Integer)
				If _canvasKey <> value Then
					_canvasKey = value
					' The cached canvas belongs to the old key. CanvasCache must be set again
					' before RebuildGeometryCache can recompute model points.
					_canvasCache = Nothing
					Me.MarkAsNeedingSaving()
				End If
			End Set
		End Property

		''' <summary>
		''' The points for this entity in their LOCAL coordinate system (i.e. LOCAL = MODEL for
		''' absolute entities)
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Private _localPoints As Polygon3d
		Public Property LocalPoints As Polygon3d
			Get
				Return _localPoints
			End Get
			Set(value As Polygon3d)
				_localPoints = value
				Call Me.MarkAsNeedingSaving()
			End Set
		End Property

		Private _modelPointsCache As Polygon3d
		<Xml.Serialization.XmlIgnore()>
		Public ReadOnly Property ModelPointsCache As Polygon3d
			Get
				' For an absolute entity (CanvasKey = -1) the local points are the model points
				' and are returned as the same instance. For a canvas entity this stays Nothing
				' until RebuildGeometryCache runs with CanvasCache set.
				If _canvasKey = -1 Then
					Return _localPoints
				Else
					Return _modelPointsCache
				End If
			End Get
		End Property


		Private _canvasCache As ArtCanvas = CType(Nothing, ArtCanvas)
		<Xml.Serialization.XmlIgnore()>
		Public Property CanvasCache() As ArtCanvas
			Get
				Return _canvasCache
			End Get
			Set(value As ArtCanvas)
				_canvasCache = value
			End Set
		End Property

		Private _isVisibleIn3D As Boolean = True
		Public Property IsVisibleIn3D() As Boolean
			Get
				Return _isVisibleIn3D
			End Get
			Set(ByVal value As Boolean)
				If _isVisibleIn3D <> value Then
					_isVisibleIn3D = value
					Call Me.MarkAsNeedingSaving()
				End If
			End Set
		End Property

#End Region
#Region "Methods"
		<Xml.Serialization.XmlIgnore>
		Default Public Overrides ReadOnly Property SelectionPoints(ByVal selectedOnly As Boolean) As List(Of Vector3d)
			Get
				Dim points As New List(Of Vector3d)

				' The count comes from LocalPoints but the values come from ModelPointsCache. Both
				' must have the same length, and the cache must already be built.
				For ip As Integer = 0 To Me.LocalPoints.Count - 1
					If Not selectedOnly OrElse Me.Selected(SVSFEModels.GeneralDEF.SelectionMode.Points, ip) Then
						Call points.Add(Me.ModelPointsCache(ip))
					End If
				Next ip

				Return points
			End Get
		End Property

		Public Overrides Sub CopySelectedPointsToClipboard()
			Dim objDat As DataObject

			' The Windows Forms clipboard needs an STA thread.
			Clipboard.Clear()
			objDat = New DataObject()

			' The CSV copy separates coordinates with the culture's list separator (',' in en-US),
			' not the tab used for the text copy.
			Dim sepCharTab As String = System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator
			Dim sbTabbedText As New System.Text.StringBuilder

			Dim sbCSVText As New System.Text.StringBuilder
			sbTabbedText.AppendLine(Me.Name)
			sbCSVText.AppendLine(Me.Name)

			' Selection arrays are sized to the point count in RebuildGeometryCache, so each index
			' here is valid in ModelPointsCache.
			For iPoint As Integer = 0 To Me.NumSelectableValues(SVSFEModels.GeneralDEF.SelectionMode.Points) - 1

				If Me.Selected(SVSFEModels.GeneralDEF.SelectionMode.Points, iPoint) Then
					Dim pointToCopy As Vector3d = Me.ModelPointsCache(iPoint)
					sbTabbedText.AppendFormat("{0}{1}{2}{3}{4}", pointToCopy.X, vbTab, pointToCopy.Y, vbTab, pointToCopy.Z)
					sbCSVText.AppendFormat("{0}{1}{2}{3}{4}", pointToCopy.X, sepCharTab, pointToCopy.Y, sepCharTab, pointToCopy.Z)
					sbTabbedText.AppendLine() : sbCSVText.AppendLine()
					pointToCopy = Nothing
				End If
			Next iPoint
			Call objDat.SetText(sbTabbedText.ToString())

			' The CSV format goes onto the clipboard as a UTF-8 byte stream rather than as a
			' string.
			Dim bytepoints As Byte() = System.Text.Encoding.UTF8.GetBytes(sbCSVText.ToString())
			Dim MyMemStream As New IO.MemoryStream(bytepoints)
			Call objDat.SetData(DataFormats.CommaSeparatedValue, MyMemStream)
			Call Clipboard.SetDataObject(objDat)
		End Sub

		Public Overrides Sub RebuildGeometryCache()
			MyBase.RebuildGeometryCache()
			If _canvasKey <> -1 AndAlso Me.CanvasCache IsNot Nothing Then
				' The conversion to model coordinates comes first, and only the model copy is
				' flattened, so LocalPoints keep their Z.
				_modelPointsCache = Me.CanvasCache.FromLocal(Me.LocalPoints)

				'Flatten this bitch if it's supposed to be 2D
				Call Me.ApplyPlanViewSpec(_modelPointsCache)
			End If
		End Sub

		Protected Sub ApplyPlanViewSpec(points As Polygon3d)
			' CanvasCache is used without a null check, so callers must only call this once the
			' canvas is cached.
			If Not _isVisibleIn3D AndAlso TypeOf Me.CanvasCache.ViewSpec Is ArtCanvasPlanView Then
				' Vector3d is a reference type (it is compared with Nothing elsewhere), so setting
				' Z here changes the points inside the polygon passed in.
				For Each p As Vector3d In points
					p.Z = 0
				Next p
			End If
		End Sub

		Public Overrides Sub UpdateReferencingMap(ByVal referencingMap As System.Collections.Generic.Dictionary(Of Integer, System.Collections.Generic.List(Of Integer)))
			If _canvasKey <> -1 Then
				' Maps each canvas key to the keys of the annotations on it. Calling this twice
				' adds this key twice.
				If Not referencingMap.ContainsKey(_canvasKey) Then
					referencingMap.Add(_canvasKey, New System.Collections.Generic.List(Of Integer) From {Me.Key})
				Else
					referencingMap(_canvasKey).Add(Me.Key)
				End If
			End If
			MyBase.UpdateReferencingMap(referencingMap)
		End Sub

		Public Overrides Sub MemberCopy(entity As EntityBase)
			MyBase.MemberCopy(entity)

			'Cast the entity parameter to the correct type
			Dim ArtEnt As ArtEntityBase = CType(entity, ArtEntityBase)

			Me._canvasKey = ArtEnt._canvasKey
			Me._canvasCache = ArtEnt._canvasCache
			' Points are deep-copied so edits to the clone do not move the source. The canvas
			' instance is shared.
			Me._localPoints = If(ArtEnt._localPoints Is Nothing, Nothing, New Polygon3d(ArtEnt._localPoints))
			Me._modelPointsCache = If(ArtEnt._modelPointsCache Is Nothing, Nothing, New Polygon3d(ArtEnt._modelPointsCache))
			Me._isVisibleIn3D = ArtEnt._isVisibleIn3D
		End Sub

		Public Overrides Sub Validate()
			' Restores the same default line key that CommonInit sets before base validation runs.
			If Me.LineKey = -1 Then Me.LineKey = 143
			MyBase.Validate()
		End Sub

#End Region
	End Class

#Region "Derived Classes"

	''' <summary>
	''' Two-point straight annotation: one segment, not closed.
	''' </summary>
	<Serializable()>
	Public Class ArtLine
		Inherits ArtEntityBase

#Region "Constants"
		Public Const TypeName As String = "Art Line"
		Public Const TypeNamePlural As String = "Art Lines"

		Public Const START_POINT As Integer = 0
		Public Const END_POINT As Integer = 1

		Public Const NumPoints As Integer = 2
#End Region
#Region "Constructors"
		''' <summary>
		''' 
		''' </summary>
		''' <remarks>
		''' DO NOT PUT CODE IN HERE; DO IN NEW</remarks>
		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(key As Integer, name As String, canvasKey As Integer)
			MyBase.New(key, name, canvasKey)
		End Sub
#End Region
#Region "Methods"
		''' <summary>
		''' Clones this entity and adds to the database (DOES NOT SAVE)
		''' </summary>
		''' <returns>The newly created, copied entity</returns>
		''' <remarks></remarks>
		Public Overrides Function Clone() As EntityBase
			'Create a new object
			Dim NewEnt As New ArtLine()

			'Copy the properties
			NewEnt.MemberCopy(Me)

			Return NewEnt
		End Function

		Private _legacyStartPoint As Vector3d
		<Xml.Serialization.XmlElement("StartPoint")>
		Public Property XMLStartPoint As Vector3d
			Get
				' Always returns Nothing, so the old StartPoint element is read on load but never
				' written back.
				Return Nothing
			End Get
			Set(value As Vector3d)
				If _legacyStartPoint <> value Then
					_legacyStartPoint = value
				End If
			End Set
		End Property

		Private _legacyEndPoint As Vector3d
		<Xml.Serialization.XmlElement("EndPoint")>
		Public Property XMLEndPoint As Vector3d
			Get
				Return Nothing
			End Get
			Set(value As Vector3d)
				If _legacyEndPoint <> value Then
					_legacyEndPoint = value
				End If
			End Set
		End Property

		<Xml.Serialization.XmlIgnore>
		Public Overrides ReadOnly Property EntityTypeName As String
			Get
				Return Me.TypeName
			End Get
		End Property

		<Xml.Serialization.XmlIgnore>
		Public Overrides ReadOnly Property EntityTypeNamePlural As String
			Get
				Return Me.TypeNamePlural
			End Get
		End Property

		Public Overrides Sub RebuildGeometryCache()
			MyBase.RebuildGeometryCache()
			' The bounding box must be computed before the trees are reallocated, since they are
			' sized by it.
			Me.internalBoundingBox = Me.GetBoundingBox()
			' 2 points and 1 segment.
			Me.ResizeSelectionArrays(Me.NumPoints, Me.NumPoints - 1, 0)
			ReallocatePointsTree(Me.pointsTree, Me.internalBoundingBox)
			ReallocateGeometryTree(Me.meshTree, Me.internalBoundingBox)

			Call Me.AddPointsToRTC(Me.ModelPointsCache)
			Call Me.AddSegmentsToRTC(Me.ModelPointsCache, False, False, 1)
		End Sub

		Public Overrides Sub Validate()
			'Implement a crosswalk procedure to copy points from existing data prior to XML changes
			If _legacyStartPoint IsNot Nothing And _legacyEndPoint IsNot Nothing Then
				Me.LocalPoints = New Geometry.Polygon3d
				Call Me.LocalPoints.Add(New Geometry.Vector3d(_legacyStartPoint.X, _legacyStartPoint.Y, 0))
				Call Me.LocalPoints.Add(New Geometry.Vector3d(_legacyEndPoint.X, _legacyEndPoint.Y, 0))
			End If
			' Clearing the old values makes the conversion run once, so later Validate calls do
			' not overwrite edited LocalPoints.
			_legacyStartPoint = Nothing
			_legacyEndPoint = Nothing

			MyBase.Validate()
		End Sub

		Public Function GetBoundingBox() As BoundingBox3d
			Return New BoundingBox3d(Me.ModelPointsCache)
		End Function

#End Region
	End Class

	''' <summary>
	''' Closed annotation shape that is also meshed for display.
	''' </summary>
	<Serializable()>
	Public Class ArtPolygon
		Inherits ArtEntityBase

#Region "Constants"
		Public Const TypeName As String = "Art Polygon"
		Public Const TypeNamePlural As String = "Art Polygons"

#End Region
#Region "Constructors"
		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal key As Integer, ByVal name As String, ByVal canvasKey As Integer)
			MyBase.New(key, name, canvasKey)
		End Sub
#End Region
#Region "Fields"
		<Xml.Serialization.XmlIgnore>
		Public CachedMesh As Geometry.Mesh

#End Region
#Region "Methods"
		''' <summary>
		''' Clones this entity and adds to the database (DOES NOT SAVE)
		''' </summary>
		''' <returns>The newly created, copied entity</returns>
		''' <remarks></remarks>
		Public Overrides Function Clone() As EntityBase
			'Create a new object
			Dim NewEnt As New ArtPolygon()

			'Copy the properties
			NewEnt.MemberCopy(Me)

			Return NewEnt
		End Function

		Private _legacyPoints As Polygon3d
		<Xml.Serialization.XmlArray(ElementName:="Points")>
		Public Property XMLPoints As Polygon3d
			Get
				Return _legacyPoints
			End Get
			Set(value As Polygon3d)
				_legacyPoints = value
				' Loading an old Points element flags the entity, so the points converted in
				' Validate are saved in the new format.
				Me.MarkAsNeedingSaving()
			End Set
		End Property

		<Xml.Serialization.XmlIgnore>
		Public Overrides ReadOnly Property EntityTypeName As String
			Get
				Return Me.TypeName
			End Get
		End Property

		<Xml.Serialization.XmlIgnore>
		Public Overrides ReadOnly Property EntityTypeNamePlural As String
			Get
				Return Me.TypeNamePlural
			End Get
		End Property

		Public Overrides Sub RebuildGeometryCache()
			MyBase.RebuildGeometryCache()

			internalBoundingBox = Me.GetBoundingBox()

			' Closed shape: n points give n segments, with the last joining back to the first.
			Me.ResizeSelectionArrays(Me.LocalPoints.Count, Me.LocalPoints.Count, 0)
			ReallocatePointsTree(Me.pointsTree, Me.internalBoundingBox)
			ReallocateGeometryTree(Me.meshTree, Me.internalBoundingBox)
			ReallocateGeometryTree(Me.objectTree, Me.internalBoundingBox)

			' The mesh must exist before BuildMeshRtc adds it. It stays Nothing, or keeps its old
			' value, when there are no model points.
			Call Me.CacheMesh
			Call Me.AddPointsToRTC(Me.ModelPointsCache)
			Call Me.AddSegmentsToRTC(Me.ModelPointsCache, True, False, 1)
			Call Me.BuildMeshRtc(Me.CachedMesh, Nothing, Me.objectTree, CType(Nothing, Integer?))
		End Sub

		Public Overrides Sub Validate()
			'Implement a crosswalk procedure to copy points from existing data prior to XML changes
			If Me._legacyPoints IsNot Nothing AndAlso Me._legacyPoints.Count > 0 Then
				Me.LocalPoints = New Geometry.Polygon3d
				For Each v3 As Geometry.Vector3d In Me._legacyPoints
					Call Me.LocalPoints.Add(New Geometry.Vector3d(v3.X, v3.Y, 0))
				Next v3
			End If
			Me._legacyPoints = Nothing

			MyBase.Validate()
		End Sub

		Public Function GetBoundingBox() As BoundingBox3d
			Return New BoundingBox3d(Me.ModelPointsCache)
		End Function

		''' <summary>
		''' Returns True if deleting the selected points is valid for this object; False otherwise
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function CanDeleteSelectedPoints() As Boolean
			Dim numSelected As Integer = Me.NumSelectedValues(SVSFEModels.GeneralDEF.SelectionMode.Points)
			If numSelected = 0 Then
				Return False
			ElseIf Me.LocalPoints.Count - numSelected < 3 Then
				Return False
			Else
				Return True
			End If
		End Function
		''' <summary>
		'''  Creates a mesh for this polygon
		''' </summary>
		''' <remarks></remarks>
		Private Sub CacheMesh()
			If Me.ModelPointsCache IsNot Nothing Then
				Dim transform As Mat4? = Nothing
				If Me.CanvasCache?.TransformToLocal IsNot Nothing Then
					transform = Me.CanvasCache.TransformToLocal.ToMat4()
				End If
				Me.CachedMesh = Algorithms.Polygons.PolygonToMesh(Me.ModelPointsCache.ToPoly3, transform)
			End If
		End Sub
#End Region
	End Class

	''' <summary>
	''' Open multi-segment annotation.
	''' </summary>
	<Serializable()>
	Public Class ArtPolyline
		Inherits ArtEntityBase

#Region "Constants"
		Public Const TypeName As String = "Art Polyline"
		Public Const TypeNamePlural As String = "Art Polylines"

#End Region
#Region "Constructors"
		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal key As Integer, ByVal name As String, ByVal canvasKey As Integer)
			MyBase.New(key, name, canvasKey)
		End Sub
#End Region
#Region "Methods"
		''' <summary>
		''' Clones this entity and adds to the database (DOES NOT SAVE)
		''' </summary>
		''' <returns>The newly created, copied entity</returns>
		''' <remarks></remarks>
		Public Overrides Function Clone() As EntityBase
			'Create a new object
			Dim NewEnt As New ArtPolyline()

			'Copy the properties
			NewEnt.MemberCopy(Me)

			Return NewEnt
		End Function

		Private _legacyPoints As Polygon3d
		<Xml.Serialization.XmlArray(ElementName:="Points")>
		Public Property XMLPoints As Polygon3d
			Get
				Return _legacyPoints
			End Get
			Set(value As Polygon3d)
				_legacyPoints = value
				Me.MarkAsNeedingSaving()
			End Set
		End Property

		<Xml.Serialization.XmlIgnore>
		Public Overrides ReadOnly Property EntityTypeName As String
			Get
				Return Me.TypeName
			End Get
		End Property

		<Xml.Serialization.XmlIgnore>
		Public Overrides ReadOnly Property EntityTypeNamePlural As String
			Get
				Return Me.TypeNamePlural
			End Get
		End Property

		Public Overrides Sub RebuildGeometryCache()
			MyBase.RebuildGeometryCache()
			Me.internalBoundingBox = Me.GetBoundingBox()
			' Open line: n points give n - 1 segments.
			Me.ResizeSelectionArrays(Me.LocalPoints.Count, Me.LocalPoints.Count - 1, 0)
			ReallocatePointsTree(Me.pointsTree, Me.internalBoundingBox)
			ReallocateGeometryTree(Me.meshTree, Me.internalBoundingBox)

			Call Me.AddPointsToRTC(Me.ModelPointsCache)
			Call Me.AddSegmentsToRTC(Me.ModelPointsCache, False, False, 1)
		End Sub

		Public Overrides Sub Validate()
			'Implement a crosswalk procedure to copy points from existing data prior to XML changes
			If Me._legacyPoints IsNot Nothing AndAlso Me._legacyPoints.Count > 0 Then
				Me.LocalPoints = New Geometry.Polygon3d
				For Each v3 As Geometry.Vector3d In Me._legacyPoints
					Call Me.LocalPoints.Add(New Geometry.Vector3d(v3.X, v3.Y, 0))
				Next v3
			End If
			Me._legacyPoints = Nothing

			MyBase.Validate()
		End Sub

		Public Function GetBoundingBox() As BoundingBox3d
			Return New BoundingBox3d(Me.ModelPointsCache)
		End Function

		''' <summary>
		''' Returns True if deleting the selected points is valid for this object; False otherwise
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function CanDeleteSelectedPoints() As Boolean
			Dim numSelected As Integer = Me.NumSelectedValues(SVSFEModels.GeneralDEF.SelectionMode.Points)
			If numSelected = 0 Then
				Return False
			ElseIf Me.LocalPoints.Count - numSelected < 2 Then
				Return False
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Returns True if spliting the line using its selected point is valid (one selection, not endpoint)
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function CanSplitUsingSelectedPoints() As Boolean
			' Exactly one interior point may be selected. For example, with 4 points only indices
			' 1 and 2 qualify.
			If Me.NumSelectedValues(SVSFEModels.GeneralDEF.SelectionMode.Points) <> 1 Then
				Return False
			ElseIf Me.Selected(SVSFEModels.GeneralDEF.SelectionMode.Points, 0) Then
				'can't split on a start point
				Return False
			ElseIf Me.Selected(SVSFEModels.GeneralDEF.SelectionMode.Points, Me.LocalPoints.Count - 1) Then
				'can't split on a end point
				Return False
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Returns True if spliting the line using its selected line segment is valid (one selection, not endpoint-edge)
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function CanSplitUsingSelectedLineSegments() As Boolean
			' Segments run from 0 to Count - 2. For example, with 4 points only segment 1 of 3 may
			' be split.
			If Me.NumSelectedValues(SVSFEModels.GeneralDEF.SelectionMode.LineSegments) <> 1 Then
				Return False
			ElseIf Me.Selected(SVSFEModels.GeneralDEF.SelectionMode.LineSegments, 0) Then
				'can't split on a start point
				Return False
			ElseIf Me.Selected(SVSFEModels.GeneralDEF.SelectionMode.LineSegments, Me.LocalPoints.Count - 2) Then
				'can't split on a end point
				Return False
			Else
				Return True
			End If
		End Function

#End Region
	End Class

#End Region
End Namespace
