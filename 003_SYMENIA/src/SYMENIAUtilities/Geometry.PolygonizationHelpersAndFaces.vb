Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSCAD.CADDEF

Namespace SYMENIAUtilities
Partial Public Class Geometry

#Region "Polygonization"

    ''' <summary>
    ''' Recursive function that defines the hull of a point distribution for Polygonization_ApplyZigZag
    ''' </summary>
    ''' <param name="P"></param>
    ''' <param name="pLeft"></param>
    ''' <param name="pRight"></param>
    ''' <param name="faceDir"></param>
    ''' <param name="pStorage"></param>
    ''' <remarks></remarks>
    Private Shared Sub Polygonization_Hull(ByVal P As List(Of SIMPLE_3D_POINT_D),
                                           ByVal pLeft As SIMPLE_3D_POINT_D,
                                           ByVal pRight As SIMPLE_3D_POINT_D,
                                           ByVal faceDir As Integer,
                                           ByVal pStorage As List(Of SIMPLE_3D_POINT_D))

        Dim splitIndex As Integer
        Dim splitPoint As SIMPLE_3D_POINT_D
        Dim nLeftOfSplit As Integer
        Dim LeftOfSplit As New List(Of SIMPLE_3D_POINT_D)
        Dim RightOfSplit As New List(Of SIMPLE_3D_POINT_D)
        Dim lineSide As MyLineD
        Dim lineBottom As MyLineD

        ' Only the two endpoints remain. Contains stops a point shared by neighbouring segments,
        ' or one that went into both halves, from being stored twice.
        If P.Count = 2 Then
            If Not pStorage.Contains(P(0)) Then
                pStorage.Add(P(0))
            End If
            If Not pStorage.Contains(P(1)) Then
                pStorage.Add(P(1))
            End If
        Else

            'find the point that gives maximum deviation
            'from the line connecting the Left and right points
            splitIndex = Geometry.Polygonization_splitAt(P, pLeft, pRight)
            splitPoint = P(splitIndex)

            lineSide = New MyLineD(pLeft, splitPoint)
            lineBottom = New MyLineD(splitPoint, pRight)

            LeftOfSplit.Clear()
            RightOfSplit.Clear()

            'count the number of points to the left, right
            'and on the split line.
            'Continue until P is near empty
            For nLeftOfSplit = 0 To P.Count - 3

                ' The split point is skipped here because it is appended below as an endpoint of
                ' both halves. A point may pass both side tests and land in both halves.
                If nLeftOfSplit <> splitIndex Then
                    ' faceDir 0 keeps the points for which onLeft is true on each new edge. Any
                    ' other value keeps the opposite side, so the value picks which side of the
                    ' pLeft-pRight line is traced.
                    If faceDir = 0 Then
                        'counterclockwise
                        If lineSide.onLeft(P(nLeftOfSplit)) Then
                            LeftOfSplit.Add(P(nLeftOfSplit))
                        End If
                        If lineBottom.onLeft(P(nLeftOfSplit)) Then
                            RightOfSplit.Add(P(nLeftOfSplit))
                        End If
                    Else
                        'clockwise
                        If Not lineSide.onLeft(P(nLeftOfSplit)) Then
                            LeftOfSplit.Add(P(nLeftOfSplit))
                        End If
                        If Not lineBottom.onLeft(P(nLeftOfSplit)) Then
                            RightOfSplit.Add(P(nLeftOfSplit))
                        End If
                    End If

                End If
            Next

            ' Every list passed to this routine ends with its two segment endpoints. That is why
            ' the scan above and Polygonization_splitAt stop at Count - 3. Appending
            ' pLeft/splitPoint and splitPoint/pRight last keeps that rule for the recursive calls,
            ' and the first caller must follow it too.
            LeftOfSplit.Add(pLeft)
            LeftOfSplit.Add(splitPoint)
            RightOfSplit.Add(splitPoint)
            RightOfSplit.Add(pRight)
            ' Each sub-list leaves the split point out of its interior, so it holds at most Count
            ' - 1 points and the recursion reaches the two-point case. The left half runs first,
            ' so pStorage fills in order from pLeft through splitPoint to pRight.
            Polygonization_Hull(LeftOfSplit, pLeft, splitPoint, faceDir, pStorage)
            Polygonization_Hull(RightOfSplit, splitPoint, pRight, faceDir, pStorage)
        End If
    End Sub

    ''' <summary>
    ''' Used by Polygonization_ApplyZigZag
    ''' </summary>
    ''' <param name="P"></param>
    ''' <param name="pLeft"></param>
    ''' <param name="pRight"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function Polygonization_splitAt(ByVal P As List(Of SIMPLE_3D_POINT_F),
                                                   ByVal pLeft As SIMPLE_3D_POINT_F,
                                                   ByVal pRight As SIMPLE_3D_POINT_F) As Integer

        Dim mx As Single = 0.0!, projectX As Single, projectY As Single
        Dim dist As Single = 0.0!
        Dim maxDist As Single = 0.0!
        Dim splitIndex As Integer = 0
        Dim splitPoint As SIMPLE_3D_POINT_F
        Dim line As MyLine = New MyLine(pLeft, pRight)

        ' Only interior points are scanned, since the last two entries are the segment endpoints.
        ' Ties keep the earliest index. If every point lies on the line, or P holds two points or
        ' fewer, index 0 is returned.
        For nP = 0 To P.Count - 3

            splitPoint = P(nP)
            ' A vertical line has no slope, so the projection takes pLeft's X and the point's own
            ' Y.
            If line.slopeUndefined Then

                projectX = pLeft.X
                projectY = splitPoint.Y

            Else

                ' the projected point of p onto L is (projectX, projectY)
                ' Derive the formula from the slide deck "Unit 1: Planar Objects"
                ' page 15: http://scorec.rpi.edu/REPORTS/lectures.pdf
                ' For convenience, repeat the result as follows: the mx = 1/m and my = -m.
                '        x = [mx * p0x + my * p0y + my * (my * L->P[1]->x - L->P[1]->y) + L->P[1]->y] / (mx + my);
                '        y = my * (x - L->P[1]->x) + L->P[1]->y;
                If pRight.Y = pLeft.Y Then
                    projectX = splitPoint.X
                    projectY = pLeft.Y
                Else
                    ' This is the foot of the perpendicular from splitPoint to the line through
                    ' pLeft with slope m. Example: pLeft (0,0), m = 1 and point (0,2) give
                    ' projectX = 2 / 2 = 1 and projectY = 1, a distance of about 1.414.
                    projectX = (splitPoint.X + line.slope * (line.slope * pLeft.X - pLeft.Y + splitPoint.Y)) / (1.0! + line.slope * line.slope)
                    projectY = (line.slope * (projectX - pLeft.X) + pLeft.Y)
                End If

            End If

            dist = CSng(Math.Sqrt((splitPoint.Y - projectY) * (splitPoint.Y - projectY) + (splitPoint.X - projectX) * (splitPoint.X - projectX)))
            If dist > maxDist Then

                maxDist = dist
                splitIndex = nP
            End If


        Next

        Return splitIndex
    End Function

    ''' <summary>
    ''' This is the Double counterpart of the routine above. The last two entries of P are again the
    ''' endpoints and are not scanned.
    ''' </summary>
    Private Shared Function Polygonization_splitAt(ByVal P As List(Of SIMPLE_3D_POINT_D),
                                                   ByVal pLeft As SIMPLE_3D_POINT_D,
                                                   ByVal pRight As SIMPLE_3D_POINT_D) As Integer

        Dim mx As Double = 0.0!, projectX As Double, projectY As Double
        Dim dist As Double = 0.0!
        Dim maxDist As Double = 0.0!
        Dim splitIndex As Integer = 0
        Dim splitPoint As SIMPLE_3D_POINT_D
        Dim line As MyLineD = New MyLineD(pLeft, pRight)

        For nP = 0 To P.Count - 3

            splitPoint = P(nP)
            If line.slopeUndefined Then

                projectX = pLeft.X
                projectY = splitPoint.Y

            Else

                ' the projected point of p onto L is (projectX, projectY)
                ' Derive the formula from the slide deck "Unit 1: Planar Objects"
                ' page 15: http://scorec.rpi.edu/REPORTS/lectures.pdf
                ' For convenience, repeat the result as follows: the mx = 1/m and my = -m.
                '        x = [mx * p0x + my * p0y + my * (my * L->P[1]->x - L->P[1]->y) + L->P[1]->y] / (mx + my);
                '        y = my * (x - L->P[1]->x) + L->P[1]->y;
                If pRight.Y = pLeft.Y Then
                    projectX = splitPoint.X
                    projectY = pLeft.Y
                Else
                    projectX = (splitPoint.X + line.slope * (line.slope * pLeft.X - pLeft.Y + splitPoint.Y)) / (1.0! + line.slope * line.slope)
                    projectY = (line.slope * (projectX - pLeft.X) + pLeft.Y)
                End If

            End If

            ' In this Double overload the distance is still rounded to Single by CSng before the
            ' comparison. Distances that differ below Single precision therefore tie, and the
            ' earlier index wins.
            dist = CSng(Math.Sqrt((splitPoint.Y - projectY) * (splitPoint.Y - projectY) +
                              (splitPoint.X - projectX) * (splitPoint.X - projectX)))
            If dist > maxDist Then

                maxDist = dist
                splitIndex = nP
            End If


        Next

        Return splitIndex
    End Function

    ''' <summary>
    ''' Takes a set of points on a horizontal of vertical line and sorts the points to try to ensure that they form
    ''' a closed polygon.  The sorting that is applied relates to the series of points on either the y- or x-axis.  Elements
    ''' splitting the series are removed, and others in the series are re-sorted to try to optimise closure for a polygon.
    ''' </summary>
    ''' <param name="linePoints">The series of points on a horizontal or vertical line to sorted so that the order is cleaned-up
    ''' to facilitate closed polygons.  Returns a vector of
    ''' </param>
    ''' <remarks>
    ''' This algorithm is based on a similar routine coded for an earlier project.  The method
    ''' developed for the above mentioned project (written in C++) does 'fake' a closed-polygon.  This series stores
    ''' point that are given values like any other grid point, but the values range from -100 to -200.  These point tell
    ''' the Visualisation classes that they are 'arbitrary' points (they are inferences of a polygon).  These points link
    ''' a visible edge of a polyhedron to the opposite face.  The algorithm here was developed for, and optimised with
    ''' performance in mind.
    ''' </remarks>
    Public Shared Sub Polygonization_ApplyZigZag(ByRef linePoints As List(Of SIMPLE_3D_POINT_F))

        Dim sI, nP0, nP1, nP2 As Integer
        Dim nv0, nv1, nv2 As SIMPLE_3D_POINT_F

        ' First, look for the start of the section we are interested in - check the first point
        ' first.
        sI = 0
        ' This finds the first index whose next two steps are both axis-aligned, sharing X or Y,
        ' and leaves sI one past it on the middle point. If no such pair exists, sI ends at Count
        ' - 1. An empty list skips every loop below.
        While sI < linePoints.Count() - 1

            nP0 = sI
            ' Mod wraps the look-ahead, so the last triple reaches back to index 0 and the points
            ' are treated as a closed ring.
            nP1 = (sI + 1) Mod linePoints.Count()
            nP2 = (sI + 2) Mod linePoints.Count()

            ' Initialise values for triangles #0 & #1
            nv0 = linePoints(nP0)
            nv1 = linePoints(nP1)
            nv2 = linePoints(nP2)

            ' Check to see if this part of the line makes a very small right-angle triangle.
            If nv0.X = nv1.X OrElse nv0.Y = nv1.Y Then

                If nv1.X = nv2.X OrElse nv1.Y = nv2.Y Then
                    sI = sI + 1

                    Exit While
                End If

            End If

            sI = sI + 1
        End While

        ' The loop below is to scan for very small triangles, and to remove them if found.
        For k As Integer = sI To (sI + linePoints.Count - 1)

            ' Set-up the 'next' triangle.  nList, nv0 and nv1 are stored from previous iteration
            nP0 = k Mod linePoints.Count
            ' One full turn: Count consecutive triples starting at sI, each index taken Mod Count
            ' so the walk wraps past the end.
            nP1 = (k + 1) Mod linePoints.Count
            nP2 = (k + 2) Mod linePoints.Count

            ' Initialise values for triangles #0 & #1
            nv0 = linePoints(nP0)
            nv1 = linePoints(nP1)
            nv2 = linePoints(nP2)

            ' Check to see if this part of the line makes a very small right-angle triangle.
            If nv0.X <> nv1.X AndAlso nv0.Y <> nv1.Y OrElse nv1.X <> nv2.X AndAlso nv1.Y <> nv2.Y Then

                ' If not, check to see if nV0 & nV2 form a right-angle
                If nv0.X = nv2.X OrElse nv0.Y = nv2.Y Then


                    ' If they do, swap nV1 & nV2
                    If nv1.X = nv2.X OrElse nv1.Y = nv2.Y Then

                        ' Swapping turns v0, v1, v2 into v0, v2, v1. By the two tests above, both
                        ' of those steps are axis-aligned, so the diagonal step is gone. nv0 to
                        ' nv2 still hold the values from before the swap; the next pass rereads
                        ' the list and sees the new order.
                        linePoints(nP1) = nv2
                        linePoints(nP2) = nv1

                    End If

                End If

            End If

        Next

        ' The loop below is identical to the one above, but is applied in the reverse direction.
        ' Again, the loop scans for very small triangles, and removes them if found.
        For k As Integer = (sI + linePoints.Count() + 1) To (sI + 2) Step -1

            ' Set-up the 'next' triangle.  nList, nv0 and nv1 are stored from previous iteration.
            nP0 = k Mod linePoints.Count()
            ' The backward pass starts at sI + Count + 1 and stops at sI + 2, so k - 2 never drops
            ' below sI. Mod therefore never sees a negative operand, which in Visual Basic would
            ' yield a negative index.
            nP1 = (k - 1) Mod linePoints.Count()
            nP2 = (k - 2) Mod linePoints.Count()

            ' Initialise values for###
            nv0 = linePoints(nP0)
            nv1 = linePoints(nP1)
            nv2 = linePoints(nP2)

            ' Check to see if this part of the line makes a very small right-angle triangle.
            If nv0.X <> nv1.X AndAlso nv0.Y <> nv1.Y OrElse nv1.X <> nv2.X AndAlso nv1.Y <> nv2.Y Then

                ' If not, check to see if nV0 & nV2 form a right-angle
                If nv0.X = nv2.X OrElse nv0.Y = nv2.Y Then

                    ' If they do, swap nV1 & nV2
                    If nv1.X = nv2.X OrElse nv1.Y = nv2.Y Then

                        linePoints(nP1) = nv2
                        linePoints(nP2) = nv1

                    End If

                End If

            End If

        Next

        ' The final pass walks the list once without wrapping. It reorders each run of points that
        ' share X (vertical) or Y (horizontal).
        sI = 0

allOver:
        While (sI < linePoints.Count - 1)

            Dim count As Integer = 1

            ' Initialise values for triangles #0 & #1
            nv0 = linePoints(sI)
            nv1 = linePoints(sI + count)

            ' If triangle #3 is set completely to the left/below triangle #2, advance by 1
            If nv0.X <> nv1.X AndAlso nv0.Y <> nv1.Y Then

                ' GoTo allOver only re-tests the While condition; count is reset to 1 on every
                ' pass.
                sI = sI + 1
                GoTo allOver

            ElseIf nv0.X = nv1.X Then

                ' Adding clause for setting graph direction based on which side of L
                ' extrema lies
                Dim minYL, maxYL As Single
                ' Init
                minYL = nv0.Y
                maxYL = nv0.Y

                ' When both X and Y match, as with duplicate points, the vertical branch is taken.
                ' The run grows while points keep nv0's X. It stops at the first point off the
                ' line and never reads past index Count - 1.
                While (nv0.X = nv1.X AndAlso sI + count < linePoints.Count() - 1)


                    count = count + 1
                    nv1 = linePoints(sI + count)
                    If (minYL > nv1.Y) Then

                        minYL = nv1.Y

                    End If
                    If (maxYL < nv1.Y) Then

                        maxYL = nv1.Y

                    End If

                End While

                Dim positiveSlope As Boolean = False
                If (sI > 0) Then

                    ' The run is sorted so it starts at the end nearest the point before it. A
                    ' previous Y below the midpoint of the run's Y range sorts ascending. Example:
                    ' run Y values 8, 2, 5 have a midpoint of 5, and a previous Y of 1 orders them
                    ' 2, 5, 8.
                    If (linePoints.Item(sI - 1).Y < (minYL + maxYL) / 2) Then
                        positiveSlope = True
                    End If

                Else
                    ' With no previous point, the point after the run decides instead. At or above
                    ' the midpoint it sorts ascending, so the run ends next to that point.
                    If (linePoints.Item(sI + count).Y >= (minYL + maxYL) / 2) Then
                        positiveSlope = True
                    End If

                End If

                ' The sort range stops at sI + count - 1. When the run ended on a point off the
                ' line, that point sits at sI + count, is left out, and becomes the next sI. The
                ' else branch sorts one index fewer.
                If (sI + count < linePoints.Count() - 1 OrElse nv0.X = nv1.X) Then
                    Polygonization_PartialLineSort(linePoints, sI, sI + count - 1, True, positiveSlope)

                    sI = sI + count

                Else

                    Polygonization_PartialLineSort(linePoints, sI, sI + count - 2, True, positiveSlope)

                    sI = sI + (count - 1)

                End If

            Else

                Dim minXL, maxXL As Single

                ' Adding clause for setting graph direction based on which side of L
                ' extrema lies
                minXL = nv0.X
                maxXL = nv0.X
                While (nv0.Y = nv1.Y AndAlso sI + count < linePoints.Count - 1)

                    count = count + 1
                    nv1 = linePoints(sI + count)
                    If (minXL > nv1.X) Then
                        minXL = nv1.X
                    End If
                    If (maxXL < nv1.X) Then
                        maxXL = nv1.X
                    End If
                End While

                Dim positiveSlopeX As Boolean = False
                If (sI > 0) Then

                    ' This is the same choice as the vertical case, made on X: a previous X below
                    ' the midpoint of the run's X range sorts ascending.
                    If linePoints.Item(sI - 1).X < (minXL + maxXL) / 2.0! Then
                        positiveSlopeX = True

                    End If

                Else
                    If (linePoints.Item(sI + count).X >= (minXL + maxXL) / 2.0!) Then
                        positiveSlopeX = True
                    End If

                End If


                If sI + count < linePoints.Count - 1 OrElse nv0.Y = nv1.Y Then
                    Polygonization_PartialLineSort(linePoints, sI, sI + count - 1,
                                   False, positiveSlopeX)
                    sI += count

                Else

                    Polygonization_PartialLineSort(linePoints, sI, sI + count - 2,
                                   False, positiveSlopeX)
                    sI += (count - 1)

                End If
            End If

        End While

    End Sub

    ''' <summary>
    ''' Same steps as the Single overload above, on Double points.
    ''' </summary>
    Public Shared Sub Polygonization_ApplyZigZag(ByRef linePoints As List(Of SIMPLE_3D_POINT_D))

        Dim sI, nP0, nP1, nP2 As Integer
        Dim nv0, nv1, nv2 As SIMPLE_3D_POINT_D

        ' First, look for the start of the section we are interested in - check the first point
        ' first.
        sI = 0
        While sI < linePoints.Count() - 1

            nP0 = sI
            nP1 = (sI + 1) Mod linePoints.Count()
            nP2 = (sI + 2) Mod linePoints.Count()

            ' Initialise values for triangles #0 & #1
            nv0 = linePoints(nP0)
            nv1 = linePoints(nP1)
            nv2 = linePoints(nP2)

            ' Check to see if this part of the line makes a very small right-angle triangle.
            If nv0.X = nv1.X OrElse nv0.Y = nv1.Y Then

                If nv1.X = nv2.X OrElse nv1.Y = nv2.Y Then
                    sI = sI + 1

                    Exit While
                End If

            End If

            sI = sI + 1
        End While

        ' The loop below is to scan for very small triangles, and to remove them if found.
        For k As Integer = sI To (sI + linePoints.Count - 1)

            ' Set-up the 'next' triangle.  nList, nv0 and nv1 are stored from previous iteration
            nP0 = k Mod linePoints.Count
            nP1 = (k + 1) Mod linePoints.Count
            nP2 = (k + 2) Mod linePoints.Count

            ' Initialise values for triangles #0 & #1
            nv0 = linePoints(nP0)
            nv1 = linePoints(nP1)
            nv2 = linePoints(nP2)

            ' Check to see if this part of the line makes a very small right-angle triangle.
            If nv0.X <> nv1.X AndAlso nv0.Y <> nv1.Y OrElse nv1.X <> nv2.X AndAlso nv1.Y <> nv2.Y Then

                ' If not, check to see if nV0 & nV2 form a right-angle
                If nv0.X = nv2.X OrElse nv0.Y = nv2.Y Then


                    ' If they do, swap nV1 & nV2
                    If nv1.X = nv2.X OrElse nv1.Y = nv2.Y Then

                        linePoints(nP1) = nv2
                        linePoints(nP2) = nv1

                    End If

                End If

            End If

        Next

        ' The loop below is identical to the one above, but is applied in the reverse direction.
        ' Again, the loop scans for very small triangles, and removes them if found.
        For k As Integer = (sI + linePoints.Count() + 1) To (sI + 2) Step -1

            ' Set-up the 'next' triangle.  nList, nv0 and nv1 are stored from previous iteration.
            nP0 = k Mod linePoints.Count()
            nP1 = (k - 1) Mod linePoints.Count()
            nP2 = (k - 2) Mod linePoints.Count()

            ' Initialise values for###
            nv0 = linePoints(nP0)
            nv1 = linePoints(nP1)
            nv2 = linePoints(nP2)

            ' Check to see if this part of the line makes a very small right-angle triangle.
            If nv0.X <> nv1.X AndAlso nv0.Y <> nv1.Y OrElse nv1.X <> nv2.X AndAlso nv1.Y <> nv2.Y Then

                ' If not, check to see if nV0 & nV2 form a right-angle
                If nv0.X = nv2.X OrElse nv0.Y = nv2.Y Then

                    ' If they do, swap nV1 & nV2
                    If nv1.X = nv2.X OrElse nv1.Y = nv2.Y Then

                        linePoints(nP1) = nv2
                        linePoints(nP2) = nv1

                    End If

                End If

            End If

        Next

        sI = 0

