' Holds geometry taken from a model file in typed lists (2D regions, 3D polygons, grids, meshes,
' scatter data, cross-section, river and tunnel polylines), each with its own list of names. Read
' loads the file through LanroRenModel, then ProcessSVA clears every list and copies mesh entities
' from the slope data source into the surface mesh lists. An Abort request set from another thread
' empties the lists, and ImportComplete reports the outcome. The shared IsSupportedFormat checks a
' file by scanning only its first 1000 characters for the root tag and the version, application,
' solver and process tags, without a full parse. Saved state has two parts: an instance flag set
' by every property setter, and per-item flags that NeedsSaving and MarkAsSaved walk across the
' geometry lists.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.SYMENIAEntities
Imports System.IO

Namespace CalroTec.Importers

	''' <summary>
	''' Geometry and name lists are separate, so nothing here enforces matching lengths. ProcessSVA
	''' adds to the mesh index, node and name lists in lockstep, so entry i in each of those three
	''' describes the same mesh.
	''' </summary>
	<Serializable()>
	Public Class ImportSVAFile
#Region " CONSTRUCTORS "

		''' <summary>
		''' Starts with every list empty rather than Nothing, which Clear, MarkAsSaved, NeedsSaving
		''' and BoundingBox depend on because they loop over the lists without null checks. A new
		''' instance counts as unsaved until MarkAsSaved runs.
		''' </summary>
		Public Sub New()
			_notSaved = True
			_abort = False
			_fileDate = Date.Now
			_regions = New List(Of Polygon2d)
			_regionNames = New List(Of String)
			_surfacePolygons = New List(Of Polygon3d)
			_surfacePolygonNames = New List(Of String)
			_surfaceGrids = New List(Of Gridd)
			_surfaceGridNames = New List(Of String)
			_surfaceMeshIndexes = New List(Of List(Of Integer))
			_surfaceMeshNodes = New List(Of Polygon3d)
			_surfaceMeshNames = New List(Of String)
			_scatterPoints = New List(Of Polygon3d)
			_scatterPointNames = New List(Of String)
			_scatterPolygons = New List(Of Polygon3d)
			_scatterPolygonNames = New List(Of String)
			_scatterPolylines = New List(Of Polygon3d)
			_scatterPolylineNames = New List(Of String)
			_scatterMeshIndexes = New List(Of List(Of Integer))
			_scatterMeshNodes = New List(Of Polygon3d)
			_scatterMeshNames = New List(Of String)
			_crossSectionPolylines = New List(Of Polygon3d)
			_crossSectionPolylineNames = New List(Of String)
			_riverPolylines = New List(Of Polygon3d)
			_riverPolylineNames = New List(Of String)
			_tunnelPolylines = New List(Of Polygon3d)
			_tunnelPolylineNames = New List(Of String)
		End Sub

#End Region

#Region " FIELDS "

		''' <summary>
		''' Instance-level dirty flag. The constructor and every property setter set it, and only
		''' MarkAsSaved clears it. NeedsSaving returns it only when no geometry item reports its own
		''' change.
		''' </summary>
		Private _notSaved As Boolean

		''' <summary>
		''' Read only through the Abort property, whose memory barriers make a value set on one
		''' thread visible to Read running on another.
		''' </summary>
		Private _abort As Boolean
		Private _fileDate As Date
		Private _regions As List(Of Polygon2d)
		Private _regionNames As List(Of String)
		Private _surfacePolygons As List(Of Polygon3d)
		Private _surfacePolygonNames As List(Of String)
		Private _surfaceGrids As List(Of Gridd)
		Private _surfaceGridNames As List(Of String)
		''' <summary>
		''' Each inner list is an integer sequence copied from one mesh entity; it pairs with the
		''' Polygon3d at the same position in _surfaceMeshNodes. BoundingBox, NeedsSaving and
		''' Validate ignore the index lists.
		''' </summary>
		Private _surfaceMeshIndexes As List(Of List(Of Integer))
		Private _surfaceMeshNodes As List(Of Polygon3d)
		Private _surfaceMeshNames As List(Of String)
		Private _scatterPoints As List(Of Polygon3d)
		Private _scatterPointNames As List(Of String)
		Private _scatterPolygons As List(Of Polygon3d)
		Private _scatterPolygonNames As List(Of String)
		Private _scatterPolylines As List(Of Polygon3d)
		Private _scatterPolylineNames As List(Of String)
		Private _scatterMeshIndexes As List(Of List(Of Integer))
		Private _scatterMeshNodes As List(Of Polygon3d)
		Private _scatterMeshNames As List(Of String)
		Private _crossSectionPolylines As List(Of Polygon3d)
		Private _crossSectionPolylineNames As List(Of String)
		Private _riverPolylines As List(Of Polygon3d)
		Private _riverPolylineNames As List(Of String)
		Private _tunnelPolylines As List(Of Polygon3d)
		Private _tunnelPolylineNames As List(Of String)

		' these helper variables are used when one wants to specify which version and which software produced the file
		Private Const FORMAT_LENGTH As Integer = 1000

		''' <summary>
		''' The root-element marker that IsSupportedFormat requires before it reads any other tag.
		''' </summary>
		Private Const FORMAT_XMLTAG As String = "<SVSXMLModel xmlns"
		Private Const FORMAT_LANRORENVERSION As String = "LanroRenVersion"

		''' <summary>
		''' The start tags' Length is added to the found index to reach the first character of the
		''' value between the start and end tags.
		''' </summary>
		Private Const FORMAT_START_LANRORENVERSION As String = "<LanroRenVersion>"
		Private Const FORMAT_END_LANRORENVERSION As String = "</LanroRenVersion>"

		Private Const FORMAT_APPLICATIONID As String = "ApplicationID"
		Private Const FORMAT_START_APPLICATIONID As String = "<ApplicationID>"
		Private Const FORMAT_END_APPLICATIONID As String = "</ApplicationID>"
		Private Const FORMAT_APPLICATIONVERSION As String = "ApplicationVersion"
		Private Const FORMAT_START_APPLICATIONVERSION As String = "<ApplicationVersion>"
		Private Const FORMAT_END_APPLICATIONVERSION As String = "</ApplicationVersion>"
		Private Const FORMAT_SELECTEDSOLVER As String = "SelectedSolver"
		Private Const FORMAT_START_SELECTEDSOLVER As String = "<SelectedSolver>"
		Private Const FORMAT_END_SELECTEDSOLVER As String = "</SelectedSolver>"
		Private Const FORMAT_MODELPROCESSDETAILSLIST As String = "ModelProcessDetailsList"
		Private Const FORMAT_START_MODELPROCESSDETAILSLIST As String = "<ModelProcessDetailsList>"
		Private Const FORMAT_END_MODELPROCESSDETAILSLIST As String = "</ModelProcessDetailsList>"
#End Region

#Region " EVENTS "
		''' <summary>
		''' Read raises it once, with 0, before the model is loaded.
		''' </summary>
		Public Delegate Sub ImportProgressEventHandler(percent As Integer)
		Public Event ImportProgress As ImportProgressEventHandler

		''' <summary>
		''' Read raises it from its Finally block, so it fires exactly once per Read call, including
		''' when Read throws.
		''' </summary>
		Public Delegate Sub ImportCompleteEventHandler(success As Boolean)
		Public Event ImportComplete As ImportCompleteEventHandler
