Option Explicit On
Option Strict On

Imports System.IO

Imports SYMENIA.CalroTec.Geometry
Imports System.Xml.Serialization

Imports SYMENIA.CalroTec.Extensions
Imports System.Math

Namespace CalroTec.Geometry

  <Serializable>
  <XmlRoot("Polygon")>
  Public Class Polygon2f
    Inherits List(Of Vector2f)
    Implements ICloneable
    Implements IDeepCopy
    Implements AcceptsVisitors

#Region "Members"

    ''' <summary>
    ''' Number used to indicate the key is not valid
    ''' </summary>
    ''' <remarks>Moved to -1 as 0 is a valid row ID</remarks>
    Private Const INVALID_KEY As Integer = -1

    ''' <summary>
    ''' Indicates that the object needs saving
    ''' </summary>
    ''' <remarks></remarks>
    Private _notSaved As Boolean = True

    ''' <summary>
    ''' Key value (DB RowID)
    ''' </summary>
    ''' <remarks></remarks>
    Private _key As Integer = INVALID_KEY

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor for an empty Polygon
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal key As Integer)
      MyBase.New()
      _key = key
    End Sub

    Public Sub New(ByVal data(,) As Single)
      MyBase.New()

      ' Row 0 holds X and row 1 holds Y, one column per vertex. For example, data(2, n) gives n
      ' vertices.
      If data.GetLength(0) <> 2 Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly two elements in the first dimension")

      For i As Integer = 0 To data.GetLength(1) - 1
        Add(New Vector2f(data(0, i), data(1, i)))
      Next
    End Sub

    Public Sub New(ByVal key As Integer, ByVal data(,) As Single)
      MyBase.New()

      If data.GetLength(0) <> 2 Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly two elements in the first dimension")

      _key = key

      For i As Integer = 0 To data.GetLength(1) - 1
        Add(New Vector2f(data(0, i), data(1, i)))
      Next
    End Sub

    ''' <summary>
    ''' Constructor using a subset of the supplied data array
    ''' </summary>
    ''' <param name="data"></param>
    ''' <param name="n">Length of the new list measured from 0</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal data(,) As Single, ByVal n As Integer)
      MyBase.New()

      If data.GetLength(0) <> 2 Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly two elements in the first dimension")
      ' An n of zero or less gives an empty polygon.
      If data.GetLength(1) < n Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length N=" & n)

      For i As Integer = 0 To n - 1
        Add(New Vector2f(data(0, i), data(1, i)))
      Next
    End Sub

    ''' <summary>
    ''' Constructor using a subset of the supplied data array
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="data"></param>
    ''' <param name="n">Length of the new list measured from 0</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal key As Integer, ByVal data(,) As Single, ByVal n As Integer)
      MyBase.New()

      If data.GetLength(0) <> 2 Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly two elements in the first dimension")
      If data.GetLength(1) < n Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length N=" & n)

      _key = key

      For i As Integer = 0 To n - 1
        Add(New Vector2f(data(0, i), data(1, i)))
      Next
    End Sub

    ''' <summary>
    ''' Constructor using a subset of the supplied data array
    ''' </summary>
    ''' <param name="data"></param>
    ''' <param name="start">Index of start location</param>
    ''' <param name="n">Length of the new list measured from 0</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal data(,) As Single, ByVal start As Integer, ByVal n As Integer)
      MyBase.New()

      If data.GetLength(0) <> 2 Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly two elements in the first dimension")
      ' Start must index an existing column even when n is 0, so an empty array always throws
      ' here.
      If (0 > start) OrElse (data.GetLength(1) - 1 < start) Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified start index S=" & start)
      If data.GetLength(1) < start + n Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length S+N=" & start + n)

      For i As Integer = start To start + n - 1
        Add(New Vector2f(data(0, i), data(1, i)))
      Next
    End Sub

    ''' <summary>
    ''' Constructor using a subset of the supplied data array
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="data"></param>
    ''' <param name="start">Index of start location</param>
    ''' <param name="n">Length of the new list measured from 0</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal key As Integer, ByVal data(,) As Single, ByVal start As Integer, ByVal n As Integer)
      MyBase.New()

      If data.GetLength(0) <> 2 Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly two elements in the first dimension")
      If (0 > start) OrElse (data.GetLength(1) - 1 < start) Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified start index S=" & start)
      If data.GetLength(1) < start + n Then Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length S+N=" & start + n)

      _key = key

      For i As Integer = start To start + n - 1
        Add(New Vector2f(data(0, i), data(1, i)))
      Next
    End Sub

    ''' <summary>
    ''' Copy constructor for Polygon2f
    ''' </summary>
    ''' <param name="p">Polygon2f to replicate</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal p As Polygon2f)
      MyBase.New()
      MemberCopy(p)
    End Sub

    ''' <summary>
    ''' Copy constructor for Polygon2f
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="p">Polygon2f to replicate</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal key As Integer, ByVal p As Polygon2f)
      MyBase.New()
      MemberCopy(p)
      ' Set after MemberCopy, which would otherwise overwrite it with the source key.
      _key = key
    End Sub

    ''' <summary>
    ''' Copy constructor for Polygon2f using a subset of the data
    ''' </summary>
    ''' <param name="p">Polygon2f to replicate</param>
    ''' <param name="n">Number of elements to copy</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal p As Polygon2f, ByVal n As Integer)
      MyBase.New()

      ' Subset copies take vertices only, so the key stays INVALID_KEY unless one is passed in.
      If p.Count < n Then Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length N=" & n)

      For i As Integer = 0 To n - 1
        Add(New Vector2f(p(i)))
      Next
    End Sub

    ''' <summary>
    ''' Copy constructor for Polygon2f using a subset of the data
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="p">Polygon2f to replicate</param>
    ''' <param name="n">Number of elements to copy</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal key As Integer, ByVal p As Polygon2f, ByVal n As Integer)
      MyBase.New()

      If p.Count < n Then Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length N=" & n)

      _key = key

      For i As Integer = 0 To n - 1
        Add(New Vector2f(p(i)))
      Next
    End Sub

    ''' <summary>
    ''' Copy constructor for Polygon2f using a subset of the data
    ''' </summary>
    ''' <param name="p">Polygon2f to replicate</param>
    ''' <param name="start">Index of start location</param>
    ''' <param name="n">Number of elements to copy</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal p As Polygon2f, ByVal start As Integer, ByVal n As Integer)
      MyBase.New()

      If (0 > start) OrElse (p.Count - 1 < start) Then Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified start index S=" & start)
      If p.Count < start + n Then Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length S+N=" & start + n)

      For i As Integer = start To start + n - 1
        Add(New Vector2f(p(i)))
      Next
    End Sub

    ''' <summary>
    ''' Copy constructor for Polygon2f using a subset of the data
    ''' </summary>
    ''' <param name="key"></param>
    ''' <param name="p">Polygon2f to replicate</param>
    ''' <param name="start">Index of start location</param>
    ''' <param name="n">Number of elements to copy</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal key As Integer, ByVal p As Polygon2f, ByVal start As Integer, ByVal n As Integer)
      MyBase.New()

      If (0 > start) OrElse (p.Count - 1 < start) Then Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified start index S=" & start)
      If p.Count < start + n Then Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length S+N=" & start + n)

      _key = key

      For i As Integer = start To start + n - 1
        Add(New Vector2f(p(i)))
      Next
    End Sub

#End Region

#Region "Conversion"

    Public Function ToPolygon3f() As Polygon3f
      Dim p3f As New Polygon3f
      ' Only vertices are copied, and Key is not set on the result.
      p3f.Capacity = Math.Max(p3f.Capacity, Count)

      For Each v As Vector2f In Me
        p3f.Add(New Vector3f(v))
      Next

      Return p3f
    End Function

    Public Function ToPolygon2d() As Polygon2d
      Dim p2d As New Polygon2d
      ' Single values widen to Double exactly, so every vertex converts without loss.
      p2d.Capacity = Math.Max(p2d.Capacity, Count)

      For Each v As Vector2f In Me
        p2d.Add(New Vector2d(CDbl(v.X), CDbl(v.Y)))
      Next

      Return p2d
    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Key value (DB RowID)
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public Property Key As Integer
      Get
        Return _key
      End Get

      Set(value As Integer)
        ' The unsaved flag is raised only when the key actually changes.
        If _key <> value Then
          _key = value
          _notSaved = True
        End If
      End Set
    End Property

    ''' <summary>
    ''' Key value (DB RowID) for XML serialisation
    ''' </summary>
    ''' <remarks></remarks>
    <XmlAttribute("Key")>
    Public Property XMLKey As String
      Get
        ' Returning Nothing makes XmlSerializer omit the Key attribute for an unpersisted polygon.
        If _key = INVALID_KEY Then
          Return Nothing
        Else
          Return _key.ToString
        End If
      End Get

      Set(value As String)
        ' A missing or unparsable attribute resets the key to INVALID_KEY. The text "-1" parses to
        ' the same value.
        Dim newKey As Integer = INVALID_KEY
        If Integer.TryParse(value, newKey) Then
          If _key <> newKey Then
            _key = newKey
            _notSaved = True
          End If
        Else
          If _key <> INVALID_KEY Then
            _key = INVALID_KEY
            _notSaved = True
          End If
        End If
      End Set
    End Property

#End Region

#Region " Interface Implementations "

    ''' <summary>
    ''' Clone and DeepCopy both use the copy constructor, so vertices are duplicated and the key is
    ''' kept.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
      Return New Polygon2f(Me)
    End Function

    Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
      Return New Polygon2f(Me)
    End Function

