Option Explicit On
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Linq
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions


Namespace CalroTec.Geometry

    ''' <summary>
    ''' Serialized as an element named Polygon; the key is written as an attribute through XMLKey,
    ''' not through Key.
    ''' </summary>
    <Serializable()>
    <XmlRoot("Polygon")>
    Public Class Polygon4d
        Inherits List(Of Vector4d)
        Implements ICloneable
        Implements CloneExtensions.IDeepCopy
        Implements AcceptsVisitors

        ''' <summary>
        ''' -1 marks "no key". A polygon therefore cannot hold -1 as a real key, because IsKeyValid
        ''' reports it as unset.
        ''' </summary>
        Private Const INVALID_KEY As Integer = -1
        ''' <summary>
        ''' A new polygon starts as needing saving; only MarkAsSaved clears this.
        ''' </summary>
        Private _notSaved As Boolean = True

        Public Sub New()
        End Sub

        Public Sub New(key As Integer)
            Me._key = key
        End Sub

        Public Sub New(data(,) As Double)
            ' The first dimension holds the four components and the second holds the points. Point
            ' i is (data(0, i), data(1, i), data(2, i), data(3, i)), so an array declared data(3,
            ' 9) gives ten points.
            If (data.GetLength(0) <> 4) Then _
                Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly four elements in the first dimension")

            For i As Integer = 0 To data.GetLength(1) - 1
                Me.Add(New Vector4d(data(0, i), data(1, i), data(2, i), data(3, i)))
            Next
        End Sub

        Public Sub New(key As Integer, data(,) As Double)
            If (data.GetLength(0) <> 4) Then _
                Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly four elements in the first dimension")

            Me._key = key
            For i As Integer = 0 To data.GetLength(1) - 1
                Me.Add(New Vector4d(data(0, i), data(1, i), data(2, i), data(3, i)))
            Next
        End Sub

        Public Sub New(data(,) As Double, n As Integer)
            If (data.GetLength(0) <> 4) Then _
                Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly four elements in the first dimension")

            ' An n larger than the column count throws. An n of 0 or less gives an empty polygon,
            ' because the loop does not run.
            If (data.GetLength(1) < n) Then _
                Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length N=" & n)

            For i As Integer = 0 To n - 1
                Me.Add(New Vector4d(data(0, i), data(1, i), data(2, i), data(3, i)))
            Next
        End Sub

        Public Sub New(key As Integer, data(,) As Double, n As Integer)
            If (data.GetLength(0) <> 4) Then _
                Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly four elements in the first dimension")

            If (data.GetLength(1) < n) Then _
                Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length N=" & n)

            Me._key = key
            For i As Integer = 0 To n - 1
                Me.Add(New Vector4d(data(0, i), data(1, i), data(2, i), data(3, i)))
            Next
        End Sub

        Public Sub New(data(,) As Double, start As Integer, n As Integer)
            If (data.GetLength(0) <> 4) Then _
                Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly four elements in the first dimension")

            ' start must index an existing column, so an array with no columns always throws, even
            ' when n = 0. With ten columns, start 7 and n 3 pass (7 + 3 = 10), while n 4 throws.
            If (0 > start OrElse start > data.GetLength(1) - 1) Then _
                Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified start index S=" & start)

            If (data.GetLength(1) < start + n) Then _
                Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length S+N=" & start + n)

            For i As Integer = start To start + n - 1
                Me.Add(New Vector4d(data(0, i), data(1, i), data(2, i), data(3, i)))
            Next
        End Sub

        Public Sub New(key As Integer, data(,) As Double, start As Integer, n As Integer)
            If (data.GetLength(0) <> 4) Then _
                Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly four elements in the first dimension")

            If (0 > start OrElse start > data.GetLength(1) - 1) Then _
                Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified start index S=" & start)

            If (data.GetLength(1) < start + n) Then _
                Throw New InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length S+N=" & start + n)

            Me._key = key
            For i As Integer = start To start + n - 1
                Me.Add(New Vector4d(data(0, i), data(1, i), data(2, i), data(3, i)))
            Next
        End Sub

        Public Sub New(p As Polygon3d)
            For i As Integer = 0 To p.Count - 1
                Me.Add(New Vector4d(p(i)))
            Next
        End Sub

        Public Sub New(key As Integer, p As Polygon3d)
            For i As Integer = 0 To p.Count - 1
                Me.Add(New Vector4d(p(i)))
            Next
            Me._key = key
        End Sub

        Public Sub New(p As Polygon4d)
            Me.MemberCopy(p)
        End Sub

        Public Sub New(key As Integer, p As Polygon4d)
            Me.MemberCopy(p)
            Me._key = key
        End Sub

        Public Sub New(p As Polygon4d, n As Integer)
            ' The key is not taken from p, so it stays INVALID_KEY unless one is passed. An n of 0
            ' or less gives an empty polygon.
            If (p.Count < n) Then _
                Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length N=" & n)

            For i As Integer = 0 To n - 1
                Me.Add(New Vector4d(p(i)))
            Next
        End Sub

        Public Sub New(key As Integer, p As Polygon4d, n As Integer)
            If (p.Count < n) Then _
                Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length N=" & n)

            Me._key = key
            For i As Integer = 0 To n - 1
                Me.Add(New Vector4d(p(i)))
            Next
        End Sub

        Public Sub New(p As Polygon4d, s As Integer, n As Integer)
            ' These are the same bounds as in the array form: s must be an existing index, so an
            ' empty p always throws.
            If (0 > s OrElse s > p.Count - 1) Then _
                Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified start index S=" & s)

            If (p.Count < s + n) Then _
                Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length S+N=" & s + n)

            For i As Integer = s To s + n - 1
                Me.Add(New Vector4d(p(i)))
            Next
        End Sub

        Public Sub New(key As Integer, p As Polygon4d, s As Integer, n As Integer)
            If (0 > s OrElse s > p.Count - 1) Then _
                Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified start index S=" & s)

            If (p.Count < s + n) Then _
                Throw New InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length S+N=" & s + n)

            Me._key = key
            For i As Integer = s To s + n - 1
                Me.Add(New Vector4d(p(i)))
            Next
        End Sub

        Public Function ToPolygon3d() As Polygon3d
            Dim p As New Polygon3d
            ' This reserves room for Count points; Max avoids lowering the default capacity.
            p.Capacity = Math.Max(p.Capacity, Me.Count)
            For Each v As Vector4d In Me
                ' W is dropped; only x, y and z are carried over.
                p.Add(New Vector3d(v.X, v.Y, v.Z))
            Next

            Return (p)
        End Function

        Public Function ToPolygon4f() As Polygon4f
            Dim pf As New Polygon4f
            pf.Capacity = Math.Max(pf.Capacity, Me.Count)
            For Each v As Vector4d In Me
                ' CSng keeps about seven significant digits, so large survey coordinates lose
                ' precision; 123456789.123 becomes 123456792.
                pf.Add(New Vector4f(CSng(v.X), CSng(v.Y), CSng(v.Z), CSng(v.W)))
            Next

            Return (pf)
        End Function

        Private _key As Integer = INVALID_KEY
        ''' <summary>
        ''' key does not do anything internally,
        ''' it is solely there for the use of the
        ''' class user.
        ''' </summary>
        <XmlIgnore()>
        Public Property Key() As Integer
            Get
                Return Me._key
            End Get
            Set(ByVal Value As Integer)
                ' In a single-line If, both statements joined by the colon belong to Then, so the
                ' flag is set only when the key actually changes.
                If _key <> Value Then _
                    Me._key = Value : _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' XML serialization friendly version of key property
        ''' </summary>
        <XmlAttribute("Key")>
        Public Property XMLKey() As String
            Get
                ' Returning Nothing makes XmlSerializer leave out the Key attribute when no key is
                ' set.
                If _key = INVALID_KEY Then Return Nothing
                Return _key.ToString()
            End Get
            Set(ByVal Value As String)
                ' Any text that is not an integer, including Nothing, resets the key to
                ' INVALID_KEY. The text "-1" gives the same result.
                Dim k As Integer = INVALID_KEY
                If Integer.TryParse(Value, k) Then
                    If _key <> k Then _key = k : _notSaved = True
                Else
                    If _key <> INVALID_KEY Then _key = INVALID_KEY : _notSaved = True
                End If
            End Set
        End Property

#Region "IClonable Members"

        ''' <summary>
        ''' Virtual copy constructor
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Clone and DeepCopy give the same result: a new list built by MemberCopy, with each
            ' point passed through New Vector4d. The copy starts as needing saving because Add
            ' sets the flag.
            Return (New Polygon4d(Me))
        End Function

#End Region

#Region "IDeepCopy Members"
        ''' <summary>
        ''' Virtual copy constructor
        ''' </summary>
        Public Function DeepCopy() As Object Implements CloneExtensions.IDeepCopy.DeepCopy
            Return (New Polygon4d(Me))
        End Function

