Imports System.Runtime.InteropServices
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Extensions

Namespace CalroTec.Algorithms

    ''' <summary>
    ''' Keeps points closer than a tolerance as one point. Each stored point's position in _dedup
    ''' equals the index stored with it in the tree. That index is what Add, FindNearest and
    ''' FindWithinTolerance return.
    ''' </summary>
    Public Class DynamicPointIndexer2
        Implements IDisposable

#Region "Private Member Variables"
        Private _kd As New CytaDex.IntegerKDTree2D
        Private _tolSq As Double
        Private _dedup As New List(Of Vec2)
#End Region

#Region "Constructors"
        Public Sub New(ByVal tolerance As Double)
            ' Only the square is kept, so distances are compared without a square root. A negative
            ' tolerance behaves like its positive value, and zero merges only exact repeats.
            _tolSq = tolerance * tolerance
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Adds a point to the index and returns a 0-based index representing where the vector was added.
        ''' </summary>
        ''' <param name="point"></param>
        ''' <returns></returns>
        Public Function Add(ByVal point As Vec2, Optional ByRef added As Boolean = False) As Integer
            Dim x, y As Double
            Dim idx As Integer = -1
            Dim neighborExists As Boolean = _kd.FindNearest(point.X, point.Y, x, y, idx)
            ' A distance equal to the tolerance counts as a duplicate. With tolerance 5, a point
            ' offset by (3, 4) gives 9 + 16 = 25, which is not above 25, so the existing index is
            ' returned.
            If Not neighborExists OrElse
                (point.X - x).Squared + (point.Y - y).Squared > _tolSq Then
                ' This is read before the list grows, so the new point's index is its position in
                ' _dedup. The tree and the list must always grow together to stay in step.
                idx = _dedup.Count
                _kd.InsertNode(point.X, point.Y, idx)
                _dedup.Add(point)
                ' added is only ever set to True here, so a caller reusing a variable must reset
                ' it before the call.
                added = True
            End If
            ' For a duplicate, this is the index of the point already stored.
            Return idx
        End Function
        ''' <summary>
        ''' Adds a list of vectors to the indexer and returns an array of 0-based indexes
        ''' representing where the vectors were added.
        ''' </summary>
        ''' <param name="points"></param>
        ''' <returns></returns>
        Public Function AddRange(ByVal points As IEnumerable(Of Vec2)) As Integer()
            ' Count enumerates the sequence once and the loop enumerates it again, so the sequence
            ' must yield the same points both times. Empty input gives an empty array.
            Dim indexes(points.Count - 1) As Integer
            Dim cursor As Integer = 0
            For Each point In points
                ' Repeats within the input get the same index as their first occurrence.
                indexes(cursor) = Add(point)
                cursor += 1
            Next
            Return indexes
        End Function
        ''' <summary>
        ''' Finds the nearest neighbor in the indexer and returns a tuple containing the
        ''' vector and the vector index.
        ''' </summary>
        ''' <param name="point"></param>
        ''' <returns></returns>
        Public Function FindNearest(ByVal point As Vec2) As (vector As Vec2, index As Integer)
            Dim x, y As Double
            Dim idx As Integer = -1
            ' Vec2 is a structure, so on an empty index the returned vector is the default value.
            ' Callers must test the index for -1.
            If Not _kd.FindNearest(point.X, point.Y, x, y, idx) Then
                Return (Nothing, -1)
            End If
            Return (_dedup(idx), idx)
        End Function
        ''' <summary>
        ''' Returns a vector from the original input that is within tolerance of the
        ''' reference point. Returns nothing if no such vector exists within the indexer.
        ''' </summary>
        ''' <param name="point"></param>
        ''' <returns></returns>
        Public Function FindWithinTolerance(ByVal point As Vec2) As Vec2?
            Dim x, y As Double
            Dim idx As Integer = -1
            Dim neighborExists As Boolean = _kd.FindNearest(point.X, point.Y, x, y, idx)
            ' This is the same inclusive test as Add, so any point Add would merge is found here.
            If Not neighborExists OrElse
                (point.X - x).Squared + (point.Y - y).Squared > _tolSq Then
                Return Nothing
            End If
            Return _dedup(idx)
        End Function
        ''' <summary>
        ''' Returns the list of stored vectors within the indexer.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetDeduplicated() As List(Of Vec2)
            ' The live list is returned, not a copy. Changing it breaks the link between tree
            ' indexes and list positions.
            Return _dedup
        End Function
