' Turns a saved model file into flat lists of geometry, names and materials for other code to
' import, and offers a quick header check that tells whether a file is such a model. Read loads a
' LanroRenModel from disk, then ProcessSVM empties the lists and refills them from the model's
' regions, surfaces, scatter data, cross sections, rivers, tunnels and soils, and Validate then
' checks the geometry. Each geometry list has a names list that matches it index for index;
' VolumeSurfaces holds one entry per surface and VolumeMaterials one per layer and region. Save
' state combines a class-level flag, which the property setters set, with each geometry item's own
' flag; NeedsSaving reads both and MarkAsSaved clears both. The Abort flag can be set from another
' thread and is checked after the file is loaded and again after processing.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.Model
Imports SYMENIA.CalroTec.Algorithms.Clipper
Imports SYMENIA.SVSFEModels.Materials

Namespace CalroTec.Importers
  ''' <summary>
  ''' Marked serializable, so the fields below, including every geometry list, belong to the
  ''' serialized state.
  ''' </summary>
  <Serializable()>
  Public Class ImportSVMFile
#Region "Fields"
    ''' <summary>
    ''' Number of characters IsSupportedFormat reads from the start of a file; a header tag that
    ''' starts or ends past this point is treated as absent.
    ''' </summary>
    Private Const FORMAT_LENGTH As Integer = 1000
    ''' <summary>
    ''' This text must occur in that leading block for the file to count as a model at all.
    ''' </summary>
    Private Const FORMAT_XMLTAG As String = "<SVSXMLModel xmlns"
    Private Const FORMAT_LANRORENVERSION As String = "LanroRenVersion"
    ''' <summary>
    ''' Opening and closing tag pairs; IsSupportedFormat extracts the text between each pair as the
    ''' value.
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

    ''' <summary>
    ''' Starts True, so a new or freshly read importer reports that it needs saving until
    ''' MarkAsSaved runs; most property setters set it again.
    ''' </summary>
    Private _notSaved As Boolean = True
    ''' <summary>
    ''' Read and written through the Abort property, which places memory barriers around each access
    ''' so that a request made on another thread is observed by the importing thread.
    ''' </summary>
    Private _abort As Boolean = False
    ''' <summary>
    ''' Defaults to construction time. ProcessSVM replaces it with the model's own date or the
    ''' file's last write time.
    ''' </summary>
    Private _modelDate As DateTime = DateTime.Now
    Private _systemType As GeneralDEF.SYSTEM_TYPE = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
    ''' <summary>
    ''' Each geometry list below is paired with a names list: item k of _regions is named by item k
    ''' of _regionNames, and likewise for each pair. ProcessSVM adds to both lists of a pair
    ''' together to keep them aligned.
    ''' </summary>
    Private _regions As New List(Of Geometry.Polygon2d)
    Private _regionNames As New List(Of String)
    Private _surfacePolygons As New List(Of Geometry.Polygon3d)
    Private _surfacePolygonNames As New List(Of String)
    Private _surfaceGrids As New List(Of Geometry.Gridd)
    Private _surfaceGridNames As New List(Of String)
    ''' <summary>
    ''' The index list at position k belongs to the node polygon at position k of _surfaceMeshNodes.
    ''' </summary>
    Private _surfaceMeshIndexes As New List(Of List(Of Integer))
    Private _surfaceMeshNodes As New List(Of Geometry.Polygon3d)
    Private _surfaceMeshNames As New List(Of String)
    Private _scatterPoints As New List(Of Geometry.Polygon3d)
    Private _scatterPointNames As New List(Of String)
    Private _scatterPolygons As New List(Of Geometry.Polygon3d)
    Private _scatterPolygonNames As New List(Of String)
    Private _scatterPolylines As New List(Of Geometry.Polygon3d)
    Private _scatterPolylineNames As New List(Of String)
    ''' <summary>
    ''' The index list at position k belongs to the node polygon at position k of _scatterMeshNodes.
    ''' </summary>
    Private _scatterMeshIndexes As New List(Of List(Of Integer))
    Private _scatterMeshNodes As New List(Of Geometry.Polygon3d)
    Private _scatterMeshNames As New List(Of String)
    Private _crossSectionPolylines As New List(Of Geometry.Polygon3d)
    Private _crossSectionPolylineNames As New List(Of String)
    Private _riverPolylines As New List(Of Geometry.Polygon3d)
    Private _riverPolylineNames As New List(Of String)
    Private _tunnelPolylines As New List(Of Geometry.Polygon3d)
    Private _tunnelPolylineNames As New List(Of String)
    Private _materials As New List(Of Materials.OneSoil)
    Private _materialNames As New List(Of String)
    ''' <summary>
    ''' ProcessSVM encodes entries by surface kind: a constant surface stores its elevation with -1,
    ''' a grid stores NaN with its grid position, and a mesh stores NaN with the bitwise complement
    ''' of its mesh position.
    ''' </summary>
    Private _volumeSurfaces As New List(Of KeyValuePair(Of Double, Integer)) 'Surface elevation (constant surface or Grids), grid index (if grid)
    ''' <summary>
    ''' Filled layer by layer, with one entry for each region inside each layer, in the order
    ''' ProcessSVM walks them.
    ''' </summary>
    Private _volumeMaterials As New List(Of Integer) 'material for that volume
#End Region

#Region "Events"
    ''' <summary>
    ''' Read raises ImportProgress with 0 when it starts. It raises ImportComplete once per call,
    ''' whether the import succeeds or fails.
    ''' </summary>
    Event ImportProgress(percent As Integer)
    Event ImportComplete(success As Boolean)