#End Region

        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

#Region "Overridden list members"

        ''' <summary>
        ''' Shadows only hides the List(Of Vector4d) members. Calls made through a base-typed
        ''' reference, and members not redeclared here such as Clear or AddRange, change the list
        ''' without setting _notSaved.
        ''' </summary>
        Public Shadows Sub Add(ByVal item As Vector4d)
            MyBase.Add(item)
            _notSaved = True
        End Sub

        Public Shadows Sub Insert(ByVal index As Integer, ByVal item As Vector4d)
            MyBase.Insert(index, item)
            _notSaved = True
        End Sub

        Public Shadows Function Remove(ByVal item As Vector4d) As Boolean
            ' The flag is set before the base call, so it is set even when the item is not found
            ' and False is returned.
            _notSaved = True
            Return (MyBase.Remove(item))
        End Function

        Public Shadows Sub RemoveAt(ByVal index As Integer)
            ' The flag is set before the call, so it stays set even when an index out of range
            ' throws ArgumentOutOfRangeException.
            _notSaved = True
            MyBase.RemoveAt(index)
        End Sub

        Public Shadows Property Item(ByVal index As Integer) As Vector4d
            Get
                Return (MyBase.Item(index))
            End Get
            Set(ByVal value As Vector4d)
                MyBase.Item(index) = value
                _notSaved = True
            End Set
        End Property

        Public Shadows Sub Reverse()
            MyBase.Reverse()
            _notSaved = True
        End Sub

        Public Shadows Sub Reverse(ByVal index As Integer, ByVal count As Integer)
            MyBase.Reverse(index, count)
            _notSaved = True
        End Sub

        Public Shadows Sub Sort()
            MyBase.Sort()
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(ByVal comparer As IComparer(Of Vector4d))
            MyBase.Sort(comparer)
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of Vector4d))
            MyBase.Sort(index, count, comparer)
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(ByVal comparison As System.Comparison(Of Vector4d))
            MyBase.Sort(comparison)
            _notSaved = True
        End Sub

#End Region

#Region "Sorting"

        Public Sub SortByLength()
            MyBase.Sort(New Vector4dByLengthComparer)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Return k points closest to given origin.
        ''' All four components are used to measure distance.
        ''' </summary>
        ''' <param name="origin">Any position as vector</param>
        ''' <param name="k">number of points to return (0=all as sorted list)</param>
        ''' <param name="selection">k points closest to origin</param>
        ''' <remarks>Hint:  Points will be sorted in increasing
        ''' order of distance to origin</remarks>
        Public Sub SortByDistanceTo(ByVal origin As Vector4d, ByVal k As Integer, ByRef selection As Polygon4d)
            Me.SortImplementation(origin, False, k, selection)
        End Sub

        ''' <summary>
        ''' Sort all points by increasing distance 
        ''' to given origin.
        ''' All four components are used to measure distance.
        ''' </summary>
        ''' <param name="origin">Any position as vector</param>
        ''' <remarks>Hint:  Points will be sorted in increasing
        ''' order of distance to origin</remarks>
        Public Sub SortByDistanceTo(ByVal origin As Vector4d)
            Me.SortImplementation(origin, False, 0, Nothing)
        End Sub

        ''' <summary>
        ''' Return k points closest to given origin.
        ''' Vector4d, origin has 0 w component (spatial only)
        ''' </summary>
        ''' <param name="origin">Any position as vector</param>
        ''' <param name="k">number of points to return (0=all as sorted list)</param>
        ''' <param name="selection">k points closest to origin</param>
        ''' <remarks>Hint:  Points will be sorted in increasing
        ''' order of distance to origin</remarks>
        Public Sub SortByDistanceTo(ByVal origin As Vector3d, ByVal k As Integer, ByRef selection As Polygon4d)
            Me.SortImplementation(New Vector4d(origin), True, k, selection)
        End Sub

        ''' <summary>
        ''' Sort all points by increasing distance to given origin.
        ''' Vector4d, origin has 0 w component (spatial only)
        ''' </summary>
        ''' <param name="origin">Any position as vector</param>
        ''' <remarks>Sort order is according to increasing distance from origin</remarks>
        Public Sub SortByDistanceTo(ByVal origin As Vector3d)
            Me.SortImplementation(New Vector4d(origin), True, 0, Nothing)
        End Sub

        ''' <summary>
        ''' Implements all SortByDistanceTo..() functions.
        ''' </summary>
        ''' <param name="origin">Any position as vector</param>
        ''' <param name="ignoreW">Only used by Vector4d types.  If true, only x,y,z components will be used to measure length</param>
        ''' <param name="k">number of points to return (0=all, sorted)</param>
        ''' <param name="selection">k points closest to origin</param>
        ''' <remarks>Hint:  Points will be sorted in increasing
        ''' order of distance to origin</remarks>
        Private Sub SortImplementation(ByVal origin As Vector4d, ByVal ignoreW As Boolean, ByVal k As Integer, ByRef selection As Polygon4d)

            ' k is the initial capacity, so a negative k throws ArgumentOutOfRangeException here
            ' before anything is sorted. If k is larger than Count, selection receives all points
            ' in distance order.
            Dim piv As New List(Of KeyValuePair(Of Double, Vector4d))(k)
            Dim pc As New Vector4dPairComparer

            For Each v As Vector4d In Me
                Dim d As Double
                If ignoreW Then d = v.DistanceXYZTo(origin) Else d = v.DistanceTo(origin)

                If k = 0 Then
                    piv.Add(New KeyValuePair(Of Double, Vector4d)(d, v))
                Else
                    ' maintain the k closest distances in a list:

                    ' kick out last item if its distance is larger than that of the just evaluated point
                    If piv.Count = k Then
                        ' This relies on pc ordering pairs by increasing distance, so entry k - 1
                        ' is the farthest one kept. It is dropped only when the new point is
                        ' strictly closer. On a tie the earlier visited point stays and the new
                        ' one is skipped, since the list is still full. Example with k = 2 and
                        ' distances 5, 3, 4: the list becomes [5], then [3, 5], then 5 is dropped
                        ' and 4 inserted, giving [3, 4].
                        If piv(k - 1).Key > d Then
                            piv.RemoveAt(k - 1)
                        End If
                    End If

                    ' if list isn't at capacity yet (polygon may have less than k points): 
                    ' find correct insertion point in list and add evaluated point
                    If piv.Count < k Then
                        Dim kvp As New KeyValuePair(Of Double, Vector4d)(d, v)
                        Dim idx As Integer = piv.BinarySearch(kvp, pc)
                        ' BinarySearch returns the bitwise complement of the insertion point when
                        ' no equal entry exists. Xor -1 does the same as Not and turns it back
                        ' into that point, for example -3 into 2. A non-negative result is used as
                        ' it is, so an equal distance goes in at the entry that was found.
                        If idx < 0 Then idx = idx Xor -1
                        piv.Insert(idx, kvp)
                    End If
                End If
            Next

            ' Only when k = 0 is this polygon reordered; any selection passed in is left as it
            ' was. List.Sort is not stable, so points at equal distance may come out in any order.
            If k = 0 Then
                piv.Sort(pc)

                ' replace list with internal ordering
                Me.Clear()
                ' Clear is not redeclared here and does not touch _notSaved, but the Add calls
                ' below set it. The ID is read before Add and written back onto the stored
                ' element, so each point keeps its ID through the reordering.
                For Each kvp As KeyValuePair(Of Double, Vector4d) In piv
                    Dim id As Integer = kvp.Value.ID
                    Me.Add(kvp.Value)
                    MyBase.Item(Me.Count - 1).ID = id
                Next
            Else
                ' the k closest points are returned in "selection";
                ' the currently calling object will not be touched.
                If selection Is Nothing Then
                    selection = New Polygon4d
                Else
                    selection.Clear()
                End If

                For Each kvp As KeyValuePair(Of Double, Vector4d) In piv
                    Dim id As Integer = kvp.Value.ID
                    selection.Add(kvp.Value)
                    selection(selection.Count - 1).ID = id
                Next
            End If

            If k = 0 Then _notSaved = True

        End Sub


        ''' <summary>
        ''' Sort all points by increasing x component.
        ''' </summary>
        ''' <remarks>Sort order is according to increasing x components</remarks>
        Public Sub SortByX()
            ' List.Sort is not stable, so points with equal X may change their relative order. The
            ' same holds for the other axis sorts and for SortByLength.
            Me.Sort(New Vector4dByXComparer)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Sort all points by increasing y component.
        ''' </summary>
        ''' <remarks>Sort order is according to increasing y components</remarks>
        Public Sub SortByY()
            Me.Sort(New Vector4dByYComparer)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Sort all points by increasing z component.
        ''' </summary>
        ''' <remarks>Sort order is according to increasing z components</remarks>
        Public Sub SortByZ()
            Me.Sort(New Vector4dByZComparer)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Sort all points by increasing w component.
        ''' </summary>
        ''' <remarks>Sort order is according to increasing w components</remarks>
        Public Sub SortByW()
            Me.Sort(New Vector4dByWComparer)
            _notSaved = True
        End Sub

