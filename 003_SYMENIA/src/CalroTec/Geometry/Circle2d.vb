Option Explicit On
Option Infer Off

Namespace CalroTec.Geometry

    ''' <summary>
    ''' Represents a circle in 2D space, defined by its center and radius.
    ''' </summary>
    ''' <remarks>
    ''' The circle can be defined in several ways:
    ''' 1. By specifying a center point and a radius.
    ''' 2. By specifying two or three points, in which case the circle is interpolated through these points.
    ''' 
    ''' The perimeter of the circle is represented by a list of points, which are calculated based on the center, radius, and number of segments.
    ''' 
    ''' For more information on circles in mathematics, see https://en.wikipedia.org/wiki/Circle.
    ''' </remarks>
    <Serializable()>
    Public Class Circle2d

        ''' <summary>
        ''' Fixed at construction; neither property setter changes it, so the perimeter always has
        ''' _numSegments + 1 points, or 1 when the radius is zero.
        ''' </summary>
        Private _numSegments As Integer

        Private _center As Vector2d
        Public Property Center() As Vector2d
            Get
                Return _center
            End Get
            Set(ByVal value As Vector2d)
                _center = value
                RecalculatePoints()
            End Set
        End Property

        Private _radius As Double
        Public Property Radius() As Double
            Get
                Return _radius
            End Get
            Set(ByVal value As Double)
                _radius = value
                RecalculatePoints()
            End Set
        End Property

        ''' <summary>
        ''' Rebuilt from scratch by every Center or Radius assignment. It stays Nothing if the
        ''' three-point constructor receives a null p1.
        ''' </summary>
        Private _points As List(Of Vector2d)

        Public Sub New(ByVal center As Vector2d, ByVal radius As Double, Optional ByVal numSegments As Integer = 64)
            _center = center
            _radius = radius
            _numSegments = numSegments
            RecalculatePoints()
        End Sub
        Public Function GetPerimeterPoints() As List(Of Vector2d)
            ' Returns the internal list, not a copy, so edits by the caller persist until the next
            ' Center or Radius assignment replaces the list.
            Return _points
        End Function

        Public Sub New(ByVal p1 As Vector2d, ByVal p2 As Vector2d, ByVal p3 As Vector2d, Optional ByVal numSegments As Integer = 64)
            _numSegments = numSegments

            If p1 IsNot Nothing Then
                ' With only p1 given, the circle has zero radius and its perimeter is the single
                ' point p1.
                If p2 Is Nothing Then
                    'just one point defined
                    _center = p1
                    _radius = 0.0
                Else
                    If p3 Is Nothing Then
                        'use two points on circle
                        _center = (p1 + p2) / 2.0
                        _radius = (p2 - p1).Length() / 2.0
                    Else
                        Dim x As Double
                        Dim y As Double
                        Dim r As Double
                        'use three points on circle
                        If SYMENIAUtilities.Geometry.CalculateCircleBasedOnThreePoints(
                            p1.X, p1.Y,
                            p2.X, p2.Y,
                            p3.X, p3.Y,
                            x, y, r) Then
                            _center = New Vector2d(x, y)
                            _radius = r
                        Else
                            'failed to compute 3 point circle, use 2 point circle
                            _center = (p1 + p2) / 2.0
                            _radius = (p2 - p1).Length() / 2.0
                        End If
                    End If
                End If

                RecalculatePoints()
            End If

        End Sub

        Private Sub RecalculatePoints()
            _points = New List(Of Vector2d)(_numSegments + 1)


            ' A zero radius yields exactly one point, the center, instead of _numSegments + 1
            ' copies of it.
            If Radius = 0 Then
                _points.Add(Center)
                Return
            End If


            'heading for each triangle segment
            Dim dAngle As Double = 2 * Math.PI / _numSegments
            ' Runs to _numSegments inclusive, so the last angle is 2π and the last point repeats
            ' the first, closing the outline. With 64 segments that gives 65 points, 2π/64 ≈ 0.098
            ' rad apart.
            For i As Integer = 0 To _numSegments
                Dim ang As Double = dAngle * i

                _points.Add(New Vector2d(Center.X + Radius * Math.Cos(ang), Center.Y + Radius * Math.Sin(ang)))

            Next

        End Sub

    End Class

End Namespace
