' Computes volumes and related plan and sloped areas between elevation surfaces inside a 2D
' boundary polygon. The shared methods estimate the volume between two triangulated surfaces by
' sampling both on a regular grid. That grid is refined until the average of an upper and a lower
' bound settles within a tolerance. The shared methods can also cache one surface's samples once
' and then measure fills against a level repeatedly. The instance methods work on gridded surfaces
' prepared by Initialize: they walk the grid cell by cell, split each cell into two triangles,
' clip the pieces to the polygon with the Clipper library in integer coordinates, and sum each
' piece into a RESULT. Initialize must run first, because every integer conversion is offset from
' the first X and Y of surface 0 and scaled by its decimal places.
Imports System.IO
Imports System.Threading
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.SVSFEModels
Namespace CalroTec.Algorithms
''' <summary>
''' The class holds stateless shared routines next to per-instance state: the working surface
''' collection, the decimal places used to scale coordinates into Clipper's integer space, and a
''' validity flag. The shared routines need no instance. The instance routines read _surfaces and
''' _decimalPlaces, so they depend on Initialize having run.
''' </summary>
<Serializable()>
Public Class Volumesd
    ''' <summary>
    ''' Fills results with the volume between the surface triangulated by upPoints/upIndexes and the
    ''' one from downPoints/downIndexes, inside boundary. A node grid is refined pass by pass until
    ''' consecutive averages differ by no more than percentError percent. results is rewritten at
    ''' the end of every completed pass, so another thread reading it sees the latest pass. An abort
    ''' stops the method before the current pass writes anything.
    ''' </summary>
    Public Shared Sub getVolume(upPoints As Polygon3d, upIndexes As List(Of Integer), downPoints As Polygon3d, downIndexes As List(Of Integer), boundary As Polygon2d, percentError As Double,
                                overlapOption As OVERLAP_OPTION, ByRef abort As Boolean, results As SYMENIAConceptualModelSource.VolumeCalculationResults)
        'Find the boundary box
        Dim boundingbox As New BoundingBox2d(boundary)
        ' Rounding the box to 3 decimals can move the grid origin by up to 0.0005. For example,
        ' 12.34567 becomes 12.346, so the outer nodes can sit a hair inside or outside the true
        ' box.
        Dim boundary_MinX As Double = Math.Round(boundingbox.MinX, 3)
        Dim boundary_MinY As Double = Math.Round(boundingbox.MinY, 3)

        ' sx/sy and nx/ny hold the low and high corners of the cell being visited. They are
        ' declared once and reused by every pass.
        Dim sx As Double, nx As Double, sy As Double, ny As Double
        Dim boundary_MaxX As Double = Math.Round(boundingbox.MaxX, 3)
        Dim boundary_MaxY As Double = Math.Round(boundingbox.MaxY, 3)

        ' percentdif is the relative change of the averaged volume between consecutive passes. It
        ' both chooses the next refinement step and ends the loop.
        Dim percentdif As Double
        Dim average As Double
        'This is the initial refinement size the size is
        'RowRefNum*ColumnRefNum
        Dim ColumnRefNum As Integer = 10
        Dim RowRefNum As Integer = 10
        'iterations here indicates the number of times the area has been refined
        Dim iterations As Integer = 0
        ' refinementLevel is a fractional exponent: the grid side is 10 times Floor(2^level).
        ' Level 0 gives 10. Level 0.5 gives Floor(1.414) = 1, so still 10. Level 1 gives 20. Level
        ' 1.5 gives Floor(2.83) = 2, so 20. Level 2 gives 40.
        Dim refinementLevel As Double = 0
        ' previousAverage starts at 0, so the first pass measures |(a - 0) / a| = 1, a 100%
        ' change, for any non-zero average. With percentError below 100 the loop therefore runs at
        ' least twice.
        Dim previousAverage As Double = 0

        'build the quad/oct tree for 3D polygon
        Dim topQuadTree As LooseQuadtree(Of Polygon3d) = Miscellaneous.BuildQuadTree(upPoints, upIndexes, 1, False)
        'If cancellation pending, abort
        If abort Then
            ' abort is ByRef, so this reads the caller's variable as it is at this moment.
            ' Returning here leaves results as the caller passed it.
            Return
        End If

        ' Both trees are built once and shared by every refinement pass; only the sample positions
        ' change between passes.
        Dim bottomQuadTree As LooseQuadtree(Of Polygon3d) = Miscellaneous.BuildQuadTree(downPoints, downIndexes, 1, False)
        ' Each pass samples (Column_refinement+1) x (Row_refinement+1) nodes on both surfaces. It
        ' then sums two bounding volumes over the cells whose centres fall inside boundary and
        ' publishes them to results.
        Do
            'Determine the number of rows and columns in this iteration of refinement
            Dim Column_refinement As Integer = ColumnRefNum * CInt(Math.Floor(Math.Pow(2, refinementLevel)))
            Dim Row_refinement As Integer = RowRefNum * CInt(Math.Floor(Math.Pow(2, refinementLevel)))
            ' squareSizeX/Y are cell widths, not counts. For a box spanning 0..100 at level 1 the
            ' width is 100 / 20 = 5 units.
            Dim squareSizeX As Double = (boundary_MaxX - boundary_MinX) / Column_refinement
            Dim squareSizeY As Double = (boundary_MaxY - boundary_MinY) / Row_refinement

            ' VB array bounds are inclusive, so each array holds one more node than there are
            ' cells in each direction. That lets cell (i, j) read nodes i+1 and j+1 without
            ' leaving the array.
            Dim botSurfaceElevations(Column_refinement, Row_refinement) As Double
            Dim topSurfaceElevations(Column_refinement, Row_refinement) As Double

            'Calculate the elevation values at the required nodes
            'Then thread the loop
            Dim findElevation = Sub(index As Integer)
                                    ' The flat Parallel.For index is unpacked with rows varying
                                    ' fastest. With Row_refinement = 10 there are 11 rows per
                                    ' column, so index 25 gives col 25 \ 11 = 2 and row 25 Mod 11
                                    ' = 3. Each index maps to one distinct (col, row), so no two
                                    ' parallel iterations write the same array slot.
                                    Dim col As Integer = index \ (Row_refinement + 1)
                                    Dim row As Integer = index Mod (Row_refinement + 1)
                                    ' These node positions use the same formula as the cell
                                    ' corners in the volume loop, so node (i, j) and the corner
                                    ' sx, sy of cell (i, j) coincide exactly.
                                    Dim x As Double = col * squareSizeX + boundary_MinX
                                    Dim y As Double = row * squareSizeY + boundary_MinY
                                    ' Both surfaces are sampled at the same node, so the per-cell
                                    ' comparison below pairs top and bottom corner by corner.
                                    topSurfaceElevations(col, row) = Miscellaneous.GetTheElevationFromQuadTree(topQuadTree, x, y)
                                    botSurfaceElevations(col, row) = Miscellaneous.GetTheElevationFromQuadTree(bottomQuadTree, x, y)
                                End Sub
            ' Parallel.For returns only after all iterations finish. The sequential volume loop
            ' below therefore reads fully filled arrays.
            Parallel.For(0, (Column_refinement + 1) * (Row_refinement + 1), findElevation)

            'Begin The volume calculation
            Dim volume1 As Double
            ' volume1 uses the highest top corner minus the lowest bottom corner, and volume2 the
            ' lowest top minus the highest bottom. results reports volume1 as UpperBound and
            ' volume2 as LowerBound. Under POSITIVE volume1 is the larger; under NEGATIVE the
            ' magnitudes come out the other way round.
            Dim volume2 As Double
            Dim TopElevationMax As Double, TopElevationMin As Double, BottomElevationMin As Double, BottomElevationMax As Double
            ' Both sums restart at zero each pass, so a pass's result never mixes with the
            ' previous, coarser grid.
            volume1 = 0.0
            volume2 = 0.0
            For i As Integer = 0 To Column_refinement - 1 Step 1
                For j As Integer = 0 To Row_refinement - 1 Step 1
                    ' Cell corners are recomputed from the index instead of being accumulated, so
                    ' rounding cannot drift along a row or column.
                    sx = i * squareSizeX + boundary_MinX
                    sy = j * squareSizeY + boundary_MinY
                    nx = (i + 1) * squareSizeX + boundary_MinX
                    ny = (j + 1) * squareSizeY + boundary_MinY
                    Dim cx As Double = (sx + nx) / 2
                    Dim cy As Double = (sy + ny) / 2
                    ' Only the cell centre is tested. A cell straddling the boundary counts with
                    ' its full area when its centre is inside and not at all otherwise. Finer
                    ' grids shrink both this edge effect and the min/max corner spread.
                    If boundary.PointInside(cx, cy) Then
                        ' With the 5 x 5 cells of the earlier example, this area is 25 for every
                        ' cell.
                        Dim cellArea As Double = (nx - sx) * (ny - sy)
                        'Calculate the volume for all these levels
                        BottomElevationMin = getMinValue(botSurfaceElevations(i, j), botSurfaceElevations(i + 1, j), botSurfaceElevations(i, j + 1), botSurfaceElevations(i + 1, j + 1))
                        ' These helpers drop NaN corners. A cell with some NaN corners still
                        ' counts using the rest, while a surface with all four corners NaN yields
                        ' NaN and the cell is skipped by the tests below.
                        BottomElevationMax = getMaxValue(botSurfaceElevations(i, j), botSurfaceElevations(i + 1, j), botSurfaceElevations(i, j + 1), botSurfaceElevations(i + 1, j + 1))
                        TopElevationMax = getMaxValue(topSurfaceElevations(i, j), topSurfaceElevations(i + 1, j), topSurfaceElevations(i, j + 1), topSurfaceElevations(i + 1, j + 1))
                        TopElevationMin = getMinValue(topSurfaceElevations(i, j), topSurfaceElevations(i + 1, j), topSurfaceElevations(i, j + 1), topSurfaceElevations(i + 1, j + 1))

                        ' getMaxValue and getMinValue return NaN for exactly the same corner sets.
                        ' So this test and the one for volume2 pass or fail together.
                        If Not Double.IsNaN(TopElevationMax) AndAlso Not Double.IsNaN(BottomElevationMin) Then
                            ' Example: top corners 5, 6, 5, 6 and bottom corners 2, 3, 2, 3 give 6
                            ' - 2 = 4 here, against 5 - 3 = 2 for volume2.
                            Dim elevationDiff As Double = TopElevationMax - BottomElevationMin
                            'Now decide on the option chosen
                            Select Case (overlapOption)
                                ' Example for a thickness of -2: POSITIVE gives 0, NEGATIVE gives
                                ' 2 and SUM_ABSOLUTE gives 2. SUM_SIGNED has no statements and
                                ' keeps -2, so parts where the top is below cancel parts where it
                                ' is above.
                                Case OVERLAP_OPTION.POSITIVE
                                    elevationDiff = If(elevationDiff > 0, elevationDiff, 0.0)
                                Case OVERLAP_OPTION.NEGATIVE
                                    elevationDiff = If(elevationDiff < 0, -elevationDiff, 0.0)
                                Case OVERLAP_OPTION.SUM_ABSOLUTE
                                    elevationDiff = Math.Abs(elevationDiff)
                                Case OVERLAP_OPTION.SUM_SIGNED
                            End Select
                            ' A thickness of 1.5 over a cell of area 25 adds 37.5.
                            volume1 += elevationDiff * cellArea
                        End If

                        If Not Double.IsNaN(TopElevationMin) AndAlso Not Double.IsNaN(BottomElevationMax) Then
                            ' This is the thinnest thickness the four corners allow; the same
                            ' overlap rule is applied to it as to volume1.
                            Dim elevationDiff As Double = TopElevationMin - BottomElevationMax
                            'Now decide on the option chosen
                            Select Case (overlapOption)
                                Case OVERLAP_OPTION.POSITIVE
                                    elevationDiff = If(elevationDiff > 0, elevationDiff, 0.0)
                                Case OVERLAP_OPTION.NEGATIVE
                                    elevationDiff = If(elevationDiff < 0, -elevationDiff, 0.0)
                                Case OVERLAP_OPTION.SUM_ABSOLUTE
                                    elevationDiff = Math.Abs(elevationDiff)
                                Case OVERLAP_OPTION.SUM_SIGNED
                            End Select
                            ' It uses the same cell area as volume1, so the gap between the two
                            ' sums comes only from the corner spread inside each cell.
                            volume2 += elevationDiff * cellArea
                        End If
                    End If
                Next
                ' Abort is checked once per column of cells. Leaving here drops this pass's
                ' partial sums, and results keeps the previous pass's values.
                If abort Then
                    Exit Sub
                End If
            Next

            'Check for convergence
            average = (volume1 + volume2) / 2
            ' Example: averages of 100 and then 104 give |4 / 104| ≈ 0.0385, i.e. 3.85%. An
            ' average of 0 makes the quotient NaN; NaN > tolerance is false, so the loop stops
            ' after writing NaN into PercentError.
            percentdif = Math.Abs((average - previousAverage) / average)
            previousAverage = average

            ' Within 1.3 times the tolerance the level grows by 0.5 instead of 1. With
            ' percentError 1 the tolerance is 0.01, and a change of 0.012 is under 0.013, so the
            ' step is halved. The loop still continues, because 0.012 > 0.01.
            If percentdif < (percentError / 100) * 1.3 Then
                refinementLevel += 0.5
            Else
                refinementLevel += 1
            End If
            ' The iteration count written to results includes the first pass, which is compared
            ' against the starting average of 0.
            iterations += 1
            ' Bounds and volume are rounded to 3 decimals, while PercentError is stored unrounded
            ' as a percentage.
            results.Iterations = iterations
            results.LowerBound = Math.Round(volume2, 3)
            results.PercentError = percentdif * 100
            results.UpperBound = Math.Round(volume1, 3)
            results.Volume = Math.Round(average, 3)
        Loop While percentdif > (percentError / 100)
    End Sub

    ''' <summary>
    ''' Samples the triangulated surface on a square node grid over boundary's bounding box and
    ''' returns the node Z values through botSurfaceElevations. getVolumeCached rederives the same
    ''' grid, so it must be given the same index count, boundary and refinement. Nodes with no
    ''' triangle under them are stored as NaN.
    ''' </summary>
    Public Shared Sub CacheVolume(downPoints As Polygon3d, downIndexes As List(Of Integer), boundary As Polygon2d, refinement As Integer, ByRef botSurfaceElevations As Double(,))
        Dim boundingbox As BoundingBox2d = New BoundingBox2d(boundary)
        Dim x As Double
        Dim y As Double
        Dim botsurfaceelevation As Double
        Dim tmptriangle As New Polygon3d
        Dim topcenter As Vector2d
        Dim boundary_MinX As Double = Math.Round(boundingbox.MinX, 3)
        Dim boundary_MinY As Double = Math.Round(boundingbox.MinY, 3)
        Dim boundary_MaxX As Double = Math.Round(boundingbox.MaxX, 3)
        Dim boundary_MaxY As Double = Math.Round(boundingbox.MaxY, 3)

        ' Example: 1200 indexes give 400 triangles; Sqrt gives 20, and 20 \ 4 = 5. CInt rounds and
        ' \ truncates, so 12 triangles give Sqrt 3.46, then 3 \ 4 = 0, and a grid with no cells.
        ' 13 triangles give Sqrt 3.61, CInt 4 and RefNum 1.
        Dim RefNum As Integer = CInt(Math.Sqrt(downIndexes.Count \ 3)) \ 4
        ' The tree is built once per call and queried for every node below.
        Dim newsurfacetree As LooseQuadtree(Of Polygon3d) = Miscellaneous.BuildQuadTree(downPoints, downIndexes, 1, False)
        ' Although named like sizes, these are integer cell counts. With RefNum 5 and refinement 2
        ' the grid is 5 * 4 = 20 cells per side, while MetricX/MetricY below are the cell widths.
        Dim SquareSizeX As Integer = RefNum * CInt(Math.Pow(2, refinement))
        Dim SquareSizeY As Integer = RefNum * CInt(Math.Pow(2, refinement))
        ' The division is Double by Integer, so a count of 0 gives an infinite width rather than
        ' an exception.
        Dim MetricX As Double = (boundary_MaxX - boundary_MinX) / SquareSizeX
        Dim MetricY As Double = (boundary_MaxY - boundary_MinY) / SquareSizeY
        ' The array is ByRef, so ReDim replaces the caller's array outright and discards any
        ' previous cache. The new array holds (count+1) x (count+1) nodes.
        ReDim botSurfaceElevations(SquareSizeX, SquareSizeY)
        ' The loop runs over nodes, not cells, so both bounds are inclusive to match the array.
        For i = 0 To SquareSizeX
            For j = 0 To SquareSizeY
                x = i * MetricX + boundary_MinX
                y = j * MetricY + boundary_MinY
                tmptriangle.Clear()
                topcenter = New Vector2d(x, y)
                ' The triangle found under the node supplies the plane from which Z is
                ' interpolated at the node's x, y.
                tmptriangle = Miscellaneous.GetTheTriangleFromQuadTree(newsurfacetree, topcenter)
                If tmptriangle.Count > 0 Then
                    botsurfaceelevation = tmptriangle(0).GetZValueFromTriangle(tmptriangle(1), tmptriangle(2), topcenter.X, topcenter.Y)
                Else
                    ' NaN marks a node without data; getVolumeCached's min/max helpers skip it.
                    botsurfaceelevation = Double.NaN
                End If
                botSurfaceElevations(i, j) = botsurfaceelevation
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns the volume between level height and the cached surface inside boundary, counting
    ''' only where the surface lies below height. For each cell whose centre is inside, one estimate
    ''' uses height minus the lowest cached corner and the other height minus the highest, each
    ''' clamped at 0; the result is their mean. A derived grid larger than the cached array indexes
    ''' past its end.
    ''' </summary>
    Public Shared Function getVolumeCached(height As Double, downPoints As Polygon3d, downIndexes As List(Of Integer), boundary As Polygon2d,
                                           botSurfaceElevations As Double(,), refinement As Integer) As Double
        'Find the boundary box
        Dim boundingbox As BoundingBox2d = New BoundingBox2d(boundary)
        Dim boundary_MinX As Double = Math.Round(boundingbox.MinX, 3)
        Dim boundary_MinY As Double = Math.Round(boundingbox.MinY, 3)
        Dim boundary_MaxX As Double = Math.Round(boundingbox.MaxX, 3)
        Dim boundary_MaxY As Double = Math.Round(boundingbox.MaxY, 3)
        ' Same derivation as CacheVolume, so SquareSizeX here equals the upper array bound
        ' produced there when the inputs match.
        Dim RefNum As Integer = CInt(Math.Sqrt(downIndexes.Count \ 3)) \ 4
        Dim SquareSizeX As Integer = RefNum * CInt(Math.Pow(2, refinement))
        Dim SquareSizeY As Integer = RefNum * CInt(Math.Pow(2, refinement))
        Dim MetricX As Double = (boundary_MaxX - boundary_MinX) / SquareSizeX
        Dim MetricY As Double = (boundary_MaxY - boundary_MinY) / SquareSizeY
        Dim sx As Double, nx As Double, sy As Double, ny As Double
        'Sum the volumes of all components to get the total volume
        'The refinement is implemented on an area basis, so that the error is proportional to the area increase
        Dim volume1 As Double = 0.0
        Dim volume2 As Double = 0.0

        Dim BottomElevationMax As Double, TopElevationSurface As Double, TopElevation As Double, BottomElevation As Double
        ' Cells run from 0 to count-1 so that corner i+1 stays within the node array.
        For i As Integer = 0 To SquareSizeX - 1 Step 1
            For j As Integer = 0 To SquareSizeY - 1 Step 1
                sx = i * MetricX + boundary_MinX
                sy = j * MetricY + boundary_MinY
                nx = (i + 1) * MetricX + boundary_MinX
                ny = (j + 1) * MetricY + boundary_MinY

                'Check within boundary first
                If boundary.PointInsidePolygon((sx + nx) / 2, (sy + ny) / 2) = True Then
                    ' Only the cell centre is tested against the polygon, so a cell counts whole
                    ' or not at all.
                    Dim cellArea As Double = (nx - sx) * (ny - sy)

                    'Calculate the volume for all these levels
                    TopElevation = getMinValue(botSurfaceElevations(i, j), botSurfaceElevations(i + 1, j), botSurfaceElevations(i, j + 1), botSurfaceElevations(i + 1, j + 1))
                    ' Despite the names, TopElevation holds the lowest cached corner and
                    ' BottomElevation the highest. volume1 below is therefore the thicker estimate
                    ' and volume2 the thinner.
                    BottomElevation = getMaxValue(botSurfaceElevations(i, j), botSurfaceElevations(i + 1, j), botSurfaceElevations(i, j + 1), botSurfaceElevations(i + 1, j + 1))

                    ' Both level variables take the same height. A NaN height fails both tests in
                    ' every cell, so the function returns 0.
                    BottomElevationMax = height
                    TopElevationSurface = height

                    If (Double.IsNaN(BottomElevationMax) = False) AndAlso (Double.IsNaN(TopElevation) = False) Then
                        ' Example: corners 1, 2, 3, 4 with height 3 over a cell of area 2 add (3 -
                        ' 1) * 2 = 4 to volume1. They add Max(0, 3 - 4) * 2 = 0 to volume2, so the
                        ' cell contributes 2 to the returned mean.
                        volume1 += (Math.Max(0, (BottomElevationMax - TopElevation)) * cellArea)
                    End If

                    If (Double.IsNaN(TopElevationSurface) = False) AndAlso (Double.IsNaN(BottomElevation) = False) Then
                        ' Max(0, ...) drops cells whose highest corner is above height instead of
                        ' letting them subtract volume.
                        volume2 += (Math.Max(0, (TopElevationSurface - BottomElevation)) * cellArea)
                    End If
                End If
            Next
        Next

        ' The result is 0 when no cell centre is inside boundary or every cell is skipped for NaN.
        Return (volume1 + volume2) / 2
    End Function

    ''' <summary>
    ''' Returns the maximum of the non-NaN entries, or NaN when the list is empty or holds only NaN,
    ''' so callers can test for NaN as "no data". A Nothing list throws at the For Each.
    ''' </summary>
    Private Shared Function getMaxValue(vallist As List(Of Double)) As Double
        Dim ulist As New List(Of Double)
        For Each l In vallist
            If Double.IsNaN(l) Then
                Continue For
            End If
            ulist.Add(l)
        Next
        ' The NaN return is what lets the grid loops skip a cell with a single IsNaN test.
        If ulist.Count = 0 Then
            Return Double.NaN
        ElseIf ulist.Count = 1 Then
            Return ulist(0)
        End If
        Dim maxvalue As Double = ulist(0)
        For i = 1 To ulist.Count - 1
            maxvalue = Math.Max(maxvalue, ulist(i))
        Next
        Return maxvalue
    End Function

    ''' <summary>
    ''' Returns the minimum of the non-NaN entries under the same rules as the list version of
    ''' getMaxValue: NaN for an empty or all-NaN list.
    ''' </summary>
    Private Shared Function getMinValue(vallist As List(Of Double)) As Double
        Dim ulist As New List(Of Double)
        For Each l In vallist
            If Double.IsNaN(l) Then
                Continue For
            End If
            ulist.Add(l)
        Next
        If ulist.Count = 0 Then
            Return Double.NaN
        ElseIf ulist.Count = 1 Then
            Return ulist(0)
        End If
        Dim minvalue As Double = ulist(0)
        For i = 1 To ulist.Count - 1
            minvalue = Math.Min(minvalue, ulist(i))
        Next
        Return minvalue
    End Function
    ''' <summary>
    ''' Four-corner variant used by the grid loops. Corners 3, NaN, 7, 5 give 7, and four NaNs give
    ''' NaN.
    ''' </summary>
    Private Shared Function getMaxValue(val1 As Double, val2 As Double, val3 As Double, val4 As Double) As Double
        Dim ulist As New List(Of Double)
        If Double.IsNaN(val1) = False Then
            ulist.Add(val1)
        End If
        If Double.IsNaN(val2) = False Then
            ulist.Add(val2)
        End If
        If Double.IsNaN(val3) = False Then
            ulist.Add(val3)
        End If
        If Double.IsNaN(val4) = False Then
            ulist.Add(val4)
        End If
        If ulist.Count = 0 Then
            Return Double.NaN
        ElseIf ulist.Count = 1 Then
            Return ulist(0)
        End If
        Dim maxvalue As Double = ulist(0)
        For i = 1 To ulist.Count - 1
            maxvalue = Math.Max(maxvalue, ulist(i))
        Next
        Return maxvalue
    End Function
    ''' <summary>
    ''' Four-corner minimum. Corners 3, NaN, 7, 5 give 3, and four NaNs give NaN.
    ''' </summary>
    Private Shared Function getMinValue(val1 As Double, val2 As Double, val3 As Double, val4 As Double) As Double
        Dim ulist As New List(Of Double)
        If Double.IsNaN(val1) = False Then
            ulist.Add(val1)
        End If
        If Double.IsNaN(val2) = False Then
            ulist.Add(val2)
        End If
        If Double.IsNaN(val3) = False Then
            ulist.Add(val3)
        End If
        If Double.IsNaN(val4) = False Then
            ulist.Add(val4)
        End If
        If ulist.Count = 0 Then
            Return Double.NaN
        ElseIf ulist.Count = 1 Then
            Return ulist(0)
        End If
        Dim minvalue As Double = ulist(0)
        For i = 1 To ulist.Count - 1
            minvalue = Math.Min(minvalue, ulist(i))
        Next
        Return minvalue
    End Function


    ''' <summary>
    ''' Reset at the start of Initialize and set to True only at its end, so an exception during
    ''' grid-line merging leaves it False.
    ''' </summary>
    Private _isValid As Boolean = False
    ''' <summary>
    ''' The working surface collection that Initialize fills and edits. Its element 0 also supplies
    ''' the origin for every integer coordinate conversion.
    ''' </summary>
    Private _surfaces As GriddCollection = New GriddCollection
    ''' <summary>
    ''' Decimal places kept when coordinates are scaled into Clipper integers. A value of 3 gives a
    ''' resolution of 0.001, which is also the match tolerance used in Intersection.
    ''' </summary>
    Private _decimalPlaces As Integer = 0


    ''' <summary>
    ''' Starts with an empty collection. The conversion helpers index _surfaces(0), so Initialize
    ''' must be called before the instance volume methods.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Brings the DATA surfaces onto a common set of grid lines. The distinct X and Y values of all
    ''' non-empty DATA surfaces are gathered, sorted and inserted into each DATA surface of
    ''' _surfaces. TwoSurfaces needs equal node counts and matching cell corners, which this merging
    ''' is meant to provide.
    ''' </summary>
    Public Sub Initialize(surfaces As GriddCollection, decimalPlaces As Integer)
        _isValid = False

        ' The working collection is rebuilt from the argument before any line is inserted.
        _surfaces = New GriddCollection(surfaces)

        ' Lines are compared by exact Double equality, so 1.0 and 1.0000001 are kept as two
        ' separate lines.
        Dim unique_x = New List(Of Double)
        Dim unique_y = New List(Of Double)
        For Each surface As Gridd In surfaces
            ' Only DATA surfaces with nodes in both directions contribute lines. CONSTANT surfaces
            ' have no grid and are skipped here and in the insert loop.
            If surface.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA AndAlso surface.NX > 0 AndAlso surface.NY > 0 Then
                For Each x As Double In surface.X
                    If Not unique_x.Contains(x) Then
                        unique_x.Add(x)
                    End If
                Next

                For Each y As Double In surface.Y
                    If Not unique_y.Contains(y) Then
                        unique_y.Add(y)
                    End If
                Next
            End If
        Next

        ' Sorted ascending, so lines are inserted in order and the scan of a secondary surface
        ' below meets x before any larger X.
        unique_x.Sort()
        unique_y.Sort()

        ' Add any grid line not present
        For Each surface As Gridd In _surfaces
            If surface.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
                ' Find matching/bounding surface
                For Each x As Double In unique_x
                    ' sz stays Nothing when x lies inside this surface's own X range. For a line
                    ' outside it, values are taken from _surfaces(surface.ID - 1).
                    Dim sz As Double() = Nothing
                    If x < surface.X(0) OrElse x > surface.X(surface.NX - 1) AndAlso surface.ID > 0 Then
                        ' Find and interpolate from secondary surface
                        Dim sec = _surfaces(surface.ID - 1)
                        Select Case sec.SurfaceOption
                            Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA
                                ' Scans the secondary surface's X values in order. Meeting an X
                                ' greater than x before an exact match throws, so the secondary
                                ' surface must already carry line x. If every X is smaller, the
                                ' loop ends with sz still Nothing.
                                For i As Integer = 0 To sec.NX - 1

                                    If sec.X(i) > x Then
                                        Throw New InvalidDataException("This should not happen!")
                                    End If

                                    If sec.X(i) = x Then
                                        ' The copied column has one value per Y line of the
                                        ' secondary surface, read from sec.Z(i, j).
                                        sz = New Double(sec.NY - 1) {}
                                        For j As Integer = 0 To sz.Length - 1
                                            sz(j) = sec.Z(i, j)
                                        Next
                                        Exit For
                                    End If
                                Next

                            ' A CONSTANT secondary surface supplies its constant for every entry
                            ' of the new column.
                            Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT
                                sz = New Double(sec.NY - 1) {}
                                For i As Integer = 0 To sz.Length - 1
                                    sz(i) = sec.SurfaceConstant
                                Next


                        End Select
                    End If

                    ' Called for each collected x, including lines this surface already has. sz is
                    ' Nothing unless a secondary column was found.
                    surface.InsertGridLineX(x, sz)
                Next


                ' The Y pass repeats the X pass along the other axis and runs after this surface's
                ' X lines are inserted.
                For Each y As Double In unique_y

                    Dim sz As Double() = Nothing
                    If y < surface.Y(0) OrElse y > surface.Y(surface.NY - 1) AndAlso surface.ID > 0 Then
                        ' Find and interpolate from secondary surface
                        ' and insert along y
                        Dim sec = _surfaces(surface.ID - 1)
                        Select Case sec.SurfaceOption
                            Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA
                                ' Same ordered scan as for X: an exact match on Y copies a row,
                                ' and a larger Y met first throws.
                                For j As Integer = 0 To sec.NY - 1
                                    If sec.Y(j) > y Then
                                        Throw New InvalidDataException("This should not happen!")
                                    End If

                                    If sec.Y(j) = y Then
                                        ' The copied row has one value per X line of the secondary
                                        ' surface, read from sec.Z(i, j) with j fixed.
                                        sz = New Double(sec.NX - 1) {}
                                        For i As Integer = 0 To sz.Length - 1
                                            sz(i) = sec.Z(i, j)
                                        Next

                                        Exit For
                                    End If
                                Next

                            Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT
                                sz = New Double(sec.NX - 1) {}
                                For i As Integer = 0 To sz.Length - 1
                                    sz(i) = sec.SurfaceConstant
                                Next
                        End Select
                    End If

                    ' As with X, every collected y is passed in, with Nothing when no secondary
                    ' row was found.
                    surface.InsertGridLineY(y, sz)
                Next
            End If
        Next

        ' Stored after the merge, together with the final flag below.
        _decimalPlaces = decimalPlaces


        _isValid = True
    End Sub

    ''' <summary>
    ''' Shifts by the first X and Y of surface 0 and scales by 10^_decimalPlaces. Example: with
    ''' origin (1000, 2000) and 3 decimals, (1000.1234, 2000.5) becomes (123, 500). CLng rounds to
    ''' the nearest integer with ties to even, and a value beyond the Long range throws
    ''' OverflowException.
    ''' </summary>
    Private Function DataToIntPoint(x As Double, y As Double) As Clipper.IntPoint
        Return New Clipper.IntPoint(CLng((x - _surfaces(0).X(0)) * 10 ^ _decimalPlaces), CLng((y - _surfaces(0).Y(0)) * 10 ^ _decimalPlaces), 0)
    End Function

    ''' <summary>
    ''' Same mapping as DataToIntPoint for a 2D point. Points fed into one Clipper call must share
    ''' this origin and scale, or the shapes would not line up.
    ''' </summary>
    Private Function Vector2dToIntPoint(p As Vector2d) As Clipper.IntPoint
        Return New Clipper.IntPoint(CLng((p.X - _surfaces(0).X(0)) * 10 ^ _decimalPlaces), CLng((p.Y - _surfaces(0).Y(0)) * 10 ^ _decimalPlaces), 0)
    End Function

    ''' <summary>
    ''' Only X and Y are mapped. Z is recovered afterwards, either by matching X/Y in Intersection
    ''' or by evaluating a plane.
    ''' </summary>
    Private Function Vector3dToIntPoint(p As Vector3d) As Clipper.IntPoint
        Return New Clipper.IntPoint(CLng((p.X - _surfaces(0).X(0)) * 10 ^ _decimalPlaces), CLng((p.Y - _surfaces(0).Y(0)) * 10 ^ _decimalPlaces), 0)
    End Function

    ''' <summary>
    ''' Inverse mapping: 123 with 3 decimals and origin 1000 gives 1000.123. Detail finer than
    ''' 10^-_decimalPlaces is lost in a round trip.
    ''' </summary>
    Private Function IntPointToVector2d(p As Clipper.IntPoint) As Vector2d
        Return New Vector2d(p.X / 10 ^ _decimalPlaces + _surfaces(0).X(0), p.Y / 10 ^ _decimalPlaces + _surfaces(0).Y(0))
    End Function

    ''' <summary>
    ''' Z is NaN because integer points carry no elevation. Callers fill it from a plane equation or
    ''' from a matching region vertex.
    ''' </summary>
    Private Function IntPointToVector3d(p As Clipper.IntPoint) As Vector3d
        Return New Vector3d(p.X / 10 ^ _decimalPlaces + _surfaces(0).X(0), p.Y / 10 ^ _decimalPlaces + _surfaces(0).Y(0), Double.NaN)
    End Function




    ''' <summary>
    ''' Returns the volume and areas between two surfaces of _surfaces inside polygon, with offset
    ''' added as extra thickness over the counted plan area. Pairs that involve a CONSTANT surface
    ''' are solved in closed form or handed to SurfaceToElevation or ElevationToSurface. Two DATA
    ''' surfaces are walked cell by cell on their shared grid. When intersectionPolygons is
    ''' supplied, the lines where the surfaces meet are assembled into polygons, clipped to polygon
    ''' and added to the list.
    ''' </summary>
    Public Function TwoSurfaces(topSurface As Integer, bottomSurface As Integer, polygon As Polygon2d, offset As Double, Optional ByRef intersectionPolygons As List(Of Polygon3d) = Nothing) As RESULT
        ' Indices are positions in _surfaces. Anything outside 0..Count-1 throws before any work
        ' is done.
        If topSurface >= _surfaces.Count OrElse topSurface < 0 Then
            Throw New ArgumentException("Invalid top surface ID {" & topSurface & "}", "Volumes")
        End If

        If bottomSurface >= _surfaces.Count OrElse bottomSurface < 0 Then
            Throw New ArgumentException("Invalid bottom surface ID {" & bottomSurface & "}", "Volumes")
        End If

        Dim surfaceTop As Gridd = _surfaces(topSurface)
        Dim surfaceBot As Gridd = _surfaces(bottomSurface)

        ' All RESULT fields start at 0, and the DATA branch adds each cell's contribution into
        ' them.
        Dim totalResult As New RESULT

        If surfaceTop.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT AndAlso surfaceBot.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT Then
            ' Closed form: plan area times the constant gap plus offset, with no clamping, so a
            ' top constant below the bottom gives a negative volume. Example: area 50, constants
            ' 12 and 10, offset 0.5 give 50 * 2.5 = 125. The plan and surface areas are equal
            ' because both surfaces are flat.
            totalResult.Volume += polygon.Area * (surfaceTop.SurfaceConstant - surfaceBot.SurfaceConstant + offset)
            totalResult.TopArea = polygon.Area
            totalResult.TopSurfaceArea = polygon.Area
            totalResult.BottomArea = polygon.Area
            totalResult.BottomSurfaceArea = polygon.Area
            If intersectionPolygons IsNot Nothing Then
                ' Two constants produce no meeting line here, so the caller's list comes back
                ' empty.
                intersectionPolygons.Clear()
            End If
            Return totalResult
        ElseIf surfaceTop.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA AndAlso surfaceBot.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT Then
            ' Passing the bottom constant as an elevation reduces this pair to the one-surface
            ' case.
            totalResult = SurfaceToElevation(topSurface, surfaceBot.SurfaceConstant, polygon, offset, intersectionPolygons)
            Return totalResult
        ElseIf surfaceTop.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT AndAlso surfaceBot.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
            ' The mirror case: the top constant becomes a level above a gridded bottom.
            totalResult = ElevationToSurface(surfaceTop.SurfaceConstant, bottomSurface, polygon, offset, intersectionPolygons)
            Return totalResult
        ElseIf surfaceTop.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA AndAlso surfaceBot.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
            ' In both cases it should be equal now, but if not create all combinations
            ' and loop over as well
            If surfaceBot.NX <> surfaceTop.NX OrElse surfaceBot.NY <> surfaceTop.NY Then
                ' Equal node counts are checked here. Matching coordinates are checked per cell
                ' below, at two opposite corners.
                Throw New ArgumentException("Surface top/bottom combination {" & [Enum].GetName(GetType(GeneralDEF.SURFACE_DEFINITION_OPTIONS), surfaceTop.SurfaceOption) & ", " & [Enum].GetName(GetType(GeneralDEF.SURFACE_DEFINITION_OPTIONS), surfaceBot.SurfaceOption) & "} must have identical grids", "Volumes")
            End If

            ' Collects the line segments where the surfaces touch or cross, across all cells, for
            ' the polygon assembly after the loop.
            Dim pls As New PolygonLineSegmentsd

            ' Loop over all cells
            For i As Integer = 0 To surfaceBot.NY - 2

                ' i walks the second index of Point and j the first, covering (NY-1) x (NX-1)
                ' cells.
                For j As Integer = 0 To surfaceBot.NX - 2

                    ' Get the coordinates of the cell
                    Dim p00 As Vector3d = surfaceBot.Point(j, i)
                    ' Corner naming: p01 advances the first Point index, p10 the second and p11
                    ' both. p02 and p20 reach two nodes ahead and serve only as plane vertices for
                    ' inter5 and inter4. On the last row or column they fall back to p01 and p10.
                    Dim p01 As Vector3d = surfaceBot.Point(j + 1, i)
                    Dim p10 As Vector3d = surfaceBot.Point(j, i + 1)
                    Dim p11 As Vector3d = surfaceBot.Point(j + 1, i + 1)
                    Dim p02 As Vector3d = p01
                    If i < surfaceBot.NY - 2 Then
                        p02 = surfaceBot.Point(j, i + 2)
                    End If
                    Dim p20 As Vector3d = p10
                    If j < surfaceBot.NX - 2 Then
                        p20 = surfaceBot.Point(j + 2, i)
                    End If

                    ' The top corners use the same indices, so pt00 and p00 share X and Y when the
                    ' grids match.
                    Dim pt00 As Vector3d = surfaceTop.Point(j, i)
                    Dim pt01 As Vector3d = surfaceTop.Point(j + 1, i)
                    Dim pt10 As Vector3d = surfaceTop.Point(j, i + 1)
                    Dim pt11 As Vector3d = surfaceTop.Point(j + 1, i + 1)
                    Dim pt02 As Vector3d = pt01
                    If i < surfaceTop.NY - 2 Then
                        pt02 = surfaceTop.Point(j, i + 2)
                    End If
                    Dim pt20 As Vector3d = pt10
                    If j < surfaceTop.NX - 2 Then
                        pt20 = surfaceTop.Point(j + 2, i)
                    End If

                    ' Only two opposite corners are compared, by exact equality, relying on
                    ' Initialize having given both grids identical coordinates.
                    If p00.X <> pt00.X OrElse
                       p00.Y <> pt00.Y OrElse
                       p11.X <> pt11.X OrElse
                       p11.Y <> pt11.Y Then
                        Throw New ArgumentException("Surface top/bottom combination {" & [Enum].GetName(GetType(GeneralDEF.SURFACE_DEFINITION_OPTIONS), surfaceTop.SurfaceOption) & ", " & [Enum].GetName(GetType(GeneralDEF.SURFACE_DEFINITION_OPTIONS), surfaceBot.SurfaceOption) & "} must have identical grids", "Volumes")
                    End If

                    ' A cell with any NaN corner on either surface adds nothing, not even touching
                    ' segments.
                    If Not Double.IsNaN(p00.Z) AndAlso Not Double.IsNaN(p01.Z) AndAlso Not Double.IsNaN(p10.Z) AndAlso Not Double.IsNaN(p11.Z) AndAlso
                       Not Double.IsNaN(pt00.Z) AndAlso Not Double.IsNaN(pt01.Z) AndAlso Not Double.IsNaN(pt10.Z) AndAlso Not Double.IsNaN(pt11.Z) Then
                        ' ONLY RETURN THE UPPER PART AS THE VOLUME CAN BE ZERO
                        If pt00.Z >= p00.Z AndAlso pt01.Z >= p01.Z AndAlso pt10.Z >= p10.Z AndAlso pt11.Z >= p11.Z Then
                            ' z is the lowest of all eight corner Z values, a common datum below
                            ' both surfaces. The top prism above z - offset minus the bottom prism
                            ' above z leaves the material between them plus offset times the plan
                            ' area.
                            Dim zm As Double = Math.Min(Math.Min(Math.Min(p00.Z, p01.Z), p10.Z), p11.Z)
                            Dim zt As Double = Math.Min(Math.Min(Math.Min(pt00.Z, pt01.Z), pt10.Z), pt11.Z)

                            ' Example: a flat top at 5, a flat bottom at 2, clipped area 4 and
                            ' offset 0 give z = 2, r1 = 4 * (5 - 2) = 12 and r0 = 0, so the volume
                            ' is 12.
                            Dim z As Double = Math.Min(zm, zt)

                            ' Calculate throws if a top corner lies below z - offset. That happens
                            ' with a negative offset whose size exceeds the gap between z and the
                            ' lowest top corner.
                            Dim r1 As RESULT = Calculate(pt00, pt01, pt10, pt11, z - offset, polygon)
                            totalResult.Volume += r1.Volume
                            totalResult.TopArea += r1.TopArea
                            totalResult.TopSurfaceArea += r1.TopSurfaceArea

                            ' Only bottom areas are taken from this call and only top areas from
                            ' the call above, so each area total counts the cell once. The bottom
                            ' cell is the surface passed here, so its slope area is TopSurfaceArea.
                            Dim r0 As RESULT = Calculate(p00, p01, p10, p11, z, polygon)
                            ' Subtracting the bottom prism leaves only the space between the two
                            ' surfaces in the running total.
                            totalResult.Volume -= r0.Volume
                            totalResult.BottomArea += r0.BottomArea
                            totalResult.BottomSurfaceArea += r0.TopSurfaceArea

                            ' Records where top and bottom coincide at corners. Two adjacent equal
                            ' corners, with the other two different, add that cell edge. Three
                            ' equal corners add the diagonal that avoids the differing one:
                            ' p01-p10 when p00 or p11 differs, p00-p11 when p01 or p10 differs.
                            ' Other patterns add nothing.
                            If pt00.Z = p00.Z AndAlso pt01.Z = p01.Z AndAlso pt10.Z <> p10.Z AndAlso pt11.Z <> p11.Z Then
                                pls.Add(pt00, pt01)
                            End If
                            If pt00.Z = p00.Z AndAlso pt10.Z = p10.Z AndAlso pt01.Z <> p01.Z AndAlso pt11.Z <> p11.Z Then
                                pls.Add(pt00, pt10)
                            End If
                            If pt01.Z = p01.Z AndAlso pt11.Z = p11.Z AndAlso pt00.Z <> p00.Z AndAlso pt10.Z <> p10.Z Then
                                pls.Add(pt01, pt11)
                            End If
                            If pt10.Z = p10.Z AndAlso pt11.Z = p11.Z AndAlso pt00.Z <> p00.Z AndAlso pt01.Z <> p01.Z Then
                                pls.Add(pt10, pt11)
                            End If
                            If pt00.Z = p00.Z AndAlso pt01.Z = p01.Z AndAlso pt10.Z = p10.Z AndAlso pt11.Z <> p11.Z Then
                                pls.Add(pt01, pt10)
                            End If
                            If pt00.Z = p00.Z AndAlso pt01.Z = p01.Z AndAlso pt10.Z <> p10.Z AndAlso pt11.Z = p11.Z Then
                                pls.Add(pt00, pt11)
                            End If
                            If pt00.Z = p00.Z AndAlso pt01.Z <> p01.Z AndAlso pt10.Z = p10.Z AndAlso pt11.Z = p11.Z Then
                                pls.Add(pt00, pt11)
                            End If
                            If pt00.Z <> p00.Z AndAlso pt01.Z = p01.Z AndAlso pt10.Z = p10.Z AndAlso pt11.Z = p11.Z Then
                                pls.Add(pt01, pt10)
                            End If

                        ElseIf pt00.Z <= p00.Z AndAlso pt01.Z <= p01.Z AndAlso pt10.Z <= p10.Z AndAlso pt11.Z <= p11.Z Then
                            ' Top at or below bottom everywhere in the cell: no volume is counted,
                            ' but coincident corners are recorded with the same eight tests so the
                            ' touching lines stay connected across cells.
                            If pt00.Z = p00.Z AndAlso pt01.Z = p01.Z AndAlso pt10.Z <> p10.Z AndAlso pt11.Z <> p11.Z Then
                                pls.Add(pt00, pt01)
                            End If
                            If pt00.Z = p00.Z AndAlso pt10.Z = p10.Z AndAlso pt01.Z <> p01.Z AndAlso pt11.Z <> p11.Z Then
                                pls.Add(pt00, pt10)
                            End If
                            If pt01.Z = p01.Z AndAlso pt11.Z = p11.Z AndAlso pt00.Z <> p00.Z AndAlso pt10.Z <> p10.Z Then
                                pls.Add(pt01, pt11)
                            End If
                            If pt10.Z = p10.Z AndAlso pt11.Z = p11.Z AndAlso pt00.Z <> p00.Z AndAlso pt01.Z <> p01.Z Then
                                pls.Add(pt10, pt11)
                            End If
                            If pt00.Z = p00.Z AndAlso pt01.Z = p01.Z AndAlso pt10.Z = p10.Z AndAlso pt11.Z <> p11.Z Then
                                pls.Add(pt01, pt10)
                            End If
                            If pt00.Z = p00.Z AndAlso pt01.Z = p01.Z AndAlso pt10.Z <> p10.Z AndAlso pt11.Z = p11.Z Then
                                pls.Add(pt00, pt11)
                            End If
                            If pt00.Z = p00.Z AndAlso pt01.Z <> p01.Z AndAlso pt10.Z = p10.Z AndAlso pt11.Z = p11.Z Then
                                pls.Add(pt00, pt11)
                            End If
                            If pt00.Z <> p00.Z AndAlso pt01.Z = p01.Z AndAlso pt10.Z = p10.Z AndAlso pt11.Z = p11.Z Then
                                pls.Add(pt01, pt10)
                            End If

                        Else
                            ' CROSSES OVER
                            Dim p1 As New Vector3d
                            ' The surfaces cross inside the cell, which is split along the p01-p10
                            ' diagonal into triangles (p00, p01, p10) and (p01, p10, p11). p1, p2
                            ' and p3 are where top edges pt00-pt01, pt00-pt10 and pt01-pt10 pierce
                            ' the bottom plane through p00, p01, p10. p4 and p5 are where
                            ' pt01-pt11 and pt10-pt11 pierce the planes through p01, p20, p11 and
                            ' p02, p10, p11.
                            Dim p2 As New Vector3d
                            Dim p3 As New Vector3d
                            Dim p4 As New Vector3d
                            Dim p5 As New Vector3d

                            ' Each call writes its point only through the ByRef argument, and the
                            ' point is read only in branches where the matching flag is True.
                            Dim inter1 As Boolean = LinePlaneIntersected(p00, p01, p10, pt00, pt01, p1)
                            Dim inter2 As Boolean = LinePlaneIntersected(p00, p01, p10, pt00, pt10, p2)
                            Dim inter3 As Boolean = LinePlaneIntersected(p00, p01, p10, pt01, pt10, p3)
                            Dim inter4 As Boolean = LinePlaneIntersected(p01, p20, p11, pt01, pt11, p4)
                            Dim inter5 As Boolean = LinePlaneIntersected(p02, p10, p11, pt10, pt11, p5)

                            ' Crossings on both edges from corner 00 cut the first triangle into a
                            ' triangle at p00 and a quadrilateral p01, p1, p2, p10. The piece
                            ' where the top lies above the bottom at its corner is the one
                            ' measured.
                            If inter1 AndAlso inter2 Then
                                pls.Add(p1, p2)

                                If pt00.Z > p00.Z Then
                                    Dim zm As Double = Math.Max(Math.Max(p00.Z, p1.Z), p2.Z)
                                    Dim a0 As Double
                                    Dim b0 As Double
                                    Dim z0 As Double
                                    ' a0 is the piece's plan area inside polygon, b0 its sloped
                                    ' area on the bottom plane and z0 the area-weighted mean
                                    ' bottom elevation over that clipped area.
                                    TriangleClippedArea(p00, p1, p2, polygon, a0, b0, z0)

                                    Dim b1 As Double
                                    Dim z1 As Double
                                    ' The top piece has the same footprint, since pt00 shares X/Y
                                    ' with p00 and p1, p2 are shared, so a0 comes back with the
                                    ' same value. b1 and z1 describe the top plane through pt00,
                                    ' p1, p2.
                                    TriangleClippedArea(pt00, p1, p2, polygon, a0, b1, z1)

                                    ' Mean thickness times plan area, plus offset over the same
                                    ' area, with a negative mean difference clamped to 0. Example:
                                    ' a0 = 2, z1 = 4.5, z0 = 3.5 and offset 0 add 2.
                                    totalResult.Volume += a0 * (offset + Math.Max(z1 - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b1
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                Else
                                    Dim zm As Double = Math.Max(Math.Max(Math.Max(p01.Z, p1.Z), p2.Z), p10.Z)
                                    Dim a0 As Double
                                    Dim b0 As Double
                                    Dim z0 As Double
                                    ' The quadrilateral takes its plane from its first three
                                    ' points, p01, p1 and p2, which all lie on the bottom plane.
                                    ' The fourth point only shapes the clipped footprint.
                                    Triangle4ClippedArea(p01, p1, p2, p10, polygon, a0, b0, z0)

                                    Dim b1 As Double
                                    Dim z1 As Double
                                    ' For the top, pt01, p1 and p2 lie on the top surface, since
                                    ' the crossing points sit on top edges, so z1 is a top mean.
                                    Triangle4ClippedArea(pt01, p1, p2, pt10, polygon, a0, b1, z1)

                                    totalResult.Volume += a0 * (offset + Math.Max(z1 - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b1
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                End If
                            ElseIf inter1 AndAlso inter3 Then
                                ' Crossings on edge 00-01 and the diagonal isolate corner p01. The
                                ' triangle piece is (p01, p1, p3) and the remaining piece is p00,
                                ' p1, p3, p10.
                                pls.Add(p1, p3)
                                If pt01.Z > p01.Z Then
                                    Dim zm As Double = Math.Max(Math.Max(p01.Z, p1.Z), p3.Z)
                                    Dim a0 As Double
                                    Dim b0 As Double
                                    Dim z0 As Double
                                    TriangleClippedArea(p01, p1, p3, polygon, a0, b0, z0)

                                    Dim b1 As Double
                                    Dim z1 As Double
                                    TriangleClippedArea(pt01, p1, p3, polygon, a0, b1, z1)

                                    totalResult.Volume += a0 * (offset + Math.Max(z1 - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b1
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                Else
                                    Dim zm As Double = Math.Max(Math.Max(Math.Max(p00.Z, p1.Z), p3.Z), p10.Z)
                                    Dim a0 As Double
                                    Dim b0 As Double
                                    Dim z0 As Double
                                    Triangle4ClippedArea(p00, p1, p3, p10, polygon, a0, b0, z0)

                                    Dim b1 As Double
                                    Dim z1 As Double
                                    Triangle4ClippedArea(pt00, p1, p3, pt10, polygon, a0, b1, z1)

                                    totalResult.Volume += a0 * (offset + Math.Max(z1 - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b1
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                End If
                            ElseIf inter2 AndAlso inter3 Then
                                ' Crossings on edge 00-10 and the diagonal isolate corner p10. The
                                ' triangle piece is (p10, p2, p3) and the alternative is p00, p2,
                                ' p3, p01.
                                pls.Add(p2, p3)
                                If pt10.Z > p10.Z Then
                                    Dim zm As Double = Math.Max(Math.Max(p10.Z, p2.Z), p3.Z)
                                    Dim a0 As Double
                                    Dim b0 As Double
                                    Dim z0 As Double
                                    TriangleClippedArea(p10, p2, p3, polygon, a0, b0, z0)

                                    Dim b1 As Double
                                    Dim z1 As Double
                                    TriangleClippedArea(pt10, p2, p3, polygon, a0, b1, z1)

                                    totalResult.Volume += a0 * (offset + Math.Max(z1 - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b1
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                Else
                                    Dim zm As Double = Math.Max(Math.Max(Math.Max(p00.Z, p2.Z), p3.Z), p01.Z)
                                    Dim a0 As Double
                                    Dim b0 As Double
                                    Dim z0 As Double
                                    Triangle4ClippedArea(p00, p2, p3, p01, polygon, a0, b0, z0)

                                    Dim b1 As Double
                                    Dim z1 As Double
                                    Triangle4ClippedArea(pt00, p2, p3, pt01, polygon, a0, b1, z1)

                                    totalResult.Volume += a0 * (offset + Math.Max(z1 - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b1
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                End If
                            ElseIf pt00.Z >= p00.Z AndAlso pt01.Z >= p01.Z AndAlso pt10.Z >= p10.Z Then
                                ' No pair of crossings on the first triangle. If the top is at or
                                ' above the bottom at its three corners, the whole triangle
                                ' counts, with planes through those corners; otherwise it adds
                                ' nothing.
                                Dim zm As Double = Math.Max(Math.Max(p00.Z, p01.Z), p10.Z)
                                Dim a0 As Double
                                Dim b0 As Double
                                Dim z0 As Double
                                TriangleClippedArea(p00, p01, p10, polygon, a0, b0, z0)

                                Dim b1 As Double
                                Dim z1 As Double
                                TriangleClippedArea(pt00, pt01, pt10, polygon, a0, b1, z1)

                                totalResult.Volume += a0 * (offset + Math.Max(z1 - z0, 0))
                                totalResult.TopArea += a0
                                totalResult.TopSurfaceArea += b1
                                totalResult.BottomArea += a0
                                totalResult.BottomSurfaceArea += b0
                            End If

                            ' The second triangle (p01, p10, p11) is handled the same way with its
                            ' own edges. The diagonal crossing p3 pairs with p4 on edge 01-11 or
                            ' with p5 on edge 10-11, and p4 with p5 isolates p11.
                            If inter3 AndAlso inter4 Then
                                pls.Add(p3, p4)
                                ' p01 is the corner where the diagonal meets edge 01-11, so it is
                                ' the tip of the triangle piece. Otherwise the quadrilateral p10,
                                ' p3, p4, p11 is measured.
                                If pt01.Z > p01.Z Then
                                    Dim zm As Double = Math.Max(Math.Max(p01.Z, p3.Z), p4.Z) 'This needs to be the highest point of the triangle
                                    Dim a0 As Double
                                    Dim b0 As Double
                                    Dim z0 As Double
                                    TriangleClippedArea(p01, p3, p4, polygon, a0, b0, z0)

                                    Dim b1 As Double
                                    Dim z1 As Double
                                    TriangleClippedArea(pt01, p3, p4, polygon, a0, b1, z1)

                                    totalResult.Volume += a0 * (offset + Math.Max(z1 - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b1
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                Else
                                    Dim zm As Double = Math.Max(Math.Max(Math.Max(p10.Z, p3.Z), p4.Z), p11.Z)
                                    Dim a0 As Double
                                    Dim b0 As Double
                                    Dim z0 As Double
                                    Triangle4ClippedArea(p10, p3, p4, p11, polygon, a0, b0, z0)

                                    Dim b1 As Double
                                    Dim z1 As Double
                                    Triangle4ClippedArea(pt10, p3, p4, pt11, polygon, a0, b1, z1)

                                    totalResult.Volume += a0 * (offset + Math.Max(z1 - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b1
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                End If
                            ElseIf inter3 AndAlso inter5 Then
                                ' Tip at p10, where the diagonal meets edge 10-11. The alternative
                                ' quadrilateral is p01, p3, p5, p11.
                                pls.Add(p3, p5)
                                If pt10.Z > p10.Z Then
                                    Dim zm As Double = Math.Max(Math.Max(p10.Z, p3.Z), p5.Z)
                                    Dim a0 As Double
                                    Dim b0 As Double
                                    Dim z0 As Double
                                    TriangleClippedArea(p10, p3, p5, polygon, a0, b0, z0)

                                    Dim b1 As Double
                                    Dim z1 As Double
                                    TriangleClippedArea(pt10, p3, p5, polygon, a0, b1, z1)

                                    totalResult.Volume += a0 * (offset + Math.Max(z1 - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b1
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                Else
                                    Dim zm As Double = Math.Max(Math.Max(Math.Max(p01.Z, p3.Z), p5.Z), p11.Z)
                                    Dim a0 As Double
                                    Dim b0 As Double
                                    Dim z0 As Double
                                    Triangle4ClippedArea(p01, p3, p5, p11, polygon, a0, b0, z0)

                                    Dim b1 As Double
                                    Dim z1 As Double
                                    Triangle4ClippedArea(pt01, p3, p5, pt11, polygon, a0, b1, z1)

                                    totalResult.Volume += a0 * (offset + Math.Max(z1 - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b1
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                End If
                            ElseIf inter4 AndAlso inter5 Then
                                ' Tip at p11, between edges 01-11 and 10-11. The alternative
                                ' quadrilateral is p01, p4, p5, p10.
                                pls.Add(p4, p5)
                                If pt11.Z > p11.Z Then
                                    Dim zm As Double = Math.Max(Math.Max(p11.Z, p4.Z), p5.Z)
                                    Dim a0 As Double
                                    Dim b0 As Double
                                    Dim z0 As Double
                                    TriangleClippedArea(p11, p4, p5, polygon, a0, b0, z0)

                                    Dim b1 As Double
                                    Dim z1 As Double
                                    TriangleClippedArea(pt11, p4, p5, polygon, a0, b1, z1)

                                    totalResult.Volume += a0 * (offset + Math.Max(z1 - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b1
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                Else
                                    Dim zm As Double = Math.Max(Math.Max(Math.Max(p01.Z, p4.Z), p5.Z), p10.Z)
                                    Dim a0 As Double
                                    Dim b0 As Double
                                    Dim z0 As Double
                                    Triangle4ClippedArea(p01, p4, p5, p10, polygon, a0, b0, z0)

                                    Dim b1 As Double
                                    Dim z1 As Double
                                    Triangle4ClippedArea(pt01, p4, p5, pt10, polygon, a0, b1, z1)

                                    totalResult.Volume += a0 * (offset + Math.Max(z1 - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b1
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                End If
                            ElseIf pt01.Z >= p01.Z AndAlso pt10.Z >= p10.Z AndAlso pt11.Z >= p11.Z Then
                                ' Fallback for the second triangle, mirroring the one for the
                                ' first: the whole triangle counts only when the top is at or
                                ' above the bottom at all three corners.
                                Dim zm As Double = Math.Max(Math.Max(p01.Z, p10.Z), p11.Z)
                                Dim a0 As Double
                                Dim b0 As Double
                                Dim z0 As Double
                                TriangleClippedArea(p01, p10, p11, polygon, a0, b0, z0)

                                Dim b1 As Double
                                Dim z1 As Double
                                TriangleClippedArea(pt01, pt10, pt11, polygon, a0, b1, z1)

                                totalResult.Volume += a0 * (offset + Math.Max(z1 - z0, 0))
                                totalResult.TopArea += a0
                                totalResult.TopSurfaceArea += b1
                                totalResult.BottomArea += a0
                                totalResult.BottomSurfaceArea += b0
                            End If

                        End If
                    End If

                Next


            Next

            ' The intersection output is built only on request. The segments are sorted into
            ' closed loops (interiorPolygons) and chains that the code below closes with grid
            ' corners (exteriorPolygons).
            If intersectionPolygons IsNot Nothing Then
                Dim interiorPolygons As New List(Of Polygon3d)
                Dim exteriorPolygons As New List(Of Polygon3d)
                pls.SortLineSegmentsIntoPolygons(interiorPolygons, exteriorPolygons)

                ' All these should enclose polygons, simply perform the boolean
                For Each p3d In interiorPolygons
                    ' Each closed loop is clipped to polygon. Vertices whose Z cannot be matched
                    ' back to a loop vertex come out NaN and are set to 0.
                    For Each p In Intersection(polygon, p3d)
                        For Each vtx In p
                            If Double.IsNaN(vtx.Z) Then
                                vtx.Z = 0
                            End If
                        Next
                        intersectionPolygons.Add(p)
                    Next
                Next

                For Each p3d In exteriorPolygons
                    ' All these should be partial broken polygons
                    ' One, two, three or four boundary lines must be added
                    ' Before performing the intersection

                    ' Connect in the order (0,0)->(0,1)->(1,1)->(1,0)->(0,0)

                    ' Corners
                    Dim p00 As Vector3d = surfaceTop.Point(0, 0)
                    ' Here p01 is Point(0, NY-1) and p10 is Point(NX-1, 0). This swaps the index
                    ' meaning p01/p10 had in the cell loop above.
                    Dim p01 As Vector3d = surfaceTop.Point(0, surfaceTop.NY - 1)
                    Dim p10 As Vector3d = surfaceTop.Point(surfaceTop.NX - 1, 0)
                    Dim p11 As Vector3d = surfaceTop.Point(surfaceTop.NX - 1, surfaceTop.NY - 1)

                    ' The checks are if the top coordinates are lower
                    ' than the bottom coordinates
                    Dim check00 As Boolean = surfaceTop.Z(0, 0) < surfaceBot.Z(0, 0)
                    ' Each check is True where the top is below the bottom at a grid corner. The
                    ' corners appended below are always ones whose check is False, so the closed
                    ' chain takes in the side where the top is not below.
                    Dim check01 As Boolean = surfaceTop.Z(0, surfaceTop.NY - 1) < surfaceBot.Z(0, surfaceBot.NY - 1)
                    Dim check10 As Boolean = surfaceTop.Z(surfaceTop.NX - 1, 0) < surfaceBot.Z(surfaceBot.NX - 1, 0)
                    Dim check11 As Boolean = surfaceTop.Z(surfaceTop.NX - 1, surfaceTop.NY - 1) < surfaceBot.Z(surfaceBot.NX - 1, surfaceBot.NY - 1)

                    ' Three corners below: the chain cuts off one corner, and that single corner
                    ' closes it.
                    If check01 AndAlso check10 AndAlso check11 Then
                        p3d.Add(p00)
                    ElseIf check00 AndAlso check10 AndAlso check11 Then
                        p3d.Add(p01)
                    ElseIf check00 AndAlso check01 AndAlso check11 Then
                        p3d.Add(p10)
                    ElseIf check00 AndAlso check01 AndAlso check10 Then
                        p3d.Add(p11)
                    ElseIf check10 AndAlso check11 Then
                        ' One possibility
                        If p3d(p3d.Count - 1).Y = p01.Y Then
                            ' The order of the two added corners follows where the chain ends. If
                            ' its last vertex shares p01's Y, p01 comes first, so the ring
                            ' continues from that end.
                            p3d.Add(p01)
                            p3d.Add(p00)
                        Else
                            p3d.Add(p00)
                            p3d.Add(p01)
                        End If
                    ElseIf check01 AndAlso check11 Then
                        ' One possibility
                        If p3d(p3d.Count - 1).X = p10.X Then
                            p3d.Add(p10)
                            p3d.Add(p00)
                        Else
                            p3d.Add(p00)
                            p3d.Add(p10)
                        End If
                    Else
                        ' Diagonal pairs, and a single below-corner other than p00, throw. When no
                        ' check is True, nothing is added and the chain is clipped as it stands.
                        If check01 AndAlso check10 Then
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        End If

                        If check00 AndAlso check11 Then
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        End If

                        ' Two adjacent below-corners at p00 and p10: the chain is closed through
                        ' p11 and p01, ordered by whether its last vertex shares p11's X.
                        If check00 AndAlso check10 Then
                            ' Two possibilities
                            If p3d(p3d.Count - 1).X = p11.X Then
                                p3d.Add(p11)
                                p3d.Add(p01)
                            Else
                                p3d.Add(p01)
                                p3d.Add(p11)
                            End If
                        ElseIf check00 AndAlso check01 Then
                            ' Two possibilities
                            If p3d(p3d.Count - 1).Y = p11.Y Then
                                p3d.Add(p11)
                                p3d.Add(p10)
                            Else
                                p3d.Add(p10)
                                p3d.Add(p11)
                            End If
                        Else
                            If check11 Then
                                Throw New ArgumentException("Special case not supported yet", "Volumes")
                            End If
                            If check10 Then
                                Throw New ArgumentException("Special case not supported yet", "Volumes")
                            End If

                            If check01 Then
                                Throw New ArgumentException("Special case not supported yet", "Volumes")
                            End If

                            ' Only p00 below: three corners are added, running p10, p11, p01 or
                            ' the reverse depending on the chain's last Y.
                            If check00 Then
                                If p3d(p3d.Count - 1).Y = p10.Y Then
                                    p3d.Add(p10)
                                    p3d.Add(p11)
                                    p3d.Add(p01)
                                Else
                                    p3d.Add(p01)
                                    p3d.Add(p11)
                                    p3d.Add(p10)
                                End If
                            End If
                        End If
                    End If

                    ' Intersection passes the chain to Clipper as a closed path, so its last
                    ' vertex is joined back to its first.
                    For Each p In Intersection(polygon, p3d)
                        For Each vtx In p
                            If Double.IsNaN(vtx.Z) Then
                                vtx.Z = 0
                            End If
                        Next
                        intersectionPolygons.Add(p)
                    Next
                Next
            End If
        Else
            ' Any other option pair, for example a value outside DATA and CONSTANT, ends here.
            Throw New ArgumentException("Surface top/bottom option combination {" & [Enum].GetName(GetType(GeneralDEF.SURFACE_DEFINITION_OPTIONS), surfaceTop.SurfaceOption) & ", " & [Enum].GetName(GetType(GeneralDEF.SURFACE_DEFINITION_OPTIONS), surfaceBot.SurfaceOption) & "} not supported", "Volumes")
        End If

        Return totalResult
    End Function

    ''' <summary>
    ''' Returns the volume between a horizontal level topElevation and the bottom surface, counting
    ''' only where the level is above the surface, plus offset over the counted plan area. Whole
    ''' cells below the level go through Calculate with the top raised by offset. Cells the level
    ''' cuts are split as in TwoSurfaces with the top plane replaced by the level, so TopSurfaceArea
    ''' equals the plan area.
    ''' </summary>
    Public Function ElevationToSurface(topElevation As Double, bottomSurface As Integer, polygon As Polygon2d, offset As Double, Optional ByRef intersectionPolygons As List(Of Polygon3d) = Nothing) As RESULT
        If bottomSurface >= _surfaces.Count OrElse bottomSurface < 0 Then
            Throw New ArgumentException("Invalid bottom surface ID {" & bottomSurface & "}", "Volumes")
        End If

        Dim surfaceBot As Gridd = _surfaces(bottomSurface)

        Dim totalResult As New RESULT

        If surfaceBot.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT Then
            ' Example: a level of 15 over a constant of 10, offset 0 and area 40 gives 200. A
            ' level below the constant gives a negative volume.
            totalResult.Volume += polygon.Area * (topElevation - surfaceBot.SurfaceConstant + offset)
            totalResult.TopArea = polygon.Area
            totalResult.TopSurfaceArea = polygon.Area
            totalResult.BottomArea = polygon.Area
            totalResult.BottomSurfaceArea = polygon.Area
            ' No meeting line is produced against a constant, so the list comes back empty.
            If intersectionPolygons IsNot Nothing Then
                intersectionPolygons.Clear()
            End If

        ElseIf surfaceBot.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
            ' Segments where the level touches or cuts the surface, collected across all cells.
            Dim pls As New PolygonLineSegmentsd

            ' Loop over all cells
            For i As Integer = 0 To surfaceBot.NY - 2

                ' The cell walk and corner naming follow TwoSurfaces, with p02/p20 used only as
                ' plane vertices.
                For j As Integer = 0 To surfaceBot.NX - 2
                    ' Get the coordinates of the cell
                    Dim p00 As Vector3d = surfaceBot.Point(j, i)
                    Dim p01 As Vector3d = surfaceBot.Point(j + 1, i)
                    Dim p10 As Vector3d = surfaceBot.Point(j, i + 1)
                    Dim p11 As Vector3d = surfaceBot.Point(j + 1, i + 1)
                    Dim p02 As Vector3d = p01
                    If i < surfaceBot.NY - 2 Then
                        p02 = surfaceBot.Point(j, i + 2)
                    End If
                    Dim p20 As Vector3d = p10
                    If j < surfaceBot.NX - 2 Then
                        p20 = surfaceBot.Point(j + 2, i)
                    End If


                    If Not Double.IsNaN(p00.Z) AndAlso Not Double.IsNaN(p01.Z) AndAlso Not Double.IsNaN(p10.Z) AndAlso Not Double.IsNaN(p11.Z) Then
                        ' With the level at or above all four corners, the whole cell counts.
                        ' Calculate gives, for each clipped half, its area times (level + offset
                        ' minus that half's mean bottom elevation).
                        If topElevation >= p00.Z AndAlso topElevation >= p01.Z AndAlso topElevation >= p10.Z AndAlso topElevation >= p11.Z Then
                            Dim r As RESULT = Calculate(topElevation + offset, p00, p01, p10, p11, polygon)
                            totalResult.Volume += r.Volume
                            totalResult.TopArea += r.TopArea
                            totalResult.TopSurfaceArea += r.TopSurfaceArea
                            totalResult.BottomArea += r.BottomArea
                            totalResult.BottomSurfaceArea += r.BottomSurfaceArea

                            ' Touching segments where the level equals corner Z values, using the
                            ' same eight patterns as TwoSurfaces.
                            If topElevation = p00.Z AndAlso topElevation = p01.Z AndAlso topElevation <> p10.Z AndAlso topElevation <> p11.Z Then
                                pls.Add(p00, p01)
                            End If
                            If topElevation = p00.Z AndAlso topElevation = p10.Z AndAlso topElevation <> p01.Z AndAlso topElevation <> p11.Z Then
                                pls.Add(p00, p10)
                            End If
                            If topElevation = p01.Z AndAlso topElevation = p11.Z AndAlso topElevation <> p00.Z AndAlso topElevation <> p10.Z Then
                                pls.Add(p01, p11)
                            End If
                            If topElevation = p10.Z AndAlso topElevation = p11.Z AndAlso topElevation <> p00.Z AndAlso topElevation <> p01.Z Then
                                pls.Add(p10, p11)
                            End If
                            If topElevation = p00.Z AndAlso topElevation = p01.Z AndAlso topElevation = p10.Z AndAlso topElevation <> p11.Z Then
                                pls.Add(p01, p10)
                            End If
                            If topElevation = p00.Z AndAlso topElevation = p01.Z AndAlso topElevation <> p10.Z AndAlso topElevation = p11.Z Then
                                pls.Add(p00, p11)
                            End If
                            If topElevation = p00.Z AndAlso topElevation <> p01.Z AndAlso topElevation = p10.Z AndAlso topElevation = p11.Z Then
                                pls.Add(p00, p11)
                            End If
                            If topElevation <> p00.Z AndAlso topElevation = p01.Z AndAlso topElevation = p10.Z AndAlso topElevation = p11.Z Then
                                pls.Add(p01, p10)
                            End If
                        ElseIf topElevation <= p00.Z AndAlso topElevation <= p01.Z AndAlso topElevation <= p10.Z AndAlso topElevation <= p11.Z Then
                            ' Level at or below all four corners: nothing is filled, and only
                            ' coincident corners are recorded.
                            If topElevation = p00.Z AndAlso topElevation = p01.Z AndAlso topElevation <> p10.Z AndAlso topElevation <> p11.Z Then
                                pls.Add(p00, p01)
                            End If
                            If topElevation = p00.Z AndAlso topElevation = p10.Z AndAlso topElevation <> p01.Z AndAlso topElevation <> p11.Z Then
                                pls.Add(p00, p10)
                            End If
                            If topElevation = p01.Z AndAlso topElevation = p11.Z AndAlso topElevation <> p00.Z AndAlso topElevation <> p10.Z Then
                                pls.Add(p01, p11)
                            End If
                            If topElevation = p10.Z AndAlso topElevation = p11.Z AndAlso topElevation <> p00.Z AndAlso topElevation <> p01.Z Then
                                pls.Add(p10, p11)
                            End If
                            If topElevation = p00.Z AndAlso topElevation = p01.Z AndAlso topElevation = p10.Z AndAlso topElevation <> p11.Z Then
                                pls.Add(p01, p10)
                            End If
                            If topElevation = p00.Z AndAlso topElevation = p01.Z AndAlso topElevation <> p10.Z AndAlso topElevation = p11.Z Then
                                pls.Add(p00, p11)
                            End If
                            If topElevation = p00.Z AndAlso topElevation <> p01.Z AndAlso topElevation = p10.Z AndAlso topElevation = p11.Z Then
                                pls.Add(p00, p11)
                            End If
                            If topElevation <> p00.Z AndAlso topElevation = p01.Z AndAlso topElevation = p10.Z AndAlso topElevation = p11.Z Then
                                pls.Add(p01, p10)
                            End If
                        Else
                            ' CROSSES OVER
                            Dim p1 As New Vector3d
                            ' The "top edges" here are cell edges lifted to topElevation.
                            ' Interpolating along a horizontal segment leaves z unchanged, so
                            ' every crossing point found has Z exactly equal to topElevation.
                            Dim p2 As New Vector3d
                            Dim p3 As New Vector3d
                            Dim p4 As New Vector3d
                            Dim p5 As New Vector3d

                            Dim inter1 As Boolean = LinePlaneIntersected(p00, p01, p10, New Vector3d(p00.X, p00.Y, topElevation), New Vector3d(p01.X, p01.Y, topElevation), p1)
                            Dim inter2 As Boolean = LinePlaneIntersected(p00, p01, p10, New Vector3d(p00.X, p00.Y, topElevation), New Vector3d(p10.X, p10.Y, topElevation), p2)
                            Dim inter3 As Boolean = LinePlaneIntersected(p00, p01, p10, New Vector3d(p01.X, p01.Y, topElevation), New Vector3d(p10.X, p10.Y, topElevation), p3)
                            Dim inter4 As Boolean = LinePlaneIntersected(p01, p20, p11, New Vector3d(p01.X, p01.Y, topElevation), New Vector3d(p11.X, p11.Y, topElevation), p4)
                            Dim inter5 As Boolean = LinePlaneIntersected(p02, p10, p11, New Vector3d(p10.X, p10.Y, topElevation), New Vector3d(p11.X, p11.Y, topElevation), p5)

                            ' Same crossing cases as TwoSurfaces, but the top piece needs no
                            ' second clipping call, because the level is flat.
                            If inter1 AndAlso inter2 Then
                                pls.Add(p1, p2)
                                ' In this branch p1 and p2 sit at topElevation and p00 is below
                                ' it, so zm equals topElevation. The volume added is area times
                                ' (level + offset - mean bottom). Example: a0 = 3, z0 = 8, level
                                ' 10 and offset 0 add 6.
                                If topElevation > p00.Z Then
                                    Dim zm As Double = Math.Max(Math.Max(p00.Z, p1.Z), p2.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    TriangleClippedArea(p00, p1, p2, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(zm - z0, 0))
                                    totalResult.TopArea += a0
                                    ' The level is flat, so its surface area equals the plan area
                                    ' a0.
                                    totalResult.TopSurfaceArea += a0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                Else
                                    ' Here p00 is at or above the level and the low corners are
                                    ' p01 and p10, so zm again works out to topElevation.
                                    Dim zm As Double = Math.Max(Math.Max(Math.Max(p01.Z, p1.Z), p2.Z), p10.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    Triangle4ClippedArea(p01, p1, p2, p10, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(zm - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += a0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                End If
                            ElseIf inter1 AndAlso inter3 Then
                                pls.Add(p1, p3)
                                If topElevation > p01.Z Then
                                    Dim zm As Double = Math.Max(Math.Max(p01.Z, p1.Z), p3.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    TriangleClippedArea(p01, p1, p3, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(zm - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += a0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                Else
                                    Dim zm As Double = Math.Max(Math.Max(Math.Max(p00.Z, p1.Z), p3.Z), p10.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    Triangle4ClippedArea(p00, p1, p3, p10, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(zm - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += a0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                End If
                            ElseIf inter2 AndAlso inter3 Then
                                pls.Add(p2, p3)
                                If topElevation > p10.Z Then
                                    Dim zm As Double = Math.Max(Math.Max(p10.Z, p2.Z), p3.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    TriangleClippedArea(p10, p2, p3, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(zm - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += a0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                Else
                                    Dim zm As Double = Math.Max(Math.Max(Math.Max(p00.Z, p2.Z), p3.Z), p01.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    Triangle4ClippedArea(p00, p2, p3, p01, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(zm - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += a0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                End If
                            ElseIf topElevation >= p00.Z AndAlso topElevation >= p01.Z AndAlso topElevation >= p10.Z Then
                                ' No crossing pair on the first triangle, with the level at or
                                ' above its three corners: zm is set to the level directly and the
                                ' whole triangle counts.
                                Dim zm As Double = topElevation
                                Dim a0 As Double, b0 As Double, z0 As Double

                                TriangleClippedArea(p00, p01, p10, polygon, a0, b0, z0)

                                totalResult.Volume += a0 * (offset + Math.Max(zm - z0, 0))
                                totalResult.TopArea += a0
                                totalResult.TopSurfaceArea += a0
                                totalResult.BottomArea += a0
                                totalResult.BottomSurfaceArea += b0
                            End If

                            ' The second triangle repeats the crossing cases with p3/p4/p5, as in
                            ' TwoSurfaces.
                            If inter3 AndAlso inter4 Then
                                pls.Add(p3, p4)
                                If topElevation > p01.Z Then
                                    Dim zm As Double = Math.Max(Math.Max(p01.Z, p3.Z), p4.Z) 'This needs to be the highest point of the triangle
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    TriangleClippedArea(p01, p3, p4, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(zm - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += a0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                Else
                                    Dim zm As Double = Math.Max(Math.Max(Math.Max(p10.Z, p3.Z), p4.Z), p11.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    Triangle4ClippedArea(p10, p3, p4, p11, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(zm - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += a0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                End If
                            ElseIf inter3 AndAlso inter5 Then
                                pls.Add(p3, p5)
                                If topElevation > p10.Z Then
                                    Dim zm As Double = Math.Max(Math.Max(p10.Z, p3.Z), p5.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    TriangleClippedArea(p10, p3, p5, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(zm - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += a0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                Else
                                    Dim zm As Double = Math.Max(Math.Max(Math.Max(p01.Z, p3.Z), p5.Z), p11.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    Triangle4ClippedArea(p01, p3, p5, p11, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(zm - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += a0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                End If
                            ElseIf inter4 AndAlso inter5 Then
                                pls.Add(p4, p5)
                                If topElevation > p11.Z Then
                                    Dim zm As Double = Math.Max(Math.Max(p11.Z, p4.Z), p5.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    TriangleClippedArea(p11, p4, p5, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(zm - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += a0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                Else
                                    Dim zm As Double = Math.Max(Math.Max(Math.Max(p01.Z, p4.Z), p5.Z), p10.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    Triangle4ClippedArea(p01, p4, p5, p10, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(zm - z0, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += a0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += b0
                                End If
                            ElseIf topElevation >= p01.Z AndAlso topElevation >= p10.Z AndAlso topElevation >= p11.Z Then
                                ' Fallback for the second triangle, counted whole when the level
                                ' is at or above its three corners.
                                Dim zm As Double = topElevation
                                Dim a0 As Double, b0 As Double, z0 As Double
                                TriangleClippedArea(p01, p10, p11, polygon, a0, b0, z0)

                                totalResult.Volume += a0 * (offset + Math.Max(zm - z0, 0))
                                totalResult.TopArea += a0
                                totalResult.TopSurfaceArea += a0
                                totalResult.BottomArea += a0
                                totalResult.BottomSurfaceArea += b0
                            End If

                        End If
                    End If

                Next
            Next

            ' Loops are clipped to polygon as in TwoSurfaces. Unmatched vertices take the level's
            ' elevation, because the crossing lines lie on the level.
            If intersectionPolygons IsNot Nothing Then
                Dim interiorPolygons As New List(Of Polygon3d)
                Dim exteriorPolygons As New List(Of Polygon3d)
                pls.SortLineSegmentsIntoPolygons(interiorPolygons, exteriorPolygons)

                ' All these should enclose polygons, simply perform the boolean
                For Each p3d In interiorPolygons
                    For Each p In Intersection(polygon, p3d)
                        For Each vtx In p
                            If Double.IsNaN(vtx.Z) Then
                                vtx.Z = topElevation
                            End If
                        Next
                        intersectionPolygons.Add(p)
                    Next
                Next

                For Each p3d In exteriorPolygons
                    ' All these should be partial broken polygons
                    ' One, two, three or four boundary lines must be added
                    ' Before performing the intersection

                    ' Connect in the order (0,0)->(0,1)->(1,1)->(1,0)->(0,0)

                    ' Corners
                    Dim p00 As Vector3d = surfaceBot.Point(0, 0)
                    ' Grid corners get Z = topElevation before they close the chains, so added
                    ' corners sit on the level.
                    p00.Z = topElevation
                    Dim p01 As Vector3d = surfaceBot.Point(0, surfaceBot.NY - 1)
                    p01.Z = topElevation
                    Dim p10 As Vector3d = surfaceBot.Point(surfaceBot.NX - 1, 0)
                    p10.Z = topElevation
                    Dim p11 As Vector3d = surfaceBot.Point(surfaceBot.NX - 1, surfaceBot.NY - 1)
                    p11.Z = topElevation

                    ' The checks are if the top elevation is lower
                    ' than the bottom coordinates
                    Dim check00 As Boolean = topElevation < surfaceBot.Z(0, 0)
                    ' Each check is True where the level is below the surface at a grid corner.
                    ' The corner-closing cases that follow are the same as in TwoSurfaces.
                    Dim check01 As Boolean = topElevation < surfaceBot.Z(0, surfaceBot.NY - 1)
                    Dim check10 As Boolean = topElevation < surfaceBot.Z(surfaceBot.NX - 1, 0)
                    Dim check11 As Boolean = topElevation < surfaceBot.Z(surfaceBot.NX - 1, surfaceBot.NY - 1)

                    If check01 AndAlso check10 AndAlso check11 Then
                        p3d.Add(p00)
                    ElseIf check00 AndAlso check10 AndAlso check11 Then
                        p3d.Add(p01)
                    ElseIf check00 AndAlso check01 AndAlso check11 Then
                        p3d.Add(p10)
                    ElseIf check00 AndAlso check01 AndAlso check10 Then
                        p3d.Add(p11)
                    ElseIf check10 AndAlso check11 Then
                        ' One possibility
                        If p3d(p3d.Count - 1).Y = p01.Y Then
                            p3d.Add(p01)
                            p3d.Add(p00)
                        Else
                            p3d.Add(p00)
                            p3d.Add(p01)
                        End If
                    ElseIf check01 AndAlso check11 Then
                        ' One possibility
                        If p3d(p3d.Count - 1).X = p10.X Then
                            p3d.Add(p10)
                            p3d.Add(p00)
                        Else
                            p3d.Add(p00)
                            p3d.Add(p10)
                        End If
                    Else
                        If check01 AndAlso check10 Then
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        End If

                        If check00 AndAlso check11 Then
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        End If

                        If check00 AndAlso check10 Then
                            ' Two possibilities
                            If p3d(p3d.Count - 1).X = p11.X Then
                                p3d.Add(p11)
                                p3d.Add(p01)
                            Else
                                p3d.Add(p01)
                                p3d.Add(p11)
                            End If
                        ElseIf check00 AndAlso check01 Then
                            ' Two possibilities
                            If p3d(p3d.Count - 1).Y = p11.Y Then
                                p3d.Add(p11)
                                p3d.Add(p10)
                            Else
                                p3d.Add(p10)
                                p3d.Add(p11)
                            End If
                        Else
                            If check11 Then
                                Throw New ArgumentException("Special case not supported yet", "Volumes")
                            End If
                            If check10 Then
                                Throw New ArgumentException("Special case not supported yet", "Volumes")
                            End If

                            If check01 Then
                                Throw New ArgumentException("Special case not supported yet", "Volumes")
                            End If

                            If check00 Then
                                If p3d(p3d.Count - 1).Y = p10.Y Then
                                    p3d.Add(p10)
                                    p3d.Add(p11)
                                    p3d.Add(p01)
                                Else
                                    p3d.Add(p01)
                                    p3d.Add(p11)
                                    p3d.Add(p10)
                                End If
                            End If
                        End If
                    End If

                    For Each p In Intersection(polygon, p3d)
                        For Each vtx In p
                            If Double.IsNaN(vtx.Z) Then
                                vtx.Z = topElevation
                            End If
                        Next
                        intersectionPolygons.Add(p)
                    Next
                Next
            End If
        Else
            ' DATA and CONSTANT are the only bottom options handled.
            Throw New ArgumentException("Surface bottom option {" & [Enum].GetName(GetType(GeneralDEF.SURFACE_DEFINITION_OPTIONS), surfaceBot.SurfaceOption) & "} not supported", "Volumes")
        End If


        Return totalResult
    End Function

    ''' <summary>
    ''' Mirror of ElevationToSurface for a top surface above a flat level bottomElevation, counting
    ''' only where the surface is above the level. Volumes use the mean top elevation minus the
    ''' level, with zm, the piece's lowest Z, working out to the level. The bottom surface area
    ''' equals the plan area, because the bottom is flat.
    ''' </summary>
    Public Function SurfaceToElevation(topSurface As Integer, bottomElevation As Double, polygon As Polygon2d, offset As Double, Optional ByRef intersectionPolygons As List(Of Polygon3d) = Nothing) As RESULT
        If topSurface >= _surfaces.Count OrElse topSurface < 0 Then
            Throw New ArgumentException("Invalid top surface ID {" & topSurface & "}", "Volumes")
        End If

        Dim surfaceTop As Gridd = _surfaces(topSurface)

        Dim totalResult As New RESULT

        If surfaceTop.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT Then
            ' Example: a constant of 12 over a level of 10, offset 1 and area 20 gives 60. No
            ' clamping is applied.
            totalResult.Volume += polygon.Area * (surfaceTop.SurfaceConstant - bottomElevation + offset)
            totalResult.TopArea = polygon.Area
            totalResult.TopSurfaceArea = polygon.Area
            totalResult.BottomArea = polygon.Area
            totalResult.BottomSurfaceArea = polygon.Area
            If intersectionPolygons IsNot Nothing Then
                intersectionPolygons.Clear()
            End If
        ElseIf surfaceTop.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
            Dim pls As New PolygonLineSegmentsd

            ' Loop over all cells
            For i As Integer = 0 To surfaceTop.NY - 2

                ' The cell walk follows the other two methods, indexing Point(j, i) on the top
                ' surface.
                For j As Integer = 0 To surfaceTop.NX - 2

                    ' Get the coordinates of the cell
                    Dim p00 As Vector3d = surfaceTop.Point(j, i)
                    Dim p01 As Vector3d = surfaceTop.Point(j + 1, i)
                    Dim p10 As Vector3d = surfaceTop.Point(j, i + 1)
                    Dim p11 As Vector3d = surfaceTop.Point(j + 1, i + 1)
                    Dim p02 As Vector3d = p01
                    If i < surfaceTop.NY - 2 Then
                        p02 = surfaceTop.Point(j, i + 2)
                    End If
                    Dim p20 As Vector3d = p10
                    If j < surfaceTop.NX - 2 Then
                        p20 = surfaceTop.Point(j + 2, i)
                    End If

                    If Not Double.IsNaN(p00.Z) AndAlso Not Double.IsNaN(p01.Z) AndAlso Not Double.IsNaN(p10.Z) AndAlso Not Double.IsNaN(p11.Z) Then
                        ' With the top at or above the level at all four corners, the whole cell
                        ' counts.
                        If p00.Z >= bottomElevation AndAlso p01.Z >= bottomElevation AndAlso p10.Z >= bottomElevation AndAlso p11.Z >= bottomElevation Then
                            ' Lowering the bottom by offset gives area times (mean top - level +
                            ' offset). Calculate throws if a corner is below bottomElevation -
                            ' offset, which a negative offset larger than the smallest clearance
                            ' causes.
                            Dim r As RESULT = Calculate(p00, p01, p10, p11, bottomElevation - offset, polygon)
                            totalResult.Volume += r.Volume
                            totalResult.TopArea += r.TopArea
                            totalResult.TopSurfaceArea += r.TopSurfaceArea
                            totalResult.BottomArea += r.BottomArea
                            totalResult.BottomSurfaceArea += r.BottomSurfaceArea

                            ' Touching segments where a corner Z equals the level, using the same
                            ' eight patterns as the other methods.
                            If p00.Z = bottomElevation AndAlso p01.Z = bottomElevation AndAlso p10.Z <> bottomElevation AndAlso p11.Z <> bottomElevation Then
                                pls.Add(p00, p01)
                            End If
                            If p00.Z = bottomElevation AndAlso p10.Z = bottomElevation AndAlso p01.Z <> bottomElevation AndAlso p11.Z <> bottomElevation Then
                                pls.Add(p00, p10)
                            End If
                            If p01.Z = bottomElevation AndAlso p11.Z = bottomElevation AndAlso p00.Z <> bottomElevation AndAlso p10.Z <> bottomElevation Then
                                pls.Add(p01, p11)
                            End If
                            If p10.Z = bottomElevation AndAlso p11.Z = bottomElevation AndAlso p00.Z <> bottomElevation AndAlso p01.Z <> bottomElevation Then
                                pls.Add(p10, p11)
                            End If
                            If p00.Z = bottomElevation AndAlso p01.Z = bottomElevation AndAlso p10.Z = bottomElevation AndAlso p11.Z <> bottomElevation Then
                                pls.Add(p01, p10)
                            End If
                            If p00.Z = bottomElevation AndAlso p01.Z = bottomElevation AndAlso p10.Z <> bottomElevation AndAlso p11.Z = bottomElevation Then
                                pls.Add(p00, p11)
                            End If
                            If p00.Z = bottomElevation AndAlso p01.Z <> bottomElevation AndAlso p10.Z = bottomElevation AndAlso p11.Z = bottomElevation Then
                                pls.Add(p00, p11)
                            End If
                            If p00.Z <> bottomElevation AndAlso p01.Z = bottomElevation AndAlso p10.Z = bottomElevation AndAlso p11.Z = bottomElevation Then
                                pls.Add(p01, p10)
                            End If
                        ElseIf p00.Z <= bottomElevation AndAlso p01.Z <= bottomElevation AndAlso p10.Z <= bottomElevation AndAlso p11.Z <= bottomElevation Then
                            ' Surface at or below the level everywhere: no volume, only coincident
                            ' corners are recorded.
                            If p00.Z = bottomElevation AndAlso p01.Z = bottomElevation AndAlso p10.Z <> bottomElevation AndAlso p11.Z <> bottomElevation Then
                                pls.Add(p00, p01)
                            End If
                            If p00.Z = bottomElevation AndAlso p10.Z = bottomElevation AndAlso p01.Z <> bottomElevation AndAlso p11.Z <> bottomElevation Then
                                pls.Add(p00, p10)
                            End If
                            If p01.Z = bottomElevation AndAlso p11.Z = bottomElevation AndAlso p00.Z <> bottomElevation AndAlso p10.Z <> bottomElevation Then
                                pls.Add(p01, p11)
                            End If
                            If p10.Z = bottomElevation AndAlso p11.Z = bottomElevation AndAlso p00.Z <> bottomElevation AndAlso p01.Z <> bottomElevation Then
                                pls.Add(p10, p11)
                            End If
                            If p00.Z = bottomElevation AndAlso p01.Z = bottomElevation AndAlso p10.Z = bottomElevation AndAlso p11.Z <> bottomElevation Then
                                pls.Add(p01, p10)
                            End If
                            If p00.Z = bottomElevation AndAlso p01.Z = bottomElevation AndAlso p10.Z <> bottomElevation AndAlso p11.Z = bottomElevation Then
                                pls.Add(p00, p11)
                            End If
                            If p00.Z = bottomElevation AndAlso p01.Z <> bottomElevation AndAlso p10.Z = bottomElevation AndAlso p11.Z = bottomElevation Then
                                pls.Add(p00, p11)
                            End If
                            If p00.Z <> bottomElevation AndAlso p01.Z = bottomElevation AndAlso p10.Z = bottomElevation AndAlso p11.Z = bottomElevation Then
                                pls.Add(p01, p10)
                            End If
                        Else
                            ' CROSSES OVER
                            Dim p1 As New Vector3d
                            ' Crossing points are found against the cell edges placed at
                            ' bottomElevation, so their Z equals bottomElevation.
                            Dim p2 As New Vector3d
                            Dim p3 As New Vector3d
                            Dim p4 As New Vector3d
                            Dim p5 As New Vector3d

                            Dim inter1 As Boolean = LinePlaneIntersected(p00, p01, p10, New Vector3d(p00.X, p00.Y, bottomElevation), New Vector3d(p01.X, p01.Y, bottomElevation), p1)
                            Dim inter2 As Boolean = LinePlaneIntersected(p00, p01, p10, New Vector3d(p00.X, p00.Y, bottomElevation), New Vector3d(p10.X, p10.Y, bottomElevation), p2)
                            Dim inter3 As Boolean = LinePlaneIntersected(p00, p01, p10, New Vector3d(p01.X, p01.Y, bottomElevation), New Vector3d(p10.X, p10.Y, bottomElevation), p3)
                            Dim inter4 As Boolean = LinePlaneIntersected(p01, p20, p11, New Vector3d(p01.X, p01.Y, bottomElevation), New Vector3d(p11.X, p11.Y, bottomElevation), p4)
                            Dim inter5 As Boolean = LinePlaneIntersected(p02, p10, p11, New Vector3d(p10.X, p10.Y, bottomElevation), New Vector3d(p11.X, p11.Y, bottomElevation), p5)

                            If inter1 AndAlso inter2 Then
                                pls.Add(p1, p2)
                                ' Here p00 is above the level and p1, p2 sit on it, so zm is
                                ' bottomElevation. The volume is area times (mean top - level +
                                ' offset).
                                If p00.Z > bottomElevation Then
                                    Dim zm As Double = Math.Min(Math.Min(p00.Z, p1.Z), p2.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    TriangleClippedArea(p00, p1, p2, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(z0 - zm, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += a0
                                Else
                                    ' Otherwise the part above the level is the quadrilateral at
                                    ' p01 and p10, whose lowest point is again on the level.
                                    Dim zm As Double = Math.Min(Math.Min(Math.Min(p01.Z, p1.Z), p2.Z), p10.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    Triangle4ClippedArea(p01, p1, p2, p10, polygon, a0, b0, z0)

                                    ' b0 goes to TopSurfaceArea, because the sloped piece here is
                                    ' the top, while the flat bottom's area is a0.
                                    totalResult.Volume += a0 * (offset + Math.Max(z0 - zm, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += a0
                                End If
                            ElseIf inter1 AndAlso inter3 Then
                                pls.Add(p1, p3)
                                If p01.Z > bottomElevation Then
                                    Dim zm As Double = Math.Min(Math.Min(p01.Z, p1.Z), p3.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    TriangleClippedArea(p01, p1, p3, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(z0 - zm, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += a0
                                Else
                                    Dim zm As Double = Math.Min(Math.Min(Math.Min(p00.Z, p1.Z), p3.Z), p10.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    Triangle4ClippedArea(p00, p1, p3, p10, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(z0 - zm, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += a0
                                End If
                            ElseIf inter2 AndAlso inter3 Then
                                pls.Add(p2, p3)
                                If p10.Z > bottomElevation Then
                                    Dim zm As Double = Math.Min(Math.Min(p10.Z, p2.Z), p3.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    TriangleClippedArea(p10, p2, p3, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(z0 - zm, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += a0
                                Else
                                    Dim zm As Double = Math.Min(Math.Min(Math.Min(p00.Z, p2.Z), p3.Z), p01.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    Triangle4ClippedArea(p00, p2, p3, p01, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(z0 - zm, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += a0
                                End If
                            ElseIf p00.Z >= bottomElevation AndAlso p01.Z >= bottomElevation AndAlso p10.Z >= bottomElevation Then
                                ' Whole first triangle above the level: zm is set to the level
                                ' directly.
                                Dim zm As Double = bottomElevation
                                Dim a0 As Double, b0 As Double, z0 As Double

                                TriangleClippedArea(p00, p01, p10, polygon, a0, b0, z0)

                                totalResult.Volume += a0 * (offset + Math.Max(z0 - zm, 0))
                                totalResult.TopArea += a0
                                totalResult.TopSurfaceArea += b0
                                totalResult.BottomArea += a0
                                totalResult.BottomSurfaceArea += a0
                            End If

                            ' The second triangle repeats the crossing cases, with the tip at p01,
                            ' p10 or p11.
                            If inter3 AndAlso inter4 Then
                                pls.Add(p3, p4)
                                If p01.Z > bottomElevation Then
                                    Dim zm As Double = Math.Min(Math.Min(p01.Z, p3.Z), p4.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    TriangleClippedArea(p01, p3, p4, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(z0 - zm, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += a0
                                Else
                                    Dim zm As Double = Math.Min(Math.Min(Math.Min(p10.Z, p3.Z), p4.Z), p11.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    Triangle4ClippedArea(p10, p3, p4, p11, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(z0 - zm, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += a0
                                End If
                            ElseIf inter3 AndAlso inter5 Then
                                pls.Add(p3, p5)
                                If p10.Z > bottomElevation Then
                                    Dim zm As Double = Math.Min(Math.Min(p10.Z, p3.Z), p5.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    TriangleClippedArea(p10, p3, p5, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(z0 - zm, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += a0
                                Else
                                    Dim zm As Double = Math.Min(Math.Min(Math.Min(p01.Z, p3.Z), p5.Z), p11.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    Triangle4ClippedArea(p01, p3, p5, p11, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(z0 - zm, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += a0
                                End If
                            ElseIf inter4 AndAlso inter5 Then
                                pls.Add(p4, p5)
                                If p11.Z > bottomElevation Then
                                    Dim zm As Double = Math.Min(Math.Min(p11.Z, p4.Z), p5.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    TriangleClippedArea(p11, p4, p5, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(z0 - zm, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += a0
                                Else
                                    Dim zm As Double = Math.Min(Math.Min(Math.Min(p01.Z, p4.Z), p5.Z), p10.Z)
                                    Dim a0 As Double, b0 As Double, z0 As Double
                                    Triangle4ClippedArea(p01, p4, p5, p10, polygon, a0, b0, z0)

                                    totalResult.Volume += a0 * (offset + Math.Max(z0 - zm, 0))
                                    totalResult.TopArea += a0
                                    totalResult.TopSurfaceArea += b0
                                    totalResult.BottomArea += a0
                                    totalResult.BottomSurfaceArea += a0
                                End If
                            ElseIf p01.Z >= bottomElevation AndAlso p10.Z >= bottomElevation AndAlso p11.Z >= bottomElevation Then
                                ' Fallback for the second triangle when its three corners are at
                                ' or above the level.
                                Dim zm As Double = bottomElevation
                                Dim a0 As Double, b0 As Double, z0 As Double
                                TriangleClippedArea(p01, p10, p11, polygon, a0, b0, z0)

                                totalResult.Volume += a0 * (offset + Math.Max(z0 - zm, 0))
                                totalResult.TopArea += a0
                                totalResult.TopSurfaceArea += b0
                                totalResult.BottomArea += a0
                                totalResult.BottomSurfaceArea += a0
                            End If

                        End If
                    End If

                Next
            Next

            ' Loops are built only on request. Unmatched vertex Z values are set to 0 here, not to
            ' the level.
            If intersectionPolygons IsNot Nothing Then
                Dim interiorPolygons As New List(Of Polygon3d)
                Dim exteriorPolygons As New List(Of Polygon3d)
                pls.SortLineSegmentsIntoPolygons(interiorPolygons, exteriorPolygons)

                ' All these should enclose polygons, simply perform the boolean
                For Each p3d In interiorPolygons
                    For Each p In Intersection(polygon, p3d)
                        For Each vtx In p
                            If Double.IsNaN(vtx.Z) Then
                                vtx.Z = 0
                            End If
                        Next
                        intersectionPolygons.Add(p)
                    Next
                Next

                For Each p3d In exteriorPolygons
                    ' All these should be partial broken polygons
                    ' One, two, three or four boundary lines must be added
                    ' Before performing the intersection

                    ' Connect in the order (0,0)->(0,1)->(1,1)->(1,0)->(0,0)

                    ' Corners
                    Dim p00 As Vector3d = surfaceTop.Point(0, 0)
                    Dim p01 As Vector3d = surfaceTop.Point(0, surfaceTop.NY - 1)
                    Dim p10 As Vector3d = surfaceTop.Point(surfaceTop.NX - 1, 0)
                    Dim p11 As Vector3d = surfaceTop.Point(surfaceTop.NX - 1, surfaceTop.NY - 1)

                    ' The checks are if the top coordinates are lower
                    ' than the bottom elevation
                    Dim check00 As Boolean = surfaceTop.Z(0, 0) < bottomElevation
                    ' Each check is True where the top surface is below the level at a grid
                    ' corner, and the closing cases match the other two methods.
                    Dim check01 As Boolean = surfaceTop.Z(0, surfaceTop.NY - 1) < bottomElevation
                    Dim check10 As Boolean = surfaceTop.Z(surfaceTop.NX - 1, 0) < bottomElevation
                    Dim check11 As Boolean = surfaceTop.Z(surfaceTop.NX - 1, surfaceTop.NY - 1) < bottomElevation

                    If check01 AndAlso check10 AndAlso check11 Then
                        p3d.Add(p00)
                    ElseIf check00 AndAlso check10 AndAlso check11 Then
                        p3d.Add(p01)
                    ElseIf check00 AndAlso check01 AndAlso check11 Then
                        p3d.Add(p10)
                    ElseIf check00 AndAlso check01 AndAlso check10 Then
                        p3d.Add(p11)
                    ElseIf check10 AndAlso check11 Then
                        ' One possibility
                        If p3d(p3d.Count - 1).Y = p01.Y Then
                            p3d.Add(p01)
                            p3d.Add(p00)
                        Else
                            p3d.Add(p00)
                            p3d.Add(p01)
                        End If
                    ElseIf check01 AndAlso check11 Then
                        ' One possibility
                        If p3d(p3d.Count - 1).X = p10.X Then
                            p3d.Add(p10)
                            p3d.Add(p00)
                        Else
                            p3d.Add(p00)
                            p3d.Add(p10)
                        End If
                    Else
                        If check01 AndAlso check10 Then
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        End If

                        If check00 AndAlso check11 Then
                            Throw New ArgumentException("Special case not supported yet", "Volumes")
                        End If

                        If check00 AndAlso check10 Then
                            ' Two possibilities
                            If p3d(p3d.Count - 1).X = p11.X Then
                                p3d.Add(p11)
                                p3d.Add(p01)
                            Else
                                p3d.Add(p01)
                                p3d.Add(p11)
                            End If
                        ElseIf check00 AndAlso check01 Then
                            ' Two possibilities
                            If p3d(p3d.Count - 1).Y = p11.Y Then
                                p3d.Add(p11)
                                p3d.Add(p10)
                            Else
                                p3d.Add(p10)
                                p3d.Add(p11)
                            End If
                        Else
                            If check11 Then
                                Throw New ArgumentException("Special case not supported yet", "Volumes")
                            End If
                            If check10 Then
                                Throw New ArgumentException("Special case not supported yet", "Volumes")
                            End If

                            If check01 Then
                                Throw New ArgumentException("Special case not supported yet", "Volumes")
                            End If

                            If check00 Then
                                If p3d(p3d.Count - 1).Y = p10.Y Then
                                    p3d.Add(p10)
                                    p3d.Add(p11)
                                    p3d.Add(p01)
                                Else
                                    p3d.Add(p01)
                                    p3d.Add(p11)
                                    p3d.Add(p10)
                                End If
                            End If
                        End If
                    End If

                    For Each p In Intersection(polygon, p3d)
                        For Each vtx In p
                            If Double.IsNaN(vtx.Z) Then
                                vtx.Z = 0
                            End If
                        Next
                        intersectionPolygons.Add(p)
                    Next
                Next
            End If
        Else
            ' DATA and CONSTANT are the only top options handled.
            Throw New ArgumentException("Surface top option {" & [Enum].GetName(GetType(GeneralDEF.SURFACE_DEFINITION_OPTIONS), surfaceTop.SurfaceOption) & "} not supported", "Volumes")
        End If


        Return totalResult
    End Function

    ''' <summary>
    ''' Unpacks the points and forwards them to the scalar overload. p.X, p.Y and p.Z are properties
    ''' passed ByRef, so VB copies them in and writes them back after the call. p therefore holds
    ''' the computed point when one was solved and keeps its earlier values on an early rejection.
    ''' </summary>
    Private Function LinePlaneIntersected(p1 As Vector3d, p2 As Vector3d, p3 As Vector3d, l1 As Vector3d, l2 As Vector3d, ByRef p As Vector3d) As Boolean
        'Limitations:
        'Parallel plane intersected lines return false
        'Coinciding planes return false

        Dim xp1, xp2, xp3 As Double
        Dim yp1, yp2, yp3 As Double
        Dim zp1, zp2, zp3 As Double
        Dim xl1, xl2 As Double
        Dim yl1, yl2 As Double
        Dim zl1, zl2 As Double

        xp1 = p1.X
        yp1 = p1.Y
        zp1 = p1.Z
        xp2 = p2.X
        yp2 = p2.Y
        zp2 = p2.Z
        xp3 = p3.X
        yp3 = p3.Y
        zp3 = p3.Z
        xl1 = l1.X
        yl1 = l1.Y
        zl1 = l1.Z
        xl2 = l2.X
        yl2 = l2.Y
        zl2 = l2.Z

        Return LinePlaneIntersected(xp1, yp1, zp1, xp2, yp2, zp2, xp3, yp3, zp3, xl1, yl1, zl1, xl2, yl2, zl2, p.X, p.Y, p.Z)
    End Function

    ''' <summary>
    ''' Finds where segment l1-l2 crosses the plane of triangle p1, p2, p3. The point is accepted
    ''' only if it lies inside the box spanned by the three vertices. Cheap box rejections run
    ''' first, then a parallel test, then the plane equation and a parametric solve.
    ''' </summary>
    Private Function LinePlaneIntersected(xp1 As Double, yp1 As Double, zp1 As Double, xp2 As Double, yp2 As Double, zp2 As Double, xp3 As Double, yp3 As Double, zp3 As Double,
                                         xl1 As Double, yl1 As Double, zl1 As Double, xl2 As Double, yl2 As Double, zl2 As Double,
                                         ByRef x0 As Double, ByRef y0 As Double, ByRef z0 As Double) As Boolean
        'Limitations:
        'Parallel plane intersected lines return false
        'Coinciding planes return false

        'return with false if the line is outside the bound box of the plane
        Dim lineMinZ As Double = Math.Min(zl1, zl2)
        ' Box rejection: a segment entirely above, below or beside all three vertices in any axis
        ' cannot meet the triangle.
        If lineMinZ > zp1 AndAlso lineMinZ > zp2 AndAlso lineMinZ > zp3 Then
            Return False
        End If

        Dim lineMaxZ As Double = Math.Max(zl1, zl2)
        If lineMaxZ < zp1 AndAlso lineMaxZ < zp2 AndAlso lineMaxZ < zp3 Then
            Return False
        End If

        Dim lineMinX As Double = Math.Min(xl1, xl2)
        If lineMinX > xp1 AndAlso lineMinX > xp2 AndAlso lineMinX > xp3 Then
            Return False
        End If

        Dim lineMaxX As Double = Math.Max(xl1, xl2)
        If lineMaxX < xp1 AndAlso lineMaxX < xp2 AndAlso lineMaxX < xp3 Then
            Return False
        End If

        Dim lineMinY As Double = Math.Min(yl1, yl2)
        If lineMinY > yp1 AndAlso lineMinY > yp2 AndAlso lineMinY > yp3 Then
            Return False
        End If

        Dim lineMaxY As Double = Math.Max(yl1, yl2)
        If lineMaxY < yp1 AndAlso lineMaxY < yp2 AndAlso lineMaxY < yp3 Then
            Return False
        End If

        ' Edge vectors from p1 span the plane, and vline is the segment direction used in the
        ' triple product.
        Dim vline As New Vector3d(xl2 - xl1, yl2 - yl1, zl2 - zl1)
        Dim vplane1 As New Vector3d(xp2 - xp1, yp2 - yp1, zp2 - zp1)
        Dim vplane2 As New Vector3d(xp3 - xp1, yp3 - yp1, zp3 - zp1)

        'Use the triple product to test the intersection
        Dim result As Double = vplane2.Cross(vplane1).Dot(vline)

        ' The triple product is zero when the segment direction lies in the plane. The 1e-7
        ' threshold is absolute, so it depends on scale: with all three vectors 0.001 long the
        ' product is at most 1e-9, and every such segment is rejected.
        If Math.Abs(result) < 0.0000001 Then
            Return False
        End If

        'Lemma: Only two situations are given
        '1. Normal vector and plane vector are parallel and no intersection 
        'or coincide
        '2. Good intersection

        Dim A As Double, B As Double, C As Double, D As Double
        'since these will be used to test the intersect point the 
        'answer will have a greater chance to be more accurate if 
        'these values are calculated from the original triangle rather
        'than using results from the plane class
        CalculatePlaneEquation(xp1, yp1, zp1, xp2, yp2, zp2, xp3, yp3, zp3, A, B, C, D)

        ' Signed plane values of the endpoints. Zero means the endpoint lies on the plane, which
        ' the inclusive comparisons below accept.
        Dim l1Eval As Double = A * xl1 + B * yl1 + C * zl1 + D
        Dim l2Eval As Double = A * xl2 + B * yl2 + C * zl2 + D

        'if both of these are greater than 0 then there is 
        'no intersection since the line has not yet
        'crossed the plane
        'if both of these are less than 0 then there is 
        'no intersection since the line has already crossed
        'the plane and left the possibility of exiting on
        'the other side 
        'if the signs are different then there is an intersection
        If (l1Eval <= 0 And l2Eval >= 0) Or (l1Eval >= 0 And l2Eval <= 0) Then
            'Calculate the common denominator
            Dim nca As Double = A * (xl1 - xl2) + B * (yl1 - yl2) + C * (zl1 - zl2)

            ' nca is the normal dotted with (l1 - l2). It is zero only for a segment parallel to
            ' the plane or of zero length.
            If nca = 0 Then
                Return False
            End If

            'Calculate the intermediate interpolation point
            Dim t As Double
            ' Solving A·(l1 + t(l2 - l1)) + D = 0 gives t = l1Eval / nca. Example: for plane z = 0
            ' (A = B = 0, C = 1, D = 0) with l1 at z = 2 and l2 at z = -2, l1Eval = 2, nca = 4 and
            ' t = 0.5, the midpoint. Opposite-sign endpoint values keep t within 0..1.
            t = l1Eval / nca

            'Find the actual coordinates of the 
            'intersection point
            x0 = xl1 + t * (xl2 - xl1)
            ' x0, y0 and z0 are written before the bounds check, so a False return from that check
            ' still leaves the solved point in them.
            y0 = yl1 + t * (yl2 - yl1)
            z0 = zl1 + t * (zl2 - zl1)

            'if the intersection point lies within the bounds
            'of the triangle there is an intersection
            If z0 > zp1 AndAlso z0 > zp2 AndAlso z0 > zp3 Then
                ' The acceptance test compares against the box spanned by the three vertices on
                ' each axis, not against the triangle's edges.
                Return False
            ElseIf z0 < zp1 AndAlso z0 < zp2 AndAlso z0 < zp3 Then
                Return False
            ElseIf x0 > xp1 AndAlso x0 > xp2 AndAlso x0 > xp3 Then
                Return False
            ElseIf x0 < xp1 AndAlso x0 < xp2 AndAlso x0 < xp3 Then
                Return False
            ElseIf y0 > yp1 AndAlso y0 > yp2 AndAlso y0 > yp3 Then
                Return False
            ElseIf y0 < yp1 AndAlso y0 < yp2 AndAlso y0 < yp3 Then
                Return False
            Else
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' A, B and C form the normal from the determinant expansion, and D places the plane, so A x +
    ''' B y + C z + D = 0 at all three points. Example: (0,0,0), (1,0,0), (0,1,0) give A = 0, B = 0,
    ''' C = 1, D = 0, the plane z = 0. Collinear points make all four values 0.
    ''' </summary>
    Private Sub CalculatePlaneEquation(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double, x3 As Double, y3 As Double, z3 As Double,
                                      ByRef A As Double, ByRef B As Double, ByRef C As Double, ByRef D As Double)
        'calculate the values of A, B, C and D of the plane through the three points

        A = y1 * (z2 - z3) + y2 * (z3 - z1) + y3 * (z1 - z2)

        B = z1 * (x2 - x3) + z2 * (x3 - x1) + z3 * (x1 - x2)

        C = x1 * (y2 - y3) + x2 * (y3 - y1) + x3 * (y1 - y2)

        D = -1 * (x1 * (y2 * z3 - y3 * z2) + x2 * (y3 * z1 - y1 * z3) + x3 * (y1 * z2 - y2 * z1))
    End Sub

    ''' <summary>
    ''' Volume of the column from the cell's surface up to level top, over the part of the cell
    ''' inside polygon. With z the highest corner, the plan area times (top - z) plus each half's
    ''' area times (z minus its mean) sums to area times (top - mean). Example: halves of 0.5 with
    ''' means 4 and 6, z = 7 and top 10 give 3 + 1.5 + 0.5 = 5.
    ''' </summary>
    Private Function Calculate(top As Double, p0 As Vector3d, p1 As Vector3d, p2 As Vector3d, p3 As Vector3d, polygon As Polygon2d) As RESULT
        Dim z As Double = Math.Max(Math.Max(Math.Max(p0.Z, p1.Z), p2.Z), p3.Z)
        If z > top Then
            Throw New InvalidDataException("Not a valid volume; calculate the region intersection and split the object")
        End If

        Dim m0 As Double = 0
        Dim m1 As Double = 0
        Dim a0_left As Double = 0
        Dim a1_left As Double = 0
        Dim a0_right As Double = 0
        Dim a1_right As Double = 0

        ' a0_left and a1_left receive the plan areas of halves 0 and 1, a0_right and a1_right
        ' their sloped areas, and m0 and m1 their area-weighted mean elevations.
        SquareClippedArea(p0, p1, p2, p3, polygon, a0_left, a0_right, m0, a1_left, a1_right, m1)
        ' A mean cannot exceed the highest corner on a plane; Max(..., 0) keeps rounding noise
        ' from producing a negative height.
        Dim h0 As Double = Math.Max(z - m0, 0)
        Dim h1 As Double = Math.Max(z - m1, 0)
        ' Only the bottom of this column is sloped, so BottomSurfaceArea takes the sloped sum
        ' while the other three areas are the plan area.
        Return New RESULT With {
            .Volume = (a0_left + a1_left) * (top - z) + a0_left * h0 + a1_left * h1,
            .TopArea = a0_left + a1_left,
            .TopSurfaceArea = a0_left + a1_left,
            .BottomArea = a0_left + a1_left,
            .BottomSurfaceArea = a0_right + a1_right
        }
    End Function

    ''' <summary>
    ''' Mirror of the previous overload for a column from level bottom up to the surface. With z the
    ''' lowest corner, the result is area times (mean - bottom); a corner below bottom throws.
    ''' </summary>
    Private Function Calculate(p0 As Vector3d, p1 As Vector3d, p2 As Vector3d, p3 As Vector3d, bottom As Double, polygon As Polygon2d) As RESULT
        Dim z As Double = Math.Min(Math.Min(Math.Min(p0.Z, p1.Z), p2.Z), p3.Z)
        If z < bottom Then
            Throw New InvalidDataException("Not a valid volume; calculate the region intersection and split the object")
        End If

        Dim m0 As Double = 0
        Dim m1 As Double = 0
        Dim a0_left As Double = 0
        Dim a1_left As Double = 0
        Dim a0_right As Double = 0
        Dim a1_right As Double = 0
        SquareClippedArea(p0, p1, p2, p3, polygon, a0_left, a0_right, m0, a1_left, a1_right, m1)
        ' Heights run from the lowest corner up to each half's mean, again clamped at 0.
        Dim h0 As Double = Math.Max(m0 - z, 0)
        Dim h1 As Double = Math.Max(m1 - z, 0)
        ' Here the sloped area belongs to the top, so TopSurfaceArea takes it.
        Return New RESULT With {
            .Volume = (a0_left + a1_left) * (z - bottom) + a0_left * h0 + a1_left * h1,
            .TopArea = a0_left + a1_left,
            .TopSurfaceArea = a0_right + a1_right,
            .BottomArea = a0_left + a1_left,
            .BottomSurfaceArea = a0_left + a1_left
        }
    End Function

    ''' <summary>
    ''' Clips polygon (subject) against region3d (clip) with even-odd fill and returns each
    ''' resulting ring as a Polygon3d. A vertex takes Z from a region vertex within
    ''' 10^-_decimalPlaces in both X and Y, 0.001 for 3 places, and the last such match wins.
    ''' Vertices created by the clipping keep NaN, and a failed Execute returns an empty list.
    ''' </summary>
    Private Function Intersection(polygon As Polygon2d, region3d As Polygon3d) As List(Of Polygon3d)
        Dim subject As New List(Of Clipper.IntPoint)
        For Each pnt In polygon
            subject.Add(Vector2dToIntPoint(pnt))
        Next

        Dim clip As New List(Of List(Of Clipper.IntPoint))
        Dim v As New List(Of Clipper.IntPoint)
        For Each pnt In region3d
            v.Add(Vector3dToIntPoint(pnt))
        Next
        clip.Add(v)

        ' A fresh engine per call keeps paths from earlier calls out of this result.
        Dim clipEngine As Clipper.Clipper = New Clipper.Clipper(0)
        clipEngine.AddPath(subject, Clipper.PolyType.ptSubject, True)
        clipEngine.AddPaths(clip, Clipper.PolyType.ptClip, True)

        Dim solution As New List(Of List(Of Clipper.IntPoint))
        Dim ipolygons As New List(Of Polygon3d)
        If clipEngine.Execute(Clipper.ClipType.ctIntersection, solution, Clipper.PolyFillType.pftEvenOdd, Clipper.PolyFillType.pftEvenOdd) Then
            For i As Integer = 0 To solution.Count - 1
                Dim polygon3dcrp As New Polygon3d
                For Each ip In solution(i)

                    Dim vertex As Vector3d = IntPointToVector3d(ip)
                    For Each p In region3d
                        ' The tolerance equals one integer step, so a vertex that survived the
                        ' integer round trip unchanged still finds its source.
                        If Math.Abs(vertex.X - p.X) < 10 ^ (-_decimalPlaces) AndAlso Math.Abs(vertex.Y - p.Y) < 10 ^ (-_decimalPlaces) Then
                            vertex.Z = p.Z
                        End If
                    Next
                    polygon3dcrp.Add(vertex)
                Next
                ipolygons.Add(polygon3dcrp)
            Next
        End If
        Return ipolygons
    End Function

    ''' <summary>
    ''' Splits the cell into two triangles along the line from (xmin, ymax) to (xmax, ymin) and
    ''' clips each one to polygon. For each it reports the plan area inside polygon, the sloped area
    ''' on its own plane and the area-weighted mean elevation. The first plane runs through p0, p1,
    ''' p2 and the second through p1, p2, p3, so p1 and p2 must be the diagonal corners.
    ''' </summary>
    Private Sub SquareClippedArea(p0 As Vector3d, p1 As Vector3d, p2 As Vector3d, p3 As Vector3d, polygon As Polygon2d,
                                  ByRef areaLeft As Double, ByRef surfaceAreaLeft As Double, ByRef centroidLeft As Double,
                                  ByRef areaRight As Double, ByRef surfaceAreaRight As Double, ByRef centroidRight As Double)
        Dim a As Double, b As Double, c As Double, d As Double
        ' The plane coefficients satisfy a x + b y + c z + d = 0 and are used below to lift
        ' clipped vertices back onto the surface.
        p0.CalculatePlaneEquationFromTriangle(p1, p2, a, b, c, d)

        Dim e As Double, f As Double, g As Double, h As Double
        p1.CalculatePlaneEquationFromTriangle(p2, p3, e, f, g, h)

        ' xmin and ymin come from p0 alone, so p0 must be the corner with the smallest X and Y.
        Dim xmin As Double = p0.X
        Dim xmax As Double = Math.Max(p1.X, p2.X)
        Dim ymin As Double = p0.Y
        Dim ymax As Double = Math.Max(p1.Y, p2.Y)

        ' Despite the name, square1 holds three points: the half with corner (xmin, ymin). square2
        ' is the half with corner (xmax, ymax).
        Dim square1 As New List(Of Clipper.IntPoint)
        square1.Add(DataToIntPoint(xmin, ymin))
        square1.Add(DataToIntPoint(xmin, ymax))
        square1.Add(DataToIntPoint(xmax, ymin))

        Dim square2 As New List(Of Clipper.IntPoint)
        square2.Add(DataToIntPoint(xmin, ymax))
        square2.Add(DataToIntPoint(xmax, ymax))
        square2.Add(DataToIntPoint(xmax, ymin))

        Dim clip As New List(Of List(Of Clipper.IntPoint))
        Dim v As New List(Of Clipper.IntPoint)
        For Each pnt In polygon
            v.Add(Vector2dToIntPoint(pnt))
        Next
        clip.Add(v)

        ' Outputs are zeroed first, so a failed or empty clip reports zero area and a zero mean.
        areaLeft = 0
        surfaceAreaLeft = 0
        centroidLeft = 0
        Dim clipEngine As Clipper.Clipper = New Clipper.Clipper(0)
        clipEngine.AddPath(square1, Clipper.PolyType.ptSubject, True)
        clipEngine.AddPaths(clip, Clipper.PolyType.ptClip, True)
        Dim solution As New List(Of List(Of Clipper.IntPoint))
        If clipEngine.Execute(Clipper.ClipType.ctIntersection, solution, Clipper.PolyFillType.pftEvenOdd, Clipper.PolyFillType.pftEvenOdd) Then
            For i As Integer = 0 To solution.Count - 1
                Dim clippedPolygon As New Polygon3d
                For Each ip In solution(i)
                    Dim v2d As Vector3d = IntPointToVector3d(ip)
                    ' The clipped vertex is lifted onto the first plane. c must be non-zero; c = 0
                    ' gives an infinite or NaN Z.
                    v2d.Z = -(a * v2d.X + b * v2d.Y + d) / c
                    clippedPolygon.Add(v2d)
                Next

                Dim mesh As New Polygon3d
                Dim a0 As Double = 0
                ' The clipped piece is turned into a mesh read as consecutive vertex triples
                ' below.
                Polygons.PolygonToMesh(clippedPolygon, mesh)
                Dim totalAreaMesh As Double = 0
                For j As Integer = 0 To mesh.Count \ 3 - 1
                    ' On a plane, the average of a triangle's three vertex Z values equals the Z
                    ' at its centroid, so this area-weighted sum yields the exact mean elevation
                    ' of the piece.
                    Dim averageElevation = (mesh(j * 3).Z + mesh(j * 3 + 1).Z + mesh(j * 3 + 2).Z) / 3
                    Dim area = mesh(j * 3).GetAreaOfTriangle(mesh(j * 3 + 1), mesh(j * 3 + 2))
                    a0 += averageElevation * area
                    totalAreaMesh += area

                    Dim l0 = mesh(j * 3).DistanceTo(mesh(j * 3 + 1))
                    Dim l1 = mesh(j * 3 + 1).DistanceTo(mesh(j * 3 + 2))
                    Dim l2 = mesh(j * 3).DistanceTo(mesh(j * 3 + 2))

                    ' Heron's formula on the DistanceTo edge lengths gives each triangle's sloped
                    ' area. For example, sides 3, 4, 5 give s = 6 and Sqrt(6 * 3 * 2 * 1) = 6.
                    Dim s As Double = (l0 + l1 + l2) * 0.5
                    surfaceAreaLeft += Math.Sqrt(s * (s - l0) * (s - l1) * (s - l2))
                Next
                ' A mesh with no area leaves a0 at 0 instead of dividing by zero.
                If totalAreaMesh <> 0 Then
                    a0 /= totalAreaMesh
                End If

                ' Pieces are combined by plan area. Pieces of area 1 and 3 with means 4 and 8 give
                ' (4 + 24) / 4 = 7.
                centroidLeft += a0 * clippedPolygon.AreaXY
                areaLeft += clippedPolygon.AreaXY
            Next
            If areaLeft <> 0 Then
                centroidLeft /= areaLeft
            End If
        End If

        ' The second half repeats the same steps with the plane through p1, p2, p3 (e, f, g, h).
        areaRight = 0
        surfaceAreaRight = 0
        centroidRight = 0
        clipEngine = New Clipper.Clipper(0)
        clipEngine.AddPath(square2, Clipper.PolyType.ptSubject, True)
        clipEngine.AddPaths(clip, Clipper.PolyType.ptClip, True)

        solution = New List(Of List(Of Clipper.IntPoint))
        If clipEngine.Execute(Clipper.ClipType.ctIntersection, solution, Clipper.PolyFillType.pftEvenOdd, Clipper.PolyFillType.pftEvenOdd) Then
            For i As Integer = 0 To solution.Count - 1
                Dim clippedPolygon As New Polygon3d
                For Each ip In solution(i)

                    Dim v2d As Vector3d = IntPointToVector3d(ip)
                    ' The second half's vertices are lifted onto its own plane. g must be non-zero
                    ' for the same reason c must be above.
                    v2d.Z = -(e * v2d.X + f * v2d.Y + h) / g
                    clippedPolygon.Add(v2d)
                Next

                Dim mesh As New Polygon3d
                Dim a0 As Double = 0
                Polygons.PolygonToMesh(clippedPolygon, mesh)
                Dim totalAreaMesh As Double = 0
                For j As Integer = 0 To mesh.Count \ 3 - 1
                    Dim averageElevation = (mesh(j * 3).Z + mesh(j * 3 + 1).Z + mesh(j * 3 + 2).Z) / 3
                    Dim area = mesh(j * 3).GetAreaOfTriangle(mesh(j * 3 + 1), mesh(j * 3 + 2))
                    a0 += averageElevation * area
                    totalAreaMesh += area

                    Dim l0 = mesh(j * 3).DistanceTo(mesh(j * 3 + 1))
                    Dim l1 = mesh(j * 3 + 1).DistanceTo(mesh(j * 3 + 2))
                    Dim l2 = mesh(j * 3).DistanceTo(mesh(j * 3 + 2))

                    Dim s As Double = (l0 + l1 + l2) * 0.5
                    surfaceAreaRight += Math.Sqrt(s * (s - l0) * (s - l1) * (s - l2))
                Next
                If totalAreaMesh <> 0 Then
                    a0 /= totalAreaMesh
                End If

                centroidRight += a0 * clippedPolygon.AreaXY
                areaRight += clippedPolygon.AreaXY
            Next
            If areaRight <> 0 Then
                centroidRight /= areaRight
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same measurement as SquareClippedArea to one quadrilateral p0..p3. Its footprint
    ''' is clipped to polygon and Z comes from the plane through p0, p1, p2 only. The four points
    ''' must therefore be coplanar for the result to match the fourth point.
    ''' </summary>
    Private Sub Triangle4ClippedArea(p0 As Vector3d, p1 As Vector3d, p2 As Vector3d, p3 As Vector3d, polygon As Polygon2d,
                                     ByRef area As Double, ByRef surfaceArea As Double, ByRef centroid As Double)
        Dim a As Double, b As Double, c As Double, d As Double
        p0.CalculatePlaneEquationFromTriangle(p1, p2, a, b, c, d)

        Dim x0 As Double = p0.X
        Dim y0 As Double = p0.Y
        Dim x1 As Double = p1.X
        Dim y1 As Double = p1.Y
        Dim x2 As Double = p2.X
        Dim y2 As Double = p2.Y
        Dim x3 As Double = p3.X
        Dim y3 As Double = p3.Y

        ' The points form a ring in the order given. Callers list them so that the quadrilateral
        ' does not cross itself, e.g. p01, p1, p2, p10 with p1 and p2 on the two edges from p00.
        Dim shape As New List(Of Clipper.IntPoint)
        shape.Add(DataToIntPoint(x0, y0))
        shape.Add(DataToIntPoint(x1, y1))
        shape.Add(DataToIntPoint(x2, y2))
        shape.Add(DataToIntPoint(x3, y3))

        Dim clip As New List(Of List(Of Clipper.IntPoint))
        Dim v As New List(Of Clipper.IntPoint)
        For Each pnt In polygon
            v.Add(Vector2dToIntPoint(pnt))
        Next
        clip.Add(v)

        area = 0
        surfaceArea = 0
        centroid = 0
        Dim clipEngine As Clipper.Clipper = New Clipper.Clipper(0)
        clipEngine.AddPath(shape, Clipper.PolyType.ptSubject, True)
        clipEngine.AddPaths(clip, Clipper.PolyType.ptClip, True)

        Dim solution As New List(Of List(Of Clipper.IntPoint))
        If clipEngine.Execute(Clipper.ClipType.ctIntersection, solution, Clipper.PolyFillType.pftEvenOdd, Clipper.PolyFillType.pftEvenOdd) Then
            For i As Integer = 0 To solution.Count - 1
                Dim clippedPolygon As New Polygon3d
                For Each ip In solution(i)

                    Dim v2d As Vector3d = IntPointToVector3d(ip)
                    ' Every clipped vertex takes Z from the plane, so a fourth point off that
                    ' plane is not reflected in the mean or the sloped area.
                    v2d.Z = -(a * v2d.X + b * v2d.Y + d) / c
                    clippedPolygon.Add(v2d)
                Next

                Dim mesh As New Polygon3d
                Dim a0 As Double = 0
                Polygons.PolygonToMesh(clippedPolygon, mesh)
                Dim totalAreaMesh As Double = 0
                For j As Integer = 0 To mesh.Count \ 3 - 1
                    Dim averageElevation = (mesh(j * 3).Z + mesh(j * 3 + 1).Z + mesh(j * 3 + 2).Z) / 3
                    Dim triangleArea = mesh(j * 3).GetAreaOfTriangle(mesh(j * 3 + 1), mesh(j * 3 + 2))
                    a0 += averageElevation * triangleArea
                    totalAreaMesh += triangleArea

                    Dim l0 = mesh(j * 3).DistanceTo(mesh(j * 3 + 1))
                    Dim l1 = mesh(j * 3 + 1).DistanceTo(mesh(j * 3 + 2))
                    Dim l2 = mesh(j * 3).DistanceTo(mesh(j * 3 + 2))

                    Dim s As Double = (l0 + l1 + l2) * 0.5
                    surfaceArea += Math.Sqrt(s * (s - l0) * (s - l1) * (s - l2))
                Next
                If totalAreaMesh <> 0 Then
                    a0 /= totalAreaMesh
                End If

                ' Plan-area weighting combines the pieces when the polygon splits the
                ' quadrilateral into several parts.
                centroid += a0 * clippedPolygon.AreaXY
                area += clippedPolygon.AreaXY
            Next
            If area <> 0 Then
                centroid /= area
            End If
        End If
    End Sub

    ''' <summary>
    ''' Single-triangle version, where the plane through p0, p1, p2 fits the whole shape exactly.
    ''' </summary>
    Private Sub TriangleClippedArea(p0 As Vector3d, p1 As Vector3d, p2 As Vector3d, polygon As Polygon2d, ByRef area As Double, ByRef surfaceArea As Double, ByRef centroid As Double)
        Dim a As Double, b As Double, c As Double, d As Double
        p0.CalculatePlaneEquationFromTriangle(p1, p2, a, b, c, d)

        Dim x0 As Double = p0.X
        Dim y0 As Double = p0.Y
        Dim x1 As Double = p1.X
        Dim y1 As Double = p1.Y
        Dim x2 As Double = p2.X
        Dim y2 As Double = p2.Y

        Dim shape As New List(Of Clipper.IntPoint)
        shape.Add(DataToIntPoint(x0, y0))
        shape.Add(DataToIntPoint(x1, y1))
        shape.Add(DataToIntPoint(x2, y2))

        Dim clip As New List(Of List(Of Clipper.IntPoint))
        Dim v As New List(Of Clipper.IntPoint)
        For Each pnt In polygon
            v.Add(Vector2dToIntPoint(pnt))
        Next
        clip.Add(v)

        area = 0
        surfaceArea = 0
        centroid = 0
        Dim clipEngine As Clipper.Clipper = New Clipper.Clipper(0)
        clipEngine.AddPath(shape, Clipper.PolyType.ptSubject, True)
        clipEngine.AddPaths(clip, Clipper.PolyType.ptClip, True)

        Dim solution As New List(Of List(Of Clipper.IntPoint))
        If clipEngine.Execute(Clipper.ClipType.ctIntersection, solution, Clipper.PolyFillType.pftEvenOdd, Clipper.PolyFillType.pftEvenOdd) Then
            For i As Integer = 0 To solution.Count - 1
                Dim clippedPolygon As New Polygon3d
                For Each ip In solution(i)

                    Dim v2d As Vector3d = IntPointToVector3d(ip)
                    ' Clipped vertices are lifted onto the triangle's plane. c = 0 would again
                    ' give an infinite or NaN Z.
                    v2d.Z = -(a * v2d.X + b * v2d.Y + d) / c
                    clippedPolygon.Add(v2d)
                Next

                Dim mesh As New Polygon3d
                Dim a0 As Double = 0
                Polygons.PolygonToMesh(clippedPolygon, mesh)
                Dim totalAreaMesh As Double = 0
                For j As Integer = 0 To mesh.Count \ 3 - 1
                    Dim averageElevation = (mesh(j * 3).Z + mesh(j * 3 + 1).Z + mesh(j * 3 + 2).Z) / 3
                    Dim triangleArea = mesh(j * 3).GetAreaOfTriangle(mesh(j * 3 + 1), mesh(j * 3 + 2))
                    a0 += averageElevation * triangleArea
                    totalAreaMesh += triangleArea

                    Dim l0 = mesh(j * 3).DistanceTo(mesh(j * 3 + 1))
                    Dim l1 = mesh(j * 3 + 1).DistanceTo(mesh(j * 3 + 2))
                    Dim l2 = mesh(j * 3).DistanceTo(mesh(j * 3 + 2))

                    Dim s As Double = (l0 + l1 + l2) * 0.5
                    surfaceArea += Math.Sqrt(s * (s - l0) * (s - l1) * (s - l2))
                Next
                If totalAreaMesh <> 0 Then
                    a0 /= totalAreaMesh
                End If

                centroid += a0 * clippedPolygon.AreaXY
                area += clippedPolygon.AreaXY
            Next
            If area <> 0 Then
                centroid /= area
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects how getVolume treats each cell's thickness: keep positive parts, keep the magnitude
    ''' of negative parts, add magnitudes, or add signed values.
    ''' </summary>
    Public Enum OVERLAP_OPTION As Integer
        POSITIVE = 0
        NEGATIVE = 1
        SUM_ABSOLUTE = 2
        SUM_SIGNED = 3
    End Enum

    ''' <summary>
    ''' Holds a volume, plan areas (TopArea, BottomArea) and sloped areas (TopSurfaceArea,
    ''' BottomSurfaceArea). Fields start at 0 in a New RESULT, and the volume methods add cell
    ''' contributions into a single instance.
    ''' </summary>
    Public Structure RESULT
        Public Volume As Double
        Public TopArea As Double
        Public TopSurfaceArea As Double
        Public BottomArea As Double
        Public BottomSurfaceArea As Double
    End Structure

End Class

End Namespace
