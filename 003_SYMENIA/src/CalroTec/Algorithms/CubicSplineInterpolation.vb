Namespace CalroTec.Algorithms
''' <summary>
''' Spline through (x, y) samples whose slopes come from a tridiagonal system; the lists passed in
''' are sorted and de-duplicated in place.
''' </summary>
<Serializable()> Public Class CubicSplineInterpolationd
    'a cubic hermite spline interpolation using slopes
    'solved from a tridiagonal system of the points
    'store the points used to generate the spline
    'size is the number of points used
    Dim nPts As Integer = -1
    Dim x As List(Of Double)
    Dim y As List(Of Double)
    '*************************
    'x needs to be monotonic 
    'so that there are no self intersecting points
    '*************************
    'store the spline and derivative information
    Dim s As Double()

    'create a spline from an array of n points
    Public Sub New(ByVal n As Integer, x As List(Of Double), y As List(Of Double))
        ' n should equal x.Count: the sort covers only the first n entries, but nPts is then reset
        ' to x.Count.
        nPts = n
        ' Only the list references are stored, so the sort and duplicate removal below change the
        ' caller's lists.
        Me.x = x
        Me.y = y
        '*******************************
        'Create new arrays: s
        'They are use to store most of the information
        'needed for the spline
        '*******************************
        ReDim s(nPts)

        'first it is necessary to order the data so that 
        'X-points are monotonic
        OrderData()

        ' With no points n is -1, the arrays in ComputeSplineSlopes are empty and reading
        ' oneOverH(0) throws IndexOutOfRangeException. With one point the slope is 0/0 = NaN,
        ' which GetY_BasedOnX never reads.
        ComputeSplineSlopes(nPts - 1)
    End Sub

    'size property -- number of data points in the spline
    Public ReadOnly Property TotalPoints() As Integer
        Get
            Return nPts
        End Get
    End Property

    'order the data so that xpoints are monotonic
    'also remove duplicate data points
    Private Sub OrderData()
        Dim i, j As Integer
        Dim temp As Double
        Dim noSwaps As Boolean
        ' Bubble sort that swaps only on strict >, so equal x values keep their input order; it
        ' stops after a pass with no swaps.
        For i = 0 To TotalPoints - 1
            noSwaps = True
            For j = 0 To TotalPoints - 2
                If (x(j) > x(j + 1)) Then
                    temp = x(j + 1)
                    x(j + 1) = x(j)
                    x(j) = temp
                    temp = y(j + 1)
                    y(j + 1) = y(j)
                    y(j) = temp
                    noSwaps = False
                End If
            Next
            If (noSwaps) Then
                Exit For
            End If
        Next
        'remove duplicate points
        '--> also need to keep track of the number of points
        For i = TotalPoints - 1 To 1 Step -1
            If (x(i) = x(i - 1)) Then
                x.RemoveAt(i)
                y.RemoveAt(i)
            End If
        Next
        nPts = x.Count
    End Sub

    'interpolates y-value based on x value
    'the number of points recorded has to be more than 1 for an
    'interpolation to work
    Public Function GetY_BasedOnX(ByVal x As Double) As Double

        If nPts = 0 Then
            ' Nothing converts to 0 for a Double.
            Return Nothing
        ElseIf nPts = 1 Then
            Return y(0)
        End If

        'find the span in which to interpolate...
        Dim span_xi, span_xi1 As Double
        Dim span_yi, span_yi1 As Double
        Dim span_s, span_s1 As Double
        'find the span [xi,xi+1]
        Dim i As Integer
        For i = 0 To TotalPoints - 2
            ' Both bounds are inclusive, so an x on an interior knot takes the span ending there;
            ' both spans give the same value at the knot.
            If (x >= Me.x(i) AndAlso Me.x(i + 1) >= x) Then
                span_xi = Me.x(i)
                span_xi1 = Me.x(i + 1)
                span_yi = y(i)
                span_yi1 = y(i + 1)
                span_s = s(i)
                span_s1 = s(i + 1)
                Exit For
            End If
        Next
        '********************************
        'Do the interpolation
        'Interpolate the x-value
        '********************************
        Dim dx, A, B As Double
        dx = span_xi1 - span_xi

        'the percentage of distance in the span
        A = (x - span_xi) / dx
        'the remaining percentage of the span
        B = 1 - A
        ' Hermite form in the span: yi at A = 0 and yi1 at A = 1. Example: span [1, 3] and x = 1.5
        ' give dx = 2, A = 0.25, B = 0.75.
        Return B * B * (span_yi * (2 * A + 1) + span_s * dx * A) + A * A * (span_yi1 * (3 - 2 * A) - span_s1 * dx * B)
    End Function

    'find the slope at a given x-value
    'method does not check for errors so specifying a value out of the
    'range will create incorrect results
    Public Function GetTangent_BasedOnX(ByVal x As Double) As Double

        ' A slope needs at least one span, so two points; Nothing here is 0.
        If nPts <= 1 Then
            Return Nothing
        End If

        'find the span in which to interpolate...
        Dim span_xi, span_xi1 As Double
        Dim span_yi, span_yi1 As Double
        Dim span_s, span_s1 As Double
        'find the span [xi,xi+1]
        Dim i As Integer
        For i = 0 To TotalPoints - 2
            If (x >= Me.x(i) AndAlso Me.x(i + 1) >= x) Then
                span_xi = Me.x(i)
                span_xi1 = Me.x(i + 1)
                span_yi = y(i)
                span_yi1 = y(i + 1)
                span_s = s(i)
                span_s1 = s(i + 1)
                Exit For
            End If
        Next

        '********************************
        'Do the derivative
        'Interpolate the x-value
        '********************************
        Dim dx, A, B As Double
        dx = span_xi1 - span_xi
        'the percentage of distance in the span
        A = (x - span_xi) / dx
        'the remaining percentage of the span
        B = 1 - A

        ' Derivative in x of the GetY_BasedOnX expression; dA/dx = 1/dx and dB/dx = -1/dx give the
        ' divisions by dx.
        Return B * B * (2 * span_yi / dx + span_s) _
            - 2 * B * (2 * span_yi * A + span_yi + span_s * dx * A) / dx _
            + 2 * A * (span_yi1 * (3 - 2 * A) - span_s1 * dx * B) / dx _
            + A * A * (span_s1 - 2 * span_yi1 / dx)
    End Function

    'compute the spline slope at each point
    '--> solve a tridiagonal system for the slopes
    Private Sub ComputeSplineSlopes(ByVal n As Integer)
        '*************************
        'Create double arrays to 
        'store information
        'h, oneOverH, v, u, r used to solve
        'the tridiagonal problem 
        '*************************
        Dim h(n) As Double
        Dim oneOverH(n) As Double
        Dim v(n) As Double
        Dim u(n + 1) As Double
        Dim r(n + 1) As Double

        Dim i As Integer
        Dim mult As Double
        ' n is the index of the last point, so there are n spans. Example: y rising from 1 to 4
        ' over h = 2 gives v = 3*3/4 = 2.25.
        For i = 0 To n - 1
            h(i) = x(i + 1) - x(i)
            oneOverH(i) = 1 / h(i)
            v(i) = 3 * (y(i + 1) - y(i)) * oneOverH(i) * oneOverH(i)
        Next

        'solve the diagonal problem with u*s=r	
        'u in this example is the coefficient matrix for the tridiagonal problem
        'r is the result vector (at the end of the for loop below) 
        'after the matrix is upper-diagonalized 
        u(0) = 2 * oneOverH(0)
        ' Row i reads oneOverH(i-1)*s(i-1) + 2*(oneOverH(i-1) + oneOverH(i))*s(i) +
        ' oneOverH(i)*s(i+1) = v(i-1) + v(i). The end rows keep one side only, which makes the
        ' second derivative zero at both ends.
        r(0) = v(0)
        For i = 1 To n
            ' Forward elimination subtracts mult times the previous row; that row's upper entry is
            ' oneOverH(i-1), which leaves (2 - mult)*oneOverH(i-1) as the left part of the
            ' diagonal.
            mult = oneOverH(i - 1) / u(i - 1)
            u(i) = (2 - mult) * oneOverH(i - 1)
            r(i) = v(i - 1) - mult * r(i - 1)
            ' The last row, i = n, has no span to its right.
            If (i < n) Then
                u(i) += 2 * oneOverH(i)
                r(i) += v(i)
            End If
        Next

        'solve for slope where s=r/u 
        s(n) = r(n) / u(n)
        ' Back substitution; the upper entry of row i is oneOverH(i).
        For i = n - 1 To 0 Step -1
            s(i) = (r(i) - oneOverH(i) * s(i + 1)) / u(i)
        Next
    End Sub

    Private Sub TestSplineInterpolation()
        ' Writes to test.txt in the current directory and overwrites it; 50 samples per span,
        ' leaving out the last knot.
        Dim nPoints As Integer = 7

        Dim x As List(Of Double) = New List(Of Double)
        Dim y As List(Of Double) = New List(Of Double)

        x.Add(-4)
        x.Add(-2.68)
        x.Add(-1.36)
        x.Add(-0.04)
        x.Add(1.28)
        x.Add(2.6)
        x.Add(3.92)

        y.Add(1.06)
        y.Add(1.34)
        y.Add(1.36)
        y.Add(1.88)
        y.Add(1.42)
        y.Add(1.26)
        y.Add(1.96)

        Dim nPtsPerDivision As Integer = 50

        Dim spline As CubicSplineInterpolationd = _
            New CubicSplineInterpolationd(nPoints, x, y)

        Dim c, i As Integer
        Dim step_x, posx, posy As Double

        'write out to a file
        Dim sw As System.IO.StreamWriter = _
            New System.IO.StreamWriter("test.txt")

        For i = 0 To nPoints - 2
            step_x = (x(i + 1) - x(i)) / (nPtsPerDivision)
            For c = 0 To nPtsPerDivision - 1
                posx = x(i) + c * step_x
                posy = spline.GetY_BasedOnX(posx)
                sw.WriteLine(posx & vbTab & posy)
            Next
        Next

        'close
        sw.Close()

    End Sub
