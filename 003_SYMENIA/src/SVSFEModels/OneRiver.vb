' Models one river as an ordered polyline of vertices, stored in XML as a River element, and turns
' it into mesh input and display geometry. GeneratePointsForMesh walks the segments and emits
' evenly spaced points whose elevations come from the top non-void layer. Extend_Ends tries to
' move each end of the river onto a nearby feature. To find it, a chain of private Extend_EndPoint
' overloads casts a ray past the end, tests it against region polygons, region circles and other
' rivers, and keeps the nearest hit. Extend_Ends adds that hit as a new vertex when it is close
' enough, then snaps ends that lie on a region boundary onto the boundary. ToEntity builds the
' polyline GeometryNode used for display and selection; most loops index Positions by nVertex, so
' nVertex must not exceed Positions.Count.
Option Strict Off

Imports SYMENIA.FlexPDE
Imports SYMENIA.Model
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels

''' <summary>
''' Selected, Positions3D and curPoint are marked XmlIgnore, so after loading from XML they hold
''' their field defaults; Positions3D, for example, comes back as an empty polygon.
''' </summary>
<Serializable(), System.Xml.Serialization.XmlRoot("River")>
Public Class OneRiver
  Implements ICloneable  'implement ICloneable

  ''' <summary>
  ''' Marks an ID that has not been assigned; the RiverID getter throws when it sees this value.
  ''' </summary>
  Public Const InvalidID As Integer = -1 'definition of invalid ID

  ''' <summary>
  ''' The parameterless constructor is the one XML deserialization needs; the river ID stays invalid
  ''' until the RiverID setter restores it.
  ''' </summary>
  Public Sub New()
    _RiverID = InvalidID
    nVertex = 0
    curPoint = InvalidID
  End Sub

  ''' <summary>
  ''' Takes its ID from the same unique-ID source that Extend_Ends uses to key newly added vertices.
  ''' </summary>
  Public Sub New(svDataSource As SYMENIAFrontEndModelSource)
    _RiverID = svDataSource.GetUniqueIndexID()
    nVertex = 0
    curPoint = InvalidID
  End Sub

  Public Function Clone() As Object Implements ICloneable.Clone  'to implement ICloneable
    ' The copy is made by CloneObject and then cast back to OneRiver.
    Return CType(SYMENIAUtilities.Miscelllaneous.CloneObject(Me), OneRiver)
  End Function

  Public Sub clear()
  End Sub

  ''' <summary>
  ''' Call this before reading RiverID, whose getter throws on an unassigned ID.
  ''' </summary>
  Function IsValidID() As Boolean
    Return _RiverID <> InvalidID
  End Function

  ''' <summary>
  ''' Fallback spacing for GeneratePointsForMesh, used when a vertex's own node spacing is -1;
  ''' Nothing means there is no fallback, and meshing then throws.
  ''' </summary>
  Public Property LineMeshSpacing As Double?

  Private _RiverID As Integer = InvalidID

  Public Property RiverID() As Integer
    Get
      ' A river built with the parameterless constructor throws here until its ID has been set.
      If _RiverID = InvalidID Then Throw New Exception("Invalid river ID!")
      Return _RiverID
    End Get
    Set(ByVal v As Integer)
      _RiverID = v
    End Set
  End Property

  Public Property LabelID As Integer

  Private _ready As Boolean = False
  Public Property Ready() As Boolean
    Get
      Return _ready
    End Get
    Set(ByVal newValue As Boolean)
      _ready = newValue
    End Set
  End Property

  Private _ShowRiver As Boolean = True
  Public Property ShowRiver() As Boolean
    Get
      Return _ShowRiver
    End Get
    Set(ByVal newValue As Boolean)
      _ShowRiver = newValue
    End Set
  End Property

  Private _ShowLabel As Boolean = False
  Public Property ShowLabel() As Boolean
    Get
      Return _ShowLabel
    End Get
    Set(ByVal newValue As Boolean)
      _ShowLabel = newValue
    End Set
  End Property

  ''' <summary>
  ''' Copied as-is onto the GeometryNode built by ToEntity.
  ''' </summary>
  Private _lineKey As Integer = 196
  Property LineKey() As Integer
    Get
      Return _lineKey
    End Get
    Set(ByVal newValue As Integer)
      _lineKey = newValue
    End Set
  End Property

  Private _Name As String
  Public Property RiverName() As String
    Get
      Return _Name
    End Get
    Set(ByVal v As String)
      _Name = v
    End Set
  End Property

  Private _isSelected As Boolean = False

  <Xml.Serialization.XmlIgnore()> Public Property Selected() As Boolean
    Get
      Return _isSelected
    End Get
    Set(ByVal newValue As Boolean)
      _isSelected = newValue
    End Set
  End Property

  ''' <summary>
  ''' The river vertices in order. Each vertex Key selects its entry in the FlexPDE point settings,
  ''' which holds its node spacing. The vertices are serialized as P items.
  ''' </summary>
  <Xml.Serialization.XmlArrayItem("P")> Public Positions As New SVCommon.Geometry.Polygon3d

  ''' <summary>
  ''' Not persisted. ToEntity reads it at the same indices as Positions when a projected segment
  ''' comes back empty.
  ''' </summary>
  <Xml.Serialization.XmlIgnore()> Public Positions3D As New SVCommon.Geometry.Polygon3d

  ''' <summary>
  ''' Vertex count kept separately from Positions.Count; Extend_Ends increments it on every Add or
  ''' Insert, and the meshing and extension loops are bounded by it.
  ''' </summary>
  Public nVertex As Integer = 0
  <Xml.Serialization.XmlIgnore()> Public curPoint As Integer = InvalidID
  'generate points from root for constructing faces in SEQUENT
  Public Function GeneratePointsForMesh(svDataSource As SYMENIAFrontEndModelSource) As SVCommon.Geometry.Polygon3d

    Dim points3d As New SVCommon.Geometry.Polygon3d
    Dim modelType As GeneralDEF.SYSTEM_TYPE = svDataSource.SystemType

    Dim x1, y1, x2, y2, segment_length, elevation_spacing As Double

    'point spacing on the line for elevation mesh

    For ii = 0 To nVertex - 2
      Dim next_i = (ii + 1) Mod nVertex  'added mod so that last point is folded back to first point
      x1 = Positions(ii).X : y1 = Positions(ii).Y
      x2 = Positions(next_i).X : y2 = Positions(next_i).Y

      segment_length = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)

      ' The spacing is looked up by the start vertex's Key, and -1 there means no spacing was set
      ' for that point.
      elevation_spacing = svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(Positions(ii).Key).NodeSpacing

      ' Per-point spacing takes precedence; the river-wide LineMeshSpacing is consulted only when
      ' the point's value is -1.
      If elevation_spacing = -1 Then

        If LineMeshSpacing.HasValue Then
          elevation_spacing = LineMeshSpacing.Value
        End If

      End If

      ' Neither a point spacing nor a river spacing exists, so the segment cannot be divided and
      ' meshing stops.
      If elevation_spacing = -1 Then
        If Not LineMeshSpacing.HasValue Then
          Throw New InvalidExpressionException("Must specify the mesh spacing for river")
        End If
      End If

      'get how many nodes we use for this line segment
      '(there is greater than nPoints-1 between these two vertexes)
      Dim nPointsForThisSegment As Integer = CInt(Math.Floor(segment_length / elevation_spacing))

      'direction vector from point to point
      Dim vDelta As SVCommon.Geometry.Vector3d = (Positions(next_i) - Positions(ii))

      ' Dividing by the XY length makes each step of elevation_spacing measure distance in plan.
      ' For a zero-length segment vDelta stays zero, the point count is 0, and only the vertex
      ' itself is emitted.
      If vDelta.LengthXY() > 0 Then vDelta /= vDelta.LengthXY()

      'add all ready-to mesh points to the final output if we're on a plane
      For ip = 0 To nPointsForThisSegment

        ' The stored Z of the vertices is not used; every emitted point gets its Z from the top
        ' non-void layer at its XY.
        Dim meshPoint As New SVCommon.Geometry.Vector3d
        ' For example, with segment_length 10 and spacing 3, Floor gives 3, so ip runs 0..3 and
        ' points land at 0, 3, 6 and 9 along the segment; the vertex at 10 then starts the next
        ' segment.
        meshPoint = (Positions(ii)) + (vDelta * elevation_spacing * ip)

        'add the elevation
        meshPoint.Z = ModelGeometry.ElevationAtOriginalTopNonVoidLayer(svDataSource, meshPoint.X, meshPoint.Y)

        points3d.Add(meshPoint)

      Next ip

      'add a river endpoint with a valid z, because we can't lagrange river end
      If ii = nVertex - 2 Then
        ' The inner loop goes no further than the last whole spacing, so on the final segment the
        ' far vertex is appended here with its own elevation.
        Dim riverEnd As New SVCommon.Geometry.Vector3d(Positions(next_i))
        riverEnd.Z = ModelGeometry.ElevationAtOriginalTopNonVoidLayer(svDataSource, riverEnd.X, riverEnd.Y)
        points3d.Add(riverEnd)
      End If

    Next

    Return points3d

  End Function

  'Test if two points are on the same side of a line segment
  'It is called by Extend_EndPoint() to test if a projected line on a point cross the line segment
  Private Function Same_Side(ByVal p1() As Double, ByVal p2() As Double, ByVal p3() As Double) As Boolean
    ' Only x is compared. The result is True when p1 to p2 and p2 to p3 move the same way in x,
    ' e.g. x = 0, 2, 5 gives +1 and +1. When p1 and p2 share an x, y is compared the same way
    ' instead.
    Dim sign12, sign23 As Integer

    ' Callers pass the river's last segment as p1, p2 and a candidate already on that line, so
    ' True means the candidate lies ahead of p2, in the direction of extension.
    If p2(0) = p1(0) Then Return Math.Sign(p2(1) - p1(1)) = Math.Sign(p3(1) - p2(1))
    If p2(0) > p1(0) Then
      sign12 = 1
    ElseIf p2(0) < p1(0) Then
      sign12 = -1
    Else
      sign12 = 0
    End If
    If p3(0) > p2(0) Then
      sign23 = 1
    ElseIf p3(0) < p2(0) Then
      sign23 = -1
    Else
      sign23 = 0
    End If
    ' A p3 with the same x as p2 gives sign23 = 0, which fails against a nonzero sign12, so a
    ' candidate level with p2 in x is rejected.
    If sign12 = sign23 Then
      Return True
    Else
      Return False
    End If
  End Function

  'Test if a points is within a boundling box of another line segment
  'It is called by Extend_EndPoint() to test is a projected point is within the line segment
  Private Function InSide(ByVal p1() As Double, ByVal p2() As Double, ByVal p3() As Double) As Boolean
    Dim xInside, yInside As Boolean
    xInside = False : yInside = False

    ' Each axis accepts p3 between p1 and p2 in either order, with the endpoints included. For
    ' example, p1 x 4, p2 x 1 and p3 x 2 reach the last branch and count as inside. This is only a
    ' box test, so callers pass a point already on the segment's line.
    If p3(0) = p1(0) OrElse p3(0) = p2(0) Then
      xInside = True
    ElseIf p3(0) > p1(0) Then
      If p3(0) < p2(0) Then xInside = True
    ElseIf p3(0) < p1(0) AndAlso p3(0) > p2(0) Then
      xInside = True
    End If

    If p3(1) = p1(1) OrElse p3(1) = p2(1) Then
      yInside = True
    ElseIf p3(1) > p1(1) Then
      If p3(1) < p2(1) Then yInside = True
    ElseIf p3(1) < p1(1) AndAlso p3(1) > p2(1) Then
      yInside = True
    End If

    If xInside AndAlso yInside Then
      Return True
    Else
      Return False
    End If
  End Function

  'Extend a river on a point, by projecting onto the first line from a line
  Private Function Extend_EndPoint(ByVal p1() As Double, ByVal p2() As Double, ByVal p3() As Double, _
    ByRef endPoint() As Double) As Boolean
    Dim m12, n12, L12 As Double
    Dim equ As Double
    Dim TOL As Double = 0.000001

    ' p3 must satisfy the line equation through p1 and p2 within TOL and lie ahead of p2. endPoint
    ' is written only on success, so the caller's buffer keeps its earlier value otherwise.
    SYMENIAUtilities.Geometry.CalculateLineEquation(p1(0), p1(1), p2(0), p2(1), m12, n12, L12)
    equ = Math.Abs(m12 * p3(0) + n12 * p3(1) + L12)
    If equ < TOL Then
      If Same_Side(p1, p2, p3) Then
        endPoint(0) = p3(0) : endPoint(1) = p3(1)
        Return True
      Else
        Return False
      End If
    Else
      Return False
    End If
  End Function

  'Extend a river to become crossing a region boundary line segment.
  'This overloaded function is called by next function
  Private Function Extend_EndPoint(ByVal p1() As Double, ByVal p2() As Double, ByVal p3() As Double, ByVal p4() As Double, _
    ByRef endPoint() As Double) As Boolean
    Dim m12, n12, L12 As Double
    Dim m34, n34, L34 As Double
    Dim p_Intersection(1) As Double
    Dim length1, length2, denominator As Double
    Dim length_point1 As Double = -1
    Dim length_point2 As Double = -1
    Dim pointExist As Boolean = False

    SYMENIAUtilities.Geometry.CalculateLineEquation(p1(0), p1(1), p2(0), p2(1), m12, n12, L12)
    SYMENIAUtilities.Geometry.CalculateLineEquation(p3(0), p3(1), p4(0), p4(1), m34, n34, L34)

    ' Equal m and n mean parallel lines, and equal L as well means collinear ones. Of p3 and p4
    ' the one nearer to p2 is then taken, but only when both lie ahead of p2; if just one does,
    ' nothing is returned.
    If (m12 = m34) And (n12 = n34) Then
      'When two lines are parralel
      If L12 = L34 Then
        'If the two lines are the same
        If Same_Side(p1, p2, p3) Then
          length_point1 = Math.Sqrt((p3(0) - p2(0)) * (p3(0) - p2(0)) + (p3(1) - p2(1)) * (p3(1) - p2(1)))
        End If
        If Same_Side(p1, p2, p4) Then
          length_point2 = Math.Sqrt((p4(0) - p2(0)) * (p4(0) - p2(0)) + (p4(1) - p2(1)) * (p4(1) - p2(1)))
        End If

        If length_point1 >= 0 AndAlso length_point2 >= 0 Then
          pointExist = True
          If length_point1 <= length_point2 Then
            endPoint(0) = p3(0) : endPoint(1) = p3(1)
          Else
            endPoint(0) = p4(0) : endPoint(1) = p4(1)
          End If
        End If
      End If
      Return pointExist
    Else
      length1 = Math.Sqrt(m12 * m12 + n12 * n12)
      length2 = Math.Sqrt(m34 * m34 + n34 * n34)

      ' The determinant of the two line equations. Zero here also covers parallel lines whose
      ' coefficients differ by a factor and so slipped past the equality test above.
      denominator = m12 * n34 - m34 * n12
      If (length1 = 0) OrElse (length2 = 0) OrElse (denominator = 0) Then
        Return False
      Else
        ' Cramer's rule solving m12 x + n12 y + L12 = 0 and m34 x + n34 y + L34 = 0 together.
        p_Intersection(0) = (n12 * L34 - n34 * L12) / denominator
        p_Intersection(1) = (m34 * L12 - m12 * L34) / denominator
        ' The crossing must fall within the p3-p4 box, which for a point on that line means on the
        ' segment, and it must lie ahead of the river end.
        If InSide(p3, p4, p_Intersection) AndAlso Same_Side(p1, p2, p_Intersection) Then
          pointExist = True
          endPoint(0) = p_Intersection(0) : endPoint(1) = p_Intersection(1)
        End If
        Return pointExist
      End If
    End If
  End Function

  'Extend a river onto another river
  Private Function Extend_EndPoint(ByVal aRiver As OneRiver, ByVal p1() As Double, ByVal p2() As Double, ByVal dist As Double, _
     ByRef endPoint() As Double) As Boolean
    Dim endPoint_Shortest(1) As Double
    Dim endPoint_Candidate(1) As Double
    Dim p_RiverVertexBefore(1) As Double
    Dim p_RiverVertexAfter(1) As Double
    Dim length As Double
    Dim shortest As Double = -1
    Dim pointExist As Boolean = False

    ' An absent river or one with no vertices gives no target; a river with a single vertex is
    ' tested as a point.
    If aRiver Is Nothing OrElse aRiver.nVertex < 1 Then Return False
    If aRiver.nVertex = 1 Then
      p_RiverVertexBefore(0) = aRiver.Positions(0).X
      p_RiverVertexBefore(1) = aRiver.Positions(0).Y
      pointExist = Extend_EndPoint(p1, p2, p_RiverVertexBefore, endPoint_Candidate)
      If pointExist Then endPoint(0) = endPoint_Candidate(0) : endPoint(1) = endPoint_Candidate(1)
      Return pointExist
    End If

    'if a river has more than two points
    'Need to search each point for connection
    Dim nStartVertex As Integer = aRiver.nVertex - 1
    ' Each segment from i - 1 to i of the other river is tested. A zero-length segment is tested
    ' as a point instead of as a line.
    For i = 1 To nStartVertex 'nVertex -1 because a line is small elements
      p_RiverVertexBefore(0) = aRiver.Positions(i - 1).X
      p_RiverVertexBefore(1) = aRiver.Positions(i - 1).Y
      p_RiverVertexAfter(0) = aRiver.Positions(i).X
      p_RiverVertexAfter(1) = aRiver.Positions(i).Y

      If p_RiverVertexBefore(0) = p_RiverVertexAfter(0) AndAlso p_RiverVertexBefore(1) = p_RiverVertexAfter(1) Then
        pointExist = Extend_EndPoint(p1, p2, p_RiverVertexBefore, endPoint_Candidate)
        If pointExist Then
          length = Math.Sqrt((endPoint_Candidate(0) - p2(0)) * (endPoint_Candidate(0) - p2(0)) + (endPoint_Candidate(1) - p2(1)) * (endPoint_Candidate(1) - p2(1)))
          ' Among all hits, the one nearest to the river end p2 is kept.
          If shortest < 0 OrElse length < shortest Then
            endPoint_Shortest(0) = endPoint_Candidate(0) : endPoint_Shortest(1) = endPoint_Candidate(1)
            shortest = length
          End If
        End If
      Else
        pointExist = Extend_EndPoint(p1, p2, p_RiverVertexBefore, p_RiverVertexAfter, endPoint_Candidate)
        If pointExist Then
          length = Math.Sqrt((endPoint_Candidate(0) - p2(0)) * (endPoint_Candidate(0) - p2(0)) + (endPoint_Candidate(1) - p2(1)) * (endPoint_Candidate(1) - p2(1)))
          If shortest < 0 OrElse length < shortest Then
            endPoint_Shortest(0) = endPoint_Candidate(0) : endPoint_Shortest(1) = endPoint_Candidate(1)
            shortest = length
          End If
        End If
      End If
    Next

    ' shortest still at -1 means no segment produced a hit, and endPoint is left untouched.
    If shortest < 0 Then
      pointExist = False
    Else
      endPoint(0) = endPoint_Shortest(0) : endPoint(1) = endPoint_Shortest(1)
      pointExist = True
    End If
    Return pointExist
  End Function

  'Extend a river onto a region with a circle shape
  Private Function Extend_EndPoint(ByVal aCircle As OneRegionCircle, ByVal p1() As Double, ByVal p2() As Double, ByVal dist As Double, _
     ByRef endPoint() As Double) As Boolean
    ' Finds where the ray beyond p2 leaves the circle, by stepping along it.
    Dim x0 As Double = aCircle.point0.X
    Dim y0 As Double = aCircle.point0.Y
    Dim radius As Double = aCircle.radius
    Dim dx, dy, distance_OBJ As Double
    Dim g_step As Double
    Dim length As Double

    'calculate the distance from the end point of the river and the circle center
    distance_OBJ = Math.Sqrt((p2(0) - x0) * (p2(0) - x0) + (p2(1) - y0) * (p2(1) - y0))

    'if the end point is ON the circle or OUTSIDE the circle, return from this function
    If distance_OBJ = radius Then
      ' An end exactly on the circumference is returned unchanged; an end outside the circle gives
      ' no candidate.
      endPoint(0) = p2(0) : endPoint(1) = p2(1) : Return True
    ElseIf distance_OBJ > radius Then
      Return False
    End If

    'determine the initial step
    If distance_OBJ < radius - distance_OBJ Then g_step = radius - distance_OBJ Else g_step = distance_OBJ


    ' The first step is the larger of d and radius - d, where d is the end's distance from the
    ' centre. For example, radius 10 and d 4 give a step of 6; if the river points straight away
    ' from the centre, that step lands exactly on the circle, and the check below accepts it at
    ' once.
    Dim x_current As Double = p2(0)
    Dim y_current As Double = p2(1)
    Dim length_current As Double = 0
    Dim distance_current As Double = distance_OBJ

    ' The inner loop steps along the unit direction (p2 - p1) / dist until it leaves the circle,
    ' keeping the last inside position in the *_current variables. The step is then halved and
    ' marching resumes from there. It stops when the step falls below radius / 1000 or lands
    ' exactly on the circumference, so the result is the last inside point. dist must be nonzero,
    ' which Extend_Ends ensures.
    While g_step >= radius / 1000
      dx = x_current : dy = y_current : length = length_current : distance_OBJ = distance_current
      While distance_OBJ < radius
        x_current = dx : y_current = dy : length_current = length : distance_current = distance_OBJ
        length = length + g_step
        dx = p2(0) + length * (p2(0) - p1(0)) / dist
        dy = p2(1) + length * (p2(1) - p1(1)) / dist
        distance_OBJ = Math.Sqrt((dx - x0) * (dx - x0) + (dy - y0) * (dy - y0))
      End While
      If distance_OBJ = radius Then
        x_current = dx
        y_current = dy
        length_current = length
        Exit While
      End If
      g_step = g_step / 2
    End While

    endPoint(0) = x_current
    endPoint(1) = y_current
    Return True
  End Function

  'Extend a river onto a region with a polygon shape
  Private Function Extend_EndPoint(ByVal aPolygon As OneRegionPolygon, ByVal p1() As Double, ByVal p2() As Double, _
    ByVal dist As Double, ByRef endPoint() As Double) As Boolean
    Dim endPoint_Shortest(1) As Double
    Dim endPoint_Candidate(1) As Double
    Dim p_PolygonVertexBefore(1) As Double
    Dim p_PolygonVertexAfter(1) As Double
    Dim length As Double
    Dim shortest As Double = -1
    Dim pointExist As Boolean = False

    If aPolygon Is Nothing OrElse aPolygon.nVertex < 1 Then Return False

    'Need to search each point for connection
    For i = 0 To aPolygon.nVertex - 1 'nVertex -1 because a line is small elements
      ' For i = 0 the last vertex is paired with the first, so the polygon's closing edge is
      ' tested too.
      If i = 0 Then
        p_PolygonVertexBefore(0) = aPolygon.pVertex(aPolygon.nVertex - 1).X
        p_PolygonVertexBefore(1) = aPolygon.pVertex(aPolygon.nVertex - 1).Y
      Else
        p_PolygonVertexBefore(0) = aPolygon.pVertex(i - 1).X
        p_PolygonVertexBefore(1) = aPolygon.pVertex(i - 1).Y
      End If
      p_PolygonVertexAfter(0) = aPolygon.pVertex(i).X
      p_PolygonVertexAfter(1) = aPolygon.pVertex(i).Y

      ' A zero-length edge, from repeated vertices, is tested as a point.
      If p_PolygonVertexBefore(0) = p_PolygonVertexAfter(0) AndAlso p_PolygonVertexBefore(1) = p_PolygonVertexAfter(1) Then
        pointExist = Extend_EndPoint(p1, p2, p_PolygonVertexBefore, endPoint_Candidate)
        If pointExist Then
          length = Math.Sqrt((endPoint_Candidate(0) - p2(0)) * (endPoint_Candidate(0) - p2(0)) + (endPoint_Candidate(1) - p2(1)) * (endPoint_Candidate(1) - p2(1)))
          If shortest < 0 OrElse length < shortest Then
            endPoint_Shortest(0) = endPoint_Candidate(0) : endPoint_Shortest(1) = endPoint_Candidate(1)
            shortest = length
          End If
        End If
      Else
        pointExist = Extend_EndPoint(p1, p2, p_PolygonVertexBefore, p_PolygonVertexAfter, endPoint_Candidate)
        If pointExist Then
          length = Math.Sqrt((endPoint_Candidate(0) - p2(0)) * (endPoint_Candidate(0) - p2(0)) + (endPoint_Candidate(1) - p2(1)) * (endPoint_Candidate(1) - p2(1)))
          If shortest < 0 OrElse length < shortest Then
            endPoint_Shortest(0) = endPoint_Candidate(0) : endPoint_Shortest(1) = endPoint_Candidate(1)
            shortest = length
          End If
        End If
      End If
    Next

    ' Returns the hit nearest to p2 over all edges; with no hit, endPoint keeps its previous
    ' content.
    If shortest < 0 Then
      pointExist = False
    Else
      endPoint(0) = endPoint_Shortest(0) : endPoint(1) = endPoint_Shortest(1)
      pointExist = True
    End If
    Return pointExist
  End Function

  'Trying to extend a river by one point toward a point (the second point of the last line-segment of the river),
  'and make it on a line or a circle of a region, or onto another river
  Private Function Extend_EndPoint(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal index As Integer, ByVal p1() As Double, _
    ByVal p2() As Double, ByVal dist As Double) As Double()
    Dim endPoint(1) As Double
    Dim endPoint_Candidate(1) As Double
    Dim length As Double
    Dim shortest As Double = -1

    'initialize endPoint and endPoint_Candidate to be the end point of the river
    endPoint(0) = p2(0) : endPoint(1) = p2(1)
    ' If no target is hit, the unchanged end p2 is returned, and Extend_Ends then rejects it
    ' because it is not more than 0.001 away.
    endPoint_Candidate(0) = p2(0) : endPoint_Candidate(1) = p2(1)

    ' Every polygon and circle of every region is tried, then every other river. The nearest hit
    ' wins, and a hit at zero distance ends the search early. endPoint serves only as scratch
    ' space, written by each overload on success.
    For i = 0 To svDataSource.RegionInfoList.Count - 1
      Dim aRegion As OneRegion = CType(svDataSource.RegionInfoList(i), OneRegion)

      For j = 0 To aRegion.PolygonList.Count - 1
        Dim aPolygon As OneRegionPolygon = CType(aRegion.PolygonList(j), OneRegionPolygon)

        If Extend_EndPoint(aPolygon, p1, p2, dist, endPoint) Then
          length = Math.Sqrt((endPoint(0) - p2(0)) * (endPoint(0) - p2(0)) + (endPoint(1) - p2(1)) * (endPoint(1) - p2(1)))
          If shortest < 0 OrElse length < shortest Then
            shortest = length
            endPoint_Candidate(0) = endPoint(0)
            endPoint_Candidate(1) = endPoint(1)
            If shortest <= 0 Then Return endPoint_Candidate
          End If
        End If
      Next

      For j = 0 To aRegion.CircleList.Count - 1
        Dim aCircle As OneRegionCircle = CType(aRegion.CircleList(j), OneRegionCircle)
        If Extend_EndPoint(aCircle, p1, p2, dist, endPoint) Then
          length = Math.Sqrt((endPoint(0) - p2(0)) * (endPoint(0) - p2(0)) + (endPoint(1) - p2(1)) * (endPoint(1) - p2(1)))
          If shortest < 0 OrElse length < shortest Then
            shortest = length
            endPoint_Candidate(0) = endPoint(0)
            endPoint_Candidate(1) = endPoint(1)
            If shortest <= 0 Then Return endPoint_Candidate
          End If
        End If
      Next
    Next

    'connect a river to another river
    Dim theRiver As OneRiver
    For i = 0 To svDataSource.RiverInfoList.Count - 1
      ' index must be this river's own position in RiverInfoList; otherwise the river would be
      ' matched against its own segments.
      If i <> index Then  'the river to be extended
        theRiver = CType(svDataSource.RiverInfoList(i), OneRiver)
        If Extend_EndPoint(theRiver, p1, p2, dist, endPoint) Then
          length = Math.Sqrt((endPoint(0) - p2(0)) * (endPoint(0) - p2(0)) + (endPoint(1) - p2(1)) * (endPoint(1) - p2(1)))
          If shortest < 0 OrElse length < shortest Then
            shortest = length
            endPoint_Candidate(0) = endPoint(0)
            endPoint_Candidate(1) = endPoint(1)
            If shortest <= 0 Then Return endPoint_Candidate
          End If
        End If
      End If
    Next

    Return endPoint_Candidate

  End Function

  'Trying to extend all the river to another river and region, by one point toward a point(two end points of he river),
  Public Sub Extend_Ends(objSYMENIAModel As Model.LanroRenModel, index As Integer)

    ' A river needs at least one segment to define a direction, and a model to search against.
    If nVertex < 2 OrElse objSYMENIAModel Is Nothing Then Return
    Dim p_First(1), p_Second(1), p_Extended(1) As Double
    Dim dist As Double

    ' The tail end comes first: the ray runs from the second-to-last vertex through the last one.
    p_Second(0) = Positions(nVertex - 2).X
    p_Second(1) = Positions(nVertex - 2).Y
    p_Extended(0) = Positions(nVertex - 1).X
    p_Extended(1) = Positions(nVertex - 1).Y

    dist = Math.Sqrt((p_Extended(0) - p_Second(0)) * (p_Extended(0) - p_Second(0)) +
                     (p_Extended(1) - p_Second(1)) * (p_Extended(1) - p_Second(1)))

    ' Largest allowed extension. For example, a bounding box 20000 wide and 8000 high gives 20000
    ' / 5000 = 4, and a very small model is held to at least 0.001.
    Dim delta = Math.Max(Math.Max(objSYMENIAModel.svFEModelDataSource.BoundingBox.DeltaX,
    objSYMENIAModel.svFEModelDataSource.BoundingBox.DeltaY) / 5000, 0.001)
    delta.RoundToFullDec()
    Dim striatedPoints As Boolean = False
    If dist > 0 Then
      p_First = Extend_EndPoint(objSYMENIAModel.svFEModelDataSource, index, p_Second, p_Extended, dist)
      ' An end that already lies on a region boundary is left where it is.
      If objSYMENIAModel.svFEModelDataSource.PointOnRegionBoundary(p_Extended(0), p_Extended(1)) = -1 Then
        Dim vd As New SVCommon.Geometry.Vector2d(p_First(0), p_First(1))
        ' A vertex is added only when the target is more than 0.001 and less than delta away, so
        ' distant features and the unchanged end are both ignored.
        If vd.DistanceTo(p_Extended(0), p_Extended(1)) > 0.001 AndAlso vd.DistanceTo(p_Extended(0), p_Extended(1)) < delta Then
          Dim newpoint As GeneralDEF.GRID_Z
          Dim theFlag = False
          newpoint = objSYMENIAModel.svFEModelDataSource.GetElevationForOnePointAtTopSurface(p_First(0), p_First(1), 0, theFlag)
          ' The new vertex gets a fresh unique key and its Z from the top surface at the target
          ' XY.
          Dim newVector As New SVCommon.Geometry.Vector3d(objSYMENIAModel.svFEModelDataSource.GetUniqueIndexID(), p_First(0), p_First(1), newpoint.Z)

          Positions.Add(newVector)
          nVertex += 1
          Dim _pointSettingsList = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings
          ' The new last vertex inherits the node spacing of the old last vertex.
          Dim spacing As Single = _pointSettingsList.ItemByKey(Positions(nVertex - 2).Key).NodeSpacing
          _pointSettingsList.ItemByKey(newVector.Key).NodeSpacing = spacing
          ' When that spacing was -1 and the old last vertex has a predecessor, the old last
          ' vertex takes the predecessor's spacing instead; the new vertex keeps -1.
          If nVertex - 2 > 0 AndAlso spacing = -1 Then
            _pointSettingsList.ItemByKey(Positions(nVertex - 2).Key).NodeSpacing = _pointSettingsList.ItemByKey(Positions(nVertex - 3).Key).NodeSpacing
          End If
          _pointSettingsList = Nothing
          striatedPoints = True
        End If
      End If
    End If

    ' The head end is mirrored here, with the ray running from vertex 1 through vertex 0;
    ' appending at the tail has not moved these two.
    p_Second(0) = Positions(1).X
    p_Second(1) = Positions(1).Y
    p_Extended(0) = Positions(0).X
    p_Extended(1) = Positions(0).Y

    dist = Math.Sqrt((p_Extended(0) - p_Second(0)) * (p_Extended(0) - p_Second(0)) +
                     (p_Extended(1) - p_Second(1)) * (p_Extended(1) - p_Second(1)))

    If dist > 0 Then
      p_First = Extend_EndPoint(objSYMENIAModel.svFEModelDataSource, index, p_Second, p_Extended, dist)
      If objSYMENIAModel.svFEModelDataSource.PointOnRegionBoundary(p_Extended(0), p_Extended(1)) = -1 Then
        Dim vd As New SVCommon.Geometry.Vector2d(p_First(0), p_First(1))
        If vd.DistanceTo(p_Extended(0), p_Extended(1)) > 0.001 AndAlso vd.DistanceTo(p_Extended(0), p_Extended(1)) < delta Then
          Dim newpoint As GeneralDEF.GRID_Z
          Dim theFlag = False
          newpoint = objSYMENIAModel.svFEModelDataSource.GetElevationForOnePointAtTopSurface(p_First(0), p_First(1), 0, theFlag)
          Dim newVector As New SVCommon.Geometry.Vector3d(objSYMENIAModel.svFEModelDataSource.GetUniqueIndexID(), p_First(0), p_First(1), newpoint.Z)

          ' Inserting at the front shifts the old first vertex to index 1, and its spacing is
          ' copied to the new vertex.
          Positions.Insert(0, newVector)
          nVertex += 1
          Dim _pointSettingsList = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings
          Dim spacing = _pointSettingsList.ItemByKey(Positions(1).Key).NodeSpacing
          _pointSettingsList.ItemByKey(newVector.Key).NodeSpacing = spacing
          striatedPoints = True
        End If
      End If
    End If
    If Positions.Count >= 2 Then
      Dim interpoint As New SVCommon.Geometry.Vector2d
      Dim firstPoint = Positions(0)
      Dim lastPoint = Positions(Positions.Count - 1)
      ' PointOnRegionBoundary returns a 1-based region index, hence regionNumber - 1, and -1 when
      ' the point is on no boundary. Only the first polygon of that region is checked.
      Dim regionNumber As Integer = objSYMENIAModel.svFEModelDataSource.PointOnRegionBoundary(firstPoint.X, firstPoint.Y, 0.001)
      Dim relativePosition As Double
      If regionNumber > 0 Then
        Dim boundaryRegion As OneRegion = objSYMENIAModel.svFEModelDataSource.RegionInfoList(regionNumber - 1)
        Dim polygon0 As OneRegionPolygon = boundaryRegion.PolygonList.Item(0)
        For ii = 0 To polygon0.pVertex.Count - 1
          Dim Segmentpoint1 = polygon0.pVertex(ii)
          Dim Segmentpoint2 = polygon0.pVertex((ii + 1) Mod polygon0.pVertex.Count)
          ' An end within 0.001 of a boundary is moved onto each edge of that polygon for which
          ' PointLineSegmentIntersection succeeds with relativePosition below 1e-6. The result is
          ' rounded to nine decimals, and a later matching edge overwrites an earlier one.
          If firstPoint.ToVector2d.PointLineSegmentIntersection(Segmentpoint1, Segmentpoint2, interpoint, relativePosition) Then
            If relativePosition < 0.000001 Then
              interpoint.Round(9)
              Positions(0).X = interpoint.X
              Positions(0).Y = interpoint.Y
            End If
          End If
        Next
      End If
      ' Same snapping for the last vertex, using whichever region boundary it lies on.
      regionNumber = objSYMENIAModel.svFEModelDataSource.PointOnRegionBoundary(lastPoint.X, lastPoint.Y, 0.001)
      If regionNumber > 0 Then
        Dim boundaryRegion As OneRegion = objSYMENIAModel.svFEModelDataSource.RegionInfoList(regionNumber - 1)
        Dim polygon0 As OneRegionPolygon = boundaryRegion.PolygonList.Item(0)
        For ii = 0 To polygon0.pVertex.Count - 1
          Dim Segmentpoint1 = polygon0.pVertex(ii)
          Dim Segmentpoint2 = polygon0.pVertex((ii + 1) Mod polygon0.pVertex.Count)
          If lastPoint.ToVector2d.PointLineSegmentIntersection(Segmentpoint1, Segmentpoint2, interpoint, relativePosition) Then
            If relativePosition < 0.000001 Then
              interpoint.Round(9)
              Positions(Positions.Count - 1).X = interpoint.X
              Positions(Positions.Count - 1).Y = interpoint.Y
            End If
          End If
        Next
      End If
    End If
    ' When a vertex was added, every vertex is marked Selected; these flags are not written to
    ' XML.
    If striatedPoints Then
        For ii = 0 To Me.nVertex - 1
            Positions(ii).Selected = True
        Next
    End If
  End Sub

  ''' <summary>
  ''' Builds a polyline node from the vertices, either as stored or draped over the ground surface
  ''' when one is given.
  ''' </summary>
  Public Overloads Function ToEntity(key As Integer, ground As SYMENIAEntities.GeometryNode, name As String) As GeometryNode
    Dim list As New SVCommon.Geometry.Polygon3d

    Dim ni As Integer
    For ii = 0 To Positions.Count - 2
      ni = ii + 1
      Dim v1 = Positions(ii)
      Dim v2 = Positions(ni)
      ' Nothing entries are skipped: ni advances to the next vertex that is not Nothing, though
      ' never past the last index.
      While v2 Is Nothing AndAlso ni < Positions.Count - 1
        ni += 1
        v2 = Positions(ni)
      End While

      ' Without a ground surface the vertices are used as stored. The far vertex is appended only
      ' in the final pass, so each vertex appears once.
      If ground Is Nothing Then
        If v1 IsNot Nothing Then list.Add(New SVCommon.Geometry.Vector3d(v1))
        If v2 IsNot Nothing AndAlso ii = Positions.Count - 2 Then
          list.Add(v2)
        End If


      ElseIf v1 IsNot Nothing AndAlso v2 IsNot Nothing Then 'only project points
        ' Each segment is projected onto the ground and its points appended. An empty projection
        ' falls back to Positions3D at ii and ni, which must therefore hold entries at those
        ' indices.
        Dim Proj As SVCommon.Geometry.Polygon3d = ModelGeometry.ProjectLineOnSurface(ground, v1.ToVector2d, v2.ToVector2d)

        If Proj.Count > 0 Then
          list.AddRange(Proj)
        Else
          list.AddRange({Positions3D(ii), Positions3D(ni)})

        End If

      End If
    Next
    ' The node carries LineKey and is visible according to ShowRiver. It is shown in all six
    ' listed views and can be selected as a whole, by segment or by point, but not by cell.
    Dim node As New GeometryNode(key, name, GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE, list) With {.LineKey = LineKey, .Visible = ShowRiver}
    With node
      .PerSceneVisibility = New Dictionary(Of SYMENIADataSource.DisplayView, Boolean) From {
        {SYMENIADataSource.DisplayView.PlanView, True},
        {SYMENIADataSource.DisplayView.XYZView, True},
        {SYMENIADataSource.DisplayView.XZSlice, True},
        {SYMENIADataSource.DisplayView.YZSlice, True},
        {SYMENIADataSource.DisplayView.SDSlice, True},
        {SYMENIADataSource.DisplayView.XYZFlyby, True}}
      .SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
      .SelectionModeEnabled(GeneralDEF.SelectionMode.LineSegments) = True
      .SelectionModeEnabled(GeneralDEF.SelectionMode.Points) = True
      .SelectionModeEnabled(GeneralDEF.SelectionMode.ObjectCells) = False
    End With
    Return node

  End Function


End Class

End Namespace
