' Orders items so that each one follows the items declared before it, using Kahn's queue method.
' SetBefore and SetAfter record every edge in both nodes. Sort consumes those edges as it goes,
' and returns Nothing when edges remain, which means there is a cycle.
Namespace CalroTec.Algorithms
Public Class TopologicalSort(Of T)

    Public Class Node
        Public Before As HashSet(Of Node) = New HashSet(Of Node)
        Public After As HashSet(Of Node) = New HashSet(Of Node)
        Public Item As T
    End Class

    Private nodes As Dictionary(Of T, Node) = New Dictionary(Of T, Node)()

    Public Sub Add(item As T)
        EnsureNodeExists(item)
    End Sub

    ''' <summary>
    ''' Records that before must come earlier than item; e.g. SetBefore(B, A) makes Sort output A
    ''' ahead of B.
    ''' </summary>
    Public Sub SetBefore(item As T, before As T)
        Dim node As Node = EnsureNodeExists(item)
        Dim beforeNode As Node = EnsureNodeExists(before)
        node.Before.Add(beforeNode)
        beforeNode.After.Add(node)
    End Sub

    Public Sub SetAfter(item As T, after As T)
        Dim node As Node = EnsureNodeExists(item)
        Dim afterNode As Node = EnsureNodeExists(after)
        node.After.Add(afterNode)
        afterNode.Before.Add(node)
    End Sub

    Public Function Sort() As List(Of T)
        Dim sorted As List(Of T) = New List(Of T)()
        ' Seeds the queue with the nodes that have no predecessors, in dictionary enumeration
        ' order.
        Dim q = nodes.Values.Where(Function(node) node.Before.Count = 0)
        Dim toBeProcessed As Queue(Of Node) = New Queue(Of Node)(q.ToArray())
        While toBeProcessed.Any()
            Dim node As Node = toBeProcessed.Dequeue()
            sorted.Add(node.Item)
            ' Iterates over a copy, because node.After is emptied inside this loop.
            Dim [next] = node.After.ToList()
            While [next].Count > 0
                Dim afterNode As Node = [next].First()
                [next].Remove(afterNode)
                node.After.Remove(afterNode)
                afterNode.Before.Remove(node)
                ' A node is queued only once its last predecessor has been emitted.
                If afterNode.Before.Count = 0 Then
                    toBeProcessed.Enqueue(afterNode)
                End If
            End While
        End While

        ' Any leftover edge means a cycle. For example, if A is before B and B is before A,
        ' neither node is ever queued.
        For Each node In nodes.Values
            If node.After.Count > 0 OrElse node.Before.Count > 0 Then Return Nothing
        Next

        Return sorted
    End Function

    Private Function EnsureNodeExists(item As T) As Node
        Dim node As Node = Nothing
        If Not nodes.TryGetValue(item, node) Then
            node = New Node() With {
                .Item = item
            }
            nodes.Add(item, node)
        End If
        return node
    End Function
End Class
End Namespace
