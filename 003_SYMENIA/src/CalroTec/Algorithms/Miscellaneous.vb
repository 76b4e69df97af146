Imports System.Drawing
Imports System.Threading
Imports SYMENIA.ColorFactory
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Geometry.General

Namespace CalroTec.Algorithms
Partial Public Class Miscellaneous

#Region " Private parts "

    ' WGS84 Ellipsoid Model
    ' Private Const WGS84_ELLIPSOID_MODEL_SM_A_MAJOR_AXIS As Double = 6378137.0 ' in meters
    ' Private Const WGS84_ELLIPSOID_MODEL_SM_B_MINOR_AXIS As Double = 6356752.314 ' in meters
    Private Const WGS84_ELLIPSOID_MODEL_SM_ECC_SQUARED As Double = 0.00669437999013
    ' Private Const UTM_SCALE_FACTOR As Double = 0.9996

    Private Shared _allBB As New List(Of BoundingBox3d)
    Private Shared _allXmins As New List(Of SortedDictionary(Of Double, List(Of Integer)))
    Private Shared _allXmaxes As New List(Of SortedDictionary(Of Double, List(Of Integer)))
    Private Shared _allYmins As New List(Of SortedDictionary(Of Double, List(Of Integer)))
    Private Shared _allYmaxes As New List(Of SortedDictionary(Of Double, List(Of Integer)))
    Private Shared _allXminLists As New List(Of List(Of Double))
    Private Shared _allXmaxLists As New List(Of List(Of Double))
    Private Shared _allYminLists As New List(Of List(Of Double))
    Private Shared _allYmaxLists As New List(Of List(Of Double))

#End Region ' Private parts

#Region " Public parts "

    ''' <summary>
    ''' Compares to generic lists to see if they contain the same elements in the same order
    ''' </summary>
    ''' <param name="list1"></param>
    ''' <param name="list2"></param>
    ''' <returns>True if the two lists contain the same elements</returns>
    Public Shared Function ListsEqual(Of T)(ByVal list1 As List(Of T), ByVal list2 As List(Of T)) As Boolean
        ' Counts are compared first so the loop never indexes past list2. Elements are compared
        ' with list1's Equals, so a Nothing element in list1 throws NullReferenceException.
        If list1.Count() <> list2.Count() Then
            Return False
        Else
            For i As Integer = 0 To list1.Count() - 1
                If Not list1(i).Equals(list2(i)) Then
                    Return False
                End If
            Next
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the smallest power of two not below number: 5 gives 8, 8 gives 8, and anything up to
    ''' 1 gives 1. Valid for number up to 2^30.
    ''' </summary>
    Public Shared Function NextPowerOfTwo(ByVal number As Integer) As Integer
        Dim result As Integer = 1
        While result < number
            result = (result << 1)
        End While

        Return result
    End Function

