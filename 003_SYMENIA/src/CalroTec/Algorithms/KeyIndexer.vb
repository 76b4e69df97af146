Namespace CalroTec.Algorithms
''' <summary>
''' Gives each distinct key a running index, keys being matched by the equality function given.
''' LookupKey returns the index of the first key registered that equals the one passed, and
''' registers a new key under the next index. Safe to call from several threads.
''' </summary>
Public Class KeyIndexer(Of T)
    Private ReadOnly _equals As Func(Of T, T, Boolean)
    Private ReadOnly _keys As New List(Of T)

    Public Sub New(equals As Func(Of T, T, Boolean))
        _equals = equals
    End Sub

    Public Function LookupKey(key As T) As Integer
        SyncLock _keys
            For i As Integer = 0 To _keys.Count - 1
                If _equals(_keys(i), key) Then Return i
            Next
            _keys.Add(key)
            Return _keys.Count - 1
        End SyncLock
    End Function
End Class
End Namespace
