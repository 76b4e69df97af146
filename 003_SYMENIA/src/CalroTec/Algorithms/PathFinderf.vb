Namespace CalroTec.Algorithms
''' <summary>
''' Shortest path (Dijkstra) over a graph of 2D nodes joined by links; a link's length is the
''' straight distance between its two nodes. Used by PolygonLineSegmentsf to find faces.
''' </summary>
Public Class PathFinderf

    Public Class Node
        Public X As Single
        Public Y As Single
        Public links As New List(Of Node)

        Public Sub New(x As Single, y As Single)
            Me.X = x
            Me.Y = y
        End Sub

        Public Function indexOf(n As Node) As Integer
            Return links.IndexOf(n)
        End Function

        Public Function connectedTo(n As Node) As Boolean
            Return links.Contains(n)
        End Function

        Public Sub connectBoth(n As Node)
            If Not links.Contains(n) Then links.Add(n)
            If Not n.links.Contains(Me) Then n.links.Add(Me)
        End Sub

        Public Function DistanceTo(n As Node) As Double
            Return Math.Sqrt((n.X - X) * (n.X - X) + (n.Y - Y) * (n.Y - Y))
        End Function
    End Class

    Private ReadOnly _nodes As List(Of Node)

    Public Sub New(nodes As List(Of Node))
        _nodes = nodes
    End Sub

    ''' <summary>
    ''' Returns the nodes of the shortest path from start to goal, both included, or an empty list
    ''' when goal cannot be reached.
    ''' </summary>
    Public Function dijkstra(start As Node, goal As Node) As List(Of Node)
        Dim dist As New Dictionary(Of Node, Double)
        Dim previous As New Dictionary(Of Node, Node)
        Dim open As New HashSet(Of Node)
        For Each n As Node In _nodes
            dist(n) = Double.PositiveInfinity
            open.Add(n)
        Next
        dist(start) = 0
        open.Add(start)
        Do While open.Count > 0
            Dim u As Node = Nothing
            For Each n As Node In open
                If u Is Nothing OrElse dist(n) < dist(u) Then u = n
            Next
            If Double.IsPositiveInfinity(dist(u)) OrElse u Is goal Then Exit Do
            open.Remove(u)
            For Each v As Node In u.links
                If Not dist.ContainsKey(v) Then
                    dist(v) = Double.PositiveInfinity
                    open.Add(v)
                End If
                Dim alt As Double = dist(u) + u.DistanceTo(v)
                If alt < dist(v) Then
                    dist(v) = alt
                    previous(v) = u
                End If
            Next
        Loop
        Dim path As New List(Of Node)
        If Not dist.ContainsKey(goal) OrElse Double.IsPositiveInfinity(dist(goal)) Then Return path
        Dim c As Node = goal
        path.Add(c)
        Do While previous.ContainsKey(c)
            c = previous(c)
            path.Insert(0, c)
        Loop
        Return path
    End Function
End Class
End Namespace
