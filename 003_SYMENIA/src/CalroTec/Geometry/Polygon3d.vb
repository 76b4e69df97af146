Option Explicit On
Option Infer Off
Option Strict On
Imports SYMENIA.CalroTec.Extensions

Namespace CalroTec.Geometry
   ''' <summary>
   ''' A 3D polygon (though perhaps not planar) defined by a list of 3D vectors in space.
   ''' </summary>
   ''' <remarks>Note that this is not thread-safe!</remarks>
   <Serializable()>
   <Xml.Serialization.XmlRoot(ElementName:="Polygon")>
   Public Class Polygon3d
      Inherits System.Collections.Generic.List(Of Vector3d)
      Implements ICloneable, _
                 Extensions.CloneExtensions.IDeepCopy, _
                 AcceptsVisitors

        'Indicates that no key value is set or available.
        Private Const INVALID_KEY As Int32 = -1

        ''' <summary>
        ''' Starts True, so a new polygon needs saving even before it has points. Only the shadowed
        ''' Add, Insert, Remove, RemoveAt, Item, Reverse and Sort members set it. Base members such
        ''' as Clear, AddRange and InsertRange, and any call through a List(Of Vector3d) reference,
        ''' bypass them.
        ''' </summary>
        Private _notSaved As Boolean = True
        Private _key As Int32 = INVALID_KEY

#Region " Constructors "
      Public Sub New()
         MyBase.New()
      End Sub

      Public Sub New(ByVal key As Int32)
         MyBase.New()
         _key = key
      End Sub

      ''' <summary>
      ''' Column i of data becomes point i, so the array must be shaped (3, N). N = 0 yields an
      ''' empty polygon.
      ''' </summary>
      Public Sub New(ByVal data As Double(,))
         MyBase.New()

         'Data dimensions must be in the format (3, N)
         If data.GetLength(0) <> 3 Then Throw New Global.System.IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly three elements in the first dimension")
         For i As Int32 = 0 To data.GetLength(1) - 1
            Me.Add(New Vector3d(data(0, i), data(1, i), data(2, i)))
         Next i

      End Sub

      Public Sub New(ByVal key As Int32, ByVal data As Double(,))
         MyBase.New()

         'Data dimensions must be in the format (3, N)
         If data.GetLength(0) <> 3 Then Throw New Global.System.IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly three elements in the first dimension")
         _key = key
         For i As Int32 = 0 To data.GetLength(1) - 1
            Me.Add(New Vector3d(data(0, i), data(1, i), data(2, i)))
         Next i

      End Sub

      ''' <summary>
      ''' Only the first n columns are used. An n larger than the column count throws, and an n
      ''' below 1 yields an empty polygon.
      ''' </summary>
      Public Sub New(ByVal data As Double(,), ByVal n As Int32)
         MyBase.New()

         'Data dimensions must be in the format (3, N)
         If data.GetLength(0) <> 3 Then Throw New Global.System.IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly three elements in the first dimension")
         If data.GetLength(1) < n Then Throw New Global.System.IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length N=" & n)
         For i As Int32 = 0 To n - 1
            Me.Add(New Vector3d(data(0, i), data(1, i), data(2, i)))
         Next i

      End Sub

      Public Sub New(ByVal data As List(Of Vector3d))
         MyBase.New()

         ' AddRange is the base method, so the polygon holds the caller's point objects rather
         ' than copies. A List(Of Vector3d) argument binds here rather than to the IEnumerable
         ' overload, which copies each point.
         Me.AddRange(data)

      End Sub

      Public Sub New(ByVal data As Points3)
         MyBase.New()

         Me.Capacity = data.Count
         For i As Int32 = 0 To data.Count - 1
            Dim point As Vec3 = data(i)
            Me.Add(New Vector3d(point.X, point.Y, point.Z))
         Next i

      End Sub

      Public Sub New(ByVal key As Int32, ByVal data As Double(,), ByVal n As Int32)
         MyBase.New()

         'Data dimensions must be in the format (3, N)
         If data.GetLength(0) <> 3 Then Throw New Global.System.IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly three elements in the first dimension")
         If data.GetLength(1) < n Then Throw New Global.System.IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length N=" & n)
         _key = key
         For i As Int32 = 0 To n - 1
            Me.Add(New Vector3d(data(0, i), data(1, i), data(2, i)))
         Next i

      End Sub

      ''' <summary>
      ''' start must be an existing column even when n is 0.
      ''' </summary>
      Public Sub New(ByVal data As Double(,), ByVal start As Int32, ByVal n As Int32)
         MyBase.New()

         'Data dimensions must be in the format (3, N)
         If data.GetLength(0) <> 3 Then Throw New Global.System.IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly three elements in the first dimension")
         If start < 0 OrElse data.GetLength(1) - 1 < start Then Throw New Global.System.IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified start index S=" & start)
         If data.GetLength(1) < start + n Then Throw New Global.System.IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length S+N=" & start + n)
         For i As Int32 = start To (start + n - 1)
            Me.Add(New Vector3d(data(0, i), data(1, i), data(2, i)))
         Next i

      End Sub

      Public Sub New(ByVal key As Int32, ByVal data As Double(,), ByVal start As Int32, ByVal n As Int32)
         MyBase.New()

         'Data dimensions must be in the format (3, N)
         If data.GetLength(0) <> 3 Then Throw New Global.System.IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} must contain exactly three elements in the first dimension")
         If start < 0 OrElse data.GetLength(1) - 1 < start Then Throw New Global.System.IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified start index S=" & start)
         If data.GetLength(1) < start + n Then Throw New Global.System.IO.InvalidDataException("Array c{" & data.GetLength(0) & ", " & data.GetLength(1) & "} is too small to satisfy specified length S+N=" & start + n)
         _key = key
         For i As Int32 = start To (start + n - 1)
            Me.Add(New Vector3d(data(0, i), data(1, i), data(2, i)))
         Next i

      End Sub

      Public Sub New(p As Polygon2d)
            For i As Int32 = 0 To p.Count - 1
                Me.Add(New Vector3d(p(i)))
            Next i

        End Sub

        Public Sub New(key As Int32, p As Polygon2d)

            For i As Int32 = 0 To p.Count - 1
                Me.Add(New Vector3d(p(i)))
            Next i

            _key = key

        End Sub

        Public Sub New(p As Polygon3d)
            ' MemberCopy copies the key and creates a new Vector3d for each point, so the two
            ' polygons share no points.
            MemberCopy(p)
        End Sub

        Public Sub New(key As Int32, p As Polygon3d)
            MemberCopy(p)
            ' Assigned after MemberCopy, which would otherwise overwrite it with p's key.
            _key = key
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the Polygon3d class. Data is copied from specified instance and added to the end of the current instance data. This constructor provides an easy way to convert between different polygon types.
        ''' </summary>
        Public Sub New(ByVal points As IEnumerable(Of Vector3d))
            MyBase.New()

            For Each point As Vector3d In points
                Me.Add(New Vector3d(point))
            Next

        End Sub

      ''' <summary>
      ''' Initializes a new instance of the Polygon3d class. Data is copied from specified instance and added to the end of the current instance data. This constructor provides an easy way to convert between different polygon types.
      ''' </summary>
      'Overload with indexer and count instead of explicit ranges to support alternative list class of different types
      Public Sub New(ByVal p As IList(Of Vector3d), ByVal n As Int32)
         MyBase.New()

         'Range is invalid for collection, throw exception
         If p.Count < n Then Throw New Global.System.IO.InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length N=" & n)
         For i As Int32 = 0 To n - 1
            Me.Add(New Vector3d(p(i)))
         Next i

      End Sub

      ''' <summary>
      ''' Initializes a new instance of the Polygon3d class. Data is copied from specified instance and added to the end of the current instance data. This constructor provides an easy way to convert between different polygon types.
      ''' </summary>
      Public Sub New(ByVal key As Int32, ByVal p As Polygon3d, ByVal n As Int32)
            MyBase.New()

            'Range is invalid for collection, throw exception
            If p.Count < n Then Throw New Global.System.IO.InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length N=" & n)
            _key = key
            For i As Int32 = 0 To n - 1
                Me.Add(New Vector3d(p(i)))
            Next i

        End Sub

      ''' <summary>
      ''' Initializes a new instance of the Polygon3d class. Data is copied from specified instance and added to the end of the current instance data. This constructor provides an easy way to convert between different polygon types.
      ''' </summary>
      Public Sub New(ByVal p As IList(Of Vector3d), ByVal s As Int32, ByVal n As Int32)
         MyBase.New()

         'Range is invalid for collection, throw exception
         If s < 0 OrElse p.Count - 1 < s Then Throw New Global.System.IO.InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified start index S=" & s)
         If p.Count < s + n Then Throw New Global.System.IO.InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length S+N=" & s + n)
         For i As Int32 = s To (s + n - 1)
            Me.Add(New Vector3d(p(i)))
         Next i

      End Sub

      ''' <summary>
      ''' Initializes a new instance of the Polygon3d class. Data is copied from specified instance and added to the end of the current instance data. This constructor provides an easy way to convert between different polygon types.
      ''' </summary>
      Public Sub New(ByVal key As Int32, ByVal p As Polygon3d, ByVal s As Int32, ByVal n As Int32)

            'Range is invalid for collection, throw exception
            If s < 0 OrElse p.Count - 1 < s Then Throw New Global.System.IO.InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified start index S=" & s)
            If p.Count < s + n Then Throw New Global.System.IO.InvalidDataException("Collection c{" & p.Count & "} is too small to satisfy specified length S+N=" & s + n)
            _key = key
            For i As Int32 = s To (s + n - 1)
                Me.Add(New Vector3d(p(i)))
            Next i

        End Sub

        Public Sub New(data As System.Collections.Generic.ICollection(Of SYMENIA.CalroTec.Geometry.Vec3))
            MyBase.New()

            Me.Capacity = data.Count
            For Each point As Vec3 In data
                Me.Add(New Vector3d(point.X, point.Y, point.Z))
            Next

        End Sub

        Public Function ToPolygon2d() As Polygon2d

            Dim p As New Polygon2d()
            ' Z is dropped.
            p.Capacity = Math.Max(p.Capacity, Me.Count)
            For Each item As Vector3d In Me
                p.Add(New Vector2d(item.X, item.Y))
            Next

            Return p

        End Function

        Public Function ToPoly2() As Poly2
            Dim p As New Poly2(Me.Count)
            For i As Int32 = 0 To Me.Count - 1
                p(i) = New Vec2(Me(i).X, Me(i).Y)
            Next
            Return p
        End Function

        Public Function ToPolygon3f() As Polygon3f

            Dim p As New Polygon3f()
            p.Capacity = Math.Max(p.Capacity, Me.Count)
            For Each item As Vector3d In Me
                ' CSng keeps about seven significant digits. Example: near 5,000,000 adjacent
                ' Single values are 0.5 apart, so large coordinates lose their decimals.
                p.Add(New Vector3f(CSng(item.X), CSng(item.Y), CSng(item.Z)))
            Next

            Return p

        End Function

        Public Function ToPoly3() As Poly3
            Dim p As New Poly3(Me.Count)
            For i As Int32 = 0 To Me.Count - 1
                p(i) = New Vec3(Me(i).X, Me(i).Y, Me(i).Z)
            Next
            Return p
        End Function

        Public Function ToPoints3() As Points3
            Dim points As New Points3(Me.Count)
            For i As Int32 = 0 To Me.Count - 1
                'Points3 is an array => direct assignment is possible
                Dim current As Vector3d = Me(i)
                points(i) = New Vec3(current.X, current.Y, current.Z)
            Next
            Return points
        End Function