#Region " Significant Digits Rounding "

    ''' <summary>
    ''' Rounds a float value to a specified number of significant digits and returns it.
    ''' </summary>
    ''' <param name="v">The value to be rounded</param>
    ''' <param name="digits">The number of significant digits to round to</param>
    ''' <returns>The rounded value</returns>
    ''' <remarks>
    ''' This code is based on the rounding method proposed here:
    ''' http://stackoverflow.com/questions/18915275/rounding-to-significant-figures-in-c-sharp
    ''' </remarks>
    Public Shared Function RoundSignificantDigits(ByVal v As Single, ByVal digits As Integer) As Single
        ' Computed in Double and narrowed back, so the result is the nearest Single to the Double
        ' result.
        Return CSng(RoundSignificantDigits(CDbl(v), digits))
    End Function

    ''' <summary>
    ''' Rounds a double value to a specified number of significant digits and returns it.
    ''' </summary>
    ''' <param name="v">The value to be rounded</param>
    ''' <param name="digits">The number of significant digits to round to</param>
    ''' <returns>The rounded value</returns>
    ''' <remarks>
    ''' This code is based on the rounding method proposed here:
    ''' http://stackoverflow.com/questions/18915275/rounding-to-significant-figures-in-c-sharp
    ''' </remarks>
    Public Shared Function RoundSignificantDigits(ByVal v As Double, ByVal digits As Integer) As Double
        ' Zero returns early because Log10(0) is negative infinity and gives no usable power. NaN
        ' and infinity are returned unchanged.
        If v = 0 Then
            Return 0
        ElseIf Double.IsNaN(v) OrElse Double.IsInfinity(v) Then
            Return v
        End If

        ' d is ceiling(log10 |v|), e.g. 4 for 1234.5 and -1 for 0.0123. With v = 1234.5 and digits
        ' = 2, power is -2, 1234.5 * 0.01 = 12.345 rounds to 12, and the result is 1200.
        Dim d = Math.Ceiling(Math.Log10(Math.Abs(v)))
        Dim power As Integer = digits - CInt(Math.Round(d))

        Dim magnitude As Double = Math.Pow(10D, power)
        ' Math.Round uses round-half-to-even, so 12.5 becomes 12, not 13. CLng throws
        ' OverflowException if the shifted value exceeds the Long range, e.g. when digits is very
        ' large.
        Dim shifted As Long = CLng(Math.Round(v * magnitude))
        Dim rounded As Double = shifted / magnitude

        Return rounded
    End Function

    ''' <summary>
    ''' Rounds down a float value to a specified number of significant digits and returns it.
    ''' </summary>
    ''' <param name="v">The value to be rounded</param>
    ''' <param name="digits">The number of significant digits to round to</param>
    ''' <returns>The rounded value</returns>
    ''' <remarks>
    ''' This code is based on the rounding method proposed here:
    ''' http://stackoverflow.com/questions/18915275/rounding-to-significant-figures-in-c-sharp
    ''' </remarks>
    Public Shared Function FloorSignificantDigits(ByVal v As Single, ByVal digits As Integer) As Single
        Return CSng(FloorSignificantDigits(CDbl(v), digits))
    End Function

    ''' <summary>
    ''' Rounds down a double value to a specified number of significant digits and returns it.
    ''' </summary>
    ''' <param name="v">The value to be rounded</param>
    ''' <param name="digits">The number of significant digits to round to</param>
    ''' <returns>The rounded value</returns>
    ''' <remarks>
    ''' This code is based on the rounding method proposed here:
    ''' http://stackoverflow.com/questions/18915275/rounding-to-significant-figures-in-c-sharp
    ''' </remarks>
    Public Shared Function FloorSignificantDigits(ByVal v As Double, ByVal digits As Integer) As Double
        If v = 0 Then
            Return 0
        ElseIf Double.IsNaN(v) OrElse Double.IsInfinity(v) Then
            Return v
        End If

        Dim d = Math.Ceiling(Math.Log10(Math.Abs(v)))
        Dim power As Integer = digits - CInt(Math.Round(d))

        Dim magnitude As Double = Math.Pow(10D, power)
        ' Floor moves toward negative infinity, so negative values move away from zero. For
        ' example, -1234.5 with 2 digits gives -13, that is -1300.
        Dim shifted As Long = CLng(Math.Floor(v * magnitude))
        Dim rounded As Double = shifted / magnitude

        Return rounded
    End Function

    ''' <summary>
    ''' Rounds up a float value to a specified number of significant digits and returns it.
    ''' </summary>
    ''' <param name="v">The value to be rounded</param>
    ''' <param name="digits">The number of significant digits to round to</param>
    ''' <returns>The rounded value</returns>
    ''' <remarks>
    ''' This code is based on the rounding method proposed here:
    ''' http://stackoverflow.com/questions/18915275/rounding-to-significant-figures-in-c-sharp
    ''' </remarks>
    Public Shared Function CeilingSignificantDigits(ByVal v As Single, ByVal digits As Integer) As Single
        Return CSng(CeilingSignificantDigits(CDbl(v), digits))
    End Function

    ''' <summary>
    ''' Rounds up a double value to a specified number of significant digits and returns it.
    ''' </summary>
    ''' <param name="v">The value to be rounded</param>
    ''' <param name="digits">The number of significant digits to round to</param>
    ''' <returns>The rounded value</returns>
    ''' <remarks>
    ''' This code is based on the rounding method proposed here:
    ''' http://stackoverflow.com/questions/18915275/rounding-to-significant-figures-in-c-sharp
    ''' </remarks>
    Public Shared Function CeilingSignificantDigits(ByVal v As Double, ByVal digits As Integer) As Double
        If v = 0 Then
            Return 0
        ElseIf Double.IsNaN(v) OrElse Double.IsInfinity(v) Then
            Return v
        End If

        Dim d = Math.Ceiling(Math.Log10(Math.Abs(v)))
        Dim power As Integer = digits - CInt(Math.Round(d))

        Dim magnitude As Double = Math.Pow(10D, power)
        ' Ceiling moves toward positive infinity. For example, 1201 with 2 digits gives 12.01,
        ' then 13, that is 1300.
        Dim shifted As Long = CLng(Math.Ceiling(v * magnitude))
        Dim rounded As Double = shifted / magnitude

        Return rounded
    End Function

