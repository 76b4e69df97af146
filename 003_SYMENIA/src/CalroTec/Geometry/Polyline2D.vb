' Keeps an ordered list of 2D points as a polyline and adds construction, sorting, searching and
' geometry on top of the list it inherits. Constructors fill the list from a two-row coordinate
' array, another polyline or a plain list, either whole or as a checked slice. The other methods
' read or reorder the same inherited list in place, except the conversions, which build new
' objects. Validate renumbers each point's ID from its position, so it must run again after any
' reordering if IDs are to follow list order.
Imports System.Xml.Serialization

Namespace CalroTec.Geometry
  <Serializable(), XmlRoot("Polyline")> _
  Public Class Polyline2d
    Inherits List(Of Vector2d)
    Implements ICloneable, AcceptsVisitors, IPolyline2

#Region " Constructor/Destructor "

    Public Sub New()
    End Sub

    Public Sub New(ByVal capacity As Integer)
      MyBase.New(capacity)
    End Sub

    ''' <summary>
    ''' Row 0 of the array holds X values and row 1 holds Y values, and each column becomes one
    ''' point, so a 2-by-5 array yields five points.
    ''' </summary>
    Public Sub New(ByVal data(,) As Double)
      If (data.GetLength(0) <> 2) Then
        Throw (New IO.InvalidDataException("Array c{" & _
                                            data.GetLength(0) & _
                                            ", " & _
                                            data.GetLength(1) & _
                                            "} must contain exactly three elements in the first dimension"))
      End If

      For i As Integer = 0 To data.GetLength(1) - 1
        Me.Add(New Vector2d(data(0, i), data(1, i)))
      Next
    End Sub

    ''' <summary>
    ''' Takes only the first n columns; for a 2-by-5 array, n = 3 reads columns 0 to 2 and n = 6
    ''' throws.
    ''' </summary>
    Public Sub New(ByVal data(,) As Double, ByVal n As Integer)
      If (data.GetLength(0) <> 2) Then
        Throw (New IO.InvalidDataException("Array c{" & _
                                            data.GetLength(0) & _
                                            ", " & _
                                            data.GetLength(1) & _
                                            "} must contain exactly three elements in the first dimension"))
      End If
      If (data.GetLength(1) < n) Then
        Throw (New IO.InvalidDataException("Array c{" & _
                                            data.GetLength(0) & _
                                            ", " & _
                                            data.GetLength(1) & _
                                            "} is too small to satisfy specified length N=" & _
                                            n))
      End If

      For i As Integer = 0 To n - 1
        Me.Add(New Vector2d(data(0, i), data(1, i)))
      Next
    End Sub

    ''' <summary>
    ''' Reads columns start to start+n-1; for a 2-by-5 array, start 3 with n 2 reads columns 3 and
    ''' 4, while n 3 needs 6 columns and throws.
    ''' </summary>
    Public Sub New(ByVal data(,) As Double, ByVal start As Integer, ByVal n As Integer)
      If (data.GetLength(0) <> 2) Then
        Throw (New IO.InvalidDataException("Array c{" & _
                                            data.GetLength(0) & _
                                            ", " & _
                                            data.GetLength(1) & _
                                            "} must contain exactly three elements in the first dimension"))
      End If
      ' The start index must name an existing column even when n is zero, so an array with no
      ' columns always throws here.
      If (0 > start OrElse _
          (data.GetLength(1) - 1) < start) Then
        Throw (New IO.InvalidDataException("Array c{" & _
                                            data.GetLength(0) & _
                                            ", " & _
                                            data.GetLength(1) & _
                                            "} is too small to satisfy specified start index S=" & _
                                            start))
      End If
      If (data.GetLength(1) < start + n) Then
        Throw (New IO.InvalidDataException("Array c{" & _
                                            data.GetLength(0) & _
                                            ", " & _
                                            data.GetLength(1) & _
                                            "} is too small to satisfy specified length S+N=" & _
                                            (start + n)))
      End If

      For i As Integer = start To start + n - 1
        Me.Add(New Vector2d(data(0, i), data(1, i)))
      Next
    End Sub

    ''' <summary>
    ''' Copies through MemberCopy, so every point is a new Vector2d rather than one shared with the
    ''' source.
    ''' </summary>
    Public Sub New(ByVal p As Polyline2d)
      MemberCopy(p)
    End Sub

    ''' <summary>
    ''' Unlike the Polyline2d overload, this adds the given elements through AddRange and creates no
    ''' new Vector2d instances.
    ''' </summary>
    Public Sub New(ByVal p As IList(Of Vector2d))
      Me.AddRange(p)
    End Sub

    Public Sub New(ByVal p As Polyline2d, ByVal n As Integer)
      If (p.Count < n) Then
        Throw (New IO.InvalidDataException("Collection c{" & _
                                            p.Count & _
                                            "} is too small to satisfy specified length N=" & _
                                            n))
      End If

      For i As Integer = 0 To n - 1
        Me.Add(New Vector2d(p(i)))
      Next
    End Sub

    ''' <summary>
    ''' s must be a valid index of p even when n is zero, so an empty source always throws.
    ''' </summary>
    Public Sub New(ByVal p As Polyline2d, ByVal s As Integer, ByVal n As Integer)
      If (0 > s OrElse _
          (p.Count - 1) < s) Then
        Throw (New IO.InvalidDataException("Collection c{" & _
                                            p.Count & _
                                            "} is too small to satisfy specified start index S=" & _
                                            s))
      End If
      If (p.Count < s + n) Then
        Throw (New IO.InvalidDataException("Collection c{" & _
                                            p.Count & _
                                            "} is too small to satisfy specified length S+N=" & _
                                            (s + n)))
      End If

      For i As Integer = s To s + n - 1
        Me.Add(New Vector2d(p(i)))
      Next
    End Sub

#End Region

#Region " Cloning/Visiting "

    ''' <summary>
    ''' Returns a deep copy through the copy constructor.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
      Return New Polyline2d(Me)
    End Function

    ''' <summary>
    ''' Passes this polyline to the visitor's Visit, which picks the handling for this type.
    ''' </summary>
    Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
      visitor.Visit(Me)
    End Sub