#End Region

#Region " INoticePersistence Implementation "

        ''' <summary>
        ''' Hidden from XmlSerializer; XMLKey carries the value as an attribute instead.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property Key() As Int32
            Get
                Return _key
            End Get
            Set(value As Int32)
                ' Only an actual change marks the polygon unsaved.
                If _key <> value Then
                    _key = value
                    _notSaved = True
                End If
            End Set
        End Property

      <Xml.Serialization.XmlAttribute(AttributeName:="Key")> _
      Public Property XMLKey() As String
            Get
                ' Nothing makes XmlSerializer leave the Key attribute out.
                If _key = INVALID_KEY Then Return Nothing
                Return _key.ToString()
            End Get
            Set(value As String)
                Dim i As Int32 = -1
                ' Text that does not parse as Int32, including an empty value, resets the key to
                ' INVALID_KEY.
                If Int32.TryParse(value, i) Then
                    If _key <> i Then
                        _key = i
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

#Region " ICloneable "

      Public Function Clone() As Object Implements ICloneable.Clone
            ' Goes through MemberCopy, so the result has fresh point objects and the same key.
            Return New Polygon3d(Me)
        End Function

#End Region

#Region " IDeepCopy "

        Public Function DeepCopy() As Object Implements Extensions.CloneExtensions.IDeepCopy.DeepCopy
            Return New Polygon3d(Me)
        End Function

#End Region

