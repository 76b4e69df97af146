' Stores an ordered list of single-precision 3D points as a polygon or polyline with an integer
' key, serialized to XML as a Polygon element whose key is an attribute. Each list-changing member
' redeclared here delegates to the base list and then sets a not-saved flag; NeedsSaving combines
' that flag with the vertices' own state, and MarkAsSaved clears both. Constructors fill the list
' from a three-row array, another polygon or a 2D polygon, always through the local Add.
' Orientation and XY area share one shoelace sum. Ear clipping writes triangles into a flat list
' where every three consecutive points form one triangle, and the normal builders read that same
' layout.
Imports System.Xml.Serialization

Imports SYMENIA.CalroTec.Extensions.CloneExtensions

Namespace CalroTec.Geometry
''' <summary>The polygon3 f.</summary>
<Serializable(), XmlRootAttribute("Polygon")>
Public Class Polygon3f
    Inherits List(Of Vector3f)
    Implements ICloneable
    Implements IDeepCopy
    Implements AcceptsVisitors

    ''' <summary>
    ''' Sentinel meaning no key has been assigned. Constructors without a key argument, except the
    ''' full copy constructor, leave it in place, and assigning -1 through Key makes IsKeyValid
    ''' return False.
    ''' </summary>
    Private Const INVALID_KEY As Integer = -1

    ''' <summary>
    ''' Starts True so a newly built polygon reports NeedsSaving. Only members redeclared in this
    ''' class set it. Base members that are not redeclared, such as Clear and AddRange, leave it
    ''' unchanged. So do calls made through a List(Of Vector3f) reference, because Overloads hides
    ''' the base method rather than overriding it.
    ''' </summary>
    Private _notSaved As Boolean = True
    Private _key As Integer = INVALID_KEY

    Public Sub New()
    End Sub

    Public Sub New(key As Integer)
        _key = key
    End Sub

    ''' <summary>
    ''' Reads data as three rows X, Y, Z with one column per point, so a 3x4 array gives four points
    ''' in column order. Only the row count is checked; an array with no columns yields an empty
    ''' polygon.
    ''' </summary>
    Public Sub New(data(,) As Single)
        If data.GetLength(0) <> 3 Then
            Throw New System.IO.InvalidDataException($"Array c{{{data.GetLength(0)}, {data.GetLength(1)}}} must contain exactly three elements in the first dimension")
        End If
        For i = 0 To data.GetLength(1) - 1 Step 1
            Add(New Vector3f(data(0, i), data(1, i), data(2, i)))
        Next
    End Sub

    Public Sub New(key As Integer, data(,) As Single)
        If data.GetLength(0) <> 3 Then
            Throw New System.IO.InvalidDataException($"Array c{{{data.GetLength(0)}, {data.GetLength(1)}}} must contain exactly three elements in the first dimension")
        End If
        _key = key
        For i = 0 To data.GetLength(1) - 1 Step 1
            Add(New Vector3f(data(0, i), data(1, i), data(2, i)))
        Next
    End Sub

    ''' <summary>
    ''' Takes only the first n columns. Example: on a 3x5 array, n=3 yields columns 0 to 2, while
    ''' n=6 throws because 5 &lt; 6. A negative n passes the check and yields an empty polygon.
    ''' </summary>
    Public Sub New(data(,) As Single, n As Integer)
        If data.GetLength(0) <> 3 Then
            Throw New System.IO.InvalidDataException($"Array c{{{data.GetLength(0)}, {data.GetLength(1)}}} must contain exactly three elements in the first dimension")
        End If
        If data.GetLength(1) < n Then
            Throw New System.IO.InvalidDataException($"Array c{{{data.GetLength(0)}, {data.GetLength(1)}}} is too small to satisfy specified length N={n}")
        End If
        For i = 0 To n - 1 Step 1
            Add(New Vector3f(data(0, i), data(1, i), data(2, i)))
        Next
    End Sub

    Public Sub New(key As Integer, data(,) As Single, n As Integer)
        If data.GetLength(0) <> 3 Then
            Throw New System.IO.InvalidDataException($"Array c{{{data.GetLength(0)}, {data.GetLength(1)}}} must contain exactly three elements in the first dimension")
        End If
        If data.GetLength(1) < n Then
            Throw New System.IO.InvalidDataException($"Array c{{{data.GetLength(0)}, {data.GetLength(1)}}} is too small to satisfy specified length N={n}")
        End If
        _key = key
        For i = 0 To n - 1 Step 1
            Add(New Vector3f(data(0, i), data(1, i), data(2, i)))
        Next
    End Sub

    ''' <summary>
    ''' Takes n columns beginning at start. The start index must name an existing column, so an
    ''' array with no columns is rejected even when n is 0. Example: on a 3x5 array, start=2 and n=3
    ''' read columns 2, 3 and 4 (S+N=5 fits), while n=4 gives S+N=6 and throws.
    ''' </summary>
    Public Sub New(data(,) As Single, start As Integer, n As Integer)
        If data.GetLength(0) <> 3 Then
            Throw New System.IO.InvalidDataException($"Array c{{{data.GetLength(0)}, {data.GetLength(1)}}} must contain exactly three elements in the first dimension")
        End If
        If (start < 0) OrElse (start > data.GetLength(1) - 1) Then
            Throw New System.IO.InvalidDataException($"Array c{{{data.GetLength(0)}, {data.GetLength(1)}}} is too small to satisfy specified start index S={start}")
        End If
        If data.GetLength(1) < start + n Then
            Throw New System.IO.InvalidDataException($"Array c{{{data.GetLength(0)}, {data.GetLength(1)}}} is too small to satisfy specified length S+N={start + n}")
        End If
        For i = start To start + n - 1 Step 1
            Add(New Vector3f(data(0, i), data(1, i), data(2, i)))
        Next
    End Sub

    Public Sub New(key As Integer, data(,) As Single, start As Integer, n As Integer)
        If data.GetLength(0) <> 3 Then
            Throw New System.IO.InvalidDataException($"Array c{{{data.GetLength(0)}, {data.GetLength(1)}}} must contain exactly three elements in the first dimension")
        End If
        If (start < 0) OrElse (start > data.GetLength(1) - 1) Then
            Throw New System.IO.InvalidDataException($"Array c{{{data.GetLength(0)}, {data.GetLength(1)}}} is too small to satisfy specified start index S={start}")
        End If
        If data.GetLength(1) < start + n Then
            Throw New System.IO.InvalidDataException($"Array c{{{data.GetLength(0)}, {data.GetLength(1)}}} is too small to satisfy specified length S+N={start + n}")
        End If
        _key = key
        For i = start To start + n - 1 Step 1
            Add(New Vector3f(data(0, i), data(1, i), data(2, i)))
        Next
    End Sub

    ''' <summary>
    ''' Converts each 2D point with the Vector3f(Vector2f) constructor; the key stays INVALID_KEY.
    ''' </summary>
    Public Sub New(p As Polygon2f)
        For i = 0 To p.Count - 1 Step 1
            Add(New Vector3f(p(i)))
        Next
    End Sub

    Public Sub New(key As Integer, p As Polygon2f)
        For i = 0 To p.Count - 1 Step 1
            Add(New Vector3f(p(i)))
        Next
        _key = key
    End Sub

    ''' <summary>
    ''' Full copy: MemberCopy takes the other polygon's key and rebuilds every point with the
    ''' Vector3f copy constructor.
    ''' </summary>
    Public Sub New(p As Polygon3f)
        MemberCopy(p)
    End Sub

    ''' <summary>
    ''' MemberCopy copies p's key first, so the assignment that follows must stay after it for the
    ''' given key to win.
    ''' </summary>
    Public Sub New(key As Integer, p As Polygon3f)
        MemberCopy(p)
        _key = key
    End Sub

    ''' <summary>
    ''' Copies the first n points but not p's key, so the result keeps INVALID_KEY.
    ''' </summary>
    Public Sub New(p As Polygon3f, n As Integer)
        If p.Count < n Then
            Throw New System.IO.InvalidDataException($"Collection c{{{p.Count}}} is too small to satisfy specified length N={n}")
        End If
        For i = 0 To n - 1 Step 1
            Add(New Vector3f(p(i)))
        Next
    End Sub

    Public Sub New(key As Integer, p As Polygon3f, n As Integer)
        If p.Count < n Then
            Throw New System.IO.InvalidDataException($"Collection c{{{p.Count}}} is too small to satisfy specified length N={n}")
        End If
        _key = key
        For i = 0 To n - 1 Step 1
            Add(New Vector3f(p(i)))
        Next
    End Sub

    ''' <summary>
    ''' Copies n points starting at s. Because s must index an existing point, an empty source
    ''' always throws. With 5 points, s=3 and n=2 copies points 3 and 4, while n=3 throws because
    ''' S+N=6.
    ''' </summary>
    Public Sub New(p As Polygon3f, s As Integer, n As Integer)
        If (s < 0) OrElse (s > p.Count - 1) Then
            Throw New System.IO.InvalidDataException($"Collection c{{{p.Count}}} is too small to satisfy specified start index S={s}")
        ElseIf p.Count < s + n Then
            Throw New System.IO.InvalidDataException($"Collection c{{{p.Count}}} is too small to satisfy specified length S+N={s + n}")
        End If
        For i = s To s + n - 1 Step 1
            Add(New Vector3f(p(i)))
        Next
    End Sub

    Public Sub New(key As Integer, p As Polygon3f, s As Integer, n As Integer)
        If (s < 0) OrElse (s > p.Count - 1) Then
            Throw New System.IO.InvalidDataException($"Collection c{{{p.Count}}} is too small to satisfy specified start index S={s}")
        ElseIf p.Count < s + n Then
            Throw New System.IO.InvalidDataException($"Collection c{{{p.Count}}} is too small to satisfy specified length S+N={s + n}")
        End If
        _key = key
        For i = s To s + n - 1 Step 1
            Add(New Vector3f(p(i)))
        Next
    End Sub

    ''' <summary>
    ''' Drops Z. Capacity is raised up front so the loop does not reallocate.
    ''' </summary>
    Public Function ToPolygon2f() As Polygon2f
        Dim p As New Polygon2f
        p.Capacity = Math.Max(p.Capacity, Count)
        For Each v In Me
            p.Add(New Vector2f(v.X, v.Y))
        Next
        Return p
    End Function

    ''' <summary>
    ''' Widens each component from Single to Double, which loses nothing.
    ''' </summary>
    Public Function ToPolygon3d() As Polygon3d
        Dim p As New Polygon3d
        p.Capacity = Math.Max(p.Capacity, Count)
        For Each v In Me
            p.Add(New Vector3d(CType(v.X, Double), CType(v.Y, Double), CType(v.Z, Double)))
        Next
        Return p
    End Function

    ''' <summary>
    ''' Runtime key; XML serialization goes through XMLKey instead. Setting a different value marks
    ''' the polygon unsaved, and setting the same value does not.
    ''' </summary>
    <XmlIgnore()>
    Public Property Key As Integer
        Get
            Return _key
        End Get
        Set(value As Integer)
            If _key <> value Then
                _notSaved = True
                _key = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' String form used only for the XML Key attribute. Returning Nothing for INVALID_KEY makes
    ''' XmlSerializer omit the attribute. On read, a missing attribute leaves the constructor
    ''' default INVALID_KEY, and an unparsable value resets the key to INVALID_KEY.
    ''' </summary>
    <XmlAttribute("Key")>
    Public Property XMLKey As String
        Get
            If _key = INVALID_KEY Then
                Return Nothing
            Else
                Return _key.ToString
            End If
        End Get
        Set(value As String)
            Dim keyValue As Integer = INVALID_KEY
            If Integer.TryParse(value, keyValue) Then
                If _key <> keyValue Then
                    _notSaved = True
                    _key = keyValue
                End If
            ElseIf _key <> INVALID_KEY Then
                _notSaved = True
                _key = INVALID_KEY
            End If

        End Set
    End Property

    ''' <summary>
    ''' Clone and DeepCopy both go through the copy constructor. Points are rebuilt, the key is
    ''' kept, and the copy starts with its not-saved flag set.
    ''' </summary>
    Public Overloads Function Clone() As Object Implements ICloneable.Clone
        Return New Polygon3f(Me)
    End Function

    Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
        Return New Polygon3f(Me)
    End Function

    ''' <summary>
    ''' Double dispatch: the visitor's Visit overload for Polygon3f is chosen from Me's static type.
    ''' </summary>
    Public Sub Accept(ByVal visitor As Geometry.Visitor) Implements AcceptsVisitors.Accept
        visitor.Visit(Me)
    End Sub

    ''' <summary>
    ''' The list-changing members below hide the List(Of Vector3f) versions only to set the
    ''' not-saved flag around the base call. Constructors and the in-place sort also add points
    ''' through here.
    ''' </summary>
    Public Overloads Sub Add(item As Vector3f)
        MyBase.Add(item)
        _notSaved = True
    End Sub

    Public Overloads Sub Insert(index As Integer, item As Vector3f)
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' The flag is set before the base call, so it is set even when the item is absent and False is
    ''' returned.
    ''' </summary>
    Public Overloads Function Remove(item As Vector3f) As Boolean
        _notSaved = True
        Return MyBase.Remove(item)
    End Function

    Public Overloads Sub RemoveAt(index As Integer)
        _notSaved = True
        MyBase.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Reading leaves the flag alone; only assigning a whole element sets it.
    ''' </summary>
    Default Public Overloads Property Item(index As Integer) As Vector3f
        Get
            Return MyBase.Item(index)
        End Get
        Set(ByVal value As Vector3f)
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

    Public Overloads Sub Sort(comparer As IComparer(Of Vector3f))
        MyBase.Sort(comparer)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(index As Integer, count As Integer, comparer As IComparer(Of Vector3f))
        MyBase.Sort(index, count, comparer)
        _notSaved = True
    End Sub

    Public Overloads Sub Sort(comparison As System.Comparison(Of Vector3f))
        MyBase.Sort(comparison)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Orders points in place with Vector3fByLengthComparer and marks the polygon unsaved.
    ''' </summary>
    Public Sub SortByLength()
        MyBase.Sort(New Vector3fByLengthComparer())
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Selects the k points nearest to origin by XY distance into selection and leaves this polygon
    ''' unchanged. k=0 instead sorts this polygon in place, as the single-argument overloads do.
    ''' </summary>
    Public Sub SortByDistanceXYTo(origin As Vector3f, k As Integer, ByRef selection As Polygon3f)
        SortImplementation(origin, True, k, selection)
    End Sub

    Public Sub SortByDistanceXYTo(origin As Vector3f)
        SortImplementation(origin, True, 0, Nothing)
    End Sub

    ''' <summary>
    ''' Same selection as the XY variant, but with full 3D distance.
    ''' </summary>
    Public Sub SortByDistanceTo(origin As Vector3f, k As Integer, ByRef selection As Polygon3f)
        SortImplementation(origin, False, k, selection)
    End Sub

    Public Sub SortByDistanceTo(origin As Vector3f)
        SortImplementation(origin, False, 0, Nothing)
    End Sub

    ''' <summary>
    ''' A 2D origin is lifted to a Vector3f and always measured in XY only.
    ''' </summary>
    Public Sub SortByDistanceTo(origin As Vector2f, k As Integer, ByRef selection As Polygon3f)
        SortImplementation(New Vector3f(origin), True, k, selection)
    End Sub

    Public Sub SortByDistanceTo(origin As Vector2f)
        SortImplementation(New Vector3f(origin), True, 0, Nothing)
    End Sub

    ''' <summary>
    ''' With k=0, every point is paired with its distance, the pairs are sorted with
    ''' Vector3fPairComparer, and the polygon is rebuilt in that order. With k&gt;0, a buffer of at
    ''' most k pairs is kept in comparer order by binary-search insertion; its last entry is taken
    ''' as the farthest, and the buffer is copied into selection. A negative k throws from the List
    ''' capacity constructor.
    ''' </summary>
    Private Sub SortImplementation(origin As Vector3f, ignoreZ As Boolean, k As Integer, ByRef selection As Polygon3f)
        Dim sortedPoints As New List(Of KeyValuePair(Of Single, Vector3f))(k)
        Dim compareByDistance As New Vector3fPairComparer

        For Each tpt As Vector3f In Me
            Dim d As Single
            If ignoreZ Then
                d = tpt.DistanceXYTo(origin)
            Else
                d = tpt.DistanceTo(origin)
            End If
            If k = 0 Then
                sortedPoints.Add(New KeyValuePair(Of Single, Vector3f)(d, tpt))
            Else
                ' Replace farthest point if found closer and buffer is full
                If sortedPoints.Count = k AndAlso sortedPoints(k - 1).Key > d Then
                    ' Example with k=2 and distances 5, 3, 4 in turn: 5 gives [5], 3 is inserted
                    ' before it as [3,5], then 4 finds the buffer full with 5 > 4, drops 5 and is
                    ' inserted as [3,4]. A tie with the last entry does not replace it, so earlier
                    ' points win.
                    sortedPoints.RemoveAt(k - 1)
                End If
                ' Add new point if buffer is not full
                If sortedPoints.Count < k Then
                    Dim tkvp As New KeyValuePair(Of Single, Vector3f)(d, tpt)
                    ' BinarySearch returns the bitwise complement of the insertion point when no
                    ' equal entry exists, and Not recovers that position. When an equal distance
                    ' is found, the new pair is inserted at that match's position.
                    Dim index As Integer = sortedPoints.BinarySearch(tkvp, compareByDistance)
                    If index < 0 Then
                        index = Not index
                    End If
                    sortedPoints.Insert(index, tkvp)
                End If
            End If
        Next

        If k = 0 Then
            sortedPoints.Sort(compareByDistance)
            ' Clear runs only after every pair is collected, since sortedPoints is then the only
            ' holder of the points while the list is rebuilt.
            Clear()
            For Each kvp As KeyValuePair(Of Single, Vector3f) In sortedPoints
                Dim id As Integer = kvp.Value.ID
                Me.Add(kvp.Value)
                Me(Count - 1).ID = id ' Was changed by explicit Vector3f and add operator of polygon3f
            Next
        Else
            ' Buffer should be sorted already
            If selection Is Nothing Then
                ' selection is ByRef, so a Nothing argument is replaced by a new polygon. An
                ' existing one is emptied and refilled, and its key is kept.
                selection = New Polygon3f
            Else
                selection.Clear()
            End If
            For Each kvp As KeyValuePair(Of Single, Vector3f) In sortedPoints
                Dim id As Integer = kvp.Value.ID
                selection.Add(kvp.Value)
                selection(selection.Count - 1).ID = id ' Was changed by explicit Vector3f and add operator of polygon3f
            Next
        End If
        ' Only the in-place sort changes this polygon; selecting k points leaves its flag as it
        ' was.
        If k = 0 Then _notSaved = True
    End Sub

    ''' <summary>
    ''' Sorts in place with the X comparer; the Y and Z variants below work the same way.
    ''' </summary>
    Public Sub SortByX()
        MyBase.Sort(New Vector3fByXComparer())
        _notSaved = True
    End Sub

    Public Sub SortByY()
        MyBase.Sort(New Vector3fByYComparer())
        _notSaved = True
    End Sub

    Public Sub SortByZ()
        MyBase.Sort(New Vector3fByZComparer())
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Uses exact floating-point equality and returns on the first match, so values that differ
    ''' only by rounding are not found.
    ''' </summary>
    Public Function ContainsX(x As Single) As Boolean
        For Each v As Vector3f In Me
            If v.X = x Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function ContainsY(y As Single) As Boolean
        For Each v As Vector3f In Me
            If v.Y = y Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function ContainsZ(z As Single) As Boolean
        For Each v As Vector3f In Me
            If v.Z = z Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Matches on X and Y only, ignoring Z. These Contains overloads compare components directly
    ''' rather than calling Equals on the vector.
    ''' </summary>
    Public Overloads Function Contains(tv As Vector2f) As Boolean
        For Each v As Vector3f In Me
            If v.X = tv.X AndAlso v.Y = tv.Y Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' index receives the zero-based position of the first match. On False it keeps whatever value
    ''' the caller passed in.
    ''' </summary>
    Public Overloads Function Contains(tv As Vector2f, ByRef index As Integer) As Boolean
        Dim position As Integer = 0
        For Each v As Vector3f In Me
            If v.X = tv.X AndAlso v.Y = tv.Y Then
                index = position
                Return True
            Else
                position += 1
            End If
        Next
        Return False
    End Function

    Public Overloads Function Contains(x As Single, y As Single) As Boolean
        For Each v As Vector3f In Me
            If v.X = x AndAlso v.Y = y Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Overloads Function Contains(x As Single, y As Single, ByRef index As Integer) As Boolean
        Dim position As Integer = 0
        For Each v As Vector3f In Me
            If v.X = x AndAlso v.Y = y Then
                index = position
                Return True
            Else
                position += 1
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Component-wise match on X, Y and Z; the vertex ID is not compared.
    ''' </summary>
    Public Overloads Function Contains(tv As Vector3f) As Boolean
        For Each v As Vector3f In Me
            If v.X = tv.X AndAlso v.Y = tv.Y AndAlso v.Z = tv.Z Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Overloads Function Contains(tv As Vector3f, ByRef index As Integer) As Boolean
        Dim position As Integer = 0
        For Each v As Vector3f In Me
            If v.X = tv.X AndAlso v.Y = tv.Y AndAlso v.Z = tv.Z Then
                index = position
                Return True
            Else
                position += 1
            End If
        Next
        Return False
    End Function

    Public Overloads Function Contains(x As Single, y As Single, z As Single) As Boolean
        For Each v As Vector3f In Me
            If v.X = x AndAlso v.Y = y AndAlso v.Z = z Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Overloads Function Contains(x As Single, y As Single, z As Single, ByRef index As Integer) As Boolean
        Dim position As Integer = 0
        For Each v As Vector3f In Me
            If v.X = x AndAlso v.Y = y AndAlso v.Z = z Then
                index = position
                Return True
            Else
                position += 1
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Delegates to each vertex's own Round. The polygon's own flag is not set here.
    ''' </summary>
    Public Sub Round(decimalPlaces As Integer)
        For Each v As Vector3f In Me
            v.Round(decimalPlaces)
        Next
    End Sub

    ''' <summary>
    ''' Applies each vertex's Range with the same bounds. Like Round, it leaves the polygon's own
    ''' flag untouched.
    ''' </summary>
    Public Sub Range(minimum As Single, maximum As Single)
        For Each v As Vector3f In Me
            v.Range(minimum, maximum)
        Next
    End Sub

    ''' <summary>
    ''' Absolute shoelace area in the XY plane, with Z ignored. For the unit square
    ''' (0,0),(1,0),(1,1),(0,1) the signed sum is 1, so the result is 1 whichever way the points
    ''' run.
    ''' </summary>
    Public Function AreaXY() As Single
        Return Math.Abs(TestPolygon)
    End Function

    ''' <summary>
    ''' Fans triangles from vertex 0 and adds each triangle's area by Heron's formula on 3D edge
    ''' lengths, which equals the true area for a convex, planar polygon. Example: a single 3-4-5
    ''' triangle gives half-perimeter 6 and sqrt(6*3*2*1) = 6. Fewer than three points give 0.
    ''' </summary>
    Public Function Area() As Single
        Dim tPolyAreaSum As Single = 0.0F

        For i = 0 To Count - 3
            Dim AB As Double = Me(i + 1).DistanceTo(Me(0))
            Dim BC As Double = Me(i + 2).DistanceTo(Me(i + 1))
            Dim CA As Double = Me(i + 2).DistanceTo(Me(0))
            Dim level As Double = (AB + BC + CA) / 2

            tPolyAreaSum += Math.Sqrt(level * (level - AB) * (level - BC) * (level - CA))
        Next

        Return tPolyAreaSum
    End Function

    ''' <summary>
    ''' Open polyline length in XY. Only consecutive points count; the closing edge from last to
    ''' first is not included. Points (0,0),(3,4),(3,0) give 5 + 4 = 9.
    ''' </summary>
    Public Function LengthXY() As Double
        Dim length As Double = 0.0
        For i As Integer = 0 To Count - 2
            length += Me(i).DistanceXYTo(Me(i + 1))
        Next
        Return length
    End Function

    ''' <summary>
    ''' 3D counterpart of LengthXY, also without the closing edge; fewer than two points give 0.
    ''' </summary>
    Public Function Length() As Double
        Dim totalLength As Double = 0.0
        For i As Integer = 0 To Count - 2
            totalLength += Me(i).DistanceTo(Me(i + 1))
        Next
        Return totalLength
    End Function

    ''' <summary>
    ''' Zero signed area counts as clockwise, and that includes polygons with fewer than three
    ''' points. The unit square listed counterclockwise with Y up has signed area +1 and returns
    ''' False.
    ''' </summary>
    Public Function IsClockwisePolygon() As Boolean
        Return TestPolygon() <= 0
    End Function

    ''' <summary>
    ''' Signed shoelace sum over XY that wraps around with Mod Count. An empty polygon skips the
    ''' loop, so Mod is never evaluated with Count = 0. For the unit square the four terms are 0, 1,
    ''' 1 and 0, giving 2 / 2 = 1.
    ''' </summary>
    Private Function TestPolygon() As Double
        Dim tPolyAreaSum As Double = 0.0
        For index As Integer = 0 To Count - 1
            tPolyAreaSum += Me(index).X * Me((index + 1) Mod Count).Y - Me((index + 1) Mod Count).X * Me(index).Y
        Next
        Return tPolyAreaSum / 2.0
    End Function

    ''' <summary>
    ''' Ear clipping over XY. _polygon holds the indices into this list of the vertices still
    ''' remaining, and Current is the position of the first corner of the candidate triple. Every
    ''' three consecutive output points form one triangle, put into clockwise order. Returns False
    ''' only when a single ear search hits its iteration cap, and triangles then holds the triangles
    ''' already emitted. Fewer than three points return True with an empty result.
    ''' </summary>
    Public Function BuildTrianglesFromPolygon(ByRef triangles As Polygon3f) As Boolean
        If triangles Is Nothing Then
            triangles = New Polygon3f()
        Else
            triangles.Clear()
        End If
        Dim _polygon As New List(Of Integer)()

        For i As Integer = 0 To Count - 1
            _polygon.Add(i)
        Next

        ' Orientation is computed once for the whole polygon and passed to TestVertex, so each
        ' corner is judged against the polygon's winding.
        Dim pClockwise As Boolean = IsClockwisePolygon()

        Dim Current As Integer = 0

        While _polygon.Count > 3
            Dim earfound As Boolean = False
            Dim earcount As Integer = 0
            'found loop to avoid infinite loop
            Dim foundloop As Integer = 0

            While Not earfound
                foundloop += 1
                ' The cap counts attempts for one ear only; foundloop restarts each time a vertex
                ' is clipped.
                If foundloop = 1000000 Then
                    Return False
                End If


                Dim a As Vector3f = Me(_polygon(Current))
                Dim b As Vector3f = Me(_polygon((Current + 1) Mod _polygon.Count))
                Dim c As Vector3f = Me(_polygon((Current + 2) Mod _polygon.Count))
                Dim [cType] As Vector3f.VERTEXTYPE = a.TestVertex(b, c, pClockwise)

                ' Convex triples are accepted while fewer than one full lap of candidates has been
                ' tried. Concave ones are rejected until earcount reaches the remaining vertex
                ' count, after which any triple is accepted, so a lap with no usable corner cannot
                ' stall the search. A NEITHER result is accepted at once.
                If [cType] = Vector3f.VERTEXTYPE.CONVEX Then
                    If earcount < _polygon.Count Then
                        earfound = True
                    Else
                        earfound = False
                    End If
                ElseIf [cType] = Vector3f.VERTEXTYPE.CONCAVE Then
                    If earcount < _polygon.Count Then
                        earfound = False
                    Else
                        earfound = True
                    End If
                ElseIf [cType] = Vector3f.VERTEXTYPE.NEITHER Then
                    earfound = True
                End If

                If Not earfound Then
                    Current = (Current + 1) Mod _polygon.Count
                    earcount += 1
                End If


                ' Rejects the candidate if any other remaining vertex lies strictly inside its XY
                ' triangle. The bounding-box test filters cheaply before
                ' IsInsideTriangleExcludeBoundary. A rejection here advances Current without
                ' raising earcount, and NEITHER triples skip the test.
                If earfound AndAlso Not [cType] = Vector3f.VERTEXTYPE.NEITHER Then
                    'Start with bounding box
                    Dim leftx As Single = Math.Min(a.X, b.X)
                    leftx = Math.Min(leftx, c.X)
                    Dim rightx As Single = Math.Max(a.X, b.X)
                    rightx = Math.Max(rightx, c.X)
                    Dim lefty As Single = Math.Min(a.Y, b.Y)
                    lefty = Math.Min(lefty, c.Y)
                    Dim righty As Single = Math.Max(a.Y, b.Y)
                    righty = Math.Max(righty, c.Y)
                    For i As Integer = 0 To _polygon.Count - 1
                        If i <> Current AndAlso i <> ((Current + 1) Mod _polygon.Count) AndAlso i <> ((Current + 2) Mod _polygon.Count) Then
                            Dim Vertice As Vector2f = New Vector2f(Me(_polygon(i)).X, Me(_polygon(i)).Y)
                            If Vertice.X <= rightx And Vertice.X >= leftx AndAlso Vertice.Y <= righty AndAlso Vertice.Y >= lefty AndAlso Vertice.IsInsideTriangleExcludeBoundary(a.X, a.Y, b.X, b.Y, c.X, c.Y) Then
                                Current = (Current + 1) Mod _polygon.Count
                                earfound = False
                                Exit For
                            End If
                        End If
                    Next
                End If

                If earfound Then
                    Dim _t As New Polygon3f()
                    _t.Add(a)
                    _t.Add(b)
                    _t.Add(c)

                    ' Reversing turns (a, b, c) into (c, b, a), so every emitted triangle shares
                    ' clockwise XY order.
                    If Not _t.IsClockwisePolygon() Then
                        _t.Reverse()
                    End If

                    ' Triangles with zero XY area are dropped, but their middle vertex is still
                    ' clipped below.
                    If _t.AreaXY() > 0 Then
                        triangles.Add(_t(0))
                        triangles.Add(_t(1))
                        triangles.Add(_t(2))
                    End If

                    ' Clips the middle corner. When Current was the last position, its successor
                    ' was position 0, so the removal shifts Current's vertex down and Current
                    ' equals the new count; the decrement points Current back at that same vertex.
                    _polygon.RemoveAt((Current + 1) Mod _polygon.Count)
                    If Current = _polygon.Count Then
                        Current -= 1
                    End If
                End If
            End While
        End While

        ' The last three indices form the final triangle. With exactly three input points the loop
        ' above never runs and Current is 0.
        If _polygon.Count >= 3 Then
            Dim a As Vector3f = Me(_polygon(Current))
            Dim b As Vector3f = Me(_polygon((Current + 1) Mod _polygon.Count))
            Dim c As Vector3f = Me(_polygon((Current + 2) Mod _polygon.Count))

            Dim _t As New Polygon3f()
            _t.Add(a)
            _t.Add(b)
            _t.Add(c)

            If Not _t.IsClockwisePolygon() Then
                _t.Reverse()
            End If
            If _t.AreaXY() > 0 Then
                triangles.Add(_t(0))
                triangles.Add(_t(1))
                triangles.Add(_t(2))
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads this list as flat triangles, as produced by BuildTrianglesFromPolygon, and writes one
    ''' face normal per complete triple. Clear must come before the Capacity assignment, since
    ''' setting Capacity below the current count throws. Example: 7 points give triangles at 0 and
    ''' 3, and the leftover point is ignored.
    ''' </summary>
    Public Sub BuildFaceNormalsFromTriangles(ByRef normals As Polygon3f, scaleX As Single, scaleY As Single, scaleZ As Single, scaleOrigin As Vector3f)
        If normals Is Nothing Then
            normals = New Polygon3f()
        End If
        normals.Clear()
        normals.Capacity = Count \ 3
        For i As Integer = 0 To Count - 1 Step 3
            If i + 2 >= Count Then
                Exit For
            End If
            ' Scaling about scaleOrigin is applied to new Vector3f instances built from the
            ' vertices before the normal is taken. A non-uniform scale therefore changes the
            ' normal's direction to match the scaled mesh.
            Dim tScaledV0 As New Vector3f(Me(i))
            tScaledV0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
            Dim tScaledV1 As New Vector3f(Me(i + 1))
            tScaledV1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
            Dim tScaledV2 As New Vector3f(Me(i + 2))
            tScaledV2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
            Dim normal As Vector3f = tScaledV0.GetNormalForTriangle(tScaledV1, tScaledV2)
            normals.Add(normal)
        Next
    End Sub

    ''' <summary>
    ''' Indexed form: each triple of indexes names three vertices of this list. Triples with any
    ''' index &gt;= Count are skipped, so normals can be shorter than indexes.Count \ 3 and then no
    ''' longer line up with triangle numbers. Only the upper bound is tested; a negative index
    ''' reaches the indexer, which throws.
    ''' </summary>
    Public Sub BuildFaceNormalsFromTriangles(ByRef normals As Polygon3f, indexes As List(Of Integer), scaleX As Single, scaleY As Single, scaleZ As Single, scaleOrigin As Vector3f)
        If normals Is Nothing Then
            normals = New Polygon3f()
        End If
        normals.Clear()
        normals.Capacity = indexes.Count \ 3
        For i As Integer = 0 To indexes.Count - 1 Step 3
            If i + 2 >= indexes.Count Then
                Exit For
            End If
            Dim v0 As Integer = indexes(i)
            Dim v1 As Integer = indexes(i + 1)
            Dim v2 As Integer = indexes(i + 2)

            If v0 < Count AndAlso v1 < Count AndAlso v2 < Count Then
                Dim tScaledV0 As New Vector3f(Me(v0))
                tScaledV0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                Dim tScaledV1 As New Vector3f(Me(v1))
                tScaledV1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                Dim tScaledV2 As New Vector3f(Me(v2))
                tScaledV2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                Dim normal As Vector3f = tScaledV0.GetNormalForTriangle(tScaledV1, tScaledV2)
                normals.Add(normal)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Averages face normals per vertex. normals gets one zeroed entry per point, each valid
    ''' triangle adds its face normal to its three vertices, and each sum is then divided by its
    ''' count and normalized. Example: a vertex shared by faces (0,0,1) and (0,1,0) sums to (0,1,1),
    ''' becomes (0,0.5,0.5), then about (0,0.707,0.707). A vertex that no triangle uses is divided
    ''' by a count of zero.
    ''' </summary>
    Public Sub BuildVertexNormalsFromTriangles(ByRef normals As Polygon3f, indexes As List(Of Integer), scaleX As Single, scaleY As Single, scaleZ As Single, scaleOrigin As Vector3f)
        If normals Is Nothing Then
            normals = New Polygon3f()
        Else
            normals.Clear()
        End If
        Dim normalCount As New List(Of Integer)()
        ' Accumulators are aligned by index with this list, so normals(i) and normalCount(i)
        ' belong to point i.
        For i As Integer = 0 To Count - 1
            normals.Add(New Vector3f())
            normalCount.Add(0)
        Next

        For i As Integer = 0 To indexes.Count - 1 Step 3
            If i + 2 >= indexes.Count Then
                Exit For
            End If
            Dim v0 As Integer = indexes(i)
            Dim v1 As Integer = indexes(i + 1)
            Dim v2 As Integer = indexes(i + 2)

            If v0 < Count AndAlso v1 < Count AndAlso v2 < Count Then
                Dim tScaledV0 As New Vector3f(Me(v0))
                tScaledV0.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                Dim tScaledV1 As New Vector3f(Me(v1))
                tScaledV1.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                Dim tScaledV2 As New Vector3f(Me(v2))
                tScaledV2.ScaleBy(scaleX, scaleY, scaleZ, scaleOrigin)
                Dim normal As Vector3f = tScaledV0.GetNormalForTriangle(tScaledV1, tScaledV2)
                normals(v0) += normal
                normalCount(v0) += 1
                normals(v1) += normal
                normalCount(v1) += 1
                normals(v2) += normal
                normalCount(v2) += 1
            End If
        Next

        For i As Integer = 0 To Count - 1
            normals(i) /= CSng(normalCount(i))
            normals(i) = normals(i).Normalize
        Next
    End Sub

    ''' <summary>
    ''' -1 is the only value treated as invalid; 0 and other negative values count as valid keys.
    ''' </summary>
    Public Function IsKeyValid() As Boolean
        Return _key <> INVALID_KEY
    End Function

    ''' <summary>
    ''' True when any vertex reports unsaved changes or the polygon's own flag is set. The vertex
    ''' check runs first and stops at the first hit.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
        For Each v As Vector3f In Me
            If v.NeedsSaving() Then
                Return True
            End If
        Next
        Return _notSaved
    End Function

    ''' <summary>
    ''' Resets each vertex's state as well as the polygon flag, so both sources that NeedsSaving
    ''' reads are reset.
    ''' </summary>
    Public Overridable Sub MarkAsSaved()
        For Each v As Vector3f In Me
            v.MarkAsSaved()
        Next
        _notSaved = False
    End Sub

    ''' <summary>
    ''' Replaces this polygon's key and points with copies of obj's. The reference check matters:
    ''' copying from itself would Clear the list and then iterate the now empty list, losing every
    ''' point. A non-Polygon3f argument throws InvalidCastException from CType. The not-saved flag
    ''' is not copied; the local Add sets it.
    ''' </summary>
    Public Overridable Sub MemberCopy(obj As Object)
        If Not ReferenceEquals(Me, obj) Then
            Dim other As Polygon3f = CType(obj, Polygon3f)
            Capacity = Math.Max(Capacity, other.Count)
            _key = other._key
            Clear()
            For Each v As Vector3f In other
                Add(New Vector3f(v))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Renumbers vertex IDs from 0 to Count-1 in list order before validating any vertex, so each
    ''' Validate call sees the final numbering of every point.
    ''' </summary>
    Public Sub Validate()
        Dim id As Integer = 0
        For Each v As Vector3f In Me
            v.ID = id
            id += 1
        Next
        For Each v As Vector3f In Me
            v.Validate()
        Next
    End Sub

End Class
End Namespace
