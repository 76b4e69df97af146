' Stand-in for the Clipper 6 engine (ClipperLib, with use_xyz) whose enums are in ClipperAlgorithms.vb:
' the members the callers use, handing the clipping itself on to the Clipper2 package (Clipper2Lib).
' Clipper2 carries no Z, so Z is carried here: an output vertex at the position of an input vertex takes
' that vertex's Z; a new vertex (an edge crossing) gets its Z from ZFillFunction, or 0 without one.
Namespace CalroTec.Algorithms.Clipper

    ''' <summary>
    ''' Integer point whose Z travels with it through clipping, read from _z or filled in by FillZ.
    ''' </summary>
    Public Structure IntPoint
        Public X As Long
        Public Y As Long
        Public Z As Long

        Public Sub New(x As Long, y As Long)
            Me.X = x
            Me.Y = y
        End Sub
        Public Sub New(x As Long, y As Long, z As Long)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
        ''' <summary>
        ''' CLng rounds to the nearest integer and sends halves to the even neighbour, so 2.5
        ''' becomes 2 and 3.5 becomes 4.
        ''' </summary>
        Public Sub New(x As Double, y As Double)
            Me.X = CLng(x)
            Me.Y = CLng(y)
        End Sub
        Public Sub New(x As Double, y As Double, z As Long)
            Me.X = CLng(x)
            Me.Y = CLng(y)
            Me.Z = z
        End Sub

        ' As in Clipper 6, points are equal when X and Y are; Z plays no part.
        Public Shared Operator =(a As IntPoint, b As IntPoint) As Boolean
            Return a.X = b.X AndAlso a.Y = b.Y
        End Operator
        Public Shared Operator <>(a As IntPoint, b As IntPoint) As Boolean
            Return Not a = b
        End Operator
        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is IntPoint AndAlso DirectCast(obj, IntPoint) = Me
        End Function
        ''' <summary>
        ''' The hash is built from X and Y only, so points that are equal by the operator above also
        ''' hash the same.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return (X Xor (Y << 7)).GetHashCode()
        End Function
    End Structure

    ''' <summary>
    ''' Receives the two input edges that meet at a new vertex. The callback sets pt.Z through the
    ''' ByRef argument.
    ''' </summary>
    Public Delegate Sub ZFillCallback(bot1 As IntPoint, top1 As IntPoint, bot2 As IntPoint, top2 As IntPoint, ByRef pt As IntPoint)

    Public Class PolyNode
        Private ReadOnly _childs As New List(Of PolyNode)

        Public Property Contour As New List(Of IntPoint)
        Public Property Parent As PolyNode
        Public Property IsOpen As Boolean

        Public ReadOnly Property Childs As List(Of PolyNode)
            Get
                Return _childs
            End Get
        End Property

        Public ReadOnly Property ChildCount As Integer
            Get
                Return _childs.Count
            End Get
        End Property

        ''' <summary>
        ''' Outlines sit at even depths below the tree root, holes at odd depths.
        ''' </summary>
        Public ReadOnly Property IsHole As Boolean
            Get
                ' The root has no parent, so the loop does not run and it counts as a hole. Each
                ' ancestor flips the result: a child of the root is an outline, and a grandchild
                ' is a hole.
                Dim result As Boolean = True
                Dim node As PolyNode = Parent
                While node IsNot Nothing
                    result = Not result
                    node = node.Parent
                End While
                Return result
            End Get
        End Property

        Friend Sub AddChild(child As PolyNode)
            child.Parent = Me
            _childs.Add(child)
        End Sub
    End Class

    Public Class PolyTree
        Inherits PolyNode

        ''' <summary>
        ''' Counts every node under the root at all depths, including the open paths that Execute
        ''' adds as children of the root.
        ''' </summary>
        Public ReadOnly Property Total As Integer
            Get
                Dim count As Integer = 0
                Dim stack As New Stack(Of PolyNode)(Childs)
                While stack.Count > 0
                    Dim n As PolyNode = stack.Pop()
                    count += 1
                    For Each c As PolyNode In n.Childs
                        stack.Push(c)
                    Next
                End While
                Return count
            End Get
        End Property

        ''' <summary>
        ''' Removes only the children; the root's own Contour stays as it is.
        ''' </summary>
        Public Sub Clear()
            Childs.Clear()
        End Sub
    End Class

    Public Class Clipper
        Public Const ioReverseSolution As Integer = 1
        Public Const ioStrictlySimple As Integer = 2
        Public Const ioPreserveCollinear As Integer = 4

        Public Property ZFillFunction As ZFillCallback

        ''' <summary>
        ''' The bit flags from the constants above, read when each engine is built.
        ''' </summary>
        Private ReadOnly _initOptions As Integer
        Private ReadOnly _subjects As New Clipper2Lib.Paths64
        Private ReadOnly _openSubjects As New Clipper2Lib.Paths64
        Private ReadOnly _clips As New Clipper2Lib.Paths64
        ''' <summary>
        ''' Z for each input (X, Y). When input vertices share a position, the first one added keeps
        ''' its Z.
        ''' </summary>
        Private ReadOnly _z As New Dictionary(Of KeyValuePair(Of Long, Long), Long)
        ''' <summary>
        ''' Every input edge as a pair of endpoints, including the closing edge of closed paths;
        ''' FillZ searches these.
        ''' </summary>
        Private ReadOnly _edges As New List(Of IntPoint())

        Public Sub New(Optional initOptions As Integer = 0)
            _initOptions = initOptions
        End Sub

        Public Function AddPath(pg As List(Of IntPoint), polyType As PolyType, closed As Boolean) As Boolean
            ' A closed path needs at least 3 points and an open path at least 2; anything shorter,
            ' or Nothing, is refused without being stored.
            If pg Is Nothing OrElse pg.Count < If(closed, 3, 2) Then Return False
            Dim path As New Clipper2Lib.Path64(pg.Count)
            For i As Integer = 0 To pg.Count - 1
                Dim ip As IntPoint = pg(i)
                path.Add(New Clipper2Lib.Point64(ip.X, ip.Y))
                Dim key As New KeyValuePair(Of Long, Long)(ip.X, ip.Y)
                If Not _z.ContainsKey(key) Then _z.Add(key, ip.Z)
                If i > 0 Then _edges.Add({pg(i - 1), ip})
            Next
            If closed Then _edges.Add({pg(pg.Count - 1), pg(0)})
            ' An open path is always stored as an open subject, whatever polyType says.
            If Not closed Then
                _openSubjects.Add(path)
            ElseIf polyType = PolyType.ptSubject Then
                _subjects.Add(path)
            Else
                _clips.Add(path)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Returns True if at least one path was accepted, and False for an empty list.
        ''' </summary>
        Public Function AddPaths(ppg As List(Of List(Of IntPoint)), polyType As PolyType, closed As Boolean) As Boolean
            Dim result As Boolean = False
            For Each pg As List(Of IntPoint) In ppg
                If AddPath(pg, polyType, closed) Then result = True
            Next
            Return result
        End Function

        Public Sub Clear()
            _subjects.Clear()
            _openSubjects.Clear()
            _clips.Clear()
            _z.Clear()
            _edges.Clear()
        End Sub

        Public Function Execute(clipType As ClipType, solution As List(Of List(Of IntPoint)), subjFillType As PolyFillType, clipFillType As PolyFillType) As Boolean
            Dim closed As New Clipper2Lib.Paths64
            Dim ok As Boolean = MakeEngine().Execute(ToClipType(clipType), ToFillRule(subjFillType), closed)
            ' The solution is cleared before the result is checked, so a failed run leaves it
            ' empty. This overload returns only closed output; open paths are dropped.
            solution.Clear()
            If Not ok Then Return False
            For Each p As Clipper2Lib.Path64 In closed
                solution.Add(ToIntPoints(p))
            Next
            Return True
        End Function

        Public Function Execute(clipType As ClipType, solution As List(Of List(Of IntPoint)), Optional fillType As PolyFillType = PolyFillType.pftEvenOdd) As Boolean
            ' With one fill type given, subjects and clips get the same rule; by default that rule
            ' is even-odd.
            Return Execute(clipType, solution, fillType, fillType)
        End Function

        Public Function Execute(clipType As ClipType, polytree As PolyTree, subjFillType As PolyFillType, clipFillType As PolyFillType) As Boolean
            Dim tree As New Clipper2Lib.PolyTree64
            Dim open As New Clipper2Lib.Paths64
            Dim ok As Boolean = MakeEngine().Execute(ToClipType(clipType), ToFillRule(subjFillType), tree, open)
            ' On failure the tree is left with no children.
            polytree.Clear()
            If Not ok Then Return False
            ' Open results do not belong to the nesting, so they are added flat under the root
            ' with IsOpen set.
            AddTreeChildren(polytree, tree)
            For Each p As Clipper2Lib.Path64 In open
                polytree.AddChild(New PolyNode With {.Contour = ToIntPoints(p), .IsOpen = True})
            Next
            Return True
        End Function

        Public Function Execute(clipType As ClipType, polytree As PolyTree, Optional fillType As PolyFillType = PolyFillType.pftEvenOdd) As Boolean
            Return Execute(clipType, polytree, fillType, fillType)
        End Function

        ''' <summary>
        ''' Clipper2 takes one fill rule for subjects and clips alike; the subjects' rule is used.
        ''' </summary>
        Private Function MakeEngine() As Clipper2Lib.Clipper64
            ' A new engine is built on every Execute from the stored paths, so the same input can
            ' be clipped again with a different operation.
            Dim engine As New Clipper2Lib.Clipper64()
            engine.PreserveCollinear = (_initOptions And ioPreserveCollinear) <> 0
            engine.ReverseSolution = (_initOptions And ioReverseSolution) <> 0
            If _subjects.Count > 0 Then engine.AddSubject(_subjects)
            If _openSubjects.Count > 0 Then engine.AddOpenSubject(_openSubjects)
            If _clips.Count > 0 Then engine.AddClip(_clips)
            Return engine
        End Function

        ''' <summary>
        ''' Copies the Clipper2 tree depth-first, so every node keeps its parent and the IsHole
        ''' parity still holds.
        ''' </summary>
        Private Sub AddTreeChildren(node As PolyNode, source As Clipper2Lib.PolyPath64)
            For i As Integer = 0 To source.Count - 1
                Dim child As Clipper2Lib.PolyPath64 = source.Child(i)
                Dim n As New PolyNode With {.Contour = ToIntPoints(child.Polygon)}
                node.AddChild(n)
                AddTreeChildren(n, child)
            Next
        End Sub

        Private Function ToIntPoints(path As Clipper2Lib.Path64) As List(Of IntPoint)
            Dim result As New List(Of IntPoint)(path.Count)
            For Each p As Clipper2Lib.Point64 In path
                Dim ip As New IntPoint(p.X, p.Y)
                ' TryGetValue writes straight into ip.Z. A position with no input vertex is a new
                ' vertex, and FillZ handles it.
                If Not _z.TryGetValue(New KeyValuePair(Of Long, Long)(p.X, p.Y), ip.Z) Then FillZ(ip)
                result.Add(ip)
            Next
            Return result
        End Function

        ''' <summary>
        ''' A new vertex lies where two input edges cross: those two edges are handed to ZFillFunction.
        ''' </summary>
        Private Sub FillZ(ByRef ip As IntPoint)
            ' Without a callback, Z stays 0.
            If ZFillFunction Is Nothing Then Return
            Dim found As New List(Of IntPoint())
            For Each e As IntPoint() In _edges
                ' Output vertices are rounded to integers, so an edge counts as passing through
                ' the point when the squared distance is 2 or less, about 1.41 units. The first
                ' two such edges in input order are used.
                If DistanceSqToEdge(ip, e(0), e(1)) <= 2.0 Then
                    found.Add(e)
                    If found.Count = 2 Then Exit For
                End If
            Next
            ' When fewer than two edges are found, the missing ones are filled with zero-length
            ' edges at the point itself.
            While found.Count < 2
                found.Add({ip, ip})
            End While
            ZFillFunction.Invoke(found(0)(0), found(0)(1), found(1)(0), found(1)(1), ip)
        End Sub

        ''' <summary>
        ''' Squared distance from p to segment ab. t is clamped to [0, 1], so ends are measured from
        ''' the endpoints, and a zero-length edge gives the distance to a. For example, p = (1, 1),
        ''' a = (0, 0) and b = (4, 0) give t = 0.25, a remainder of (0, 1) and a result of 1.
        ''' </summary>
        Private Shared Function DistanceSqToEdge(p As IntPoint, a As IntPoint, b As IntPoint) As Double
            Dim dx As Double = CDbl(b.X) - a.X, dy As Double = CDbl(b.Y) - a.Y
            Dim px As Double = CDbl(p.X) - a.X, py As Double = CDbl(p.Y) - a.Y
            Dim l2 As Double = dx * dx + dy * dy
            Dim t As Double = If(l2 = 0, 0.0, Math.Max(0.0, Math.Min(1.0, (px * dx + py * dy) / l2)))
            Dim ex As Double = px - t * dx, ey As Double = py - t * dy
            Return ex * ex + ey * ey
        End Function

        ''' <summary>
        ''' Any other clip type maps to NoClip.
        ''' </summary>
        Private Shared Function ToClipType(ct As ClipType) As Clipper2Lib.ClipType
            Select Case ct
                Case ClipType.ctIntersection : Return Clipper2Lib.ClipType.Intersection
                Case ClipType.ctUnion : Return Clipper2Lib.ClipType.Union
                Case ClipType.ctDifference : Return Clipper2Lib.ClipType.Difference
                Case ClipType.ctXor : Return Clipper2Lib.ClipType.Xor
                Case Else : Return Clipper2Lib.ClipType.NoClip
            End Select
        End Function

        ''' <summary>
        ''' pftEvenOdd and any unknown value both map to EvenOdd.
        ''' </summary>
        Private Shared Function ToFillRule(ft As PolyFillType) As Clipper2Lib.FillRule
            Select Case ft
                Case PolyFillType.pftNonZero : Return Clipper2Lib.FillRule.NonZero
                Case PolyFillType.pftPositive : Return Clipper2Lib.FillRule.Positive
                Case PolyFillType.pftNegative : Return Clipper2Lib.FillRule.Negative
                Case Else : Return Clipper2Lib.FillRule.EvenOdd
            End Select
        End Function
    End Class
End Namespace