#End Region

#Region " Sorting "

    Public Sub SortByLength()
      Me.Sort(New Vector2dByLengthComparer)
    End Sub

    Public Sub SortByDistanceTo(ByVal origin As Vector2d, ByVal k As Integer, ByRef selection As Polyline2d)
      SortImplementation(New Vector2d(origin), k, selection)
    End Sub

    Public Sub SortByDistanceTo(ByVal origin As Vector2d)
      SortImplementation(New Vector2d(origin), 0, Nothing)
    End Sub

    ''' <summary>
    ''' With k = 0 every point is reordered in place by distance to origin; with k &gt; 0 the list
    ''' is left alone and the k nearest points go into selection in ascending order. A negative k
    ''' makes the List constructor throw.
    ''' </summary>
    Private Sub SortImplementation(ByVal origin As Vector2d, ByVal k As Integer, ByRef selection As Polyline2d)
      Dim keys As New List(Of KeyValuePair(Of Double, Vector2d))(k)
      Dim keycomparer As New Vector2dPairComparer
      Dim d As Double

      For Each P As Vector2d In Me
        d = P.DistanceTo(origin)
        If k = 0 Then
          keys.Add(New KeyValuePair(Of Double, Vector2d)(d, P))
        Else
          ' A full candidate list drops its farthest entry only when the new point is closer, so
          ' the list never holds more than k entries.
          If (keys.Count = k) Then
            If keys(k - 1).Key > d Then
              keys.RemoveAt(k - 1)
            End If
          End If
          If keys.Count < k Then
            Dim pair As New KeyValuePair(Of Double, Vector2d)(d, P)
            ' BinarySearch returns the bitwise complement of the insertion point when there is no
            ' equal key, so -3 turns into index 2 and the list stays ordered.
            Dim index As Integer = keys.BinarySearch(pair, keycomparer)
            If index < 0 Then
              index = index Xor -1  'bitwise inversion of index
            End If
            keys.Insert(index, pair)
          End If
        End If
      Next

      If k = 0 Then
        keys.Sort(keycomparer)

        ' Rebuilds the list from the sorted pairs, storing each point's ID before the add and
        ' writing it back after.
        Me.Clear()
        For Each pair As KeyValuePair(Of Double, Vector2d) In keys
          Dim id As Integer = pair.Value.ID
          Me.Add(pair.Value)
          Me(Me.Count - 1).ID = id
        Next
      Else
        ' Fills the caller's selection after clearing it, or creates one when Nothing is passed.
        If selection Is Nothing Then
          selection = New Polyline2d
        Else
          selection.Clear()
        End If
        For Each pair As KeyValuePair(Of Double, Vector2d) In keys
          Dim id As Integer = pair.Value.ID
          selection.Add(pair.Value)
          selection(selection.Count - 1).ID = id
        Next
      End If
    End Sub

    Public Sub SortByX()
      Me.Sort(New Vector2dByXComparer)
    End Sub

    Public Sub SortByY()
      Me.Sort(New Vector2dByYComparer)
    End Sub

#End Region

#Region " Searching "

    ''' <summary>
    ''' Uses exact floating-point equality, so a value that differs only by rounding is not found.
    ''' </summary>
    Public Function ContainsX(ByVal x As Double) As Boolean
      For Each P As Vector2d In Me
        If P.X = x Then Return True
      Next
      Return False
    End Function

    Public Function ContainsY(ByVal y As Double) As Boolean
      For Each P As Vector2d In Me
        If P.Y = y Then Return True
      Next
      Return False
    End Function

    Public Overloads Function Contains(ByVal tv As Vector2d) As Boolean
      For Each P As Vector2d In Me
        If (P.X = tv.X AndAlso P.Y = tv.Y) Then
          Return True
        End If
      Next
      Return False
    End Function

    ''' <summary>
    ''' index is written only on a match and keeps the caller's value when False is returned.
    ''' </summary>
    Public Overloads Function Contains(ByVal tv As Vector2d, ByRef index As Integer) As Boolean
      Dim i As Integer = 0
      For Each P As Vector2d In Me
        If (P.X = tv.X AndAlso P.Y = tv.Y) Then
          index = i
          Return True
        End If
        i += 1
      Next
      Return False
    End Function

    Public Overloads Function Contains(ByVal x As Double, ByVal y As Double) As Boolean
      For Each P As Vector2d In Me
        If (P.X = x AndAlso P.Y = y) Then
          Return True
        End If
      Next
      Return False
    End Function

    Public Overloads Function Contains(ByVal x As Double, ByVal y As Double, ByRef index As Integer) As Boolean
      Dim i As Integer = 0
      For Each P As Vector2d In Me
        If (P.X = x AndAlso P.Y = y) Then
          index = i
          Return True
        End If
        i += 1
      Next
      Return False
    End Function

#End Region

#Region " Value-Operations "

    ''' <summary>
    ''' Forwards the rounding to each point's own Round method.
    ''' </summary>
    Public Sub Round(ByVal decimalPlaces As Integer)
      For Each P As Vector2d In Me
        P.Round(decimalPlaces)
      Next
    End Sub

    Public Sub Range(ByVal minimum As Double, ByVal maximum As Double)
      For Each P As Vector2d In Me
        P.Range(minimum, maximum)
      Next
    End Sub

