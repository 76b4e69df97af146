Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Xml
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Extensions.CloneExtensions
Imports SYMENIA.SYMENIAUtilities

Namespace CalroTec.Geometry
    ''' <summary>
    ''' Class defining a 2D polygon.  Vertices are stored in CCW order.
    ''' Polygons can be but are not by default auto-closing.  These routines will
    ''' treat a polygon as auto-closing regardless.
    ''' </summary>
    <Serializable>
    <XmlRoot("Polygon")>
    Public Class Polygon2d
        Inherits List(Of Vector2d)
        Implements ICloneable, AcceptsVisitors, IDeepCopy

#Region "Constructors"

        Public Sub New()
        End Sub

        Public Sub New(key As Integer)
            _key = key
        End Sub

        Public Sub New(data As Double(,))
            ' data is 2 by N: row 0 holds X, row 1 holds Y, and each column is one vertex.
            If data.GetLength(0) <> 2 Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly two elements in the first dimension")

            For index = 0 To data.GetLength(1) - 1
                Add(New Vector2d(data(0, index), data(1, index)))
            Next
        End Sub

        Public Sub New(key As Integer, data As Double(,))
            If data.GetLength(0) <> 2 Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly two elements in the first dimension")

            _key = key
            For index = 0 To data.GetLength(1) - 1
                Add(New Vector2d(data(0, index), data(1, index)))
            Next
        End Sub

        Public Sub New(data As Double(,), n As Integer)
            If data.GetLength(0) <> 2 Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly two elements in the first dimension")
            If data.GetLength(1) < n Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length N=" & n)

            For index = 0 To n - 1
                Add(New Vector2d(data(0, index), data(1, index)))
            Next
        End Sub

        Public Sub New(key As Integer, data As Double(,), n As Integer)
            If data.GetLength(0) <> 2 Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly two elements in the first dimension")
            If data.GetLength(1) < n Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length N=" & n)

            _key = key
            For index = 0 To n - 1
                Add(New Vector2d(data(0, index), data(1, index)))
            Next
        End Sub

        Public Sub New(data As Double(,), start As Integer, n As Integer)
            If data.GetLength(0) <> 2 Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly two elements in the first dimension")
            ' start must be an existing column even when n is 0, so an empty array always throws
            ' here.
            If start < 0 OrElse start > data.GetLength(1) - 1 Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified start index S=" & start)
            If data.GetLength(1) < start + n Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length S+N=" & (start + n))

            For index = start To start + n - 1
                Add(New Vector2d(data(0, index), data(1, index)))
            Next
        End Sub

        Public Sub New(key As Integer, data As Double(,), start As Integer, n As Integer)
            If data.GetLength(0) <> 2 Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly two elements in the first dimension")
            If start < 0 OrElse start > data.GetLength(1) - 1 Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified start index S=" & start)
            If data.GetLength(1) < start + n Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length S+N=" & (start + n))

            _key = key
            For index = start To start + n - 1
                Add(New Vector2d(data(0, index), data(1, index)))
            Next
        End Sub

        Public Sub New(points As IEnumerable(Of Vector2d))
            For Each pt In points
                Add(New Vector2d(pt))
            Next
        End Sub

        Public Sub New(points As IEnumerable(Of Vec2))
            For Each pt In points
                Add(New Vector2d(pt.X, pt.Y))
            Next
        End Sub

        ''' <summary>
        ''' Copy constructor.
        ''' </summary>
        ''' <param name="p">Polygon to copy.</param>
        Public Sub New(p As Polygon2d)
            MemberCopy(p)
        End Sub

        Public Sub New(key As Integer, p As Polygon2d)
            MemberCopy(p)
            ' The key is set after MemberCopy because MemberCopy overwrites _key with the source
            ' polygon's key.
            _key = key
        End Sub

        Public Sub New(p As IList(Of Vector2d), n As Integer)
            If p.Count < n Then Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length N=" & n)

            For index = 0 To n - 1
                Add(New Vector2d(p(index)))
            Next index
        End Sub

        Public Sub New(p As Points2)
            For index = 0 To p.Count - 1
                Add(New Vector2d(p(index).X, p(index).Y))
            Next index
        End Sub

        Public Sub New(key As Integer, p As IList(Of Vector2d), n As Integer)
            If p.Count < n Then Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length N=" & n)

            _key = key
            For index = 0 To n - 1
                Add(New Vector2d(p(index)))
            Next index
        End Sub

        Public Sub New(p As IList(Of Vector2d), start As Integer, n As Integer)
            ' start must be an existing index even when n is 0, so an empty list always throws
            ' here.
            If start < 0 OrElse start > p.Count - 1 Then Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified start index S=" & start)
            If p.Count < start + n Then Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length S+N=" & (start + n))

            For index = start To start + n - 1
                Add(New Vector2d(p(index)))
            Next index
        End Sub

        Public Sub New(key As Integer, p As IList(Of Vector2d), start As Integer, n As Integer)
            If start < 0 OrElse start > p.Count - 1 Then Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified start index S=" & start)
            If p.Count < start + n Then Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length S+N=" & (start + n))

            _key = key
            For index = start To start + n - 1
                Add(New Vector2d(p(index)))
            Next index
        End Sub

        Public Function ToPolygon3d() As Polygon3d
            Dim p = New Polygon3d()
            ' Capacity is only raised, to avoid regrowth while adding, and never lowered.
            p.Capacity = Math.Max(p.Capacity, Count)
            For Each v In Me
                p.Add(New Vector3d(v))
            Next
            Return p
        End Function

        Public Function ToPolygon2f() As Polygon2f
            Dim p2f = New Polygon2f()
            p2f.Capacity = Math.Max(p2f.Capacity, Count)
            For Each v In Me
                ' CSng keeps about seven significant digits. A survey coordinate such as
                ' 1234567.89 becomes 1234567.875.
                p2f.Add(New Vector2f(CSng(v.X), CSng(v.Y)))
            Next
            Return p2f
        End Function

        Public Function ToPoly2() As Poly2
            Dim p2 = New Poly2(Count)
            For i = 0 To Count - 1
                ' Indexes 0 to Count - 1 are assigned, so Poly2(Count) must provide that many
                ' slots.
                p2(i) = New Vec2(Me(i).X, Me(i).Y)
            Next
            Return p2
        End Function

#End Region

#Region "Key Maintenance"

        Private Const INVALID_KEY As Integer = -1
        ''' <summary>
        ''' A new polygon starts unsaved until MarkAsSaved is called.
        ''' </summary>
        Private _notSaved As Boolean = True
        Private _key As Integer = INVALID_KEY

        ''' <summary>
        ''' The database key used to retrieve this point from a parent Polygon2d
        ''' </summary>
        <XmlIgnore>
        Public Property Key As Integer
            Get
                Return _key
            End Get

            Set(value As Integer)
                ' The flag is raised only when the key actually changes.
                If _key <> value Then
                    _key = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' To write string to file
        ''' </summary>
        <XmlAttribute("Key")>
        Public Property XMLKey As String
            Get
                ' Returning Nothing makes XmlSerializer omit the Key attribute, so an invalid key
                ' is never written.
                If _key = INVALID_KEY Then
                    Return Nothing
                Else
                    Return _key.ToString()
                End If
            End Get

            Set(value As String)
                ' A missing or unparsable attribute resets the key to INVALID_KEY. A stored "-1"
                ' parses to the same value, so it cannot be told apart from no key.
                Dim key As Integer = INVALID_KEY
                If Integer.TryParse(value, key) Then
                    If _key <> key Then
                        _key = key
                        _notSaved = True
                    End If
                ElseIf _key <> INVALID_KEY Then
                    _key = INVALID_KEY
                    _notSaved = True
                End If
            End Set
        End Property