#End Region

#Region "Searching"

        ''' <summary>
        ''' Test if it contains at least a vector whose x component is x
        ''' </summary>
        ''' <param name="x">value to be compared to x component of vector data</param>
        ''' <returns>True or False</returns>
        Public Function ContainsX(ByVal x As Double) As Boolean
            For Each v As Vector4d In Me
                If v.X = x Then Return (True)
            Next
            Return (False)
        End Function

        ''' <summary>
        ''' Test if it contains at least a vector whose y component is y
        ''' </summary>
        ''' <param name="y">value to be compared to y component of vector data</param>
        ''' <returns>True or False</returns>
        Public Function ContainsY(ByVal y As Double) As Boolean
            For Each v As Vector4d In Me
                If v.Y = y Then Return (True)
            Next
            Return (False)
        End Function

        ''' <summary>
        ''' Test if it contains at least a vector whose z component is z
        ''' </summary>
        ''' <param name="z">value to be compared to z component of vector data</param>
        ''' <returns>True or False</returns>
        Public Function ContainsZ(ByVal z As Double) As Boolean
            For Each v As Vector4d In Me
                If v.Z = z Then Return (True)
            Next
            Return (False)
        End Function

        ''' <summary>
        ''' Test if it contains at least a vector whose w component is w
        ''' </summary>
        ''' <param name="w">value to be compared to w component of vector data</param>
        ''' <returns>True or False</returns>
        Public Function ContainsW(ByVal w As Double) As Boolean
            For Each v As Vector4d In Me
                If v.W = w Then Return (True)
            Next
            Return (False)
        End Function