#End Region ' Significant Digits Rounding

    ''' <summary>
    ''' Returns a 'nice' number to display measured values, given that x is 'nice' if:
    ''' x is a power of 10 OR
    ''' x is twice a power of 10 OR
    ''' x is five times a power of 10
    ''' </summary>
    ''' <param name="x">Any positive number</param>
    ''' <param name="round">
    ''' If this is true, rounds x to the nearest 'nice' number.
    ''' Otherwise, rounds x up to the next largest 'nice' number.
    ''' </param>
    ''' <returns>A rounded 'nice' number</returns>
    Public Overloads Shared Function nicenum(ByVal x As Single, Optional ByVal round As Boolean = False) As Single
        If x = 0 OrElse Single.IsInfinity(x) OrElse Single.IsNaN(x) Then
            Return 1.0F
        End If

        ' Same rules as the Double overload. The power is computed in Double and converted to
        ' Single.
        Dim exp = CInt(Math.Floor(Math.Log10(x)))
        Dim frac = x / CSng(Math.Pow(10, exp))

        Dim nf As Single

        If round Then
            If frac < 1.5F Then
                nf = 1.0F
            ElseIf frac < 3.0F Then
                nf = 2.0F
            ElseIf frac < 7.0F Then
                nf = 5.0F
            Else
                nf = 10.0F
            End If
        Else
            If frac <= 1.0F Then
                nf = 1.0F
            ElseIf frac <= 2.0F Then
                nf = 2.0F
            ElseIf frac <= 5.0F Then
                nf = 5.0F
            Else
                nf = 10.0F
            End If
        End If

        Return nf * CSng(Math.Pow(10, exp))
    End Function

    ''' <summary>
    ''' Returns a 'nice' number to display measured values, given that x is 'nice' if:
    ''' x is a power of 10 OR
    ''' x is twice a power of 10 OR
    ''' x is five times a power of 10
    ''' </summary>
    ''' <param name="x">Any positive number</param>
    ''' <param name="round">
    ''' If this is true, rounds x to the nearest 'nice' number.
    ''' Otherwise, rounds x up to the next largest 'nice' number.
    ''' </param>
    ''' <returns>A rounded 'nice' number</returns>
    Public Overloads Shared Function nicenum(ByVal x As Double, Optional ByVal round As Boolean = False) As Double
        ' Zero, infinity and NaN give 1, since Log10 would produce no finite exponent. x is
        ' expected to be positive.
        If x = 0 OrElse Double.IsInfinity(x) OrElse Double.IsNaN(x) Then
            Return 1.0
        End If

        ' exp = floor(log10 x), so frac lies in [1, 10). For example, x = 37 gives exp 1 and frac
        ' 3.7.
        Dim exp = CInt(Math.Floor(Math.Log10(x)))
        Dim frac = x / Math.Pow(10, exp)

        Dim nf As Double

        If round Then
            ' Nearest mode: 37 becomes 50 because 3.7 is below 7, and 25 becomes 20 because 2.5 is
            ' below 3.
            If frac < 1.5 Then
                nf = 1.0
            ElseIf frac < 3.0 Then
                nf = 2.0
            ElseIf frac < 7.0 Then
                nf = 5.0
            Else
                nf = 10.0
            End If
        Else
            ' Upward mode never goes below x. For example, 25 and 37 both become 50, and 80
            ' becomes 100.
            If frac <= 1.0 Then
                nf = 1.0
            ElseIf frac <= 2.0 Then
                nf = 2.0
            ElseIf frac <= 5.0 Then
                nf = 5.0
            Else
                nf = 10.0
            End If
        End If

        Return nf * Math.Pow(10, exp)
    End Function

    ''' <summary>
    ''' Replaces min and max values with values that are at least 1 ULP apart
    ''' in order to avoid "divided by zero" errors.
    ''' </summary>
    ''' <param name="minValue">A minimum value</param>
    ''' <param name="maxValue">A maximum value</param>
    Public Overloads Shared Sub EnsureMinimumSeparation(ByRef minValue As Single, ByRef maxValue As Single)
        ' Same rules as the Double overload below.
        If minValue >= maxValue OrElse (Math.Abs(minValue) > General.BIGLIMIT AndAlso Math.Abs(maxValue) > General.BIGLIMIT) Then
            If maxValue < SMALLLIMIT Then
                If minValue < General.BIGLIMIT Then
                    maxValue = CytaDex.MiscFunctions.NextFloat(minValue, Single.MaxValue)
                Else
                    minValue = 0.0F
                    maxValue = 0.001F
                End If
            Else
                maxValue = CytaDex.MiscFunctions.NextFloat(minValue, Single.MaxValue)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces min and max values with values that are at least 1 ULP apart
    ''' in order to avoid "divided by zero" errors.
    ''' </summary>
    ''' <param name="minValue">A minimum value</param>
    ''' <param name="maxValue">A maximum value</param>
    Public Overloads Shared Sub EnsureMinimumSeparation(ByRef minValue As Double, ByRef maxValue As Double)
        ' Acts only when the range is empty or inverted, or when both ends exceed BIGLIMIT in
        ' magnitude. Otherwise both values are left as given. Both arguments are ByRef and may be
        ' changed.
        If minValue >= maxValue OrElse (Math.Abs(minValue) > General.BIGLIMIT AndAlso Math.Abs(maxValue) > General.BIGLIMIT) Then
            If maxValue < SMALLLIMIT Then
                If minValue < General.BIGLIMIT Then
                    ' Keeps minValue and replaces maxValue with NextFloat(minValue, MaxValue).
                    maxValue = CytaDex.MiscFunctions.NextFloat(minValue, Double.MaxValue)
                Else
                    ' When maxValue is below SMALLLIMIT and minValue is at or above BIGLIMIT, both
                    ' are replaced by the fixed range 0 to 0.001.
                    minValue = 0.0
                    maxValue = 0.001
                End If
            Else
                maxValue = CytaDex.MiscFunctions.NextFloat(minValue, Double.MaxValue)
            End If
        End If
    End Sub