#End Region

#Region "Garbage Collection Calls"
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only the tree is disposed. The stored list is untouched and still readable through
            ' GetDeduplicated.
            _kd?.Dispose()
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' This class is a pseudo dynamic point inserter. It always relies on the 2D tolerance when inserting and searching for points,
    ''' but it stores both 3D and 2D points for later use.
    ''' This class uses a k-d tree index as a spatial database for indexing and searching.
    ''' </summary>
    Public Class DynamicPointIndexerPseudo3
        Implements IDisposable

#Region "Private Member Variables"
        ''' <summary>
        ''' The tree is 2D and indexes only X and Y. Points with equal XY but different Z merge, and
        ''' the first Z is kept.
        ''' </summary>
        Private _kd As New CytaDex.IntegerKDTree2D
        Private _tolSq As Double
        Private _dedup As New List(Of Vec3)
#End Region

#Region "Constructors"
        Public Sub New(ByVal tolerance As Double)
            _tolSq = tolerance * tolerance
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Adds a point to the index and returns a 0-based index representing where the vector was added.
        ''' </summary>
        ''' <param name="point"></param>
        ''' <returns></returns>
        Public Function Add(ByVal point As Vec3, Optional ByRef added As Boolean = False) As Integer
            Dim x, y As Double
            Dim idx As Integer = -1
            ' Z is ignored in both the search and the distance test.
            Dim neighborExists As Boolean = _kd.FindNearest(point.X, point.Y, x, y, idx)
            If Not neighborExists OrElse
                (point.X - x).Squared + (point.Y - y).Squared > _tolSq Then
                ' The new index is the list position; tree and list must grow together.
                idx = _dedup.Count
                _kd.InsertNode(point.X, point.Y, idx)
                _dedup.Add(point)
                added = True
            End If
            Return idx
        End Function
        ''' <summary>
        ''' Adds a list of vectors to the indexer and returns an array of 0-based indexes
        ''' representing where the vectors were added.
        ''' </summary>
        ''' <param name="points"></param>
        ''' <returns></returns>
        Public Function AddRange(ByVal points As IEnumerable(Of Vec3)) As Integer()
            Dim indexes(points.Count - 1) As Integer
            Dim cursor As Integer = 0
            For Each point In points
                indexes(cursor) = Add(point)
                cursor += 1
            Next
            Return indexes
        End Function
        ''' <summary>
        ''' Finds the nearest neighbor in the indexer and returns a tuple containing the
        ''' vector and the vector index.
        ''' </summary>
        ''' <param name="point"></param>
        ''' <returns></returns>
        Public Function FindNearest(ByVal point As Vec2) As (vector As Vec3, index As Integer)
            Dim x, y As Double
            Dim idx As Integer = -1
            If Not _kd.FindNearest(point.X, point.Y, x, y, idx) Then
                ' On an empty index the Vec3 is the default value, so test the index for -1.
                Return (Nothing, -1)
            End If
            Return (_dedup(idx), idx)
        End Function
        ''' <summary>
        ''' Returns a vector from the original input that is within tolerance of the
        ''' reference point. Returns nothing if no such vector exists within the indexer.
        ''' </summary>
        ''' <param name="point"></param>
        ''' <returns></returns>
        Public Function FindWithinTolerance(ByVal point As Vec2) As Vec3?
            Dim x, y As Double
            Dim idx As Integer = -1
            Dim neighborExists As Boolean = _kd.FindNearest(point.X, point.Y, x, y, idx)
            If Not neighborExists OrElse
                (point.X - x).Squared + (point.Y - y).Squared > _tolSq Then
                Return Nothing
            End If
            Return _dedup(idx)
        End Function
        ''' <summary>
        ''' Returns the list of stored vectors within the indexer.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetDeduplicated() As List(Of Vec3)
            ' The live list is returned; changing it desynchronises it from the tree indexes.
            Return _dedup
        End Function