#Region "Exact matching"

        ''' <summary>
        ''' Test if it contains at least a vector whose components are exactly equal
        ''' to those of the passed vector
        ''' </summary>
        ''' <param name="tv">value to be compared to all vector data VN</param>
        ''' <returns>True if A=V, False otherwise</returns>
        Public Function Contains(ByVal tv As Vector3d) As Boolean
            For Each v As Vector4d In Me
                ' The comparison is exact with =, so values that differ only by rounding do not
                ' match, and a NaN component never matches. W is not compared in the Vector3d and
                ' three-value overloads.
                If v.X = tv.X AndAlso v.Y = tv.Y AndAlso v.Z = tv.Z Then Return (True)
            Next
            Return (False)
        End Function

        ''' <summary>
        ''' Test if the collection contains a vector V
        ''' whose components are exactly equal to those of the passed vector "tv".
        ''' </summary>
        ''' <param name="tv">value to be compared to all vector data VN</param>
        ''' <param name="index">Index of first occurance of V if response is True</param>
        ''' <returns>True if at least one V=VT exists, False otherwise</returns>
        Public Function Contains(ByVal tv As Vector3d,
                                 ByRef index As Integer) As Boolean
            Dim icount As Integer = 0
            For Each v As Vector4d In Me
                If v.X = tv.X AndAlso v.Y = tv.Y AndAlso v.Z = tv.Z Then
                    ' index is only written on a match. When False is returned, it keeps the value
                    ' the caller passed in.
                    index = icount
                    Return (True)
                End If
                icount += 1
            Next

            Return (False)
        End Function

        ''' <summary>
        ''' Test if the collection contains a vector V
        ''' whose components are exactly equal to the passed values.
        ''' </summary>
        ''' <param name="x">value to be compared to all x components in V</param>
        ''' <param name="y">value to be compared to all y components in V</param>
        ''' <param name="z">value to be compared to all z components in V</param>
        ''' <returns>True or False</returns>
        Public Function Contains(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Boolean
            For Each v As Vector4d In Me
                If v.X = x AndAlso v.Y = y AndAlso v.Z = z Then Return (True)
            Next
            Return (False)
        End Function

        ''' <summary>
        ''' Test if the collection contains a vector V
        ''' whose components are exactly equal to the passed values.
        ''' </summary>
        ''' <param name="x">value to be compared to all x components in V</param>
        ''' <param name="y">value to be compared to all y components in V</param>
        ''' <param name="z">value to be compared to all z components in V</param>
        ''' <param name="index">Index of first occurance of V if response is True</param>
        ''' <returns>True if at least one V=VT exists, False otherwise</returns>
        Public Function Contains(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByRef index As Integer) As Boolean
            Dim icount As Integer = 0
            For Each v As Vector4d In Me
                If v.X = x AndAlso v.Y = y AndAlso v.Z = z Then
                    index = icount
                    Return (True)
                End If
                icount += 1
            Next

            Return (False)
        End Function

        ''' <summary>
        ''' Test if it contains at least a vector whose components are exactly equal
        ''' to those of the passed vector
        ''' </summary>
        ''' <param name="tv">value to be compared to all vector data VN</param>
        ''' <returns>True or False</returns>
        Public Function Contains(ByVal tv As Vector4d) As Boolean
            For Each v As Vector4d In Me
                If v.X = tv.X AndAlso v.Y = tv.Y AndAlso v.Z = tv.Z AndAlso v.W = tv.W Then Return (True)
            Next
            Return (False)
        End Function

        ''' <summary>
        ''' Test if the collection contains a vector V
        ''' whose components are exactly equal to those of the passed vector "tv".
        ''' </summary>
        ''' <param name="tv">value to be compared to all vector data VN</param>
        ''' <param name="index">Index of first occurance of V if response is True</param>
        ''' <returns>True if at least one V=VT exists, False otherwise</returns>
        Public Function Contains(ByVal tv As Vector4d, ByRef index As Integer) As Boolean
            Dim icount As Integer = 0
            For Each v As Vector4d In Me
                If v.X = tv.X AndAlso v.Y = tv.Y AndAlso v.Z = tv.Z AndAlso v.W = tv.W Then
                    index = icount
                    Return (True)
                End If
                icount += 1
            Next

            Return (False)
        End Function

        ''' <summary>
        ''' Test if the collection contains a vector V
        ''' whose components are exactly equal to the passed values.
        ''' </summary>
        ''' <param name="x">value to be compared to all x components in V</param>
        ''' <param name="y">value to be compared to all y components in V</param>
        ''' <param name="z">value to be compared to all z components in V</param>
        ''' <param name="w">value to be compared to all w components in V</param>
        ''' <returns>True or False</returns>
        Public Function Contains(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal w As Double) As Boolean
            For Each v As Vector4d In Me
                If v.X = x AndAlso v.Y = y AndAlso v.Z = z AndAlso v.W = w Then Return (True)
            Next
            Return (False)
        End Function

        ''' <summary>
        ''' Test if the collection contains a vector V
        ''' whose components are exactly equal to the passed values.
        ''' </summary>
        ''' <param name="x">value to be compared to all x components in V</param>
        ''' <param name="y">value to be compared to all y components in V</param>
        ''' <param name="z">value to be compared to all z components in V</param>
        ''' <param name="w">value to be compared to all w components in V</param>
        ''' <param name="index">Index of first occurance of V if response is True</param>
        ''' <returns>True if at least one V=VT exists, False otherwise</returns>
        Public Function Contains(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal w As Double, ByRef index As Integer) As Boolean
            Dim icount As Integer = 0
            For Each v As Vector4d In Me
                If v.X = x AndAlso v.Y = y AndAlso v.Z = z AndAlso v.W = w Then
                    index = icount
                    Return (True)
                End If
                icount += 1
            Next

            Return (False)
        End Function

