Imports SYMENIA.CalroTec.Geometry

Namespace SVSFEModels
    ''' <summary>
    ''' Caches the top (or bottom) envelope of the clipped 2D region polygons as a polyline over x.
    ''' GenerateEdges resets it, adds every region polygon and validates it; SampleOnCache and
    ''' ProjectRangeOnCache then read the ground line.
    ''' </summary>
    Public Class GroundSegmentsCache

        Public Enum BoundaryPosition
            Top
            Bottom
        End Enum

        Private ReadOnly _position As BoundaryPosition
        Private ReadOnly _regions As New Dictionary(Of String, Polygon3d)
        Private _envelope As New List(Of Vector3d)
        Private _valid As Boolean

        Public Sub New(position As BoundaryPosition)
            _position = position
        End Sub

        Public Sub ResetCache()
            _regions.Clear()
            _envelope = New List(Of Vector3d)
            _valid = False
        End Sub

        Public Sub AddRegion(key As Integer, subIndex As Integer, polygon As Polygon3d)
            If polygon Is Nothing OrElse polygon.Count < 2 Then Return
            _regions(key & "_" & subIndex) = polygon
            _valid = False
        End Sub

        ''' <summary>
        ''' Builds the envelope: at every vertex x and every crossing of two edges, the highest
        ''' (Top) or lowest (Bottom) y of the edges spanning that x.
        ''' </summary>
        Public Sub ValidateCache()
            Dim segs As New List(Of Double())
            For Each poly As Polygon3d In _regions.Values
                For i As Integer = 0 To poly.Count - 1
                    Dim a As Vector3d = poly(i), b As Vector3d = poly((i + 1) Mod poly.Count)
                    If a.X <> b.X Then segs.Add(If(a.X < b.X, New Double() {a.X, a.Y, b.X, b.Y}, New Double() {b.X, b.Y, a.X, a.Y}))
                Next
            Next
            Dim xs As New SortedSet(Of Double)
            For Each s As Double() In segs
                xs.Add(s(0)) : xs.Add(s(2))
            Next
            For i As Integer = 0 To segs.Count - 1
                For j As Integer = i + 1 To segs.Count - 1
                    Dim lo As Double = Math.Max(segs(i)(0), segs(j)(0)), hi As Double = Math.Min(segs(i)(2), segs(j)(2))
                    If lo >= hi Then Continue For
                    Dim d0 As Double = YAt(segs(i), lo) - YAt(segs(j), lo), d1 As Double = YAt(segs(i), hi) - YAt(segs(j), hi)
                    If d0 * d1 < 0 Then xs.Add(lo + (hi - lo) * d0 / (d0 - d1))
                Next
            Next
            _envelope = New List(Of Vector3d)
            For Each x As Double In xs
                Dim found As Boolean = False, y As Double = 0
                For Each s As Double() In segs
                    If x < s(0) OrElse x > s(2) Then Continue For
                    Dim ys As Double = YAt(s, x)
                    If Not found OrElse (_position = BoundaryPosition.Top AndAlso ys > y) OrElse (_position = BoundaryPosition.Bottom AndAlso ys < y) Then y = ys
                    found = True
                Next
                If found Then _envelope.Add(New Vector3d(x, y, 0))
            Next
            _valid = True
        End Sub

        Private Shared Function YAt(s As Double(), x As Double) As Double
            Return s(1) + (s(3) - s(1)) * (x - s(0)) / (s(2) - s(0))
        End Function

        ''' <summary>
        ''' The envelope point at x, or Nothing when x lies outside the cached ground.
        ''' </summary>
        Public Function SampleOnCache(x As Double) As Vector3d
            If Not _valid Then ValidateCache()
            If _envelope.Count = 0 OrElse x < _envelope(0).X OrElse x > _envelope(_envelope.Count - 1).X Then Return Nothing
            For i As Integer = 1 To _envelope.Count - 1
                If x <= _envelope(i).X Then
                    Dim a As Vector3d = _envelope(i - 1), b As Vector3d = _envelope(i)
                    Return New Vector3d(x, a.Y + (b.Y - a.Y) * (x - a.X) / (b.X - a.X), 0)
                End If
            Next
            Return New Vector3d(_envelope(0))
        End Function

        ''' <summary>
        ''' The envelope between x1 and x2 (both ends sampled), or Nothing when the range is off the ground.
        ''' </summary>
        Public Function ProjectRangeOnCache(x1 As Double, x2 As Double) As Polygon3d
            Dim lo As Double = Math.Min(x1, x2), hi As Double = Math.Max(x1, x2)
            Dim first As Vector3d = SampleOnCache(lo), last As Vector3d = SampleOnCache(hi)
            If first Is Nothing OrElse last Is Nothing Then Return Nothing
            Dim result As New Polygon3d()
            result.Add(first)
            For Each p As Vector3d In _envelope
                If p.X > lo AndAlso p.X < hi Then result.Add(New Vector3d(p))
            Next
            If hi > lo Then result.Add(last)
            Return result
        End Function
    End Class
End Namespace