allOver:
        While (sI < linePoints.Count - 1)

            Dim count As Integer = 1

            ' Initialise values for triangles #0 & #1
            nv0 = linePoints(sI)
            nv1 = linePoints(sI + count)

            ' If triangle #3 is set completely to the left/below triangle #2, advance by 1
            If nv0.X <> nv1.X AndAlso nv0.Y <> nv1.Y Then

                sI = sI + 1
                GoTo allOver

            ElseIf nv0.X = nv1.X Then

                ' Adding clause for setting graph direction based on which side of L
                ' extrema lies
                Dim minYL, maxYL As Double
                ' Init
                minYL = nv0.Y
                maxYL = nv0.Y

                While (nv0.X = nv1.X AndAlso sI + count < linePoints.Count() - 1)


                    count = count + 1
                    nv1 = linePoints(sI + count)
                    If (minYL > nv1.Y) Then

                        minYL = nv1.Y

                    End If
                    If (maxYL < nv1.Y) Then

                        maxYL = nv1.Y

                    End If

                End While

                Dim positiveSlope As Boolean = False
                If (sI > 0) Then

                    If (linePoints.Item(sI - 1).Y < (minYL + maxYL) / 2) Then
                        positiveSlope = True
                    End If

                Else
                    If (linePoints.Item(sI + count).Y >= (minYL + maxYL) / 2) Then
                        positiveSlope = True
                    End If

                End If

                If (sI + count < linePoints.Count() - 1 OrElse nv0.X = nv1.X) Then
                    Polygonization_PartialLineSort(linePoints, sI, sI + count - 1, True, positiveSlope)

                    sI = sI + count

                Else

                    Polygonization_PartialLineSort(linePoints, sI, sI + count - 2, True, positiveSlope)

                    sI = sI + (count - 1)

                End If

            Else

                Dim minXL, maxXL As Double

                ' Adding clause for setting graph direction based on which side of L
                ' extrema lies
                minXL = nv0.X
                maxXL = nv0.X
                While (nv0.Y = nv1.Y AndAlso sI + count < linePoints.Count - 1)

                    count = count + 1
                    nv1 = linePoints(sI + count)
                    If (minXL > nv1.X) Then
                        minXL = nv1.X
                    End If
                    If (maxXL < nv1.X) Then
                        maxXL = nv1.X
                    End If
                End While

                Dim positiveSlopeX As Boolean = False
                If (sI > 0) Then

                    If linePoints.Item(sI - 1).X < (minXL + maxXL) / 2.0! Then
                        positiveSlopeX = True

                    End If

                Else
                    If (linePoints.Item(sI + count).X >= (minXL + maxXL) / 2.0!) Then
                        positiveSlopeX = True
                    End If

                End If


                If sI + count < linePoints.Count - 1 OrElse nv0.Y = nv1.Y Then
                    Polygonization_PartialLineSort(linePoints, sI, sI + count - 1,
                                   False, positiveSlopeX)
                    sI += count

                Else

                    Polygonization_PartialLineSort(linePoints, sI, sI + count - 2,
                                   False, positiveSlopeX)
                    sI += (count - 1)

                End If
            End If

        End While

    End Sub

    ''' <summary>
    ''' Bubble sort of the inclusive index range m to n, done in place on the caller's list. Swaps
    ''' happen only on strict inequality, so points with equal coordinates keep their order. With n
    ''' &lt;= m nothing moves. It runs n - m passes, enough to sort n - m + 1 items.
    ''' </summary>
    Private Shared Sub Polygonization_PartialLineSort(ByVal linePoints As List(Of SIMPLE_3D_POINT_F), ByVal m As Integer, ByVal n As Integer, ByVal useYNotX As Boolean, ByVal isIncreasing As Boolean)

        Dim v0, v1 As SIMPLE_3D_POINT_F

        For j0 = m To n - 1

            For j1 = m To n - 1

                v0 = linePoints.Item(j1)
                v1 = linePoints.Item(j1 + 1)

                If (useYNotX) Then

                    If isIncreasing Then

                        If (v0.Y > v1.Y) Then

                            linePoints.Item(j1) = v1
                            linePoints.Item(j1 + 1) = v0

                        End If

                    Else

                        If (v0.Y < v1.Y) Then

                            linePoints.Item(j1) = v1
                            linePoints.Item(j1 + 1) = v0

                        End If

                    End If

                Else

                    If isIncreasing Then

                        If (v0.X > v1.X) Then

                            linePoints.Item(j1) = v1
                            linePoints.Item(j1 + 1) = v0


                        End If

                    Else

                        If (v0.X < v1.X) Then

                            linePoints.Item(j1) = v1
                            linePoints.Item(j1 + 1) = v0

                        End If

                    End If

                End If

            Next

        Next

    End Sub

    ''' <summary>
    ''' Performs the same task as Polygonization_PartialLineSort, but for doubles.
    ''' </summary>
    ''' <param name="linePoints"></param>
    ''' <param name="m"></param>
    ''' <param name="n"></param>
    ''' <param name="useYNotX"></param>
    ''' <param name="isIncreasing"></param>
    ''' <remarks></remarks>
    Private Shared Sub Polygonization_PartialLineSort(ByVal linePoints As List(Of SIMPLE_3D_POINT_D), ByVal m As Integer, ByVal n As Integer, ByVal useYNotX As Boolean, ByVal isIncreasing As Boolean)

        ' Same sort as the Single overload, on Double points.
        Dim v0, v1 As SIMPLE_3D_POINT_D

        For j0 = m To n - 1

            For j1 = m To n - 1

                v0 = linePoints.Item(j1)
                v1 = linePoints.Item(j1 + 1)

                If useYNotX Then

                    If isIncreasing Then

                        If v0.Y > v1.Y Then
                            linePoints.Item(j1) = v1
                            linePoints.Item(j1 + 1) = v0

                        End If

                    Else

                        If v0.Y < v1.Y Then
                            linePoints.Item(j1) = v1
                            linePoints.Item(j1 + 1) = v0
                        End If

                    End If

                Else

                    If isIncreasing Then

                        If v0.X > v1.X Then
                            linePoints.Item(j1) = v1
                            linePoints.Item(j1 + 1) = v0
                        End If

                    Else

                        If v0.X < v1.X Then
                            linePoints.Item(j1) = v1
                            linePoints.Item(j1 + 1) = v0
                        End If

                    End If

                End If

            Next

        Next

    End Sub

