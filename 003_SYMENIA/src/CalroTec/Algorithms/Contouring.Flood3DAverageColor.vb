' Colors one contour triangle and appends it to a fill collection, with three overloads for Single
' or Double vertices, contour levels and average value. Each overload takes the base color from
' the settings' color map at the triangle's average value. When the average lies outside the first
' and last contour levels, the color is replaced by white or by the region color. The three
' vertices are then added as a filled triangle tagged with the region number.
Imports System.Runtime.InteropServices
Imports SYMENIA.CalroTec
Imports SYMENIA.SYMENIABaseClass
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
	Partial Public Class Contouring

		Partial Private Class ContouringCalculator
            ''' <summary>
            ''' Overload for Single vertices and contour levels. pointXYZ must hold at least three
            ''' rows (vertices) by three columns (x, y, z). contourValue must be non-empty.
            ''' regionColor and the mapped color need at least three bytes.
            ''' </summary>
            Public Overloads Shared Sub CalculateContourFlood3D_Triangle(ByVal fill As ContourFilld, ByVal settings As SYMENIAContourSettings _
                                                        , ByVal contourValue() As Single, ByVal regionNumber As Integer, ByVal regionColor As Byte() _
                                                        , ByVal pointXYZ(,) As Single, ByVal averageValue As Single)
                ' The overrides below write directly into the array that AverageColor returns.
                Dim color As Byte() = settings.GetColorMap().AverageColor(averageValue)

                ' The comparisons are strict, so an average exactly equal to the first or last
                ' level keeps its map color. Example: levels 1 to 5 and average 5 gives the map
                ' color; average 0.5 can be overridden.
                If averageValue < contourValue(0) Then
                    ' Under a FOS contour, an out-of-range average above 1000 is painted white
                    ' (255, 255, 255) before the custom bounding colors are considered. Below the
                    ' range, this applies only when the first level itself exceeds 1000.
                    If settings.IsFOSContour AndAlso averageValue > 1000.0F Then
                        color(0) = 255
                        color(1) = 255
                        color(2) = 255
                    Else
                        ' Only the first three bytes are copied from regionColor, so any fourth
                        ' byte of the mapped color is kept.
                        If settings.CustomMinBoundingColor Then
                            color(0) = regionColor(0) : color(1) = regionColor(1) : color(2) = regionColor(2)
                        End If
                    End If
                ElseIf averageValue > contourValue(contourValue.Length - 1) Then
                    ' Example: a FOS contour with levels 0.5 to 1.5 and average 2000 gives white.
                    ' With average 800, it gives the region color if CustomMaxBoundingColor is
                    ' set, otherwise the map color.
                    If settings.IsFOSContour AndAlso averageValue > 1000.0F Then
                        color(0) = 255
                        color(1) = 255
                        color(2) = 255
                    Else
                        If settings.CustomMaxBoundingColor Then
                            color(0) = regionColor(0) : color(1) = regionColor(1) : color(2) = regionColor(2)
                        End If
                    End If
                End If
                ' Single coordinates are widened with CDbl because the triangle is built from
                ' Double values.
                fill.Add(New ContourFillTriangled(regionNumber, color _
                                        , CDbl(pointXYZ(0, 0)), CDbl(pointXYZ(0, 1)), CDbl(pointXYZ(0, 2)) _
                                        , CDbl(pointXYZ(1, 0)), CDbl(pointXYZ(1, 1)), CDbl(pointXYZ(1, 2)) _
                                        , CDbl(pointXYZ(2, 0)), CDbl(pointXYZ(2, 1)), CDbl(pointXYZ(2, 2))))
            End Sub

            ''' <summary>
            ''' Same coloring rules as the Single overload, but the vertices are already Double and
            ''' are passed through unchanged.
            ''' </summary>
            Public Overloads Shared Sub CalculateContourFlood3D_Triangle(ByVal fill As ContourFilld, ByVal settings As SYMENIAContourSettings _
                                                        , ByVal contourValue() As Single, ByVal regionNumber As Integer, ByVal regionColor As Byte() _
                                                        , ByVal pointXYZ(,) As Double, ByVal averageValue As Single)
                Dim color As Byte() = settings.GetColorMap().AverageColor(averageValue)

                If averageValue < contourValue(0) Then
                    If settings.IsFOSContour AndAlso averageValue > 1000.0F Then
                        color(0) = 255
                        color(1) = 255
                        color(2) = 255
                    Else
                        If settings.CustomMinBoundingColor Then
                            color(0) = regionColor(0) : color(1) = regionColor(1) : color(2) = regionColor(2)
                        End If
                    End If
                ElseIf averageValue > contourValue(contourValue.Length - 1) Then
                    If settings.IsFOSContour AndAlso averageValue > 1000.0F Then
                        color(0) = 255
                        color(1) = 255
                        color(2) = 255
                    Else
                        If settings.CustomMaxBoundingColor Then
                            color(0) = regionColor(0) : color(1) = regionColor(1) : color(2) = regionColor(2)
                        End If
                    End If
                End If
                ' The vertex order is kept as row 0, 1, 2, so the triangle's winding follows the
                ' caller's layout.
                fill.Add(New ContourFillTriangled(regionNumber, color _
                                        , pointXYZ(0, 0), pointXYZ(0, 1), pointXYZ(0, 2) _
                                        , pointXYZ(1, 0), pointXYZ(1, 1), pointXYZ(1, 2) _
                                        , pointXYZ(2, 0), pointXYZ(2, 1), pointXYZ(2, 2)))
            End Sub
            ''' <summary>
            ''' Overload for Double contour levels and Double average. Range and FOS comparisons are
            ''' done in Double precision.
            ''' </summary>
            Public Overloads Shared Sub CalculateContourFlood3D_Triangle(ByVal fill As ContourFilld, ByVal settings As SYMENIAContourSettings _
                                                        , ByVal contourValue() As Double, ByVal regionNumber As Integer, ByVal regionColor As Byte() _
                                                        , ByVal pointXYZ(,) As Double, ByVal averageValue As Double)
                ' The average is narrowed to Single only for the color map lookup. The map color
                ' can therefore differ slightly from the Double value used for the range checks.
                Dim color As Byte() = settings.GetColorMap().AverageColor(CSng(averageValue))

                If averageValue < contourValue(0) Then
                    If settings.IsFOSContour AndAlso averageValue > 1000.0 Then
                        color(0) = 255
                        color(1) = 255
                        color(2) = 255
                    Else
                        If settings.CustomMinBoundingColor Then
                            color(0) = regionColor(0) : color(1) = regionColor(1) : color(2) = regionColor(2)
                        End If
                    End If
                ElseIf averageValue > contourValue(contourValue.Length - 1) Then
                    If settings.IsFOSContour AndAlso averageValue > 1000.0 Then
                        color(0) = 255
                        color(1) = 255
                        color(2) = 255
                    Else
                        If settings.CustomMaxBoundingColor Then
                            color(0) = regionColor(0) : color(1) = regionColor(1) : color(2) = regionColor(2)
                        End If
                    End If
                End If
                ' Vertices are passed in row order (x, y, z per row), the same as in the other
                ' overloads.
                fill.Add(New ContourFillTriangled(regionNumber, color _
                                        , pointXYZ(0, 0), pointXYZ(0, 1), pointXYZ(0, 2) _
                                        , pointXYZ(1, 0), pointXYZ(1, 1), pointXYZ(1, 2) _
                                        , pointXYZ(2, 0), pointXYZ(2, 1), pointXYZ(2, 2)))
            End Sub
		End Class

	End Class

End Namespace