#End Region

#End Region

#Region "Double Operations"

        ''' <summary>
        ''' Round all elements in each vector of the collection 
        ''' </summary>
        ''' <param name="decimalPlaces">Number of decimal places to round each value</param>
        Public Sub Round(ByVal decimalPlaces As Integer)
            ' No list flag is set here, so NeedsSaving sees these changes only through each
            ' point's own tracking; the same holds for Range.
            For Each v As Vector4d In Me
                v.Round(decimalPlaces)
            Next
        End Sub

        ''' <summary>
        ''' Set each element in each vector of the collection 
        ''' to lie within given range if not already.
        ''' </summary>
        ''' <param name="minimum">Low end of range</param>
        ''' <param name="maximum">High end of range</param>
        ''' <remarks>If value is less than miniumum, it will be set to minimum.
        ''' If value is greater than maximum, it will be set to maximum.
        ''' </remarks>
        Public Sub Range(ByVal minimum As Double, ByVal maximum As Double)
            For Each v As Vector4d In Me
                v.Range(minimum, maximum)
            Next
        End Sub

#End Region

#Region "Key validation (used by sgml serializer)"

        ''' <summary>
        ''' Reports whether a key other than INVALID_KEY is set.
        ''' </summary>
        Public Function IsKeyValid() As Boolean
            Return (Me._key <> INVALID_KEY)
        End Function