#End Region

#Region "AcceptsVisitors"

        Public Function TriangulationMode() As Triangulation.TriangulationMode
            Return Triangulation.TriangulationMode.Polygon
        End Function

#End Region

#Region "ICloneable"

        Public Function Clone() As Object Implements ICloneable.Clone
            ' Clone and DeepCopy both use the copy constructor, so they give the same result, key
            ' included.
            Return New Polygon2d(Me)
        End Function

#End Region

#Region "IDeepCopy"

        Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
            Return New Polygon2d(Me)
        End Function

#End Region

#Region "AcceptsVisitors"

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

#End Region

#Region "IList Overrides"

        ''' <summary>
        ''' These members hide the List(Of Vector2d) members by signature rather than override them.
        ''' Only calls made through a Polygon2d reference set _notSaved. The same call through a
        ''' List(Of Vector2d) or IList reference changes the points without marking the polygon
        ''' unsaved. Clear is not hidden and never sets the flag.
        ''' </summary>
        Public Overloads Sub Add(item As Vector2d)
            MyBase.Add(item)
            _notSaved = True
        End Sub

        Public Overloads Sub Insert(index As Integer, item As Vector2d)
            MyBase.Insert(index, item)
            _notSaved = True
        End Sub

        Public Overloads Function Remove(item As Vector2d) As Boolean
            ' The flag is set before the call, so it is raised even when the item is not found and
            ' False is returned.
            _notSaved = True
            Return MyBase.Remove(item)
        End Function

        Public Overloads Sub RemoveAt(index As Integer)
            MyBase.RemoveAt(index)
            _notSaved = True
        End Sub

        Default Public Overloads Property Item(index As Integer) As Vector2d
            Get
                Return MyBase.Item(index)
            End Get
            Set(value As Vector2d)
                MyBase.Item(index) = value
                _notSaved = True
            End Set
        End Property

        Public Overloads Sub Reverse()
            MyBase.Reverse()
            _notSaved = True
        End Sub

        Public Overloads Sub Reverse(index As Integer, count As Integer)
            MyBase.Reverse(index, count)
            _notSaved = True
        End Sub

        Public Overloads Sub Sort()
            MyBase.Sort()
            _notSaved = True
        End Sub

        Public Overloads Sub Sort(comparer As IComparer(Of Vector2d))
            MyBase.Sort(comparer)
            _notSaved = True
        End Sub

        Public Overloads Sub Sort(index As Integer, count As Integer, comparer As IComparer(Of Vector2d))
            MyBase.Sort(index, count, comparer)
            _notSaved = True
        End Sub

        Public Overloads Sub Sort(comparison As Comparison(Of Vector2d))
            MyBase.Sort(comparison)
            _notSaved = True
        End Sub

#End Region