#End Region

#Region " Functions "

    ''' <summary>
    ''' Adds the distances between consecutive points; for (0,0), (3,4), (3,0) this gives 5 + 4 = 9,
    ''' and fewer than two points gives 0.
    ''' </summary>
    Public Function Length() As Double
      Dim sumLength As Double = 0

      For i As Integer = 0 To Me.Count - 2
        sumLength += Me(i).DistanceTo(Me(i + 1))
      Next

      Return sumLength
    End Function

#End Region

#Region " Memory Management "

    ''' <summary>
    ''' The reference check keeps a self-copy from clearing its own list before reading it. Capacity
    ''' only grows, to the source count, before the points are copied one by one, and an argument
    ''' that is not a Polyline2d makes CType throw.
    ''' </summary>
    Public Overridable Sub MemberCopy(ByVal obj As Object)
      If Not ReferenceEquals(Me, obj) Then
        Dim source As Polyline2d = CType(obj, Polyline2d)
        MyBase.Capacity = Math.Max(MyBase.Capacity, source.Count)
        MyBase.Clear()
        For Each P As Vector2d In source
          MyBase.Add(New Vector2d(P))
        Next
      End If
    End Sub

    ''' <summary>
    ''' IDs become 0 to Count-1 in list order, and only after that does each point run its own
    ''' Validate.
    ''' </summary>
    Public Sub Validate()
      Dim id As Integer = 0
      For Each P As Vector2d In Me
        P.ID = id
        id += 1
      Next
      For Each P As Vector2d In Me
        P.Validate()
      Next
    End Sub

#End Region

    ''' <summary>
    ''' Returns the index of the specified node in a polyline 
    ''' </summary>
    ''' <param name="node">Vector2d</param>
    ''' <returns>Integer</returns>
    Public Function GetNodeIndex(ByVal node As Vector2d) As Integer
      ' Compares coordinates with General.AreValuesEqual instead of the exact equality that
      ' Contains uses, and returns -1 when no point matches.
      Dim i As Integer = 0
      For i = 0 To Count - 1
        If (General.AreValuesEqual(Me(i).X, node.X) _
        AndAlso General.AreValuesEqual(Me(i).Y, node.Y)) Then
          Return i
        End If
      Next
      Return -1
    End Function

    ''' <summary>
    ''' Converts Polyline to a collection of line segments
    ''' Conversion is necessary in some cases in order to succesfully create a polygon
    ''' </summary>
    Public Function LineSegmentsFromPolyline() As Polyline2d
      Dim polyline As Polyline2d = Me
      Dim ls As New Polyline2d

      If Count = 0 Then
        Return ls
      End If

      ' Every inner point is added twice so that each consecutive pair forms one segment: A, B, C
      ' becomes A, B, B, C. A single point comes out as two copies of itself, and two points come
      ' out unchanged.
      ls.Add(Me(0))
      If Count >= 3 Then
        For i As Integer = 1 To polyline.Count - 2
          ls.Add(polyline(i))
          ls.Add(polyline(i))
        Next
      End If
      ls.Add(Me(Count - 1))
      Return ls
    End Function

    ''' <summary>
    ''' Returns the smallest distance from p to any segment and sets ip to the nearest point on it.
    ''' With fewer than two points it returns Double.MaxValue and ip is left unchanged.
    ''' </summary>
    Public Function MinDistanceToPoint(ByVal p As Vector2d, ByRef ip As Vector2d) As Double
      Dim lowValue As Double = Double.MaxValue
      For p0 As Integer = 0 To Count - 2
        Dim p1 As Integer = p0 + 1
        Dim a As Vector2d = Me(p0)
        Dim b As Vector2d = Me(p1)
        Dim lowValue2Point As Vector2d = Nothing
        Dim val As Double

        ' l2 is the segment length, so l2 * l2 below is its squared length. Segments shorter than
        ' 1e-6 are treated as the single point b.
        Dim l2 As Double = a.DistanceTo(b)
        If l2 < 0.000001 Then
          val = p.DistanceTo(b)
          If val < lowValue Then
            ip = New Vector2d(b)
            lowValue = val
          End If
          Continue For
        End If

        '// Consider the line extending the segment, parameterized as v + t (w - v).
        '// We find projection of point p onto the line. 
        '// It falls where t = [(p-v) . (w-v)] / |w-v|^2
        Dim t As Double = ((p.X - a.X) * (b.X - a.X) + (p.Y - a.Y) * (b.Y - a.Y)) / (l2 * l2)
        ' A projection outside the segment falls back to the nearer endpoint, and a tie picks a.
        ' For a = (0,0), b = (10,0), p = (-2,0): t = -0.2, dA = 2 and dB = 12, so a wins at
        ' distance 2.
        If t < 0 Or t > 1 Then
          Dim dA As Double = p.DistanceTo(a)
          Dim dB As Double = p.DistanceTo(b)
          If dA > dB Then
            val = dB
            If val < lowValue Then lowValue2Point = New Vector2d(b)
          Else
            val = dA
            If val < lowValue Then lowValue2Point = New Vector2d(a)
          End If
        Else
          '// Projection falls on the segment
          Dim d1 As Double = a.X + t * (b.X - a.X)
          Dim d2 As Double = a.Y + t * (b.Y - a.Y)
          lowValue2Point = New Vector2d(d1, d2)
          val = p.DistanceTo(lowValue2Point)
        End If
        If (val < lowValue) Then
          ip = lowValue2Point
          lowValue = val
        End If
      Next
      Return lowValue
    End Function

    ''' <summary>
    ''' Copies only X and Y into Vec2 values; IDs are not carried over.
    ''' </summary>
    Public Function ToPoints2() As Points2
      Dim pts As New Points2(Count)
      For i As Integer = 0 To Count - 1
        pts(i) = New Vec2(Me(i).X, Me(i).Y)
      Next
      Return pts
    End Function

    Public Function GetPolyline() As Polyline2 Implements IPolyline2.GetPolyline

      Dim poly As New Polyline2(Me.Count)
      For i As Integer = 0 To poly.Count - 1
        poly.Item(i) = New Vec2(Me(i).X, Me(i).Y)
      Next
      Return poly
    End Function

    ''' <summary>
    ''' Gives the same result as ToPoints2 through the IPolyline2 interface.
    ''' </summary>
    Public Function GetPoints() As Points2 Implements IPolyline2.GetPoints
      Return ToPoints2()
    End Function
  End Class
End Namespace