#Region " AcceptsVisitor "

      Public Sub Accept(ByVal visitor As Geometry.Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

#End Region

#Region " IEnumerable(Of T) Implementation "

      Public Overloads Sub Add(ByVal item As Vector3d)
         MyBase.Add(item)
         _notSaved = True
      End Sub

      Public Overloads Sub Insert(ByVal index As Int32, ByVal item As Vector3d)
         MyBase.Insert(index, item)
         _notSaved = True
      End Sub

      Public Overloads Function Remove(ByVal item As Vector3d) As Boolean
            ' Set even when item is not found and nothing is removed.
            _notSaved = True
            Return MyBase.Remove(item)
        End Function

      Public Overloads Sub RemoveAt(ByVal index As Int32)
         ' Set before the base call, so the flag is raised even if RemoveAt throws on a bad index.
         _notSaved = True
         MyBase.RemoveAt(index)
      End Sub

      Public Shadows Property Item(ByVal index As Int32) As Vector3d
            Get
                Return MyBase.Item(index)
            End Get
            Set(ByVal value As Vector3d)
                MyBase.Item(index) = value
                _notSaved = True
            End Set
        End Property

      Public Overloads Sub Reverse()
         MyBase.Reverse()
         _notSaved = True
      End Sub

      Public Overloads Sub Reverse(ByVal index As Int32, ByVal count As Int32)
         MyBase.Reverse(index, count)
         _notSaved = True
      End Sub

      Public Overloads Sub Sort()
         MyBase.Sort()
         _notSaved = True
      End Sub

      Public Overloads Sub Sort(ByVal comparer As IComparer(Of Vector3d))
         MyBase.Sort(comparer)
         _notSaved = True
      End Sub

        Public Overloads Sub Sort(ByVal index As Int32, ByVal count As Int32, ByVal comparer As IComparer(Of Vector3d))
            MyBase.Sort(index, count, comparer)
            _notSaved = True
        End Sub

        Public Overloads Sub Sort(ByVal comparison As Comparison(Of Vector3d))
            MyBase.Sort(comparison)
            _notSaved = True
        End Sub

        Public Overloads Sub SortByLength()
            MyBase.Sort(New Vector3dByLengthComparer())
            _notSaved = True
        End Sub

        Public Overloads Sub SortByDistanceXYTo(ByVal origin As Vector3d, ByVal k As Int32, ByRef selection As Polygon3d)
            SortImplementation(origin, True, k, selection)
        End Sub

        Public Overloads Sub SortByDistanceXYTo(ByVal origin As Vector3d)
            SortImplementation(origin, True, 0, Nothing)
        End Sub

        Public Overloads Sub SortByDistanceTo(ByVal origin As Vector3d, ByVal k As Int32, ByRef selection As Polygon3d)
            SortImplementation(origin, False, k, selection)
        End Sub

        Public Overloads Sub SortByDistanceTo(ByVal origin As Vector3d)
            SortImplementation(origin, False, 0, Nothing)
        End Sub

        Public Overloads Sub SortByDistanceTo(ByVal origin As Vector2d, ByVal k As Int32, ByRef selection As Polygon3d)
            SortImplementation(New Vector3d(origin), True, k, selection)
        End Sub

        Public Overloads Sub SortByDistanceTo(ByVal origin As Vector2d)
            SortImplementation(New Vector3d(origin), True, 0, Nothing)
        End Sub

        ''' <summary>
        ''' Sorts the points by planar or spatial distance to origin. With k = 0 the polygon itself
        ''' is reordered. With k &gt; 0 the polygon keeps its order and selection receives the k
        ''' nearest points, nearest first. A negative k throws from the List constructor. Equal
        ''' distances may come out in any order because List.Sort is not stable.
        ''' </summary>
        Private Sub SortImplementation(ByVal origin As Vector3d, ByVal ignoreZ As Boolean, ByVal k As Int32, ByRef selection As Polygon3d)

            'Containers
            Dim sorter As New List(Of KeyValuePair(Of Double, Vector3d))(k)

            'Comparer for sorted insertion
            Dim comparer As New Vector3dPairComparer()

            'Calculate all distances
            For Each item As Vector3d In Me
                Dim d As Double
                If ignoreZ Then
                    d = item.DistanceXYTo(origin)
                Else
                    d = item.DistanceTo(origin)
                End If

                'Either add the current item if sorted selection is not requested, i.e. k=0, or insert the current item in sorted position to build the selection incrementally
                If k = 0 Then
                    sorter.Add(New KeyValuePair(Of Double, Vector3d)(d, item))
                Else
                    
                    'Grow the selection and insert the current item in sorted position or discard the current item if it is larger than the largest element in the selection list
                    If sorter.Count = k Then
                        If sorter(k - 1).Key > d Then
                            sorter.RemoveAt(k - 1)
                        End If
                    End If
                    
                    If sorter.Count < k Then
                        'Insert the current item in sorted position
                        Dim pair As New KeyValuePair(Of Double, Vector3d)(d, item)
                        ' BinarySearch returns the bitwise complement of the insertion index when
                        ' the comparer finds no match. Example: keys 1, 3, 5 and d = 4 give -3,
                        ' and Not -3 = 2, which places 4 between 3 and 5. When the comparer
                        ' reports a match, that index is used directly.
                        Dim j As Int32 = sorter.BinarySearch(pair, comparer)
                        If j < 0 Then
                            j = (Not j)
                        End If
                        sorter.Insert(j, pair)
                    End If
                End If

            Next

            If k = 0 Then
                'Sort original list and exit
                sorter.Sort(comparer)
                ' The Add calls that follow rebuild the list from the same point objects, so no
                ' point is copied.
                Me.Clear()

                For Each assoc As KeyValuePair(Of Double, Vector3d) In sorter
                    ' The ID is read before Add and written back on the added item, so each point
                    ' keeps the ID it had when it was measured.
                    Dim v As Int32 = assoc.Value.ID
                    Me.Add(assoc.Value)
                    Me(Me.Count - 1).ID = v
                Next
            Else
                ' selection is ByRef. A new polygon is created when the caller passes Nothing;
                ' otherwise the caller's instance is emptied and refilled. Both polygons then
                ' share the same point objects.
                If selection Is Nothing Then
                    selection = New Polygon3d()
                Else
                    selection.Clear()
                End If

                For Each assoc As KeyValuePair(Of Double, Vector3d) In sorter
                    Dim v As Int32 = assoc.Value.ID
                    selection.Add(assoc.Value)
                    selection(selection.Count - 1).ID = v
                Next
            End If

            If k = 0 Then _notSaved = True

        End Sub

      Public Overloads Sub SortByX()
         MyBase.Sort(New Vector3dByXComparer())
         _notSaved = True
      End Sub

      Public Overloads Sub SortByY()
         MyBase.Sort(New Vector3dByYComparer())
         _notSaved = True
      End Sub

      Public Overloads Sub SortByZ()
         MyBase.Sort(New Vector3dByZComparer())
         _notSaved = True
      End Sub

      ''' <summary>
      ''' Exact floating-point comparison with no tolerance; GetNodeIndex uses
      ''' General.AreValuesEqual instead.
      ''' </summary>
      Public Function ContainsX(ByVal x As Double) As Boolean
         For Each item As Vector3d In Me
            If item.X = x Then Return True
         Next

         Return False
      End Function

      Public Function ContainsY(ByVal y As Double) As Boolean
         For Each item As Vector3d In Me
            If item.Y = y Then Return True
         Next

         Return False
      End Function

      Public Function ContainsZ(ByVal z As Double) As Boolean
         For Each item As Vector3d In Me
            If item.Z = z Then Return True
         Next

         Return False
      End Function

      Public Overloads Function Contains(ByVal tv As Vector2d) As Boolean
         For Each item As Vector3d In Me
            If item.X = tv.X AndAlso item.Y = tv.Y Then Return True
         Next

         Return False
      End Function

      ''' <summary>
      ''' index receives the first match and is left unchanged when nothing matches.
      ''' </summary>
      Public Overloads Function Contains(ByVal tv As Vector2d, ByRef index As Int32) As Boolean
         Dim i As Int32 = 0
         For Each item As Vector3d In Me
            If item.X = tv.X AndAlso item.Y = tv.Y Then
               index = i
               Return True
            End If
            i += 1
         Next

         Return False
      End Function

      Public Overloads Function ContainsXZ(ByVal tv As Vector2d, ByRef index As Int32) As Boolean
         Dim i As Int32 = 0
         For Each item As Vector3d In Me
            ' tv.Y is compared with Z, so tv is read as an (X, Z) pair.
            If item.X = tv.X AndAlso item.Z = tv.Y Then
               index = i
               Return True
            End If
            i += 1
         Next

         Return False
      End Function

      Public Overloads Function ContainsXY(ByVal tv As Vector3d) As Boolean
         For Each item As Vector3d In Me
            If item.X = tv.X AndAlso item.Y = tv.Y Then Return True
         Next

         Return False
      End Function

      Public Overloads Function Contains(ByVal x As Double, ByVal y As Double) As Boolean
            For Each item As Vector3d In Me
            If item.X = x AndAlso item.Y = y Then Return True
            Next

            Return False
        End Function

      Public Overloads Function Contains(ByVal x As Double, ByVal y As Double, ByRef index As Int32) As Boolean
         Dim i As Int32 = 0
         For Each item As Vector3d In Me
            If item.X = x AndAlso item.Y = y Then
               index = i
               Return True
            End If
            i += 1
         Next

         Return False
      End Function

      Public Overloads Function Contains(ByVal tv As Vector3d) As Boolean
         For Each item As Vector3d In Me
            If item.X = tv.X AndAlso item.Y = tv.Y AndAlso item.Z = tv.Z Then Return True
         Next

         Return False
      End Function

      Public Overloads Function Contains(ByVal tv As Vector3d, ByRef index As Int32) As Boolean
         Dim i As Int32 = 0
         For Each item As Vector3d In Me
            If item.X = tv.X AndAlso item.Y = tv.Y AndAlso item.Z = tv.Z Then
               index = i
               Return True
            End If
            i += 1
         Next

         Return False
      End Function

      Public Overloads Function Contains(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Boolean
         For Each item As Vector3d In Me
            If item.X = x AndAlso item.Y = y AndAlso item.Z = z Then Return True
         Next

         Return False
      End Function

      Public Overloads Function Contains(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByRef index As Int32) As Boolean
         Dim i As Int32 = 0
         For Each item As Vector3d In Me
            If item.X = x AndAlso item.Y = y AndAlso item.Z = z Then
               index = i
               Return True
            End If
            i += 1
         Next

         Return False
      End Function


#End Region

#Region " Class Utility Functions "

      ''' <summary>
      ''' Rounds points in place. The polygon flag is not set here, but NeedsSaving also asks each
      ''' point.
      ''' </summary>
      Public Sub Round(ByVal decimalPlaces As Int32)
         For Each item As Vector3d In Me
            item.Round(decimalPlaces)
         Next
      End Sub

      Public Sub Range(ByVal minimum As Double, ByVal maximum As Double)
         For Each item As Vector3d In Me
            item.Range(minimum, maximum)
         Next
      End Sub

        ''' <summary>
        ''' Ignores Z, and winding order does not change the result.
        ''' </summary>
        Public Function AreaXY() As Double
            Return Math.Abs(TestPolygon())
        End Function

        ''' <summary>
        ''' Note that this considers z values when computing the area.
        ''' </summary>
        ''' <remarks>http://www.mathsteacher.com.au/year10/ch18_area_volume/10%20triangle.htm</remarks>
        Public Function Area() As Double
            ' Splits the polygon into a fan of triangles from vertex 0 and adds their unsigned
            ' Heron areas using 3D distances. Fewer than three vertices give 0. Example: sides 3,
            ' 4, 5 give s = 6 and √(6·3·2·1) = 6.
            Dim t As Double = 0.0
            Dim b As Double, c As Double, d As Double
            Dim s As Double
            For i As Int32 = 0 To Me.Count - 3
                b = Me(i + 1).DistanceTo(Me(0))
                c = Me(i + 2).DistanceTo(Me(i + 1))
                d = Me(i + 2).DistanceTo(Me(0))
                s = (b + c + d) / 2
                ' Abs stops rounding from producing a tiny negative product, and with it NaN from
                ' Sqrt, for nearly collinear triangles.
                t += Math.Sqrt(Math.Abs(s * (s - b) * (s - c) * (s - d)))
            Next

            Return t
        End Function


        ''' <summary>
        ''' Determines if a point on the XY plane lies on the boundary of the (possibly non-planar) polygon.
        ''' </summary>
        ''' <returns>True if the point is on the boundary.  
        ''' You can explicitly specify the tolerance for the line for the boundary test.</returns>
        ''' <remarks>https://www.geeksforgeeks.org/check-whether-point-exists-on-the-given-line-segment-or-not/</remarks>
        Public Function PointOnPolygonBoundary(ByVal v As Geometry.Vector2d) As Boolean
            ' Uses the default tolerance of 0.0005 coordinate units.
            Return PointOnPolygonBoundary(v.X, v.Y)
        End Function

        ''' <summary>
        ''' Tests every edge, including the closing edge from the last vertex back to the first.
        ''' Fewer than three vertices always return False. Only X and Y are used.
        ''' </summary>
        Public Function PointOnPolygonBoundary(ByVal x As Double, ByVal y As Double, Optional ByVal tolerance As Double = 0.0005) As Boolean

            If Me.Count < 3 Then Return False

            For i As Int32 = 0 To Me.Count - 1
                ' The box test widens each edge's box by tolerance, so only points near the
                ' segment itself reach the distance test, not points near its extended line.
                Dim v1 As Vector3d = Me.Item(i)
                Dim v2 As Vector3d = Me.Item((i + 1) Mod Me.Count)

                'Quick test - the point is outside the borders of the polygon.
                If (x < Math.Min(v1.X, v2.X) - tolerance) OrElse (x > Math.Max(v1.X, v2.X) + tolerance) OrElse (y < Math.Min(v1.Y, v2.Y) - tolerance) OrElse (y > Math.Max(v1.Y, v2.Y) + tolerance) Then Continue For
                'distance method - there may be another faster way to do this with bounding boxes.
                Dim n As Double = (v2.Y - v1.Y) * x - (v2.X - v1.X) * y + v2.X * v1.Y - v2.Y * v1.X
                ' n is the edge length times the point's distance from the edge's line, so
                ' comparing squares avoids a square root. Example: edge (0,0)-(10,0) and point (5,
                ' 0.0003) give n = -0.003 and n² = 9E-06, while tolerance² × length² = 2.5E-07 ×
                ' 100 = 2.5E-05, so the point is on the edge. A zero-length edge gives 0 < 0 and
                ' never matches.
                If (n * n) < (tolerance * tolerance * ((v2.X - v1.X) * (v2.X - v1.X) + (v2.Y - v1.Y) * (v2.Y - v1.Y))) Then Return True

            Next

            Return False
        End Function

        ''' <summary>
        ''' Determines if the point is inside a polygon boundary.
        ''' </summary>
        ''' <param name="point">The 2D vector to test in XY coordinates</param>
        ''' <returns>True if the point is inside the polygon.</returns>
        ''' <remarks>This is a generalization project for the "point-in-a-triangle is inside a polygon" issue
        ''' I ran into a while back.</remarks>
        Public Function PointInside(ByVal point As Vector2d) As Boolean
            Return PointInside(point.X, point.Y)
        End Function

        ''' <summary>
        ''' Determines if the point is inside a polygon boundary.
        ''' </summary>
        ''' <param name="x">The x component of the 2D vector to test in XY coordinates</param>
        ''' <param name="y">The y component of the 2D vector to test in XY coordinates</param>
        ''' <returns>True if the point is inside the polygon.</returns>
        ''' <remarks>This is a generalization project for the "point-in-a-triangle is inside a polygon" issue
        ''' I ran into a while back.</remarks>
        Public Function PointInside(ByVal x As Double, ByVal y As Double) As Boolean
            ' Crossing-number test on X and Y with a ray toward +X. Each edge whose ends lie on
            ' opposite sides of y toggles the flag. An empty polygon returns False.
            Dim insideFlag As Boolean = False
            ' Starting at the last vertex makes the first edge examined the closing edge from the
            ' last vertex back to vertex 0.
            Dim lastPtFar As Int32 = Me.Count - 1

            ' farPt is advanced inside the skip loops, and the For increment then continues from
            ' wherever they stopped.
            For farPt As Int32 = 0 To Me.Count - 1
                'By verifying segments that intersect the current horizontal Y, 
                'lines that do not CROSS our horizontal y, are not tested at all.
                If (Me(farPt).Y > y) AndAlso (Me(lastPtFar).Y > y) Then
                    'Skip all points where the end of the line are greater than Y
                    While farPt < Me.Count
                        If (Me(farPt).Y > y) AndAlso (Me(lastPtFar).Y > y) Then
                            lastPtFar = farPt
                            farPt += 1
                        Else
                            Exit While
                        End If
                    End While

                ElseIf (Me(farPt).Y < y) AndAlso (Me(lastPtFar).Y < y) Then
                    'Skip all points where the end of the line are less than Y
                    While farPt < Me.Count
                        If (Me(farPt).Y < y) AndAlso (Me(lastPtFar).Y < y) Then
                            lastPtFar = farPt
                            farPt += 1
                        Else
                            Exit While
                        End If
                    End While
                End If

                'If the farPt went to the end of the polygon, then we are done
                If farPt >= Me.Count Then
                    Exit For
                End If

                Dim p1 As Vector3d = Me(farPt)
                Dim p2 As Vector3d = Me(lastPtFar)

                ' A vertex exactly at y counts as below. A boundary passing through such a vertex
                ' is therefore counted once, and one that only touches it is counted twice, with
                ' no net change. The Xor also guarantees p2.Y <> p1.Y, so the division below never
                ' divides by zero.
                If (p2.Y > y) Xor (p1.Y > y) Then
                    If (p1.X > x) AndAlso (p2.X > x) Then
                        'This is a valid toggle.  In this case, both end points are greater than x, 
                        'therefore the intersection of line at specific y is always greater than point 
                        'x.  So we don't have to find exact intersection of the line and y.
                        insideFlag = Not insideFlag
                    ElseIf x <= ((p2.X - p1.X) * (y - p1.Y) / (p2.Y - p1.Y)) + p1.X Then
                        'End points straddle x along the horizontal y.
                        'The test "x <= ((p2.X - p1.X)*(y - p1.Y)/(p2.Y - p1.Y)) + p1.X" is 
                        'the intersection calculation for vertical coordinate y. 
                        '(y - p1.Y) / (p2.Y - p1.Y)) is percentage from p1 to p2 
                        'and ((p2.X - p1.X) * percentage) + p1.X 
                        'adds x offset that intersects with the Y

                        'If the x is exactly on the border between the points, this IS included in the polygon.
                        insideFlag = Not insideFlag
                    End If
                End If

                'Keep track of the last segment's end point as the start of the next sequence.
                lastPtFar = farPt
            Next

            Return insideFlag
        End Function

        ''' <summary>
        ''' Determines if the point is inside <b>or</b> on the boundary of a polygon.
        ''' This function uses an explicit 2D test for the boundary that accepts a small tolerance.
        ''' </summary>
        Public Function PointInsideCheckBoundary(ByVal point As Vector2d) As Boolean
            Return PointInsideCheckBoundary(point.X, point.Y)
        End Function

        ''' <summary>
        ''' Determines if the point is inside <b>or</b> on the boundary of a polygon.
        ''' This function uses an explicit 2D test for the boundary that accepts a small tolerance.
        ''' </summary>
        Public Function PointInsideCheckBoundary(ByVal x As Double, ByVal y As Double) As Boolean
            ' Same crossing test as PointInside, but returns True as soon as an examined edge
            ' passes within about 0.00224 of the point.
            Dim insideFlag As Boolean = False
            Dim lastPtFar As Int32 = Me.Count - 1

            For farPt As Int32 = 0 To Me.Count - 1
                'By verifying segments that intersect the current horizontal Y, 
                'lines that do not CROSS our horizontal y, are not tested at all.
                If (Me(farPt).Y > y) AndAlso (Me(lastPtFar).Y > y) Then
                    'Skip all points where the end of the line are greater than Y
                    Dim threshold As Double = y + 9.0E-08
                    ' The skip stops 9E-08 short of y, so edges with an end that close to y are
                    ' still examined by the boundary test.
                    While farPt < Me.Count
                        If (Me(farPt).Y > threshold) AndAlso (Me(lastPtFar).Y > threshold) Then
                            lastPtFar = farPt
                            farPt += 1
                        Else
                            Exit While
                        End If
                    End While

                ElseIf (Me(farPt).Y < y) AndAlso (Me(lastPtFar).Y < y) Then
                    'Skip all points where the end of the line are less than Y
                    Dim threshold As Double = y - 9.0E-08
                    While farPt < Me.Count
                        If (Me(farPt).Y < threshold) AndAlso (Me(lastPtFar).Y < threshold) Then
                            lastPtFar = farPt
                            farPt += 1
                        Else
                            Exit While
                        End If
                    End While
                End If

                'If the farPt went to the end of the polygon, then we are done
                If farPt >= Me.Count Then
                    Exit For
                End If

                Dim p1 As Vector3d = Me(farPt)
                Dim p2 As Vector3d = Me(lastPtFar)

                'Explicit test for the boundary
                If ((x >= (Math.Min(p1.X, p2.X) - 9.0E-08)) AndAlso (x <= (Math.Max(p2.X, p1.X) + 9.0E-08))) Then
                    ' n is the cross product of the edge with the point. n² < 5E-06 × length²
                    ' means the distance from the edge's line is below √5E-06 ≈ 0.00224. Example:
                    ' edge (10,0)-(0,0) and point (5, 0.002) give n = -0.02, n² = 4E-04 < 5E-04,
                    ' so the result is True. Only the X range is checked first, with a 9E-08
                    ' margin.
                    Dim dy As Double = (p1.Y - p2.Y)
                    Dim dx As Double = (p1.X - p2.X)

                    Dim n As Double = (dy * x) - (dx * y) + p1.X * p2.Y - p1.Y * p2.X
                    If (n * n) < (5.0E-06 * ((dx * dx) + (dy * dy))) Then Return True
                End If


                If (p2.Y > y) Xor (p1.Y > y) Then
                    If (p1.X > x) AndAlso (p2.X > x) Then
                        'This is a valid toggle.  In this case, both end points are greater than x, 
                        'therefore the intersection of line at specific y is always greater than point 
                        'x.  So we don't have to find exact intersection of the line and y.
                        insideFlag = Not insideFlag

                    Else
                        'Ok we know one side is less than x, but they could end on 
                        'the same side so their is an intersection on the other side.
                        'So find the intersection point of the line at y coordinate.
                        'We only know if the end point of the line is on one side of
                        'x during the Y travel. So we wish to add the exact point where 
                        'the line crosses line x. We don't want to add this point if
                        'it actually crosses line x, which is to the other side.
                        Dim CurrentPoint_X As Double = ((p2.X - p1.X) * (y - p1.Y) / (p2.Y - p1.Y)) + p1.X

                        ' Strict <, so a point exactly on the edge does not toggle here; such
                        ' points are normally returned by the boundary test above.
                        If x < CurrentPoint_X Then
                            insideFlag = Not insideFlag
                        End If
                    End If
                End If


                'Keep track of the last segment's end point as the start of the next sequence.
                lastPtFar = farPt
            Next

            Return insideFlag
        End Function

        ''' <summary>
        ''' This overloaded version of the computation test for a point inside of a polygon ensures that the boundary is excluded.
        ''' </summary>
        Public Function PointInsidePolygon(ByVal v As Vector2d) As Boolean
            Return PointInsidePolygon(v.X, v.Y)
        End Function

        ''' <summary>
        ''' This overloaded version of the computation test for a point inside of a polygon ensures that the boundary is excluded.
        ''' </summary>
        Public Function PointInsidePolygon(ByVal x As Double, ByVal y As Double) As Boolean

            ' Fewer than three vertices enclose nothing. The checks run from cheapest to dearest:
            ' exact vertex match, edge distance within the default 0.0005, then the angle sum.
            If Me.Count < 3 Then Return False

            'Exclude the boundary from the "inside" test
            If Me.Contains(x, y) Then Return False

            'Also exclude the points on the boundary segments - this test uses a tolerance to detect points close to the boundary.  
            'Without this test, numerical imprecision or high precision applications can fool the tests due to the close proximity
            'of the test point to one of the polygon sides.
            If PointOnPolygonBoundary(x, y) Then Return False

            Return PointInsidePolygonBase(x, y)
        End Function

        Public Function PointInsidePolygonIncludeBoundary(v As Geometry.Vector2d) As Boolean
            Return PointInsidePolygonIncludeBoundary(v.X, v.Y)
        End Function

        Public Function PointInsidePolygonIncludeBoundary(x As Double, y As Double) As Boolean

            ' Same order as PointInsidePolygon, with vertex and edge hits reported as inside.
            If Me.Count < 3 Then Return False

            'include the boundary
            If Me.Contains(x, y) Then Return True

            'Also include the points on the boundary segments - this test uses a tolerance to detect points close to the boundary.  
            'Without this test, numerical imprecision or high precision applications can fool the tests due to the close proximity
            'of the test point to one of the polygon sides.
            If PointOnPolygonBoundary(x, y) Then Return True

            Return PointInsidePolygonBase(x, y)
        End Function

        ''' <summary>
        ''' Only use this version if you know for sure that the surrounding logic will not take the point on the boundary 
        ''' into account.  If the PointInside method returns true, then this version should return true as well.
        ''' </summary>
        Public Function PointInsidePolygonIncludeBoundary_DoNotCheckBoundaryExplicitly(x As Double, y As Double) As Boolean

            ' Skips both boundary checks, so a point on a vertex or near an edge gets whatever the
            ' angle sum yields.
            If Me.Count < 3 Then Return False

            Return PointInsidePolygonBase(x, y)
        End Function

        ''' <summary>
        ''' Winding test that sums the signed angle swept between consecutive vertices as seen from
        ''' (x, y). Example: the unit square around (0.5, 0.5) gives four steps of π/2, a sum of 2π.
        ''' A point outside sweeps out and back for a sum near 0. A point exactly on a vertex gets
        ''' Atan2(0, 0) = 0 for that vertex, which is why the public callers test vertices first.
        ''' </summary>
        Private Function PointInsidePolygonBase(ByVal x As Double, ByVal y As Double) As Boolean
            ' Also guards the Angles array and the Mod below against an empty polygon.
            If Me.Count < 3 Then Return False

            'Now, let the "angle calculator" begin!!!
            'This is the test.
            Dim Angles((Me.Count - 1)) As Double
            Dim Sum As Double
            Dim a0 As Double

            'Get the angles to all vertex of the polygon
            For i As Int32 = 0 To (Me.Count - 1)
                Angles(i) = Math.Atan2((Me(i).Y - y), (Me(i).X - x))
            Next

            'Because the test is made up of triangles arranged in a circle around x,y,
            'the angle between each segment is then added together.  Should be 2 PI.

            Sum = 0.0
            For i As Int32 = 0 To (Me.Count - 1)
                ' The Mod closes the ring with the step from the last vertex back to the first.
                ' Each step is wrapped into [-π, π], so a jump across the ±π cut of Atan2 counts
                ' as the short way round.
                a0 = Angles((i + 1) Mod Me.Count) - Angles(i)


                'This safely compensates for winding order because all we
                'want here is the absolute value of the angle.
                While (a0 > Math.PI)
                    a0 -= 2 * Math.PI
                End While
                While (a0 < (-Math.PI))
                    a0 += 2 * Math.PI
                End While
                ' Sum is about +2π for one winding order and -2π for the other. A ring wound twice
                ' around the point gives about 4π and also counts as inside.
                Sum += a0
            Next

            'A total rotation of at least PI around x, y means that the point is enclosed by the polygon.
            If System.Math.Abs(Sum) < System.Math.PI Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Computes the length of the XY projection of the polyline while ignoring the height component.
        ''' </summary>
        Public Function LengthXY() As Double
            ' Open polyline: unlike AreaXY, the closing segment from last to first is not
            ' included. Fewer than two points give 0.
            Dim len As Double = 0.0

            For i As Int32 = 0 To Me.Count - 2
                len += Me(i).DistanceXYTo(Me(i + 1))
            Next

            Return len
        End Function

      Public Function Length() As Double
            ' Same as LengthXY but with 3D distances.
            Dim len As Double = 0.0

            For i As Int32 = 0 To Me.Count - 2
                len += Me(i).DistanceTo(Me(i + 1))
            Next

            Return len
      End Function

        Public Function IsClockwisePolygon() As Boolean
            ' A zero area, as for an empty, collinear or two-point polygon, reports clockwise.
            Return TestPolygon() <= 0.0
        End Function

        ''' <summary>
        ''' Signed shoelace area on X and Y over the closed ring. Positive means counterclockwise
        ''' with Y pointing up. Example: (0,0), (1,0), (1,1), (0,1) give terms 0, 1, 1, 0 and an
        ''' area of 1. An empty polygon returns 0.
        ''' </summary>
        Private Function TestPolygon() As Double

            Dim TotalArea As Double = 0.0
            For i As Int32 = 0 To Me.Count - 1
                TotalArea += (Me(i).X * Me((i + 1) Mod Me.Count).Y) - (Me((i + 1) Mod Me.Count).X * Me(i).Y)
            Next

            Return TotalArea / 2.0
        End Function

      ''' <summary>
      ''' One normal per triangle from consecutive index triples, computed on positions after
      ''' scalingMatrix. A trailing incomplete triple is ignored. normals is created when Nothing,
      ''' otherwise cleared and reused.
      ''' </summary>
      Public Sub BuildFaceNormalsFromTriangles(ByRef normals As Polygon3d, ByVal indexes As List(Of Int32), ByVal scalingMatrix As Matrix4d)
         If normals Is Nothing Then normals = New Polygon3d()
         normals.Clear()
         normals.Capacity = indexes.Count \ 3

         For i As Int32 = 0 To indexes.Count - 1 Step 3
            If i + 2 >= indexes.Count Then Exit For
            Dim a As Int32 = indexes(i), b As Int32 = indexes(i + 1), c As Int32 = indexes(i + 2)

            ' A triangle with an index at or beyond Count is skipped without a placeholder, so
            ' normals(i) then no longer matches triangle i.
            If ((a < Me.Count) AndAlso (b < Me.Count) AndAlso (c < Me.Count)) Then
               Dim p0 As Geometry.Vector3d = scalingMatrix * Me(a), p1 As Geometry.Vector3d = scalingMatrix * Me(b), p2 As Geometry.Vector3d = scalingMatrix * Me(c)
               Dim f As Vector3d = p0.GetNormalForTriangle(p1, p2)
               normals.Add(f)
            End If

         Next
      End Sub


      ''' <summary>
      ''' normals ends with exactly one entry per vertex, in vertex order. Face normals are summed
      ''' per vertex.
      ''' </summary>
      Public Sub BuildVertexNormalsFromTriangles(ByRef normals As Polygon3d, ByVal indexes As List(Of Int32), ByVal scalingMatrix As Matrix4d)
         If normals Is Nothing Then normals = New Polygon3d()
         normals.Clear()
         normals.Capacity = Me.Count

         For i As Int32 = 0 To Me.Count - 1
            normals.Add(New Geometry.Vector3d())
         Next

         For i As Int32 = 0 To indexes.Count - 1 Step 3
            If i + 2 >= indexes.Count Then Exit For
            Dim a As Int32 = indexes(i), b As Int32 = indexes(i + 1), c As Int32 = indexes(i + 2)

            If a < Me.Count AndAlso b < Me.Count AndAlso c < Me.Count Then
               Dim p0 As Geometry.Vector3d = scalingMatrix * Me(a), p1 As Geometry.Vector3d = scalingMatrix * Me(b), p2 As Geometry.Vector3d = scalingMatrix * Me(c)
               Dim f As Geometry.Vector3d = p0.GetNormalForTriangle(p1, p2)


               normals(a) += f
               normals(b) += f
               normals(c) += f
            End If
         Next

         ' Runs only after every triangle has contributed, so each vertex normal reflects all
         ' faces that use it.
         For i As Int32 = 0 To Me.Count - 1
            normals(i) = normals(i).Normalize()
         Next
      End Sub

        ''' <summary>
        ''' When tangentTransform is Nothing this returns before touching tangents, so the caller's
        ''' list keeps its contents or stays Nothing. indices.Count must be a multiple of 3 and
        ''' every index must be valid, or the list indexer throws.
        ''' </summary>
        Public Sub BuildFaceTangentsFromTriangles(ByRef tangents As Polygon3d, ByVal indices As List(Of Int32), ByVal tangentTransform As Matrix4d, ByVal scalingMatrix As Matrix4d)
            If tangentTransform Is Nothing Then Return
            If tangents Is Nothing Then tangents = New Polygon3d()
            tangents.Clear()
            tangents.Capacity = indices.Count \ 3

            For i As Int32 = 0 To indices.Count - 1 Step 3
                Dim p0 As Vector3d = scalingMatrix * Me(indices(i))
                Dim p1 As Vector3d = scalingMatrix * Me(indices(i + 1))
                Dim p2 As Vector3d = scalingMatrix * Me(indices(i + 2))

                ' Only the X and Y of the transformed points feed the delta matrix below.
                Dim t0 As Vector3d = tangentTransform * p0
                Dim t1 As Vector3d = tangentTransform * p1
                Dim t2 As Vector3d = tangentTransform * p2

                Dim e1 As Vector3d = p1 - p0
                Dim e2 As Vector3d = p2 - p0
                Dim dt1 As Vector3d = t1 - t0
                Dim dt2 As Vector3d = t2 - t0

                ' The tangent is the mix of e1 and e2 given by the first row (XX, XY) of the
                ' inverse of the delta matrix, normalized per triangle.
                Dim det As Matrix2d = (New Matrix2d(dt1.X, dt1.Y, dt2.X, dt2.Y)).Inverse()
                Dim tu As Double = det.XX * e1.X + det.XY * e2.X
                Dim tv As Double = det.XX * e1.Y + det.XY * e2.Y
                Dim tw As Double = det.XX * e1.Z + det.XY * e2.Z

                tangents.Add(New Vector3d(tu, tv, tw).Normalize())
            Next
        End Sub


        ''' <summary>
        ''' Sums the unnormalized per-triangle tangents on each corner and normalizes at the end, so
        ''' larger tangent vectors weigh more. The Nothing and index rules of
        ''' BuildFaceTangentsFromTriangles apply.
        ''' </summary>
        Public Sub BuildVertexTangentsFromTriangles(ByRef tangents As Polygon3d, ByVal indices As List(Of Int32), ByVal tangentTransform As Matrix4d, ByVal scalingMatrix As Matrix4d)
            If tangentTransform Is Nothing Then Return
            If tangents Is Nothing Then tangents = New Polygon3d()
            tangents.Clear()
            tangents.Capacity = Me.Count

            For i As Int32 = 0 To Me.Count - 1
                tangents.Add(New Vector3d())
            Next

            For i As Int32 = 0 To indices.Count - 1 Step 3
                Dim p0 As Vector3d = scalingMatrix * Me(indices(i)), p1 As Vector3d = scalingMatrix * Me(indices(i + 1)), p2 As Vector3d = scalingMatrix * Me(indices(i + 2))

                Dim t0 As Vector3d = tangentTransform * p0, t1 As Vector3d = tangentTransform * p1, t2 As Vector3d = tangentTransform * p2

                Dim e1 As Vector3d = p1 - p0, e2 As Vector3d = p2 - p0
                Dim dt1 As Vector3d = t1 - t0, dt2 As Vector3d = t2 - t0

                Dim det As Matrix2d = (New Matrix2d(dt1.X, dt1.Y, dt2.X, dt2.Y)).Inverse()
                Dim tu As Double = det.XX * e1.X + det.XY * e2.X, tv As Double = det.XX * e1.Y + det.XY * e2.Y, tw As Double = det.XX * e1.Z + det.XY * e2.Z
                tangents(indices(i)) += New Vector3d(tu, tv, tw)
                tangents(indices(i + 1)) += New Vector3d(tu, tv, tw)
                tangents(indices(i + 2)) += New Vector3d(tu, tv, tw)

            Next

            For i As Int32 = 0 To Me.Count - 1
                tangents(i) = tangents(i).Normalize()
            Next
        End Sub


        Public Function IsKeyValid() As Boolean
            Return _key <> INVALID_KEY
        End Function

      ''' <summary>
      ''' True when the polygon or any of its points reports unsaved changes.
      ''' </summary>
      Public Overridable Function NeedsSaving() As Boolean
         For Each item As Vector3d In Me
            If item.NeedsSaving() Then Return True
         Next
         Return _notSaved
      End Function


      Public Overridable Sub MarkAsSaved()
         For Each item As Vector3d In Me
            item.MarkAsSaved()
         Next

         _notSaved = False
      End Sub


      Public Overridable Sub MemberCopy(ByVal obj As Object)
         ' Copying onto itself is skipped, because Clear below would otherwise empty the source
         ' before it is read.
         If Not Object.ReferenceEquals(Me, obj) Then
            ' Throws InvalidCastException for anything that is not a Polygon3d.
            Dim p As Polygon3d = DirectCast(obj, Polygon3d)
            Me.Capacity = Math.Max(Me.Capacity, p.Count)

            ' Only the key and the points are copied; _notSaved ends up True through Add.
            _key = p._key

            Me.Clear()
            For Each item As Vector3d In p
               Me.Add(New Vector3d(item))
            Next
         End If
      End Sub

      ''' <summary>
      ''' IDs are set to list positions 0 to Count-1 before any point is validated.
      ''' </summary>
      Public Sub Validate()

            Dim i As Int32 = 0
            For Each item As Vector3d In Me
                item.ID = i
                i += 1
            Next

            For Each item As Vector3d In Me
                item.Validate()
            Next
        End Sub

        ''' <summary>
        ''' Matches on X and Y only, ignoring Z. Returns the first match, or -1 when none is found.
        ''' </summary>
        Public Function GetNodeIndex(ByVal node As SYMENIA.CalroTec.Geometry.Vector3d) As Int32

            Dim i As Int32 = 0
            For i = 0 To Me.Count - 1
                If Global.SYMENIA.CalroTec.Geometry.General.AreValuesEqual(Me(i).X, node.X) AndAlso _
                    Global.SYMENIA.CalroTec.Geometry.General.AreValuesEqual(Me(i).Y, node.Y) Then
                    Return i
                End If
            Next

            Return -1
        End Function

        ''' <summary>
        ''' Splits a list of vertex indices into rings. polylist is copied, so the caller's list is
        ''' not changed. When the first index never repeats, the whole remainder forms one run.
        ''' </summary>
        Public Function ExtractPolygons(ByVal polylist As List(Of Int32)) As List(Of List(Of Int32))

            Dim polygons As New List(Of List(Of Int32))

            Dim nodeList As New List(Of Int32)(polylist)
            Dim templist As New List(Of Int32)()
            Dim first As Int32 = 0
            Dim last As Int32 = nodeList.Count - 1
            While nodeList.Count > 0
                first = 0
                last = nodeList.Count - 1
                templist = New List(Of Int32)
                Dim closed As Boolean = False
                For i As Int32 = first To (first + 1) - 1
                    For j As Int32 = i + 1 To last
                        If (nodeList(i) = nodeList(j)) Then
                            first = i
                            i += 1
                            last = (j - 1)
                            j = i
                            closed = True
                        End If
                    Next
                Next

                ' A run of three or more indices becomes a ring; a shorter run is dropped.
                If (last - first) > 1 Then
                    For k As Int32 = first To last
                        templist.Add(nodeList(first))
                        ' Removing at first each time shifts the next entry into place, so the run
                        ' is moved in order.
                        nodeList.RemoveAt(first)
                    Next
                    polygons.Add(templist)
                Else
                    For i As Int32 = first To last
                        nodeList.RemoveAt(first)
                    Next
                End If
                ' The repeat that closed the run has shifted to first; it is not part of the next run.
                If closed Then nodeList.RemoveAt(first)

            End While

            'Largest polygon must be at polygons[0]
            If polygons.Count > 1 Then
                ' Ring entries index points of this polygon and must be in range.
                Dim poly As New Polygon3d()
                For j As Int32 = 0 To polygons(0).Count - 1
                    poly.Add(Me(polygons(0)(j)))
                Next
                Dim maxArea As Double = poly.AreaXY()

                Dim maxIndex As Int32 = 0
                Dim currentArea As Double
                For i As Int32 = 1 To polygons.Count - 1
                    poly = New Polygon3d()

                    For j As Int32 = 0 To polygons(i).Count - 1
                        poly.Add(Me(polygons(i)(j)))
                    Next
                    currentArea = poly.AreaXY()

                    ' Strict >, so on equal areas the earlier ring stays in front. Only the
                    ' largest ring and the former first ring swap places.
                    If currentArea > maxArea Then
                        maxArea = currentArea
                        maxIndex = i
                    End If
                Next

                If maxIndex <> 0 Then
                    templist = polygons(maxIndex)
                    polygons(maxIndex) = polygons(0)
                    polygons(0) = templist
                End If
            End If

            Return polygons
        End Function

#End Region

#Region "ToCopyableString"
        Private Function ToCopyableString() As String
            Dim s As String = ""
            For Each item As Geometry.Vector3d In Me
                    ' String.Format uses the current culture, so the decimal separator follows it.
                    ' The result has one "X Y Z" line per point.
                    s &= String.Format("{0} {1} {2}{3}", item.X, item.Y, item.Z, vbCrLf)
                Next
            Return s
        End Function
#End Region


    End Class

End Namespace