#Region "Added Methods"

        Public Sub SortByLength()
            MyBase.Sort(New Vector2dByLengthComparer())
            _notSaved = True
        End Sub

        Public Sub SortByDistanceTo(origin As Vector2d)
            ' Generate list of distance<->value.
            Dim sortList = New List(Of KeyValuePair(Of Double, Vector2d))
            Dim dist As Double
            For Each v As Vector2d In Me
                dist = v.DistanceTo(origin)
                sortList.Add(New KeyValuePair(Of Double, Vector2d)(dist, v))
            Next
            ' Sort list by distance.
            sortList.Sort(New Vector2dPairComparer())
            ' Copy sorted values back into original list.
            Clear()
            For Each item As KeyValuePair(Of Double, Vector2d) In sortList
                ' Clear does not set _notSaved, but each Add here does.
                Add(item.Value)
            Next
            _notSaved = True
        End Sub

        Public Sub SortByX()
            Sort(New Vector2dByXComparer())
            _notSaved = True
        End Sub

        Public Sub SortByY()
            Sort(New Vector2dByYComparer())
            _notSaved = True
        End Sub

        Public Function ContainsX(x As Double) As Boolean
            For Each v In Me
                If v.X = x Then Return True
            Next
            Return False
        End Function

        Public Function ContainsY(y As Double) As Boolean
            For Each v In Me
                If v.Y = y Then Return True
            Next
            Return False
        End Function

        Public Overloads Function Contains(tv As Vector2d) As Boolean
            For Each t In Me
                ' Matching is exact, with no tolerance.
                If t.X = tv.X AndAlso t.Y = tv.Y Then Return True
            Next

            Return False
        End Function

        Public Overloads Function Contains(tv As Vector2d, ByRef index As Integer) As Boolean
            Dim i As Integer = 0
            For Each t In Me
                If t.X = tv.X AndAlso t.Y = tv.Y Then
                    ' index is left unchanged when no match is found.
                    index = i
                    Return True
                End If
                i += 1
            Next
            Return False
        End Function

        Public Overloads Function Contains(x As Double, y As Double) As Boolean
            For Each t In Me
                If t.X = x AndAlso t.Y = y Then Return True
            Next
            Return False
        End Function

        Public Overloads Function Contains(x As Double, y As Double, ByRef index As Integer) As Boolean
            Dim i As Integer = 0
            For Each t In Me
                If t.X = x AndAlso t.Y = y Then
                    ' index is left unchanged when no match is found.
                    index = i
                    Return True
                End If
                i += 1
            Next
            Return False
        End Function

        Public Sub Round(decimalPlaces As Integer)
            For Each v In Me
                v.Round(decimalPlaces)
            Next
        End Sub

        Public Sub Range(minimum As Double, maximum As Double)
            For Each v In Me
                v.Range(minimum, maximum)
            Next
        End Sub

        ''' <summary>
        ''' Calculates the area of the 2D polygon using the shoelace formula.  Formula works with either
        ''' clockwise or counterclockwise ordered points.  Returned value is always positive.
        ''' </summary>
        ''' <returns>The area of the 2D polygon.</returns>
        Public Function Area() As Double
            Return Math.Abs(TestPolygon())
        End Function

        ''' <summary>
        ''' Test a polygon for clockwise vertex ordering.
        ''' </summary>
        ''' <returns>True if vertices are ordered CW wrt cartesian axes X=right, Y=up.</returns>
        Public Function IsClockwisePolygon() As Boolean
            ' Zero area counts as clockwise. Empty polygons, polygons of one or two points and
            ' collinear polygons therefore report True.
            Return TestPolygon() <= 0
        End Function

        ''' <summary>
        ''' Calculates "area" of "polygon" defined by series of vertices. If area is positive, vertices are
        ''' ordered CCW wrt cartesian viewer with axes X=right, Y=up.  If area is negative, polygon vertex order is CW wrt axes.
        ''' </summary>
        ''' <returns>The signed area.</returns>
        Private Function TestPolygon() As Double
            ' Shoelace sum. (i + 1) Mod Count joins the last vertex back to the first. Example:
            ' the unit square (0,0), (1,0), (1,1), (0,1) sums 0 + 1 + 1 + 0 = 2, giving area 1,
            ' positive for CCW. An empty list skips the loop and returns 0, so Mod never divides
            ' by zero. One or two vertices also give 0.
            Dim area As Double = 0

            For i = 0 To Count - 1
                area += Item(i).X * Item((i + 1) Mod Count).Y - Item((i + 1) Mod Count).X * Item(i).Y
            Next i
            Return area / 2
        End Function

        ''' <summary>
        ''' Check if a vertex is convex.  Requires correct value for isClockwisePolygon.
        ''' </summary>
        ''' <param name="item">The vertex to check.</param>
        ''' <param name="isClockwisePolygon">True if the polygon is ordered clockwise.</param>
        ''' <returns>Convexity of a vertex in a polygon.</returns>
        Public Function IsPolygonVertexConvex(item As Integer, isClockwisePolygon As Boolean) As Boolean
            ' item must be 0 to Count - 1. Adding Count before subtracting keeps the previous
            ' index non-negative for item 0.
            Dim x = Me((item + Count - 1) Mod Count)
            Dim y = Me(item)
            Dim z = Me((item + 1) Mod Count)
            ' area is twice the signed area of the triangle previous, item, next. It is positive
            ' for a left turn and negative for a right turn. A straight vertex (area 0) counts as
            ' convex for a clockwise polygon and not convex for a counterclockwise one.
            Dim area = 0.0 + (x.X * y.Y - y.X * x.Y) + (y.X * z.Y - z.X * y.Y) + (z.X * x.Y - x.X * z.Y)
            If area <= 0.0 Then 'No more than 180 degrees.
                If isClockwisePolygon Then
                    Return True
                Else
                    Return False
                End If
            Else
                If isClockwisePolygon Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        Public Function PointOnPolygonBoundary(v As Vector2d) As Boolean
            Return PointOnPolygonBoundary(v.X, v.Y, 0.0005)
        End Function

        Public Function PointOnPolygonBoundary(x As Double, y As Double, Optional tolerance As Double = 0.0005) As Boolean
            ' Fewer than three vertices never form a boundary.
            If Count < 3 Then Return False
            'Skip edges whose bounding box does not contain the point
            For i = 0 To Count - 1
                Dim lastVert As Vector2d = Item(i)
                Dim vert As Vector2d = Item((i + 1) Mod Count)
                ' The box is padded by tolerance so that points near horizontal or vertical edges
                ' still reach the distance test. Such edges have a box of zero height or width.
                If (x >= Math.Min(lastVert.X, vert.X) - tolerance AndAlso x <= Math.Max(lastVert.X, vert.X) + tolerance AndAlso y >= Math.Min(lastVert.Y, vert.Y) - tolerance AndAlso y <= Math.Max(lastVert.Y, vert.Y) + tolerance) Then
                    ' dist is the cross product of the edge with the point. Its magnitude equals
                    ' the perpendicular distance times the edge length, so dist squared is
                    ' compared with tolerance squared times length squared. Example: for edge
                    ' (0,0)-(10,0) and point (5, 0.0004), dist = -0.004 and dist squared =
                    ' 0.000016. That is less than 0.00000025 * 100 = 0.000025, so the point is on
                    ' the boundary.
                    Dim dist As Double = (vert.Y - lastVert.Y) * x - (vert.X - lastVert.X) * y + vert.X * lastVert.Y - vert.Y * lastVert.X
                    ' A zero-length edge never matches because the right-hand side is zero.
                    If (dist * dist < tolerance * tolerance * ((vert.X - lastVert.X) * (vert.X - lastVert.X) + (vert.Y - lastVert.Y) * (vert.Y - lastVert.Y))) Then
                        Return True
                    End If
                End If
            Next i
            Return False
        End Function


        Public Function PointInside(point As Vector2d) As Boolean
            Return PointInside(point.X, point.Y)
        End Function

        ''' <summary>
        ''' Check if point is inside the polygon.  Polygon may be open or closed.  Works with CW or
        ''' CCW as-well-as concave or convex polygons.
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <returns></returns>
        Public Function PointInside(x As Double, y As Double) As Boolean
            Dim result As Boolean = False
            Dim lastIndex As Integer = Count - 1
            For i = 0 To Count - 1
                'Eliminate points that are vertically outside the polygon so they don't affect the result
                If Me(i).Y > y AndAlso Me(lastIndex).Y > y Then
                    ' Visual Basic allows changing i inside the For body; the For resumes from the
                    ' changed value and adds one. This loop skips a run of edges lying entirely
                    ' above y. It leaves lastIndex on the last vertex of the run, so the edge
                    ' (lastIndex, i) that leaves the run is still tested.
                    While i < Count AndAlso Me(i).Y > y AndAlso Item(lastIndex).Y > y
                        lastIndex = i
                        i += 1
                    End While
                ElseIf Me(i).Y < y AndAlso Me(lastIndex).Y < y Then
                    While i < Count AndAlso Me(i).Y < y AndAlso Me(lastIndex).Y < y
                        lastIndex = i
                        i += 1
                    End While
                End If
                ' If a skip run reaches the end of the list, every remaining edge lies wholly
                ' above or below y and cannot cross the ray.
                If i >= Count Then Exit For
                Dim point0 = Me(i)
                Dim point1 = Me(lastIndex)

                ' see if c[i] is above the ray and c[j] below, both left or right
                ' of the target point, or vice versa . . . if the ray from the
                ' target point to the left (or right, depending) crosses the
                ' segment from c[i] to c[j], toggle the boolean variable
                ' 'result', which will be true for convex and false for concave
                ' (standard convex point-in-polygon algorithm).
                ' In short: if c[i] and c[j] are on the opposite sides of the
                ' ray (both left or both right from and on the same horizontal
                ' level as pt), then toggle the boolean 'result'.
                If point1.Y > y Xor point0.Y > y Then
                    ' The Xor guarantees one endpoint is strictly above y and the other is not, so
                    ' point1.Y - point0.Y is never zero here. A crossing counts when both
                    ' endpoints lie right of x, or when the edge meets the horizontal line at or
                    ' right of x. An odd number of crossings means inside.
                    If (point0.X > x AndAlso point1.X > x) OrElse x <= (point1.X - point0.X) * (y - point0.Y) / (point1.Y - point0.Y) + point0.X Then
                        result = Not result
                    End If
                End If
                lastIndex = i
            Next i
            Return result
        End Function

        Public Function PointInsideCheckBoundary(point As Vector2d) As Boolean
            Return PointInsideCheckBoundary(point.X, point.Y)
        End Function

        ''' <summary>
        ''' Check if point is inside the polygon.  Polygon may be open or closed.  Works with CW or
        ''' CCW as-well-as concave or convex polygons.  A point on an edge counts as inside.
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <returns></returns>
        Public Function PointInsideCheckBoundary(x As Double, y As Double) As Boolean
            Dim point0 As Vector2d, point1 As Vector2d
            Dim result As Boolean = False
            Dim lastIndex As Integer = Count - 1
            For i = 0 To Count - 1
                'Eliminate points that are vertically outside the polygon so they don't affect the result
                If Me(i).Y > y AndAlso Me(lastIndex).Y > y Then
                    ' The skip band is widened by 0.00000009. Edges with an endpoint that close to
                    ' y are then not skipped and still reach the on-segment test below.
                    Dim yCheck = y + 0.00000009
                    While i < Count AndAlso Me(i).Y > yCheck AndAlso Me(lastIndex).Y > yCheck
                        lastIndex = i
                        i += 1
                    End While
                ElseIf Me(i).Y < y AndAlso Me(lastIndex).Y < y Then
                    Dim yCheck = y - 0.00000009
                    While i < Count AndAlso Me(i).Y < yCheck AndAlso Me(lastIndex).Y < yCheck
                        lastIndex = i
                        i += 1
                    End While
                End If
                If i >= Count Then Exit For

                point0 = Me(i)
                point1 = Me(lastIndex)

                'Check for the boundary case of located on the bounding box.
                'The original routine would probably throw an overflow error
                'should this be attempted.
                If x >= Math.Min(point0.X, point1.X) - 0.00000009 AndAlso
                   x <= Math.Max(point1.X, point0.X) + 0.00000009 Then
                    Dim dy = point0.Y - point1.Y
                    Dim dx = point0.X - point1.X
                    Dim dist As Double = dy * x - dx * y + point0.X * point1.Y - point0.Y * point1.X
                    ' dist is the cross product, equal to the perpendicular distance times the
                    ' edge length, so squaring both sides avoids a square root. The limit 0.000005
                    ' gives a distance tolerance of about 0.0022 (the square root of 0.000005).
                    ' This is looser than the 0.0005 default of PointOnPolygonBoundary.
                    If (dist * dist < 0.000005 * (dx * dx + dy * dy)) Then
                        ' Return true if pt is ON this segment.
                        Return True
                    End If
                End If

                ' see if c[i] is above the ray and c[j] below, both left or right
                ' of the target point, or vice versa . . . if the ray from the
                ' target point to the left (or right, depending) crosses the
                ' segment from c[i] to c[j], toggle the boolean variable
                ' 'result', which will be true for convex and false for concave
                ' (standard convex point-in-polygon algorithm).
                ' In short: if c[i] and c[j] are on the opposite sides of the
                ' ray (both left or both right from and on the same horizontal
                ' level as pt), then toggle the boolean 'result'.
                If point1.Y > y Xor point0.Y > y Then
                    If point0.X > x AndAlso point1.X > x Then
                        result = Not result
                    Else
                        ' The Xor above makes the endpoint Y values differ, so this division is
                        ' defined.
                        Dim xintersec = (point1.X - point0.X) * (y - point0.Y) / (point1.Y - point0.Y) + point0.X
                        If x < xintersec Then
                            result = Not result
                        End If
                    End If
                End If
                lastIndex = i
            Next i
            Return result
        End Function

        ''' <summary>
        ''' Check if point is inside polygon.  Boundary is considered outside.
        ''' Returns FALSE if point is ON a vertex or edge.
        ''' Returns TRUE if point is inside polygon.
        ''' </summary>
        ''' <param name="v">Point to check</param>
        ''' <returns></returns>
        Public Function PointInsidePolygon(v As Vector2d) As Boolean
            Return PointInsidePolygon(v.X, v.Y)
        End Function

        ''' <summary>
        ''' Check if point is inside polygon.  Boundary is considered outside.
        ''' Returns FALSE if point is ON a vertex or edge.
        ''' Returns TRUE if point is inside polygon.
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <returns></returns>
        Public Function PointInsidePolygon(x As Double, y As Double) As Boolean
            'Return false if vertex count less than three
            If Count < 3 Then Return False
            'Return false if point matches a vertex.
            If Contains(x, y) Then Return False
            'Return false if point within tolerance of edge.
            If PointOnPolygonBoundary(x, y) Then Return False
            Return PointInsidePolygonBase(x, y)
        End Function

        ''' <summary>
        ''' Check if point is inside polygon.  Boundary is considered inside.
        ''' Returns TRUE if point is ON a vertex or edge or inside polygon.
        ''' </summary>
        ''' <param name="v">Point to check</param>
        ''' <returns></returns>
        Public Function PointInsidePolygonIncludeBoundary(v As Vector2d) As Boolean
            Return PointInsidePolygonIncludeBoundary(v.X, v.Y)
        End Function

        ''' <summary>
        ''' Check if point is inside polygon.  Boundary is considered inside.
        ''' Returns TRUE if point is ON a vertex or edge or inside polygon.
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <returns></returns>
        Public Function PointInsidePolygonIncludeBoundary(x As Double, y As Double) As Boolean
            'Return false if vertex count less than three
            If Count < 3 Then Return False

            'Return true if point matches a vertex.
            If Contains(x, y) Then Return True

            'Return true if point within tolerance of edge.
            If PointOnPolygonBoundary(x, y) Then Return True

            Return PointInsidePolygonBase(x, y)
        End Function

        ''' <summary>
        ''' Base algorithm used to find if point is in polygon.  Check angle
        ''' of every supplied vertex from point and sum them.  Inside polygon angles will sum
        ''' to 2*PI, outside will sum to 0.  Each angle calculation results in small rounding
        ''' error.  Use PI as the cutoff to handle error.  Works with open or closed polygons
        ''' clockwise or counter-clockwise.
        ''' </summary>
        ''' <param name="x">X-coordinate of point to check.</param>
        ''' <param name="y">Y-coordinate of point to check.</param>
        ''' <returns>True if point inside polygon.</returns>
        Private Function PointInsidePolygonBase(x As Double, y As Double) As Boolean
            'Return false if vertex count less than three
            If Count < 3 Then Return False

            ' Winding test. Each step in angle between consecutive vertices, wrapped into the
            ' range -PI to PI, is summed. For a point inside, the sum is 2*PI for CCW order or
            ' -2*PI for CW order, hence Math.Abs; outside, it is 0. Example: for a square around
            ' the origin, the vertex angles are -3PI/4, -PI/4, PI/4 and 3PI/4. Each step is PI/2
            ' and the sum is 2*PI. A region wound twice sums to 4*PI and also counts as inside.
            Dim pointAngles = New Double(0 To Count - 1) {}
            For index = 0 To Count - 1
                pointAngles(index) = Math.Atan2(Me(index).Y - y, Me(index).X - x)
            Next

            Dim anglesum = 0.0
            For index = 0 To Count - 1
                ' The wrap picks the smaller turn. A step from 3PI/4 to -3PI/4 becomes +PI/2
                ' rather than -3PI/2. A step of exactly PI or -PI is left unchanged.
                Dim deltaAngle = pointAngles((index + 1) Mod Count) - pointAngles(index)
                Do While deltaAngle > Math.PI
                    deltaAngle -= 2 * Math.PI
                Loop
                Do While deltaAngle < -Math.PI
                    deltaAngle += 2 * Math.PI
                Loop
                anglesum += deltaAngle
            Next

            ' PI lies halfway between 0 and 2*PI, so rounding error in the angles cannot flip the
            ' result.
            If Math.Abs(anglesum) < Math.PI Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Find location for calculations that is good to use as an "inside-point."
        ''' </summary>
        ''' <returns></returns>
        Public Function FindInsidePoint() As Vector2d
            Dim x As Double, y As Double
            If Count = 1 Then
                x = Me(0).X
                y = Me(0).Y
            ElseIf Count = 2 Then
                x = (Me(0).X + Me(1).X) / 2
                y = (Me(0).Y + Me(1).Y) / 2
            ElseIf Count = 3 Then
                ' For a triangle this is halfway from vertex 0 to the midpoint of the opposite
                ' side, which lies inside any non-degenerate triangle. Example: (0,0), (4,0),
                ' (0,4) gives (1,1).
                x = (Me(0).X + (Me(1).X + Me(2).X) / 2) / 2
                y = (Me(0).Y + (Me(1).Y + Me(2).Y) / 2) / 2
            Else
                Dim bb = New BoundingBox2d(Me)
                Dim deltaY = bb.DeltaY
                ' With every vertex on one horizontal line the scanline could never leave it, so
                ' the midpoint of the first two vertices is used, as for two vertices.
                If deltaY = 0 Then Return New Vector2d((Me(0).X + Me(1).X) / 2, Me(0).Y)
                y = bb.MinY + deltaY * 0.2
                ' The scanline moves in steps of 1% of DeltaY until no vertex lies exactly on it.
                ' Every crossing edge then has one end strictly above the line and one strictly
                ' below.
                While ContainsY(y)
                    y += deltaY * 0.01
                End While
                Dim isectx = New List(Of Double)(4)
                For i = 0 To Count - 1
                    Dim pv1 = Me(i)
                    Dim pv2 = Me((i + 1) Mod Count)
                    'If point in range then check for intersection
                    If pv1.Y > y Xor pv2.Y > y Then
                        'Calculate the intersection point
                        Dim scale = (y - pv1.Y) / (pv2.Y - pv1.Y)
                        ' The Xor makes pv1.Y and pv2.Y differ, so the division is defined.
                        isectx.Add(pv1.X + scale * (pv2.X - pv1.X))
                    End If
                Next
                isectx.Sort()
                ' Sorted crossings alternate between entering and leaving the polygon, so the span
                ' between the first two lies inside and its midpoint is returned. At least two
                ' crossings are needed, otherwise isectx(1) throws.
                x = (isectx(0) + isectx(1)) / 2
            End If
            Return New Vector2d(x, y)
        End Function

        ''' <summary>
        ''' Calculates the centroid of a 2D polygon.
        ''' </summary>
        ''' <returns>The centroid</returns>
        Public Function Centroid() As Vector2d
            Dim totalX = 0.0
            Dim totalY = 0.0

            ' The signed area is used so orientation cancels: reversing the vertices flips the
            ' sign of both d and area. Example: the unit square (0,0), (1,0), (1,1), (0,1) gives
            ' area 1 and totalX = totalY = 3, so the centroid is (0.5, 0.5). With zero area, as
            ' for an empty list or collinear points, the Double division gives NaN or infinity
            ' rather than throwing.
            Dim area = TestPolygon()

            For i = 0 To Count - 1

                Dim i2 = (i + 1) Mod Count

                Dim d = (Item(i).X * Item(i2).Y - Item(i2).X * Item(i).Y)

                totalX += (Item(i).X + Item(i2).X) * d
                totalY += (Item(i).Y + Item(i2).Y) * d
            Next i
            totalX /= 6 * area
            totalY /= 6 * area
            Return New Vector2d(totalX, totalY)
        End Function

        ''' <summary>
        ''' Check intersection of polygon with a line.
        ''' </summary>
        ''' <param name="linePoint"></param>
        ''' <param name="lineDirection"></param>
        ''' <returns></returns>
        Public Function IntersectWithLine(linePoint As Vector2d, lineDirection As Vector2d) As List(Of Vector2d)
            'Ridiculously large length - Quick & dirty method.
            Dim endPt = linePoint + 500000000.0 * lineDirection
            Dim startPt = linePoint - 500000000.0 * lineDirection
            Return IntersectWithLineSegment(New LineSegment2d(endPt, startPt))
        End Function

        ''' <summary>
        ''' Check intersection of polygon with line segment.
        ''' </summary>
        ''' <param name="segment">Line segment to check.  Two points needed.</param>
        ''' <returns>List of intersection points.</returns>
        Public Function IntersectWithLineSegment(segment As LineSegment2d) As List(Of Vector2d)
            Dim intersectList = New List(Of Vector2d)()
            Dim intersectPoint = New Vector2d()

            For index = 0 To Count - 1
                Dim v1 = Me(index)
                Dim v2 = Me((index + 1) Mod Count)
                ' Line segment intersection.
                If Global.SYMENIA.SYMENIAUtilities.Geometry.LineLine2DIntersected(v1.X, v1.Y, v2.X, v2.Y,
                                         segment.StartPoint.X, segment.StartPoint.Y,
                                         segment.EndPoint.X, segment.EndPoint.Y,
                                         intersectPoint.X, intersectPoint.Y, False, 0.0044) Then
                    ' intersectPoint is reused for every edge, so each hit is added as a new
                    ' Vector2d built from it. The list follows edge order.
                    intersectList.Add(New Vector2d(intersectPoint))
                End If
            Next index
            Return intersectList
        End Function

        Public Function ToLineSegments() As List(Of LineSegment2d)
            Dim ret = New List(Of LineSegment2d)()
            For i = 0 To Count - 1
                Dim v1 = Me(i)
                Dim v2 = Me((i + 1) Mod Count)
                ' The last segment joins the final vertex back to the first. A single vertex gives
                ' one zero-length segment.
                ret.Add(New LineSegment2d() With {
                    .StartPoint = New Vector2d(v1),
                    .EndPoint = New Vector2d(v2)
                    })
            Next i
            Return ret
        End Function

        ''' <summary>
        ''' Builds triangles from a polygon.
        ''' </summary>
        ''' <param name="triangles">Receives the triangle vertices, three per triangle.</param>
        ''' <returns>True if the polygon was triangulated.</returns>
        <Obsolete("This computation should be done using the triangle library instead.")>
        Public Function BuildTrianglesFromPolygon(ByRef triangles As Polygon2d) As Boolean
            If triangles Is Nothing Then
                triangles = New Polygon2d()
            Else
                triangles.Clear()
            End If
            ' pointIdList holds the indexes of vertices not yet clipped. start is a position in
            ' this list, not a vertex index.
            Dim pointIdList = New List(Of Integer)()
            For index = 0 To Count - 1
                pointIdList.Add(index)
            Next index
            ' Orientation is taken once from the whole polygon and used for every vertex test.
            Dim isClockwisePolygon = Me.IsClockwisePolygon()
            Dim start = 0
            Dim pId(2) As Integer
            Dim v(2) As Vector2d

            Dim xmin As Double, xmax As Double, ymin As Double, ymax As Double
            While pointIdList.Count > 3
                Dim isEarClipTriangleAvailable = False
                Dim convexCount = 0
                Dim protection = 0
                While Not isEarClipTriangleAvailable
                    protection += 1
                    ' After a million attempts the method gives up and returns False. triangles
                    ' then holds only the triangles clipped so far.
                    If protection = 1000000 Then
                        Return False
                    End If
                    pId(0) = pointIdList(start)
                    pId(1) = pointIdList((start + 1) Mod pointIdList.Count)
                    pId(2) = pointIdList((start + 2) Mod pointIdList.Count)
                    v(0) = Me(pId(0))
                    v(1) = Me(pId(1))
                    v(2) = Me(pId(2))

                    Dim vertexType = v(0).TestVertex(v(1), v(2), isClockwisePolygon)
                    Select Case vertexType
                        Case Vector2d.VERTEXTYPE.CONVEX
                            ' convexCount counts rejected positions. Once it reaches the number of
                            ' remaining vertices, a full lap has found no ear. From then on
                            ' concave vertices are accepted instead, so clipping can still
                            ' proceed.
                            If convexCount < pointIdList.Count Then
                                isEarClipTriangleAvailable = True
                            Else
                                isEarClipTriangleAvailable = False
                            End If

                        Case Vector2d.VERTEXTYPE.CONCAVE
                            If convexCount < pointIdList.Count Then
                                isEarClipTriangleAvailable = False
                            Else
                                isEarClipTriangleAvailable = True
                            End If

                        Case Vector2d.VERTEXTYPE.NEITHER
                            ' NEITHER is accepted at once and skips the containment check below.
                            isEarClipTriangleAvailable = True
                    End Select
                    If Not isEarClipTriangleAvailable Then
                        start = (start + 1) Mod pointIdList.Count
                        convexCount += 1
                    End If

                    If isEarClipTriangleAvailable AndAlso vertexType <> Vector2d.VERTEXTYPE.NEITHER Then
                        xmin = Math.Min(v(0).X, v(1).X)
                        xmin = Math.Min(xmin, v(2).X)
                        xmax = Math.Max(v(0).X, v(1).X)
                        xmax = Math.Max(xmax, v(2).X)
                        ymin = Math.Min(v(0).Y, v(1).Y)
                        ymin = Math.Min(ymin, v(2).Y)
                        ymax = Math.Max(v(0).Y, v(1).Y)
                        ymax = Math.Max(ymax, v(2).Y)
                        'Fix bad triangles
                        For k = 0 To pointIdList.Count - 1
                            ' Any other remaining vertex strictly inside the candidate triangle
                            ' rejects it. The bounding box comparison is a cheap filter before the
                            ' exact test.
                            If (Not k = start) And (Not k = (start + 1) Mod pointIdList.Count) And (Not k = (start + 2) Mod pointIdList.Count) Then
                                Dim tempv = New Vector2d(Me(pointIdList(k)))
                                If tempv.X <= xmax And tempv.X >= xmin And tempv.Y <= ymax And tempv.Y >= ymin Then
                                    If tempv.IsInsideTriangleExcludeBoundary(v(0).X, v(0).Y, v(1).X, v(1).Y, v(2).X, v(2).Y) Then
                                        ' This rejection advances start but does not count toward
                                        ' convexCount.
                                        start = (start + 1) Mod pointIdList.Count
                                        isEarClipTriangleAvailable = False
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If

                    If isEarClipTriangleAvailable Then
                        Dim tmpPolyline = New Polygon2d()
                        tmpPolyline.Add(v(0))
                        tmpPolyline.Add(v(1))
                        tmpPolyline.Add(v(2))
                        ' Each triangle is stored clockwise as three consecutive points. A polygon
                        ' of n vertices yields n - 2 triangles and 3(n - 2) points.
                        If tmpPolyline.IsClockwisePolygon() = False Then
                            tmpPolyline.Reverse()
                        End If
                        triangles.Add(tmpPolyline(0))
                        triangles.Add(tmpPolyline(1))
                        triangles.Add(tmpPolyline(2))
                        ' Clipping removes the middle vertex of the ear. When start was the last
                        ' position, the removed vertex was at position 0, so the list shifts down
                        ' by one. The check below then moves start back by one so it keeps
                        ' pointing at the same vertex.
                        pointIdList.RemoveAt((start + 1) Mod pointIdList.Count)
                        If start = pointIdList.Count Then
                            start -= 1
                        End If
                    End If
                End While
            End While
            ' With fewer than three vertices nothing is added, and True is returned with an empty
            ' list.
            If pointIdList.Count >= 3 Then
                pId(0) = pointIdList(start)
                pId(1) = pointIdList((start + 1) Mod pointIdList.Count)
                pId(2) = pointIdList((start + 2) Mod pointIdList.Count)
                v(0) = Me(pId(0))
                v(1) = Me(pId(1))
                v(2) = Me(pId(2))
                Dim tmpPolyline = New Polygon2d()
                tmpPolyline.Add(v(0))
                tmpPolyline.Add(v(1))
                tmpPolyline.Add(v(2))
                If tmpPolyline.IsClockwisePolygon() = False Then
                    tmpPolyline.Reverse()
                End If
                triangles.Add(tmpPolyline(0))
                triangles.Add(tmpPolyline(1))
                triangles.Add(tmpPolyline(2))
            End If
            Return True
        End Function

        ''' <summary>
        ''' Returns the length of the polyline.  If the polyline is an open polygon then we also add
        ''' the distance between the first and last points.
        ''' </summary>
        ''' <returns>The length as a double</returns>
        Public Function Length() As Double
            ' The closing edge from last to first is included. Example: the unit square gives 4,
            ' two points give twice their distance, and one point gives 0.
            Dim totalLength = 0.0
            For i = 0 To Count - 1
                Dim vert1 = Me(i)
                Dim vert2 = Me((i + 1) Mod Count)
                totalLength += vert1.DistanceTo(vert2)
            Next i
            Return totalLength
        End Function

        Public Function IsKeyValid() As Boolean
            Return _key <> INVALID_KEY
        End Function

        ''' <summary>
        ''' Indicates if this entry has been changed since it was loaded or last saved to the database.
        ''' </summary>
        ''' <returns>True if the entry has been changed and needs saving, False otherwise.</returns>
        Public Overridable Function NeedsSaving() As Boolean
            ' A vertex reporting NeedsSaving makes the whole polygon need saving even when
            ' _notSaved is False.
            For Each v In Me
                If v.NeedsSaving() Then Return True
            Next
            Return _notSaved
        End Function

        ''' <summary>
        ''' Set the entry to _notSaved state.  Call this method after writing the data to the database.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()
            ' The vertices are cleared as well as the list flag.
            For Each v In Me
                v.MarkAsSaved()
            Next
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Copy the contents of the supplied object into this object.  Overridable routine - Should
        ''' make sure that base class is also called as appropriate.
        ''' </summary>
        ''' <param name="obj">The object to copy.</param>
        Public Overridable Sub MemberCopy(obj As Object)
            ' Returning early on self-copy is required. Otherwise Clear below would empty the
            ' source before the loop reads it, and the polygon would end up empty.
            If ReferenceEquals(Me, obj) Then Return
            ' obj must be a Polygon2d. CType throws InvalidCastException for any other type.
            Dim p = CType(obj, Polygon2d)
            Capacity = Math.Max(Capacity, p.Count)
            _key = p._key
            Clear()
            For Each v In p
                ' Every Add sets _notSaved, so a copy always needs saving whatever the state of
                ' the source. The source's flag itself is not copied.
                Add(New Vector2d(v))
            Next
        End Sub

        ''' <summary>
        ''' Numbers the vertices by position and validates each of them.
        ''' </summary>
        Public Sub Validate()
            Dim index = 0
            For Each v In Me
                ' IDs are zero-based positions and are rewritten on every call. After inserts,
                ' removals or sorts they no longer match positions until Validate runs again. All
                ' IDs are assigned before any vertex is validated.
                v.ID = index
                index += 1
            Next
            For Each v In Me
                v.Validate()
            Next
        End Sub

        ''' <summary>
        ''' Returns C&amp;P string for direct insertion into Visual Studio Test Code.
        ''' </summary>
        ''' <returns></returns>
        Private Function ToCopyableString() As String
            Dim result As String = ""
            For Each pt In Me
                result += $"{pt.X} {pt.Y}{vbCrLf}"
            Next
            Return result
        End Function

#End Region

    End Class

End Namespace
