' Reorders a cloud of points in place into one closed walk around it, so the list can be drawn as
' a polygon outline. Apart from PolygonizationOfPoints_Two_Peasants, each public routine has a
' Single and a Double overload with the same steps. Each one picks anchor points (the smallest and
' largest X, or the lowest Y) and splits or ranks the other points against them. It then sorts
' each group by X with an inline shell sort or by a sweep key, refines the order with
' Bubble_Sort_Points, and finally clears and refills the caller's list. The convex variants get
' hull vertices from the recursive Polygonization_Hull, which needs each input list to end with
' the two ends of its base line. The reduction variants drop points before or while ordering, and
' every public routine reads item 0 first, so an empty list throws.
Option Explicit On
Option Strict On

Imports BitMiracle.LibTiff.Classic
Imports System.Collections.Generic
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAUtilities.STREAM_IO
Imports SYMENIA.NumericalAnalysis
Imports System.Drawing

Namespace SYMENIAUtilities

    Partial Public Class Geometry

#Region "Polygonization of points to lines"
        ''' <summary>
        ''' Polygonization of points to lines:Two Peasants
        ''' </summary>
        ''' <param name="linePoints"></param>
        ''' <remarks></remarks>
        Public Shared Sub PolygonizationOfPoints_Two_Peasants(ByRef linePoints As List(Of SIMPLE_3D_POINT_D))
            ' pListLeft takes the points that MyLineD.onLeft accepts for the base line from
            ' left_Point to right_Point, and pListRight takes every other point; they become the
            ' two sides of the outline.
            Dim pListLeft As New List(Of SIMPLE_3D_POINT_D)
            Dim pListRight As New List(Of SIMPLE_3D_POINT_D)
            Dim tempPoint As SIMPLE_3D_POINT_D
            Dim thisPoint As SIMPLE_3D_POINT_D
            Dim left_Point As SIMPLE_3D_POINT_D
            Dim right_Point As SIMPLE_3D_POINT_D


            ' Running extreme X values; both start at point 0's X so the first scan can begin at
            ' index 1.
            Dim leftClusterBound As Double
            Dim rightClusterBound As Double
            Dim left_Index As Integer = 0
            Dim right_Index As Integer = 0
            left_Point = linePoints(left_Index)
            right_Point = linePoints(right_Index)
            leftClusterBound = left_Point.X
            rightClusterBound = left_Point.X

            Dim pM As Integer
            Dim pJ As Integer
            Dim pI As Integer
            Dim pK As Integer
            ' Finds the smallest and largest X. On a tie in X, the right end keeps the point with
            ' the larger Y and the left end the one with the smaller Y; for example, with (5,1)
            ' and (5,4) both at the largest X, (5,4) is kept.
            For pI = 1 To linePoints.Count - 1 Step 1
                tempPoint = linePoints.Item(pI)
                If tempPoint.X > rightClusterBound OrElse (tempPoint.X = rightClusterBound AndAlso tempPoint.Y > right_Point.Y) Then
                    right_Point = tempPoint
                    rightClusterBound = tempPoint.X
                    right_Index = pI
                End If
                If tempPoint.X < leftClusterBound OrElse (tempPoint.X = leftClusterBound AndAlso tempPoint.Y < left_Point.Y) Then
                    left_Point = tempPoint
                    leftClusterBound = tempPoint.X
                    left_Index = pI
                End If
            Next pI

            ' When the chosen left end lies higher than the right end, the tie-breaks are redone
            ' the other way round. The bounds already hold the extreme X, so only points at that
            ' same X can replace an end: the right end takes the lowest such point and the left
            ' end the highest. For example, the right end moves from (5,4) back to (5,1).
            If left_Point.Y > right_Point.Y Then
                For pI = 0 To linePoints.Count - 1 Step 1
                    tempPoint = linePoints.Item(pI)
                    If tempPoint.X > rightClusterBound OrElse (tempPoint.X = rightClusterBound AndAlso tempPoint.Y < right_Point.Y) Then
                        right_Point = tempPoint
                        rightClusterBound = tempPoint.X
                        right_Index = pI
                    End If
                    If tempPoint.X < leftClusterBound OrElse (tempPoint.X = leftClusterBound AndAlso tempPoint.Y > left_Point.Y) Then
                        left_Point = tempPoint
                        leftClusterBound = tempPoint.X
                        left_Index = pI
                    End If
                Next pI
            End If

            ' Only the two end indices are skipped, so another point that merely equals an end
            ' point is still classed onto a side.
            Dim leftReference As New MyLineD(left_Point, right_Point)
            For pI = 0 To linePoints.Count - 1 Step 1
                If (pI <> right_Index AndAlso pI <> left_Index) Then
                    thisPoint = linePoints.Item(pI)
                    If leftReference.onLeft(thisPoint) Then
                        pListLeft.Add(thisPoint)
                    Else
                        pListRight.Add(thisPoint)
                    End If
                End If
            Next pI

            'sorting clockwise & anticlockwise
            'ascending sort by X, from left to right

            pJ = pListRight.Count
            ' Shell sort by ascending X. The gap starts at half the count and halves each round,
            ' and CInt rounds halves to even, so 6 points give gaps 3, 2 and 1. Any gap of 2 or
            ' more still leads to a final gap of 1, which makes the last round a plain insertion
            ' sort; counts of 0 or 1 give gap 0 and skip the sort.
            pM = CInt(pJ / 2)
            While (pM >= 1)
                For pI = pM To pJ - 1 Step 1
                    tempPoint = pListRight.Item(pI)
                    ' Shifts entries of larger X up by one gap, and an equal X stops the shift. If
                    ' no Exit For occurs, the For counter ends one step past the last value, below
                    ' pM, which is exactly the free slot written next.
                    For pK = pI To pM Step -pM
                        If tempPoint.X >= pListRight.Item(pK - pM).X Then
                            Exit For
                        End If
                        pListRight.Item(pK) = pListRight.Item(pK - pM)
                    Next pK
                    pListRight.Item(pK) = tempPoint
                Next pI
                pM = CInt(pM / 2)
            End While
            'Bubble sort code for such right side ascending sort to better suit for coastline reduction

            Bubble_Sort_Points(pListRight, True, False, True, right_Point.X)
            ' Bubble_Sort_Points runs twice over the X-sorted right side: first keyed with
            ' right_Point.X, then with the first flag cleared and keyed with left_Point.X.
            Bubble_Sort_Points(pListRight, False, False, True, left_Point.X)

            ' Same shell sort on the left side.
            pJ = pListLeft.Count
            pM = CInt(pJ / 2)
            While (pM >= 1)
                For pI = pM To pJ - 1 Step 1
                    tempPoint = pListLeft.Item(pI)
                    For pK = pI To pM Step -pM
                        If tempPoint.X >= pListLeft.Item(pK - pM).X Then
                            Exit For
                        End If
                        pListLeft.Item(pK) = pListLeft.Item(pK - pM)
                    Next pK
                    pListLeft.Item(pK) = tempPoint
                Next pI
                pM = CInt(pM / 2)
            End While

            ' The left side gets the same two keys, but the first flag is set in the opposite
            ' order from the right side's calls.
            Bubble_Sort_Points(pListLeft, False, False, True, right_Point.X)
            Bubble_Sort_Points(pListLeft, True, False, True, left_Point.X)

            ' Rebuilds the caller's list as one loop: left end, left side in ascending X, right
            ' end, then the right side.
            linePoints.Clear()
            linePoints.Add(left_Point)
            linePoints.AddRange(pListLeft)
            linePoints.Add(right_Point)

            ' Reversing the right side makes the walk return from the right end toward the left
            ' end.
            pListRight.Reverse()
            linePoints.AddRange(pListRight)
        End Sub


        ''' <summary>
        ''' Drops every point that has another point strictly up-right, up-left, down-left and
        ''' down-right of it, then orders the survivors with PolygonizationOfPoints_Two_Peasants.
        ''' For example, (1,1) among (0,0), (2,0), (0,2) and (2,2) is removed, but the four corners
        ''' are not, since each lacks at least one quadrant.
        ''' </summary>
        Public Shared Sub PolygonizationOfPoints_Two_Peasants_Reduction(ByRef linePoints As List(Of SIMPLE_3D_POINT_F))
            ' Walks backward so RemoveAt only shifts items already tested. The quadrant checks use
            ' the list as it shrinks, so a point removed earlier no longer counts as a neighbour
            ' of later ones.
            For pI As Integer = linePoints.Count - 1 To 0 Step -1
                Dim pPoint As SIMPLE_3D_POINT_F = linePoints(pI)
                Dim upRight As Boolean = False
                Dim upleft As Boolean = False
                Dim downleft As Boolean = False
                Dim downright As Boolean = False
                For pJ As Integer = 0 To linePoints.Count - 1 Step 1
                    Dim pPoint_2 As SIMPLE_3D_POINT_F = linePoints(pJ)
                    ' A point that shares pPoint's X or Y falls in no quadrant, because all four
                    ' tests are strict.
                    If pI <> pJ Then
                        If pPoint_2.X > pPoint.X AndAlso pPoint_2.Y > pPoint.Y Then
                            upRight = True
                        ElseIf pPoint_2.X < pPoint.X AndAlso pPoint_2.Y > pPoint.Y Then
                            upleft = True
                        ElseIf pPoint_2.X < pPoint.X AndAlso pPoint_2.Y < pPoint.Y Then
                            downleft = True
                        ElseIf pPoint_2.X > pPoint.X AndAlso pPoint_2.Y < pPoint.Y Then
                            downright = True
                        End If
                    End If
                    ' The test runs after every neighbour, so removal happens as soon as the
                    ' fourth quadrant is seen. Exit For then leaves the inner loop, whose upper
                    ' bound was fixed before the list got shorter.
                    If upRight Then
                        If upleft Then
                            If downleft Then
                                If downright Then
                                    linePoints.RemoveAt(pI)
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            Next
            ' The survivors replace the list's content in outline order.
            PolygonizationOfPoints_Two_Peasants(linePoints)
        End Sub

        ''' <summary>
        ''' Double overload of the same reduction; its steps and edge cases match the Single one.
        ''' </summary>
        Public Shared Sub PolygonizationOfPoints_Two_Peasants_Reduction(ByRef linePoints As List(Of SIMPLE_3D_POINT_D))
            For pI As Integer = linePoints.Count - 1 To 0 Step -1
                Dim pPoint As SIMPLE_3D_POINT_D = linePoints(pI)
                Dim upRight As Boolean = False
                Dim upleft As Boolean = False
                Dim downleft As Boolean = False
                Dim downright As Boolean = False
                For pJ As Integer = 0 To linePoints.Count - 1 Step 1
                    Dim pPoint_2 As SIMPLE_3D_POINT_D = linePoints(pJ)
                    If pI <> pJ Then
                        If pPoint_2.X > pPoint.X AndAlso pPoint_2.Y > pPoint.Y Then
                            upRight = True
                        ElseIf pPoint_2.X < pPoint.X AndAlso pPoint_2.Y > pPoint.Y Then
                            upleft = True
                        ElseIf pPoint_2.X < pPoint.X AndAlso pPoint_2.Y < pPoint.Y Then
                            downleft = True
                        ElseIf pPoint_2.X > pPoint.X AndAlso pPoint_2.Y < pPoint.Y Then
                            downright = True
                        End If
                    End If
                    If upRight Then
                        If upleft Then
                            If downleft Then
                                If downright Then
                                    linePoints.RemoveAt(pI)
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            Next
            PolygonizationOfPoints_Two_Peasants(linePoints)
        End Sub
        ''' <summary>
        ''' Polygonization of points to lines:Convex Bottom
        ''' </summary>
        ''' <param name="linePoints"></param>
        ''' <remarks></remarks>
        Public Shared Sub PolygonizationOfPoints_Convex_Bottom(ByRef linePoints As List(Of SIMPLE_3D_POINT_F))
            ' Builds an outline whose first leg is the hull of the points off the left side of the
            ' base line, and whose return leg runs back through every other point. pListAbove gets
            ' the points onLeft accepts for the line from left_Point to right_Point.
            Dim pListAbove As New List(Of SIMPLE_3D_POINT_F)
            Dim pListBelow As New List(Of SIMPLE_3D_POINT_F)
            Dim tempPoint As SIMPLE_3D_POINT_F
            Dim thisPoint As SIMPLE_3D_POINT_F
            Dim left_Point As SIMPLE_3D_POINT_F
            Dim right_Point As SIMPLE_3D_POINT_F

            Dim leftClusterBound As Single
            Dim rightClusterBound As Single
            Dim left_Index As Integer = 0
            Dim right_Index As Integer = 0
            left_Point = linePoints(left_Index)
            right_Point = linePoints(right_Index)
            leftClusterBound = left_Point.X
            rightClusterBound = left_Point.X

            Dim pM As Integer
            Dim pJ As Integer
            Dim pI As Integer
            Dim pK As Integer
            ' Unlike the Two Peasants routine, the ends are picked by X alone with strict tests,
            ' so among equal extreme X values the first one in the list wins.
            For pI = 0 To linePoints.Count - 1 Step 1
                tempPoint = linePoints.Item(pI)
                If tempPoint.X > rightClusterBound Then
                    right_Point = tempPoint
                    rightClusterBound = tempPoint.X
                    right_Index = pI
                End If
                If tempPoint.X < leftClusterBound Then
                    left_Point = tempPoint
                    leftClusterBound = tempPoint.X
                    left_Index = pI
                End If
            Next pI

            Dim leftReference As New MyLine(left_Point, right_Point)
            For pI = 0 To linePoints.Count - 1 Step 1
                If (pI <> right_Index AndAlso pI <> left_Index) Then
                    thisPoint = linePoints.Item(pI)
                    If leftReference.onLeft(thisPoint) Then
                        pListAbove.Add(thisPoint)
                    Else
                        pListBelow.Add(thisPoint)
                    End If
                End If
            Next pI

            ' Both lists end with left_Point then right_Point. Polygonization_Hull relies on this:
            ' it treats the last two entries as the base line's ends and never classes them.
            Call pListBelow.Add(left_Point)
            Call pListBelow.Add(right_Point)

            Call pListAbove.Add(left_Point)
            Call pListAbove.Add(right_Point)


            'HULL begin
            Dim pHull As New List(Of SIMPLE_3D_POINT_F)
            ' faceDir 1 collects, into pHull, the hull vertices on the non-left side between the
            ' two ends.
            Call Polygonization_Hull(pListBelow, left_Point, right_Point, 1, pHull)

            '1. Sorting convex hull ascending by X.
            pJ = pHull.Count
            ' The hull is X-sorted with the same shell sort used elsewhere, followed by the two
            ' Bubble_Sort_Points passes.
            pM = CInt(pJ / 2)
            While (pM >= 1)
                For pI = pM To pJ - 1 Step 1
                    thisPoint = pHull.Item(pI)
                    For pK = pI To pM Step -pM
                        If thisPoint.X >= pHull.Item(pK - pM).X Then
                            Exit For
                        End If
                        pHull.Item(pK) = pHull.Item(pK - pM)
                    Next pK
                    pHull.Item(pK) = thisPoint
                Next pI
                pM = CInt(pM / 2)
            End While

            Bubble_Sort_Points(pHull, True, False, True, right_Point.X)
            Bubble_Sort_Points(pHull, False, False, True, left_Point.X)
            '2. Removing hull points from the list below before sorting

            For pI = pListBelow.Count - 1 To 0 Step -1
                tempPoint = pListBelow.Item(pI)
                ' Removes from the below list every point that is already a hull vertex, including
                ' both ends. Contains uses the point type's equality, so a point equal to a hull
                ' vertex is removed too.
                If pHull.Contains(tempPoint) Then
                    pListBelow.RemoveAt(pI)
                End If
            Next pI
            '3. Sorting the remaining points
            pListAbove.AddRange(pListBelow)

            ' The below points that are not on the hull have joined pListAbove, which still holds
            ' both ends. The combined list is sorted by X, so points under the base line but
            ' inside the hull end up on the return leg.
            pJ = pListAbove.Count
            pM = CInt(pJ / 2)
            While (pM >= 1)
                For pI = pM To pJ - 1 Step 1
                    thisPoint = pListAbove.Item(pI)
                    For pK = pI To pM Step -pM
                        If thisPoint.X >= pListAbove.Item(pK - pM).X Then
                            Exit For
                        End If
                        pListAbove.Item(pK) = pListAbove.Item(pK - pM)
                    Next pK
                    pListAbove.Item(pK) = thisPoint
                Next pI
                pM = CInt(pM / 2)
            End While

            ' These two passes set the first flag in the opposite order from the hull's passes.
            Bubble_Sort_Points(pListAbove, False, False, True, right_Point.X)
            Bubble_Sort_Points(pListAbove, True, False, True, left_Point.X)
            '==================================================================================

            linePoints.Clear()

            ' The hull leg, in ascending X, comes first, and the return leg follows.
            linePoints.AddRange(pHull)
            ' After the X sort these entries hold the smallest and largest X, normally left_Point
            ' and right_Point; they are dropped because the hull already contains both ends.
            pListAbove.RemoveAt(0)
            pListAbove.RemoveAt(pListAbove.Count - 1)
            ' Reversing turns ascending X into the right-to-left return leg, which closes the loop
            ' back toward the hull's first point.
            pListAbove.Reverse()
            linePoints.AddRange(pListAbove)
        End Sub

        ''' <summary>
        ''' Double overload of the convex-bottom outline; every step matches the Single overload.
        ''' </summary>
        Public Shared Sub PolygonizationOfPoints_Convex_Bottom(ByRef linePoints As List(Of SIMPLE_3D_POINT_D))
            Dim pListAbove As New List(Of SIMPLE_3D_POINT_D)
            Dim pListBelow As New List(Of SIMPLE_3D_POINT_D)
            Dim tempPoint As SIMPLE_3D_POINT_D
            Dim thisPoint As SIMPLE_3D_POINT_D
            Dim left_Point As SIMPLE_3D_POINT_D
            Dim right_Point As SIMPLE_3D_POINT_D

            Dim leftClusterBound As Double
            Dim rightClusterBound As Double
            Dim left_Index As Integer = 0
            Dim right_Index As Integer = 0
            left_Point = linePoints(left_Index)
            right_Point = linePoints(right_Index)
            leftClusterBound = left_Point.X
            rightClusterBound = left_Point.X

            Dim pM As Integer
            Dim pJ As Integer
            Dim pI As Integer
            Dim pK As Integer
            For pI = 0 To linePoints.Count - 1 Step 1
                tempPoint = linePoints.Item(pI)
                If tempPoint.X > rightClusterBound Then
                    right_Point = tempPoint
                    rightClusterBound = tempPoint.X
                    right_Index = pI
                End If
                If tempPoint.X < leftClusterBound Then
                    left_Point = tempPoint
                    leftClusterBound = tempPoint.X
                    left_Index = pI
                End If
            Next pI

            Dim leftReference As New MyLineD(left_Point, right_Point)
            For pI = 0 To linePoints.Count - 1 Step 1
                If (pI <> right_Index AndAlso pI <> left_Index) Then
                    thisPoint = linePoints.Item(pI)
                    If leftReference.onLeft(thisPoint) Then
                        pListAbove.Add(thisPoint)
                    Else
                        pListBelow.Add(thisPoint)
                    End If
                End If
            Next pI

            ' The two ends are appended last here as well, as the hull recursion requires.
            Call pListBelow.Add(left_Point)
            Call pListBelow.Add(right_Point)

            Call pListAbove.Add(left_Point)
            Call pListAbove.Add(right_Point)


            'HULL begin
            Dim pHull As New List(Of SIMPLE_3D_POINT_D)
            ' The hull is built from the Double points with the same rule that the last two
            ' entries are the ends.
            Call Polygonization_Hull(pListBelow, left_Point, right_Point, 1, pHull)

            '1. Sorting convex hull ascending by X.
            pJ = pHull.Count
            pM = CInt(pJ / 2)
            While (pM >= 1)
                For pI = pM To pJ - 1 Step 1
                    thisPoint = pHull.Item(pI)
                    For pK = pI To pM Step -pM
                        If thisPoint.X >= pHull.Item(pK - pM).X Then
                            Exit For
                        End If
                        pHull.Item(pK) = pHull.Item(pK - pM)
                    Next pK
                    pHull.Item(pK) = thisPoint
                Next pI
                pM = CInt(pM / 2)
            End While

            Bubble_Sort_Points(pHull, True, False, True, right_Point.X)
            Bubble_Sort_Points(pHull, False, False, True, left_Point.X)
            '2. Removing hull points from the list below before sorting

            For pI = pListBelow.Count - 1 To 0 Step -1
                tempPoint = pListBelow.Item(pI)
                ' Hull vertices, including both ends, are removed from the below list so they are
                ' not visited twice.
                If pHull.Contains(tempPoint) Then
                    pListBelow.RemoveAt(pI)
                End If
            Next pI
            '3. Sorting the remaining points
            pListAbove.AddRange(pListBelow)

            pJ = pListAbove.Count
            pM = CInt(pJ / 2)
            While (pM >= 1)
                For pI = pM To pJ - 1 Step 1
                    thisPoint = pListAbove.Item(pI)
                    For pK = pI To pM Step -pM
                        If thisPoint.X >= pListAbove.Item(pK - pM).X Then
                            Exit For
                        End If
                        pListAbove.Item(pK) = pListAbove.Item(pK - pM)
                    Next pK
                    pListAbove.Item(pK) = thisPoint
                Next pI
                pM = CInt(pM / 2)
            End While

            Bubble_Sort_Points(pListAbove, False, False, True, right_Point.X)
            Bubble_Sort_Points(pListAbove, True, False, True, left_Point.X)
            '==================================================================================

            linePoints.Clear()

            linePoints.AddRange(pHull)
            ' Same end-dropping as in the Single overload, since the hull already holds both
            ' extreme points.
            pListAbove.RemoveAt(0)
            pListAbove.RemoveAt(pListAbove.Count - 1)
            pListAbove.Reverse()
            linePoints.AddRange(pListAbove)
        End Sub
        ''' <summary>
        ''' Polygonization of points to lines:Radar Sweep
        ''' New sorting method based on sorting angle which points make with initial start point among clockwise.
        ''' </summary>
        ''' <param name="linePoints"></param>
        ''' <remarks></remarks>
        Public Shared Sub PolygonizationOfPoints_Radar_Sweep(ByRef linePoints As List(Of SIMPLE_3D_POINT_F))
            ' pListAngles holds a sweep key for each point, and pListIndexes holds that point's
            ' original index at the same position, so sorting both together orders the indices by
            ' key.
            Dim pListAngles As New List(Of Single)
            Dim pListIndexes As New List(Of Integer)
            Dim startPoint As SIMPLE_3D_POINT_F
            Dim tempPoint As SIMPLE_3D_POINT_F

            Dim startY As Single
            Dim start_Index As Integer = 0
            Dim pM As Integer
            Dim pJ As Integer
            Dim pI As Integer
            ' The start is the point with the lowest Y, with ties broken by the lower X. Every
            ' other point therefore has dy >= 0, which keeps the keys below within their ranges.
            startPoint = linePoints(start_Index)
            startY = startPoint.Y
            For pI = 1 To linePoints.Count - 1 Step 1
                tempPoint = linePoints.Item(pI)
                If tempPoint.Y < startY OrElse (tempPoint.Y = startY AndAlso tempPoint.X < startPoint.X) Then
                    startPoint = tempPoint
                    startY = tempPoint.Y
                    start_Index = pI
                End If
            Next pI

            Dim dx, dy, dist As Single
            For pI = 0 To linePoints.Count - 1 Step 1
                tempPoint = linePoints.Item(pI)

                If pI <> start_Index Then
                    dx = tempPoint.X - startPoint.X
                    dy = tempPoint.Y - startPoint.Y
                    dist = CSng(Math.Sqrt(dx * dx + dy * dy))
                    ' The key grows as the direction from the start turns clockwise, from pointing
                    ' left to pointing right. Points strictly to the left use dy/dist scaled to
                    ' 0..10000, and the others use dx/dist scaled and offset to 10000..20000. For
                    ' example, from start (0,0): (-1,0) gets 0, (-1,1) about 7071, (0,1) 10000,
                    ' and (1,0) 20000.
                    If tempPoint.X < startPoint.X Then
                        pListAngles.Add(dy / dist * 10000) 'angle of the tempPoint from the startPoint
                        pListIndexes.Add(pI)
                    Else
                        pListAngles.Add(dx / dist * 10000 + 10000) 'angle of the tempPoint from the startPoint
                        pListIndexes.Add(pI)
                    End If
                End If
            Next pI

            pJ = pListAngles.Count
            pM = CInt(pJ / 2)
            Dim pA As Single
            Dim pK As Integer
            Dim pTempIndex As Integer
            While (pM >= 1)
                For pI = pM To pJ - 1 Step 1
                    pA = pListAngles.Item(pI)
                    pTempIndex = pListIndexes.Item(pI)
                    For pK = pI To pM Step -pM
                        ' Shell sort ascending by key, moving the index entries in step. An entry
                        ' shifts past an earlier one whose key is equal or larger, so equal keys
                        ' end up ahead of those that came before them.
                        If Not pA <= pListAngles.Item(pK - pM) Then
                            Exit For
                        End If
                        pListAngles.Item(pK) = pListAngles.Item(pK - pM)
                        pListIndexes.Item(pK) = pListIndexes.Item(pK - pM)
                    Next pK
                    pListAngles.Item(pK) = pA
                    pListIndexes.Item(pK) = pTempIndex
                Next pI
                pM = CInt(pM / 2)
            End While

            ' Builds the points in key order from the original indices before the caller's list is
            ' cleared.
            Dim newLinePoints As New List(Of SIMPLE_3D_POINT_F)
            For pI = 0 To pListIndexes.Count - 1 Step 1
                newLinePoints.Add(linePoints.Item(pListIndexes(pI)))
            Next pI
            ' The start point, which has no key, closes the walk as the last entry.
            newLinePoints.Add(linePoints.Item(start_Index)) ' add the start point at the end of the list

            linePoints.Clear()
            linePoints.AddRange(newLinePoints)

            ' A final Bubble_Sort_Points pass keyed by the start Y, with the flags set differently
            ' from the X-based routines.
            Bubble_Sort_Points(linePoints, False, True, False, startPoint.Y)
        End Sub
        ''' <summary>
        ''' New sorting method based on sorting angle which points make with initial start point among clockwise.
        ''' </summary>
        ''' <param name="linePoints"></param>
        ''' <remarks></remarks>
        Public Shared Sub PolygonizationOfPoints_Radar_Sweep(ByRef linePoints As List(Of SIMPLE_3D_POINT_D))
            ' Double overload of the radar sweep with the same start choice, keys and ordering.
            Dim pListAngles As New List(Of Double)
            Dim pListIndexes As New List(Of Integer)
            Dim startPoint As SIMPLE_3D_POINT_D
            Dim tempPoint As SIMPLE_3D_POINT_D

            Dim startY As Double
            Dim start_Index As Integer = 0
            Dim pM As Integer
            Dim pJ As Integer
            Dim pI As Integer
            startPoint = linePoints(start_Index)
            startY = startPoint.Y
            For pI = 1 To linePoints.Count - 1 Step 1
                tempPoint = linePoints.Item(pI)
                If tempPoint.Y < startY OrElse (tempPoint.Y = startY AndAlso tempPoint.X < startPoint.X) Then
                    startPoint = tempPoint
                    startY = tempPoint.Y
                    start_Index = pI
                End If
            Next pI

            Dim dx, dy, dist As Double
            For pI = 0 To linePoints.Count - 1 Step 1
                tempPoint = linePoints.Item(pI)

                If pI <> start_Index Then
                    dx = tempPoint.X - startPoint.X
                    dy = tempPoint.Y - startPoint.Y
                    dist = Math.Sqrt(dx * dx + dy * dy)
                    ' Same key ranges as the Single overload: 0..10000 for points strictly left of
                    ' the start, and 10000..20000 for the rest.
                    If tempPoint.X < startPoint.X Then
                        pListAngles.Add(dy / dist * 10000) 'angle of the tempPoint from the startPoint
                        pListIndexes.Add(pI)
                    Else
                        pListAngles.Add(dx / dist * 10000 + 10000) 'angle of the tempPoint from the startPoint
                        pListIndexes.Add(pI)
                    End If
                End If
            Next pI

            pJ = pListAngles.Count
            pM = CInt(pJ / 2)
            Dim pA As Double
            Dim pK As Integer
            Dim pTempIndex As Integer
            While (pM >= 1)
                For pI = pM To pJ - 1 Step 1
                    pA = pListAngles.Item(pI)
                    pTempIndex = pListIndexes.Item(pI)
                    For pK = pI To pM Step -pM
                        ' Equal keys shift ahead here too, as in the Single overload.
                        If Not pA <= pListAngles.Item(pK - pM) Then
                            Exit For
                        End If
                        pListAngles.Item(pK) = pListAngles.Item(pK - pM)
                        pListIndexes.Item(pK) = pListIndexes.Item(pK - pM)
                    Next pK
                    pListAngles.Item(pK) = pA
                    pListIndexes.Item(pK) = pTempIndex
                Next pI
                pM = CInt(pM / 2)
            End While

            Dim newLinePoints As New List(Of SIMPLE_3D_POINT_D)
            For pI = 0 To pListIndexes.Count - 1 Step 1
                newLinePoints.Add(linePoints.Item(pListIndexes(pI)))
            Next pI
            newLinePoints.Add(linePoints.Item(start_Index)) ' add the start point at the end of the list

            linePoints.Clear()
            linePoints.AddRange(newLinePoints)

            Bubble_Sort_Points(linePoints, False, True, False, startPoint.Y)
        End Sub
        ''' <summary>
        ''' Polygonization of points to lines: Convex Reduction
        ''' </summary>
        ''' <param name="linePoints"></param>
        ''' <remarks></remarks>
        Public Shared Sub PolygonizationOfPoints_Convex_Reduction(ByRef linePoints As List(Of SIMPLE_3D_POINT_F))
            ' Keeps only hull vertices: the non-left hull of the points below the base line and
            ' the left-side hull of the points above it, joined into one closed outline. Points on
            ' neither hull are discarded.
            Dim pListAbove As New List(Of SIMPLE_3D_POINT_F)
            Dim pListBelow As New List(Of SIMPLE_3D_POINT_F)
            Dim tempPoint As SIMPLE_3D_POINT_F
            Dim thisPoint As SIMPLE_3D_POINT_F
            Dim left_Point As SIMPLE_3D_POINT_F
            Dim right_Point As SIMPLE_3D_POINT_F

            Dim leftClusterBound As Single
            Dim rightClusterBound As Single
            Dim left_Index As Integer = 0
            Dim right_Index As Integer = 0
            left_Point = linePoints(left_Index)
            right_Point = linePoints(right_Index)
            leftClusterBound = left_Point.X
            rightClusterBound = left_Point.X

            Dim pM As Integer
            Dim pJ As Integer
            Dim pI As Integer
            Dim pK As Integer
            For pI = 0 To linePoints.Count - 1 Step 1
                tempPoint = linePoints.Item(pI)
                If tempPoint.X > rightClusterBound Then
                    right_Point = tempPoint
                    rightClusterBound = tempPoint.X
                    right_Index = pI
                End If
                If tempPoint.X < leftClusterBound Then
                    left_Point = tempPoint
                    leftClusterBound = tempPoint.X
                    left_Index = pI
                End If
            Next pI

            Dim leftReference As New MyLine(left_Point, right_Point)
            For pI = 0 To linePoints.Count - 1 Step 1
                If (pI <> right_Index AndAlso pI <> left_Index) Then
                    thisPoint = linePoints.Item(pI)
                    If leftReference.onLeft(thisPoint) Then
                        pListAbove.Add(thisPoint)
                    Else
                        pListBelow.Add(thisPoint)
                    End If
                End If
            Next pI

            ' Both lists end with the two ends, as Polygonization_Hull needs.
            Call pListBelow.Add(left_Point)
            Call pListBelow.Add(right_Point)

            Call pListAbove.Add(left_Point)
            Call pListAbove.Add(right_Point)


            'HULL begin
            Dim pHull As New List(Of SIMPLE_3D_POINT_F)
            ' faceDir 1 builds the hull of the points off the left side of the base line.
            Call Polygonization_Hull(pListBelow, left_Point, right_Point, 1, pHull)

            '1. Sorting lower convex hull ascending by X.
            pJ = pHull.Count
            pM = CInt(pJ / 2)
            While (pM >= 1)
                For pI = pM To pJ - 1 Step 1
                    thisPoint = pHull.Item(pI)
                    For pK = pI To pM Step -pM
                        If thisPoint.X >= pHull.Item(pK - pM).X Then
                            Exit For
                        End If
                        pHull.Item(pK) = pHull.Item(pK - pM)
                    Next pK
                    pHull.Item(pK) = thisPoint
                Next pI
                pM = CInt(pM / 2)
            End While

            Bubble_Sort_Points(pHull, True, False, True, right_Point.X)
            Bubble_Sort_Points(pHull, False, False, True, left_Point.X)

            '2. Sorting upper convex hull ascending by X.
            Dim pListAbove2 As New List(Of SIMPLE_3D_POINT_F)
            ' faceDir 0 builds the hull on the left side from pListAbove, which ends with both
            ' ends; the result in pListAbove2 contains both ends as well.
            Call Polygonization_Hull(pListAbove, left_Point, right_Point, 0, pListAbove2)


            pJ = pListAbove2.Count
            pM = CInt(pJ / 2)
            While (pM >= 1)
                For pI = pM To pJ - 1 Step 1
                    thisPoint = pListAbove2.Item(pI)
                    For pK = pI To pM Step -pM
                        If thisPoint.X >= pListAbove2.Item(pK - pM).X Then
                            Exit For
                        End If
                        pListAbove2.Item(pK) = pListAbove2.Item(pK - pM)
                    Next pK
                    pListAbove2.Item(pK) = thisPoint
                Next pI
                pM = CInt(pM / 2)
            End While

            ' Both hulls get the same Bubble_Sort_Points flag order, unlike the return leg in
            ' Convex_Bottom.
            Bubble_Sort_Points(pListAbove2, True, False, True, right_Point.X)
            Bubble_Sort_Points(pListAbove2, False, False, True, left_Point.X)
            '3 =================================================================================
            linePoints.Clear()
            linePoints.AddRange(pHull)
            ' The upper hull's ends repeat the lower hull's, so they are removed before the two
            ' hulls are joined.
            pListAbove2.RemoveAt(0)
            pListAbove2.RemoveAt(pListAbove2.Count - 1)

            ' Reversed so the upper hull runs right to left after the lower hull's left-to-right
            ' leg.
            pListAbove2.Reverse()
            linePoints.AddRange(pListAbove2)
        End Sub

        ''' <summary>
        ''' Double overload of the two-hull reduction; every step matches the Single overload.
        ''' </summary>
        Public Shared Sub PolygonizationOfPoints_Convex_Reduction(ByRef linePoints As List(Of SIMPLE_3D_POINT_D))
            Dim pListAbove As New List(Of SIMPLE_3D_POINT_D)
            Dim pListBelow As New List(Of SIMPLE_3D_POINT_D)
            Dim tempPoint As SIMPLE_3D_POINT_D
            Dim thisPoint As SIMPLE_3D_POINT_D
            Dim left_Point As SIMPLE_3D_POINT_D
            Dim right_Point As SIMPLE_3D_POINT_D

            Dim leftClusterBound As Double
            Dim rightClusterBound As Double
            Dim left_Index As Integer = 0
            Dim right_Index As Integer = 0
            left_Point = linePoints(left_Index)
            right_Point = linePoints(right_Index)
            leftClusterBound = left_Point.X
            rightClusterBound = left_Point.X

            Dim pM As Integer
            Dim pJ As Integer
            Dim pI As Integer
            Dim pK As Integer
            For pI = 0 To linePoints.Count - 1 Step 1
                tempPoint = linePoints.Item(pI)
                If tempPoint.X > rightClusterBound Then
                    right_Point = tempPoint
                    rightClusterBound = tempPoint.X
                    right_Index = pI
                End If
                If tempPoint.X < leftClusterBound Then
                    left_Point = tempPoint
                    leftClusterBound = tempPoint.X
                    left_Index = pI
                End If
            Next pI

            Dim leftReference As New MyLineD(left_Point, right_Point)
            For pI = 0 To linePoints.Count - 1 Step 1
                If (pI <> right_Index AndAlso pI <> left_Index) Then
                    thisPoint = linePoints.Item(pI)
                    If leftReference.onLeft(thisPoint) Then
                        pListAbove.Add(thisPoint)
                    Else
                        pListBelow.Add(thisPoint)
                    End If
                End If
            Next pI

            Call pListBelow.Add(left_Point)
            Call pListBelow.Add(right_Point)

            Call pListAbove.Add(left_Point)
            Call pListAbove.Add(right_Point)


            'HULL begin
            Dim pHull As New List(Of SIMPLE_3D_POINT_D)
            ' The non-left hull between the two ends is gathered from the below list, which ends
            ' with both ends.
            Call Polygonization_Hull(pListBelow, left_Point, right_Point, 1, pHull)

            '1. Sorting lower convex hull ascending by X.
            pJ = pHull.Count
            pM = CInt(pJ / 2)
            While (pM >= 1)
                For pI = pM To pJ - 1 Step 1
                    thisPoint = pHull.Item(pI)
                    For pK = pI To pM Step -pM
                        If thisPoint.X >= pHull.Item(pK - pM).X Then
                            Exit For
                        End If
                        pHull.Item(pK) = pHull.Item(pK - pM)
                    Next pK
                    pHull.Item(pK) = thisPoint
                Next pI
                pM = CInt(pM / 2)
            End While

            Bubble_Sort_Points(pHull, True, False, True, right_Point.X)
            Bubble_Sort_Points(pHull, False, False, True, left_Point.X)
            '2. Sorting upper convex hull ascending by X.
            Dim pListAbove2 As New List(Of SIMPLE_3D_POINT_D)
            ' The left-side hull is gathered from the above list, which also ends with both ends.
            Call Polygonization_Hull(pListAbove, left_Point, right_Point, 0, pListAbove2)


            pJ = pListAbove2.Count
            pM = CInt(pJ / 2)
            While (pM >= 1)
                For pI = pM To pJ - 1 Step 1
                    thisPoint = pListAbove2.Item(pI)
                    For pK = pI To pM Step -pM
                        If thisPoint.X >= pListAbove2.Item(pK - pM).X Then
                            Exit For
                        End If
                        pListAbove2.Item(pK) = pListAbove2.Item(pK - pM)
                    Next pK
                    pListAbove2.Item(pK) = thisPoint
                Next pI
                pM = CInt(pM / 2)
            End While

            Bubble_Sort_Points(pListAbove2, True, False, True, right_Point.X)
            Bubble_Sort_Points(pListAbove2, False, False, True, left_Point.X)
            '3 =================================================================================
            linePoints.Clear()
            linePoints.AddRange(pHull)
            ' Shared ends are dropped from the upper hull before it is reversed onto the lower
            ' one.
            pListAbove2.RemoveAt(0)
            pListAbove2.RemoveAt(pListAbove2.Count - 1)

            pListAbove2.Reverse()
            linePoints.AddRange(pListAbove2)
        End Sub
        ''' <summary>
        ''' Collect the hull points of P between pLeft and pRight into pStorage
        ''' </summary>
        ''' <param name="P"></param>
        ''' <param name="pLeft"></param>
        ''' <param name="pRight"></param>
        ''' <param name="faceDir">0 means upright of line-left-right, 1 means downleft</param>
        ''' <param name="pStorage"></param>
        ''' <remarks></remarks>
        Private Shared Sub Polygonization_Hull(ByVal P As List(Of SIMPLE_3D_POINT_F), _
                                        ByVal pLeft As SIMPLE_3D_POINT_F, _
                                        ByVal pRight As SIMPLE_3D_POINT_F, _
                                       ByVal faceDir As Integer, _
                                       ByVal pStorage As List(Of SIMPLE_3D_POINT_F))

            ' Index into P of the split vertex, as returned by Polygonization_splitAt.
            Dim p2 As Integer ' point which is the furthest from the line (pLeft_pRight).
            Dim pLeft_p2 As MyLine
            Dim p2_pRight As MyLine

            'Polygonization_Hull() Recursion
            Dim pHull_List_Left As New List(Of SIMPLE_3D_POINT_F)
            Dim pHull_List_Right As New List(Of SIMPLE_3D_POINT_F)

            ' Base case: only the two ends remain, so they form a hull edge. Neighbouring
            ' recursions share an end, and Contains keeps that end from being stored twice.
            If P.Count = 2 Then
                If Not pStorage.Contains(P.Item(0)) Then
                    Call pStorage.Add(P.Item(0))
                End If

                If Not pStorage.Contains(P.Item(1)) Then
                    Call pStorage.Add(P.Item(1))
                End If
            Else

                p2 = Polygonization_splitAt(P, pLeft, pRight)

                Dim thePoint As SIMPLE_3D_POINT_F = P.Item(p2)
                ' The sub-lines keep the direction of the parent line (pLeft to the vertex, then
                ' the vertex to pRight), so onLeft keeps referring to the same outer side.
                pLeft_p2 = New MyLine(pLeft, thePoint)
                p2_pRight = New MyLine(thePoint, pRight)

                pHull_List_Left.Clear()
                pHull_List_Right.Clear()
                Dim pI As Integer
                ' The loop stops at Count - 3, so the last two entries, which are pLeft and pRight
                ' by the callers' convention, are never classed.
                For pI = 0 To P.Count - 3 Step 1
                    Dim thisPoint As SIMPLE_3D_POINT_F = P.Item(pI)
                    If pI <> p2 Then
                        ' faceDir 0 keeps points that onLeft accepts for each sub-line, and
                        ' faceDir 1 keeps those it rejects; a point that passes for both sub-lines
                        ' goes into both lists.
                        If faceDir = 0 Then
                            'Always on the left side of the line pLeft->pRight
                            If pLeft_p2.onLeft(thisPoint) Then
                                pHull_List_Left.Add(thisPoint)
                            End If
                            If p2_pRight.onLeft(thisPoint) Then
                                pHull_List_Right.Add(thisPoint)
                            End If
                        Else
                            'Always on the right side of the line pLeft->pRight
                            If Not pLeft_p2.onLeft(thisPoint) Then
                                pHull_List_Left.Add(thisPoint)
                            End If
                            If Not p2_pRight.onLeft(thisPoint) Then
                                pHull_List_Right.Add(thisPoint)
                            End If
                        End If
                    End If
                Next pI

                ' Each sublist again ends with its own two ends, keeping the rule that both the
                ' recursion and the base case rely on.
                pHull_List_Left.Add(pLeft)
                pHull_List_Left.Add(thePoint)

                pHull_List_Right.Add(thePoint)
                pHull_List_Right.Add(pRight)

                ' The left half is recursed before the right half, so pStorage fills in chain
                ' order from pLeft to pRight; callers still sort the result by X.
                Call Polygonization_Hull(pHull_List_Left, pLeft, thePoint, faceDir, pStorage)
                Call Polygonization_Hull(pHull_List_Right, thePoint, pRight, faceDir, pStorage)
            End If
        End Sub
#End Region
    End Class
End Namespace