#End Region

    ''' <summary>
    ''' The getter places the barrier after its read and the setter places it before its write, so a
    ''' loop on one thread does not keep a stale value written by another. Read resets the flag to
    ''' False when it starts.
    ''' </summary>
    Public Property Abort() As Boolean
      Get
        Dim ret As Boolean = _abort
        Threading.Thread.MemoryBarrier
        Return ret
      End Get
      Set(ByVal value As Boolean)
        Threading.Thread.MemoryBarrier
        _abort = value
      End Set
    End Property

    ''' <summary>
    ''' Setting the date marks the importer as unsaved.
    ''' </summary>
    Public Property ModelDate() As DateTime
      Get
        Return _modelDate
      End Get
      Set(ByVal value As DateTime)
        _modelDate = value
        _notSaved = True
      End Set
    End Property

    ''' <summary>
    ''' Unlike the other setters here, changing the system type leaves the save flag untouched.
    ''' </summary>
    Public Property SystemType() As GeneralDEF.SYSTEM_TYPE
      Get
        Return _systemType
      End Get
      Set(ByVal value As GeneralDEF.SYSTEM_TYPE)
        _systemType = value
      End Set
    End Property

    ''' <summary>
    ''' Replacing a list through a setter flags the importer as unsaved. Adding to the list returned
    ''' by the getter changes no flag here; NeedsSaving sees such an edit only through the added
    ''' item's own NeedsSaving.
    ''' </summary>
    Public Property Regions() As List(Of Geometry.Polygon2d)
      Get
        Return _regions
      End Get
      Set(ByVal value As List(Of Geometry.Polygon2d))
        _regions = value
        _notSaved = True
      End Set
    End Property

    Public Property RegionNames() As List(Of String)
      Get
        Return _regionNames
      End Get
      Set(ByVal value As List(Of String))
        _regionNames = value
        _notSaved = True
      End Set
    End Property

    Public Property SurfacePolygons() As List(Of Geometry.Polygon3d)
      Get
        Return _surfacePolygons
      End Get
      Set(ByVal value As List(Of Geometry.Polygon3d))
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

    Public Property SurfaceGrids() As List(Of Geometry.Gridd)
      Get
        Return _surfaceGrids
      End Get
      Set(ByVal value As List(Of Geometry.Gridd))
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

    Public Property SurfaceMeshIndexes() As List(Of List(Of Integer))
      Get
        Return _surfaceMeshIndexes
      End Get
      Set(ByVal value As List(Of List(Of Integer)))
        _surfaceMeshIndexes = value
        _notSaved = True
      End Set
    End Property

    Public Property SurfaceMeshNodes() As List(Of Geometry.Polygon3d)
      Get
        Return _surfaceMeshNodes
      End Get
      Set(ByVal value As List(Of Geometry.Polygon3d))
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

    Public Property ScatterPoints() As List(Of Geometry.Polygon3d)
      Get
        Return _scatterPoints
      End Get
      Set(ByVal value As List(Of Geometry.Polygon3d))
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

    Public Property ScatterPolygons() As List(Of Geometry.Polygon3d)
      Get
        Return _scatterPolygons
      End Get
      Set(ByVal value As List(Of Geometry.Polygon3d))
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

    Public Property ScatterPolylines() As List(Of Geometry.Polygon3d)
      Get
        Return _scatterPolylines
      End Get
      Set(ByVal value As List(Of Geometry.Polygon3d))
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

    Public Property ScatterMeshNodes() As List(Of Geometry.Polygon3d)
      Get
        Return _scatterMeshNodes
      End Get
      Set(ByVal value As List(Of Geometry.Polygon3d))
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

    Public Property CrossSectionPolylines() As List(Of Geometry.Polygon3d)
      Get
        Return _crossSectionPolylines
      End Get
      Set(ByVal value As List(Of Geometry.Polygon3d))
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

    Public Property RiverPolylines() As List(Of Geometry.Polygon3d)
      Get
        Return _riverPolylines
      End Get
      Set(ByVal value As List(Of Geometry.Polygon3d))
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

    Public Property TunnelPolylines() As List(Of Geometry.Polygon3d)
      Get
        Return _tunnelPolylines
      End Get
      Set(ByVal value As List(Of Geometry.Polygon3d))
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

    ''' <summary>
    ''' NeedsSaving, MarkAsSaved and Validate never consult materials or their names, so only these
    ''' setters affect the save flag for them.
    ''' </summary>
    Public Property Materials() As List(Of Materials.OneSoil)
      Get
        Return _materials
      End Get
      Set(ByVal value As List(Of Materials.OneSoil))
        _materials = value
        _notSaved = True
      End Set
    End Property

    Public Property MaterialNames() As List(Of String)
      Get
        Return _materialNames
      End Get
      Set(ByVal value As List(Of String))
        _materialNames = value
        _notSaved = True
      End Set
    End Property

    Public Property VolumeSurfaces() As List(Of KeyValuePair(Of Double, Integer))
      Get
        Return _volumeSurfaces
      End Get
      Set(ByVal value As List(Of KeyValuePair(Of Double, Integer)))
        _volumeSurfaces = value
        _notSaved = True
      End Set
    End Property

    Public Property VolumeMaterials() As List(Of Integer)
      Get
        Return _volumeMaterials
      End Get
      Set(ByVal value As List(Of Integer))
        _volumeMaterials = value
        _notSaved = True
      End Set
    End Property

    ''' <summary>
    ''' Builds the XY extent from the 2D regions first, then widens a 3D box with each 3D geometry
    ''' list. Mesh index lists, materials and volume entries do not contribute. The Z range starts
    ''' with its minimum above and its maximum below any real elevation, so the Z extent comes from
    ''' the 3D items combined afterwards.
    ''' </summary>
    Public Function BoundingBox() As Geometry.BoundingBox3d
      Dim bb2 As New Geometry.BoundingBox2d()
      For Each poly As Geometry.Polygon2d In _regions
        bb2.Combine(New Geometry.BoundingBox2d(poly))
      Next

      Dim ret As New Geometry.BoundingBox3d(bb2.MinX, bb2.MaxX, bb2.MinY, bb2.MaxY, Double.MaxValue, Double.MinValue)
      For Each poly As Geometry.Polygon3d In _surfacePolygons
        ret.Combine(New Geometry.BoundingBox3d(poly))
      Next
      For Each grid As Geometry.Gridd In _surfaceGrids
        ret.Combine(New Geometry.BoundingBox3d(grid))
      Next
      For Each poly As Geometry.Polygon3d In _surfaceMeshNodes
        ret.Combine(New Geometry.BoundingBox3d(poly))
      Next
      For Each poly As Geometry.Polygon3d In _scatterPoints
        ret.Combine(New Geometry.BoundingBox3d(poly))
      Next
      For Each poly As Geometry.Polygon3d In _scatterPolygons
        ret.Combine(New Geometry.BoundingBox3d(poly))
      Next
      For Each poly As Geometry.Polygon3d In _scatterPolylines
        ret.Combine(New Geometry.BoundingBox3d(poly))
      Next
      For Each poly As Geometry.Polygon3d In _scatterMeshNodes
        ret.Combine(New Geometry.BoundingBox3d(poly))
      Next
      For Each poly As Geometry.Polygon3d In _crossSectionPolylines
        ret.Combine(New Geometry.BoundingBox3d(poly))
      Next
      For Each poly As Geometry.Polygon3d In _riverPolylines
        ret.Combine(New Geometry.BoundingBox3d(poly))
      Next
      For Each poly As Geometry.Polygon3d In _tunnelPolylines
        ret.Combine(New Geometry.BoundingBox3d(poly))
      Next
      Return ret
    End Function

    ''' <summary>
    ''' Derives a vertical exaggeration from the model's proportions: the smaller horizontal extent
    ''' divided by the height, times 0.3, passed through Miscellaneous.nicenum, converted with CInt
    ''' and floored at 1. For a box 1000 by 500 by 50 the ratio before nicenum is 500 / 50 * 0.3 =
    ''' 3. A model whose ratio ends up as 0 still returns 1.
    ''' </summary>
    Public Function DefaultScaleZ() As Integer
      Dim delta As Geometry.Vector3d = BoundingBox().Delta
      Return Math.Max(CInt(Miscellaneous.nicenum(Math.Min(delta.X, delta.Y) / delta.Z * 0.3F, False)), 1)
    End Function

    ''' <summary>
    ''' Returns True at the first geometry item whose own NeedsSaving is True. Only when no item is
    ''' dirty does the class-level _notSaved decide the result. Names, materials, mesh index lists
    ''' and volume lists have no per-item flag and count only through _notSaved.
    ''' </summary>
    Public Function NeedsSaving() As Boolean
      For Each poly As Geometry.Polygon2d In _regions
        If poly.NeedsSaving() Then Return True
      Next
      For Each poly As Geometry.Polygon3d In _surfacePolygons
        If poly.NeedsSaving() Then Return True
      Next
      For Each grid As Geometry.Gridd In _surfaceGrids
        If grid.NeedsSaving() Then Return True
      Next
      For Each poly As Geometry.Polygon3d In _surfaceMeshNodes
        If poly.NeedsSaving() Then Return True
      Next
      For Each poly As Geometry.Polygon3d In _scatterPoints
        If poly.NeedsSaving() Then Return True
      Next
      For Each poly As Geometry.Polygon3d In _scatterPolygons
        If poly.NeedsSaving() Then Return True
      Next
      For Each poly As Geometry.Polygon3d In _scatterPolylines
        If poly.NeedsSaving() Then Return True
      Next
      For Each poly As Geometry.Polygon3d In _scatterMeshNodes
        If poly.NeedsSaving() Then Return True
      Next
      For Each poly As Geometry.Polygon3d In _crossSectionPolylines
        If poly.NeedsSaving() Then Return True
      Next
      For Each poly As Geometry.Polygon3d In _riverPolylines
        If poly.NeedsSaving() Then Return True
      Next
      For Each poly As Geometry.Polygon3d In _tunnelPolylines
        If poly.NeedsSaving() Then Return True
      Next
      Return _notSaved
    End Function

    ''' <summary>
    ''' Clears the per-item flag on each item in the same eleven geometry lists that NeedsSaving
    ''' visits, then clears the class flag. NeedsSaving therefore returns False right after this
    ''' call, until something changes.
    ''' </summary>
    Protected Sub MarkAsSaved()
      For Each poly As Geometry.Polygon2d In _regions
        poly.MarkAsSaved()
      Next
      For Each poly As Geometry.Polygon3d In _surfacePolygons
        poly.MarkAsSaved()
      Next
      For Each grid As Geometry.Gridd In _surfaceGrids
        grid.MarkAsSaved()
      Next
      For Each poly As Geometry.Polygon3d In _surfaceMeshNodes
        poly.MarkAsSaved()
      Next
      For Each poly As Geometry.Polygon3d In _scatterPoints
        poly.MarkAsSaved()
      Next
      For Each poly As Geometry.Polygon3d In _scatterPolygons
        poly.MarkAsSaved()
      Next
      For Each poly As Geometry.Polygon3d In _scatterPolylines
        poly.MarkAsSaved()
      Next
      For Each poly As Geometry.Polygon3d In _scatterMeshNodes
        poly.MarkAsSaved()
      Next
      For Each poly As Geometry.Polygon3d In _crossSectionPolylines
        poly.MarkAsSaved()
      Next
      For Each poly As Geometry.Polygon3d In _riverPolylines
        poly.MarkAsSaved()
      Next
      For Each poly As Geometry.Polygon3d In _tunnelPolylines
        poly.MarkAsSaved()
      Next
      _notSaved = False
    End Sub

    ''' <summary>
    ''' Makes this instance mirror another ImportSVMFile; DirectCast throws InvalidCastException for
    ''' any other type. Each target list is replaced by a new list, so a later Add or Remove on one
    ''' instance does not affect the other, and a null source list becomes an empty list. Geometry
    ''' items are rebuilt with constructors that take an existing item. Strings, materials and
    ''' volume entries are added as they are. _systemType and _notSaved are not transferred, so the
    ''' target keeps its own values.
    ''' </summary>
    Protected Sub MemberCopy(obj As Object)
      Dim data As ImportSVMFile = DirectCast(obj, ImportSVMFile)
      _abort = data._abort
      _modelDate = data._modelDate

      _regions = New List(Of Geometry.Polygon2d)
      If data._regions IsNot Nothing Then
        For Each poly As Geometry.Polygon2d In data._regions
          _regions.Add(New Geometry.Polygon2d(poly))
        Next
      End If

      _regionNames = New List(Of String)
      If data._regionNames IsNot Nothing Then
        For Each name As String In data._regionNames
          _regionNames.Add(name)
        Next
      End If

      _surfacePolygons = New List(Of Geometry.Polygon3d)
      If data._surfacePolygons IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In data._surfacePolygons
          _surfacePolygons.Add(New Geometry.Polygon3d(poly))
        Next
      End If

      _surfacePolygonNames = New List(Of String)
      If data._surfacePolygonNames IsNot Nothing Then
        For Each name As String In data._surfacePolygonNames
          _surfacePolygonNames.Add(name)
        Next
      End If

      _surfaceGrids = New List(Of Geometry.Gridd)
      If data._surfaceGrids IsNot Nothing Then
        For Each grid As Geometry.Gridd In data._surfaceGrids
          _surfaceGrids.Add(New Geometry.Gridd(grid))
        Next
      End If

      _surfaceGridNames = New List(Of String)
      If data._surfaceGridNames IsNot Nothing Then
        For Each name As String In data._surfaceGridNames
          _surfaceGridNames.Add(name)
        Next
      End If

      ' Each inner index list is rebuilt element by element, so the two instances do not share
      ' inner lists either.
      _surfaceMeshIndexes = New List(Of List(Of Integer))
      If data._surfaceMeshIndexes IsNot Nothing Then
        For Each indexes As List(Of Integer) In data._surfaceMeshIndexes
          Dim data2 As New List(Of Integer)
          For Each index As Integer In indexes
            data2.Add(index)
          Next
          _surfaceMeshIndexes.Add(data2)
        Next
      End If

      _surfaceMeshNodes = New List(Of Geometry.Polygon3d)
      If data._surfaceMeshNodes IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In data._surfaceMeshNodes
          _surfaceMeshNodes.Add(New Geometry.Polygon3d(poly))
        Next
      End If

      _surfaceMeshNames = New List(Of String)
      If data._surfaceMeshNames IsNot Nothing Then
        For Each name As String In data._surfaceMeshNames
          _surfaceMeshNames.Add(name)
        Next
      End If

      _scatterPoints = New List(Of Geometry.Polygon3d)
      If data._scatterPoints IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In data._scatterPoints
          _scatterPoints.Add(New Geometry.Polygon3d(poly))
        Next
      End If

      _scatterPointNames = New List(Of String)
      If data._scatterPointNames IsNot Nothing Then
        For Each name As String In data._scatterPointNames
          _scatterPointNames.Add(name)
        Next
      End If

      _scatterPolygons = New List(Of Geometry.Polygon3d)
      If data._scatterPolygons IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In data._scatterPolygons
          _scatterPolygons.Add(New Geometry.Polygon3d(poly))
        Next
      End If

      _scatterPolygonNames = New List(Of String)
      If data._scatterPolygonNames IsNot Nothing Then
        For Each name As String In data._scatterPolygonNames
          _scatterPolygonNames.Add(name)
        Next
      End If

      _scatterPolylines = New List(Of Geometry.Polygon3d)
      If data._scatterPolylines IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In data._scatterPolylines
          _scatterPolylines.Add(New Geometry.Polygon3d(poly))
        Next
      End If

      _scatterPolylineNames = New List(Of String)
      If data._scatterPolylineNames IsNot Nothing Then
        For Each name As String In data._scatterPolylineNames
          _scatterPolylineNames.Add(name)
        Next
      End If

      _scatterMeshIndexes = New List(Of List(Of Integer))
      If data._scatterMeshIndexes IsNot Nothing Then
        For Each indexes As List(Of Integer) In data._scatterMeshIndexes
          Dim data2 As New List(Of Integer)
          For Each index As Integer In indexes
            data2.Add(index)
          Next
          _scatterMeshIndexes.Add(data2)
        Next
      End If

      _scatterMeshNodes = New List(Of Geometry.Polygon3d)
      If data._scatterMeshNodes IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In data._scatterMeshNodes
          _scatterMeshNodes.Add(New Geometry.Polygon3d(poly))
        Next
      End If

      _scatterMeshNames = New List(Of String)
      If data._scatterMeshNames IsNot Nothing Then
        For Each name As String In data._scatterMeshNames
          _scatterMeshNames.Add(name)
        Next
      End If

      _crossSectionPolylines = New List(Of Geometry.Polygon3d)
      If data._crossSectionPolylines IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In data._crossSectionPolylines
          _crossSectionPolylines.Add(New Geometry.Polygon3d(poly))
        Next
      End If

      _crossSectionPolylineNames = New List(Of String)
      If data._crossSectionPolylineNames IsNot Nothing Then
        For Each name As String In data._crossSectionPolylineNames
          _crossSectionPolylineNames.Add(name)
        Next
      End If

      _riverPolylines = New List(Of Geometry.Polygon3d)
      If data._riverPolylines IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In data._riverPolylines
          _riverPolylines.Add(New Geometry.Polygon3d(poly))
        Next
      End If

      _riverPolylineNames = New List(Of String)
      If data._riverPolylineNames IsNot Nothing Then
        For Each name As String In data._riverPolylineNames
          _riverPolylineNames.Add(name)
        Next
      End If

      _tunnelPolylines = New List(Of Geometry.Polygon3d)
      If data._tunnelPolylines IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In data._tunnelPolylines
          _tunnelPolylines.Add(New Geometry.Polygon3d(poly))
        Next
      End If

      _tunnelPolylineNames = New List(Of String)
      If data._tunnelPolylineNames IsNot Nothing Then
        For Each name As String In data._tunnelPolylineNames
          _tunnelPolylineNames.Add(name)
        Next
      End If

      ' OneSoil entries go in through Add alone, with no constructor call of the kind the geometry
      ' gets.
      _materials = New List(Of Materials.OneSoil)
      If data._materials IsNot Nothing Then
        For Each item As Materials.OneSoil In data._materials
          _materials.Add(item)
        Next
      End If

      _materialNames = New List(Of String)
      If data._materialNames IsNot Nothing Then
        For Each name As String In data._materialNames
          _materialNames.Add(name)
        Next
      End If

      ' KeyValuePair is a structure, so each entry is copied by value.
      _volumeSurfaces = New List(Of KeyValuePair(Of Double, Integer))
      If data._volumeSurfaces IsNot Nothing Then
        For Each poly As KeyValuePair(Of Double, Integer) In data._volumeSurfaces
          _volumeSurfaces.Add(poly)
        Next
      End If

      _volumeMaterials = New List(Of Integer)
      If data._volumeMaterials IsNot Nothing Then
        For Each val As Integer In data._volumeMaterials
          _volumeMaterials.Add(val)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Calls each geometry item's own Validate; a list set to Nothing through its property is
    ''' skipped instead of raising an error. Names, materials, mesh index lists and volume lists are
    ''' not checked here.
    ''' </summary>
    Public Sub Validate()
      If _regions IsNot Nothing Then
        For Each poly As Geometry.Polygon2d In _regions
          poly.Validate()
        Next
      End If
      If _surfacePolygons IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In _surfacePolygons
          poly.Validate()
        Next
      End If
      If _surfaceGrids IsNot Nothing Then
        For Each grid As Geometry.Gridd In _surfaceGrids
          grid.Validate()
        Next
      End If
      If _surfaceMeshNodes IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In _surfaceMeshNodes
          poly.Validate()
        Next
      End If
      If _scatterPoints IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In _scatterPoints
          poly.Validate()
        Next
      End If
      If _scatterPolygons IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In _scatterPolygons
          poly.Validate()
        Next
      End If
      If _scatterPolylines IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In _scatterPolylines
          poly.Validate()
        Next
      End If
      If _scatterMeshNodes IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In _scatterMeshNodes
          poly.Validate()
        Next
      End If
      If _crossSectionPolylines IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In _crossSectionPolylines
          poly.Validate()
        Next
      End If
      If _riverPolylines IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In _riverPolylines
          poly.Validate()
        Next
      End If
      If _tunnelPolylines IsNot Nothing Then
        For Each poly As Geometry.Polygon3d In _tunnelPolylines
          poly.Validate()
        Next
      End If
    End Sub

    ''' <summary>
    ''' Checks a file with no desired application and discards each detail parsed from the header.
    ''' With no desired ID, a file is VALID_SUPPORTED only when its header names an application and
    ''' carries at least one version tag.
    ''' </summary>
    Public Shared Function IsSupportedFormat(filename As String) As FILE_FORMAT
      Dim ignore1 As String = ""
      Dim ignore2 As String = ""
      Dim ignor3 As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL
      Dim ignore4 As GlobalSettings.SOLVER = GlobalSettings.SOLVER.NONE
      Dim ignore5 As List(Of GlobalSettings.SYMENIA_SOFTWARE) = Nothing
      Return IsSupportedFormat(filename, GlobalSettings.SYMENIA_SOFTWARE.NULL, ignore1, ignor3, ignore2, ignore4, ignore5)
    End Function

    ''' <summary>
    ''' Inspects only the first FORMAT_LENGTH characters and does no XML parsing: it looks for the
    ''' root tag, pulls tag values by string search and fills the ByRef outputs. Returns INVALID for
    ''' a missing file, a missing root tag, no application ID, or an ID with neither version.
    ''' Returns VALID_SUPPORTED when the ID equals a non-NULL desiredAppID, or when an ID and at
    ''' least one version are present. Returns CANNOT_DETERMINE when anything other than an
    ''' IOException is thrown; an IOException is rethrown. The outputs stay unassigned when the file
    ''' is missing or lacks the root tag.
    ''' </summary>
    Public Shared Function IsSupportedFormat(filename As String, desiredAppID As GlobalSettings.SYMENIA_SOFTWARE, ByRef version As String,
                                             ByRef appID As GlobalSettings.SYMENIA_SOFTWARE, ByRef appVersion As String,
                                             ByRef solver As GlobalSettings.SOLVER,
                                             Optional ByRef processes As List(Of GlobalSettings.SYMENIA_SOFTWARE) = Nothing) As FILE_FORMAT
      ' VB array bounds are inclusive, so the buffer holds FORMAT_LENGTH + 1 characters while Read
      ' is asked for FORMAT_LENGTH. Read returns how many characters it actually got, which may be
      ' fewer for a short file, and the loop copies just those.
      Dim buffer(FORMAT_LENGTH) As Char
      Dim aLine As String = ""
      Dim reader As IO.StreamReader = Nothing
      Try
        ' Result used when an exception is caught. A missing file skips the body of the If and
        ' ends at the INVALID assignment after the Try block.
        IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
        If IO.File.Exists(filename) Then
          reader = New IO.StreamReader(filename)
          For i As Integer = 0 To reader.Read(buffer, 0, FORMAT_LENGTH) - 1
            aLine &= buffer(i)
          Next

          ' The root tag may appear anywhere in the examined text, including at its very start.
          If aLine.IndexOf(ImportSVMFile.FORMAT_XMLTAG) < 0 Then
            IsSupportedFormat = FILE_FORMAT.INVALID
            Exit Function
          End If

          'Start format version
          Dim vStartIndex As Integer = aLine.IndexOf(ImportSVMFile.FORMAT_START_LANRORENVERSION)
          ' Each IndexOf gives the first occurrence or -1; the checks below compare these
          ' positions to decide whether a value is present.
          Dim vEndIndex As Integer = aLine.IndexOf(ImportSVMFile.FORMAT_END_LANRORENVERSION)

          Dim aIDStartIndex As Integer = aLine.IndexOf(ImportSVMFile.FORMAT_START_APPLICATIONID)
          Dim aIDEndIndex As Integer = aLine.IndexOf(ImportSVMFile.FORMAT_END_APPLICATIONID)

          Dim aVStartIndex As Integer = aLine.IndexOf(ImportSVMFile.FORMAT_START_APPLICATIONVERSION)
          Dim aVEndIndex As Integer = aLine.IndexOf(ImportSVMFile.FORMAT_END_APPLICATIONVERSION)

          Dim sStartIndex As Integer = aLine.IndexOf(ImportSVMFile.FORMAT_START_SELECTEDSOLVER)
          Dim sEndIndex As Integer = aLine.IndexOf(ImportSVMFile.FORMAT_END_SELECTEDSOLVER)

          Dim mdlStartIndex As Integer = aLine.IndexOf(ImportSVMFile.FORMAT_START_MODELPROCESSDETAILSLIST)
          Dim mdlEndIndex As Integer = aLine.IndexOf(ImportSVMFile.FORMAT_END_MODELPROCESSDETAILSLIST)

          version = ""
          ' In the normal case both tags are found and the value is the text between them. With
          ' "<LanroRenVersion>" (17 characters) at index 10 and the closing tag at 30, the value
          ' is Substring(27, 3).
          If vStartIndex + ImportSVMFile.FORMAT_START_LANRORENVERSION.Length > -1 AndAlso
             vStartIndex + ImportSVMFile.FORMAT_START_LANRORENVERSION.Length < aLine.Length AndAlso
             vEndIndex > vStartIndex AndAlso vEndIndex < aLine.Length Then
            'Write version from model
            version = aLine.Substring(vStartIndex + ImportSVMFile.FORMAT_START_LANRORENVERSION.Length,
                                      vEndIndex - vStartIndex - ImportSVMFile.FORMAT_START_LANRORENVERSION.Length)
          End If

          ' Parsed case-insensitively from the tag text. A name that is not a SYMENIA_SOFTWARE
          ' member makes Enum.Parse throw, which ends in CANNOT_DETERMINE.
          appID = GlobalSettings.SYMENIA_SOFTWARE.NULL
          If aIDStartIndex + ImportSVMFile.FORMAT_START_APPLICATIONID.Length > -1 AndAlso
             aIDStartIndex + ImportSVMFile.FORMAT_START_APPLICATIONID.Length < aLine.Length AndAlso
             aIDEndIndex > aIDStartIndex AndAlso aIDEndIndex < aLine.Length Then
            appID = CType([Enum].Parse(GetType(GlobalSettings.SYMENIA_SOFTWARE),
                    aLine.Substring(aIDStartIndex + ImportSVMFile.FORMAT_START_APPLICATIONID.Length,
                                    aIDEndIndex - aIDStartIndex - ImportSVMFile.FORMAT_START_APPLICATIONID.Length), True), GlobalSettings.SYMENIA_SOFTWARE)
          End If

          appVersion = ""
          If aVStartIndex + ImportSVMFile.FORMAT_START_APPLICATIONVERSION.Length > -1 AndAlso
             aVStartIndex + ImportSVMFile.FORMAT_START_APPLICATIONVERSION.Length < aLine.Length AndAlso
             aVEndIndex > aVStartIndex AndAlso aVEndIndex < aLine.Length Then
            'Write version from model
            appVersion = aLine.Substring(aVStartIndex + ImportSVMFile.FORMAT_START_APPLICATIONVERSION.Length,
                                         aVEndIndex - aVStartIndex - ImportSVMFile.FORMAT_START_APPLICATIONVERSION.Length)
          End If

          ' Parsed the same way as appID, and left at NONE when the tags are absent.
          solver = GlobalSettings.SOLVER.NONE
          If sStartIndex + ImportSVMFile.FORMAT_START_SELECTEDSOLVER.Length > -1 AndAlso
             sStartIndex + ImportSVMFile.FORMAT_START_SELECTEDSOLVER.Length < aLine.Length AndAlso
             sEndIndex > sStartIndex AndAlso sEndIndex < aLine.Length Then
            solver = CType([Enum].Parse(GetType(GlobalSettings.SOLVER),
                    aLine.Substring(sStartIndex + ImportSVMFile.FORMAT_START_SELECTEDSOLVER.Length,
                                    sEndIndex - sStartIndex - ImportSVMFile.FORMAT_START_SELECTEDSOLVER.Length), True), GlobalSettings.SOLVER)
          End If

          ' A header may list several processes, and each start and end tag pair becomes one
          ' entry. A supplied list is cleared and reused; otherwise a new one is created. The list
          ' is left untouched when no pair is found.
          If mdlStartIndex + ImportSVMFile.FORMAT_START_MODELPROCESSDETAILSLIST.Length > -1 AndAlso
             mdlStartIndex + ImportSVMFile.FORMAT_START_MODELPROCESSDETAILSLIST.Length < aLine.Length AndAlso
             mdlEndIndex > mdlStartIndex AndAlso mdlEndIndex < aLine.Length Then
            If processes Is Nothing Then
              processes = New List(Of GlobalSettings.SYMENIA_SOFTWARE)
            Else
              processes.Clear()
            End If
            Do
              processes.Add(CType([Enum].Parse(GetType(GlobalSettings.SYMENIA_SOFTWARE),
                      aLine.Substring(mdlStartIndex + ImportSVMFile.FORMAT_START_MODELPROCESSDETAILSLIST.Length,
                                      mdlEndIndex - mdlStartIndex - ImportSVMFile.FORMAT_START_MODELPROCESSDETAILSLIST.Length), True), GlobalSettings.SYMENIA_SOFTWARE))
              ' Both searches resume just past the previous closing tag, so the second pair is
              ' found after the end of the first. Once no further closing tag exists, mdlEndIndex
              ' is -1, which is not greater than mdlStartIndex, and the loop ends.
              mdlStartIndex = aLine.IndexOf(ImportSVMFile.FORMAT_START_MODELPROCESSDETAILSLIST, mdlEndIndex + ImportSVMFile.FORMAT_END_MODELPROCESSDETAILSLIST.Length)
              mdlEndIndex = aLine.IndexOf(ImportSVMFile.FORMAT_END_MODELPROCESSDETAILSLIST, mdlEndIndex + ImportSVMFile.FORMAT_END_MODELPROCESSDETAILSLIST.Length)
            Loop While mdlStartIndex + ImportSVMFile.FORMAT_START_MODELPROCESSDETAILSLIST.Length > -1 AndAlso
                       mdlStartIndex + ImportSVMFile.FORMAT_START_MODELPROCESSDETAILSLIST.Length < aLine.Length AndAlso
                       mdlEndIndex > mdlStartIndex AndAlso mdlEndIndex < aLine.Length
          End If

          ' A matching desired ID accepts the file even without version tags. A non-NULL desired
          ' ID that differs from appID falls through to the general check below instead of
          ' rejecting the file.
          If desiredAppID <> GlobalSettings.SYMENIA_SOFTWARE.NULL AndAlso desiredAppID = appID Then
            IsSupportedFormat = FILE_FORMAT.VALID_SUPPORTED
            Exit Function
          ElseIf appID <> GlobalSettings.SYMENIA_SOFTWARE.NULL Then
            ' An ID with neither version tag leaves this branch without a result, so the function
            ' reaches the INVALID assignment at the end.
            If version <> "" OrElse appVersion <> "" Then
              IsSupportedFormat = FILE_FORMAT.VALID_SUPPORTED
              Exit Function
            End If
          Else
            IsSupportedFormat = FILE_FORMAT.INVALID
            Exit Function
          End If
        End If
      Catch ioe As IO.IOException
        'we could use the Windows Event Log and log the error 
        'or inform the user by showing the file with a message window.
        Throw
      Catch Ex As Exception
        ' Reached, for example, when Enum.Parse meets an unknown name or Substring gets positions
        ' outside the text.
        IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
        Exit Function
      Finally
        ' Runs on every exit, including the Exit Function statements above, so the reader is
        ' closed in each case.
        If reader IsNot Nothing Then
          reader.Close()
        End If
      End Try
      ' Reached when the file is missing, or when an application ID exists without any version.
      IsSupportedFormat = FILE_FORMAT.INVALID
    End Function

    ''' <summary>
    ''' Empties each list in place instead of replacing it, so lists previously handed out by the
    ''' getters are emptied as well. System type, model date and the save flag keep their values.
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
      _materials.Clear()
      _materialNames.Clear()
      _volumeSurfaces.Clear()
      _volumeMaterials.Clear()
    End Sub

    ''' <summary>
    ''' Loads the file into a LanroRenModel and converts it with ProcessSVM unless Abort was set in
    ''' the meantime. If an abort arrived before or during conversion, the lists are emptied, so a
    ''' cancelled import leaves nothing half filled. Exceptions from reading or processing propagate
    ''' after the Finally block has reported failure.
    ''' </summary>
    Public Sub Read(filename As String)
      Dim model As LanroRenModel = Nothing
      Dim succeeded As Boolean = False
      Try
        ' Clears any abort left over from an earlier import so that it does not cancel this one.
        Abort = False
        RaiseEvent ImportProgress(0)

        model = New LanroRenModel()
        model.Read(filename)

        If Not Abort Then
          ' The file's last write time is passed as the fallback model date.
          ProcessSVM(model, IO.File.GetLastWriteTime(filename))
        End If
        If Abort Then
          Me.Clear()
        End If
        ' Also runs after an abort, on the emptied lists, where it has nothing to check.
        Validate()
        succeeded = True
      Finally
        ' This is raised on every exit, including exceptions. The flag is False when an exception
        ' occurred or an abort was requested.
        RaiseEvent ImportComplete(succeeded AndAlso Not Abort)
      End Try
    End Sub

    ''' <summary>
    ''' Fills the lists from the loaded model in a fixed order. Regions come first because the
    ''' surface step needs their union, followed by surfaces with their volume entries, scatter
    ''' data, cross sections, rivers, tunnels and soils. Starting with Clear stops repeated reads
    ''' from accumulating. When the model has no data source, nothing happens beyond the Clear.
    ''' </summary>
    Private Sub ProcessSVM(model As LanroRenModel, fileDate As DateTime)
      Clear()
      If model.svFEModelDataSource IsNot Nothing Then
        _systemType = model.svFEModelDataSource.SystemType
        ' The model's own date takes precedence; the file time is used only when the settings
        ' objects are missing.
        If model.svFEModelDataSource.GlobalModelSettings IsNot Nothing AndAlso
           model.svFEModelDataSource.GlobalModelSettings.ModelSettings IsNot Nothing Then
          _modelDate = model.svFEModelDataSource.GlobalModelSettings.ModelSettings.ModelDate
        Else
          _modelDate = fileDate
        End If

        If model.svFEModelDataSource.RegionInfoList IsNot Nothing Then
          For Each region As OneRegion In model.svFEModelDataSource.RegionInfoList
            For Each regPolygon As OneRegionPolygon In region.PolygonList
              ' Polygons without vertices are skipped entirely and get no name, which keeps the
              ' region list and the name list index-aligned.
              If regPolygon.nVertex > 0 Then
                Dim poly As New Geometry.Polygon2d()
                For i As Integer = 0 To regPolygon.nVertex - 1
                  poly.Add(New Geometry.Vector2d(regPolygon.pVertex(i).X, regPolygon.pVertex(i).Y))
                Next
                _regions.Add(poly)
                ' A region made of one polygon keeps its plain name. With several polygons, each
                ' name gets a suffix from the shape index, so region Clay with shape index 2
                ' becomes Clay_Polygon2.
                If region.PolygonList.Count = 1 Then
                  _regionNames.Add(region.RegionName)
                Else
                  _regionNames.Add(region.RegionName & "_Polygon" & regPolygon.shapeIndex.ToString())
                End If
              End If
            Next
          Next
        End If


        If model.svFEModelDataSource.SurfaceInfoList IsNot Nothing Then
          ' Computed once before the loop; each constant surface takes the first polygon of this
          ' union as its outline.
          Dim regions As List(Of Geometry.Polygon3d) = UnionOfAllRegions()
          For Each surface As OneSurface In model.svFEModelDataSource.SurfaceInfoList
            Select Case surface.SurfaceOption
              Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT
                ' The outline is lifted to the constant elevation by setting each vertex's Z to
                ' it.
                Dim poly As New Geometry.Polygon3d(regions(0))
                For Each pnt As Geometry.Vector3d In poly
                  pnt.Z = surface.SurfaceConstant
                Next
                _surfacePolygons.Add(poly)
                _surfacePolygonNames.Add(surface.CurrentSurfaceName())
                ' Constant surfaces record their elevation as the key and -1 as the index.
                _volumeSurfaces.Add(New KeyValuePair(Of Double, Integer)(surface.SurfaceConstant, -1))
              Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA
                ' Heights arrive as a flat list laid out row by row along X, so entry j * nx + i
                ' holds column i of row j. With 3 X coordinates, i = 1 and j = 2 reads entry 7.
                Dim grid As New Geometry.Gridd(surface.GridXs.Count, surface.GridYs.Count)
                grid.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA
                grid.NX = surface.GridXs.Count
                For i As Integer = 0 To surface.GridXs.Count - 1
                  grid.X(i) = surface.GridXs(i)
                Next
                grid.NY = surface.GridYs.Count
                For i As Integer = 0 To surface.GridYs.Count - 1
                  grid.Y(i) = surface.GridYs(i)
                Next
                For i As Integer = 0 To surface.GridXs.Count - 1
                  For j As Integer = 0 To surface.GridYs.Count - 1
                    Dim index As Integer = j * surface.GridXs.Count + i
                    ' Samples whose isSet is not 1 are stored as NaN instead of a height.
                    If surface.GridZs(index).isSet = 1 Then
                      grid.Z(i, j) = surface.GridZs(index).Z
                    Else
                      grid.Z(i, j) = Double.NaN
                    End If
                  Next
                Next
                _surfaceGrids.Add(grid)
                _surfaceGridNames.Add(surface.CurrentSurfaceName())
                ' Grid surfaces store NaN as the key and, as the index, the position of the grid
                ' just added to _surfaceGrids.
                _volumeSurfaces.Add(New KeyValuePair(Of Double, Integer)(Double.NaN, _surfaceGrids.Count - 1))
              Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH
                Dim indexes As New List(Of Integer)
                ' A mesh without indexes still gets an empty list, which keeps the index, node and
                ' name lists aligned.
                If surface.MeshIndexes IsNot Nothing Then
                  For Each index As Integer In surface.MeshIndexes
                    indexes.Add(index)
                  Next
                End If
                _surfaceMeshIndexes.Add(indexes)
                _surfaceMeshNodes.Add(New Geometry.Polygon3d(surface.MeshNodes))
                _surfaceMeshNames.Add(surface.CurrentSurfaceName())
                ' Xor -1 flips every bit, turning mesh position k into -(k + 1): the first mesh
                ' gives -1 and the third gives -3. Applying Xor -1 again recovers k. The NaN key
                ' separates the first mesh from a constant surface, which also stores -1.
                _volumeSurfaces.Add(New KeyValuePair(Of Double, Integer)(Double.NaN, (_surfaceMeshNodes.Count - 1) Xor -1))
            End Select
          Next
          ' Makes one pass per layer, meaning per pair of consecutive surfaces, hence Count - 2 as
          ' the upper bound; within each layer every region adds one material entry. With 3
          ' surfaces and 2 regions this gives 4 entries: layer 0 region 1, layer 0 region 2, layer
          ' 1 region 1, layer 1 region 2.
          For i As Integer = 0 To model.svFEModelDataSource.SurfaceInfoList.Count - 2
            For Each region As OneRegion In model.svFEModelDataSource.RegionInfoList
              Dim soilIndex As Integer
              If model.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' In 3D each region has a soil index per layer, and a layer beyond its list falls
                ' back to -1 before RegionLayerStageSoilIndex resolves the final index. RegionID
                ' is passed minus one to that call.
                soilIndex = If(i < region.RegionLayerSoilIndex.Count, region.RegionLayerSoilIndex(i), -1)
                soilIndex = GeneralCode.RegionLayerStageSoilIndex(model.svFEModelDataSource, region.RegionID - 1, i, soilIndex, -1, True)
              Else
                ' In 2D there are no layers, so -1 is passed as the layer and the region's single
                ' soil index is used.
                soilIndex = GeneralCode.RegionLayerStageSoilIndex(model.svFEModelDataSource, region.RegionID - 1, -1, region.RegionSoilIndex, -1, True)
              End If
              ' Stores the value GetMaterialInfoIndex returns for the resolved soil index, not the
              ' soil index itself.
              _volumeMaterials.Add(model.svFEModelDataSource.GetMaterialInfoIndex(soilIndex))
            Next
          Next
        End If

        ' Scatter sets are sorted by type into points, polygons, polylines or meshes, and each
        ' title goes to the names list that matches where the geometry went.
        If model.svFEModelDataSource.SourceData.AllScatterData IsNot Nothing Then
          For Each scatterData As OneScatterData In model.svFEModelDataSource.SourceData.AllScatterData
            Select Case scatterData.ScatterType
              Case OneScatterData.SCATTER_DATA_TYPE.LINE_SEGMENTS, OneScatterData.SCATTER_DATA_TYPE.POINTS
                Dim p As New Geometry.Polygon3d()
                ' Coordinates come from the first non-empty source in the order Scatter4,
                ' Scatter3, Scatter2, and Scatter2 points get Z = 0. When all three sources are
                ' empty, the polygon stays empty but is still added with its title.
                If scatterData.Scatter4 IsNot Nothing AndAlso scatterData.Scatter4.Count > 0 Then
                  For Each pnt In scatterData.Scatter4
                    p.Add(New Geometry.Vector3d(pnt.X, pnt.Y, pnt.Z))
                  Next
                ElseIf scatterData.Scatter3 IsNot Nothing AndAlso scatterData.Scatter3.Count > 0 Then
                  For Each pnt In scatterData.Scatter3
                    p.Add(New Geometry.Vector3d(pnt.X, pnt.Y, pnt.Z))
                  Next
                ElseIf scatterData.Scatter2 IsNot Nothing AndAlso scatterData.Scatter2.Count > 0 Then
                  For Each pnt In scatterData.Scatter2
                    p.Add(New Geometry.Vector3d(pnt.X, pnt.Y, 0.0))
                  Next
                End If
                _scatterPoints.Add(p)
                _scatterPointNames.Add(scatterData.Title)
              Case OneScatterData.SCATTER_DATA_TYPE.POLYLINE
                Dim p As New Geometry.Polygon3d()
                If scatterData.Scatter4 IsNot Nothing AndAlso scatterData.Scatter4.Count > 0 Then
                  For Each pnt In scatterData.Scatter4
                    p.Add(New Geometry.Vector3d(pnt.X, pnt.Y, pnt.Z))
                  Next
                ElseIf scatterData.Scatter3 IsNot Nothing AndAlso scatterData.Scatter3.Count > 0 Then
                  For Each pnt In scatterData.Scatter3
                    p.Add(New Geometry.Vector3d(pnt.X, pnt.Y, pnt.Z))
                  Next
                ElseIf scatterData.Scatter2 IsNot Nothing AndAlso scatterData.Scatter2.Count > 0 Then
                  For Each pnt In scatterData.Scatter2
                    p.Add(New Geometry.Vector3d(pnt.X, pnt.Y, 0.0))
                  Next
                End If
                ' A polyline whose first and last points compare equal is treated as closed: the
                ' repeated end point is dropped and the shape goes to the polygon lists. Five
                ' points with the last equal to the first become a four-vertex polygon.
                If p(0).CompareTo(p(p.Count - 1)) = 0 Then
                  p.RemoveAt(p.Count - 1)
                  _scatterPolygons.Add(p)
                  _scatterPolygonNames.Add(scatterData.Title)
                Else
                  _scatterPolylines.Add(p)
                  _scatterPolylineNames.Add(scatterData.Title)
                End If
              Case OneScatterData.SCATTER_DATA_TYPE.TRIANGLES
                Dim p As New Geometry.Polygon3d()
                If scatterData.Scatter4 IsNot Nothing AndAlso scatterData.Scatter4.Count > 0 Then
                  For Each pnt In scatterData.Scatter4
                    p.Add(New Geometry.Vector3d(pnt.X, pnt.Y, pnt.Z))
                  Next
                ElseIf scatterData.Scatter3 IsNot Nothing AndAlso scatterData.Scatter3.Count > 0 Then
                  For Each pnt In scatterData.Scatter3
                    p.Add(New Geometry.Vector3d(pnt.X, pnt.Y, pnt.Z))
                  Next
                ElseIf scatterData.Scatter2 IsNot Nothing AndAlso scatterData.Scatter2.Count > 0 Then
                  For Each pnt In scatterData.Scatter2
                    p.Add(New Geometry.Vector3d(pnt.X, pnt.Y, 0.0))
                  Next
                End If
                Dim indexes As New List(Of Integer)
                Dim nodes As New Geometry.Polygon3d()
                ' Passes the flat list of triangle points with a tolerance of 1e-9; the helper
                ' fills nodes and indexes, which are stored together as one mesh.
                Miscellaneous.GetMeshNodesAndIndexes(p, nodes, indexes, 0.000000001)
                _scatterMeshIndexes.Add(indexes)
                _scatterMeshNodes.Add(nodes)
                _scatterMeshNames.Add(scatterData.Title)
            End Select
          Next
        End If
        If model.svFEModelDataSource.CrossSectionData IsNot Nothing Then
          For Each crossSection As OneCrossSection In model.svFEModelDataSource.CrossSectionData
            ' The counter restarts for each cross section, so the surface lines of one section are
            ' named Title_0, Title_1 and so on.
            Dim i As Integer = 0
            For Each polyline As Geometry.Polygon2d In crossSection.SurfaceLines
              Dim poly As New Geometry.Polygon3d
              For Each pnt As Geometry.Vector2d In polyline
                ' Each section lies in a plane of fixed X or fixed Y. For direction X, the 2D
                ' point (a, b) becomes (Coordinate, a, b); otherwise it becomes (a, Coordinate,
                ' b). The 2D Y serves as the elevation in both cases.
                If (CType(model.svFEModelDataSource.CrossSectionDirection, CS_DIRECTION) = CS_DIRECTION.X) Then
                  poly.Add(New Geometry.Vector3d(crossSection.Coordinate, pnt.X, pnt.Y))
                Else
                  poly.Add(New Geometry.Vector3d(pnt.X, crossSection.Coordinate, pnt.Y))
                End If
              Next
              _crossSectionPolylines.Add(poly)
              _crossSectionPolylineNames.Add(crossSection.Title & "_" & i.ToString())
              i += 1
            Next
          Next
        End If
        If model.svFEModelDataSource.RiverInfoList IsNot Nothing Then
          ' Unlike the cross-section counter, this one runs across all rivers, so each suffix is
          ' the river's position in the list.
          Dim i As Integer = 0
          For Each river As OneRiver In model.svFEModelDataSource.RiverInfoList
            ' river.Positions is added directly, without building a new polygon the way the tunnel
            ' loop does.
            Dim poly As Geometry.Polygon3d = river.Positions
            _riverPolylines.Add(poly)
            _riverPolylineNames.Add(river.RiverName & "_" & i.ToString())
            i += 1
          Next
        End If
        If model.svFEModelDataSource.TunnelInfoList IsNot Nothing Then
          Dim i As Integer = 0
          For Each tunnel As OneTunnel In model.svFEModelDataSource.TunnelInfoList
            Dim poly As New Geometry.Polygon3d()
            For Each pnt As OneTunnel.Location In tunnel.Positions
              poly.Add(New Geometry.Vector3d(pnt.X, pnt.Y, pnt.Z))
            Next
            _tunnelPolylines.Add(poly)
            _tunnelPolylineNames.Add(tunnel.TunnelName & "_" & i.ToString())
            i += 1
          Next
        End If

        If model.svFEModelDataSource.SoilInfoList IsNot Nothing Then
          ' The suffix is the soil's position, so index i in _materialNames matches index i in
          ' SoilInfoList and in _materials.
          Dim i As Integer = 0
          For Each soil As OneSoil In model.svFEModelDataSource.SoilInfoList
            _materials.Add(soil)
            _materialNames.Add(soil.SoilName & "_" & i.ToString())
            i += 1
          Next
        End If
      End If
    End Sub

    ''' <summary>
    ''' Converts to the integer coordinates Clipper works in. Shifting by the box minimum keeps
    ''' points inside the box non-negative, and scaling by 1000 keeps three decimals. With MinX =
    ''' 100 and X = 100.2345, the scaled offset is about 234.5, and CLng gives 234.
    ''' </summary>
    Private Function Vector2dToIntPoint(p As Geometry.Vector2d, bb As Geometry.BoundingBox2d) As IntPoint
      Return New IntPoint(CLng((p.X - bb.MinX) * 1000.0), CLng((p.Y - bb.MinY) * 1000.0), 0)
    End Function

    ''' <summary>
    ''' Reverses Vector2dToIntPoint using the same box: 234 maps back to 234 / 1000 + 100 = 100.234,
    ''' so detail finer than a thousandth of a unit is lost in the round trip.
    ''' </summary>
    Private Function IntPointToVector2d(p As IntPoint, bb As Geometry.BoundingBox2d) As Geometry.Vector2d
      Return New Geometry.Vector2d(p.X / 1000.0 + bb.MinX, p.Y / 1000.0 + bb.MinY)
    End Function

    ''' <summary>
    ''' Unions all regions into one or more outlines. The first region is the subject and the rest
    ''' are clip paths, all converted to integer coordinates relative to one shared box, with
    ''' even-odd filling for both. Needs at least one region, since the first one seeds both the box
    ''' and the subject. Returns an empty list when Execute reports failure.
    ''' </summary>
    Private Function UnionOfAllRegions() As List(Of Geometry.Polygon3d)
      ' The box has to cover every region so that all conversions share one origin and the results
      ' map back consistently.
      Dim bb As New Geometry.BoundingBox2d(_regions(0))
      For i As Integer = 1 To _regions.Count - 1
        bb.Combine(_regions(i))
      Next

      Dim paths As New List(Of IntPoint)
      For i As Integer = 0 To _regions(0).Count - 1
        paths.Add(Vector2dToIntPoint(_regions(0)(i), bb))
      Next
      Dim clip As New List(Of List(Of IntPoint))
      For i As Integer = 1 To _regions.Count - 1
        Dim poly As New List(Of IntPoint)
        For Each pnt As Geometry.Vector2d In _regions(i)
          poly.Add(Vector2dToIntPoint(pnt, bb))
        Next
        clip.Add(poly)
      Next
      Dim c As New Algorithms.Clipper.Clipper(0)
      c.AddPath(paths, PolyType.ptSubject, True)
      c.AddPaths(clip, PolyType.ptClip, True)
      Dim result As New List(Of List(Of IntPoint))
      Dim ret As New List(Of Geometry.Polygon3d)
      If c.Execute(ClipType.ctUnion, result, PolyFillType.pftEvenOdd, PolyFillType.pftEvenOdd) Then
        For i As Integer = 0 To result.Count - 1
          Dim poly As New Geometry.Polygon3d()
          For Each pnt As IntPoint In result(i)
            ' Each result point is converted back to 2D and wrapped as a 3D vector; ProcessSVM
            ' then sets Z for constant surfaces.
            Dim p As New Geometry.Vector3d(IntPointToVector2d(pnt, bb))
            poly.Add(p)
          Next
          ret.Add(poly)
        Next
      End If
      Return ret
    End Function

  End Class
End Namespace