#End Region

#Region " PROPERTIES "
		''' <summary>
		''' The getter reads the field before its barrier and the setter writes after its barrier.
		''' This keeps a flag set by a UI thread from being served stale to the thread running Read.
		''' </summary>
		Public Property Abort() As Boolean
			Get
				Dim ret As Boolean = _abort
				Threading.Thread.MemoryBarrier()
				Return ret
			End Get
			Set(ByVal value As Boolean)
				Threading.Thread.MemoryBarrier()
				_abort = value
			End Set
		End Property

		''' <summary>
		''' Read assigns this from the file's last write time through the setter, so a fresh import
		''' is marked unsaved.
		''' </summary>
		Public Property FileDate() As Date
			Get
				Return _fileDate
			End Get
			Set(ByVal value As Date)
				_fileDate = value
				_notSaved = True
			End Set
		End Property

		''' <summary>
		''' Every list property follows this pattern. The setter replaces the whole list and raises
		''' _notSaved, but the getter hands out the live list. Adding or removing items through the
		''' getter therefore leaves _notSaved alone, and only the items' own NeedsSaving flags
		''' record such edits.
		''' </summary>
		Public Property Regions() As List(Of Polygon2d)
			Get
				Return _regions
			End Get
			Set(ByVal value As List(Of Polygon2d))
				_regions = value
				_notSaved = True
			End Set
		End Property

		''' <summary>
		''' Name lists carry no per-item dirty flag, so an in-place rename of an entry is not seen
		''' by NeedsSaving.
		''' </summary>
		Public Property RegionNames() As List(Of String)
			Get
				Return _regionNames
			End Get
			Set(ByVal value As List(Of String))
				_regionNames = value
				_notSaved = True
			End Set
		End Property

		Public Property SurfacePolygons() As List(Of Polygon3d)
			Get
				Return _surfacePolygons
			End Get
			Set(ByVal value As List(Of Polygon3d))
				_surfacePolygons = value
				_notSaved = True
			End Set
		End Property

		Public Property SurfacePolygonNames() As List(Of String)
			Get
				Return _surfacePolygonNames
			End Get
			Set(ByVal value As List(Of String))
				_surfacePolygonNames = value
				_notSaved = True
			End Set
		End Property

		Public Property SurfaceGrids() As List(Of Gridd)
			Get
				Return _surfaceGrids
			End Get
			Set(ByVal value As List(Of Gridd))
				_surfaceGrids = value
				_notSaved = True
			End Set
		End Property

		Public Property SurfaceGridNames() As List(Of String)
			Get
				Return _surfaceGridNames
			End Get
			Set(ByVal value As List(Of String))
				_surfaceGridNames = value
				_notSaved = True
			End Set
		End Property

		''' <summary>
		''' Inner index lists are not checked by NeedsSaving or Validate, so in-place edits to them
		''' are not tracked.
		''' </summary>
		Public Property SurfaceMeshIndexes() As List(Of List(Of Integer))
			Get
				Return _surfaceMeshIndexes
			End Get
			Set(ByVal value As List(Of List(Of Integer)))
				_surfaceMeshIndexes = value
				_notSaved = True
			End Set
		End Property

		Public Property SurfaceMeshNodes() As List(Of Polygon3d)
			Get
				Return _surfaceMeshNodes
			End Get
			Set(ByVal value As List(Of Polygon3d))
				_surfaceMeshNodes = value
				_notSaved = True
			End Set
		End Property

		Public Property SurfaceMeshNames() As List(Of String)
			Get
				Return _surfaceMeshNames
			End Get
			Set(ByVal value As List(Of String))
				_surfaceMeshNames = value
				_notSaved = True
			End Set
		End Property

		Public Property ScatterPoints() As List(Of Polygon3d)
			Get
				Return _scatterPoints
			End Get
			Set(ByVal value As List(Of Polygon3d))
				_scatterPoints = value
				_notSaved = True
			End Set
		End Property

		Public Property ScatterPointNames() As List(Of String)
			Get
				Return _scatterPointNames
			End Get
			Set(ByVal value As List(Of String))
				_scatterPointNames = value
				_notSaved = True
			End Set
		End Property

		Public Property ScatterPolygons() As List(Of Polygon3d)
			Get
				Return _scatterPolygons
			End Get
			Set(ByVal value As List(Of Polygon3d))
				_scatterPolygons = value
				_notSaved = True
			End Set
		End Property

		Public Property ScatterPolygonNames() As List(Of String)
			Get
				Return _scatterPolygonNames
			End Get
			Set(ByVal value As List(Of String))
				_scatterPolygonNames = value
				_notSaved = True
			End Set
		End Property

		Public Property ScatterPolylines() As List(Of Polygon3d)
			Get
				Return _scatterPolylines
			End Get
			Set(ByVal value As List(Of Polygon3d))
				_scatterPolylines = value
				_notSaved = True
			End Set
		End Property

		Public Property ScatterPolylineNames() As List(Of String)
			Get
				Return _scatterPolylineNames
			End Get
			Set(ByVal value As List(Of String))
				_scatterPolylineNames = value
				_notSaved = True
			End Set
		End Property

		Public Property ScatterMeshIndexes() As List(Of List(Of Integer))
			Get
				Return _scatterMeshIndexes
			End Get
			Set(ByVal value As List(Of List(Of Integer)))
				_scatterMeshIndexes = value
				_notSaved = True
			End Set
		End Property

		Public Property ScatterMeshNodes() As List(Of Polygon3d)
			Get
				Return _scatterMeshNodes
			End Get
			Set(ByVal value As List(Of Polygon3d))
				_scatterMeshNodes = value
				_notSaved = True
			End Set
		End Property

		Public Property ScatterMeshNames() As List(Of String)
			Get
				Return _scatterMeshNames
			End Get
			Set(ByVal value As List(Of String))
				_scatterMeshNames = value
				_notSaved = True
			End Set
		End Property

		Public Property CrossSectionPolylines() As List(Of Polygon3d)
			Get
				Return _crossSectionPolylines
			End Get
			Set(ByVal value As List(Of Polygon3d))
				_crossSectionPolylines = value
				_notSaved = True
			End Set
		End Property

		Public Property CrossSectionPolylineNames() As List(Of String)
			Get
				Return _crossSectionPolylineNames
			End Get
			Set(ByVal value As List(Of String))
				_crossSectionPolylineNames = value
				_notSaved = True
			End Set
		End Property

		Public Property RiverPolylines() As List(Of Polygon3d)
			Get
				Return _riverPolylines
			End Get
			Set(ByVal value As List(Of Polygon3d))
				_riverPolylines = value
				_notSaved = True
			End Set
		End Property

		Public Property RiverPolylineNames() As List(Of String)
			Get
				Return _riverPolylineNames
			End Get
			Set(ByVal value As List(Of String))
				_riverPolylineNames = value
				_notSaved = True
			End Set
		End Property

		Public Property TunnelPolylines() As List(Of Polygon3d)
			Get
				Return _tunnelPolylines
			End Get
			Set(ByVal value As List(Of Polygon3d))
				_tunnelPolylines = value
				_notSaved = True
			End Set
		End Property

		Public Property TunnelPolylineNames() As List(Of String)
			Get
				Return _tunnelPolylineNames
			End Get
			Set(ByVal value As List(Of String))
				_tunnelPolylineNames = value
				_notSaved = True
			End Set
		End Property