#End Region

#Region "Garbage Collection Calls"
        Public Sub Dispose() Implements IDisposable.Dispose
            _kd?.Dispose()
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' This class is a dynamic point inserter that uses 3 values.
    ''' This class uses a k-d tree index as a spatial database for indexing and searching.
    ''' </summary>
    Public Class DynamicPointIndexer3
        Implements IDisposable

#Region "Private Member Variables"
        Private _kd As New CytaDex.IntegerKDTree3D
        Private _tolSq As Double
        Private _dedup As New List(Of Vec3)
#End Region

#Region "Constructors"
        Public Sub New(ByVal tolerance As Double)
            _tolSq = tolerance * tolerance
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Adds a point to the index and returns a 0-based index representing where the vector was added.
        ''' </summary>
        ''' <param name="point"></param>
        ''' <returns></returns>
        Public Function Add(ByVal point As Vec3, Optional ByRef added As Boolean = False) As Integer
            Dim x, y, z As Double
            Dim idx As Integer
            ' All three axes count. With tolerance 5, an offset of (0, 3, 4) is a duplicate, and
            ' (0, 3, 5) is not (34 > 25).
            Dim neighborExists As Boolean = _kd.FindNearest(point.X, point.Y, point.Z, x, y, z, idx)
            If Not neighborExists OrElse
                (point.X - x).Squared + (point.Y - y).Squared + (point.Z - z).Squared > _tolSq Then
                ' The new index is the list position; tree and list must grow together.
                idx = _dedup.Count
                _kd.InsertNode(point.X, point.Y, point.Z, idx)
                _dedup.Add(point)
                added = True
            End If
            Return idx
        End Function
        ''' <summary>
        ''' Adds a list of vectors to the indexer and returns an array of 0-based indexes
        ''' representing where the vectors were added.
        ''' </summary>
        ''' <param name="points"></param>
        ''' <returns></returns>
        Public Function AddRange(ByVal points As IEnumerable(Of Vec3)) As Integer()
            Dim indexes(points.Count - 1) As Integer
            Dim cursor As Integer = 0
            For Each point In points
                indexes(cursor) = Add(point)
                cursor += 1
            Next
            Return indexes
        End Function
        ''' <summary>
        ''' Finds the nearest neighbor in the indexer and returns a tuple containing the
        ''' vector and the vector index.
        ''' </summary>
        ''' <param name="point"></param>
        ''' <returns></returns>
        Public Function FindNearest(ByVal point As Vec3) As (vector As Vec3, index As Integer)
            Dim x, y, z As Double
            Dim idx As Integer
            If Not _kd.FindNearest(point.X, point.Y, point.Z, x, y, z, idx) Then
                ' The Vec3 here is the default value, so callers must test the index.
                Return (Nothing, -1)
            End If
            Return (_dedup(idx), idx)
        End Function
        ''' <summary>
        ''' Returns a vector from the original input that is within tolerance of the
        ''' reference point. Returns nothing if no such vector exists within the indexer.
        ''' </summary>
        ''' <param name="point"></param>
        ''' <returns></returns>
        Public Function FindWithinTolerance(ByVal point As Vec3) As Vec3?
            Dim x, y, z As Double
            Dim idx As Integer
            Dim neighborExists As Boolean = _kd.FindNearest(point.X, point.Y, point.Z, x, y, z, idx)
            If Not neighborExists OrElse
                (point.X - x).Squared + (point.Y - y).Squared + (point.Z - z).Squared > _tolSq Then
                Return Nothing
            End If
            Return _dedup(idx)
        End Function
        ''' <summary>
        ''' Returns the list of stored vectors within the indexer.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetDeduplicated() As List(Of Vec3)
            ' The live list is returned, not a copy.
            Return _dedup
        End Function
#End Region

#Region "IDisposable Support"
        Private disposedValue As Boolean

        Public Sub Dispose() Implements IDisposable.Dispose
            _kd?.Dispose()
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
