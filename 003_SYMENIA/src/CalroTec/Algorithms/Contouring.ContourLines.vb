Option Strict Off
Option Explicit On

Namespace CalroTec.Algorithms
Partial Public Class Contouring

    Private Partial Class ContouringCalculator

        ''' <summary>
        ''' Adds, for one triangle, at most one 2D segment per contour level to lines(c). pointXY is
        ''' indexed (vertex, 0 = x / 1 = y), and pointValues holds the three vertex values in the
        ''' same vertex order.
        ''' </summary>
        Public Shared Sub CalculateContourLine2D_Segment(ByVal lines As Geometry.ContourLinesd, ByVal settings As SYMENIABaseClass.SYMENIAContourSettings, ByVal contourValue() As Double, ByVal regionNumber As Integer, ByVal pointXY(,) As Double, ByVal pointValues() As Double)

            Dim iz_Renamed As Double
            Dim t As Integer

            Dim contourLevel_Renamed As Double

            Dim v(2) As Double

            Dim maxValue, minValue As Double
            Dim a, b, d, e As Double

            Dim d0, d1, d2 As Integer

            'Search for the min and max point values
            maxValue = System.Math.Max(pointValues(0), pointValues(1))
            maxValue = System.Math.Max(maxValue, pointValues(2))
            minValue = System.Math.Min(pointValues(0), pointValues(1))
            minValue = System.Math.Min(minValue, pointValues(2))

            'If min > all contour values or if max < min contour value -> this triangle does not have any contour values
            'If element max=Single.MaxValue -> dry element

            If maxValue >= contourValue(0) And minValue <= contourValue(contourValue.Length - 1) And maxValue < Double.MaxValue Then

                ' The guard uses only the first and last entries, so contourValue must be
                ' ascending and non-empty; an empty array fails at contourValue(0). lines is
                ' indexed by the same c, so it needs at least as many entries as contourValue. A
                ' triangle whose largest vertex value equals Double.MaxValue is skipped
                ' altogether.
                For c = 0 To contourValue.Length - 1


                    contourLevel_Renamed = contourValue(c)
                    'Check on values of the triangle
                    If (minValue <= contourLevel_Renamed) And (contourLevel_Renamed <= maxValue) Then

                        'Contrary we have at least one point to draw
                        'Normalization of the values
                        For i = 0 To 2
                            ' This is reached only when the level lies within the triangle's min
                            ' and max, so at least one v is <= 0 and at least one is >= 0.
                            v(i) = pointValues(i) - contourLevel_Renamed
                        Next i

                        ' The codes are reset for every level. A vertex exactly on the level keeps
                        ' 0, which is what selects the cases that end a segment on a vertex.
                        d0 = 0
                        d1 = 0
                        d2 = 0

                        If v(0) > 0.0 Then
                            d0 = 1
                        ElseIf v(0) < 0.0 Then
                            d0 = -1
                        End If
                        If v(1) > 0.0 Then
                            d1 = 1
                        ElseIf v(1) < 0.0 Then
                            d1 = -1
                        End If
                        If v(2) > 0.0 Then
                            d2 = 1
                        ElseIf v(2) < 0.0 Then
                            d2 = -1
                        End If

                        'Next step is to find the edges of the grid which are cut by the contour inside
                        'We save entry and exit point of the contour already in local vars a/b and d/e
                        t = caseTabLine()(d0 + 1, d1 + 1, d2 + 1)
                        ' Each sign code -1, 0 or +1 is shifted by one so it indexes 0 to 2 of the
                        ' table, once for each vertex. The result t picks which vertices or edges
                        ' carry the two segment ends. Only results 0 to 9 are handled here.
                        Select Case t
                            Case 0
                                ' A table result of 0 gives no segment for this level. lines(c) is
                                ' left untouched, including its colour.
                                Continue For

                            ' Both ends are vertices 0 and 1 taken as they stand, so this case
                            ' relies on both lying exactly on the level.
                            Case 1
                                '   Linie von 1 (12) zu 2 (01) siehe Datei Dreiecke.vsd
                                a = pointXY(0, 0)
                                b = pointXY(0, 1)
                                d = pointXY(1, 0)
                                e = pointXY(1, 1)
                            ' Both ends are vertices 1 and 2 taken as they stand.
                            Case 2
                                '   Linie von 2 (01) zu 3 (20) siehe Datei Dreiecke.vsd
                                a = pointXY(1, 0)
                                b = pointXY(1, 1)
                                d = pointXY(2, 0)
                                e = pointXY(2, 1)
                            ' Both ends are vertices 2 and 0 taken as they stand.
                            Case 3
                                '   Linie von 3 (20) zu 1 (12) siehe Datei Dreiecke.vsd
                                a = pointXY(2, 0)
                                b = pointXY(2, 1)
                                d = pointXY(0, 0)
                                e = pointXY(0, 1)
                            ' The segment starts at vertex 0 and ends where the level crosses the
                            ' edge from vertex 1 to vertex 2. The formula assumes v1 and v2 have
                            ' opposite signs, so the divisor is not zero.
                            Case 4
                                '   Linie von 1 (12) zu 2 und 3 siehe Datei Dreiecke.vsd
                                a = pointXY(0, 0)
                                b = pointXY(0, 1)
                                ' Linear interpolation to where the value is zero on the edge from
                                ' vertex 1 to vertex 2: P = (v2*P1 - v1*P2)/(v2 - v1). For
                                ' example, v1 = -1 at x = 0 and v2 = 3 at x = 4 give (0 + 4)/4 =
                                ' 1, a quarter of the way along, where -1 + 1 = 0.
                                d = (v(2) * pointXY(1, 0) - v(1) * pointXY(2, 0)) / (v(2) - v(1))
                                e = (v(2) * pointXY(1, 1) - v(1) * pointXY(2, 1)) / (v(2) - v(1))
                            ' The segment starts at vertex 1 and ends on the edge from vertex 2 to
                            ' vertex 0.
                            Case 5
                                '   Linie von 2 (01) zu 1 und 3 siehe Datei Dreiecke.vsd
                                a = pointXY(1, 0)
                                b = pointXY(1, 1)
                                d = (v(0) * pointXY(2, 0) - v(2) * pointXY(0, 0)) / (v(0) - v(2))
                                e = (v(0) * pointXY(2, 1) - v(2) * pointXY(0, 1)) / (v(0) - v(2))
                            ' The segment starts at vertex 2 and ends on the edge from vertex 0 to
                            ' vertex 1.
                            Case 6
                                '   Line from 3 (20) to 1 (12) and 2 (01) refer "Dreiecke.vsd"
                                a = pointXY(2, 0)
                                b = pointXY(2, 1)
                                d = (v(1) * pointXY(0, 0) - v(0) * pointXY(1, 0)) / (v(1) - v(0))
                                e = (v(1) * pointXY(0, 1) - v(0) * pointXY(1, 1)) / (v(1) - v(0))
                            ' Both ends are interpolated, on edge 0–1 and on edge 1–2, so vertex 1
                            ' is the one alone on its side of the level.
                            Case 7
                                '   Line from the grid segment between 1 (12) and 3 (20) over to the 
                                '   grid segment between 1 (12) and 2 (01) - refer "Dreiecke.vsd"
                                a = (v(1) * pointXY(0, 0) - v(0) * pointXY(1, 0)) / (v(1) - v(0))
                                b = (v(1) * pointXY(0, 1) - v(0) * pointXY(1, 1)) / (v(1) - v(0))
                                d = (v(2) * pointXY(1, 0) - v(1) * pointXY(2, 0)) / (v(2) - v(1))
                                e = (v(2) * pointXY(1, 1) - v(1) * pointXY(2, 1)) / (v(2) - v(1))
                            ' Both ends are interpolated, on edge 1–2 and on edge 2–0, so vertex 2
                            ' is alone on its side.
                            Case 8
                                '   Line from the grid segment between 2 (01) and 1 (12) over to the 
                                '   grid segment between 2 (01) and 3 (20) - refer "Dreiecke.vsd"
                                a = (v(2) * pointXY(1, 0) - v(1) * pointXY(2, 0)) / (v(2) - v(1))
                                b = (v(2) * pointXY(1, 1) - v(1) * pointXY(2, 1)) / (v(2) - v(1))
                                d = (v(0) * pointXY(2, 0) - v(2) * pointXY(0, 0)) / (v(0) - v(2))
                                e = (v(0) * pointXY(2, 1) - v(2) * pointXY(0, 1)) / (v(0) - v(2))
                            ' Both ends are interpolated, on edge 2–0 and on edge 0–1, so vertex 0
                            ' is alone on its side.
                            Case 9
                                '   Line from the grid segment between 2 (01) and 3 (20) over to the 
                                '   grid segment between 3 (20) and 1 (12) - refer "Dreiecke.vsd"
                                a = (v(0) * pointXY(2, 0) - v(2) * pointXY(0, 0)) / (v(0) - v(2))
                                b = (v(0) * pointXY(2, 1) - v(2) * pointXY(0, 1)) / (v(0) - v(2))
                                d = (v(1) * pointXY(0, 0) - v(0) * pointXY(1, 0)) / (v(1) - v(0))
                                e = (v(1) * pointXY(0, 1) - v(0) * pointXY(1, 1)) / (v(1) - v(0))
                        End Select

                        'Contour lines for grids are stored in 
                        'in the variables a/b and d/e
                        'We will save the contour line segement into the structure LineSegments

                        'Set original color, it is extended with each node until the color changes, doing this avoids duplicates
                        lines(c).OverrideColor = False
                        ' The colour depends only on the level, so every triangle reaching this
                        ' point rewrites it the same way, even when its segment is later dropped.
                        lines(c).Color = settings.GetColorMap().ContourColor(contourLevel_Renamed)
                        ' Level 1 counts as the factor-of-safety line within 0.0001 either side.
                        ' Only then is the colour forced to black and OverrideColor set. Both
                        ' operands of And are always evaluated.
                        If settings.IsFOSContour And System.Math.Abs(contourLevel_Renamed - 1.0) <= 0.0001 Then
                            'Reset color for bold line if node
                            lines(c).OverrideColor = True
                            lines(c).Color(0) = 0
                            lines(c).Color(1) = 0
                            lines(c).Color(2) = 0
                        End If

                        ' CSng rounds the length to single precision before it is stored and
                        ' summed, so lengths carry about seven significant digits even in this
                        ' Double version.
                        iz_Renamed = CSng(System.Math.Sqrt((a - d) * (a - d) + (b - e) * (b - e)))

                        ' Zero-length segments are dropped and do not count toward LineLength.
                        If Not iz_Renamed = 0 Then

                            'Analytischen überhöhungswert überspringen...
                            If Not settings.IsFOSContour OrElse pointValues(0) <= 1000 Then

                                lines(c).Add(New Geometry.ContourLineSegmentd(iz_Renamed, regionNumber, a, b, d, e))
                                ' LineLength is the running total of all segment lengths for this
                                ' level across every triangle passed in.
                                lines(c).LineLength = lines(c).LineLength + iz_Renamed

                            End If

                        End If

                    End If

                Next c

            End If

        End Sub

        ''' <summary>
        ''' Single-precision 3D form of the same calculation. pointXYZ is indexed (vertex, x/y/z).
        ''' Unlike the 2D form, it has no 1000 limit in factor-of-safety mode. Here iz_Renamed is
        ''' the level index and iy_Renamed is the segment length.
        ''' </summary>
        Public Shared Sub CalculateContourLine3D_Segment(ByVal lines As Geometry.ContourLinesd, ByVal settings As SYMENIABaseClass.SYMENIAContourSettings, ByVal contourValue() As Single, ByVal regionNumber As Integer, ByVal pointXYZ(,) As Single, ByVal pointValues() As Single)

            Dim ix_Renamed As Integer
            Dim iy_Renamed As Single
            Dim iz_Renamed As Integer
            Dim t As Integer

            Dim contourLevel_Renamed As Single

            Dim v(2) As Single
            Dim tmp As Single
            Dim maxValue, minValue As Single
            Dim a, b, c, d, e, f As Single

            Dim d0, d1, d2 As Integer

            'Search for the min and max point values
            maxValue = System.Math.Max(pointValues(0), pointValues(1))
            maxValue = System.Math.Max(maxValue, pointValues(2))
            minValue = System.Math.Min(pointValues(0), pointValues(1))
            minValue = System.Math.Min(minValue, pointValues(2))

            'If min > all contour values or if max < min contour value -> this triangle does not have any contour values
            'If element max=Single.MaxValue -> dry element

            If maxValue >= contourValue(0) And minValue <= contourValue(contourValue.Length - 1) And maxValue < Single.MaxValue Then

                For iz_Renamed = 0 To contourValue.Length - 1


                    contourLevel_Renamed = contourValue(iz_Renamed)
                    'Check on values of the triangle
                    If (minValue <= contourLevel_Renamed) And (contourLevel_Renamed <= maxValue) Then

                        'Contrary we have at least one point to draw
                        'Normalization of the values
                        For ix_Renamed = 0 To 2
                            v(ix_Renamed) = pointValues(ix_Renamed) - contourLevel_Renamed
                        Next ix_Renamed

                        d0 = 0
                        d1 = 0
                        d2 = 0

                        If v(0) > 0.0 Then
                            d0 = 1
                        ElseIf v(0) < 0.0 Then
                            d0 = -1
                        End If
                        If v(1) > 0.0 Then
                            d1 = 1
                        ElseIf v(1) < 0.0 Then
                            d1 = -1
                        End If
                        If v(2) > 0.0 Then
                            d2 = 1
                        ElseIf v(2) < 0.0 Then
                            d2 = -1
                        End If

                        'Next step is to find the edges of the grid which are cut by the contour inside
                        'We save entry and exit point of the contour already in local vars a/b/c and d/e/f

                        t = caseTabLine()(d0 + 1, d1 + 1, d2 + 1)
                        Select Case t
                            Case 0
                                Continue For
                            Case 1
                                '   Line from 1 (12) to 2 (01) - refer "Dreiecke.vsd"
                                a = pointXYZ(0, 0)
                                b = pointXYZ(0, 1)
                                c = pointXYZ(0, 2)
                                d = pointXYZ(1, 0)
                                e = pointXYZ(1, 1)
                                f = pointXYZ(1, 2)
                            Case 2
                                '   Line from 2 (01) to 3 (20) - refer "Dreiecke.vsd"
                                a = pointXYZ(1, 0)
                                b = pointXYZ(1, 1)
                                c = pointXYZ(1, 2)
                                d = pointXYZ(2, 0)
                                e = pointXYZ(2, 1)
                                f = pointXYZ(2, 2)
                            Case 3
                                '   Line from 3 (20) to 1 (12) - refer "Dreiecke.vsd"
                                a = pointXYZ(2, 0)
                                b = pointXYZ(2, 1)
                                c = pointXYZ(2, 2)
                                d = pointXYZ(0, 0)
                                e = pointXYZ(0, 1)
                                f = pointXYZ(0, 2)
                            Case 4
                                '   Line from 1 (12) to 2 and 3 
                                a = pointXYZ(0, 0)
                                b = pointXYZ(0, 1)
                                c = pointXYZ(0, 2)
                                ' tmp is the value difference along the edge from vertex 1 to
                                ' vertex 2. It is non-zero only when the table picks an edge whose
                                ' ends lie on opposite sides of the level.
                                tmp = v(2) - v(1)
                                d = (v(2) * pointXYZ(1, 0) - v(1) * pointXYZ(2, 0)) / tmp
                                e = (v(2) * pointXYZ(1, 1) - v(1) * pointXYZ(2, 1)) / tmp
                                f = (v(2) * pointXYZ(1, 2) - v(1) * pointXYZ(2, 2)) / tmp
                            Case 5
                                '   Line from 2 (01) to 1 and 3 
                                a = pointXYZ(1, 0)
                                b = pointXYZ(1, 1)
                                c = pointXYZ(1, 2)
                                tmp = v(0) - v(2)
                                d = (v(0) * pointXYZ(2, 0) - v(2) * pointXYZ(0, 0)) / tmp
                                e = (v(0) * pointXYZ(2, 1) - v(2) * pointXYZ(0, 1)) / tmp
                                f = (v(0) * pointXYZ(2, 2) - v(2) * pointXYZ(0, 2)) / tmp
                            Case 6
                                '   Line from 3 (20) to 1 and 2 
                                a = pointXYZ(2, 0)
                                b = pointXYZ(2, 1)
                                c = pointXYZ(2, 2)
                                tmp = v(1) - v(0)
                                d = (v(1) * pointXYZ(0, 0) - v(0) * pointXYZ(1, 0)) / tmp
                                e = (v(1) * pointXYZ(0, 1) - v(0) * pointXYZ(1, 1)) / tmp
                                f = (v(1) * pointXYZ(0, 2) - v(0) * pointXYZ(1, 2)) / tmp
                            Case 7
                                '   Line from the grid segment between 1 (12) and 3 (20) over to the 
                                '   grid segment between 1 (12) and 2 (01)
                                tmp = v(1) - v(0)
                                a = (v(1) * pointXYZ(0, 0) - v(0) * pointXYZ(1, 0)) / tmp
                                b = (v(1) * pointXYZ(0, 1) - v(0) * pointXYZ(1, 1)) / tmp
                                c = (v(1) * pointXYZ(0, 2) - v(0) * pointXYZ(1, 2)) / tmp

                                ' tmp must be recomputed for the second edge. The first
                                ' denominator belongs to edge 0–1 and would misplace the exit
                                ' point.
                                tmp = v(2) - v(1)
                                d = (v(2) * pointXYZ(1, 0) - v(1) * pointXYZ(2, 0)) / tmp
                                e = (v(2) * pointXYZ(1, 1) - v(1) * pointXYZ(2, 1)) / tmp
                                f = (v(2) * pointXYZ(1, 2) - v(1) * pointXYZ(2, 2)) / tmp
                            Case 8
                                '   Line from the grid segment between 2 (01) and 1 (12) over to the 
                                '   grid segment between 2 (01) and 3 (20)
                                tmp = v(2) - v(1)
                                a = (v(2) * pointXYZ(1, 0) - v(1) * pointXYZ(2, 0)) / tmp
                                b = (v(2) * pointXYZ(1, 1) - v(1) * pointXYZ(2, 1)) / tmp
                                c = (v(2) * pointXYZ(1, 2) - v(1) * pointXYZ(2, 2)) / tmp

                                tmp = v(0) - v(2)
                                d = (v(0) * pointXYZ(2, 0) - v(2) * pointXYZ(0, 0)) / tmp
                                e = (v(0) * pointXYZ(2, 1) - v(2) * pointXYZ(0, 1)) / tmp
                                f = (v(0) * pointXYZ(2, 2) - v(2) * pointXYZ(0, 2)) / tmp
                            Case 9
                                '   Line from the grid segment between 2 (01) and 3 (20) over to the 
                                '   grid segment between 3 (20) and 1 (12)
                                tmp = v(0) - v(2)
                                a = (v(0) * pointXYZ(2, 0) - v(2) * pointXYZ(0, 0)) / tmp
                                b = (v(0) * pointXYZ(2, 1) - v(2) * pointXYZ(0, 1)) / tmp
                                c = (v(0) * pointXYZ(2, 2) - v(2) * pointXYZ(0, 2)) / tmp

                                tmp = v(1) - v(0)
                                d = (v(1) * pointXYZ(0, 0) - v(0) * pointXYZ(1, 0)) / tmp
                                e = (v(1) * pointXYZ(0, 1) - v(0) * pointXYZ(1, 1)) / tmp
                                f = (v(1) * pointXYZ(0, 2) - v(0) * pointXYZ(1, 2)) / tmp
                        End Select

                        'Contour lines for grids are stored in 
                        'in the variables a/b/c and d/e/f
                        'We will save the contour line segement into the structure LineSegments

                        'Set original color, it is extended with each node until the color changes, doing this avoids duplicates
                        lines(iz_Renamed).OverrideColor = False
                        lines(iz_Renamed).Color = settings.GetColorMap().ContourColor(contourLevel_Renamed)
                        ' The 0.0001 tolerance is applied to a Single difference against 1.0F.
                        If settings.IsFOSContour And Math.Abs(contourLevel_Renamed - 1.0F) <= 0.0001 Then
                            'Reset color for bold line if node
                            lines(iz_Renamed).OverrideColor = True
                            lines(iz_Renamed).Color(0) = 0
                            lines(iz_Renamed).Color(1) = 0
                            lines(iz_Renamed).Color(2) = 0

                        End If

                        ' With Option Strict Off, the Double from Math.Sqrt is narrowed to Single
                        ' implicitly.
                        iy_Renamed = System.Math.Sqrt((a - d) * (a - d) + (b - e) * (b - e) + (c - f) * (c - f))

                        If Not iy_Renamed = 0 Then

                            lines(iz_Renamed).Add(New Geometry.ContourLineSegmentd(iy_Renamed, regionNumber, a, b, c, d, e, f))
                            lines(iz_Renamed).LineLength = lines(iz_Renamed).LineLength + iy_Renamed

                        End If

                    End If

                Next iz_Renamed

            End If

        End Sub

        ''' <summary>
        ''' Double-precision 3D form. It follows the same rules as the Single version, including no
        ''' 1000 limit.
        ''' </summary>
        Public Shared Sub CalculateContourLine3D_Segment(ByVal lines As Geometry.ContourLinesd, ByVal settings As SYMENIABaseClass.SYMENIAContourSettings, ByVal contourValue() As Double, ByVal regionNumber As Integer, ByVal pointXYZ(,) As Double, ByVal pointValues() As Double)

            Dim ix_Renamed As Integer
            Dim iy_Renamed As Double
            Dim iz_Renamed As Integer
            Dim t As Integer

            Dim contourLevel_Renamed As Double

            Dim v(2) As Double

            Dim tmp As Double
            Dim maxValue, minValue As Double
            Dim a, b, c, d, e, f As Double

            Dim d0, d1, d2 As Integer

            'Search for the min and max point values
            maxValue = System.Math.Max(pointValues(0), pointValues(1))
            maxValue = System.Math.Max(maxValue, pointValues(2))
            minValue = System.Math.Min(pointValues(0), pointValues(1))
            minValue = System.Math.Min(minValue, pointValues(2))

            'If min > all contour values or if max < min contour value -> this triangle does not have any contour values
            'If element max=Single.MaxValue -> dry element

            If maxValue >= contourValue(0) And minValue <= contourValue(contourValue.Length - 1) And maxValue < Double.MaxValue Then

                For iz_Renamed = 0 To contourValue.Length - 1


                    contourLevel_Renamed = contourValue(iz_Renamed)
                    'Check on values of the triangle
                    If (minValue <= contourLevel_Renamed) And (contourLevel_Renamed <= maxValue) Then

                        'Contrary we have at least one point to draw
                        'Normalization of the values
                        For ix_Renamed = 0 To 2
                            v(ix_Renamed) = pointValues(ix_Renamed) - contourLevel_Renamed
                        Next ix_Renamed

                        d0 = 0
                        d1 = 0
                        d2 = 0

                        If v(0) > 0.0 Then
                            d0 = 1
                        ElseIf v(0) < 0.0 Then
                            d0 = -1
                        End If
                        If v(1) > 0.0 Then
                            d1 = 1
                        ElseIf v(1) < 0.0 Then
                            d1 = -1
                        End If
                        If v(2) > 0.0 Then
                            d2 = 1
                        ElseIf v(2) < 0.0 Then
                            d2 = -1
                        End If

                        'Next step is to find the edges of the grid which are cut by the contour inside
                        'We save entry and exit point of the contour already in local vars a/b/c and d/e/f

                        t = caseTabLine()(d0 + 1, d1 + 1, d2 + 1)
                        Select Case t
                            Case 0
                                Continue For
                            Case 1
                                '   Line from 1 (12) to 2 (01) - refer "Dreiecke.vsd"
                                a = pointXYZ(0, 0)
                                b = pointXYZ(0, 1)
                                c = pointXYZ(0, 2)
                                d = pointXYZ(1, 0)
                                e = pointXYZ(1, 1)
                                f = pointXYZ(1, 2)
                            Case 2
                                '   Line from 2 (01) to 3 (20) - refer "Dreiecke.vsd"
                                a = pointXYZ(1, 0)
                                b = pointXYZ(1, 1)
                                c = pointXYZ(1, 2)
                                d = pointXYZ(2, 0)
                                e = pointXYZ(2, 1)
                                f = pointXYZ(2, 2)
                            Case 3
                                '   Line from 3 (20) to 1 (12) - refer "Dreiecke.vsd"
                                a = pointXYZ(2, 0)
                                b = pointXYZ(2, 1)
                                c = pointXYZ(2, 2)
                                d = pointXYZ(0, 0)
                                e = pointXYZ(0, 1)
                                f = pointXYZ(0, 2)
                            Case 4
                                '   Line from 1 (12) to 2 and 3 
                                a = pointXYZ(0, 0)
                                b = pointXYZ(0, 1)
                                c = pointXYZ(0, 2)
                                tmp = v(2) - v(1)
                                d = (v(2) * pointXYZ(1, 0) - v(1) * pointXYZ(2, 0)) / tmp
                                e = (v(2) * pointXYZ(1, 1) - v(1) * pointXYZ(2, 1)) / tmp
                                f = (v(2) * pointXYZ(1, 2) - v(1) * pointXYZ(2, 2)) / tmp
                            Case 5
                                '   Line from 2 (01) to 1 and 3 
                                a = pointXYZ(1, 0)
                                b = pointXYZ(1, 1)
                                c = pointXYZ(1, 2)
                                tmp = v(0) - v(2)
                                d = (v(0) * pointXYZ(2, 0) - v(2) * pointXYZ(0, 0)) / tmp
                                e = (v(0) * pointXYZ(2, 1) - v(2) * pointXYZ(0, 1)) / tmp
                                f = (v(0) * pointXYZ(2, 2) - v(2) * pointXYZ(0, 2)) / tmp
                            Case 6
                                '   Line from 3 (20) to 1 and 2 
                                a = pointXYZ(2, 0)
                                b = pointXYZ(2, 1)
                                c = pointXYZ(2, 2)
                                tmp = v(1) - v(0)
                                d = (v(1) * pointXYZ(0, 0) - v(0) * pointXYZ(1, 0)) / tmp
                                e = (v(1) * pointXYZ(0, 1) - v(0) * pointXYZ(1, 1)) / tmp
                                f = (v(1) * pointXYZ(0, 2) - v(0) * pointXYZ(1, 2)) / tmp
                            Case 7
                                '   Line from the grid segment between 1 (12) and 3 (20) over to the 
                                '   grid segment between 1 (12) and 2 (01)
                                tmp = v(1) - v(0)
                                a = (v(1) * pointXYZ(0, 0) - v(0) * pointXYZ(1, 0)) / tmp
                                b = (v(1) * pointXYZ(0, 1) - v(0) * pointXYZ(1, 1)) / tmp
                                c = (v(1) * pointXYZ(0, 2) - v(0) * pointXYZ(1, 2)) / tmp

                                tmp = v(2) - v(1)
                                d = (v(2) * pointXYZ(1, 0) - v(1) * pointXYZ(2, 0)) / tmp
                                e = (v(2) * pointXYZ(1, 1) - v(1) * pointXYZ(2, 1)) / tmp
                                f = (v(2) * pointXYZ(1, 2) - v(1) * pointXYZ(2, 2)) / tmp
                            Case 8
                                '   Line from the grid segment between 2 (01) and 1 (12) over to the 
                                '   grid segment between 2 (01) and 3 (20)
                                tmp = v(2) - v(1)
                                a = (v(2) * pointXYZ(1, 0) - v(1) * pointXYZ(2, 0)) / tmp
                                b = (v(2) * pointXYZ(1, 1) - v(1) * pointXYZ(2, 1)) / tmp
                                c = (v(2) * pointXYZ(1, 2) - v(1) * pointXYZ(2, 2)) / tmp

                                tmp = v(0) - v(2)
                                d = (v(0) * pointXYZ(2, 0) - v(2) * pointXYZ(0, 0)) / tmp
                                e = (v(0) * pointXYZ(2, 1) - v(2) * pointXYZ(0, 1)) / tmp
                                f = (v(0) * pointXYZ(2, 2) - v(2) * pointXYZ(0, 2)) / tmp
                            Case 9
                                '   Line from the grid segment between 2 (01) and 3 (20) over to the 
                                '   grid segment between 3 (20) and 1 (12)
                                tmp = v(0) - v(2)
                                a = (v(0) * pointXYZ(2, 0) - v(2) * pointXYZ(0, 0)) / tmp
                                b = (v(0) * pointXYZ(2, 1) - v(2) * pointXYZ(0, 1)) / tmp
                                c = (v(0) * pointXYZ(2, 2) - v(2) * pointXYZ(0, 2)) / tmp

                                tmp = v(1) - v(0)
                                d = (v(1) * pointXYZ(0, 0) - v(0) * pointXYZ(1, 0)) / tmp
                                e = (v(1) * pointXYZ(0, 1) - v(0) * pointXYZ(1, 1)) / tmp
                                f = (v(1) * pointXYZ(0, 2) - v(0) * pointXYZ(1, 2)) / tmp
                        End Select

                        'Contour lines for grids are stored in 
                        'in the variables a/b/c and d/e/f
                        'We will save the contour line segement into the structure LineSegments

                        'Set original color, it is extended with each node until the color changes, doing this avoids duplicates
                        lines(iz_Renamed).OverrideColor = False
                        ' The level is narrowed with CSng before the colour lookup, unlike the 2D
                        ' Double version.
                        lines(iz_Renamed).Color = settings.GetColorMap().ContourColor(CSng(contourLevel_Renamed))
                        If settings.IsFOSContour And Math.Abs(contourLevel_Renamed - 1.0) <= 0.0001 Then
                            'Reset color for bold line if node
                            lines(iz_Renamed).OverrideColor = True
                            lines(iz_Renamed).Color(0) = 0
                            lines(iz_Renamed).Color(1) = 0
                            lines(iz_Renamed).Color(2) = 0

                        End If

                        iy_Renamed = System.Math.Sqrt((a - d) * (a - d) + (b - e) * (b - e) + (c - f) * (c - f))

                        If Not iy_Renamed = 0 Then

                            lines(iz_Renamed).Add(New Geometry.ContourLineSegmentd(iy_Renamed, regionNumber, a, b, c, d, e, f))
                            lines(iz_Renamed).LineLength = lines(iz_Renamed).LineLength + iy_Renamed

                        End If

                    End If

                Next iz_Renamed

            End If

        End Sub

        ''' <summary>
        ''' Fills one triangle with a single colour chosen from averageValue. The map index assumes
        ''' ColorLevels are evenly spaced between the first and last entry.
        ''' </summary>
        Public Shared Sub CalculateContourFlood2D_Triangle(ByVal fill As Geometry.ContourFilld, ByVal settings As SYMENIABaseClass.SYMENIAContourSettings, ByVal contourValue() As Single, ByVal regionNumber As Integer, ByVal regionColor() As Byte, ByVal pointXY(,) As Single, ByVal averageValue As Single)

            Dim colorNumber As Integer
            Dim contourColor() As Byte
            Dim steps As Double

            ' For example, ColorLevels from 0 to 10 with 11 entries give steps = 1, and an
            ' averageValue of 3.4 then rounds to index 3.
            steps = (settings.GetColorMap().ColorLevels(settings.GetColorMap().ColorLevels.Length - 1) - settings.GetColorMap().ColorLevels(0)) / (settings.GetColorMap().ColorLevels.Length - 1)

            colorNumber = 0

            ' steps is zero when the first and last colour levels are equal, and index 0 is then
            ' used. Math.Round rounds halves to even, so 2.5 steps gives index 2 and 3.5 gives
            ' index 4.
            If steps <> 0 Then colorNumber = System.Math.Round((averageValue - settings.GetColorMap().ColorLevels(0)) / steps)

            contourColor = settings.GetColorMap().TheColorFromIndex(colorNumber)

            ' Only values strictly outside the contour range are recoloured; a value equal to the
            ' first or last level keeps its map colour. In factor-of-safety mode, a value above
            ' 1000 is painted white ahead of any custom bounding colour.
            If averageValue < contourValue(0) Then

                If settings.IsFOSContour AndAlso averageValue > 1000 Then

                    contourColor(0) = 255
                    contourColor(1) = 255
                    contourColor(2) = 255

                ElseIf settings.CustomMinBoundingColor Then

                    ' regionColor must hold at least three bytes; only the first three are copied.
                    contourColor(0) = regionColor(0)
                    contourColor(1) = regionColor(1)
                    contourColor(2) = regionColor(2)

                End If

            ElseIf averageValue > contourValue(contourValue.Length - 1) Then

                If settings.IsFOSContour AndAlso averageValue > 1000 Then

                    contourColor(0) = 255
                    contourColor(1) = 255
                    contourColor(2) = 255

                ElseIf settings.CustomMaxBoundingColor Then

                    contourColor(0) = regionColor(0)
                    contourColor(1) = regionColor(1)
                    contourColor(2) = regionColor(2)

                End If

            End If

            ' The vertices are passed in array order, so the triangle keeps the winding it was
            ' given.
            fill.Add(New Geometry.ContourFillTriangled(regionNumber, contourColor, pointXY(0, 0), pointXY(0, 1), pointXY(1, 0), pointXY(1, 1), pointXY(2, 0), pointXY(2, 1)))

        End Sub


        ''' <summary>
        ''' Double-precision form of the same fill rule. The colour index, the bounding colours and
        ''' the white above 1000 all match the Single version.
        ''' </summary>
        Public Shared Sub CalculateContourFlood2D_Triangle(ByVal fill As Geometry.ContourFilld, ByVal settings As SYMENIABaseClass.SYMENIAContourSettings, ByVal contourValue() As Double, ByVal regionNumber As Integer, ByVal regionColor() As Byte, ByVal pointXY(,) As Double, ByVal averageValue As Double)

            Dim colorNumber As Integer
            Dim contourColor() As Byte
            Dim steps As Double

            steps = (settings.GetColorMap().ColorLevels(settings.GetColorMap().ColorLevels.Length - 1) - settings.GetColorMap().ColorLevels(0)) / (settings.GetColorMap().ColorLevels.Length - 1)

            colorNumber = 0

            If steps <> 0 Then colorNumber = System.Math.Round((averageValue - settings.GetColorMap().ColorLevels(0)) / steps)

            contourColor = settings.GetColorMap().TheColorFromIndex(colorNumber)

            If averageValue < contourValue(0) Then

                If settings.IsFOSContour AndAlso averageValue > 1000 Then

                    contourColor(0) = 255
                    contourColor(1) = 255
                    contourColor(2) = 255

                ElseIf settings.CustomMinBoundingColor Then

                    contourColor(0) = regionColor(0)
                    contourColor(1) = regionColor(1)
                    contourColor(2) = regionColor(2)

                End If


            ElseIf averageValue > contourValue(contourValue.Length - 1) Then

                If settings.IsFOSContour AndAlso averageValue > 1000 Then

                    contourColor(0) = 255
                    contourColor(1) = 255
                    contourColor(2) = 255

                ElseIf settings.CustomMaxBoundingColor Then

                    contourColor(0) = regionColor(0)
                    contourColor(1) = regionColor(1)
                    contourColor(2) = regionColor(2)

                End If

            End If

            fill.Add(New Geometry.ContourFillTriangled(regionNumber, contourColor, pointXY(0, 0), pointXY(0, 1), pointXY(1, 0), pointXY(1, 1), pointXY(2, 0), pointXY(2, 1)))

        End Sub

    End Class

End Class
End Namespace
