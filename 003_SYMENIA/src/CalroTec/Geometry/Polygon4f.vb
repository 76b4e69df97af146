' Holds an ordered list of four-component points plus an integer key and a dirty flag. Points can
' come from a 4×N Single array, another Polygon4f or a Polygon3f, and the polygon converts to
' Polygon3f or Polygon4d. The Add, Insert, Remove, RemoveAt, Item, Reverse and Sort overloads and
' both key setters set _notSaved. NeedsSaving also asks every point, and MarkAsSaved clears both
' levels. Distance sorting goes through SortImplementation, which reorders the polygon in place or
' fills a caller's selection with the k nearest points. Clone, DeepCopy and two copy constructors
' go through MemberCopy, which copies the key and rebuilds each point.
Imports System.IO
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Extensions.CloneExtensions
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Geometry
''' <summary>
''' Polygon class to hold a sequence of points
''' </summary>
<Serializable, XmlRoot("Polygon")>
Public Class Polygon4f
    Inherits Generic.List(Of Vector4f)
    Implements ICloneable, IDeepCopy, AcceptsVisitors

#Region "Private members"
    ''' <summary>
    ''' Sentinel meaning the polygon has no key: IsKeyValid tests against it, and XMLKey writes no
    ''' attribute for it.
    ''' </summary>
    Private Const INVALID_KEY As Integer = -1
    ''' <summary>
    ''' Starts True, so a new polygon counts as unsaved until MarkAsSaved runs.
    ''' </summary>
    Private _notSaved As Boolean = True
    Private _key As Integer = INVALID_KEY
