' Clamps a polyline so it stays above a lower neighbour and below an upper one. The horizontal
' case swaps X and Y on all three lines in place, reuses the same clamp, then swaps them back.
' Constrain merges the line's vertices with its crossings and with protruding neighbour vertices,
' then snaps each offending point onto the neighbour.
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry
Imports CytaDex
Namespace CalroTec.Algorithms
    Public Class ConstrainLine
        ''' <summary>
        ''' Constrain a block line to lie inside the blocks above it and below it
        ''' </summary>
        ''' <param name="line">The block line</param>
        ''' <param name="lineBelow">The below line, (or inside the block above)</param>
        ''' <param name="lineAbove">The above line (or inside the block below)</param>
        Public Shared Function ConstrainVertical(ByVal line As Polyline2, ByVal lineBelow As Polyline2, ByVal lineAbove As Polyline2) As Polyline2
            ' The lower bound is applied first and the upper second, so the upper one wins where
            ' they overlap.
            If lineBelow IsNot Nothing AndAlso lineBelow.Count > 1 Then
                line = Constrain(line, lineBelow, 1) '1 = up
            End If
            If lineAbove IsNot Nothing AndAlso lineAbove.Count > 1 Then
                line = Constrain(line, lineAbove, -1) 'down
            End If
            Return line
        End Function

        Public Shared Function ConstrainHorizontal(ByVal line As Polyline2, ByVal lineLeft As Polyline2, ByVal lineRight As Polyline2) As Polyline2
            ' FlipAxis mutates its argument, so all three caller lines are swapped here and must
            ' be swapped back below.
            Dim original = line
            FlipAxis(line)
            FlipAxis(lineLeft)
            FlipAxis(lineRight)
            If lineLeft IsNot Nothing AndAlso lineLeft.Count > 1 Then
                line = Constrain(line, lineLeft, 1) ' = right
            End If
            If lineRight IsNot Nothing AndAlso lineRight.Count > 1 Then
                line = Constrain(line, lineRight, -1)
            End If
            FlipAxis(line)
            ' Constrain returns a new polyline, so the original needs its own restore; if no
            ' neighbour applied, line is still the original and the flip above already restored
            ' it.
            If original IsNot line Then FlipAxis(original)
            FlipAxis(lineLeft)
            FlipAxis(lineRight)
            Return line
        End Function

        Private Shared Function Constrain(ByVal line As Polyline2, ByVal other As Polyline2, ByVal dir As Integer) As Polyline2
            If line Is Nothing OrElse line.Count = 0 Then Return line
            Dim range = {line.P.First.X, line.P.Last.X}
            Dim rangeDiff = Math.Sign(line.P.Last.X - line.P.First.X)
            If rangeDiff < 0 Then range = range.Reverse.ToArray
            Dim intersecs As Vec2() = LineIntersection.FindIntersectionPoints({line, other})

            ' Neighbour vertices strictly inside the line's X range and on the dir side of it are
            ' added, so the result follows the neighbour's corners.
            Dim otherSegs = other.P.Where(Function(p) p.X > range(0) AndAlso p.X < range(1)).Where(Function(p) Math.Sign(p.Y - line.ProjectVertical(p.X)) = dir)
            ' OrderBy is stable, so among points sharing an X a line vertex comes first and is the
            ' one kept by the 1e-9 dedupe.
            Dim allPoints() As Vec2 = (line.P.Concat(intersecs).Concat(otherSegs)).OrderBy(Function(x) x.X * rangeDiff).ToArray
            Dim newPs As New List(Of Vec2)
            For i As Integer = 0 To allPoints.Length - 1
                Dim v = allPoints(i)
                If newPs.Count > 0 AndAlso Math.Abs(v.X - newPs.Last.X) < 1.0E-09 Then
                    Continue For
                End If
                Dim h = other.ProjectVertical(v.X)
                ' With dir = 1 and h = 3, a point at Y = 2 gives Sign(2 - 3) = -1 = -dir and is
                ' lifted to 3; a NaN projection leaves the point as is.
                If Not h.IsNaN AndAlso Math.Sign(v.Y - h) = -dir Then
                    v.Y = h
                End If
                newPs.Add(v)
            Next
            Return New Polyline2(newPs)
        End Function

        Private Shared Sub FlipAxis(ByVal line As Polyline2)
            If line Is Nothing Then Return
            For i As Integer = 0 To line.Count - 1
                line(i) = New Vec2(line(i).Y, line(i).X)
            Next
        End Sub

    End Class

End Namespace