#Region "meshing"

    ''' <summary>
    ''' Splits a flat triangle list, three vertices per triangle, into nodes and one index per input
    ''' vertex. If triangles is Nothing, both outputs are Nothing.
    ''' </summary>
    Public Shared Sub GetMeshNodesAndIndexes(ByVal triangles As IList(Of Vector3d), ByRef nodes As Polygon3d, ByRef indexes As List(Of Integer), Optional tolerance As Double = 0.000000001)
        If triangles Is Nothing Then
            nodes = Nothing
            indexes = Nothing
            Return
        End If

        Dim bb As New BoundingBox3d(triangles)
        bb.EnsureMinimumSeparation()

        Using meshBuilder = New CytaDex.IndexedMeshBuilder(triangles.Count \ 3, bb.MinX, bb.MaxX, bb.MinY, bb.MaxY, bb.MinZ, bb.MaxZ)
            For Each t In triangles
                meshBuilder.AddVertex(t.X, t.Y, t.Z, tolerance)
            Next
            indexes = meshBuilder.Indices
            nodes = New Polygon3d(meshBuilder.Vertices.Count \ 3)
            ' Vertices is flat x, y, z, so each node takes three entries.
            For i As Integer = 0 To meshBuilder.Vertices.Count - 1 Step 3
                nodes.Add(New Vector3d(meshBuilder.Vertices(i), meshBuilder.Vertices(i + 1), meshBuilder.Vertices(i + 2)))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Return a list of indexes that map each point to a unique point
    ''' from the point list. Additionally, it returns the list of unique
    ''' points.
    ''' </summary>
    ''' <param name="points"></param>
    ''' <param name="tolerance"></param>
    ''' <returns></returns>
    <Obsolete("Use GetMeshNodesAndIndexes instead.")>
    Public Shared Function MakeIndexedPoints(ByVal points As IList(Of Vec2), ByVal tolerance As Double) As (nodes As List(Of Vec2), indexes As List(Of Integer), index As CytaDex.IntegerKDTree2D)
        ' A point reuses the index of its nearest earlier node only if it is strictly closer than
        ' tolerance. Otherwise it becomes a new node. Nodes keep the position of the first point
        ' seen, so the result depends on input order. indexes has one entry per input point, and
        ' the returned tree is keyed by node index.
        Dim nodes As New List(Of Vec2)()
        Dim indexes As New List(Of Integer)()
        Dim index As New CytaDex.IntegerKDTree2D()
        Dim pos As New Vec2()
        Dim posIndex As Integer = 0
        For i As Integer = 0 To points.Count - 1
            Dim p = points(i)
            If index.FindNearest(p.X, p.Y, pos.X, pos.Y, posIndex) AndAlso pos.DistanceTo(p) < tolerance Then
                indexes.Add(posIndex)
            Else
                Dim newIndex As Integer = nodes.Count
                index.InsertNode(p.X, p.Y, newIndex)
                indexes.Add(newIndex)
                nodes.Add(p)
            End If
        Next

        Return (nodes, indexes, index)
    End Function

    ''' <summary>
    ''' Same as the 2D overload, with Z included.
    ''' </summary>
    Public Shared Function MakeIndexedPoints(ByVal points As IList(Of Vec3), ByVal tolerance As Double) As (nodes As List(Of Vec3), indexes As List(Of Integer), index As CytaDex.IntegerKDTree3D)
        Dim nodes As New List(Of Vec3)()
        Dim indexes As New List(Of Integer)()
        Dim index As New CytaDex.IntegerKDTree3D()
        Dim pos As New Vec3()
        Dim posIndex As Integer = 0
        For i As Integer = 0 To points.Count - 1
            Dim p = points(i)
            If index.FindNearest(p.X, p.Y, p.Z, pos.X, pos.Y, pos.Z, posIndex) AndAlso pos.DistanceTo(p) < tolerance Then
                indexes.Add(posIndex)
            Else
                Dim newIndex As Integer = nodes.Count
                index.InsertNode(p.X, p.Y, p.Z, newIndex)
                indexes.Add(newIndex)
                nodes.Add(p)
            End If
        Next

        Return (nodes, indexes, index)
    End Function

    ''' <summary>
    ''' Checks the triple that starts at index in a flat index list of meshCount entries, mapped
    ''' through map. Entries outside map count as missing.
    ''' </summary>
    Private Shared Function IsTriangleValid(meshCount As Integer, map As List(Of Integer), index As Integer) As Boolean
        If index + 1 >= meshCount Then
            Return False
        End If

        Dim isValid1 As Boolean
        If index < 0 OrElse index >= map.Count Then
            isValid1 = False
        Else
            isValid1 = True
        End If

        Dim index1 As Integer = -1
        If isValid1 Then
            index1 = map(index)
        End If

        Dim isValid2 As Boolean
        If index + 1 < 0 OrElse index + 1 >= map.Count Then
            isValid2 = False
        Else
            isValid2 = True
        End If

        Dim index2 As Integer = -1
        If isValid2 Then
            index2 = map(index + 1)
        End If

        ' Only two entries remain at the end of the list. They are valid when both exist and map
        ' to different nodes.
        If index + 2 >= meshCount Then
            If isValid1 AndAlso isValid2 Then
                If index1 = index2 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End If

        Dim isValid3 As Boolean
        If index + 2 < 0 OrElse index + 2 >= map.Count Then
            isValid3 = False
        Else
            isValid3 = True
        End If

        Dim index3 As Integer = -1
        If isValid3 Then
            index3 = map(index + 2)
        End If

        Dim validCount As Integer = 0
        If isValid1 Then
            validCount += 1
        End If

        If isValid2 Then
            validCount += 1
        End If

        If isValid3 Then
            validCount += 1
        End If

        ' Fewer than two present entries is invalid, and two present entries must differ. With all
        ' three present, only all-equal is rejected, so a triangle with two equal nodes still
        ' passes.
        If validCount < 2 Then
            Return False
        ElseIf validCount = 2 Then
            If Not (isValid1) AndAlso index2 = index3 Then
                Return False
            ElseIf Not (isValid2) AndAlso index1 = index3 Then
                Return False
            ElseIf Not (isValid3) AndAlso index1 = index2 Then
                Return False
            End If
        ElseIf index1 = index2 AndAlso index1 = index3 AndAlso index2 = index3 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns edge endpoint pairs flattened in the order (1,2), (1,3), (2,3). Edges with a missing
    ''' or repeated node are skipped, so the array has 0, 2, 4 or 6 entries.
    ''' </summary>
    Private Shared Function GetTriangleNodes(meshCount As Integer, map As List(Of Integer), index As Integer) As Integer()
        Dim index1 As Integer = index
        Dim index2 As Integer = index + 1
        Dim index3 As Integer = -1
        If index + 2 < meshCount Then
            index3 = index + 2
        End If

        Dim node1 As Integer = -1
        If index1 >= 0 AndAlso index1 < map.Count Then
            node1 = map(index1)
        End If

        Dim node2 As Integer = -1
        If index2 >= 0 AndAlso index2 < map.Count Then
            node2 = map(index2)
        End If

        Dim node3 As Integer = -1
        If index3 >= 0 AndAlso index3 < map.Count Then
            node3 = map(index3)
        End If

        Dim l As New List(Of Integer)()
        If node1 >= 0 AndAlso node2 >= 0 AndAlso node1 <> node2 Then
            l.Add(node1)
            l.Add(node2)
        End If

        If node1 >= 0 AndAlso node3 >= 0 AndAlso node1 <> node3 Then
            l.Add(node1)
            l.Add(node3)
        End If

        If node2 >= 0 AndAlso node3 >= 0 AndAlso node2 <> node3 Then
            l.Add(node2)
            l.Add(node3)
        End If

        Return l.ToArray()
    End Function

    ''' <summary>
    ''' The inverse of indexing: one output vertex per index, so a node shared by several triangles
    ''' appears several times. Nothing in either argument returns Nothing.
    ''' </summary>
    Public Shared Function GetMeshFromNodesAndIndexes(ByVal nodes As Polygon3d, ByVal indexes As List(Of Integer)) As Polygon3d
        If nodes Is Nothing OrElse indexes Is Nothing Then
            Return Nothing
        End If

        Dim mesh As New Polygon3d()
        mesh.Capacity = indexes.Count
        For Each i In indexes
            mesh.Add(New Vector3d(nodes(i)))
        Next
        Return mesh
    End Function

    Public Shared Function GetMeshFromNodesAndIndexes(ByVal nodes As Polygon2d, ByVal indexes As List(Of Integer)) As Polygon2d
        If nodes Is Nothing OrElse indexes Is Nothing Then
            Return Nothing
        End If

        Dim mesh As New Polygon2d()
        mesh.Capacity = indexes.Count
        For Each i In indexes
            mesh.Add(New Vector2d(nodes(i)))
        Next
        Return mesh
    End Function

    Public Shared Function ConvertGridtoMesh(referenceSurface As SYMENIAEntities.GeometryNode) As SYMENIAEntities.GeometryNode
        Dim resultSurface = New SYMENIAEntities.GeometryNode(referenceSurface.Key, referenceSurface.Name, SYMENIAEntities.GeometryNode.GEOMETRY_DATA_TYPE.MESH, referenceSurface.GridCurrentAsPolygon)
        resultSurface.Mesh = New List(Of Integer)
        Dim RowSize As Integer = referenceSurface.GridXCurrent.Count()
        Dim ColumnSize As Integer = referenceSurface.GridYCurrent.Count()

        ' Node (i, j) has index i * ColumnSize + j, so the grid polygon must list Y fastest. Each
        ' cell becomes two triangles sharing the diagonal from (i+1, j) to (i, j+1), both with the
        ' same winding. With ColumnSize 3, cell (0, 0) gives 0, 3, 1 and 4, 1, 3. Fewer than two
        ' grid lines in either direction gives an empty mesh.
        For i As Integer = 0 To RowSize - 2
            For j As Integer = 0 To ColumnSize - 2
                resultSurface.Mesh.Add(i * ColumnSize + j)
                resultSurface.Mesh.Add((i + 1) * ColumnSize + j)
                resultSurface.Mesh.Add((i) * ColumnSize + j + 1)

                resultSurface.Mesh.Add((i + 1) * ColumnSize + j + 1)
                resultSurface.Mesh.Add((i) * ColumnSize + j + 1)
                resultSurface.Mesh.Add((i + 1) * ColumnSize + j)
            Next
        Next

        Return resultSurface
    End Function
    Public Shared Function RemoveDuplicateElementsFromListOFMeshes(ByVal dataSource As SVSFEModels.SYMENIADataSource, ByVal meshes As List(Of SYMENIA.CalroTec.Geometry.Mesh)) As List(Of SYMENIA.CalroTec.Geometry.Mesh)

        Dim lstMeshes = meshes
        Dim allMesns As New List(Of SYMENIAEntities.GeometryNode)
        Dim lstMeshesConverted As List(Of SYMENIA.CalroTec.Geometry.Mesh) = New List(Of SYMENIA.CalroTec.Geometry.Mesh)
        Dim pointMap As New SortedDictionary(Of String, List(Of Integer))
        Dim pointMapIndex As New SortedDictionary(Of String, Integer)
        Dim allPoints As New List(Of SYMENIA.CalroTec.Geometry.Polygon3d)

        ' allPoints and allMesns get one slot per mesh before any task starts. Each task then
        ' writes only its own slot, and the shared lists are never resized concurrently.
        For index = 0 To lstMeshes.Count() - 1
            allPoints.Add(New Polygon3d())

            Dim pts As New Polygon3d(lstMeshes(index).Points.P)
            Dim inds As List(Of Integer) = New List(Of Integer)()
            Dim meshSubDiv As New SYMENIAEntities.GeometryNode(dataSource.GetUniqueIndexID(), "m" & index.ToString(), pts, inds)

            allMesns.Add(meshSubDiv)
            allMesns(index).Mesh = New List(Of Integer)

        Next

        Dim pointIndexer As New KeyIndexer(Of Integer)(
        Function(index1 As Integer, index2 As Integer) As Boolean

            Return allPoints(index1).Equals(allPoints(index2))
        End Function
            )
        Dim tasks As New List(Of System.Threading.Tasks.Task)
        For meshindex As Integer = 0 To lstMeshes.Count() - 1
            ' Copies the loop variable so each task keeps its own mesh index.
            Dim index = meshindex
            tasks.Add(System.Threading.Tasks.Task.Factory.StartNew(
                Sub()

                    ' Reads six points per step, so each mesh is expected to have a multiple of
                    ' six points.
                    For pointIndex As Integer = 0 To lstMeshes(index).Points.P.Count() - 1 Step 6

                        Dim ptCurr1 As SYMENIA.CalroTec.Geometry.Vec3 = lstMeshes(index).Points(pointIndex + 0)
                        Dim ptCurr2 As SYMENIA.CalroTec.Geometry.Vec3 = lstMeshes(index).Points(pointIndex + 1)
                        Dim ptCurr3 As SYMENIA.CalroTec.Geometry.Vec3 = lstMeshes(index).Points(pointIndex + 2)
                        Dim ptCurr4 As SYMENIA.CalroTec.Geometry.Vec3 = lstMeshes(index).Points(pointIndex + 3)
                        Dim ptCurr5 As SYMENIA.CalroTec.Geometry.Vec3 = lstMeshes(index).Points(pointIndex + 4)
                        Dim ptCurr6 As SYMENIA.CalroTec.Geometry.Vec3 = lstMeshes(index).Points(pointIndex + 5)
                        Dim worldPt As New Vector3d(ptCurr1.X, ptCurr1.Y, ptCurr1.Z)

                        allPoints(index).Add(worldPt)
                        worldPt = New Vector3d(ptCurr2.X, ptCurr2.Y, ptCurr2.Z)
                        allPoints(index).Add(worldPt)
                        worldPt = New Vector3d(ptCurr3.X, ptCurr3.Y, ptCurr3.Z)
                        allPoints(index).Add(worldPt)
                        worldPt = New Vector3d(ptCurr4.X, ptCurr4.Y, ptCurr4.Z)
                        allPoints(index).Add(worldPt)
                        worldPt = New Vector3d(ptCurr5.X, ptCurr5.Y, ptCurr5.Z)
                        allPoints(index).Add(worldPt)
                        worldPt = New Vector3d(ptCurr6.X, ptCurr6.Y, ptCurr6.Z)
                        allPoints(index).Add(worldPt)
                    Next
                End Sub))
        Next
        ' All point lists must be complete before the second stage starts. A failing task makes
        ' WaitAll throw an AggregateException.
        System.Threading.Tasks.Task.WaitAll(tasks.ToArray())
        Dim pointIndexer2 As New KeyIndexer(Of Integer)(
        Function(index1 As Integer, index2 As Integer) As Boolean
            Return allMesns(index1).Equals(allMesns(index2))
        End Function
            )

        tasks = New List(Of System.Threading.Tasks.Task)
        For meshindex As Integer = 0 To lstMeshes.Count() - 1
            Dim index = meshindex
            tasks.Add(System.Threading.Tasks.Task.Factory.StartNew(
                Sub()
                    ' One pass per three points, so each mesh's index list gets three vertex
                    ' indices per triangle. Each task writes only allMesns(index).Mesh.
                    For pointIndex As Integer = 0 To lstMeshes(index).Points.P.Count() - 1 Step 3

                        Dim ptCurr1 As SYMENIA.CalroTec.Geometry.Vec3 = lstMeshes(index).Points(pointIndex)
                        Dim ptCurr2 As SYMENIA.CalroTec.Geometry.Vec3 = lstMeshes(index).Points(pointIndex + 1)
                        Dim ptCurr3 As SYMENIA.CalroTec.Geometry.Vec3 = lstMeshes(index).Points(pointIndex + 2)
                        Dim worldPt As New Vector3d(ptCurr1.X, ptCurr1.Y, ptCurr1.Z)

                        allMesns(index).Mesh.Add(pointIndex)
                        allMesns(index).Mesh.Add(pointIndex + 1)
                        allMesns(index).Mesh.Add(pointIndex + 2)
                    Next

                End Sub))
        Next
        ' The merge below runs sequentially and needs every index list filled.
        System.Threading.Tasks.Task.WaitAll(tasks.ToArray())

        For Each meshSubDiv In allMesns
            ' The geometry cache is rebuilt after the index list is filled and before the merge
            ' reads the node.
            meshSubDiv.RebuildGeometryCache()
            Dim mergeMesh As New MergeAndSimplifyMesh(meshSubDiv)
            Dim newMesh = mergeMesh.Execute(0.000000000001, False)

            ' The result is indexed: Points holds the merged vertices and Inds the merged index
            ' list. Output meshes keep the input order.
            Dim newMeshGrouped As New SYMENIA.CalroTec.Geometry.Mesh With {.Points = New SYMENIA.CalroTec.Geometry.Points3(newMesh.Points.Count), .Inds = New CalroTec.Geometry.Indices(newMesh.Mesh), .indexed = True}
            For pointIndex As Integer = 0 To newMesh.Points.Count() - 1
                Dim worldPt As New SYMENIA.CalroTec.Geometry.Vec3(newMesh.Points(pointIndex).X, newMesh.Points(pointIndex).Y, newMesh.Points(pointIndex).Z)
                newMeshGrouped.Points(pointIndex) = worldPt
            Next
            lstMeshesConverted.Add(newMeshGrouped)

        Next
        Return lstMeshesConverted
    End Function
    Public Shared Function GetArcSegmentPoints(ByVal startPoint As Vector3d, ByVal endPoint As Vector3d, ByVal pointOnCircle As Vector3d, Optional ByVal numSegments As Integer = 40) As Polygon3d
        Dim points As New Polygon3d

        Dim startDir As Vector3d = (pointOnCircle - startPoint).Normalize()
        Dim endDir As Vector3d = (pointOnCircle - endPoint).Normalize()
        Dim planeNorm As Vector3d = startDir.Cross(endDir)

        ' The cross product of two unit chord directions has length equal to the sine of the angle
        ' between them, so 0.003 treats chords within about 0.17 degrees of each other as
        ' collinear. In that case only the three input points are returned, not numSegments + 1.
        If startDir.Length() < 0.001 OrElse endDir.Length() < 0.001 OrElse planeNorm.Length() < 0.003 Then
            ' almost parallel - assume line segment
            points.Add(startPoint)
            points.Add(pointOnCircle)
            points.Add(endPoint)
            Return points
        End If

        Dim startMid As Vector3d = (startPoint + pointOnCircle) / 2
        Dim endMid As Vector3d = (endPoint + pointOnCircle) / 2
        ' Solves for the circle centre c from three plane equations. startDir·c =
        ' startDir·startMid and endDir·c = endDir·endMid put c on the perpendicular bisector plane
        ' of each chord. planeNorm·c = planeNorm·pointOnCircle keeps c in the plane of the three
        ' points.
        Dim projMatrix As New Matrix3d(startDir.X, startDir.Y, startDir.Z, endDir.X, endDir.Y, endDir.Z, planeNorm.X, planeNorm.Y, planeNorm.Z)
        Dim rhsVec As New Vector3d(startDir.Dot(startMid), endDir.Dot(endMid), planeNorm.Dot(pointOnCircle))

        Dim center As Vector3d = projMatrix.Inverse * rhsVec

        ' find rotation that transforms startPoint -> (1,0,0)
        Dim quatStart As Vector4d = Vector4d.QuaternionFromTwoVectors(New Vector3d(1, 0, 0), startPoint - center)
        Dim startMatrix As New Matrix3d()
        startMatrix.SetRotationFromQuaternion(quatStart)

        ' rotate endPoint about x-axis to put
        '  new endPoint and pointOnTheCircle both on the xy-plane
        Dim endNew As Vector3d = startMatrix * (endPoint - center)
        ' This is the angle about the x-axis that brings the end point into the xy-plane. If the
        ' end point lands on the x-axis after the first rotation, Y and Z are both zero and the
        ' angle is NaN.
        Dim angle As Double = Math.Asin(endNew.Z / Math.Sqrt(endNew.Y * endNew.Y + endNew.Z * endNew.Z))
        Dim quatEnd As New Vector4d(New Vector3d(1, 0, 0), angle)
        Dim endMatrix As New Matrix3d()
        endMatrix.SetRotationFromQuaternion(quatEnd)
        Dim endCheck As Vector3d = endMatrix * endNew
        ' Only checked in debug builds.
        Debug.Assert(Math.Abs(endCheck.Z) < 0.00001)
        Dim circleCheck As Vector3d = endMatrix * startMatrix * (pointOnCircle - center)
        Dim middleAngle As Double = Math.Atan2(circleCheck.Y, circleCheck.X)
        Dim endAngle As Double = Math.Atan2(endCheck.Y, endCheck.X)

        Const TWO_PI As Double = 2 * Math.PI
        ' Both angles are converted to turns, so they lie in [-0.5, 0.5]. The end angle is then
        ' shifted by one full turn when needed, so that sweeping from 0 to endAngle passes the
        ' middle point. Example: endAngle -0.25 and middleAngle 0.1 give endAngle 0.75, a
        ' counterclockwise sweep through 0.1.
        middleAngle /= TWO_PI
        endAngle /= TWO_PI
        If endAngle < 0 Then
            If middleAngle < endAngle OrElse middleAngle > 0 Then
                endAngle += 1
            End If
        Else
            If middleAngle > endAngle OrElse middleAngle < 0 Then
                endAngle -= 1
            End If
        End If

        Dim radius As Double = (startPoint - center).Length()
        Dim rotMatrixInv As Matrix3d = (endMatrix * startMatrix).Inverse

        ' Produces numSegments + 1 points with both ends included. numSegments must be positive,
        ' since zero makes every angle 0/0 = NaN.
        For idx As Integer = 0 To numSegments
            points.Add(center + rotMatrixInv * radius * New Vector3d(Math.Cos(TWO_PI * endAngle * idx / numSegments), Math.Sin(TWO_PI * endAngle * idx / numSegments), 0))
        Next

        ' The ends are set from the inputs so the arc starts and ends exactly at the given points,
        ' not at values that went through the rotations and the inverse.
        points(0).MemberCopy(startPoint)
        points(numSegments).MemberCopy(endPoint)

        Return points
    End Function
    ''' <summary>
    ''' Fills NaN cells in repeated passes. Each pass reads only the previous grid and writes a new
    ''' one, so a value spreads one cell per pass. Along one row, [NaN, NaN, 5] becomes [NaN, 5, 5]
    ''' and then [5, 5, 5]. The caller's grid array is read but not written.
    ''' </summary>
    Public Shared Function ExtrapolateNaNs(ByVal grid(,) As Double, ByVal maxValues(,) As Double, allNaNValue As Double) As Double(,)
        Dim maxX = grid.GetUpperBound(0)
        Dim maxY = grid.GetUpperBound(1)
        Dim haveNaN As Boolean
        Do
            haveNaN = False
            Dim allNaN = True
            Dim newGrid(maxX, maxY) As Double
            For i = 0 To maxX
                For j = 0 To maxY
                    If Double.IsNaN(grid(i, j)) Then
                        ' Neighbours are tried in a fixed order: i-1, i+1, j-1, j+1. The first one
                        ' that is not NaN supplies the value.
                        If i > 0 AndAlso Not Double.IsNaN(grid(i - 1, j)) Then
                            ' Where maxValues is given and its cell is not NaN, the copied value
                            ' is capped at that cell. maxValues must have the same bounds as grid.
                            If maxValues IsNot Nothing AndAlso Not Double.IsNaN(maxValues(i, j)) Then
                                newGrid(i, j) = Math.Min(grid(i - 1, j), maxValues(i, j))
                            Else
                                newGrid(i, j) = grid(i - 1, j)
                            End If
                        ElseIf i < maxX AndAlso Not Double.IsNaN(grid(i + 1, j)) Then
                            If maxValues IsNot Nothing AndAlso Not Double.IsNaN(maxValues(i, j)) Then
                                newGrid(i, j) = Math.Min(grid(i + 1, j), maxValues(i, j))
                            Else
                                newGrid(i, j) = grid(i + 1, j)
                            End If
                        ElseIf j > 0 AndAlso Not Double.IsNaN(grid(i, j - 1)) Then
                            If maxValues IsNot Nothing AndAlso Not Double.IsNaN(maxValues(i, j)) Then
                                newGrid(i, j) = Math.Min(grid(i, j - 1), maxValues(i, j))
                            Else
                                newGrid(i, j) = grid(i, j - 1)
                            End If
                        ElseIf j < maxY AndAlso Not Double.IsNaN(grid(i, j + 1)) Then
                            If maxValues IsNot Nothing AndAlso Not Double.IsNaN(maxValues(i, j)) Then
                                newGrid(i, j) = Math.Min(grid(i, j + 1), maxValues(i, j))
                            Else
                                newGrid(i, j) = grid(i, j + 1)
                            End If
                        Else
                            newGrid(i, j) = Double.NaN
                            haveNaN = True
                        End If
                    Else
                        newGrid(i, j) = grid(i, j)
                        allNaN = False
                    End If
                Next
            Next
            grid = newGrid

            ' A pass that found no non-NaN cell sets every cell to allNaNValue, since no neighbour
            ' could ever supply a value.
            If allNaN Then
                For i = 0 To maxX
                    For j = 0 To maxY
                        grid(i, j) = allNaNValue
                    Next
                Next
            End If
        Loop While haveNaN

        Return grid
    End Function

    ''' <summary>
    ''' Approximates a line segment in 2D by marking all grid cells that are partially covered with value=1 in the grid.
    ''' Grid order is grid(gridx,gridY).
    ''' If the line segment begins or ends on the left or bottom boundary of a cell, that cell also gets filled with value=1.
    ''' </summary>
    ''' <param name="seg"></param>
    ''' <param name="minPoint">bottom left corner of the grid</param>
    ''' <param name="gridSizeX">number of grid cells in x-direction </param>
    ''' <param name="gridSizeY"></param>
    ''' <param name="cellSize">size of a single grid cell</param>
    ''' <param name="grid"></param>
    ''' <param name="ensureComplete">mark additionally each cell that intersects with ending or beginning of the line segment</param>
    Public Shared Sub LineGridCrossings(ByVal seg As LineSegment2d, ByVal minPoint As Vector2d, ByVal gridSizeX As Integer,
                                        ByVal gridSizeY As Integer, ByVal cellSize As Vector2d, ByVal grid As List(Of Byte), Optional ByVal ensureComplete As Boolean = True)
        ' mark each grid or which lies inside a surface -/+ halfthickness
        If seg.StartPoint.X <> seg.EndPoint.X Then

            ' cell size in y per increment in x
            Dim start = seg.StartPoint
            Dim [end] = seg.EndPoint
            ' Ordering the ends by x keeps the walk going in increasing x.
            If start.X > [end].X Then start.SwapWith([end])
            Dim dydx As Double = ([end].Y - start.Y) / ([end].X - start.X)
            Dim dy As Double = cellSize.X * dydx

            Dim v1 = start - minPoint
            Dim v2 = [end] - minPoint

            Dim xstart = CInt(Math.Ceiling(v1.X / cellSize.X))
            Dim xstop = CInt(Math.Floor(v2.X / cellSize.X))
            Dim xgridstart As Double = xstart * cellSize.X
            ' This is y at the first grid line. Each later line adds dy.
            Dim ygridstart As Double = v1.Y + dydx * (xgridstart - v1.X)

            Dim y As Double = ygridstart
            For i As Integer = xstart To xstop
                Dim j As Integer = CInt(Math.Floor(y / cellSize.Y))
                ' Crossings outside the grid are skipped, so the segment may extend past the grid.
                If j >= 0 AndAlso j < gridSizeY AndAlso i >= 0 AndAlso i < gridSizeX Then
                    ' At each crossing, cell i lies right of the grid line and cell i-1 left of
                    ' it. In the example, cells 0, 1 and 2 are marked, covering both ends. Without
                    ' ensureComplete only cells 1 and 2 are marked.
                    If ensureComplete AndAlso i > 0 Then
                        grid(j * gridSizeX + i - 1) = CByte(1)
                    End If
                    ' grid is flat with index j * gridSizeX + i, x varying fastest. It must hold
                    ' at least gridSizeX * gridSizeY entries.
                    grid(j * gridSizeX + i) = CByte(1)
                End If
                y += dy
            Next i

        End If

        ' The same walk over horizontal grid lines, where j-1 is the cell below the crossing. A
        ' segment parallel to an axis runs only one of the two passes.
        If seg.StartPoint.Y <> seg.EndPoint.Y Then

            ' cell size in x per increment in y
            Dim start = seg.StartPoint
            Dim [end] = seg.EndPoint
            If start.Y > [end].Y Then start.SwapWith([end])
            Dim dxdy As Double = ([end].X - start.X) / ([end].Y - start.Y)
            Dim dx As Double = cellSize.Y * dxdy

            Dim v1 = start - minPoint
            Dim v2 = [end] - minPoint

            Dim ystart = CInt(Math.Ceiling(v1.Y / cellSize.Y))
            Dim ystop = CInt(Math.Floor(v2.Y / cellSize.Y))
            Dim ygridstart As Double = ystart * cellSize.Y
            Dim xgridstart As Double = v1.X + dxdy * (ygridstart - v1.Y)

            Dim x As Double = xgridstart
            For j As Integer = ystart To ystop
                Dim i As Integer = CInt(Math.Floor(x / cellSize.X))
                If i >= 0 AndAlso i < gridSizeX AndAlso j >= 0 AndAlso j < gridSizeY Then
                    If ensureComplete AndAlso j > 0 Then
                        grid((j - 1) * gridSizeX + i) = CByte(1)
                    End If
                    grid(j * gridSizeX + i) = CByte(1)
                End If
                x += dx
            Next j

        End If

    End Sub

#End Region

#End Region ' Public parts

End Class
End Namespace
