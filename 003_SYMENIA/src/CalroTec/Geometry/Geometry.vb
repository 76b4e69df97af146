' Provides geometry value types and point containers. LineSegmentd and LineSegment2d are
' structures holding two endpoint objects, and they hand their distance and intersection tests to
' other helpers. PointList keeps a list of 3D points and serialises them to XML as one string.
' Polyline3d is a list of Vector3d vertices. Its copying constructors create new vertex objects,
' while sorting, rounding, ranging and validation work on the existing vertex objects in place.
' Its searches, lengths, subdivision and segment expansion each produce a result from the vertices
' in list order.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Extensions.CloneExtensions

Namespace CalroTec.Geometry

    <Serializable> Public Structure LineSegmentd

        Public StartPoint As Vector3d

        Public EndPoint As Vector3d

        ''' <summary>
        ''' A structure constructor needs a parameter; passing False leaves both endpoints as
        ''' Nothing.
        ''' </summary>
        Public Sub New(allocatePoints As Boolean)
            If allocatePoints Then
                StartPoint = New Vector3d()
                EndPoint = New Vector3d()
            End If
        End Sub

        Public Sub New(startPoint As Vector3d, endPoint As Vector3d)
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub

        ''' <summary>
        ''' The result and both ByRef outputs come entirely from Vector3d.DistanceToLineSegment.
        ''' </summary>
        Public Function DistanceToPoint(point As Vector3d, ByRef intersectPoint As Vector3d, ByRef distance As Double, Optional threshold As Double = 0.000001) As Boolean
            Return point.DistanceToLineSegment(Me, intersectPoint, distance, threshold)
        End Function
    End Structure

    <Serializable> Public Structure LineSegment2d

        Public StartPoint As Vector2d

        Public EndPoint As Vector2d

        Public Sub New(allocatePoints As Boolean)
            If allocatePoints Then
                StartPoint = New Vector2d()
                EndPoint = New Vector2d()
            End If
        End Sub

        Public Sub New(startPoint As Vector2d, endPoint As Vector2d)
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub

        ''' <summary>
        ''' True only when both endpoints exist and each reports itself valid.
        ''' </summary>
        Public ReadOnly Property Valid As Boolean
            Get
                Return (StartPoint IsNot Nothing AndAlso EndPoint IsNot Nothing AndAlso StartPoint.Valid AndAlso EndPoint.Valid)
            End Get
        End Property

        ''' <summary>
        ''' Uses a fixed tolerance of 0.001. The computed point is written only into an object the
        ''' caller already supplied, so passing Nothing still returns the flag and isEndPoint but
        ''' loses the coordinates.
        ''' </summary>
        Public Function IntersectsWithSegment(other As LineSegment2d, ByRef intersectPoint As Vector2d, ByRef isEndPoint As Boolean) As Boolean

            Dim x As Double
            Dim y As Double
            Dim ret As Boolean = SYMENIA.SYMENIAUtilities.Geometry.LineLine2DIntersected(
                StartPoint.X, StartPoint.Y, EndPoint.X, EndPoint.Y,
                other.StartPoint.X, other.StartPoint.Y, other.EndPoint.X, other.EndPoint.Y,
                x, y, isEndPoint, 0.001)

            If intersectPoint IsNot Nothing Then
                intersectPoint.X = x
                intersectPoint.Y = y
            End If

            Return ret
        End Function
    End Structure

    <Serializable> Public Class PointList : Implements IDeepCopy


        ''' <summary>
        ''' Hidden from XmlSerializer; XMLPoints carries the same list as a single "Points" element.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore>
        Public Points As List(Of SIMPLE_3D_POINT_F)

        Public Sub New()
            Points = New List(Of SIMPLE_3D_POINT_F)
        End Sub

        Public Sub New(capacity As Integer)
            Points = New List(Of SIMPLE_3D_POINT_F)(capacity)
        End Sub

        <System.Xml.Serialization.XmlElement("Points")>
        Public Property XMLPoints() As String
            Get
                Return Utilities.Conversion.PointListToString(Points)
            End Get
            Set(value As String)
                ' Replaces the list object itself, so any outside reference to the old list no
                ' longer tracks this instance.
                Points = Utilities.Conversion.StringToPointList(value)
            End Set
        End Property

        ''' <summary>
        ''' The copy gets its own list, so adding or removing points on it does not affect the
        ''' original.
        ''' </summary>
        Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
            Dim pl As New PointList()
            pl.Points.AddRange(Points)
            Return pl
        End Function
    End Class

    <Serializable(), XmlRoot("Polyline")> Public Class Polyline3d : Inherits List(Of Vector3d) : Implements ICloneable, AcceptsVisitors

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Layout is three rows (X, Y, Z) by N columns, one column per vertex. A 3×5 array yields
        ''' five vertices.
        ''' </summary>
        Public Sub New(data As Double(,))
            If data.GetLength(0) <> 3 Then Throw New IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly three elements in the first dimension")
            For j As Integer = 0 To data.GetLength(1) - 1
                Add(New Vector3d(data(0, j), data(1, j), data(2, j)))
            Next
        End Sub

        ''' <summary>
        ''' Takes the first n columns. An n larger than the column count throws; a negative n adds
        ''' nothing.
        ''' </summary>
        Public Sub New(data As Double(,), n As Integer)
            If data.GetLength(0) <> 3 Then Throw New IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly three elements in the first dimension")
            If data.GetLength(1) < n Then Throw New IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length N=" & n)
            For j As Integer = 0 To n - 1
                Add(New Vector3d(data(0, j), data(1, j), data(2, j)))
            Next
        End Sub

        ''' <summary>
        ''' start must be an existing column even when n is 0, and start + n may not exceed the
        ''' column count. With 10 columns, start 8 and n 3 gives 11, so it throws.
        ''' </summary>
        Public Sub New(data As Double(,), start As Integer, n As Integer)
            If data.GetLength(0) <> 3 Then Throw New IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly three elements in the first dimension")
            If 0 > start OrElse data.GetLength(1) - 1 < start Then Throw New IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified start index S=" & start)
            If data.GetLength(1) < start + n Then Throw New IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length S+N=" & start + n)
            For j As Integer = start To start + n - 1
                Add(New Vector3d(data(0, j), data(1, j), data(2, j)))
            Next
        End Sub

        Public Sub New(p As Polygon3d)
            For j As Integer = 0 To p.Count - 1
                Add(New Vector3d(p(j)))
            Next
        End Sub

        ''' <summary>
        ''' Capacity is preset from the collection size, so the adds that follow need no regrowth.
        ''' </summary>
        Public Sub New(data As ICollection(Of Vec3))
            Capacity = data.Count
            For Each pv As Vec3 In data
                Add(New Vector3d(pv.X, pv.Y, pv.Z))
            Next
        End Sub

        ''' <summary>
        ''' Deep copy: each vertex is recreated through MemberCopy.
        ''' </summary>
        Public Sub New(p As Polyline3d)
            MemberCopy(p)
        End Sub

        Public Sub New(p As Polyline3d, n As Integer)
            If p.Count < n Then Throw New IO.InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length N=" & n)
            For j As Integer = 0 To n - 1
                Add(New Vector3d(p(j)))
            Next
        End Sub

        ''' <summary>
        ''' Same bounds rules as the array-slice constructor, applied to Count. Every copied vertex
        ''' is a new object.
        ''' </summary>
        Public Sub New(p As Polyline3d, s As Integer, n As Integer)
            If 0 > s OrElse p.Count - 1 < s Then Throw New IO.InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified start index S=" & s)
            If p.Count < s + n Then Throw New IO.InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length S+N=" & s + n)
            For j As Integer = s To s + n - 1
                Add(New Vector3d(p(j)))
            Next
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Return New Polyline3d(Me)
        End Function

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

        Public Sub SortByLength()
            Sort(New Vector3dByLengthComparer())
        End Sub

        ''' <summary>
        ''' With k &gt; 0, the k nearest vertices by horizontal distance go into selection and this
        ''' polyline keeps its order.
        ''' </summary>
        Public Sub SortByDistanceXYTo(origin As Vector3d, k As Integer, ByRef selection As Polyline3d)
            SortImplementation(origin, True, k, selection)
        End Sub

        Public Sub SortByDistanceXYTo(origin As Vector3d)
            SortImplementation(origin, True, 0, Nothing)
        End Sub

        Public Sub SortByDistanceTo(origin As Vector3d, k As Integer, ByRef selection As Polyline3d)
            SortImplementation(origin, False, k, selection)
        End Sub

        Public Sub SortByDistanceTo(origin As Vector3d)
            SortImplementation(origin, False, 0, Nothing)
        End Sub

        ''' <summary>
        ''' A two-dimensional origin always uses horizontal distance, ignoring Z.
        ''' </summary>
        Public Sub SortByDistanceTo(origin As Vector2d, k As Integer, ByRef selection As Polyline3d)
            SortImplementation(New Vector3d(origin), True, k, selection)
        End Sub

        Public Sub SortByDistanceTo(origin As Vector2d)
            SortImplementation(New Vector3d(origin), True, 0, Nothing)
        End Sub

        ''' <summary>
        ''' With k = 0, every vertex is paired with its distance, and the polyline is rebuilt in
        ''' ascending order from the same vertex objects. With k &gt; 0, a sorted list of at most k
        ''' entries is kept. Once full, the farthest entry is dropped only for a strictly closer
        ''' vertex, so ties keep the earlier one. Example with k = 2 and distances 5, 3, 4: [5],
        ''' then [3, 5], then 5 is dropped for 4, giving [3, 4]. A negative k throws when the list
        ''' is created.
        ''' </summary>
        Private Sub SortImplementation(origin As Vector3d, ignoreZ As Boolean, k As Integer, ByRef selection As Polyline3d)
            Dim list As List(Of KeyValuePair(Of Double, Vector3d)) = New List(Of KeyValuePair(Of Double, Vector3d))(k)
            Dim vpc As Vector3dPairComparer = New Vector3dPairComparer()

            For Each v As Vector3d In Me
                Dim dist As Double
                If ignoreZ Then
                    dist = v.DistanceXYTo(origin)
                Else
                    dist = v.DistanceTo(origin)
                End If

                If k = 0 Then
                    list.Add(New KeyValuePair(Of Double, Vector3d)(dist, v))
                Else
                    If list.Count = k Then
                        ' List is full. Only add if smaller than last
                        If list(k - 1).Key > dist Then
                            list.RemoveAt(k - 1)
                        End If
                    End If
                    If list.Count < k Then
                        Dim kvp As KeyValuePair(Of Double, Vector3d) = New KeyValuePair(Of Double, Vector3d)(dist, v)
                        ' List is empty or nonfull. Insert into correct location
                        Dim idx As Integer = list.BinarySearch(kvp, vpc)
                        If idx < 0 Then
                            ' XOR with −1 is the bitwise complement, turning BinarySearch's
                            ' negative result into the insertion index; −3 becomes 2.
                            idx = idx Xor -1
                        End If
                        list.Insert(idx, kvp)
                    End If
                End If
            Next

            If k = 0 Then
                list.Sort(vpc)
                Clear()
                For Each kvp As KeyValuePair(Of Double, Vector3d) In list
                    Dim id As Integer = kvp.Value.ID
                    Add(kvp.Value)
                    Item(Count - 1).ID = id
                Next
            Else
                ' A caller's existing selection is cleared and reused, otherwise a new one is
                ' created. Its entries are the same vertex objects as this polyline's.
                If selection Is Nothing Then
                    selection = New Polyline3d()
                Else
                    selection.Clear()
                End If
                For Each kvp As KeyValuePair(Of Double, Vector3d) In list
                    Dim id As Integer = kvp.Value.ID
                    selection.Add(kvp.Value)
                    selection.Item(selection.Count - 1).ID = id
                Next
            End If
        End Sub

        Public Sub SortByX()
            Sort(New Vector3dByXComparer())
        End Sub

        Public Sub SortByY()
            Sort(New Vector3dByYComparer())
        End Sub

        Public Sub SortByZ()
            Sort(New Vector3dByZComparer())
        End Sub

        ''' <summary>
        ''' All Contains methods use exact floating-point equality with no tolerance, and they stop
        ''' at the first match.
        ''' </summary>
        Public Function ContainsX(x As Double) As Boolean
            For Each v As Vector3d In Me
                If v.X = x Then Return True
            Next
            Return False
        End Function

        Public Function ContainsY(y As Double) As Boolean
            For Each v As Vector3d In Me
                If v.Y = y Then Return True
            Next
            Return False
        End Function

        Public Function ContainsZ(z As Double) As Boolean
            For Each v As Vector3d In Me
                If v.Z = z Then Return True
            Next
            Return False
        End Function

        Public Function Contains(tv As Vector2d) As Boolean
            For Each v As Vector3d In Me
                If v.X = tv.X AndAlso v.Y = tv.Y Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' index is written only on a match; otherwise it keeps the caller's value.
        ''' </summary>
        Public Function Contains(tv As Vector2d, ByRef index As Integer) As Boolean
            Dim i As Integer = 0
            For Each v As Vector3d In Me
                If v.X = tv.X AndAlso v.Y = tv.Y Then
                    index = i
                    Return True
                End If
                i += 1
            Next
            Return False
        End Function

        ''' <summary>
        ''' Matches tv.X against X and tv.Y against the vertex's Z, for points held in the XZ plane.
        ''' </summary>
        Public Function ContainsXZ(tv As Vector2d, ByRef index As Integer) As Boolean
            Dim i As Integer = 0
            For Each v As Vector3d In Me
                If v.X = tv.X AndAlso v.Z = tv.Y Then
                    index = i
                    Return True
                End If
                i += 1
            Next
            Return False
        End Function

        Public Function Contains(x As Double, y As Double) As Boolean
            For Each v As Vector3d In Me
                If v.X = x AndAlso v.Y = y Then Return True
            Next
            Return False
        End Function

        Public Function Contains(x As Double, y As Double, ByRef index As Integer) As Boolean
            Dim i As Integer = 0
            For Each v As Vector3d In Me
                If v.X = x AndAlso v.Y = y Then
                    index = i
                    Return True
                End If
                i += 1
            Next
            Return False
        End Function

        Public Function Contains(tv As Vector3d) As Boolean
            For Each v As Vector3d In Me
                If v.X = tv.X AndAlso v.Y = tv.Y AndAlso v.Z = tv.Z Then Return True
            Next
            Return False
        End Function

        Public Function Contains(tv As Vector3d, ByRef index As Integer) As Boolean
            Dim i As Integer = 0
            For Each v As Vector3d In Me
                If v.X = tv.X AndAlso v.Y = tv.Y AndAlso v.Z = tv.Z Then
                    index = i
                    Return True
                End If
                i += 1
            Next
            Return False
        End Function

        Public Function Contains(x As Double, y As Double, z As Double) As Boolean
            For Each v As Vector3d In Me
                If v.X = x AndAlso v.Y = y AndAlso v.Z = z Then Return True
            Next
            Return False
        End Function

        Public Function Contains(x As Double, y As Double, z As Double, ByRef index As Integer) As Boolean
            Dim i As Integer = 0
            For Each v As Vector3d In Me
                If v.X = x AndAlso v.Y = y AndAlso v.Z = z Then
                    index = i
                    Return True
                End If
                i += 1
            Next
            Return False
        End Function

        ''' <summary>
        ''' Changes each vertex object in place, so any other list holding the same vertices sees
        ''' the result.
        ''' </summary>
        Public Sub Round(decimalPlaces As Integer)
            For Each v As Vector3d In Me
                v.Round(decimalPlaces)
            Next
        End Sub

        Public Sub Range(minimum As Double, maximum As Double)
            For Each v As Vector3d In Me
                v.Range(minimum, maximum)
            Next
        End Sub

        ''' <summary>
        ''' Sums horizontal distances between consecutive vertices and gives 0 for fewer than two.
        ''' (0,0,5), (3,4,9), (3,4,0) gives 5 + 0 = 5.
        ''' </summary>
        Public Function LengthXY() As Double
            Dim totalLength As Double = 0.0
            For i As Integer = 0 To Count - 2
                totalLength += Item(i).DistanceXYTo(Item(i + 1))
            Next
            Return totalLength
        End Function

        Public Function Length() As Double
            Dim totalLength As Double = 0.0
            For i As Integer = 0 To Count - 2
                totalLength += Item(i).DistanceTo(Item(i + 1))
            Next
            Return totalLength
        End Function

        ''' <summary>
        ''' Grows capacity to at least the source size, then clears and recreates each vertex.
        ''' Self-copy is skipped because Clear would otherwise empty the source before reading it.
        ''' </summary>
        Public Overridable Sub MemberCopy(obj As Object)
            If Not ReferenceEquals(Me, obj) Then
                Dim lso As Polyline3d = obj
                Capacity = System.Math.Max(Capacity, lso.Count)
                Clear()
                For Each v As Vector3d In lso
                    Add(New Vector3d(v))
                Next
            End If
        End Sub

        ''' <summary>
        ''' IDs are set to list positions 0..Count−1 before any vertex's own Validate runs.
        ''' Reordering the list afterwards leaves the IDs stale until this is called again.
        ''' </summary>
        Public Sub Validate()
            Dim i = 0
            For Each v As Vector3d In Me
                v.ID = i
                i += 1
            Next

            For Each v As Vector3d In Me
                v.Validate()
            Next
        End Sub

        ''' <summary>
        ''' Compares X and Y through General.AreValuesEqual and ignores Z. Returns the first match,
        ''' or −1 if none.
        ''' </summary>
        Public Function GetNodeIndex(node As Vector3d) As Integer
            Dim i = 0
            For i = 0 To Count - 1
                If General.AreValuesEqual(Item(i).X, node.X) AndAlso General.AreValuesEqual(Item(i).Y, node.Y) Then
                    Return i
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Repeats each interior vertex so that consecutive pairs form segments: A, B, C, D becomes
        ''' A, B, B, C, C, D. A single vertex becomes A, A. The entries are the same objects, not
        ''' copies.
        ''' </summary>
        Public Function LineSegmentsFromPolyline() As Polyline3d
            Dim pl As Polyline3d = Me
            Dim plout As Polyline3d = New Polyline3d()
            If Count = 0 Then Return plout
            plout.Add(Item(0))
            If Count >= 3 Then
                For j As Integer = 1 To pl.Count - 2
                    plout.Add(pl(j))
                    plout.Add(pl(j))
                Next
            End If
            plout.Add(Item(Count - 1))
            Return plout
        End Function

        Public Function LinePointClosestToPoint(point As Vector3d, ByRef distance As Double) As Vector3d
            Dim ret As Vector3d = New Vector3d
            ' The polyline is wrapped as a one-element array so the multi-line search in
            ' NearestSegmentFromLines can be reused.
            point.NearestSegmentFromLines(New Polyline3d() {Me}, ret, distance, 0.000001)

            Return ret
        End Function


        ''' <summary>
        ''' Samples points every interval along the path, carrying the leftover distance across
        ''' vertices in prev. Example: (0,0,0)→(3,0,0)→(3,2,0) with interval 2 samples at 0 and 2 on
        ''' the first leg, carries 4 − 3 = 1, then samples (3,1,0). The final vertex appears only if
        ''' a sample lands on it. With fewer than two vertices, a copy is returned.
        ''' </summary>
        Public Function Subdivided(interval As Double) As Polyline3d
            If Me.Count < 2 Then Return New Polyline3d(Me)

            Dim newPolyline As Polyline3d = New Polyline3d()
            Dim travel As Double = 0.0
            Dim prev As Double = 0.0

            For i As Integer = 0 To Me.Count - 2
                Dim p As Vector3d = Item(i)
                Dim d As Vector3d = Item(i + 1) - p
                Dim mag As Double = d.Length()
                d = d.Normalize()

                While prev <= mag
                    Dim newp As Vector3d = p + (d * prev)
                    newPolyline.Add(New Vector3d(newp))
                    prev = prev + interval
                    travel = travel + interval
                End While

                prev = prev - mag
            Next

            Return newPolyline
        End Function
        ''' <summary>
        ''' Returns vertices in list order. An empty polyline gives a zero-length array.
        ''' </summary>
        Public Function ToPoints() As Vec3()
            Dim retVal(Me.Count - 1) As Vec3
            For j As Integer = 0 To Me.Count - 1
                retVal(j) = New Vec3(Me(j).X, Me(j).Y, Me(j).Z)
            Next
            Return retVal
        End Function
    End Class
End Namespace