#End Region

    ''' <summary>
    ''' Determine the area of a >= 3 sided polygon in 3D space.
    ''' </summary>
    ''' <param name="n">The number of Vertexes in the polygon.</param>
    ''' <param name="V">2D Array containing the vertex coordinates.  n + 1 by 3.  (Always
    ''' add last vertex to the end of the array, which is equal to the 1st vertex)</param>
    ''' <param name="Norm">3D Vector which is an outward normal to the polygon.</param>
    ''' <returns>area of polygon</returns>
    ''' <remarks></remarks>
    Public Shared Function PolygonArea3D(ByVal n As Integer, ByVal V(,) As Single, ByVal Norm() As Single) As Single

        Dim area As Single
        Dim ap, cp As Integer
        Dim ax, ay, az As Single

        Dim coord As Integer

        ' Select largest absolute value in Norm
        ' initialise area to zero
        area = 0

        ax = Math.Abs(Norm(0))
        ay = Math.Abs(Norm(1))
        az = Math.Abs(Norm(2))

        coord = 3

        ' The polygon is projected onto the two axes left after dropping the largest normal
        ' component. Case 1 keeps Y and Z, case 2 keeps X and Z, and case 3 keeps X and Y. When ax
        ' equals ay, the choice falls to the y-or-z test.
        If ax > ay Then
            If (ax > az) Then
                coord = 1
            End If
        Else

            If ay > az Then
                coord = 2
            End If

        End If
        ' Compute area of projection
        ' For safety, begin & end arrays with same values.  Can't hurt, and
        ' prevents needing to perform any bounds-checking in the following
        ' summation.
        '
        ap = 2
        cp = 0
        ' For i = 1 to n the sum reads rows i - 1 and i + 1. V must hold rows 0 through n + 1,
        ' with row 0 repeating the last vertex and row n + 1 repeating the first.
        For i As Integer = 1 To n

            Select Case coord

                Case 1
                    ' Each term adds one kept coordinate times the next-minus-previous difference
                    ' of the other. The total is twice the signed projected area, positive when
                    ' the projected vertices wind counterclockwise in the plane of the kept
                    ' coordinates.
                    area = area + V(i, 1) * (V(ap, 2) - V(cp, 2))
                Case 2
                    area = area + V(i, 0) * (V(ap, 2) - V(cp, 2))
                Case 3
                    area = area + V(i, 0) * (V(ap, 1) - V(cp, 1))

            End Select

            ap = ap + 1
            cp = cp + 1

        Next

        ' Scale area by 2 times length of the normal vector -- but we only
        ' can use one coordinate of the normal to do this.  Luckily, we
        ' chose the largest one for coord, so skewage is minimised
        Select Case coord

            ' Dividing by twice the dropped component scales the projection back to the true area,
            ' exactly so when Norm is a unit normal. Example: a unit square whose unit normal is
            ' (0, 0.6, 0.8) projects to area 0.8 on X-Y, and 1.6 / (2 * 0.8) gives 1. The divisor
            ' is an absolute value, so the result keeps the projected winding's sign. A zero Norm
            ' divides by zero.
            Case 1
                area = area / (2.0! * ax)
            Case 2
                area = area / (2.0! * ay)
            Case 3
                area = area / (2.0! * az)

        End Select

        ' Return area of polygon
        Return area

    End Function

    ''' <summary>
    ''' Same as PolygonCentroid but for doubles.
    ''' </summary>
    ''' <param name="pointsList">the list of vertices of a polygon</param>
    ''' <param name="cx">x coordinate of the centroid</param>
    ''' <param name="cy">y coordinate of the centroid</param>
    ''' <remarks></remarks>
    Public Shared Sub PolygonCentroid(ByVal pointsList As List(Of SIMPLE_3D_POINT_D), ByRef cx As Double, ByRef cy As Double)

        Dim i, j As Integer, num_points As Integer
        Dim twicearea, area As Double
        Dim x0, y0, x1, y1 As Double

        cx = 0
        cy = 0

        num_points = pointsList.Count
        area = PolygonArea2D(pointsList)

        ' Each edge adds its cross term times its summed coordinates, and Mod closes the last edge
        ' back to vertex 0. The first point need not be repeated, and a repeated point only adds a
        ' zero term. Example: the unit square (0,0), (1,0), (1,1), (0,1) sums cx to 3, and 3 / (6
        ' * 1) gives 0.5.
        i = 0
        While (i < num_points)

            j = (i + 1) Mod num_points

            x0 = pointsList.Item(i).X
            y0 = pointsList.Item(i).Y
            x1 = pointsList.Item(j).X
            y1 = pointsList.Item(j).Y

            twicearea = x0 * y1 - x1 * y0
            cx = cx + (x0 + x1) * twicearea
            cy = cy + (y0 + y1) * twicearea

            i = i + 1
        End While

        ' The result is the centroid only when area equals half the sum of the same cross terms,
        ' sign included. A zero area gives NaN or infinity.
        cx = cx / (6.0# * area)
        cy = cy / (6.0# * area)
    End Sub

    Public Shared Function PointInTriangle(ByVal point As Vector2d, ByVal triangle As Vector2d()) As Boolean
        'triangle must be counterclockwise oriented
        'point should be a  point that is located over the triangle's plane using openglutility class
        Dim ab, alpha, beta, gamma As Double
        ' ab is the reciprocal of the determinant of the triangle's edge vectors. Alpha, beta and
        ' gamma are the barycentric weights of vertices 0, 1 and 2, and they sum to 1. Example:
        ' triangle (0,0), (1,0), (0,1) and point (0.25, 0.25) give 0.5, 0.25 and 0.25.
        ab = 1.0F / ((triangle(1).Y - triangle(2).Y) * (triangle(0).X - triangle(2).X) + (triangle(2).X - triangle(1).X) * (triangle(0).Y - triangle(2).Y))
        alpha = ((triangle(1).Y - triangle(2).Y) * (point.X - triangle(2).X) + (triangle(2).X - triangle(1).X) * (point.Y - triangle(2).Y)) * ab
        beta = ((triangle(2).Y - triangle(0).Y) * (point.X - triangle(2).X) + (triangle(0).X - triangle(2).X) * (point.Y - triangle(2).Y)) * ab
        gamma = 1.0F - alpha - beta
        ' Zero weights are accepted, so a point on an edge or a vertex counts as inside.
        If alpha >= 0 AndAlso beta >= 0 AndAlso gamma >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Area test: the point is inside when the three sub-triangles it forms add up to the whole
    ''' triangle; outside, their sum is larger. a, a0, a1 and a2 return twice those areas. Example:
    ''' triangle (0,0), (2,0), (0,2) has a = 4. Point (1,1) gives 0 + 2 + 2 = 4 and is inside, while
    ''' point (2,2) gives 4 + 4 + 4 = 12 and is outside.
    ''' </summary>
    Public Shared Function PointInsideTriangle(ByVal x As Double, ByVal y As Double, ByVal p0x As Double, ByVal p0y As Double, ByVal p1x As Double, ByVal p1y As Double, ByVal p2x As Double, ByVal p2y As Double, Optional ByRef a As Double = 1, Optional ByRef a0 As Double = 0, Optional ByRef a1 As Double = 0, Optional ByRef a2 As Double = 0) As Boolean

        '    /* Area of whole trianlge * 2 */
        a = Math.Abs((p0x - p1x) * (p0y - p2y) - (p0y - p1y) * (p0x - p2x))
        '    /* Area of sub triangle #0 (the one with vertex #0 in it, etc.). * 2 */
        a0 = Math.Abs((x - p1x) * (y - p2y) - (y - p1y) * (x - p2x))
        a1 = Math.Abs((x - p0x) * (y - p2y) - (y - p0y) * (x - p2x))
        a2 = Math.Abs((x - p0x) * (y - p1y) - (y - p0y) * (x - p1x))

        Dim tol As Double
        ' zeroArea test here
        ' This is handy for dealing with triangles that should be degenerate to lines (or points), and
        ' it works when one of the points is a vertex -- it will classify its triangle as valid and
        ' the complimentary triangle as invalid.  This is desirable, and avoids counting the point's
        ' location on a shared edge twice.
        If (a = 0.0!) Then

            ' Area is what it is, and something to do with normals and vectors.
            If a0 + a1 + a2 <= 0.0001 Then
                ' A degenerate triangle accepts the point only when the three sub-areas total no
                ' more than an absolute 0.0001.
                Return True
            Else
                Return False
            End If

        End If

        ' The tolerance is relative, one part in 10^10 of the doubled area, so the test scales
        ' with triangle size.
        tol = a / 10000000000.0!   ' To take into account potential rounding errors...

        If a0 + a1 + a2 <= (a + tol) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' This splits the quad along the diagonal p0-p2 and accepts a point in either triangle, edges
    ''' included. The result matches the quad only when that diagonal lies inside it, as it does for
    ''' any convex quad. Points on the diagonal are caught by the first triangle.
    ''' </summary>
    Public Shared Function PointInsideQuad(ByVal x As Double, ByVal y As Double, ByVal p0x As Double, ByVal p0y As Double, ByVal p1x As Double, ByVal p1y As Double, ByVal p2x As Double, ByVal p2y As Double, ByVal p3x As Double, ByVal p3y As Double) As Boolean

        ' Points are winding-order p0 -> p1 -> p2 -> p3
        ' Test triangle p0, p1, p2 first
        Dim ax1 As Double
        Dim ax2 As Double

        ax1 = p0x
        ax2 = p1x

        Dim ax As Double = 1
        Dim a0 As Double = 0
        Dim a1 As Double = 0
        Dim a2 As Double = 0

        ' If not, test triangle p2, p3, p0
        If Not PointInsideTriangle(x, y, p0x, p0y, p1x, p1y, p2x, p2y, ax, a0, a1, a2) Then

            ' Only get here if point not found within 1st triangle, so just check the 2nd
            Return PointInsideTriangle(x, y, p2x, p2y, p3x, p3y, p0x, p0y, a2, a1, a0, ax)

        End If

        Return True

    End Function

    ''' <summary>
    ''' Both cross products lie along Z, so their dot product is positive when p1 and p2 are on the
    ''' same side of line a-b. A point on the line gives zero and counts as the same side. Example:
    ''' a (0,0), b (1,0), p1 (0,1) and p2 (0,-1) give 1 and -1, so the result is False.
    ''' </summary>
    Private Shared Function SameSide(ByVal p1x As Double, ByVal p1y As Double, ByVal p2x As Double, ByVal p2y As Double, ByVal ax As Double, ByVal ay As Double, ByVal bx As Double, ByVal by As Double) As Boolean

        Dim vab As New Vector(bx - ax, by - ay, 0)
        Dim ret As Boolean

        Dim vap1 As New Vector(p1x - ax, p1y - ay, 0)
        Dim cp1 As Vector = vab.CrossProduct(vap1)

        Dim vap2 As New Vector(p2x - ax, p2y - ay, 0)
        Dim cp2 As Vector = vab.CrossProduct(vap2)

        If (cp1.DotProduct(cp2) >= 0) Then

            ret = True
        Else
            ret = False
        End If

        SameSide = ret
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' GEOMETRY AND INTERSECTION
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


    ''' <summary>
    ''' Returns an array as a result of computing the outward normal to a Provided face.
    ''' </summary>
    ''' <param name="point00"></param>
    ''' <param name="point01"></param>
    ''' <param name="point02"></param>
    ''' <param name="point10"></param>
    ''' <param name="point11"></param>
    ''' <param name="point12"></param>
    ''' <param name="point20"></param>
    ''' <param name="point21"></param>
    ''' <param name="point22"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFaceNormal(ByVal point00 As Single,
                                         ByVal point01 As Single,
                                         ByVal point02 As Single,
                                         ByVal point10 As Single,
                                         ByVal point11 As Single,
                                         ByVal point12 As Single,
                                         ByVal point20 As Single,
                                         ByVal point21 As Single,
                                         point22 As Single) As Single()

        Dim normalVectors(, ) As Single
        ReDim normalVectors(1, 2)
        Dim faceNormal(2) As Single

        ' The edges are p2 - p0 and then p1 - p0, crossed in that order. Example: p0 (0,0,0), p1
        ' (1,0,0), p2 (0,1,0) gives (0,0,-1). Vertices that run counterclockwise seen from +Z
        ' therefore yield a normal pointing to -Z, and swapping the two rows would flip every
        ' normal.
        normalVectors(0, 0) = point20 - point00
        normalVectors(0, 1) = point21 - point01
        normalVectors(0, 2) = point22 - point02
        normalVectors(1, 0) = point10 - point00
        normalVectors(1, 1) = point11 - point01
        normalVectors(1, 2) = point12 - point02

        ' cross the normal vector
        faceNormal(0) = normalVectors(0, 1) * normalVectors(1, 2) - normalVectors(0, 2) * normalVectors(1, 1)
        faceNormal(1) = -normalVectors(0, 0) * normalVectors(1, 2) + normalVectors(0, 2) * normalVectors(1, 0)
        faceNormal(2) = normalVectors(0, 0) * normalVectors(1, 1) - normalVectors(0, 1) * normalVectors(1, 0)

        Dim len As Single
        len = Math.Sqrt(faceNormal(0) * faceNormal(0) + faceNormal(1) * faceNormal(1) + faceNormal(2) * faceNormal(2))
        ' For a zero-length normal, from collinear or coincident points, the division uses a tiny
        ' length instead. The result is then (0, 0, 0) rather than NaN.
        If (len = 0.0F) Then
            len = 0.0000000000000000000000001F
        End If

        faceNormal(0) = faceNormal(0) / len
        faceNormal(1) = faceNormal(1) / len
        faceNormal(2) = faceNormal(2) / len

        Return faceNormal

    End Function

    Public Shared Function GetFaceNormal(ByVal point00 As Double,
                                         ByVal point01 As Double,
                                         ByVal point02 As Double,
                                         ByVal point10 As Double,
                                         ByVal point11 As Double,
                                         ByVal point12 As Double,
                                         ByVal point20 As Double,
                                         ByVal point21 As Double,
                                         point22 As Double) As Double()

        Dim normalVectors(, ) As Double
        ReDim normalVectors(1, 2)
        Dim faceNormal(2) As Double

        ' Same edge order and zero-length guard as the Single version.
        normalVectors(0, 0) = point20 - point00
        normalVectors(0, 1) = point21 - point01
        normalVectors(0, 2) = point22 - point02
        normalVectors(1, 0) = point10 - point00
        normalVectors(1, 1) = point11 - point01
        normalVectors(1, 2) = point12 - point02

        ' cross the normal vector
        faceNormal(0) = normalVectors(0, 1) * normalVectors(1, 2) - normalVectors(0, 2) * normalVectors(1, 1)
        faceNormal(1) = -normalVectors(0, 0) * normalVectors(1, 2) + normalVectors(0, 2) * normalVectors(1, 0)
        faceNormal(2) = normalVectors(0, 0) * normalVectors(1, 1) - normalVectors(0, 1) * normalVectors(1, 0)

        Dim len As Double
        len = Math.Sqrt(faceNormal(0) * faceNormal(0) + faceNormal(1) * faceNormal(1) + faceNormal(2) * faceNormal(2))
        If (len = 0.0F) Then
            len = 0.0000000000000000000000001
        End If

        faceNormal(0) = faceNormal(0) / len
        faceNormal(1) = faceNormal(1) / len
        faceNormal(2) = faceNormal(2) / len

        Return faceNormal

    End Function

    Public Shared Function GetFaceNormalS(ByVal point00 As Double,
                                         ByVal point01 As Double,
                                         ByVal point02 As Double,
                                         ByVal point10 As Double,
                                         ByVal point11 As Double,
                                         ByVal point12 As Double,
                                         ByVal point20 As Double,
                                         ByVal point21 As Double,
                                         point22 As Double) As Single()

        Dim normalVectors(, ) As Double
        ReDim normalVectors(1, 2)
        ' The cross product is computed in Double but stored in a Single array, so its components
        ' are rounded to Single before normalising.
        Dim faceNormal(2) As Single

        normalVectors(0, 0) = point20 - point00
        normalVectors(0, 1) = point21 - point01
        normalVectors(0, 2) = point22 - point02
        normalVectors(1, 0) = point10 - point00
        normalVectors(1, 1) = point11 - point01
        normalVectors(1, 2) = point12 - point02

        ' cross the normal vector
        faceNormal(0) = normalVectors(0, 1) * normalVectors(1, 2) - normalVectors(0, 2) * normalVectors(1, 1)
        faceNormal(1) = -normalVectors(0, 0) * normalVectors(1, 2) + normalVectors(0, 2) * normalVectors(1, 0)
        faceNormal(2) = normalVectors(0, 0) * normalVectors(1, 1) - normalVectors(0, 1) * normalVectors(1, 0)

        Dim len As Double
        len = Math.Sqrt(faceNormal(0) * faceNormal(0) + faceNormal(1) * faceNormal(1) + faceNormal(2) * faceNormal(2))
        If (len = 0.0!) Then
            len = 0.0000000000000000000000001
        End If

        faceNormal(0) = faceNormal(0) / len
        faceNormal(1) = faceNormal(1) / len
        faceNormal(2) = faceNormal(2) / len

        Return faceNormal

    End Function

    ''' <summary>
    ''' Rotates a line about the origin by a specified angle - modifies arrXY.
    ''' </summary>
    ''' <param name="arrXY"></param>
    ''' <param name="lineAngle">Angle to rotate by in radians.</param>
    ''' <remarks></remarks>
    Public Shared Sub RotateLine(ByRef arrXY(,) As Double, ByVal lineAngle As Double)
        Dim dbI As Integer
        Dim dx, dy As Double

        For dbI = 0 To UBound(arrXY, 1)

            ' dx and dy are copied first because column 0 is overwritten before column 1 is
            ' computed from it. A positive angle rotates counterclockwise. Only columns 0 and 1 of
            ' each row are touched.
            dx = arrXY(dbI, 0)
            dy = arrXY(dbI, 1)
            arrXY(dbI, 0) = dx * Math.Cos(lineAngle) - dy * Math.Sin(lineAngle)
            arrXY(dbI, 1) = dx * Math.Sin(lineAngle) + dy * Math.Cos(lineAngle)


        Next dbI
    End Sub

    ''' <summary>
    ''' Rotates a line about the origin by a specified angle - modifies arrXY.
    ''' </summary>
    ''' <param name="arrXY"></param>
    ''' <param name="lineAngle">Angle to rotate by in radians.</param>
    ''' <remarks></remarks>
    Public Shared Sub RotateLine(ByRef arrXY(,) As Integer, ByVal lineAngle As Double)
        Dim dbI As Integer
        Dim dx, dy As Double

        For dbI = 0 To UBound(arrXY, 1)

            dx = arrXY(dbI, 0)
            dy = arrXY(dbI, 1)
            ' CInt rounds each result to the nearest integer, halves to even, so repeated
            ' rotations drift. Example: (10, 0) rotated by pi/2 gives (0, 10).
            arrXY(dbI, 0) = CInt(dx * Math.Cos(lineAngle) - dy * Math.Sin(lineAngle))
            arrXY(dbI, 1) = CInt(dx * Math.Sin(lineAngle) + dy * Math.Cos(lineAngle))


        Next dbI
    End Sub

    ''' <summary>
    ''' Translates a line by dx, dy - modifies arrXY.
    ''' </summary>
    ''' <param name="arrXY"></param>
    ''' <param name="dblDx">Change x-value.</param>
    ''' <param name="dblDy">Change y-value.</param>
    ''' <remarks></remarks>
    Public Shared Sub TranslateLine(ByRef arrXY(,) As Double, ByVal dblDx As Single, ByVal dblDy As Single)
        Dim dbI As Integer

        For dbI = 0 To UBound(arrXY, 1)

            ' The offsets arrive as Single and widen to Double, so they carry only Single
            ' precision.
            arrXY(dbI, 0) = arrXY(dbI, 0) + dblDx
            arrXY(dbI, 1) = arrXY(dbI, 1) + dblDy

        Next dbI
    End Sub

    ''' <summary>
    ''' Translates a line by dx, dy - modifies arrXY.
    ''' </summary>
    ''' <param name="arrXY"></param>
    ''' <param name="dblDx">Change x-value.</param>
    ''' <param name="dblDy">Change y-value.</param>
    ''' <remarks></remarks>
    Public Shared Sub TranslateLine(ByRef arrXY(,) As Integer, ByVal dblDx As Integer, ByVal dblDy As Integer)
        Dim dbI As Integer

        For dbI = 0 To UBound(arrXY, 1)

            ' Under Visual Basic's default overflow checking, a sum past the Integer range throws
            ' OverflowException.
            arrXY(dbI, 0) = arrXY(dbI, 0) + dblDx
            arrXY(dbI, 1) = arrXY(dbI, 1) + dblDy

        Next dbI
    End Sub

    ''' <summary>
    ''' Creates a line style template (0,1 form - continuous) for use when DrawLine function is invoked.
    ''' </summary>
    ''' <param name="theCase">select from a range of dash-style patterns.</param>
    ''' <returns>Integer value used by DrawLine.</returns>
    ''' <remarks></remarks>
    Public Shared Function CreateLineStyle(ByVal theCase As SYMENIA_LINE_STYLE) As Integer

        Select Case theCase

            Case SYMENIA_LINE_STYLE.SOLID
                Return 65535

            Case SYMENIA_LINE_STYLE.DASHED

                Return 1023

            Case SYMENIA_LINE_STYLE.DOTTED

                Return 3855

            Case SYMENIA_LINE_STYLE.DASH_DOT

                Return 6399

            Case SYMENIA_LINE_STYLE.DASH_DOT_DOT

                Return 13119

        End Select
        ' A style not matched above returns 1.
        Return 1
    End Function

    ''' <summary>
    ''' Computes the volume of a tetrahedron from its four vertices.
    ''' </summary>
    ''' <param name="x0"></param>
    ''' <param name="y0"></param>
    ''' <param name="z0"></param>
    ''' <param name="x1"></param>
    ''' <param name="y1"></param>
    ''' <param name="z1"></param>
    ''' <param name="x2"></param>
    ''' <param name="y2"></param>
    ''' <param name="z2"></param>
    ''' <param name="x3"></param>
    ''' <param name="y3"></param>
    ''' <param name="z3"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TetrahedronVolume(x0 As Double, y0 As Double, z0 As Double,
                                             x1 As Double, y1 As Double, z1 As Double,
                                             x2 As Double, y2 As Double, z2 As Double,
                                             x3 As Double, y3 As Double, z3 As Double) As Double

        Dim ax, ay, az, bx, by, bz, cx, cy, cz, vol As Double

        'The vectors of the legs of the tetrahedron outgoing from the reference vertex
        ax = x2 - x0
        az = z2 - z0
        ay = y2 - y0

        bx = x1 - x0
        by = y1 - y0
        bz = z1 - z0

        ' c is (p1 - p0) cross (p2 - p0), and its dot with p3 - p0 is six times the signed volume.
        ' Abs makes the result independent of vertex order, and coplanar points give 0. Example:
        ' (0,0,0), (1,0,0), (0,1,0), (0,0,1) gives 1/6.
        cx = by * az - bz * ay
        cy = -bx * az + bz * ax
        cz = bx * ay - by * ax

        vol = Math.Abs(cx * (x3 - x0) + cy * (y3 - y0) + cz * (z3 - z0)) / 6.0#
        Return vol

    End Function

    ''' <summary>
    ''' Determines if a point is inside a tetrahedron.
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <param name="z"></param>
    ''' <param name="x0"></param>
    ''' <param name="y0"></param>
    ''' <param name="z0"></param>
    ''' <param name="x1"></param>
    ''' <param name="y1"></param>
    ''' <param name="z1"></param>
    ''' <param name="x2"></param>
    ''' <param name="y2"></param>
    ''' <param name="z2"></param>
    ''' <param name="x3"></param>
    ''' <param name="y3"></param>
    ''' <param name="z3"></param>
    ''' <param name="volume"></param>
    ''' <param name="volume0"></param>
    ''' <param name="volume1"></param>
    ''' <param name="volume2"></param>
    ''' <param name="volume3"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function PointInsideTetrahedron(x As Double, y As Double, z As Double,
                                                  x0 As Double, y0 As Double, z0 As Double,
                                                  x1 As Double, y1 As Double, z1 As Double,
                                                  x2 As Double, y2 As Double, z2 As Double,
                                                  x3 As Double, y3 As Double, z3 As Double,
                                                  Optional ByRef volume As Double = 1.0#,
                                                  Optional ByRef volume0 As Double = 0.0#,
                                                  Optional ByRef volume1 As Double = 0.0#,
                                                  Optional ByRef volume2 As Double = 0.0#,
                                                  Optional ByRef volume3 As Double = 0.0#) As Boolean


        ' Total volume of the tetrahedron for reference
        volume = TetrahedronVolume(x0, y0, z0,
                                   x1, y1, z1,
                                   x2, y2, z2,
                                   x3, y3, z3)

        ' Volumes of the sub-tetrahedrons
        volume0 = TetrahedronVolume(x, y, z, x1, y1, z1, x2, y2, z2, x3, y3, z3)
        ' Sub-volume k replaces vertex k with the point. Inside, the four add up to the whole;
        ' outside, their sum is larger. Example: in the unit corner tetrahedron, point (0.25,
        ' 0.25, 0.25) gives four volumes of 1/24 that sum to 1/6.
        volume1 = TetrahedronVolume(x, y, z, x0, y0, z0, x2, y2, z2, x3, y3, z3)
        volume2 = TetrahedronVolume(x, y, z, x1, y1, z1, x0, y0, z0, x3, y3, z3)
        volume3 = TetrahedronVolume(x, y, z, x1, y1, z1, x2, y2, z2, x0, y0, z0)

        ' For rounding errors
        ' This should work as long as the order is of the smaller mesh and the larger fine mesh
        If volume + volume / 1000.0# >= volume0 + volume1 + volume2 + volume3 Then
            ' The allowance is 0.1 % of the whole volume. A degenerate tetrahedron has volume 0
            ' and accepts the point only when all four sub-volumes are also 0.
            Return True
        Else
            Return False
        End If

    End Function

End Class
End Namespace