#End Region
#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(key As Integer)
        MyBase.New()
        _key = key
    End Sub
    ''' <summary>
    ''' The array is read as 4 rows by N columns: each column is one point, rows 0 to 3 giving X, Y,
    ''' Z and W. A 4×3 array therefore yields three points.
    ''' </summary>
    Public Sub New(data As Single(,))
        MyBase.New()
        If data.GetLength(0) <> 4 Then
            Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly four elements in the first dimension")
        End If
        For i As Integer = 0 To data.GetLength(1) - 1
            Me.Add(New Vector4f(data(0, i), data(1, i), data(2, i), data(3, i)))
        Next i
    End Sub
    Public Sub New(key As Integer, data As Single(,))
        MyBase.New()
        If data.GetLength(0) <> 4 Then
            Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly four elements in the first dimension")
        End If
        _key = key
        For i As Integer = 0 To data.GetLength(1) - 1
            Me.Add(New Vector4f(data(0, i), data(1, i), data(2, i), data(3, i)))
        Next i
    End Sub
    ''' <summary>
    ''' Takes only the first n columns. A 4×5 array with n=2 yields two points, while n=6 throws. A
    ''' negative n gives an empty polygon because the loop never runs.
    ''' </summary>
    Public Sub New(data As Single(,), n As Integer)
        MyBase.New()
        If data.GetLength(0) <> 4 Then
            Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly four elements in the first dimension")
        End If
        If data.GetLength(1) < n Then
            Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length N=" & n)
        End If
        For i As Integer = 0 To n - 1
            Me.Add(New Vector4f(data(0, i), data(1, i), data(2, i), data(3, i)))
        Next i
    End Sub
    Public Sub New(key As Integer, data As Single(,), n As Integer)
        MyBase.New()
        If data.GetLength(0) <> 4 Then
            Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly four elements in the first dimension")
        End If
        If data.GetLength(1) < n Then
            Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length N=" & n)
        End If
        _key = key
        For i As Integer = 0 To n - 1
            Me.Add(New Vector4f(data(0, i), data(1, i), data(2, i), data(3, i)))
        Next i
    End Sub
    ''' <summary>
    ''' The start must be a real column index, so an array with no columns throws even when n is 0.
    ''' For a 4×5 array, start=3 with n=2 takes columns 3 and 4, while n=3 fails the S+N check
    ''' because 6 exceeds 5.
    ''' </summary>
    Public Sub New(data As Single(,), start As Integer, n As Integer)
        MyBase.New()
        If data.GetLength(0) <> 4 Then
            Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly four elements in the first dimension")
        End If
        If start < 0 OrElse start > data.GetLength(1) - 1 Then
            Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified start index S=" & start)
        End If
        If data.GetLength(1) < start + n Then
            Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length S+N=" & start + n)
        End If
        For i As Integer = start To start + n - 1
            Me.Add(New Vector4f(data(0, i), data(1, i), data(2, i), data(3, i)))
        Next i
    End Sub
    Public Sub New(key As Integer, data As Single(,), start As Integer, n As Integer)
        MyBase.New()
        If data.GetLength(0) <> 4 Then
            Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly four elements in the first dimension")
        End If
        If start < 0 OrElse start > data.GetLength(1) - 1 Then
            Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified start index S=" & start)
        End If
        If data.GetLength(1) < start + n Then
            Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length S+N=" & start + n)
        End If
        _key = key
        For i As Integer = start To start + n - 1
            Me.Add(New Vector4f(data(0, i), data(1, i), data(2, i), data(3, i)))
        Next i
    End Sub
    ''' <summary>
    ''' Each Polygon3f point is widened through the Vector4f constructor that takes a 3D vector.
    ''' </summary>
    Public Sub New(p As Polygon3f)
        MyBase.New()
        For i As Integer = 0 To p.Count - 1
            Me.Add(New Vector4f(p(i)))
        Next i
    End Sub
    Public Sub New(key As Integer, p As Polygon3f)
        MyBase.New()
        For i As Integer = 0 To p.Count - 1
            Me.Add(New Vector4f(p(i)))
        Next i
        _key = key
    End Sub
    ''' <summary>
    ''' Delegates to MemberCopy, which also copies the source key. The overload with a key then
    ''' overwrites it.
    ''' </summary>
    Public Sub New(p As Polygon4f)
        MyBase.New()
        MemberCopy(p)
    End Sub
    Public Sub New(key As Integer, p As Polygon4f)
        MyBase.New()
        MemberCopy(p)
        _key = key
    End Sub
    ''' <summary>
    ''' Each copied point is a new Vector4f built from the source point. The source's key is not
    ''' copied.
    ''' </summary>
    Public Sub New(p As Polygon4f, n As Integer)
        MyBase.New()
        If p.Count < n Then
            Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length N=" & n)
        End If
        For i As Integer = 0 To n - 1
            Me.Add(New Vector4f(p(i)))
        Next i
    End Sub
    Public Sub New(key As Integer, p As Polygon4f, n As Integer)
        MyBase.New()
        If p.Count < n Then
            Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length N=" & n)
        End If
        _key = key
        For i As Integer = 0 To n - 1
            Me.Add(New Vector4f(p(i)))
        Next i
    End Sub
    ''' <summary>
    ''' The start s must lie in 0..Count-1, so an empty source throws even for n=0.
    ''' </summary>
    Public Sub New(p As Polygon4f, s As Integer, n As Integer)
        MyBase.New()
        If s < 0 OrElse s > p.Count - 1 Then
            Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified start index S=" & s)
        End If
        If p.Count < s + n Then
            Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length S+N=" & s + n)
        End If
        For i As Integer = s To s + n - 1
            Me.Add(New Vector4f(p(i)))
        Next i
    End Sub
    Public Sub New(key As Integer, p As Polygon4f, s As Integer, n As Integer)
        MyBase.New()
        If s < 0 OrElse s > p.Count - 1 Then
            Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified start index S=" & s)
        End If
        If p.Count < s + n Then
            Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length S+N=" & s + n)
        End If
        _key = key
        For i As Integer = s To s + n - 1
            Me.Add(New Vector4f(p(i)))
        Next i
    End Sub
#End Region
    Public Function ToPolygon3f() As Polygon3f
        Dim p As New Polygon3f

        ' Presizes the target list to avoid regrowing while adding. The W component is dropped.
        p.Capacity = Math.Max(p.Capacity, Me.Count)
        For Each v As Vector4f In Me
            p.Add(New Vector3f(v.X, v.Y, v.Z))
        Next v

        Return p
    End Function
    Public Function ToPolygon4d() As Polygon4d
        Dim p As New Polygon4d

        p.Capacity = Math.Max(p.Capacity, Me.Count)
        For Each v As Vector4f In Me
            p.Add(New Vector4d(v.X, v.Y, v.Z, v.W))
        Next v

        Return p
    End Function
#Region "Overrides"
#Region "Public Interface"
    <XmlIgnore>
    Public Property Key As Integer
        Get
            Return _key
        End Get
        Set(value As Integer)
            ' Assigning the current value leaves the dirty flag alone, so only a real change marks
            ' the polygon unsaved.
            If _key <> value Then
                _key = value
                _notSaved = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' XML form of the key. Returning Nothing for the sentinel makes XmlSerializer omit the
    ''' attribute. On reading, any text that Integer.TryParse rejects, including a missing value,
    ''' falls back to the sentinel.
    ''' </summary>
    <XmlAttribute("Key")>
    Public Property XMLKey As String
        Get
            If _key = INVALID_KEY Then
                Return Nothing
            End If
            Return _key.ToString
        End Get
        Set(value As String)
            Dim k As Integer = INVALID_KEY
            If Integer.TryParse(value, k) Then
                'String conversion was successful

                If _key <> k Then
                    _key = k
                    _notSaved = True
                End If
            Else
                'String conversion failed, reset to the invalid key and note the change
                If _key <> INVALID_KEY Then
                    _key = INVALID_KEY
                    _notSaved = True
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Clone and DeepCopy produce the same result: a new polygon whose points are rebuilt through
    ''' New Vector4f and whose key is copied.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return New Polygon4f(Me)
    End Function
    Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
        Return New Polygon4f(Me)
    End Function
    Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
        visitor.Visit(Me)
    End Sub
    ''' <summary>Method to add element</summary>
    Public Overloads Sub Add(item As Vector4f)
        MyBase.Add(item)
        _notSaved = True
    End Sub
    Public Overloads Sub Insert(index As Integer, item As Vector4f)
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub
    Public Overloads Function Remove(item As Vector4f) As Boolean
        ' The flag is set before removing, so it becomes True even when the item is not found and
        ' Remove returns False.
        _notSaved = True
        Return MyBase.Remove(item)
    End Function
    Public Overloads Sub RemoveAt(index As Integer)
        _notSaved = True
        MyBase.RemoveAt(index)
    End Sub
    Public Overloads Property Item(index As Integer) As Vector4f
        Get
            Return MyBase.Item(index)
        End Get
        Set
            MyBase.Item(index) = Value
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
    Public Overloads Sub Sort(comparer As IComparer(Of Vector4f))
        MyBase.Sort(comparer)
        _notSaved = True
    End Sub
    Public Overloads Sub Sort(index As Integer, count As Integer, comparer As IComparer(Of Vector4f))
        MyBase.Sort(index, count, comparer)
        _notSaved = True
    End Sub
    Public Overloads Sub Sort(comparison As Comparison(Of Vector4f))
        MyBase.Sort(comparison)
        _notSaved = True
    End Sub

    Public Sub SortByLength()
        MyBase.Sort(New Vector4fByLengthComparer)
        _notSaved = True
    End Sub
    ''' <summary>Selects the points nearest to a predefined location, or sorts all points by distance</summary>
    ''' <param name="origin">Origin location</param>
    ''' <param name="k">Number of nearest points to select (0 to sort all points by distance)</param>
    Public Sub SortByDistanceTo(origin As Vector4f, k As Integer, ByRef selection As Polygon4f)
        SortImplementation(origin, False, k, selection)
    End Sub
    ''' <summary>Sorts the data structure by distance from a predefined location</summary>
    ''' <param name="origin">Origin location</param>
    Public Sub SortByDistanceTo(origin As Vector4f)
        SortImplementation(origin, False, 0, Nothing)
    End Sub
    ''' <summary>Selects the points nearest to a predefined location, or sorts all points by distance</summary>
    '''   <param name="origin">Origin location</param>
    ''' <param name="k">Number of nearest points to select (0 to sort all points by distance)</param>
    Public Sub SortByDistanceTo(origin As Vector3f, k As Integer, ByRef selection As Polygon4f)
        ' A 3D origin is widened to Vector4f, and distances then use only X, Y and Z.
        SortImplementation(New Vector4f(origin), True, k, selection)
    End Sub
    ''' <summary>Sorts the data structure by distance from a predefined location</summary>
    ''' <param name="origin">Origin location</param>
    Public Sub SortByDistanceTo(origin As Vector3f)
        SortImplementation(New Vector4f(origin), True, 0, Nothing)
    End Sub
    ''' <summary>
    ''' Keeps temp sorted by distance. When k&gt;0, temp never holds more than k pairs. Worked case
    ''' with k=2 and distances 5, 3, 4: temp becomes [5], then [3,5]; then 5 is dropped because 4 is
    ''' smaller, and 4 is inserted, giving [3,4]. A negative k makes the List constructor throw on
    ''' its capacity.
    ''' </summary>
    Private Sub SortImplementation(origin As Vector4f, ignoreW As Boolean, k As Integer, ByRef selection As Polygon4f)
        ' The capacity of k is only a presize. With k=0 the list grows as needed.
        Dim temp As New List(Of KeyValuePair(Of Single, Vector4f))(k)
        Dim c As New Vector4fPairComparer
        For Each v As Vector4f In Me
            Dim distance As Single
            If ignoreW Then
                distance = v.DistanceXYZTo(origin)
            Else
                distance = v.DistanceTo(origin)
            End If
            If k = 0 Then
                temp.Add(New KeyValuePair(Of Single, Vector4f)(distance, v))
                Continue For
            End If
            ' When the list is full, its worst entry is evicted only if the new distance is
            ' strictly smaller. A tie with the current k-th distance keeps the earlier point.
            If temp.Count = k Then
                If temp(k - 1).Key > distance Then
                    temp.RemoveAt(k - 1)
                End If
            End If
            If temp.Count < k Then
                Dim kvp As New KeyValuePair(Of Single, Vector4f)(distance, v)
                ' BinarySearch returns the bitwise complement of the insertion index when no equal
                ' key exists. Xor -1 turns it back, so a miss that returns -2 becomes index 1. On
                ' an exact hit, the new pair is inserted before the equal entry.
                Dim i As Integer = temp.BinarySearch(kvp, c)
                If i < 0 Then
                    i = i Xor -1
                End If
                temp.Insert(i, kvp)
            End If
        Next v
        If k = 0 Then
            ' In the k=0 path nothing was ordered during the loop, so one sort with the same pair
            ' comparer orders everything at the end.
            temp.Sort(c)
            ' MyBase.Clear is not one of the overloads here, so it does not touch the flag. The
            ' flag is set by the Add calls that follow and again at the end of the method.
            MyBase.Clear()
            For Each kvp As KeyValuePair(Of Single, Vector4f) In temp
                ' The ID is read before the add and written back onto the newly added element, so
                ' each point keeps the ID it had before sorting.
                Dim i As Integer = kvp.Value.ID
                Me.Add(kvp.Value)
                MyBase.Item(Count - 1).ID = i
            Next kvp
        Else
            ' A selection passed as Nothing is created here. An existing selection is emptied and
            ' reused, which is why the parameter is ByRef.
            If selection Is Nothing Then
                selection = New Polygon4f
            Else
                selection.Clear()
            End If
            For Each kvp As KeyValuePair(Of Single, Vector4f) In temp
                Dim i As Integer = kvp.Value.ID
                selection.Add(kvp.Value)
                selection(selection.Count - 1).ID = i
            Next kvp
        End If
        ' Only the in-place sort changes this polygon. Selecting the k nearest points leaves it,
        ' and its dirty flag, untouched.
        If k = 0 Then _notSaved = True
    End Sub
    Public Sub SortByX()
        ' Goes through the Sort overload above, which already sets the flag.
        Sort(New Vector4fByXComparer)
        _notSaved = True
    End Sub
    Public Sub SortByY()
        Sort(New Vector4fByYComparer)
        _notSaved = True
    End Sub
    Public Sub SortByZ()
        Sort(New Vector4fByZComparer)
        _notSaved = True
    End Sub
    Public Sub SortByW()
        Sort(New Vector4fByWComparer)
        _notSaved = True
    End Sub
    ''' <summary>
    ''' Exact Single comparison with no tolerance, so a coordinate that differs by rounding error
    ''' does not match.
    ''' </summary>
    Public Function ContainsX(x As Single) As Boolean
        For Each v As Vector4f In Me
            If v.X = x Then
                Return True
            End If
        Next v
        Return False
    End Function
    Public Function ContainsY(y As Single) As Boolean
        For Each v As Vector4f In Me
            If v.Y = y Then
                Return True
            End If
        Next v
        Return False
    End Function
    Public Function ContainsZ(z As Single) As Boolean
        For Each v As Vector4f In Me
            If v.Z = z Then
                Return True
            End If
        Next v
        Return False
    End Function
    Public Function ContainsW(w As Single) As Boolean
        For Each v As Vector4f In Me
            If v.W = w Then
                Return True
            End If
        Next v
        Return False
    End Function
    Public Overloads Function Contains(tv As Vector3f) As Boolean
        For Each v As Vector4f In Me
            If v.X = tv.X AndAlso v.Y = tv.Y AndAlso v.Z = tv.Z Then
                Return True
            End If
        Next v
        Return False
    End Function
    ''' <summary>
    ''' Returns the first matching position. When nothing matches, index is left as the caller
    ''' passed it.
    ''' </summary>
    Public Overloads Function Contains(tv As Vector3f, ByRef index As Integer) As Boolean
        Dim i As Integer = 0
        For Each v As Vector4f In Me
            If v.X = tv.X AndAlso v.Y = tv.Y AndAlso v.Z = tv.Z Then
                index = i
                Return True
            End If
            i += 1
        Next v
        Return False
    End Function
    Public Overloads Function Contains(x As Single, y As Single, z As Single) As Boolean
        For Each v As Vector4f In Me
            If v.X = x AndAlso v.Y = y AndAlso v.Z = z Then
                Return True
            End If
        Next v
        Return False
    End Function
    Public Overloads Function Contains(x As Single, y As Single, z As Single, ByRef index As Integer) As Boolean
        Dim i As Integer = 0
        For Each v As Vector4f In Me
            If v.X = x AndAlso v.Y = y AndAlso v.Z = z Then
                index = i
                Return True
            End If
            i += 1
        Next v
        Return False
    End Function
    Public Overloads Function Contains(tv As Vector4f) As Boolean
        For Each v As Vector4f In Me
            If v.X = tv.X AndAlso v.Y = tv.Y AndAlso v.Z = tv.Z AndAlso v.W = tv.W Then
                Return True
            End If
        Next v
        Return False
    End Function
    Public Overloads Function Contains(tv As Vector4f, ByRef index As Integer) As Boolean
        Dim i As Integer = 0
        For Each v As Vector4f In Me
            If v.X = tv.X AndAlso v.Y = tv.Y AndAlso v.Z = tv.Z AndAlso v.W = tv.W Then
                index = i
                Return True
            End If
            i += 1
        Next v
        Return False
    End Function
    Public Overloads Function Contains(x As Single, y As Single, z As Single, w As Single) As Boolean
        For Each v As Vector4f In Me
            If v.X = x AndAlso v.Y = y AndAlso v.Z = z AndAlso v.W = w Then
                Return True
            End If
        Next v
        Return False
    End Function
    ''' <summary>
    ''' Each Single coordinate is widened to Double before comparing. A Double argument matches only
    ''' when it exactly equals the widened Single value.
    ''' </summary>
    Public Overloads Function Contains(x As Double, y As Double, z As Double, w As Double, ByRef index As Integer) As Boolean
        Dim i As Integer = 0
        For Each v As Vector4f In Me
            If v.X = x AndAlso v.Y = y AndAlso v.Z = z AndAlso v.W = w Then
                index = i
                Return True
            End If
            i += 1
        Next v
        Return False
    End Function
    ''' <summary>
    ''' Delegates to each point and does not set this polygon's flag. NeedsSaving reports the change
    ''' only if the point tracks it itself.
    ''' </summary>
    Public Sub Round(decimalPlaces As Integer)
        For Each v As Vector4f In Me
            v.Round(decimalPlaces)
        Next v
    End Sub
    Public Sub Range(minimum As Single, maximum As Single)
        For Each v As Vector4f In Me
            v.Range(minimum, maximum)
        Next v
    End Sub
    Public Function IsKeyValid() As Boolean
        Return _key <> INVALID_KEY
    End Function
    ''' <summary>
    ''' Returns True if any point reports unsaved changes, even when the polygon's own flag is
    ''' False.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
        For Each v As Vector4f In Me
            If v.NeedsSaving() Then
                Return True
            End If
        Next v
        Return _notSaved
    End Function
    Public Overridable Sub MarkAsSaved()
        For Each v As Vector4f In Me
            v.MarkAsSaved()
        Next v
        _notSaved = False
    End Sub
    ''' <summary>
    ''' Copying onto itself is skipped, because clearing first would otherwise destroy the source.
    ''' An obj that is not a Polygon4f makes CType throw. _notSaved is not copied; it ends up True
    ''' because every point goes through the Add overload.
    ''' </summary>
    Public Overridable Sub MemberCopy(obj As Object)
        If Not (Me Is obj) Then
            Dim p As Polygon4f = CType(obj, Polygon4f)
            Me.Capacity = Math.Max(Me.Capacity, p.Count)
            _key = p._key
            MyBase.Clear()
            For Each v As Vector4f In p
                Me.Add(New Vector4f(v))
            Next v
        End If
    End Sub
#End Region
    ''' <summary>
    ''' First renumbers IDs 0..Count-1 in list order, so every point has its final ID before any
    ''' point's own Validate runs.
    ''' </summary>
    Public Sub Validate()
        Dim index As Integer = 0
        For Each v As Vector4f In Me
            v.ID = index
            index += 1
        Next v
        For Each v As Vector4f In Me
            v.Validate()
        Next v
    End Sub
#End Region
End Class
End Namespace