#Region "Visitor"
    Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
      visitor.Visit(Me)
    End Sub
#End Region

#End Region

#Region " List Implementations "

    ''' <summary>
    ''' These Overloads members hide List(Of Vector2f) methods rather than override them. A call
    ''' through a List(Of Vector2f) reference bypasses them and does not set _notSaved.
    ''' </summary>
    Public Overloads Sub Add(ByVal item As Vector2f)
      MyBase.Add(item)
      _notSaved = True
    End Sub

    Public Overloads Sub Insert(ByVal index As Integer, ByVal item As Vector2f)
      MyBase.Insert(index, item)
      _notSaved = True
    End Sub

    Public Overloads Function Remove(ByVal item As Vector2f) As Boolean
      ' The flag is raised even when the item is not found.
      _notSaved = True
      Return MyBase.Remove(item)
    End Function

    Public Overloads Sub RemoveAt(ByVal index As Integer)
      _notSaved = True
      MyBase.RemoveAt(index)
    End Sub

    Default Public Overloads Property Item(ByVal index As Integer) As Vector2f
      Get
        Return MyBase.Item(index)
      End Get
      Set(value As Vector2f)
        MyBase.Item(index) = value
        _notSaved = True
      End Set
    End Property

    Public Overloads Sub Reverse()
      MyBase.Reverse()
      _notSaved = True
    End Sub

    Public Overloads Sub Reverse(ByVal index As Integer, ByVal count As Integer)
      MyBase.Reverse(index, count)
      _notSaved = True
    End Sub

    Public Overloads Sub Sort()
      MyBase.Sort()
      _notSaved = True
    End Sub

    Public Overloads Sub Sort(ByVal comparer As IComparer(Of Vector2f))
      MyBase.Sort(comparer)
      _notSaved = True
    End Sub

    Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of Vector2f))
      MyBase.Sort(index, count, comparer)
      _notSaved = True
    End Sub

    Public Overloads Sub Sort(ByVal comparison As Comparison(Of Vector2f))
      MyBase.Sort(comparison)
      _notSaved = True
    End Sub

    ''' <summary>
    ''' Sort using Vector2f length as key
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SortByLength()
      MyBase.Sort(New Vector2fByLengthComparer)
      _notSaved = True
    End Sub

    ''' <summary>
    ''' Sort using Vector2f distance to origin as key
    ''' </summary>
    ''' <param name="origin">Origin from which the distance is measured</param>
    ''' <remarks></remarks>
    Public Sub SortByDistanceTo(ByVal origin As Vector2f)

      Dim distances As New List(Of KeyValuePair(Of Single, Vector2f))
      For Each v As Vector2f In Me
        ' Each distance is computed once per vertex rather than on every comparison.
        Dim magnitude As Single = v.DistanceTo(origin)
        distances.Add(New KeyValuePair(Of Single, Vector2f)(magnitude, v))
      Next

      distances.Sort(New Vector2fPairComparer)
      ' The list is rebuilt through Add in sorted order, so the flag is raised here as well.
      Clear()

      For Each kvp As KeyValuePair(Of Single, Vector2f) In distances
        Add(kvp.Value)
      Next

      _notSaved = True
    End Sub

    ''' <summary>
    ''' Sort using the X ordinate as the key
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SortByX()
      Sort(New Vector2fByXComparer)
      _notSaved = True
    End Sub

    ''' <summary>
    ''' Sort using the Y ordinate as the key
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SortByY()
      Sort(New Vector2fByYComparer)
      _notSaved = True
    End Sub

    Public Function ContainsX(ByVal x As Single) As Boolean
      For Each v As Vector2f In Me
        If v.X = x Then Return True
      Next

      Return False
    End Function

    Public Function ContainsY(ByVal y As Single) As Boolean
      For Each v As Vector2f In Me
        If v.Y = y Then Return True
      Next

      Return False
    End Function

    ''' <summary>
    ''' X and Y are compared exactly. 0 and -0 match, and a NaN ordinate never matches.
    ''' </summary>
    Public Overloads Function Contains(tv As Vector2f) As Boolean
      For Each v As Vector2f In Me
        If v.X = tv.X AndAlso v.Y = tv.Y Then Return True
      Next

      Return False
    End Function

    ''' <summary>
    ''' When there is no match, index is left unchanged.
    ''' </summary>
    Public Overloads Function Contains(tv As Vector2f, ByRef index As Integer) As Boolean

      Dim i As Integer = 0

      For Each v As Vector2f In Me
        If v.X = tv.X AndAlso v.Y = tv.Y Then
          index = i
          Return True
        Else
          i += 1
        End If
      Next

      Return False
    End Function

    Public Overloads Function Contains(ByVal x As Single, ByVal y As Single) As Boolean
      For Each v As Vector2f In Me
        If v.X = x AndAlso v.Y = y Then Return True
      Next

      Return False
    End Function

    Public Overloads Function Contains(ByVal x As Single, ByVal y As Single, ByRef index As Integer) As Boolean

      Dim i As Integer = 0

      For Each v As Vector2f In Me
        If v.X = x AndAlso v.Y = y Then
          index = i
          Return True
        Else
          i += 1
        End If
      Next

      Return False
    End Function


    Public Sub Round(ByVal decimalPlaces As Integer)
      For Each v As Vector2f In Me
        v.Round(decimalPlaces)
      Next
    End Sub

    Public Sub Range(ByVal minimum As Single, ByVal maximum As Single)
      For Each v As Vector2f In Me
        v.Range(minimum, maximum)
      Next
    End Sub

#End Region

#Region "Calcs"

    ''' <summary>
    ''' Polygon area
    ''' </summary>
    ''' <returns>Area of the 2D polygon</returns>
    ''' <remarks></remarks>
    Public Function Area() As Single
      ' Absolute value, so orientation does not matter. For a self-intersecting outline, lobes
      ' wound in opposite directions subtract from each other.
      Return CSng(Abs(TestPolygon()))
    End Function

    ''' <summary>
    ''' Is this a clockwise polygon, according to the right-hand rule?
    ''' </summary>
    ''' <returns>True if clockwise, false otherwise</returns>
    ''' <remarks>Does not take into account self-intesrecting polygons</remarks>
    Public Function IsClockwisePolygon() As Boolean
      ' Zero area, including fewer than three vertices or all collinear, counts as clockwise.
      Return (TestPolygon() <= 0.0#)
    End Function

    ''' <summary>
    ''' Calculates whether a vertex is convex or concave (turn)
    ''' <para>
    ''' Assumes vertices are unique; results may be erroneous if vertices are identical
    ''' </para>
    ''' </summary>
    ''' <param name="item"></param>
    ''' <param name="isClockwisePolygon"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsPolygonVertexConvex(ByVal item As Integer, ByVal isClockwisePolygon As Boolean) As Boolean


      ' Count - 1 is added before Mod because VB Mod keeps the sign of the dividend, so (0 - 1)
      ' Mod Count would be -1. Item must lie in 0 to Count - 1, and an empty polygon makes the Mod
      ' divide by zero.
      Dim vPrevious As Vector2f = Me.Item((item + Me.Count - 1) Mod Me.Count)
      Dim vCurrent As Vector2f = Me.Item(item)
      Dim vNext As Vector2f = Me.Item((item + 1) Mod Me.Count)

      Dim dTest As Double
      dTest = 0.0#
      ' Twice the signed area of the triangle previous, current, next. Its sign gives the turn
      ' direction at this vertex.
      dTest += vPrevious.X * vCurrent.Y - vCurrent.X * vPrevious.Y
      dTest += vCurrent.X * vNext.Y - vNext.X * vCurrent.Y
      dTest += vNext.X * vPrevious.Y - vPrevious.X * vNext.Y

      ' A collinear vertex (zero) is treated like a clockwise turn. It counts as convex in a
      ' clockwise polygon and concave otherwise.
      If dTest <= 0.0# Then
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

    ''' <summary>
    ''' Tests whether the specified Vector2f lies on the polygon boundary
    ''' </summary>
    ''' <param name="v">Vector2f to test</param>
    ''' <returns>True if the point is on the Boundary</returns>
    ''' <remarks>Does not bail out quickly</remarks>
    Public Function PointOnPolygonBoundary(ByVal v As Vector2f) As Boolean
      Return PointOnPolygonBoundary(v.X, v.Y)
    End Function

    ''' <summary>
    ''' Tests whether the specified Vector2f lies on the Polygon boundary
    ''' </summary>
    ''' <param name="x">x ordinate to test</param>
    ''' <param name="y">y ordinate to test</param>
    ''' <returns>True if the point is on the Boundary</returns>
    ''' <remarks>Does not bail out quickly</remarks>
    Public Function PointOnPolygonBoundary(ByVal x As Single, ByVal y As Single) As Boolean

      ' Fewer than three vertices has no boundary, so every point is off it.
      If Me.Count < 3 Then Return False

      For i As Integer = 0 To Me.Count - 1

        ' Bounding-box test of the edge. It keeps points on the extension of an edge's line,
        ' beyond its ends, from matching, and skips the costlier test for most edges.
        If (x >= Math.Min(Item(i).X, Item((i + 1) Mod Me.Count).X) AndAlso
            x <= Math.Max(Item(i).X, Item((i + 1) Mod Me.Count).X) AndAlso
            y >= Math.Min(Item(i).Y, Item((i + 1) Mod Me.Count).Y) AndAlso
            y <= Math.Max(Item(i).Y, Item((i + 1) Mod Me.Count).Y)) Then

          ' The tolerance grows with edge length. For an edge 100 long, the value returned by Area
          ' must be at most 0.05.
          If Abs(Item(i).Area(x, y, Item((i + 1) Mod Me.Count).X, Item((i + 1) Mod Me.Count).Y)) <= 0.0005F * Item(i).DistanceTo(Item((i + 1) Mod Me.Count)) Then
            Return True
          End If

        End If

      Next

      Return False
    End Function

    ''' <summary>
    ''' Tests whether the specified Vector2f interior or lies outside the Polygon boundary
    ''' </summary>
    ''' <param name="v">Vector2f to test</param>
    ''' <returns>True if the point lies INTERIOR to the polygon boundary</returns>
    ''' <remarks>Does not bail out quickly</remarks>
    Public Function PointInsidePolygon(ByVal v As Vector2f) As Boolean
      Return PointInsidePolygon(v.X, v.Y)
    End Function

    ''' <summary>
    ''' Tests whether the specified point interior or lies outside the Polygon boundary
    ''' </summary>
    ''' <param name="x">X ordinate of the point</param>
    ''' <param name="y">Y ordinate of the point</param>
    ''' <returns>True if the point lies INTERIOR to the polygon boundary</returns>
    ''' <remarks></remarks>
    Public Function PointInsidePolygon(ByVal x As Single, ByVal y As Single) As Boolean
      If Me.Count < 3 Then Return False
      ' Vertices and edge points are settled first, because a point on an edge sees that edge
      ' subtend about PI, and the winding sum there is ambiguous.
      If Contains(x, y) Then Return False
      If PointOnPolygonBoundary(x, y) Then Return False

      Return PointInsidePolygonBase(x, y)
    End Function

    ''' <summary>
    ''' Tests whether the specified Vector2f lies inside or on the Polygon boundary
    ''' </summary>
    ''' <param name="v">Vector2f to test</param>
    ''' <returns>True if the point lies inside or on the polygon boundary</returns>
    ''' <remarks>Does not bail out quickly</remarks>
    Public Function PointInsidePolygonIncludeBoundary(ByVal v As Vector2f) As Boolean
      Return PointInsidePolygonIncludeBoundary(v.X, v.Y)
    End Function

    ''' <summary>
    ''' Tests whether the specified point lies inside or on the Polygon boundary
    ''' </summary>
    ''' <param name="x">X ordinate of the point</param>
    ''' <param name="y">Y ordinate of the point</param>
    ''' <returns>True if the point lies inside or on the polygon boundary</returns>
    ''' <remarks></remarks>
    Public Function PointInsidePolygonIncludeBoundary(ByVal x As Single, ByVal y As Single) As Boolean
      If Me.Count < 3 Then Return False

      ' Same order as PointInsidePolygon, but boundary hits count as inside.
      If Contains(x, y) Then Return True
      If PointOnPolygonBoundary(x, y) Then Return True
      Return PointInsidePolygonBase(x, y)
    End Function

    ''' <summary>
    ''' Tests whether the specified point lies inside the Polygon boundary
    ''' </summary>
    ''' <param name="x">X ordinate of the point</param>
    ''' <param name="y">Y ordinate of the point</param>
    ''' <returns></returns>
    ''' <remarks>Uses the winding number algorithm</remarks>
    Private Function PointInsidePolygonBase(ByVal x As Single, ByVal y As Single) As Boolean
      Dim dTest As Double
      Dim dTotal As Double
      Dim ptCurr As Vector2f
      Dim ptNext As Vector2f

      If Me.Count < 3 Then Return False

      dTotal = 0.0#

      For i As Integer = 0 To Me.Count - 1

        ptCurr = Me.Item(i)
        ptNext = Me.Item((i + 1) Mod Me.Count)

        ' Signed angle that the edge subtends at the point. The two loops fold it into [-PI, PI],
        ' so the step never goes the long way round.
        dTest = Atan2(ptNext.Y - y, ptNext.X - x) - Atan2(ptCurr.Y - y, ptCurr.X - x)

        While dTest > PI
          dTest -= 2.0# * PI
        End While

        While dTest < -PI
          dTest += 2.0# * PI
        End While

        dTotal += dTest
      Next

      ' The sum is about 2*PI times the winding number, so about 0 outside and 2*PI (or a
      ' multiple) inside. PI is a midway threshold that tolerates rounding. For a square around
      ' the point, four edges of PI/2 each give 2*PI.
      If Abs(dTotal) < PI Then
        Return False
      Else
        Return True
      End If

    End Function

    ''' <summary>
    ''' Calculate centroid of polygon
    ''' </summary>
    ''' <returns>Vector2f containing the centroid</returns>
    ''' <remarks>Does NOT check for validity of polygon</remarks>
    Public Function Centroid() As Vector2f

      ' Standard polygon centroid. Each edge adds (x_i + x_next) times its cross product, and the
      ' sum is divided by 6 times the signed area, so orientation cancels out. For the unit
      ' square, X gets 2*1 + 1*1 = 3, and 3 / 6 = 0.5, giving (0.5, 0.5).
      Dim dAccumX As Double = 0.0#
      Dim dAccumY As Double = 0.0#

      Dim dArea As Double = TestPolygon()

      For i As Integer = 0 To Me.Count - 1

        Dim iNext As Integer = (i + 1) Mod Me.Count

        Dim tvCurr As Vector2f = Me.Item(i)
        Dim tvNext As Vector2f = Me.Item(iNext)

        Dim dTemp As Double

        dTemp = tvCurr.X * tvNext.Y - tvNext.X * tvCurr.Y

        dAccumX += (tvCurr.X + tvNext.X) * dTemp
        dAccumY += (tvCurr.Y + tvNext.Y) * dTemp
      Next

      ' With zero area (fewer than three vertices, or all collinear) this is a Double division by
      ' zero. It gives NaN or infinity rather than an exception.
      dAccumX /= (6.0# * dArea)
      dAccumY /= (6.0# * dArea)

      Return New Vector2f(CSng(dAccumX), CSng(dAccumY))
    End Function

    ''' <summary>
    ''' Shoelace formula giving the signed area, positive when the vertices run counterclockwise
    ''' with Y up. For the unit square (0,0),(1,0),(1,1),(0,1) the terms are 0, 1, 1 and 0, so the
    ''' result is 2 / 2 = 1. The last edge wraps back to vertex 0, so the polygon is closed
    ''' implicitly. An empty list returns 0.
    ''' </summary>
    Private Function TestPolygon() As Double
      Dim dTest As Double = 0.0#

      For i As Integer = 0 To Me.Count - 1
        dTest += (Me.Item(i).X * Me.Item((i + 1) Mod Me.Count).Y - Me.Item((i + 1) Mod Me.Count).X * Me.Item(i).Y)
      Next

      Return dTest / 2.0#
    End Function

    ''' <summary>
    ''' Build triangles from polygon data
    ''' </summary>
    ''' <param name="triangles">triangle data</param>
    ''' <returns>True for success, false otherwise</returns>
    ''' <remarks>P_Triangle assumes a closed polygon that does not self-intersect.</remarks>
    Public Function BuildTrianglesFromPolygon(ByRef triangles As Polygon2f) As Boolean

      ' A Nothing argument is replaced by a new list, and an existing one is cleared and reused.
      ' The result is flat, three vertices per triangle.
      If triangles Is Nothing Then
        triangles = New Polygon2f
      Else
        triangles.Clear()
      End If

      Dim vertexIndexList As New List(Of Integer)
      For i As Integer = 0 To Me.Count - 1
        vertexIndexList.Add(i)
      Next

      Dim clockwisePolygon As Boolean = IsClockwisePolygon()

      Dim currentVertex As Integer = 0

      ' Ear clipping. Each pass removes one vertex from vertexIndexList and emits one triangle,
      ' until three indices remain.
      While vertexIndexList.Count > 3
        Dim found As Boolean = False
        Dim tries As Integer = 0

        ' Safety cap on the inner search. On reaching it the method returns False, and triangles
        ' keeps the triangles already added.
        Dim countTries As Integer = 0
        While Not found
          countTries += 1
          If countTries = 1000000 Then
            Return False
          End If

          Dim tv1 As Vector2f = Me.Item(vertexIndexList(currentVertex))
          Dim tv2 As Vector2f = Me.Item(vertexIndexList((currentVertex + 1) Mod vertexIndexList.Count))
          Dim tv3 As Vector2f = Me.Item(vertexIndexList((currentVertex + 2) Mod vertexIndexList.Count))

          Dim vertexType As Vector2f.VERTEXTYPE = tv1.TestVertex(tv2, tv3, clockwisePolygon)

          Select Case vertexType
            Case Vector2f.VERTEXTYPE.CONVEX
              ' A convex candidate is taken only during the first full lap of tries. After a whole
              ' lap without a usable ear, concave candidates are accepted instead, so the loop can
              ' still finish.
              If tries < vertexIndexList.Count Then
                found = True
              Else
                found = False
              End If
            Case Vector2f.VERTEXTYPE.CONCAVE
              If tries < vertexIndexList.Count Then
                found = False
              Else
                found = True
              End If
            ' NEITHER is accepted at once and skips the containment test below.
            Case Vector2f.VERTEXTYPE.NEITHER
              found = True
          End Select

          If found = False Then
            currentVertex = (currentVertex + 1) Mod (vertexIndexList.Count)
            tries += 1
          End If

          If found AndAlso Not (vertexType = Vector2f.VERTEXTYPE.NEITHER) Then
            Dim xmin As Single
            Dim ymin As Single
            Dim xmax As Single
            Dim ymax As Single

            xmin = Math.Min(tv1.X, tv2.X)
            xmin = Math.Min(xmin, tv3.X)
            xmax = Math.Max(tv1.X, tv2.X)
            xmax = Math.Max(xmax, tv3.X)
            ymin = Math.Min(tv1.Y, tv2.Y)
            ymin = Math.Min(ymin, tv3.Y)
            ymax = Math.Max(tv1.Y, tv2.Y)
            ymax = Math.Max(ymax, tv3.Y)

            ' The three candidate vertices are skipped by list position, so only other remaining
            ' vertices can reject the ear. The cheap bounding-box check runs before the exact
            ' triangle test.
            For j As Integer = 0 To vertexIndexList.Count - 1
              If Not (j = currentVertex) And Not (j = (currentVertex + 1) Mod vertexIndexList.Count) And Not (j = (currentVertex + 2) Mod vertexIndexList.Count) Then
                Dim tv As New Vector2f(Me.Item(vertexIndexList(j)))
                If tv.X <= xmax And tv.X >= xmin And tv.Y <= ymax And tv.Y >= ymin Then
                  If tv.IsInsideTriangleExcludeBoundary(tv1.X, tv1.Y, tv2.X, tv2.Y, tv3.X, tv3.Y) Then
                    currentVertex = (currentVertex + 1) Mod vertexIndexList.Count
                    found = False
                    Exit For
                  End If
                End If
              End If
            Next
          End If

          If found Then
            Dim newPolygon As New Polygon2f
            newPolygon.Add(tv1)
            newPolygon.Add(tv2)
            newPolygon.Add(tv3)

            ' Each emitted triangle is ordered as IsClockwisePolygon defines clockwise, regardless
            ' of the source orientation.
            If Not newPolygon.IsClockwisePolygon Then
              newPolygon.Reverse()
            End If

            triangles.Add(newPolygon(0))
            triangles.Add(newPolygon(1))
            triangles.Add(newPolygon(2))

            ' The middle vertex (tv2) is the ear tip that gets cut off.
            vertexIndexList.RemoveAt((currentVertex + 1) Mod vertexIndexList.Count)

            ' Removing index 0 shifts every index down by one. With 5 vertices and currentVertex
            ' 4, index 0 is removed and currentVertex becomes 3, which is still the same vertex.
            If (currentVertex = vertexIndexList.Count) Then
              currentVertex -= 1
            End If

          End If 'if found
        End While 'while Not found
      End While

      ' Input with fewer than three vertices produces no triangles and still returns True.
      If vertexIndexList.Count >= 3 Then
        Dim tv1 As Vector2f = Me.Item(vertexIndexList(currentVertex))
        Dim tv2 As Vector2f = Me.Item(vertexIndexList((currentVertex + 1) Mod vertexIndexList.Count))
        Dim tv3 As Vector2f = Me.Item(vertexIndexList((currentVertex + 2) Mod vertexIndexList.Count))

        Dim newPolygon As New Polygon2f
        newPolygon.Add(tv1)
        newPolygon.Add(tv2)
        newPolygon.Add(tv3)

        If Not newPolygon.IsClockwisePolygon Then
          newPolygon.Reverse()
        End If

        triangles.Add(newPolygon(0))
        triangles.Add(newPolygon(1))
        triangles.Add(newPolygon(2))
      End If
      Return True
    End Function

#End Region

#Region "Saving"

    ''' <summary>
    ''' Is this object persisted in a database ?
    ''' </summary>
    ''' <returns>True if key valid, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function IsKeyValid() As Boolean
      Return (_key <> INVALID_KEY)
    End Function

    ''' <summary>
    ''' Test if the object needs saving
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function NeedsSaving() As Boolean
      ' The polygon needs saving if any vertex reports it, as well as when its own flag is set.
      For Each p As Vector2f In Me
        If p.NeedsSaving Then Return True
      Next

      Return _notSaved
    End Function

    ''' <summary>
    ''' Vertices are marked before the polygon's own flag is cleared.
    ''' </summary>
    Public Overridable Sub MarkAsSaved()
      For Each p As Vector2f In Me
        p.MarkAsSaved()
      Next

      _notSaved = False
    End Sub

#Region "Shallow Copy"

    ''' <summary>
    ''' Copy Polygon2f members
    ''' </summary>
    ''' <param name="obj">Polygon2f to replicate</param>
    ''' <remarks></remarks>
    Public Overridable Sub MemberCopy(ByVal obj As Object)
      ' Without this guard, copying into itself would Clear the source before reading it.
      If Object.ReferenceEquals(Me, obj) Then Return

      ' A non-Polygon2f argument throws InvalidCastException here.
      Dim polygon As Polygon2f = DirectCast(obj, Polygon2f)

      ' Capacity is reserved before Clear, so the Add loop does not reallocate.
      Me.Capacity = Math.Max(Me.Capacity, polygon.Count)

      '' copy members

      _key = polygon._key

      '' copy collection
      Me.Clear()

      ' Each vertex is rebuilt through the Add overload, which leaves the copy flagged as unsaved.
      For Each p As Vector2f In polygon
        Me.Add(New Vector2f(p))
      Next
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' IDs are set to list positions 0 to Count - 1 for every vertex before any vertex's Validate
    ''' runs.
    ''' </summary>
    Public Sub Validate()
      Dim index As Integer = 0
      For Each item As Vector2f In Me
        item.ID = index
        index += 1
      Next

      For Each item As Vector2f In Me
        item.Validate()
      Next
    End Sub

  End Class

End Namespace
