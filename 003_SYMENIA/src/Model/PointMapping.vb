' Builds a lookup from model point coordinates to the region features that use them, so a picked
' location can be resolved to region, polygon or circle, and vertex indices. RebuildMapping walks
' every region of the model's data source and records each polygon vertex and each circle's point0
' under an integer key derived from its coordinates. GetPointMapping later converts a query point
' the same way and reads the list stored under that key. Both steps read the model's bounding box,
' so the mapping must be rebuilt after that box or any point changes, and before the first lookup,
' because it starts empty.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms

Namespace Model
Public Class PointMapping
    ' Create a point to region mappping
    ' so fast picking of regions can be realized
    ' it is not used for socket communication - visualization should be managed locally for now 
    ' contains intermediate data structures - recalculated and rebuilt on demand
    Dim _model As LanroRenModel = Nothing ' reference to FEModel 
    ''' <summary>
    ''' Two-level index: the outer key is the scaled X and the inner key the scaled Y. Each list
    ''' holds every feature point that landed on that key, so a shared vertex yields several
    ''' entries.
    ''' </summary>
    Dim _mapping As SortedDictionary(Of Int64, SortedDictionary(Of Int64, List(Of Map))) = New SortedDictionary(Of Int64, SortedDictionary(Of Int64, List(Of Map)))

    Public Sub New(ByVal model As LanroRenModel)
        ' create intermediate data structures
        ' clear (de allocate) intermediate data on demand
        ' data - point mapping for each point in FE model (including point in a circle) 
        ' link regionPointID, polygonOrCircle ID, pointID)
        _model = model
    End Sub
    Public Sub RebuildMapping()
        RecalculateIntermediateData()
    End Sub

    'Region Point To Polygon / Circle Index / in Polygon / Circle
    Private Sub RecalculateIntermediateData()
        ' Clearing first makes a rebuild replace earlier entries rather than add to them.
        _mapping.Clear()
        For i As Integer = 0 To _model.svFEModelDataSource.RegionInfoList.Count - 1
            Dim r As SVSFEModels.OneRegion = _model.svFEModelDataSource.RegionInfoList.Item(i)
            For j As Integer = 0 To r.PolygonList.Count - 1
                Dim p As SVSFEModels.OneRegionPolygon = r.PolygonList(j)
                For k As Integer = 0 To p.nVertex - 1
                    Dim v As SVSFEModels.OneRegionPoint = p.pVertex(k)
                    AddPointToMapping(v, i, j, k)
                Next
            Next
            For j As Integer = 0 To r.CircleList.Count - 1
                Dim c As SVSFEModels.OneRegionPoint = CType(r.CircleList.Item(j), SVSFEModels.OneRegionCircle).point0
                ' Circles are numbered after the region's polygons. With 3 polygons, circle 0 gets
                ' polygonOrCircleID 3, and its single point always gets pointID 0.
                AddPointToMapping(c, i, r.PolygonList.Count + j, 0)
            Next
        Next
    End Sub
    ''' <summary>
    ''' The Vector2d and coordinate overloads all pass through XYToIntPoint into the IntPoint
    ''' overload.
    ''' </summary>
    Private Sub AddPointToMapping(ByVal p As Geometry.Vector2d, regionID As Integer, polygonOrCircleID As Integer, pointID As Integer)
        AddPointToMapping(p.X, p.Y, regionID, polygonOrCircleID, pointID)
    End Sub
    Private Sub AddPointToMapping(ByVal x As Double, ByVal y As Double, regionID As Integer, polygonOrCircleID As Integer, pointID As Integer)
        AddPointToMapping(XYToIntPoint(x, y), regionID, polygonOrCircleID, pointID)
    End Sub
    Private Sub AddPointToMapping(ByVal ip As Clipper.IntPoint, regionID As Integer, polygonOrCircleID As Integer, pointID As Integer)
        Dim a As New Map(regionID, polygonOrCircleID, pointID)
        Dim objX As List(Of Map) = Nothing
        Dim mapX As SortedDictionary(Of Long, List(Of Map)) = Nothing
        ' Missing X and Y levels are created on first use, so adding never fails and points on the
        ' same key accumulate in one list.
        If _mapping.ContainsKey(ip.X) Then
            mapX = _mapping(ip.X)
        Else
            mapX = New SortedDictionary(Of Long, List(Of Map))
            _mapping.Add(ip.X, mapX)
        End If
        If mapX.ContainsKey(ip.Y) Then
            objX = mapX(ip.Y)
        Else
            objX = New List(Of Map)
            mapX.Add(ip.Y, objX)
        End If
        objX.Add(a)
    End Sub
    Private Function IsPointInMapping(ByVal p As Geometry.Vector2f) As Boolean
        Return IsPointInMapping(p.X, p.Y)
    End Function
    Private Function IsPointInMapping(ByVal x As Single, ByVal y As Single) As Boolean
        Return IsPointInMapping(XYToIntPoint(x, y))
    End Function
    Private Function IsPointInMapping(ByVal ip As Clipper.IntPoint) As Boolean
        If _mapping.ContainsKey(ip.X) Then
            If _mapping(ip.X).ContainsKey(ip.Y) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    Public Function GetPointMapping(ByVal x As Single, ByVal y As Single) As List(Of Map)
        Return GetPointMapping(XYToIntPoint(x, y))
    End Function
    Public Function GetPointMapping(ByVal p As Geometry.Vector2f) As List(Of Map)
        Return GetPointMapping(Vector2fToIntPoint(p))
    End Function
    Private Function GetPointMapping(ByVal ip As Clipper.IntPoint) As List(Of Map)
        ' Indexes directly, so a point with no recorded key raises KeyNotFoundException; callers
        ' must pass the coordinates of a recorded point.
        Return _mapping(ip.X)(ip.Y)
    End Function
    Private Function Vector2fToIntPoint(ByVal p As Geometry.Vector2f) As Clipper.IntPoint
        Return XYToIntPoint(p.X, p.Y)
    End Function
    Private Function XYToIntPoint(ByVal x As Double, ByVal y As Double) As Clipper.IntPoint
        ' Coordinates are shifted by the bounding box minimum and multiplied by 1000 before
        ' becoming integers, so points within about a thousandth of a unit may share a key. For
        ' example, with MinX 10 and MinY 0, the point (12.5, 3) gives the key (2500, 3000).
        Return New Clipper.IntPoint((x - _model.svFEModelDataSource.BoundingBox.MinX) * 1000, (y - _model.svFEModelDataSource.BoundingBox.MinY) * 1000, 0)
    End Function
    ''' <summary>
    ''' Holds the three indices of one recorded point: the region's position in RegionInfoList, the
    ''' polygon or circle position, and the vertex position.
    ''' </summary>
    Public Class Map
        Public Sub New(ByVal regionID As Integer, ByVal polygonOrCircleID As Integer, ByVal pointID As Integer)
            Me.regionID = regionID
            Me.polygonOrCircleID = polygonOrCircleID
            Me.pointID = pointID
        End Sub
        Public regionID As Integer
        Public polygonOrCircleID As Integer
        Public pointID As Integer
    End Class
End Class
End Namespace