End Class

''' <summary>
''' Same algorithm as CubicSplineInterpolationd in Single precision; the same rules apply to n, the
''' shared lists, duplicate x values and span lookup.
''' </summary>
<Serializable()> Public Class CubicSplineInterpolationf
    'a cubic hermite spline interpolation using slopes
    'solved from a tridiagonal system of the points
    'store the points used to generate the spline
    'size is the number of points used
    Dim nPts As Integer = -1
    Dim x As List(Of Single)
    Dim y As List(Of Single)
    '*************************
    'x needs to be monotonic 
    'so that there are no self intersecting points
    '*************************
    'store the spline and derivative information
    Dim s As Single()

    'create a spline from an array of n points
    Public Sub New(ByVal n As Integer, x As List(Of Single), y As List(Of Single))
        nPts = n
        ' Only references are stored, so sorting changes the caller's lists.
        Me.x = x
        Me.y = y
        '*******************************
        'Create new arrays: s
        'They are use to store most of the information
        'needed for the spline
        '*******************************
        ReDim s(nPts)

        'first it is necessary to order the data so that 
        'X-points are monotonic
        OrderData()

        ComputeSplineSlopes(nPts - 1)
    End Sub

    'size property -- number of data points in the spline
    Public ReadOnly Property TotalPoints() As Integer
        Get
            Return nPts
        End Get
    End Property

    'order the data so that xpoints are monotonic
    'also remove duplicate data points
    Private Sub OrderData()
        Dim i, j As Integer
        Dim temp As Single
        Dim noSwaps As Boolean
        For i = 0 To TotalPoints - 1
            noSwaps = True
            For j = 0 To TotalPoints - 2
                If (x(j) > x(j + 1)) Then
                    temp = x(j + 1)
                    x(j + 1) = x(j)
                    x(j) = temp
                    temp = y(j + 1)
                    y(j + 1) = y(j)
                    y(j) = temp
                    noSwaps = False
                End If
            Next
            If (noSwaps) Then
                Exit For
            End If
        Next
        'remove duplicate points
        '--> also need to keep track of the number of points
        For i = TotalPoints - 1 To 1 Step -1
            ' Backward removal keeps the first of equal x values and keeps every h(i) nonzero.
            If (x(i) = x(i - 1)) Then
                x.RemoveAt(i)
                y.RemoveAt(i)
            End If
        Next
        nPts = x.Count
    End Sub

    'interpolates y-value based on x value
    'the number of points recorded has to be more than 1 for an
    'interpolation to work
    Public Function GetY_BasedOnX(ByVal x As Single) As Single

        If nPts = 0 Then
            ' For a Single, Nothing is 0.
            Return Nothing
        ElseIf nPts = 1 Then
            Return y(0)
        End If

        'find the span in which to interpolate...
        Dim span_xi, span_xi1 As Single
        Dim span_yi, span_yi1 As Single
        Dim span_s, span_s1 As Single
        'find the span [xi,xi+1]
        Dim i As Integer
        For i = 0 To TotalPoints - 2
            If (x >= Me.x(i) AndAlso Me.x(i + 1) >= x) Then
                span_xi = Me.x(i)
                span_xi1 = Me.x(i + 1)
                span_yi = y(i)
                span_yi1 = y(i + 1)
                span_s = s(i)
                span_s1 = s(i + 1)
                Exit For
            End If
        Next
        '********************************
        'Do the interpolation
        'Interpolate the x-value
        '********************************
        Dim dx, A, B As Single
        dx = span_xi1 - span_xi

        'the percentage of distance in the span
        A = (x - span_xi) / dx
        'the remaining percentage of the span
        B = 1 - A
        Return B * B * (span_yi * (2 * A + 1) + span_s * dx * A) + A * A * (span_yi1 * (3 - 2 * A) - span_s1 * dx * B)
    End Function

    'find the slope at a given x-value
    'method does not check for errors so specifying a value out of the
    'range will create incorrect results
    Public Function GetTangent_BasedOnX(ByVal x As Single) As Single

        If nPts <= 1 Then
            Return Nothing
        End If

        'find the span in which to interpolate...
        Dim span_xi, span_xi1 As Single
        Dim span_yi, span_yi1 As Single
        Dim span_s, span_s1 As Single
        'find the span [xi,xi+1]
        Dim i As Integer
        For i = 0 To TotalPoints - 2
            If (x >= Me.x(i) AndAlso Me.x(i + 1) >= x) Then
                span_xi = Me.x(i)
                span_xi1 = Me.x(i + 1)
                span_yi = y(i)
                span_yi1 = y(i + 1)
                span_s = s(i)
                span_s1 = s(i + 1)
                Exit For
            End If
        Next

        '********************************
        'Do the derivative
        'Interpolate the x-value
        '********************************
        Dim dx, A, B As Single
        dx = span_xi1 - span_xi
        'the percentage of distance in the span
        A = (x - span_xi) / dx
        'the remaining percentage of the span
        B = 1 - A

        ' Derivative in x of the GetY_BasedOnX expression, using dA/dx = 1/dx and dB/dx = -1/dx.
        Return B * B * (2 * span_yi / dx + span_s) _
            - 2 * B * (2 * span_yi * A + span_yi + span_s * dx * A) / dx _
            + 2 * A * (span_yi1 * (3 - 2 * A) - span_s1 * dx * B) / dx _
            + A * A * (span_s1 - 2 * span_yi1 / dx)
    End Function

    'compute the spline slope at each point
    '--> solve a tridiagonal system for the slopes
    Private Sub ComputeSplineSlopes(ByVal n As Integer)
        '*************************
        'Create single arrays to 
        'store information
        'h, oneOverH, v, u, r used to solve
        'the tridiagonal problem 
        '*************************
        Dim h(n) As Single
        Dim oneOverH(n) As Single
        Dim v(n) As Single
        Dim u(n + 1) As Single
        Dim r(n + 1) As Single

        Dim i As Integer
        Dim mult As Single
        For i = 0 To n - 1
            h(i) = x(i + 1) - x(i)
            oneOverH(i) = 1 / h(i)
            v(i) = 3 * (y(i + 1) - y(i)) * oneOverH(i) * oneOverH(i)
        Next

        'solve the diagonal problem with u*s=r	
        'u in this example is the coefficient matrix for the tridiagonal problem
        'r is the result vector (at the end of the for loop below) 
        'after the matrix is upper-diagonalized 
        u(0) = 2 * oneOverH(0)
        r(0) = v(0)
        For i = 1 To n
            ' Forward elimination of the tridiagonal slope system, as in
            ' CubicSplineInterpolationd.
            mult = oneOverH(i - 1) / u(i - 1)
            u(i) = (2 - mult) * oneOverH(i - 1)
            r(i) = v(i - 1) - mult * r(i - 1)
            If (i < n) Then
                u(i) += 2 * oneOverH(i)
                r(i) += v(i)
            End If
        Next

        'solve for slope where s=r/u 
        s(n) = r(n) / u(n)
        For i = n - 1 To 0 Step -1
            s(i) = (r(i) - oneOverH(i) * s(i + 1)) / u(i)
        Next
    End Sub

    Private Sub TestSplineInterpolation()
        Dim nPoints As Integer = 7

        Dim x As List(Of Single) = New List(Of Single)
        Dim y As List(Of Single) = New List(Of Single)

        x.Add(-4)
        x.Add(-2.68)
        x.Add(-1.36)
        x.Add(-0.04)
        x.Add(1.28)
        x.Add(2.6)
        x.Add(3.92)

        y.Add(1.06)
        y.Add(1.34)
        y.Add(1.36)
        y.Add(1.88)
        y.Add(1.42)
        y.Add(1.26)
        y.Add(1.96)

        Dim nPtsPerDivision As Integer = 50

        Dim spline As CubicSplineInterpolationf = _
            New CubicSplineInterpolationf(nPoints, x, y)

        Dim c, i As Integer
        Dim step_x, posx, posy As Single

        'write out to a file
        Dim sw As System.IO.StreamWriter = _
            New System.IO.StreamWriter("test.txt")

        For i = 0 To nPoints - 2
            step_x = (x(i + 1) - x(i)) / (nPtsPerDivision)
            For c = 0 To nPtsPerDivision - 1
                posx = x(i) + c * step_x
                posy = spline.GetY_BasedOnX(posx)
                sw.WriteLine(posx & vbTab & posy)
            Next
        Next

        'close
        sw.Close()

    End Sub
End Class
End Namespace