#End Region

#Region " METHODS "

		''' <summary>
		''' Builds the extent in two stages. The 2D regions give X and Y only, and every 3D
		''' collection is then merged in through Combine. Mesh index lists play no part; only the
		''' node coordinates count.
		''' </summary>
		Public Function BoundingBox() As BoundingBox3d
			Dim bb2 As New BoundingBox2d

			For Each poly2d As SVCommon.Geometry.Polygon2d In _regions
				bb2.Combine(New BoundingBox2d(poly2d))
			Next

			' Z starts at Double.MaxValue for the minimum and Double.MinValue (the most negative
			' double) for the maximum. Any real Z value lies inside the span between these two, so
			' it cannot serve as a starting Z extent and the 3D items must supply the Z range.
			Dim bb3 As New BoundingBox3d(bb2.MinX, bb2.MaxX, bb2.MinY, bb2.MaxY, Double.MaxValue, Double.MinValue)

			For Each poly3d As SVCommon.Geometry.Polygon3d In _surfacePolygons
				bb3.Combine(New BoundingBox3d(poly3d))
			Next

			For Each grd As SVCommon.Geometry.Gridd In _surfaceGrids
				bb3.Combine(New BoundingBox3d(grd))
			Next

			' Mesh nodes are kept as Polygon3d point sets, so they are merged the same way as
			' polygons.
			For Each pts As SVCommon.Geometry.Polygon3d In _surfaceMeshNodes
				bb3.Combine(New BoundingBox3d(pts))
			Next

			For Each poly3d As SVCommon.Geometry.Polygon3d In _scatterPoints
				bb3.Combine(New BoundingBox3d(poly3d))
			Next

			For Each poly3d As SVCommon.Geometry.Polygon3d In _scatterPolygons
				bb3.Combine(New BoundingBox3d(poly3d))
			Next

			For Each poly3d As SVCommon.Geometry.Polygon3d In _scatterPolylines
				bb3.Combine(New BoundingBox3d(poly3d))
			Next

			For Each pts As SVCommon.Geometry.Polygon3d In _scatterMeshNodes
				bb3.Combine(New BoundingBox3d(pts))
			Next

			For Each poly3d As SVCommon.Geometry.Polygon3d In _crossSectionPolylines
				bb3.Combine(New BoundingBox3d(poly3d))
			Next

			For Each poly3d As SVCommon.Geometry.Polygon3d In _riverPolylines
				bb3.Combine(New BoundingBox3d(poly3d))
			Next

			For Each poly3d As SVCommon.Geometry.Polygon3d In _tunnelPolylines
				bb3.Combine(New BoundingBox3d(poly3d))
			Next

			Return bb3
		End Function

		''' <summary>
		''' Derives a vertical exaggeration from the model's shape. The smaller horizontal extent is
		''' divided by the vertical extent, scaled by 0.3, rounded through nicenum, and held to at
		''' least 1.
		''' </summary>
		Public Function DefaultScaleZ() As Integer
			Dim deltaX As Vector3d = BoundingBox().Delta

			' Example: extents X 1000, Y 500, Z 50 give 500 / 50 * 0.3 = about 3.0 before nicenum.
			' CDbl(0.3!) widens a Single literal, so the factor is slightly above 0.3. CInt rounds
			' the nicenum result to the nearest integer, and Math.Max lifts 0 or negative results
			' to 1.
			Return Math.Max(CInt(Miscellaneous.nicenum(Math.Min(deltaX.X, deltaX.Y) / deltaX.Z * CDbl(0.3!), False)), 1)
		End Function

		''' <summary>
		''' Returns True at the first geometry item that reports unsaved changes, checking the lists
		''' in the same order as BoundingBox. Name and index lists are not inspected.
		''' </summary>
		Public Function NeedsSaving() As Boolean
			For Each region In _regions
				If region.NeedsSaving Then Return True
			Next
			For Each poly In _surfacePolygons
				If poly.NeedsSaving Then Return True
			Next
			For Each grd In _surfaceGrids
				If grd.NeedsSaving Then Return True
			Next
			For Each pline In _surfaceMeshNodes
				If pline.NeedsSaving Then Return True
			Next
			For Each poly In _scatterPoints
				If poly.NeedsSaving Then Return True
			Next
			For Each poly In _scatterPolygons
				If poly.NeedsSaving Then Return True
			Next
			For Each pline In _scatterPolylines
				If pline.NeedsSaving Then Return True
			Next
			For Each pline In _scatterMeshNodes
				If pline.NeedsSaving Then Return True
			Next
			For Each pline In _crossSectionPolylines
				If pline.NeedsSaving Then Return True
			Next
			For Each pline In _riverPolylines
				If pline.NeedsSaving Then Return True
			Next
			For Each pline In _tunnelPolylines
				If pline.NeedsSaving Then Return True
			Next
			' No item is dirty, so the answer rests on the instance flag from the constructor and
			' setters.
			Return _notSaved
		End Function

		''' <summary>
		''' Must clear both levels, the per-item flags and _notSaved, for NeedsSaving to return
		''' False afterwards. Unlike Validate, it assumes every list is non-null.
		''' </summary>
		Protected Sub MarkAsSaved()
			For Each region In _regions
				region.MarkAsSaved()
			Next
			For Each poly In _surfacePolygons
				poly.MarkAsSaved()
			Next
			For Each grd In _surfaceGrids
				grd.MarkAsSaved()
			Next
			For Each pline In _surfaceMeshNodes
				pline.MarkAsSaved()
			Next
			For Each poly In _scatterPoints
				poly.MarkAsSaved()
			Next
			For Each poly In _scatterPolygons
				poly.MarkAsSaved()
			Next
			For Each pline In _scatterPolylines
				pline.MarkAsSaved()
			Next
			For Each pline In _scatterMeshNodes
				pline.MarkAsSaved()
			Next
			For Each pline In _crossSectionPolylines
				pline.MarkAsSaved()
			Next
			For Each pline In _riverPolylines
				pline.MarkAsSaved()
			Next
			For Each pline In _tunnelPolylines
				pline.MarkAsSaved()
			Next
			_notSaved = False
		End Sub

		''' <summary>
		''' Deep-copies the lists of another ImportSVAFile; a different type fails the DirectCast
		''' with InvalidCastException. A Nothing list in the source becomes an empty list here.
		''' _notSaved and event subscribers are not copied.
		''' </summary>
		Protected Sub MemberCopy(obj As Object)
			Dim import As ImportSVAFile = DirectCast(obj, ImportSVAFile)

			' Copies the raw field, bypassing the Abort property's memory barriers.
			_abort = import._abort
			_fileDate = import._fileDate

			' Geometry is duplicated through copy constructors, so later edits to either object's
			' items do not reach the other.
			_regions = New List(Of Polygon2d)
			If import._regions IsNot Nothing Then
				For Each poly In import._regions
					_regions.Add(New Polygon2d(poly))
				Next
			End If
			' Name strings are added as the same references, which is enough because .NET strings
			' are immutable.
			_regionNames = New List(Of String)
			If import._regionNames IsNot Nothing Then
				For Each name In import._regionNames
					_regionNames.Add(name)
				Next
			End If
			_surfacePolygons = New List(Of Polygon3d)
			If import._surfacePolygons IsNot Nothing Then
				For Each poly In import._surfacePolygons
					_surfacePolygons.Add(New Polygon3d(poly))
				Next
			End If
			_surfacePolygonNames = New List(Of String)
			If import._surfacePolygonNames IsNot Nothing Then
				For Each name In import._surfacePolygonNames
					_surfacePolygonNames.Add(name)
				Next
			End If
			_surfaceGrids = New List(Of Gridd)
			If import._surfaceGrids IsNot Nothing Then
				For Each grd In import._surfaceGrids
					_surfaceGrids.Add(New SVCommon.Geometry.Gridd(grd))
				Next
			End If
			_surfaceGridNames = New List(Of String)
			If import._surfaceGridNames IsNot Nothing Then
				For Each name In import._surfaceGridNames
					_surfaceGridNames.Add(name)
				Next
			End If
			' Each inner index list is rebuilt element by element so the two objects share no
			' mutable inner list.
			_surfaceMeshIndexes = New List(Of List(Of Integer))
			If import._surfaceMeshIndexes IsNot Nothing Then
				For Each indexes In import._surfaceMeshIndexes
					Dim front = New List(Of Integer)()
					For Each index In indexes
						front.Add(index)
					Next
					_surfaceMeshIndexes.Add(front)
				Next
			End If
			_surfaceMeshNodes = New List(Of Polygon3d)
			If import._surfaceMeshNodes IsNot Nothing Then
				For Each pline In import._surfaceMeshNodes
					_surfaceMeshNodes.Add(New Polygon3d(pline))
				Next
			End If
			_surfaceMeshNames = New List(Of String)
			If import._surfaceMeshNames IsNot Nothing Then
				For Each name In import._surfaceMeshNames
					_surfaceMeshNames.Add(name)
				Next
			End If

			_scatterPoints = New List(Of Polygon3d)
			If import._scatterPoints IsNot Nothing Then
				For Each pt In import._scatterPoints
					_scatterPoints.Add(New Polygon3d(pt))
				Next
			End If
			_scatterPointNames = New List(Of String)
			If import._scatterPointNames IsNot Nothing Then
				For Each name In import._scatterPointNames
					_scatterPointNames.Add(name)
				Next
			End If
			_scatterPolygons = New List(Of Polygon3d)
			If import._scatterPolygons IsNot Nothing Then
				For Each poly In import._scatterPolygons
					_scatterPolygons.Add(New Polygon3d(poly))
				Next
			End If
			_scatterPolygonNames = New List(Of String)
			If import._scatterPolygonNames IsNot Nothing Then
				For Each name In import._scatterPolygonNames
					_scatterPolygonNames.Add(name)
				Next
			End If
			_scatterPolylines = New List(Of Polygon3d)
			If import._scatterPolylines IsNot Nothing Then
				For Each pline In import._scatterPolylines
					_scatterPolylines.Add(New Polygon3d(pline))
				Next
			End If
			_scatterPolylineNames = New List(Of String)
			If import._scatterPolylineNames IsNot Nothing Then
				For Each name In import._scatterPolylineNames
					_scatterPolylineNames.Add(name)
				Next
			End If
			_scatterMeshIndexes = New List(Of List(Of Integer))
			If import._scatterMeshIndexes IsNot Nothing Then
				For Each indexes In import._scatterMeshIndexes
					Dim front = New List(Of Integer)()
					For Each index In indexes
						front.Add(index)
					Next
					_scatterMeshIndexes.Add(front)
				Next
			End If
			_scatterMeshNodes = New List(Of Polygon3d)
			If import._scatterMeshNodes IsNot Nothing Then
				For Each pline In import._scatterMeshNodes
					_scatterMeshNodes.Add(New Polygon3d(pline))
				Next
			End If
			_scatterMeshNames = New List(Of String)
			If import._scatterMeshNames IsNot Nothing Then
				For Each name In import._scatterMeshNames
					_scatterMeshNames.Add(name)
				Next
			End If

			_crossSectionPolylines = New List(Of Polygon3d)
			If import._crossSectionPolylines IsNot Nothing Then
				For Each pline In import._crossSectionPolylines
					_crossSectionPolylines.Add(New Polygon3d(pline))
				Next
			End If
			_crossSectionPolylineNames = New List(Of String)
			If import._crossSectionPolylineNames IsNot Nothing Then
				For Each name In import._crossSectionPolylineNames
					_crossSectionPolylineNames.Add(name)
				Next
			End If

			_riverPolylines = New List(Of Polygon3d)
			If import._riverPolylines IsNot Nothing Then
				For Each pline In import._riverPolylines
					_riverPolylines.Add(New Polygon3d(pline))
				Next
			End If
			_riverPolylineNames = New List(Of String)
			If import._riverPolylineNames IsNot Nothing Then
				For Each name In import._riverPolylineNames
					_riverPolylineNames.Add(name)
				Next
			End If
			_tunnelPolylines = New List(Of Polygon3d)
			If import._tunnelPolylines IsNot Nothing Then
				For Each pline In import._tunnelPolylines
					_tunnelPolylines.Add(New Polygon3d(pline))
				Next
			End If
			_tunnelPolylineNames = New List(Of String)
			If import._tunnelPolylineNames IsNot Nothing Then
				For Each name In import._tunnelPolylineNames
					_tunnelPolylineNames.Add(name)
				Next
			End If
		End Sub

		''' <summary>
		''' Asks every geometry item to validate itself, skipping any list a caller has set to
		''' Nothing. Name and index lists are not checked. Read calls this on whatever remains after
		''' an import or abort.
		''' </summary>
		Public Sub Validate()
			If _regions IsNot Nothing Then
				For Each region In _regions
					region.Validate()
				Next
			End If
			If _surfacePolygons IsNot Nothing Then
				For Each poly In _surfacePolygons
					poly.Validate()
				Next
			End If
			If _surfaceGrids IsNot Nothing Then
				For Each grd In _surfaceGrids
					grd.Validate()
				Next
			End If
			If _surfaceMeshNodes IsNot Nothing Then
				For Each pline In _surfaceMeshNodes
					pline.Validate()
				Next
			End If
			If _scatterPoints IsNot Nothing Then
				For Each poly In _scatterPoints
					poly.Validate()
				Next
			End If
			If _scatterPolygons IsNot Nothing Then
				For Each poly In _scatterPolygons
					poly.Validate()
				Next
			End If
			If _scatterPolylines IsNot Nothing Then
				For Each pline In _scatterPolylines
					pline.Validate()
				Next
			End If
			If _scatterMeshNodes IsNot Nothing Then
				For Each pline In _scatterMeshNodes
					pline.Validate()
				Next
			End If
			If _crossSectionPolylines IsNot Nothing Then
				For Each pline In _crossSectionPolylines
					pline.Validate()
				Next
			End If
			If _riverPolylines IsNot Nothing Then
				For Each pline In _riverPolylines
					pline.Validate()
				Next
			End If
			If _tunnelPolylines IsNot Nothing Then
				For Each pline In _tunnelPolylines
					pline.Validate()
				Next
			End If
		End Sub

		''' <summary>
		''' Convenience overload that discards the parsed details. It casts -1 to the software enum
		''' as the desired ID, so the first branch of the decision can match only a parsed ID equal
		''' to -1.
		''' </summary>
		Public Shared Function IsSupportedFormat(ByVal filename As String) As FILE_FORMAT
			Dim version As String = ""
			Dim appVersion As String = ""
			Dim appID As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL
			Dim solver As GlobalSettings.SOLVER = GlobalSettings.SOLVER.NONE

			Return IsSupportedFormat(filename, CType(-1, GlobalSettings.SYMENIA_SOFTWARE), version, appID, appVersion, solver)
		End Function

		''' <summary>
		''' Starts as CANNOT_DETERMINE, which is also returned when any exception other than an
		''' IOException occurs. Outputs are overwritten only once the file exists and has the root
		''' tag. processes is changed only when at least one ModelProcessDetailsList pair is found.
		''' </summary>
		Public Shared Function IsSupportedFormat(ByVal filename As String, ByVal desiredAppID As GlobalSettings.SYMENIA_SOFTWARE, ByRef version As String, ByRef appID As GlobalSettings.SYMENIA_SOFTWARE, ByRef appVersion As String, ByRef solver As GlobalSettings.SOLVER, Optional ByRef processes As List(Of GlobalSettings.SYMENIA_SOFTWARE) = Nothing) As FILE_FORMAT
			' VB array bounds are inclusive, so this holds 1001 chars while the Read below asks
			' for at most 1000.
			Dim record As [Char]() = New [Char](FORMAT_LENGTH) {}
			Dim recString As String = ""
			Dim streamReader As StreamReader = Nothing

			Try
				IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
				If File.Exists(filename) Then

					' StreamReader decodes text, so the window counts characters, not bytes.
					streamReader = New StreamReader(filename)
					' Read in the first 1000 characters, which will contain the format tag and the version details
					Dim recCount As Integer = streamReader.Read(record, 0, FORMAT_LENGTH) - 1
					' recCount is the number of chars read minus one. A file shorter than the
					' window yields a shorter string, and an empty file skips the loop and fails
					' the tag check below as INVALID.
					For i As Integer = 0 To recCount
						recString = recString & record(i)
					Next

					' IndexOf < 0 rejects a missing tag. The root element may start at index 0
					' or after an XML declaration, and must start within the first 1000 characters. The tag text
					' includes " xmlns", so a root element without a namespace attribute right
					' after its name is also INVALID.
					If recString.IndexOf(FORMAT_XMLTAG) < 0 Then
						' this is an old SVO file
						Return FILE_FORMAT.INVALID
					End If

					' IndexOf finds only the first occurrence of each tag and returns -1 when a
					' tag is absent or cut off by the 1000-character window.
					Dim versionStartIdx As Integer = recString.IndexOf(FORMAT_START_LANRORENVERSION)
					Dim versionEndIdx As Integer = recString.IndexOf(FORMAT_END_LANRORENVERSION)

					Dim startIDIdx As Integer = recString.IndexOf(FORMAT_START_APPLICATIONID)
					Dim endIDIdx As Integer = recString.IndexOf(FORMAT_END_APPLICATIONID)
					Dim startLIBVersionIdx As Integer = recString.IndexOf(FORMAT_START_APPLICATIONVERSION)
					Dim endLIBVersionIdx As Integer = recString.IndexOf(FORMAT_END_APPLICATIONVERSION)
					Dim startSolverIdx As Integer = recString.IndexOf(FORMAT_START_SELECTEDSOLVER)
					Dim endSolverIdx As Integer = recString.IndexOf(FORMAT_END_SELECTEDSOLVER)

					Dim startProcessesIdx As Integer = recString.IndexOf(FORMAT_START_MODELPROCESSDETAILSLIST)
					Dim endProcessesIdx As Integer = recString.IndexOf(FORMAT_END_MODELPROCESSDETAILSLIST)

					version = ""
					' Example: start tag at 100 and end tag at 122. The value starts at 100 + 17 =
					' 117 and is 122 - 100 - 17 = 5 characters long.
					If versionStartIdx + FORMAT_START_LANRORENVERSION.Length > -1 AndAlso versionStartIdx + FORMAT_START_LANRORENVERSION.Length < recString.Length Then
						If versionEndIdx > versionStartIdx AndAlso versionEndIdx < recString.Length Then
							version = recString.Substring(versionStartIdx + FORMAT_START_LANRORENVERSION.Length, versionEndIdx - versionStartIdx - FORMAT_START_LANRORENVERSION.Length)
						End If
					End If

					appID = GlobalSettings.SYMENIA_SOFTWARE.NULL
					If startIDIdx + FORMAT_START_APPLICATIONID.Length > -1 AndAlso startIDIdx + FORMAT_START_APPLICATIONID.Length < recString.Length Then
						If endIDIdx > startIDIdx AndAlso endIDIdx < recString.Length Then
							' Enum.Parse ignores case here. A name that matches no member throws
							' ArgumentException, which the generic Catch turns into
							' CANNOT_DETERMINE.
							appID = CType([Enum].Parse(GetType(GlobalSettings.SYMENIA_SOFTWARE), recString.Substring(startIDIdx + FORMAT_START_APPLICATIONID.Length, endIDIdx - startIDIdx - FORMAT_START_APPLICATIONID.Length), True), GlobalSettings.SYMENIA_SOFTWARE)
						End If
					End If

					appVersion = ""
					If startLIBVersionIdx + FORMAT_START_APPLICATIONVERSION.Length > -1 AndAlso startLIBVersionIdx + FORMAT_START_APPLICATIONVERSION.Length < recString.Length Then
						If endLIBVersionIdx > startLIBVersionIdx AndAlso endLIBVersionIdx < recString.Length Then
							appVersion = recString.Substring(startLIBVersionIdx + FORMAT_START_APPLICATIONVERSION.Length, endLIBVersionIdx - startLIBVersionIdx - FORMAT_START_APPLICATIONVERSION.Length)
						End If
					End If

					solver = GlobalSettings.SOLVER.NONE
					If startSolverIdx + FORMAT_START_SELECTEDSOLVER.Length > -1 AndAlso startSolverIdx + FORMAT_START_SELECTEDSOLVER.Length < recString.Length Then
						If endSolverIdx > startSolverIdx AndAlso endSolverIdx < recString.Length Then
							solver = CType([Enum].Parse(GetType(GlobalSettings.SOLVER), recString.Substring(startSolverIdx + FORMAT_START_SELECTEDSOLVER.Length, endSolverIdx - startSolverIdx - FORMAT_START_SELECTEDSOLVER.Length), True), GlobalSettings.SOLVER)
						End If
					End If

					' The list is reset only when a complete first pair lies inside the window. If
					' no pair is found, a list passed in by the caller keeps its previous
					' contents.
					If startProcessesIdx + FORMAT_START_MODELPROCESSDETAILSLIST.Length > -1 AndAlso
						startProcessesIdx + FORMAT_START_MODELPROCESSDETAILSLIST.Length < recString.Length AndAlso
						endProcessesIdx > startProcessesIdx AndAlso endProcessesIdx < recString.Length Then

						' Reuses the caller's list when one was passed, so the caller's reference
						' sees the parsed entries.
						If processes Is Nothing Then
							processes = New List(Of GlobalSettings.SYMENIA_SOFTWARE)
						Else
							processes.Clear()
						End If

						' Parses the text of the current pair, then looks for the next start and
						' end tags past the end of the current end tag. Example: pairs at 300..330
						' and 340..370 give two entries, and the third search returns -1 for the
						' end tag, which ends the loop.
						Do
							processes.Add(CType([Enum].Parse(GetType(GlobalSettings.SYMENIA_SOFTWARE), recString.Substring(startProcessesIdx + FORMAT_START_MODELPROCESSDETAILSLIST.Length, endProcessesIdx - startProcessesIdx - FORMAT_START_MODELPROCESSDETAILSLIST.Length), True), GlobalSettings.SYMENIA_SOFTWARE))
							startProcessesIdx = recString.IndexOf(FORMAT_START_MODELPROCESSDETAILSLIST, endProcessesIdx + FORMAT_END_MODELPROCESSDETAILSLIST.Length)
							endProcessesIdx = recString.IndexOf(FORMAT_END_MODELPROCESSDETAILSLIST, endProcessesIdx + FORMAT_END_MODELPROCESSDETAILSLIST.Length)
						Loop Until startProcessesIdx + FORMAT_START_MODELPROCESSDETAILSLIST.Length <= -1 OrElse
							startProcessesIdx + FORMAT_START_MODELPROCESSDETAILSLIST.Length >= recString.Length OrElse
							endProcessesIdx <= startProcessesIdx OrElse endProcessesIdx >= recString.Length
					End If

					' A match with the requested application ID is enough on its own. Any other
					' known ID also needs a non-empty LanroRenVersion or ApplicationVersion, and a
					' file with no ApplicationID is INVALID.
					If desiredAppID <> GlobalSettings.SYMENIA_SOFTWARE.NULL AndAlso desiredAppID = appID Then
						Return FILE_FORMAT.VALID_SUPPORTED
					ElseIf appID <> GlobalSettings.SYMENIA_SOFTWARE.NULL Then
						If version <> "" OrElse appVersion <> "" Then
							Return FILE_FORMAT.VALID_SUPPORTED
						Else
							Return FILE_FORMAT.INVALID
						End If
					End If
					Return FILE_FORMAT.INVALID

				Else

					Return FILE_FORMAT.INVALID
				End If
			Catch IOex As IO.IOException
				Throw
			Catch ex As Exception
				Return FILE_FORMAT.CANNOT_DETERMINE
			Finally
				' Runs on every path, including the early Return statements inside the Try.
				If streamReader IsNot Nothing Then
					streamReader.Close()
				End If
			End Try
		End Function

		''' <summary>
		''' Empties every list in place, so references handed out by the getters see the empty lists
		''' too. It leaves _notSaved and FileDate unchanged, and it needs all lists to be non-null.
		''' </summary>
		Public Sub Clear()
			_regions.Clear()
			_regionNames.Clear()
			_surfacePolygons.Clear()
			_surfacePolygonNames.Clear()
			_surfaceGrids.Clear()
			_surfaceGridNames.Clear()
			_surfaceMeshIndexes.Clear()
			_surfaceMeshNodes.Clear()
			_surfaceMeshNames.Clear()
			_scatterPoints.Clear()
			_scatterPointNames.Clear()
			_scatterPolygons.Clear()
			_scatterPolygonNames.Clear()
			_scatterPolylines.Clear()
			_scatterPolylineNames.Clear()
			_scatterMeshIndexes.Clear()
			_scatterMeshNodes.Clear()
			_scatterMeshNames.Clear()
			_crossSectionPolylines.Clear()
			_crossSectionPolylineNames.Clear()
			_riverPolylines.Clear()
			_riverPolylineNames.Clear()
			_tunnelPolylines.Clear()
			_tunnelPolylineNames.Clear()
		End Sub

		''' <summary>
		''' Resets Abort, loads the whole model, and then extracts geometry unless an abort has been
		''' requested. An abort seen after extraction discards everything via Clear. Exceptions
		''' propagate to the caller after ImportComplete(False) is raised.
		''' </summary>
		Public Sub Read(ByVal filename As String)
			Dim officeModel As SYMENIA.Model.LanroRenModel = Nothing
			Dim succeeded As Boolean = False
			Try
				' Clears any abort left over from an earlier import; it goes through the property
				' so the barrier publishes the reset.
				Abort = False
				RaiseEvent ImportProgress(0)

				' we want to read the file and grab out the parts we want
				officeModel = New SYMENIA.Model.LanroRenModel()
				officeModel.Read(filename)
				' Assigned through the property, which also sets _notSaved.
				FileDate = IO.File.GetLastWriteTime(filename)
				If Not Abort Then
					ProcessSVA(officeModel)
				End If
				' Checked again after extraction so that an abort requested while ProcessSVA ran
				' also leaves no partial data.
				If Abort Then
					Clear()
				End If
				Validate()
				succeeded = True
			Finally
				' Raised from Finally, so listeners are told even when reading throws. success is
				' False when an exception occurred or an abort was requested.
				RaiseEvent ImportComplete(succeeded AndAlso Not Abort)
			End Try
		End Sub

		''' <summary>
		''' Replaces all held data with the mesh entities found in the model. The lists are cleared
		''' first, so a model with no usable entities leaves the object empty.
		''' </summary>
		Private Sub ProcessSVA(ByVal officeModel As SYMENIA.Model.LanroRenModel)
			Clear()

			' Mesh entities are taken from the slope data source's UserEntities only when the
			' model data source exists, its mesh data source is Nothing and its slope data source
			' is present. In every other case the lists stay empty after the Clear.
			If officeModel.svBEModelDataSource Is Nothing OrElse officeModel.svBEModelDataSource.svBEMeshDataSource Is Nothing Then
				If officeModel.svBEModelDataSource IsNot Nothing AndAlso officeModel.svBEModelDataSource.svBESlopeDataSource IsNot Nothing Then
					If officeModel.svBEModelDataSource.svBESlopeDataSource.UserEntities IsNot Nothing Then
						For Each entity In officeModel.svBEModelDataSource.svBESlopeDataSource.UserEntities
							Dim geomNode As GeometryNode = TryCast(entity, GeometryNode)
							' Only geometry nodes of MESH type with both Mesh and Points set are
							' taken; other entities are skipped without error.
							If geomNode IsNot Nothing AndAlso geomNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
								If geomNode.Mesh IsNot Nothing AndAlso geomNode.Points IsNot Nothing Then
									' The three Adds keep index, node and name lists at the same
									' length. The CType throws InvalidCastException if Mesh is not
									' an integer sequence, and that exception leaves Read.
									_surfaceMeshIndexes.Add(New List(Of Integer)(CType(geomNode.Mesh, IEnumerable(Of Integer))))
									_surfaceMeshNodes.Add(New Polygon3d(geomNode.Points))
									_surfaceMeshNames.Add(geomNode.Name)
								End If
							End If
						Next
					End If
				End If
			End If

		End Sub
#End Region
	End Class
End Namespace
