' Turns one triangle of a scalar field into contour geometry for each requested level, and grows
' filled triangles from segments gathered over successive calls. For every level inside the
' triangle's value range, the signs of the three vertex values minus the level pick a case from
' caseTabLine. That case yields either the whole triangle (the flat case) or one segment whose
' ends are vertices or linear interpolations along edges. isoLines and count belong to the caller
' and carry per-level state between calls: up to four points per level and how many segments that
' level has taken. Segments join when their endpoints match within deltaX, deltaY and deltaZ, and
' once three or four points are in place, triangles coloured from the settings' colour map are
' added to fill.
Option Explicit On
Imports System.Math
Imports SYMENIA.SYMENIABaseClass
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms

    Partial Public Class Contouring

        Partial Private Class ContouringCalculator

            ''' <summary>
            ''' pointXYZ(i, 0..2) holds the coordinates of vertex i and pointValues(i) its value,
            ''' for i from 0 to 2. isoLines(level, slot, axis) stores up to four points (slots 0 to
            ''' 3) per contour level, and count(level) is how many segments that level has taken;
            ''' both are indexed in step with contourValue.
            ''' </summary>
            Public Shared Sub CalculateIsoSurface_Triangle(ByVal fill As ContourFilld, ByVal settings As SYMENIAContourSettings, ByVal contourValue As Double(), ByVal deltaX As Double, ByVal deltaY As Double, ByVal deltaZ As Double, ByVal regionNumber As Integer, ByVal isoLines As Double(,,), ByVal count As Integer(), ByVal pointXYZ As Double(,), ByVal pointValues As Double())
                Dim i, x, y, z, values, caseCode As Integer
                Dim scalarVal(2) As Double
                Dim slope(2) As Double

                ' The range test that follows compares the maximum with the first level and the
                ' minimum with the last, so it assumes contourValue is sorted ascending. A
                ' triangle entirely above or below all levels is skipped without looping.
                Dim maxValue, minValue As Double
                maxValue = Math.Max(pointValues(0), pointValues(1))
                maxValue = Math.Max(maxValue, pointValues(2))
                minValue = Math.Min(pointValues(0), pointValues(1))
                minValue = Math.Min(minValue, pointValues(2))

                Dim deltaInverse, t1X, t2X, t1Y, t2Y, t1Z, t2Z As Double
                Dim bValidIsosurface As Boolean

                'make sure infinity values won't return data
                If (maxValue >= contourValue(0) AndAlso minValue <= contourValue(contourValue.Length - 1)) AndAlso maxValue < Double.MaxValue AndAlso minValue > Double.MinValue Then
                    ' values is the level index shared by contourValue, isoLines and count.
                    For values = 0 To contourValue.Length - 1

                        ' Only levels between the minimum and maximum vertex values, inclusive,
                        ' are processed, so a vertex exactly at the level counts.
                        If minValue <= contourValue(values) And contourValue(values) <= maxValue Then
                            For i = 0 To 2
                                ' These are the offsets of each vertex from the level. Their signs
                                ' tell which side of the contour each vertex lies on, and their
                                ' magnitudes weight the edge interpolation below.
                                scalarVal(i) = CDbl(pointValues(i) - contourValue(values))
                            Next i

                            ' x, y and z become the signs (-1, 0 or 1) of the three offsets, not
                            ' coordinates; an offset of exactly 0.0 gives 0.
                            x = 0
                            y = 0
                            z = 0

                            If scalarVal(0) > 0.0 Then
                                x = 1
                            ElseIf scalarVal(0) < 0.0 Then
                                x = -1
                            End If

                            If scalarVal(1) > 0.0 Then
                                y = 1
                            ElseIf scalarVal(1) < 0.0 Then
                                y = -1
                            End If

                            If scalarVal(2) > 0.0 Then
                                z = 1
                            ElseIf scalarVal(2) < 0.0 Then
                                z = -1
                            End If

                            ' Shifting each sign by one gives indices 0 to 2 into the
                            ' three-dimensional caseTabLine table, whose entry picks the branch of
                            ' the Select below.
                            caseCode = caseTabLine(x + 1, y + 1, z + 1)
                            ' This flag is cleared only by the branches that produce no geometry.
                            bValidIsosurface = True

                            Select Case caseCode

                                Case 0
                                    ' Flat case: when all three offsets are below 1e-15, the whole
                                    ' triangle lies at the level. Its vertices fill slots 0 to 2,
                                    ' slot 3 is zeroed and count is set to 4; the increment below
                                    ' makes it 5, and the count = 5 branch emits that triangle in
                                    ' the same call. Case 0 with any larger offset yields nothing.
                                    If Abs(scalarVal(0)) < 0.000000000000001 And Abs(scalarVal(1)) < 0.000000000000001 And Abs(scalarVal(2)) < 0.000000000000001 Then
                                        'plane value
                                        isoLines(values, 0, 0) = pointXYZ(0, 0)
                                        isoLines(values, 0, 1) = pointXYZ(0, 1)
                                        isoLines(values, 0, 2) = pointXYZ(0, 2)
                                        isoLines(values, 1, 0) = pointXYZ(1, 0)
                                        isoLines(values, 1, 1) = pointXYZ(1, 1)
                                        isoLines(values, 1, 2) = pointXYZ(1, 2)
                                        isoLines(values, 2, 0) = pointXYZ(2, 0)
                                        isoLines(values, 2, 1) = pointXYZ(2, 1)
                                        isoLines(values, 2, 2) = pointXYZ(2, 2)
                                        isoLines(values, 3, 0) = 0.0
                                        isoLines(values, 3, 1) = 0.0
                                        isoLines(values, 3, 2) = 0.0
                                        count(values) = 4
                                    Else
                                        bValidIsosurface = False
                                    End If

                                ' Cases 1 to 3 need no interpolation: the segment is a whole
                                ' triangle edge, taken from the vertex coordinates as they are.
                                ' That edge is 0-1 here, 1-2 in case 2 and 2-0 in case 3.
                                Case 1

                                    'single isoline.  intercept pt [0]-[1]
                                    t1X = pointXYZ(0, 0)
                                    t1Y = pointXYZ(0, 1)
                                    t1Z = pointXYZ(0, 2)
                                    t2X = pointXYZ(1, 0)
                                    t2Y = pointXYZ(1, 1)
                                    t2Z = pointXYZ(1, 2)

                                Case 2

                                    'single isoline. intercept pt 1-2 [1]-[2]
                                    If (x = 0 And y = 0 And z = 0) Then
                                        'using same value at all points - ignore cells
                                        'this case might be used to show a continuous value rather then a change of something
                                        bValidIsosurface = False
                                    Else
                                        t1X = pointXYZ(1, 0)
                                        t1Y = pointXYZ(1, 1)
                                        t1Z = pointXYZ(1, 2)
                                        t2X = pointXYZ(2, 0)
                                        t2Y = pointXYZ(2, 1)
                                        t2Z = pointXYZ(2, 2)
                                    End If

                                Case 3

                                    ' single isoline.  intercept pt 0-[2]
                                    t1X = pointXYZ(2, 0)
                                    t1Y = pointXYZ(2, 1)
                                    t1Z = pointXYZ(2, 2)
                                    t2X = pointXYZ(0, 0)
                                    t2Y = pointXYZ(0, 1)
                                    t2Z = pointXYZ(0, 2)

                                ' Cases 4 to 6 take one vertex as t1 and the crossing on the
                                ' opposite edge as t2. The crossing is where the straight-line
                                ' interpolation of the offsets along that edge reaches zero.
                                Case 4

                                    'single isoline. pt 0 interc 1-2
                                    t1X = pointXYZ(0, 0)
                                    t1Y = pointXYZ(0, 1)
                                    t1Z = pointXYZ(0, 2)
                                    deltaInverse = scalarVal(2) - scalarVal(1)
                                    ' (s2·P1 - s1·P2)/(s2 - s1) is that zero crossing;
                                    ' deltaInverse holds the plain difference s2 - s1. For
                                    ' example, s1 = -2, s2 = 2, P1.x = 0 and P2.x = 6 give (0 +
                                    ' 12)/4 = 3, the edge midpoint.
                                    t2X = ((scalarVal(2) * pointXYZ(1, 0)) - (scalarVal(1) * pointXYZ(2, 0))) / deltaInverse
                                    t2Y = ((scalarVal(2) * pointXYZ(1, 1)) - (scalarVal(1) * pointXYZ(2, 1))) / deltaInverse
                                    t2Z = ((scalarVal(2) * pointXYZ(1, 2)) - (scalarVal(1) * pointXYZ(2, 2))) / deltaInverse

                                Case 5

                                    ' single isoline. pt 1 interc 2-0
                                    t1X = pointXYZ(1, 0)
                                    t1Y = pointXYZ(1, 1)
                                    t1Z = pointXYZ(1, 2)
                                    deltaInverse = scalarVal(0) - scalarVal(2)
                                    t2X = ((scalarVal(0) * pointXYZ(2, 0)) - (scalarVal(2) * pointXYZ(0, 0))) / deltaInverse
                                    t2Y = ((scalarVal(0) * pointXYZ(2, 1)) - (scalarVal(2) * pointXYZ(0, 1))) / deltaInverse
                                    t2Z = ((scalarVal(0) * pointXYZ(2, 2)) - (scalarVal(2) * pointXYZ(0, 2))) / deltaInverse

                                Case 6

                                    ' single isoline. pt 2 interc 0-1
                                    t1X = pointXYZ(2, 0)
                                    t1Y = pointXYZ(2, 1)
                                    t1Z = pointXYZ(2, 2)
                                    deltaInverse = scalarVal(1) - scalarVal(0)
                                    t2X = ((scalarVal(1) * pointXYZ(0, 0)) - (scalarVal(0) * pointXYZ(1, 0))) / deltaInverse
                                    t2Y = ((scalarVal(1) * pointXYZ(0, 1)) - (scalarVal(0) * pointXYZ(1, 1))) / deltaInverse
                                    t2Z = ((scalarVal(1) * pointXYZ(0, 2)) - (scalarVal(0) * pointXYZ(1, 2))) / deltaInverse

                                ' Cases 7 to 9 interpolate both ends on two different edges: edges
                                ' 0-1 and 1-2 here, 1-2 and 2-0 in case 8, and 2-0 and 0-1 in case
                                ' 9.
                                Case 7

                                    'two isolines - I\G
                                    deltaInverse = scalarVal(1) - scalarVal(0)
                                    ' Worked example: s0 = -1, s1 = 3, P0.x = 0 and P1.x = 4 give
                                    ' (3·0 + 1·4)/(3 + 1) = 1. That point is a quarter of the way
                                    ' from P0, where the interpolated value changes sign.
                                    t1X = ((scalarVal(1) * pointXYZ(0, 0)) - (scalarVal(0) * pointXYZ(1, 0))) / deltaInverse
                                    t1Y = ((scalarVal(1) * pointXYZ(0, 1)) - (scalarVal(0) * pointXYZ(1, 1))) / deltaInverse
                                    t1Z = ((scalarVal(1) * pointXYZ(0, 2)) - (scalarVal(0) * pointXYZ(1, 2))) / deltaInverse

                                    deltaInverse = (scalarVal(2) - scalarVal(1))
                                    t2X = ((scalarVal(2) * pointXYZ(1, 0)) - (scalarVal(1) * pointXYZ(2, 0))) / deltaInverse
                                    t2Y = ((scalarVal(2) * pointXYZ(1, 1)) - (scalarVal(1) * pointXYZ(2, 1))) / deltaInverse
                                    t2Z = ((scalarVal(2) * pointXYZ(1, 2)) - (scalarVal(1) * pointXYZ(2, 2))) / deltaInverse

                                Case 8

                                    'two isolines - G\I
                                    'two slices
                                    deltaInverse = scalarVal(2) - scalarVal(1)
                                    t1X = ((scalarVal(2) * pointXYZ(1, 0)) - (scalarVal(1) * pointXYZ(2, 0))) / deltaInverse
                                    t1Y = ((scalarVal(2) * pointXYZ(1, 1)) - (scalarVal(1) * pointXYZ(2, 1))) / deltaInverse
                                    t1Z = ((scalarVal(2) * pointXYZ(1, 2)) - (scalarVal(1) * pointXYZ(2, 2))) / deltaInverse
                                    deltaInverse = scalarVal(0) - scalarVal(2)
                                    t2X = ((scalarVal(0) * pointXYZ(2, 0)) - (scalarVal(2) * pointXYZ(0, 0))) / deltaInverse
                                    t2Y = ((scalarVal(0) * pointXYZ(2, 1)) - (scalarVal(2) * pointXYZ(0, 1))) / deltaInverse
                                    t2Z = ((scalarVal(0) * pointXYZ(2, 2)) - (scalarVal(2) * pointXYZ(0, 2))) / deltaInverse

                                Case 9

                                    'two isolines - dotted iso lines
                                    'two slices
                                    deltaInverse = scalarVal(0) - scalarVal(2)
                                    t1X = ((scalarVal(0) * pointXYZ(2, 0)) - (scalarVal(2) * pointXYZ(0, 0))) / deltaInverse
                                    t1Y = ((scalarVal(0) * pointXYZ(2, 1)) - (scalarVal(2) * pointXYZ(0, 1))) / deltaInverse
                                    t1Z = ((scalarVal(0) * pointXYZ(2, 2)) - (scalarVal(2) * pointXYZ(0, 2))) / deltaInverse

                                    deltaInverse = scalarVal(1) - scalarVal(0)
                                    t2X = ((scalarVal(1) * pointXYZ(0, 0)) - (scalarVal(0) * pointXYZ(1, 0))) / deltaInverse
                                    t2Y = ((scalarVal(1) * pointXYZ(0, 1)) - (scalarVal(0) * pointXYZ(1, 1))) / deltaInverse
                                    t2Z = ((scalarVal(1) * pointXYZ(0, 2)) - (scalarVal(0) * pointXYZ(1, 2))) / deltaInverse

                                Case Else
                            End Select


                            ' count(values) is raised first, so its new value says how many
                            ' segments this level has now seen. A value of 1 stores the segment, 2
                            ' joins or stacks it, 3 and 5 emit triangles, and 4 or more than 5 add
                            ' nothing.
                            If bValidIsosurface = True Then
                                count(values) += 1

                                ' For the first segment, its ends go to slots 0 and 1 in the order
                                ' they were computed.
                                If count(values) = 1 Then
                                    isoLines(values, 0, 0) = t1X
                                    isoLines(values, 0, 1) = t1Y
                                    isoLines(values, 0, 2) = t1Z
                                    isoLines(values, 1, 0) = t2X
                                    isoLines(values, 1, 1) = t2Y
                                    isoLines(values, 1, 2) = t2Z
                                ElseIf count(values) = 2 Then

                                    ' For the second segment, endpoints are matched per axis
                                    ' against the tolerances deltaX, deltaY and deltaZ. When t1
                                    ' meets the chain end in slot 1, t2 is appended as slot 2,
                                    ' unless t2 also meets slot 0. In that case the segment is the
                                    ' stored one reversed, so count drops back to 1 and the
                                    ' segment is ignored.
                                    If Abs(isoLines(values, 1, 0) - t1X) < deltaX AndAlso Abs(isoLines(values, 1, 1) - t1Y) < deltaY AndAlso Abs(isoLines(values, 1, 2) - t1Z) < deltaZ Then

                                        If Abs(isoLines(values, 0, 0) - t2X) > deltaX Or Abs(isoLines(values, 0, 1) - t2Y) > deltaY Or Abs(isoLines(values, 0, 2) - t2Z) > deltaZ Then
                                            isoLines(values, 2, 0) = t2X
                                            isoLines(values, 2, 1) = t2Y
                                            isoLines(values, 2, 2) = t2Z
                                        Else
                                            count(values) = 1
                                        End If

                                    ElseIf Abs(isoLines(values, 1, 0) - t2X) < deltaX AndAlso Abs(isoLines(values, 1, 1) - t2Y) < deltaY AndAlso Abs(isoLines(values, 1, 2) - t2Z) < deltaZ Then

                                        ' When t2 meets slot 1, t1 is appended as slot 2, unless
                                        ' t1 matches slot 0, which would make it the stored
                                        ' segment in the same direction.
                                        If Abs(isoLines(values, 0, 0) - t1X) > deltaX Or Abs(isoLines(values, 0, 1) - t1Y) > deltaY Or Abs(isoLines(values, 0, 2) - t1Z) > deltaZ Then
                                            isoLines(values, 2, 0) = t1X
                                            isoLines(values, 2, 1) = t1Y
                                            isoLines(values, 2, 2) = t1Z
                                        Else
                                            count(values) = 1
                                        End If

                                    ElseIf Abs(isoLines(values, 0, 0) - t1X) < deltaX AndAlso Abs(isoLines(values, 0, 1) - t1Y) < deltaY AndAlso Abs(isoLines(values, 0, 2) - t1Z) < deltaZ Then

                                        ' When t1 meets slot 0, the chain is extended at its start
                                        ' by shifting the old points up, so slots 0 to 2 read t2,
                                        ' old 0, old 1 and neighbours stay adjacent.
                                        If Abs(isoLines(values, 1, 0) - t2X) > deltaX Or Abs(isoLines(values, 1, 1) - t2Y) > deltaY Or Abs(isoLines(values, 1, 2) - t2Z) > deltaZ Then
                                            isoLines(values, 2, 0) = isoLines(values, 1, 0)
                                            isoLines(values, 2, 1) = isoLines(values, 1, 1)
                                            isoLines(values, 2, 2) = isoLines(values, 1, 2)

                                            isoLines(values, 1, 0) = isoLines(values, 0, 0)
                                            isoLines(values, 1, 1) = isoLines(values, 0, 1)
                                            isoLines(values, 1, 2) = isoLines(values, 0, 2)

                                            isoLines(values, 0, 0) = t2X
                                            isoLines(values, 0, 1) = t2Y
                                            isoLines(values, 0, 2) = t2Z
                                        Else
                                            count(values) = 1
                                        End If

                                    ElseIf Abs(isoLines(values, 0, 0) - t2X) < deltaX AndAlso Abs(isoLines(values, 0, 1) - t2Y) < deltaY AndAlso Abs(isoLines(values, 0, 2) - t2Z) < deltaZ Then

                                        ' This is the same shift for t2 meeting slot 0, with t1
                                        ' placed in front.
                                        If Abs(isoLines(values, 1, 0) - t1X) > deltaX Or Abs(isoLines(values, 1, 1) - t1Y) > deltaY Or Abs(isoLines(values, 1, 2) - t1Z) > deltaZ Then
                                            isoLines(values, 2, 0) = isoLines(values, 1, 0)
                                            isoLines(values, 2, 1) = isoLines(values, 1, 1)
                                            isoLines(values, 2, 2) = isoLines(values, 1, 2)

                                            isoLines(values, 1, 0) = isoLines(values, 0, 0)
                                            isoLines(values, 1, 1) = isoLines(values, 0, 1)
                                            isoLines(values, 1, 2) = isoLines(values, 0, 2)

                                            isoLines(values, 0, 0) = t1X
                                            isoLines(values, 0, 1) = t1Y
                                            isoLines(values, 0, 2) = t1Z
                                        Else
                                            count(values) = 1
                                        End If
                                    Else
                                        ' With no shared endpoint, the segment is stored apart in
                                        ' slots 2 and 3, so the four slots hold two separate
                                        ' pieces, 0-1 and 2-3.
                                        isoLines(values, 2, 0) = t1X
                                        isoLines(values, 2, 1) = t1Y
                                        isoLines(values, 2, 2) = t1Z
                                        isoLines(values, 3, 0) = t2X
                                        isoLines(values, 3, 1) = t2Y
                                        isoLines(values, 3, 2) = t2Z
                                    End If

                                ElseIf count(values) = 3 Then

                                    ' For the third segment, a slot 3 reading exactly 0,0,0 marks
                                    ' a three-point chain 0-1-2. Inside, the long test rejects a
                                    ' segment whose ends match any two of slots 0, 1 and 2 in
                                    ' either order.
                                    If Abs(isoLines(values, 3, 0)) = 0.0 AndAlso Abs(isoLines(values, 3, 1)) = 0.0 AndAlso Abs(isoLines(values, 3, 2)) = 0.0 Then

                                        'test for same points two test
                                        If Not (Abs(isoLines(values, 0, 0) - t1X) < deltaX AndAlso Abs(isoLines(values, 0, 1) - t1Y) < deltaY AndAlso Abs(isoLines(values, 0, 2) - t1Z) < deltaZ AndAlso Abs(isoLines(values, 2, 0) - t2X) < deltaX AndAlso Abs(isoLines(values, 2, 1) - t2Y) < deltaY AndAlso Abs(isoLines(values, 2, 2) - t2Z) < deltaZ) AndAlso Not (Abs(isoLines(values, 0, 0) - t2X) < deltaX AndAlso Abs(isoLines(values, 0, 1) - t2Y) < deltaY AndAlso Abs(isoLines(values, 0, 2) - t2Z) < deltaZ AndAlso Abs(isoLines(values, 2, 0) - t1X) < deltaX AndAlso Abs(isoLines(values, 2, 1) - t1Y) < deltaY AndAlso Abs(isoLines(values, 2, 2) - t1Z) < deltaZ) AndAlso Not (Abs(isoLines(values, 0, 0) - t2X) < deltaX AndAlso Abs(isoLines(values, 0, 1) - t2Y) < deltaY AndAlso Abs(isoLines(values, 0, 2) - t2Z) < deltaZ AndAlso Abs(isoLines(values, 1, 0) - t1X) < deltaX AndAlso Abs(isoLines(values, 1, 1) - t1Y) < deltaY AndAlso Abs(isoLines(values, 1, 2) - t1Z) < deltaZ) AndAlso Not (Abs(isoLines(values, 0, 0) - t1X) < deltaX AndAlso Abs(isoLines(values, 0, 1) - t1Y) < deltaY AndAlso Abs(isoLines(values, 0, 2) - t1Z) < deltaZ AndAlso Abs(isoLines(values, 1, 0) - t2X) < deltaX AndAlso Abs(isoLines(values, 1, 1) - t2Y) < deltaY AndAlso Abs(isoLines(values, 1, 2) - t2Z) < deltaZ) AndAlso Not (Abs(isoLines(values, 1, 0) - t2X) < deltaX AndAlso Abs(isoLines(values, 1, 1) - t2Y) < deltaY AndAlso Abs(isoLines(values, 1, 2) - t2Z) < deltaZ AndAlso Abs(isoLines(values, 2, 0) - t1X) < deltaX AndAlso Abs(isoLines(values, 2, 1) - t1Y) < deltaY AndAlso Abs(isoLines(values, 2, 2) - t1Z) < deltaZ) AndAlso Not (Abs(isoLines(values, 1, 0) - t1X) < deltaX AndAlso Abs(isoLines(values, 1, 1) - t1Y) < deltaY AndAlso Abs(isoLines(values, 1, 2) - t1Z) < deltaZ AndAlso Abs(isoLines(values, 2, 0) - t2X) < deltaX AndAlso Abs(isoLines(values, 2, 1) - t2Y) < deltaY AndAlso Abs(isoLines(values, 2, 2) - t2Z) < deltaZ) Then

                                            ' Slot 2 (the chain end) is checked before slot 0 (the
                                            ' start), and the new segment's unmatched end becomes
                                            ' slot 3. If neither end matches, slot 3 stays zero
                                            ' and only triangle 0-1-2 follows.
                                            If Abs(isoLines(values, 2, 0) - t1X) < deltaX AndAlso Abs(isoLines(values, 2, 1) - t1Y) < deltaY AndAlso Abs(isoLines(values, 2, 2) - t1Z) < deltaZ Then

                                                isoLines(values, 3, 0) = t2X
                                                isoLines(values, 3, 1) = t2Y
                                                isoLines(values, 3, 2) = t2Z
                                            ElseIf Abs(isoLines(values, 2, 0) - t2X) < deltaX AndAlso Abs(isoLines(values, 2, 1) - t2Y) < deltaY AndAlso Abs(isoLines(values, 2, 2) - t2Z) < deltaZ Then

                                                isoLines(values, 3, 0) = t1X
                                                isoLines(values, 3, 1) = t1Y
                                                isoLines(values, 3, 2) = t1Z
                                            ElseIf Abs(isoLines(values, 0, 0) - t1X) < deltaX AndAlso Abs(isoLines(values, 0, 1) - t1Y) < deltaY AndAlso Abs(isoLines(values, 0, 2) - t1Z) < deltaZ Then

                                                isoLines(values, 3, 0) = t2X
                                                isoLines(values, 3, 1) = t2Y
                                                isoLines(values, 3, 2) = t2Z
                                            ElseIf Abs(isoLines(values, 0, 0) - t2X) < deltaX AndAlso Abs(isoLines(values, 0, 1) - t2Y) < deltaY AndAlso Abs(isoLines(values, 0, 2) - t2Z) < deltaZ Then

                                                isoLines(values, 3, 0) = t1X
                                                isoLines(values, 3, 1) = t1Y
                                                isoLines(values, 3, 2) = t1Z
                                            End If
                                        End If

                                        'test if point is in first or middle positions IN CASE triangle is added.  [0] -[2] order and [1] - [2], [0], [1] -[0]
                                    ElseIf Abs(isoLines(values, 1, 0) - t1X) < deltaX AndAlso Abs(isoLines(values, 1, 1) - t1Y) < deltaY AndAlso Abs(isoLines(values, 1, 2) - t1Z) < deltaZ Then

                                        ' This handles two separate pieces, 0-1 and 2-3. A segment
                                        ' starting at slot 1 puts its other end in slot 2 and
                                        ' moves the old slot 2 into slot 3, so the points run 0,
                                        ' 1, new end, old 2. Nothing moves when that end already
                                        ' equals slot 2.
                                        If Abs(isoLines(values, 2, 0) - t2X) > deltaX Or Abs(isoLines(values, 2, 1) - t2Y) > deltaY Or Abs(isoLines(values, 2, 2) - t2Z) > deltaZ Then
                                            isoLines(values, 3, 0) = isoLines(values, 2, 0)
                                            isoLines(values, 3, 1) = isoLines(values, 2, 1)
                                            isoLines(values, 3, 2) = isoLines(values, 2, 2)
                                            isoLines(values, 2, 0) = t2X
                                            isoLines(values, 2, 1) = t2Y
                                            isoLines(values, 2, 2) = t2Z
                                        End If
                                    ElseIf Abs(isoLines(values, 1, 0) - t2X) < deltaX AndAlso Abs(isoLines(values, 1, 1) - t2Y) < deltaY AndAlso Abs(isoLines(values, 1, 2) - t2Z) < deltaZ Then

                                        ' This is the same as above with the ends swapped: t2 at
                                        ' slot 1 places t1 in slot 2.
                                        If Abs(isoLines(values, 2, 0) - t1X) > deltaX Or Abs(isoLines(values, 2, 1) - t1Y) > deltaY Or Abs(isoLines(values, 2, 2) - t1Z) > deltaZ Then
                                            isoLines(values, 3, 0) = isoLines(values, 2, 0)
                                            isoLines(values, 3, 1) = isoLines(values, 2, 1)
                                            isoLines(values, 3, 2) = isoLines(values, 2, 2)
                                            isoLines(values, 2, 0) = t1X
                                            isoLines(values, 2, 1) = t1Y
                                            isoLines(values, 2, 2) = t1Z
                                        End If
                                    ElseIf Abs(isoLines(values, 0, 0) - t1X) < deltaX AndAlso Abs(isoLines(values, 0, 1) - t1Y) < deltaY AndAlso Abs(isoLines(values, 0, 2) - t1Z) < deltaZ Then

                                        ' A segment starting at slot 0 moves the old slot 3 into
                                        ' slot 2 and puts its other end in slot 3, unless that end
                                        ' already equals slot 3.
                                        If Abs(isoLines(values, 3, 0) - t2X) > deltaX Or Abs(isoLines(values, 3, 1) - t2Y) > deltaY Or Abs(isoLines(values, 3, 2) - t2Z) > deltaZ Then
                                            isoLines(values, 2, 0) = isoLines(values, 3, 0)
                                            isoLines(values, 2, 1) = isoLines(values, 3, 1)
                                            isoLines(values, 2, 2) = isoLines(values, 3, 2)
                                            isoLines(values, 3, 0) = t2X
                                            isoLines(values, 3, 1) = t2Y
                                            isoLines(values, 3, 2) = t2Z
                                        End If
                                    ElseIf Abs(isoLines(values, 0, 0) - t2X) < deltaX AndAlso Abs(isoLines(values, 0, 1) - t2Y) < deltaY AndAlso Abs(isoLines(values, 0, 2) - t2Z) < deltaZ AndAlso (Abs(isoLines(values, 3, 0) - t1X) > deltaX Or Abs(isoLines(values, 3, 1) - t1Y) > deltaY Or Abs(isoLines(values, 3, 2) - t1Z) > deltaZ) Then
                                        ' This mirrors the previous branch for t2 at slot 0, with
                                        ' its check on t1 folded into the ElseIf.
                                        isoLines(values, 2, 0) = isoLines(values, 3, 0)
                                        isoLines(values, 2, 1) = isoLines(values, 3, 1)
                                        isoLines(values, 2, 2) = isoLines(values, 3, 2)
                                        isoLines(values, 3, 0) = t1X
                                        isoLines(values, 3, 1) = t1Y
                                        isoLines(values, 3, 2) = t1Z
                                    End If

                                    'triangle - triangle strips
                                    SYMENIAUtilities.Geometry.GetFaceNormal(isoLines(values, 0, 0), isoLines(values, 0, 1), isoLines(values, 0, 2), isoLines(values, 1, 0), isoLines(values, 1, 1), isoLines(values, 1, 2), isoLines(values, 2, 0), isoLines(values, 2, 1), isoLines(values, 2, 2))
                                    ' Whatever branch ran above, the first fan triangle uses slots
                                    ' 0, 1 and 2, which count 2 has already filled; all triangles
                                    ' of one level share one colour.
                                    Dim rgb() As Byte
                                    ' The colour comes from the colour map at the contour level
                                    ' itself, converted to Single, not from the vertex values.
                                    rgb = settings.GetColorMap().AverageColor(CSng(contourValue(values)))
                                    fill.Add(New ContourFillTriangled(regionNumber, rgb, isoLines(values, 0, 0), isoLines(values, 0, 1), isoLines(values, 0, 2), isoLines(values, 1, 0), isoLines(values, 1, 1), isoLines(values, 1, 2), isoLines(values, 2, 0), isoLines(values, 2, 1), isoLines(values, 2, 2)))

                                    ' The second fan triangle 0-2-3 is added only when slot 3 is
                                    ' not exactly 0,0,0, so an empty slot 3 adds nothing.
                                    If Not (isoLines(values, 3, 0) = 0.0 AndAlso isoLines(values, 3, 1) = 0.0 AndAlso isoLines(values, 3, 2) = 0.0) Then
                                        fill.Add(New ContourFillTriangled(regionNumber, rgb, isoLines(values, 0, 0), isoLines(values, 0, 1), isoLines(values, 0, 2), isoLines(values, 2, 0), isoLines(values, 2, 1), isoLines(values, 2, 2), isoLines(values, 3, 0), isoLines(values, 3, 1), isoLines(values, 3, 2)))
                                    End If

                                ElseIf count(values) = 5 Then
                                    ' This branch is reached in the flat case, where count is set
                                    ' to 4 and raised to 5 in the same call. The whole input
                                    ' triangle becomes one fill triangle, coloured by the same
                                    ' rule.
                                    SYMENIAUtilities.Geometry.GetFaceNormal(isoLines(values, 0, 0), isoLines(values, 0, 1), isoLines(values, 0, 2), isoLines(values, 1, 0), isoLines(values, 1, 1), isoLines(values, 1, 2), isoLines(values, 2, 0), isoLines(values, 2, 1), isoLines(values, 2, 2))
                                    Dim rgb() As Byte
                                    rgb = settings.GetColorMap().AverageColor(CSng(contourValue(values)))
                                    fill.Add(New ContourFillTriangled(regionNumber, rgb, isoLines(values, 0, 0), isoLines(values, 0, 1), isoLines(values, 0, 2), isoLines(values, 1, 0), isoLines(values, 1, 1), isoLines(values, 1, 2), isoLines(values, 2, 0), isoLines(values, 2, 1), isoLines(values, 2, 2)))

                                    ' Unlike the count = 3 branch, slot 3 counts as empty here
                                    ' when each of its coordinates is within deltaX, deltaY or
                                    ' deltaZ of zero. The flat case zeroes slot 3, so it adds just
                                    ' one triangle.
                                    If Abs(isoLines(values, 3, 0)) > deltaX Or Abs(isoLines(values, 3, 1)) > deltaY Or Abs(isoLines(values, 3, 2)) > deltaZ Then
                                        fill.Add(New ContourFillTriangled(regionNumber, rgb, isoLines(values, 0, 0), isoLines(values, 0, 1), isoLines(values, 0, 2), isoLines(values, 2, 0), isoLines(values, 2, 1), isoLines(values, 2, 2), isoLines(values, 3, 0), isoLines(values, 3, 1), isoLines(values, 3, 2)))
                                    End If

                                End If
                            End If
                        End If
                    Next values
                End If
            End Sub

        End Class

    End Class

End Namespace