#End Region

#Region "State saving"

        ''' <summary>
        ''' The polygon counts as changed if its own flag is set or if any point reports a change.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean
            For Each v In Me
                If v.NeedsSaving() Then Return (True)
            Next
            Return (_notSaved)
        End Function

        ''' <summary>
        ''' This clears both the points' state and the list flag, the two sources NeedsSaving
        ''' checks.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()
            For Each v In Me
                v.MarkAsSaved()
            Next
            _notSaved = False
        End Sub

#End Region

#Region "Internals"

        Public Overridable Overloads Sub MemberCopy(ByVal obj As Object)
            ' Without this check, copying an object onto itself would clear the source before
            ' reading it and leave it empty.
            If Not Object.ReferenceEquals(Me, obj) Then
                ' This implicit conversion throws InvalidCastException when obj is not a
                ' Polygon4d. Nothing gets through here and then fails at p.Count with
                ' NullReferenceException.
                Dim p As Polygon4d = obj
                ' Max keeps an existing larger capacity, and Clear below leaves capacity
                ' unchanged. The key is copied too, so New(p) and Clone keep p's key.
                Me.Capacity = Math.Max(Me.Capacity, p.Count)

                Me._key = p._key
                Me.Clear()
                For Each v As Vector4d In p
                    Me.Add(New Vector4d(v))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Used to preserve the order of np nodes that are being
        ''' prepared for a write operation to disk.  This must be
        ''' called by any class that implements the "polygon EEL
        ''' interface" before its ToDisk() method is called.
        ''' </summary>
        Public Sub Validate()
            ' IDs become 0 to Count - 1 in the current list order, so reordering after this call
            ' leaves them out of step with positions. All IDs are assigned before any point's
            ' Validate runs.
            Dim id As Integer = 0
            For Each v As Vector4d In Me
                v.ID = id
                id += 1
            Next
            For Each v As Vector4d In Me
                v.Validate()
            Next
        End Sub

#End Region

    End Class

End Namespace
