' Cuts one mesh triangle into solid-colored pieces, one for each band between consecutive contour
' levels, and appends them to a fill collection as plain triangles.
' CalculateContourFlood2D_Triangle treats contourValue as ascending and visits each level that
' lies inside the triangle's value range. At each such level it looks up a shape case from the
' vertex signs, writes the band below the level, and writes a tentative piece above it, which the
' next level overwrites by stepping a counter back. The pieces sit in the class-level scratch
' arrays _levelTrianglesF, _levelQuadsF and _levelPolysF, with each piece's color in the slot
' after its vertices. The stored entries are read back only after the loop; quads and pentagons
' are fanned into triangles. A triangle wholly below, above or between levels is emitted whole in
' a single color.
#Region "Imports"

Option Strict Off
Option Explicit On

Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIABaseClass

#End Region

Namespace CalroTec.Algorithms
    Partial Public Class Contouring


        Partial Private Class ContouringCalculator

            ''' <summary>
            ''' Adds the colored pieces of one triangle to fill and returns nothing. Row k of
            ''' pointXY holds vertex k, with x in column 0 and y in column 1, and pointValues(k) is
            ''' that vertex's data value; only indices 0 to 2 are read. contourValue needs at least
            ''' one level, because both its first and last entries are read, and it is treated as
            ''' ascending. regionNumber is passed to every ContourFillTriangled, and regionColor
            ''' goes to every AddContourFloodColor call.
            ''' </summary>
            Public Shared Sub CalculateContourFlood2D_Triangle(
                                   fill As ContourFilld, settings As SYMENIAContourSettings, contourValue() As Single,
                                   regionNumber As Integer, regionColor() As Byte,
                                   pointXY(,) As Single, pointValues() As Single)

                ' Sign of each vertex against the current level: 1 above, -1 below, 0 exactly on
                ' it. Each sign is shifted by one to index the 3 by 3 by 3 table caseTabFlood,
                ' whose entry ICASE chooses the split drawn below.
                Dim IA As Integer
                Dim IB As Integer
                Dim IC As Integer
                Dim ICASE As Integer

                ' DZ is the difference of the two B values at the ends of the edge being
                ' interpolated; it is recomputed for each crossing.
                Dim ZMAX As Single
                Dim ZMIN As Single
                Dim DZ As Single

                ' Vertex value minus the current level, so the level crosses an edge where B
                ' changes sign, and linear interpolation along that edge finds the point where B
                ' is zero.
                Dim B(2) As Single

                ' End points of the segment left by the last level that split the triangle. They
                ' carry over into the next pass of the level loop, so that the band between that
                ' segment and the new one can be closed as a quad or pentagon.
                Dim X1 As Single
                Dim Y1 As Single
                Dim X2 As Single
                Dim Y2 As Single

                ' Points of the current level: XQ,YQ and X4,Y4 are interpolated edge crossings or,
                ' where the level passes through a vertex, that vertex. Each splitting case copies
                ' them into X1..Y2 at its end.
                Dim XQ As Single
                Dim YQ As Single
                Dim X4 As Single
                Dim Y4 As Single

                ' Count of valid entries in _levelTrianglesF, _levelQuadsF and _levelPolysF, and
                ' so the slot the next piece goes into. Stepping one back before a write
                ' overwrites the last piece; this is how a level replaces the tentative upper
                ' piece left by the level before it.
                Dim ITRI As Integer
                Dim IQUAD As Integer
                Dim IPOLY As Integer

                ' Codes for where X1,Y1 and X2,Y2 lie. Their two digits name the ends of the edge
                ' that holds each point, counting vertices from 1. Their order tells later cases
                ' which shape the previous level left. 0 and 0 follow a level lying along a whole
                ' edge, and -1 follows Case 2.
                Dim J1 As Integer
                Dim J2 As Integer

                ' Average of the three vertex values; it is used only when coloring unsplit
                ' triangles and in the tests that paint them white.
                Dim ZMean As Single

                Dim z As Integer
                Dim i As Integer


                ' Level of the current pass, reloaded from contourValue at the top of each pass,
                ' so the clamp to ZMIN changes only the first level's color value.
                Dim ZLevel As Single


                ' Sentinel compared with ZMean in the branches that emit an unsplit triangle; a
                ' match paints that triangle white instead of asking the color map.
                Const SMALL As Single = -1.7014117E+38F


                '< CALCULATE CONTOUR FLOOD (solid color fill) OF DATA
                '< TRIANGULATION
                ' ______________________________________________________________
                ' *** GET DATA MINIMUM, MAXIMUM AND INCREMENT ***
                ZMean = (pointValues(0) + pointValues(1) + pointValues(2)) / 3
                ' Crossings are interpolated linearly, so a level outside ZMIN..ZMAX cannot cross
                ' the triangle; the range tests below rely on this. If any value is NaN, Math.Max
                ' and Math.Min return NaN, every comparison below is false, and the triangle adds
                ' nothing to fill.
                ZMAX = Math.Max(pointValues(0), pointValues(1))
                ZMAX = Math.Max(ZMAX, pointValues(2))

                ZMIN = Math.Min(pointValues(0), pointValues(1))
                ZMIN = Math.Min(ZMIN, pointValues(2))

                'COMPUTE THE Z MEAN , TO HEP WITH FOS FILTER
                ITRI = 0
                ' The counters restart at zero on each call, but the scratch arrays are
                ' class-level and are not cleared. Entries at or past the counts may hold data
                ' from an earlier call, and the output loops never read them.
                IQUAD = 0
                IPOLY = 0


                ' The triangle overlaps the span of levels, and its largest value is below both
                ' Single.MaxValue and 10^35. With ordinary level values, a triangle whose ZMAX
                ' reaches 10^35 can be emitted only by the last ElseIf. If its ZMIN is not above
                ' the top level, it adds nothing at all.
                If (ZMAX >= contourValue(0) And ZMIN <= contourValue(contourValue.Length - 1) AndAlso
                    ZMAX < Single.MaxValue AndAlso ZMAX < 10 ^ 35) Then

                    ' Set when at least one level falls inside ZMIN..ZMAX. If it stays False, the
                    ' triangle lies strictly between two adjacent levels and is emitted whole
                    ' after the loop.
                    Dim contourRangeExists As Boolean = False

                    ' Asked once for each triangle. The first flag is applied only at the lowest
                    ' level and the second only at the highest, so a triangle reaching past the
                    ' color map is colored with its own extreme value.
                    Dim minOutOfRange As Boolean = settings.GetColorMap.ContourOutOfRange(ZMIN)
                    Dim maxOutOfRange As Boolean = settings.GetColorMap.ContourOutOfRange(ZMAX)

                    ' Walks the levels in ascending order, and the overwrite scheme depends on
                    ' that order. Each split writes the band below the level and a tentative piece
                    ' above it. The next level inside the triangle then replaces that tentative
                    ' piece.
                    For il As Integer = 0 To contourValue.Length - 1

                        ZLevel = contourValue(il)

                        ' Color value for the piece above this level: the next level, or ZMAX
                        ' above the top level. With levels 0, 10, 20 and ZMAX 25, passes 0, 1 and
                        ' 2 use 10, 20 and 25.
                        Dim ZUpper As Single = ZMAX

                        If (il < contourValue.Length - 1) Then
                            ZUpper = contourValue(il + 1)
                        End If

                        If (il < contourValue.Length - 1) Then
                            If (settings.UseColorBands) Then
                            End If
                        End If

                        ' The test is inclusive at both ends, so a level equal to a vertex value
                        ' is handled here and gives that vertex sign 0. With vertex values 5, 15,
                        ' 25 and levels 0, 10, 20, level 0 is skipped and levels 10 and 20 each
                        ' split the triangle.
                        If (ZMIN <= ZLevel And ZLevel <= ZMAX) Then

                            contourRangeExists = True
                            ' *** SUBTRACT THE LEVEL AS WE GO ***

                            'OF THE SIDES OF THE TRIANGLE

                            '----- get the sign shape index 
                            For i = 0 To 2
                                ' Computed from the unclamped level, so the later change to ZLevel
                                ' affects only the color, not where the triangle is cut.
                                B(i) = pointValues(i) - ZLevel
                            Next
                            ' Reset for each level, so a vertex whose B is exactly zero keeps sign
                            ' 0. With level 10 and values 5, 15, 25, B is -5, 5, 15, the signs are
                            ' -1, 1, 1, and the table is read at 0, 2, 2.
                            IA = 0
                            IB = 0
                            IC = 0

                            If (B(0) > 0.0) Then
                                IA = 1
                            ElseIf (B(0) < 0.0) Then
                                IA = -1
                            End If

                            If (B(1) > 0.0) Then
                                IB = 1
                            ElseIf (B(1) < 0.0) Then
                                IB = -1
                            End If

                            If (B(2) > 0.0) Then
                                IC = 1
                            ElseIf (B(2) < 0.0) Then
                                IC = -1
                            End If

                            ' Placed after the signs are taken, so the lowest band is colored with
                            ' the triangle minimum while its geometry still comes from the real
                            ' level.
                            If (minOutOfRange AndAlso il = 0) Then
                                'Contains the data minimum, make sure contoured as the minimum.
                                ZLevel = ZMIN
                            End If

                            ' Same idea at the top: the last upper piece is colored with ZMAX when
                            ' the color map reports it out of range.
                            If (maxOutOfRange AndAlso il = contourValue.Length - 1) Then
                                'Contains the data maximum, make sure contoured as the maximum.
                                ZUpper = ZMAX
                            End If


                            ' The three shifted signs give 27 patterns. Select Case has no Case
                            ' Else, so a table value with no Case below, such as 21, adds nothing
                            ' for this level.
                            ICASE = caseTabFlood()(IA + 1, IB + 1, IC + 1)
                            'INTERPOLATRE CONTOUR POINTS ON DIFFERENT SIDES BASED ON CASE

                            Select Case ICASE

                                ' Whole triangle colored with ZLevel, but only while no triangle
                                ' has been stored in this call. Once ITRI is above zero, this case
                                ' adds nothing, whether or not quads or pentagons exist.
                                Case 1
                                    If (ITRI = 0) Then
                                        ' *** HAVE A NEW TRIANGLE ***
                                        _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesF(ITRI, 1, 0) = pointXY(1, 0)
                                        _levelTrianglesF(ITRI, 1, 1) = pointXY(1, 1)
                                        _levelTrianglesF(ITRI, 2, 0) = pointXY(2, 0)
                                        _levelTrianglesF(ITRI, 2, 1) = pointXY(2, 1)

                                        ' The output loops read each piece's three color
                                        ' components from the slot numbered by its vertex count: 3
                                        ' for triangles, 4 for quads, 5 for pentagons. That count
                                        ' is the value passed here.
                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZLevel)

                                        ITRI = ITRI + 1
                                    Else
                                        ' *** NO ACTION ***
                                    End If

                                ' Whole triangle with ZUpper, always written as a new entry. J1
                                ' and J2 become -1, which none of the join tests in Cases 15 to 17
                                ' accept. When quads or pentagons already exist, such a later case
                                ' adds only its upper triangle.
                                Case 2
                                    ' *** HAVE ONE TRIANGLE ***
                                    _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                                    _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                                    _levelTrianglesF(ITRI, 1, 0) = pointXY(1, 0)
                                    _levelTrianglesF(ITRI, 1, 1) = pointXY(1, 1)
                                    _levelTrianglesF(ITRI, 2, 0) = pointXY(2, 0)
                                    _levelTrianglesF(ITRI, 2, 1) = pointXY(2, 1)

                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZUpper)

                                    ITRI = ITRI + 1
                                    J1 = -1
                                    J2 = -1

                                Case 3
                                    ' *** HAVE ONE TRIANGLE ***
                                    If (ITRI = 0 And IQUAD = 0 And IPOLY = 0) Then
                                        _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesF(ITRI, 1, 0) = pointXY(1, 0)
                                        _levelTrianglesF(ITRI, 1, 1) = pointXY(1, 1)
                                        _levelTrianglesF(ITRI, 2, 0) = pointXY(2, 0)
                                        _levelTrianglesF(ITRI, 2, 1) = pointXY(2, 1)


                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZLevel)

                                        ITRI = ITRI + 1
                                    End If

                                ' The level runs along the edge from vertex 0 to vertex 1. The
                                ' whole triangle is stored as a quad whose fourth corner repeats
                                ' vertex 2 and is colored with ZUpper, so a later level can
                                ' overwrite it through IQUAD - 1. When it is fanned into
                                ' triangles, its second half has zero area.
                                Case 4
                                    'ADD QUADRILATERAL
                                    _levelQuadsF(IQUAD, 0, 0) = pointXY(0, 0)
                                    _levelQuadsF(IQUAD, 0, 1) = pointXY(0, 1)
                                    _levelQuadsF(IQUAD, 1, 0) = pointXY(1, 0)
                                    _levelQuadsF(IQUAD, 1, 1) = pointXY(1, 1)
                                    _levelQuadsF(IQUAD, 2, 0) = pointXY(2, 0)
                                    _levelQuadsF(IQUAD, 2, 1) = pointXY(2, 1)
                                    _levelQuadsF(IQUAD, 3, 0) = pointXY(2, 0)
                                    _levelQuadsF(IQUAD, 3, 1) = pointXY(2, 1)

                                    AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZUpper)

                                    IQUAD = IQUAD + 1
                                    ' The edge becomes the stored segment. J1 = J2 = 0 is the code
                                    ' that Cases 15 to 17 test for a level that lay along an edge.
                                    X1 = pointXY(0, 0)
                                    Y1 = pointXY(0, 1)
                                    X2 = pointXY(1, 0)
                                    Y2 = pointXY(1, 1)

                                    J1 = 0
                                    J2 = 0

                                ' Same guard and result as Case 3: the whole triangle with ZLevel,
                                ' only if no piece exists yet.
                                Case 5
                                    '***** ONE TRIANGLE ONE QUADRLATERAL ****
                                    '* CHECK POSITION because multpolgon can only have 1 quad and one tri
                                    If (ITRI = 0 And IQUAD = 0 And IPOLY = 0) Then
                                        _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesF(ITRI, 1, 0) = pointXY(1, 0)
                                        _levelTrianglesF(ITRI, 1, 1) = pointXY(1, 1)
                                        _levelTrianglesF(ITRI, 2, 0) = pointXY(2, 0)
                                        _levelTrianglesF(ITRI, 2, 1) = pointXY(2, 1)


                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZLevel)
                                        ITRI = ITRI + 1
                                    End If

                                ' Like Case 4, but the level lies along the edge from vertex 1 to
                                ' vertex 2, which becomes the stored segment.
                                Case 6
                                    '**** ADD QUADRILATERAL *
                                    _levelQuadsF(IQUAD, 0, 0) = pointXY(0, 0)
                                    _levelQuadsF(IQUAD, 0, 1) = pointXY(0, 1)
                                    _levelQuadsF(IQUAD, 1, 0) = pointXY(1, 0)
                                    _levelQuadsF(IQUAD, 1, 1) = pointXY(1, 1)
                                    _levelQuadsF(IQUAD, 2, 0) = pointXY(2, 0)
                                    _levelQuadsF(IQUAD, 2, 1) = pointXY(2, 1)
                                    _levelQuadsF(IQUAD, 3, 0) = pointXY(2, 0)
                                    _levelQuadsF(IQUAD, 3, 1) = pointXY(2, 1)

                                    AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZUpper)

                                    IQUAD = IQUAD + 1
                                    X1 = pointXY(1, 0)
                                    Y1 = pointXY(1, 1)

                                    X2 = pointXY(2, 0)
                                    Y2 = pointXY(2, 1)

                                    J1 = 0
                                    J2 = 0

                                ' Same guard and result as Cases 3 and 5.
                                Case 7
                                    ' *** HAVE ONE TRIANGLE ***
                                    If (ITRI = 0 And IQUAD = 0 And IPOLY = 0) Then
                                        _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesF(ITRI, 1, 0) = pointXY(1, 0)
                                        _levelTrianglesF(ITRI, 1, 1) = pointXY(1, 1)
                                        _levelTrianglesF(ITRI, 2, 0) = pointXY(2, 0)
                                        _levelTrianglesF(ITRI, 2, 1) = pointXY(2, 1)

                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZLevel)

                                        ITRI = ITRI + 1
                                    End If

                                ' Like Case 4, but along the edge from vertex 0 to vertex 2, which
                                ' becomes the stored segment.
                                Case 8

                                    '**** ADD QUADRILATERAL *
                                    _levelQuadsF(IQUAD, 0, 0) = pointXY(0, 0)
                                    _levelQuadsF(IQUAD, 0, 1) = pointXY(0, 1)
                                    _levelQuadsF(IQUAD, 1, 0) = pointXY(1, 0)
                                    _levelQuadsF(IQUAD, 1, 1) = pointXY(1, 1)
                                    _levelQuadsF(IQUAD, 2, 0) = pointXY(2, 0)
                                    _levelQuadsF(IQUAD, 2, 1) = pointXY(2, 1)
                                    _levelQuadsF(IQUAD, 3, 0) = pointXY(2, 0)
                                    _levelQuadsF(IQUAD, 3, 1) = pointXY(2, 1)


                                    AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZUpper)

                                    IQUAD = IQUAD + 1
                                    X1 = pointXY(0, 0)
                                    Y1 = pointXY(0, 1)
                                    X2 = pointXY(2, 0)
                                    Y2 = pointXY(2, 1)
                                    J1 = 0
                                    J2 = 0

                                ' The level passes through vertex 0 and crosses the edge from
                                ' vertex 1 to vertex 2 at Q. The part holding vertex 1 is the band
                                ' colored with ZLevel. The part holding vertex 2 is the tentative
                                ' piece colored with ZUpper.
                                Case 9
                                    '*** CALCULATE INTERSECTION POINTS ON SIDES
                                    X4 = pointXY(0, 0)
                                    Y4 = pointXY(0, 1)
                                    ' Linear interpolation on edge 1-2: XQ = (B2·x1 − B1·x2)/(B2 −
                                    ' B1) is where B reaches zero. With B1 = -1, B2 = 3, x1 = 0,
                                    ' x2 = 4, it gives (0 + 4)/4 = 1, a quarter of the way from
                                    ' vertex 1. The two ends must have different B values, or DZ
                                    ' is zero.
                                    DZ = B(2) - B(1)
                                    XQ = (B(2) * pointXY(1, 0) - B(1) * pointXY(2, 0)) / DZ
                                    YQ = (B(2) * pointXY(1, 1) - B(1) * pointXY(2, 1)) / DZ

                                    ' With no quad or pentagon yet, the previous level's upper
                                    ' piece, if any, is a triangle in the last slot. Stepping ITRI
                                    ' back lets the band triangle (0, 1, Q) replace it. With ITRI
                                    ' at 0, the band simply takes slot 0.
                                    If (IQUAD = 0 And IPOLY = 0) Then
                                        'ADD NEW TRIANGLE
                                        If (ITRI > 0) Then

                                            ' *** HAVE ADDED TRIANGLE ***
                                            ITRI = ITRI - 1

                                        Else
                                            ' *** CREATE NEW TRIANGLE ***
                                        End If
                                        _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesF(ITRI, 1, 0) = pointXY(1, 0)
                                        _levelTrianglesF(ITRI, 1, 1) = pointXY(1, 1)
                                        _levelTrianglesF(ITRI, 2, 0) = XQ
                                        _levelTrianglesF(ITRI, 2, 1) = YQ

                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZLevel)

                                        ITRI = ITRI + 1

                                    Else
                                        ' *** HAVE AN ADDED POLYGON, QUADRILATERAL, OR TRIANGLE ***
                                        IQUAD = IQUAD - 1

                                        ' Otherwise the last quad is treated as the previous
                                        ' level's upper piece. It is rewritten as the band between
                                        ' the old segment X1-X2 and the new one, closed by vertex
                                        ' 0. The corners follow the order in which the previous
                                        ' case stored X1 and X2.
                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = X2
                                        _levelQuadsF(IQUAD, 1, 1) = Y2
                                        _levelQuadsF(IQUAD, 2, 0) = XQ
                                        _levelQuadsF(IQUAD, 2, 1) = YQ
                                        _levelQuadsF(IQUAD, 3, 0) = pointXY(0, 0)
                                        _levelQuadsF(IQUAD, 3, 1) = pointXY(0, 1)

                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)

                                        IQUAD = IQUAD + 1

                                    End If

                                    'ADD NEW TRIANGLE for  AND STORE CURRENT END POINT AS INITIAL POINT
                                    _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                                    ' The tentative upper piece (0, Q, 2) goes into a new triangle
                                    ' slot and keeps ZUpper unless a later level overwrites it.
                                    _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                                    _levelTrianglesF(ITRI, 1, 0) = XQ
                                    _levelTrianglesF(ITRI, 1, 1) = YQ
                                    _levelTrianglesF(ITRI, 2, 0) = pointXY(2, 0)
                                    _levelTrianglesF(ITRI, 2, 1) = pointXY(2, 1)

                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZUpper)

                                    ITRI = ITRI + 1

                                    ' The new segment runs from vertex 0 to Q. Codes 13 and 23 are
                                    ' the ones Case 15 joins to with its matching quad branch.
                                    X1 = X4
                                    Y1 = Y4
                                    X2 = XQ
                                    Y2 = YQ
                                    J1 = 13
                                    J2 = 23

                                ' Same crossing as Case 9 with the sides swapped: (0, Q, 2) is the
                                ' band with ZLevel, and (0, 1, Q) is the upper piece with ZUpper.
                                ' The stored codes are therefore 12 and 32, which Case 16
                                ' continues from.
                                Case 10
                                    X4 = pointXY(0, 0)
                                    Y4 = pointXY(0, 1)
                                    DZ = B(2) - B(1)
                                    XQ = (B(2) * pointXY(1, 0) - B(1) * pointXY(2, 0)) / DZ
                                    YQ = (B(2) * pointXY(1, 1) - B(1) * pointXY(2, 1)) / DZ

                                    If (IQUAD = 0 And IPOLY = 0) Then

                                        If (ITRI > 0) Then
                                            ITRI = ITRI - 1
                                        Else
                                        End If

                                        _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesF(ITRI, 1, 0) = XQ
                                        _levelTrianglesF(ITRI, 1, 1) = YQ
                                        _levelTrianglesF(ITRI, 2, 0) = pointXY(2, 0)
                                        _levelTrianglesF(ITRI, 2, 1) = pointXY(2, 1)

                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZLevel)

                                        ITRI = ITRI + 1
                                    Else
                                        IQUAD = IQUAD - 1


                                        ' Band quad ordered X1, vertex 0, Q, X2. Quads are fanned
                                        ' from their first corner at output, so the corners must
                                        ' stay in ring order.
                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = pointXY(0, 0)
                                        _levelQuadsF(IQUAD, 1, 1) = pointXY(0, 1)
                                        _levelQuadsF(IQUAD, 2, 0) = XQ
                                        _levelQuadsF(IQUAD, 2, 1) = YQ
                                        _levelQuadsF(IQUAD, 3, 0) = X2
                                        _levelQuadsF(IQUAD, 3, 1) = Y2


                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)

                                        IQUAD = IQUAD + 1

                                    End If

                                    _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                                    _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                                    _levelTrianglesF(ITRI, 1, 0) = pointXY(1, 0)
                                    _levelTrianglesF(ITRI, 1, 1) = pointXY(1, 1)
                                    _levelTrianglesF(ITRI, 2, 0) = XQ
                                    _levelTrianglesF(ITRI, 2, 1) = YQ

                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZUpper)


                                    ITRI = ITRI + 1
                                    X1 = X4
                                    Y1 = Y4
                                    X2 = XQ
                                    Y2 = YQ
                                    J1 = 12
                                    J2 = 32

                                ' The level passes through vertex 1 and crosses the edge from
                                ' vertex 0 to vertex 2 at Q. (0, 1, Q) is the band with ZLevel and
                                ' (1, 2, Q) is the upper piece with ZUpper. Codes 13 and 23 again
                                ' lead into Case 15.
                                Case 11
                                    X4 = pointXY(1, 0)
                                    Y4 = pointXY(1, 1)
                                    ' Same interpolation on edge 0-2. With B0 = 2, B2 = -2, x0 =
                                    ' 0, x2 = 8: DZ = 4 and XQ = (16 − 0)/4 = 4, the midpoint, as
                                    ' the equal and opposite B values imply.
                                    DZ = B(0) - B(2)
                                    XQ = (B(0) * pointXY(2, 0) - B(2) * pointXY(0, 0)) / DZ
                                    YQ = (B(0) * pointXY(2, 1) - B(2) * pointXY(0, 1)) / DZ
                                    If (IQUAD = 0 And IPOLY = 0) Then

                                        If (ITRI > 0) Then
                                            ITRI = ITRI - 1
                                        Else
                                        End If

                                        _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesF(ITRI, 1, 0) = pointXY(1, 0)
                                        _levelTrianglesF(ITRI, 1, 1) = pointXY(1, 1)
                                        _levelTrianglesF(ITRI, 2, 0) = XQ
                                        _levelTrianglesF(ITRI, 2, 1) = YQ

                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZLevel)

                                        ITRI = ITRI + 1

                                    Else
                                        IQUAD = IQUAD - 1
                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = pointXY(1, 0)
                                        _levelQuadsF(IQUAD, 1, 1) = pointXY(1, 1)
                                        _levelQuadsF(IQUAD, 2, 0) = XQ
                                        _levelQuadsF(IQUAD, 2, 1) = YQ
                                        _levelQuadsF(IQUAD, 3, 0) = X2
                                        _levelQuadsF(IQUAD, 3, 1) = Y2

                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)
                                        IQUAD = IQUAD + 1

                                    End If
                                    _levelTrianglesF(ITRI, 0, 0) = pointXY(1, 0)
                                    _levelTrianglesF(ITRI, 0, 1) = pointXY(1, 1)
                                    _levelTrianglesF(ITRI, 1, 0) = pointXY(2, 0)
                                    _levelTrianglesF(ITRI, 1, 1) = pointXY(2, 1)
                                    _levelTrianglesF(ITRI, 2, 0) = XQ
                                    _levelTrianglesF(ITRI, 2, 1) = YQ

                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZUpper)


                                    ITRI = ITRI + 1
                                    X1 = XQ
                                    Y1 = YQ
                                    X2 = X4
                                    Y2 = Y4
                                    J1 = 13
                                    J2 = 23

                                ' Mirror of Case 11: (1, 2, Q) is the band with ZLevel and (1, Q,
                                ' 0) is the upper piece holding vertex 0. Codes 21 and 31 lead
                                ' into Case 17.
                                Case 12
                                    X4 = pointXY(1, 0)
                                    Y4 = pointXY(1, 1)
                                    DZ = B(0) - B(2)
                                    XQ = (B(0) * pointXY(2, 0) - B(2) * pointXY(0, 0)) / DZ
                                    YQ = (B(0) * pointXY(2, 1) - B(2) * pointXY(0, 1)) / DZ
                                    If (IQUAD = 0 And IPOLY = 0) Then
                                        If (ITRI > 0) Then
                                            ITRI = ITRI - 1
                                        Else
                                        End If

                                        _levelTrianglesF(ITRI, 0, 0) = pointXY(1, 0)
                                        _levelTrianglesF(ITRI, 0, 1) = pointXY(1, 1)
                                        _levelTrianglesF(ITRI, 1, 0) = pointXY(2, 0)
                                        _levelTrianglesF(ITRI, 1, 1) = pointXY(2, 1)
                                        _levelTrianglesF(ITRI, 2, 0) = XQ
                                        _levelTrianglesF(ITRI, 2, 1) = YQ

                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZLevel)
                                        ITRI = ITRI + 1

                                    Else
                                        IQUAD = IQUAD - 1
                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = XQ
                                        _levelQuadsF(IQUAD, 1, 1) = YQ
                                        _levelQuadsF(IQUAD, 2, 0) = pointXY(1, 0)
                                        _levelQuadsF(IQUAD, 2, 1) = pointXY(1, 1)
                                        _levelQuadsF(IQUAD, 3, 0) = X2
                                        _levelQuadsF(IQUAD, 3, 1) = Y2

                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)

                                        IQUAD = IQUAD + 1

                                    End If

                                    _levelTrianglesF(ITRI, 0, 0) = pointXY(1, 0)
                                    _levelTrianglesF(ITRI, 0, 1) = pointXY(1, 1)
                                    _levelTrianglesF(ITRI, 1, 0) = XQ
                                    _levelTrianglesF(ITRI, 1, 1) = YQ
                                    _levelTrianglesF(ITRI, 2, 0) = pointXY(0, 0)
                                    _levelTrianglesF(ITRI, 2, 1) = pointXY(0, 1)

                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZUpper)

                                    ITRI = ITRI + 1
                                    X1 = X4
                                    Y1 = Y4
                                    X2 = XQ
                                    Y2 = YQ
                                    J1 = 21
                                    J2 = 31

                                ' The level passes through vertex 2 and crosses edge 0-1 at Q,
                                ' interpolated from B0 and B1. (0, Q, 2) is the band, and (1, 2,
                                ' Q) is the upper piece, so vertex 1 is on the upper side. Codes
                                ' 12 and 32 feed Case 16.
                                Case 13
                                    X4 = pointXY(2, 0)
                                    Y4 = pointXY(2, 1)
                                    DZ = B(1) - B(0)
                                    XQ = (B(1) * pointXY(0, 0) - B(0) * pointXY(1, 0)) / DZ
                                    YQ = (B(1) * pointXY(0, 1) - B(0) * pointXY(1, 1)) / DZ
                                    If (IQUAD = 0 And IPOLY = 0) Then
                                        If (ITRI > 0) Then
                                            ITRI = ITRI - 1
                                        Else
                                        End If

                                        _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesF(ITRI, 1, 0) = XQ
                                        _levelTrianglesF(ITRI, 1, 1) = YQ
                                        _levelTrianglesF(ITRI, 2, 0) = pointXY(2, 0)
                                        _levelTrianglesF(ITRI, 2, 1) = pointXY(2, 1)

                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZLevel)

                                        ITRI = ITRI + 1

                                    Else

                                        IQUAD = IQUAD - 1

                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = XQ
                                        _levelQuadsF(IQUAD, 1, 1) = YQ
                                        _levelQuadsF(IQUAD, 2, 0) = pointXY(2, 0)
                                        _levelQuadsF(IQUAD, 2, 1) = pointXY(2, 1)
                                        _levelQuadsF(IQUAD, 3, 0) = X2
                                        _levelQuadsF(IQUAD, 3, 1) = Y2


                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)

                                        IQUAD = IQUAD + 1

                                    End If

                                    _levelTrianglesF(ITRI, 0, 0) = pointXY(1, 0)
                                    _levelTrianglesF(ITRI, 0, 1) = pointXY(1, 1)
                                    _levelTrianglesF(ITRI, 1, 0) = pointXY(2, 0)
                                    _levelTrianglesF(ITRI, 1, 1) = pointXY(2, 1)
                                    _levelTrianglesF(ITRI, 2, 0) = XQ
                                    _levelTrianglesF(ITRI, 2, 1) = YQ

                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZUpper)


                                    ITRI = ITRI + 1
                                    X1 = XQ
                                    Y1 = YQ
                                    X2 = X4
                                    Y2 = Y4
                                    J1 = 12
                                    J2 = 32

                                ' Mirror of Case 13: (1, 2, Q) is the band and (2, 0, Q) is the
                                ' upper piece holding vertex 0. Codes 21 and 31 feed Case 17.
                                Case 14
                                    X4 = pointXY(2, 0)
                                    Y4 = pointXY(2, 1)
                                    DZ = B(1) - B(0)
                                    XQ = (B(1) * pointXY(0, 0) - B(0) * pointXY(1, 0)) / DZ
                                    YQ = (B(1) * pointXY(0, 1) - B(0) * pointXY(1, 1)) / DZ
                                    If (IQUAD = 0 And IPOLY = 0) Then
                                        If (ITRI > 0) Then
                                            ITRI = ITRI - 1
                                        Else
                                        End If

                                        _levelTrianglesF(ITRI, 0, 0) = pointXY(1, 0)
                                        _levelTrianglesF(ITRI, 0, 1) = pointXY(1, 1)
                                        _levelTrianglesF(ITRI, 1, 0) = pointXY(2, 0)
                                        _levelTrianglesF(ITRI, 1, 1) = pointXY(2, 1)
                                        _levelTrianglesF(ITRI, 2, 0) = XQ
                                        _levelTrianglesF(ITRI, 2, 1) = YQ

                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZLevel)

                                        ITRI = ITRI + 1

                                    Else

                                        IQUAD = IQUAD - 1

                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = X2
                                        _levelQuadsF(IQUAD, 1, 1) = Y2
                                        _levelQuadsF(IQUAD, 2, 0) = pointXY(2, 0)
                                        _levelQuadsF(IQUAD, 2, 1) = pointXY(2, 1)
                                        _levelQuadsF(IQUAD, 3, 0) = XQ
                                        _levelQuadsF(IQUAD, 3, 1) = YQ

                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)

                                        IQUAD = IQUAD + 1

                                    End If

                                    _levelTrianglesF(ITRI, 0, 0) = pointXY(2, 0)
                                    _levelTrianglesF(ITRI, 0, 1) = pointXY(2, 1)
                                    _levelTrianglesF(ITRI, 1, 0) = pointXY(0, 0)
                                    _levelTrianglesF(ITRI, 1, 1) = pointXY(0, 1)
                                    _levelTrianglesF(ITRI, 2, 0) = XQ
                                    _levelTrianglesF(ITRI, 2, 1) = YQ

                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZUpper)


                                    ITRI = ITRI + 1
                                    X1 = XQ
                                    Y1 = YQ
                                    X2 = X4
                                    Y2 = Y4
                                    J1 = 21
                                    J2 = 31

                                ' Two crossings, X4 on edge 0-2 and Q on edge 1-2, so only vertex
                                ' 2 is on the upper side. The band below is bounded by the new
                                ' segment X4-Q and, when an earlier level split the triangle, by
                                ' that level's segment X1-X2. The tentative upper piece is the
                                ' triangle (2, X4, Q).
                                Case 15
                                    DZ = B(0) - B(2)
                                    X4 = (B(0) * pointXY(2, 0) - B(2) * pointXY(0, 0)) / DZ
                                    Y4 = (B(0) * pointXY(2, 1) - B(2) * pointXY(0, 1)) / DZ
                                    DZ = B(2) - B(1)
                                    XQ = (B(2) * pointXY(1, 0) - B(1) * pointXY(2, 0)) / DZ
                                    YQ = (B(2) * pointXY(1, 1) - B(1) * pointXY(2, 1)) / DZ
                                    ' First split of this triangle: the band is the quad (0, 1, Q,
                                    ' X4) in a new slot. Only when exactly one triangle is stored
                                    ' is ITRI set back to 0, so the upper triangle below takes
                                    ' that triangle's slot.
                                    If (IQUAD = 0 And IPOLY = 0) Then
                                        If (ITRI = 1) Then
                                            ITRI = ITRI - 1
                                        Else
                                        End If

                                        _levelQuadsF(IQUAD, 0, 0) = pointXY(0, 0)
                                        _levelQuadsF(IQUAD, 0, 1) = pointXY(0, 1)
                                        _levelQuadsF(IQUAD, 1, 0) = pointXY(1, 0)
                                        _levelQuadsF(IQUAD, 1, 1) = pointXY(1, 1)
                                        _levelQuadsF(IQUAD, 2, 0) = XQ
                                        _levelQuadsF(IQUAD, 2, 1) = YQ
                                        _levelQuadsF(IQUAD, 3, 0) = X4
                                        _levelQuadsF(IQUAD, 3, 1) = Y4

                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)

                                        IQUAD = IQUAD + 1

                                    ElseIf (J1 = 13 And J2 = 23) Then
                                        ' Codes 13/23 come from Cases 9, 11 or 15, whose upper
                                        ' piece was a triangle at vertex 2. The band is the quad
                                        ' X1, X2, Q, X4 in a new slot, and ITRI steps back so the
                                        ' new upper triangle overwrites the old one.
                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = X2
                                        _levelQuadsF(IQUAD, 1, 1) = Y2
                                        _levelQuadsF(IQUAD, 2, 0) = XQ
                                        _levelQuadsF(IQUAD, 2, 1) = YQ
                                        _levelQuadsF(IQUAD, 3, 0) = X4
                                        _levelQuadsF(IQUAD, 3, 1) = Y4
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)

                                        If (ITRI > 0) Then
                                            ITRI = ITRI - 1
                                        Else
                                        End If

                                        IQUAD = IQUAD + 1
                                    ElseIf (J1 = 12 And J2 = 13) Then
                                        ' Codes 12/13 come from Case 18, whose upper piece was the
                                        ' quad (1, 2, Q, X4). The band now wraps vertex 1 and
                                        ' needs five corners. If level 10 is split by Case 18 and
                                        ' level 20 by this case, the call ends with two triangles
                                        ' and one pentagon, five fill triangles in all.
                                        _levelPolysF(IPOLY, 0, 0) = X1
                                        _levelPolysF(IPOLY, 0, 1) = Y1
                                        _levelPolysF(IPOLY, 1, 0) = pointXY(1, 0)
                                        _levelPolysF(IPOLY, 1, 1) = pointXY(1, 1)
                                        _levelPolysF(IPOLY, 2, 0) = XQ
                                        _levelPolysF(IPOLY, 2, 1) = YQ
                                        _levelPolysF(IPOLY, 3, 0) = X4
                                        _levelPolysF(IPOLY, 3, 1) = Y4
                                        _levelPolysF(IPOLY, 4, 0) = X2
                                        _levelPolysF(IPOLY, 4, 1) = Y2

                                        AddContourFloodColor(settings, regionColor, _levelPolysF, IPOLY, 5, ZLevel)


                                        ' The pentagon replaces Case 18's upper quad: IQUAD drops
                                        ' by one after the write, so that quad leaves the output.
                                        IQUAD = IQUAD - 1
                                        IPOLY = IPOLY + 1
                                    ElseIf (J1 = 21 And J2 = 23) Then
                                        ' Codes 21/23 come from Case 19, whose upper quad held
                                        ' vertices 2 and 0. With vertex 0 now below, the band is
                                        ' the pentagon X1, X2, Q, X4, vertex 0, and it replaces
                                        ' that quad the same way.
                                        _levelPolysF(IPOLY, 0, 0) = X1
                                        _levelPolysF(IPOLY, 0, 1) = Y1
                                        _levelPolysF(IPOLY, 1, 0) = X2
                                        _levelPolysF(IPOLY, 1, 1) = Y2
                                        _levelPolysF(IPOLY, 2, 0) = XQ
                                        _levelPolysF(IPOLY, 2, 1) = YQ
                                        _levelPolysF(IPOLY, 3, 0) = X4
                                        _levelPolysF(IPOLY, 3, 1) = Y4
                                        _levelPolysF(IPOLY, 4, 0) = pointXY(0, 0)
                                        _levelPolysF(IPOLY, 4, 1) = pointXY(0, 1)

                                        AddContourFloodColor(settings, regionColor, _levelPolysF, IPOLY, 5, ZLevel)

                                        IQUAD = IQUAD - 1
                                        IPOLY = IPOLY + 1
                                    ElseIf (J1 = 0 And J2 = 0) Then
                                        'ADD THE ADDED QUADRILATERAL TO THE LIST
                                        IQUAD = IQUAD - 1


                                        ' Codes 0/0: the previous level lay along an edge and left
                                        ' a whole-triangle quad, which is rewritten in its own
                                        ' slot as the band X1, X2, Q, X4.
                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = X2
                                        _levelQuadsF(IQUAD, 1, 1) = Y2
                                        _levelQuadsF(IQUAD, 2, 0) = XQ
                                        _levelQuadsF(IQUAD, 2, 1) = YQ
                                        _levelQuadsF(IQUAD, 3, 0) = X4
                                        _levelQuadsF(IQUAD, 3, 1) = Y4
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)

                                        IQUAD = IQUAD + 1


                                    End If
                                    ' Tentative upper triangle (2, X4, Q) with ZUpper in the next
                                    ' triangle slot. X4-Q then becomes the stored segment with
                                    ' codes 13/23, so the next level can chain from it again.
                                    _levelTrianglesF(ITRI, 0, 0) = pointXY(2, 0)
                                    _levelTrianglesF(ITRI, 0, 1) = pointXY(2, 1)
                                    _levelTrianglesF(ITRI, 1, 0) = X4
                                    _levelTrianglesF(ITRI, 1, 1) = Y4
                                    _levelTrianglesF(ITRI, 2, 0) = XQ
                                    _levelTrianglesF(ITRI, 2, 1) = YQ

                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZUpper)


                                    ITRI = ITRI + 1
                                    X1 = X4
                                    Y1 = Y4
                                    X2 = XQ
                                    Y2 = YQ
                                    J1 = 13
                                    J2 = 23

                                ' Crossings X4 on edge 0-1 and Q on edge 1-2, so vertex 1 alone is
                                ' on the upper side. The band follows the same branches as Case
                                ' 15, and the upper piece is (1, Q, X4).
                                Case 16 'DOING 3 SIDES
                                    DZ = B(1) - B(0)
                                    X4 = (B(1) * pointXY(0, 0) - B(0) * pointXY(1, 0)) / DZ
                                    Y4 = (B(1) * pointXY(0, 1) - B(0) * pointXY(1, 1)) / DZ
                                    DZ = B(2) - B(1)
                                    XQ = (B(2) * pointXY(1, 0) - B(1) * pointXY(2, 0)) / DZ
                                    YQ = (B(2) * pointXY(1, 1) - B(1) * pointXY(2, 1)) / DZ
                                    If (IQUAD = 0 And IPOLY = 0) Then
                                        If (ITRI = 1) Then
                                            ITRI = ITRI - 1
                                        Else
                                        End If
                                        ' First split: band quad (2, 0, X4, Q). As in Case 15, a
                                        ' single earlier triangle is dropped by resetting ITRI.
                                        _levelQuadsF(IQUAD, 0, 0) = pointXY(2, 0)
                                        _levelQuadsF(IQUAD, 0, 1) = pointXY(2, 1)
                                        _levelQuadsF(IQUAD, 1, 0) = pointXY(0, 0)
                                        _levelQuadsF(IQUAD, 1, 1) = pointXY(0, 1)
                                        _levelQuadsF(IQUAD, 2, 0) = X4
                                        _levelQuadsF(IQUAD, 2, 1) = Y4
                                        _levelQuadsF(IQUAD, 3, 0) = XQ
                                        _levelQuadsF(IQUAD, 3, 1) = YQ

                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)


                                        IQUAD = IQUAD + 1

                                    ElseIf (J1 = 12 And J2 = 32) Then
                                        ' Codes 12/32 come from Cases 10, 13 or 16, whose upper
                                        ' piece was a triangle at vertex 1. The band is the quad
                                        ' X1, X4, Q, X2, and ITRI steps back for the new upper
                                        ' triangle.
                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = X4
                                        _levelQuadsF(IQUAD, 1, 1) = Y4
                                        _levelQuadsF(IQUAD, 2, 0) = XQ
                                        _levelQuadsF(IQUAD, 2, 1) = YQ
                                        _levelQuadsF(IQUAD, 3, 0) = X2
                                        _levelQuadsF(IQUAD, 3, 1) = Y2

                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)

                                        If (ITRI > 0) Then
                                            ITRI = ITRI - 1
                                        Else
                                        End If
                                        IQUAD = IQUAD + 1
                                    ElseIf (J1 = 12 And J2 = 13) Then
                                        ' After Case 18 (codes 12/13), the band wraps vertex 2 as
                                        ' the pentagon X1, X4, Q, vertex 2, X2, replacing the
                                        ' upper quad.
                                        _levelPolysF(IPOLY, 0, 0) = X1
                                        _levelPolysF(IPOLY, 0, 1) = Y1
                                        _levelPolysF(IPOLY, 1, 0) = X4
                                        _levelPolysF(IPOLY, 1, 1) = Y4
                                        _levelPolysF(IPOLY, 2, 0) = XQ
                                        _levelPolysF(IPOLY, 2, 1) = YQ
                                        _levelPolysF(IPOLY, 3, 0) = pointXY(2, 0)
                                        _levelPolysF(IPOLY, 3, 1) = pointXY(2, 1)
                                        _levelPolysF(IPOLY, 4, 0) = X2
                                        _levelPolysF(IPOLY, 4, 1) = Y2

                                        AddContourFloodColor(settings, regionColor, _levelPolysF, IPOLY, 5, ZLevel)

                                        IQUAD = IQUAD - 1
                                        IPOLY = IPOLY + 1
                                    ElseIf (J1 = 31 And J2 = 32) Then
                                        ' After Case 20 (codes 31/32), the band wraps vertex 0 as
                                        ' the pentagon X1, vertex 0, X4, Q, X2, replacing the
                                        ' upper quad.
                                        _levelPolysF(IPOLY, 0, 0) = X1
                                        _levelPolysF(IPOLY, 0, 1) = Y1
                                        _levelPolysF(IPOLY, 1, 0) = pointXY(0, 0)
                                        _levelPolysF(IPOLY, 1, 1) = pointXY(0, 1)
                                        _levelPolysF(IPOLY, 2, 0) = X4
                                        _levelPolysF(IPOLY, 2, 1) = Y4
                                        _levelPolysF(IPOLY, 3, 0) = XQ
                                        _levelPolysF(IPOLY, 3, 1) = YQ
                                        _levelPolysF(IPOLY, 4, 0) = X2
                                        _levelPolysF(IPOLY, 4, 1) = Y2

                                        AddContourFloodColor(settings, regionColor, _levelPolysF, IPOLY, 5, ZLevel)

                                        IQUAD = IQUAD - 1
                                        IPOLY = IPOLY + 1
                                    ElseIf (J1 = 0 And J2 = 0) Then
                                        'ADD THE ADDED QUADRILATERAL TO THE LIST
                                        IQUAD = IQUAD - 1

                                        ' After an edge level (codes 0/0), the whole-triangle quad
                                        ' is rewritten in place as the band X1, X4, Q, X2.
                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = X4
                                        _levelQuadsF(IQUAD, 1, 1) = Y4
                                        _levelQuadsF(IQUAD, 2, 0) = XQ
                                        _levelQuadsF(IQUAD, 2, 1) = YQ
                                        _levelQuadsF(IQUAD, 3, 0) = X2
                                        _levelQuadsF(IQUAD, 3, 1) = Y2

                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)
                                        IQUAD = IQUAD + 1


                                    End If

                                    ' Upper triangle (1, Q, X4) with ZUpper. Codes 12/32 let a
                                    ' later Case 16 continue as a quad band.
                                    _levelTrianglesF(ITRI, 0, 0) = pointXY(1, 0)
                                    _levelTrianglesF(ITRI, 0, 1) = pointXY(1, 1)
                                    _levelTrianglesF(ITRI, 1, 0) = XQ
                                    _levelTrianglesF(ITRI, 1, 1) = YQ
                                    _levelTrianglesF(ITRI, 2, 0) = X4
                                    _levelTrianglesF(ITRI, 2, 1) = Y4

                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZUpper)

                                    ITRI = ITRI + 1
                                    X1 = X4
                                    Y1 = Y4
                                    X2 = XQ
                                    Y2 = YQ
                                    J1 = 12
                                    J2 = 32

                                ' Crossings X4 on edge 0-1 and Q on edge 0-2, so vertex 0 alone is
                                ' on the upper side. On a first split the band is (1, 2, Q, X4),
                                ' and the upper piece is (0, X4, Q) with codes 21/31.
                                Case 17
                                    DZ = B(1) - B(0)
                                    X4 = (B(1) * pointXY(0, 0) - B(0) * pointXY(1, 0)) / DZ
                                    Y4 = (B(1) * pointXY(0, 1) - B(0) * pointXY(1, 1)) / DZ
                                    DZ = B(0) - B(2)
                                    XQ = (B(0) * pointXY(2, 0) - B(2) * pointXY(0, 0)) / DZ
                                    YQ = (B(0) * pointXY(2, 1) - B(2) * pointXY(0, 1)) / DZ
                                    If (IQUAD = 0 And IPOLY = 0) Then
                                        If (ITRI = 1) Then
                                            ITRI = ITRI - 1
                                        Else
                                        End If
                                        _levelQuadsF(IQUAD, 0, 0) = pointXY(1, 0)
                                        _levelQuadsF(IQUAD, 0, 1) = pointXY(1, 1)
                                        _levelQuadsF(IQUAD, 1, 0) = pointXY(2, 0)
                                        _levelQuadsF(IQUAD, 1, 1) = pointXY(2, 1)
                                        _levelQuadsF(IQUAD, 2, 0) = XQ
                                        _levelQuadsF(IQUAD, 2, 1) = YQ
                                        _levelQuadsF(IQUAD, 3, 0) = X4
                                        _levelQuadsF(IQUAD, 3, 1) = Y4
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)
                                        IQUAD = IQUAD + 1

                                    ElseIf (J1 = 21 And J2 = 31) Then
                                        ' Codes 21/31 come from Cases 12, 14 or 17, whose upper
                                        ' piece was a triangle at vertex 0. The band is a quad in
                                        ' a new slot, and the old upper triangle is overwritten.
                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = X2
                                        _levelQuadsF(IQUAD, 1, 1) = Y2
                                        _levelQuadsF(IQUAD, 2, 0) = XQ
                                        _levelQuadsF(IQUAD, 2, 1) = YQ
                                        _levelQuadsF(IQUAD, 3, 0) = X4
                                        _levelQuadsF(IQUAD, 3, 1) = Y4
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)
                                        If (ITRI > 0) Then
                                            ITRI = ITRI - 1
                                        Else
                                        End If

                                        IQUAD = IQUAD + 1
                                    ElseIf (J1 = 31 And J2 = 32) Then
                                        ' After Case 20 (codes 31/32), the band wraps vertex 1 as
                                        ' X1, Q, X4, vertex 1, X2, replacing the upper quad.
                                        _levelPolysF(IPOLY, 0, 0) = X1
                                        _levelPolysF(IPOLY, 0, 1) = Y1
                                        _levelPolysF(IPOLY, 1, 0) = XQ
                                        _levelPolysF(IPOLY, 1, 1) = YQ
                                        _levelPolysF(IPOLY, 2, 0) = X4
                                        _levelPolysF(IPOLY, 2, 1) = Y4
                                        _levelPolysF(IPOLY, 3, 0) = pointXY(1, 0)
                                        _levelPolysF(IPOLY, 3, 1) = pointXY(1, 1)
                                        _levelPolysF(IPOLY, 4, 0) = X2
                                        _levelPolysF(IPOLY, 4, 1) = Y2

                                        AddContourFloodColor(settings, regionColor, _levelPolysF, IPOLY, 5, ZLevel)
                                        IQUAD = IQUAD - 1
                                        IPOLY = IPOLY + 1
                                    ElseIf (J1 = 21 And J2 = 23) Then
                                        ' After Case 19 (codes 21/23), the band wraps vertex 2 as
                                        ' X1, X2, vertex 2, Q, X4, replacing the upper quad.
                                        _levelPolysF(IPOLY, 0, 0) = X1
                                        _levelPolysF(IPOLY, 0, 1) = Y1
                                        _levelPolysF(IPOLY, 1, 0) = X2
                                        _levelPolysF(IPOLY, 1, 1) = Y2
                                        _levelPolysF(IPOLY, 2, 0) = pointXY(2, 0)
                                        _levelPolysF(IPOLY, 2, 1) = pointXY(2, 1)
                                        _levelPolysF(IPOLY, 3, 0) = XQ
                                        _levelPolysF(IPOLY, 3, 1) = YQ
                                        _levelPolysF(IPOLY, 4, 0) = X4
                                        _levelPolysF(IPOLY, 4, 1) = Y4

                                        AddContourFloodColor(settings, regionColor, _levelPolysF, IPOLY, 5, ZLevel)
                                        IQUAD = IQUAD - 1
                                        IPOLY = IPOLY + 1
                                    ElseIf (J1 = 0 And J2 = 0) Then
                                        'ADD THE ADDED QUADRILATERAL TO THE LIST
                                        IQUAD = IQUAD - 1
                                        ' After an edge level (codes 0/0), the whole-triangle quad
                                        ' is rewritten in place as the band X1, X2, Q, X4.
                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = X2
                                        _levelQuadsF(IQUAD, 1, 1) = Y2
                                        _levelQuadsF(IQUAD, 2, 0) = XQ
                                        _levelQuadsF(IQUAD, 2, 1) = YQ
                                        _levelQuadsF(IQUAD, 3, 0) = X4
                                        _levelQuadsF(IQUAD, 3, 1) = Y4

                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)
                                        IQUAD = IQUAD + 1


                                    End If
                                    _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                                    _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                                    _levelTrianglesF(ITRI, 1, 0) = X4
                                    _levelTrianglesF(ITRI, 1, 1) = Y4
                                    _levelTrianglesF(ITRI, 2, 0) = XQ
                                    _levelTrianglesF(ITRI, 2, 1) = YQ

                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZUpper)

                                    ITRI = ITRI + 1
                                    X1 = X4
                                    Y1 = Y4
                                    X2 = XQ
                                    Y2 = YQ
                                    J1 = 21
                                    J2 = 31

                                ' Crossings X4 on edge 0-1 and Q on edge 0-2, with vertex 0 alone
                                ' below. The band is the triangle (0, X4, Q), and the tentative
                                ' upper piece is the quad (1, 2, Q, X4). Its codes 12/13 are the
                                ' ones Cases 15 and 16 turn into a pentagon.
                                Case 18
                                    DZ = B(1) - B(0)
                                    X4 = (B(1) * pointXY(0, 0) - B(0) * pointXY(1, 0)) / DZ
                                    Y4 = (B(1) * pointXY(0, 1) - B(0) * pointXY(1, 1)) / DZ
                                    DZ = B(0) - B(2)
                                    XQ = (B(0) * pointXY(2, 0) - B(2) * pointXY(0, 0)) / DZ
                                    YQ = (B(0) * pointXY(2, 1) - B(2) * pointXY(0, 1)) / DZ
                                    ' First split: the band triangle overwrites a single earlier
                                    ' triangle when ITRI is above zero, or takes slot 0 otherwise.
                                    If (IQUAD = 0 And IPOLY = 0) Then
                                        If (ITRI > 0) Then
                                            ITRI = ITRI - 1
                                        Else
                                        End If


                                        _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                                        _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                                        _levelTrianglesF(ITRI, 1, 0) = X4
                                        _levelTrianglesF(ITRI, 1, 1) = Y4
                                        _levelTrianglesF(ITRI, 2, 0) = XQ
                                        _levelTrianglesF(ITRI, 2, 1) = YQ

                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZLevel)

                                        ITRI = ITRI + 1
                                    Else
                                        ' Otherwise the last quad is rewritten as the band X1, X4,
                                        ' Q, X2 between the old and new segments.
                                        IQUAD = IQUAD - 1
                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = X4
                                        _levelQuadsF(IQUAD, 1, 1) = Y4
                                        _levelQuadsF(IQUAD, 2, 0) = XQ
                                        _levelQuadsF(IQUAD, 2, 1) = YQ
                                        _levelQuadsF(IQUAD, 3, 0) = X2
                                        _levelQuadsF(IQUAD, 3, 1) = Y2
                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)

                                        IQUAD = IQUAD + 1

                                    End If
                                    ' The upper quad is always appended, so IQUAD is at least 1
                                    ' afterwards. The next split therefore takes its quad or
                                    ' pentagon branch.
                                    _levelQuadsF(IQUAD, 0, 0) = pointXY(1, 0)
                                    _levelQuadsF(IQUAD, 0, 1) = pointXY(1, 1)
                                    _levelQuadsF(IQUAD, 1, 0) = pointXY(2, 0)
                                    _levelQuadsF(IQUAD, 1, 1) = pointXY(2, 1)
                                    _levelQuadsF(IQUAD, 2, 0) = XQ
                                    _levelQuadsF(IQUAD, 2, 1) = YQ
                                    _levelQuadsF(IQUAD, 3, 0) = X4
                                    _levelQuadsF(IQUAD, 3, 1) = Y4


                                    AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZUpper)
                                    IQUAD = IQUAD + 1
                                    X1 = X4
                                    Y1 = Y4
                                    X2 = XQ
                                    Y2 = YQ
                                    J1 = 12
                                    J2 = 13

                                ' Crossings X4 on edge 0-1 and Q on edge 1-2, with vertex 1 alone
                                ' below. The band is the triangle (1, Q, X4), or the quad X1, X2,
                                ' Q, X4 after an earlier split. The upper quad is (2, 0, X4, Q),
                                ' and the codes are 21/23.
                                Case 19
                                    DZ = B(1) - B(0)
                                    X4 = (B(1) * pointXY(0, 0) - B(0) * pointXY(1, 0)) / DZ
                                    Y4 = (B(1) * pointXY(0, 1) - B(0) * pointXY(1, 1)) / DZ
                                    DZ = B(2) - B(1)
                                    XQ = (B(2) * pointXY(1, 0) - B(1) * pointXY(2, 0)) / DZ
                                    YQ = (B(2) * pointXY(1, 1) - B(1) * pointXY(2, 1)) / DZ

                                    If (IQUAD = 0 And IPOLY = 0) Then
                                        If (ITRI > 0) Then
                                            ITRI = ITRI - 1
                                        Else
                                        End If


                                        _levelTrianglesF(ITRI, 0, 0) = pointXY(1, 0)
                                        _levelTrianglesF(ITRI, 0, 1) = pointXY(1, 1)
                                        _levelTrianglesF(ITRI, 1, 0) = XQ
                                        _levelTrianglesF(ITRI, 1, 1) = YQ
                                        _levelTrianglesF(ITRI, 2, 0) = X4
                                        _levelTrianglesF(ITRI, 2, 1) = Y4

                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZLevel)

                                        ITRI = ITRI + 1
                                    Else
                                        IQUAD = IQUAD - 1

                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = X2
                                        _levelQuadsF(IQUAD, 1, 1) = Y2
                                        _levelQuadsF(IQUAD, 2, 0) = XQ
                                        _levelQuadsF(IQUAD, 2, 1) = YQ
                                        _levelQuadsF(IQUAD, 3, 0) = X4
                                        _levelQuadsF(IQUAD, 3, 1) = Y4

                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)

                                        IQUAD = IQUAD + 1
                                    End If
                                    _levelQuadsF(IQUAD, 0, 0) = pointXY(2, 0)
                                    _levelQuadsF(IQUAD, 0, 1) = pointXY(2, 1)
                                    _levelQuadsF(IQUAD, 1, 0) = pointXY(0, 0)
                                    _levelQuadsF(IQUAD, 1, 1) = pointXY(0, 1)
                                    _levelQuadsF(IQUAD, 2, 0) = X4
                                    _levelQuadsF(IQUAD, 2, 1) = Y4
                                    _levelQuadsF(IQUAD, 3, 0) = XQ
                                    _levelQuadsF(IQUAD, 3, 1) = YQ


                                    AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZUpper)
                                    IQUAD = IQUAD + 1
                                    X1 = X4
                                    Y1 = Y4
                                    X2 = XQ
                                    Y2 = YQ
                                    J1 = 21
                                    J2 = 23

                                ' Crossings X4 on edge 0-2 and Q on edge 1-2, with vertex 2 alone
                                ' below. The band is the triangle (2, X4, Q), or a quad after an
                                ' earlier split. The upper quad is (0, 1, Q, X4), and the codes
                                ' are 31/32.
                                Case 20
                                    DZ = B(0) - B(2)
                                    X4 = (B(0) * pointXY(2, 0) - B(2) * pointXY(0, 0)) / DZ
                                    Y4 = (B(0) * pointXY(2, 1) - B(2) * pointXY(0, 1)) / DZ
                                    DZ = B(2) - B(1)
                                    XQ = (B(2) * pointXY(1, 0) - B(1) * pointXY(2, 0)) / DZ
                                    YQ = (B(2) * pointXY(1, 1) - B(1) * pointXY(2, 1)) / DZ
                                    If (IQUAD = 0 And IPOLY = 0) Then
                                        If (ITRI > 0) Then
                                            ITRI = ITRI - 1
                                        Else
                                        End If

                                        _levelTrianglesF(ITRI, 0, 0) = pointXY(2, 0)
                                        _levelTrianglesF(ITRI, 0, 1) = pointXY(2, 1)
                                        _levelTrianglesF(ITRI, 1, 0) = X4
                                        _levelTrianglesF(ITRI, 1, 1) = Y4
                                        _levelTrianglesF(ITRI, 2, 0) = XQ
                                        _levelTrianglesF(ITRI, 2, 1) = YQ

                                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZLevel)
                                        ITRI = ITRI + 1

                                    Else
                                        IQUAD = IQUAD - 1
                                        _levelQuadsF(IQUAD, 0, 0) = X1
                                        _levelQuadsF(IQUAD, 0, 1) = Y1
                                        _levelQuadsF(IQUAD, 1, 0) = X4
                                        _levelQuadsF(IQUAD, 1, 1) = Y4
                                        _levelQuadsF(IQUAD, 2, 0) = XQ
                                        _levelQuadsF(IQUAD, 2, 1) = YQ
                                        _levelQuadsF(IQUAD, 3, 0) = X2
                                        _levelQuadsF(IQUAD, 3, 1) = Y2


                                        AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZLevel)
                                        IQUAD = IQUAD + 1
                                    End If
                                    _levelQuadsF(IQUAD, 0, 0) = pointXY(0, 0)
                                    _levelQuadsF(IQUAD, 0, 1) = pointXY(0, 1)
                                    _levelQuadsF(IQUAD, 1, 0) = pointXY(1, 0)
                                    _levelQuadsF(IQUAD, 1, 1) = pointXY(1, 1)
                                    _levelQuadsF(IQUAD, 2, 0) = XQ
                                    _levelQuadsF(IQUAD, 2, 1) = YQ
                                    _levelQuadsF(IQUAD, 3, 0) = X4
                                    _levelQuadsF(IQUAD, 3, 1) = Y4


                                    AddContourFloodColor(settings, regionColor, _levelQuadsF, IQUAD, 4, ZUpper)
                                    IQUAD = IQUAD + 1
                                    X1 = X4
                                    Y1 = Y4
                                    X2 = XQ
                                    Y2 = YQ
                                    J1 = 31
                                    J2 = 32

                                ' Whole triangle with ZLevel as a new entry, with no guard and no
                                ' change to the stored segment or codes.
                                Case 22
                                    _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                                    _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                                    _levelTrianglesF(ITRI, 1, 0) = pointXY(1, 0)
                                    _levelTrianglesF(ITRI, 1, 1) = pointXY(1, 1)
                                    _levelTrianglesF(ITRI, 2, 0) = pointXY(2, 0)
                                    _levelTrianglesF(ITRI, 2, 1) = pointXY(2, 1)

                                    AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZLevel)
                                    ITRI = ITRI + 1
                            End Select

                        End If

                    Next

                    ' No level fell inside ZMIN..ZMAX, although the triangle overlaps the level
                    ' span. The triangle therefore lies strictly between two adjacent levels and
                    ' becomes one solid piece.
                    If (contourRangeExists = False) Then
                        _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                        _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                        _levelTrianglesF(ITRI, 1, 0) = pointXY(1, 0)
                        _levelTrianglesF(ITRI, 1, 1) = pointXY(1, 1)
                        _levelTrianglesF(ITRI, 2, 0) = pointXY(2, 0)
                        _levelTrianglesF(ITRI, 2, 1) = pointXY(2, 1)

                        ' Painted white, bypassing the color map, when settings.IsFOSContour is
                        ' set and the mean exceeds 1000, when the mean equals SMALL, or when it
                        ' exceeds 1.7014117E+38. The bytes go straight into slot 3, where the
                        ' output loop reads them.
                        If ((settings.IsFOSContour AndAlso ZMean > 1000.0) OrElse ZMean = SMALL OrElse ZMean > 1.7014117E+38F) Then

                            _levelTrianglesF(ITRI, 3, 0) = 255
                            _levelTrianglesF(ITRI, 3, 1) = 255
                            _levelTrianglesF(ITRI, 3, 2) = 255
                        Else
                            ' Otherwise the color value is the level one index past
                            ' ContourIndex(ZMean), converted to Single.
                            AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, CSng(settings.GetColorMap.TheLevelFromIndex((settings.GetColorMap.ContourIndex(ZMean)) + 1)))
                        End If

                        ITRI = ITRI + 1
                    End If
                ElseIf (ZMAX < contourValue(0)) Then 'ALL DATA BELOW MINIMUM CONTOUR LEVEL 
                    ' The whole triangle is below the lowest level: one piece colored from ZMAX,
                    ' with the same white test.
                    _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                    _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                    _levelTrianglesF(ITRI, 1, 0) = pointXY(1, 0)
                    _levelTrianglesF(ITRI, 1, 1) = pointXY(1, 1)
                    _levelTrianglesF(ITRI, 2, 0) = pointXY(2, 0)
                    _levelTrianglesF(ITRI, 2, 1) = pointXY(2, 1)

                    If ((settings.IsFOSContour AndAlso ZMean > 1000.0) OrElse ZMean = SMALL OrElse ZMean > 1.7014117E+38F) Then
                        _levelTrianglesF(ITRI, 3, 0) = 255
                        _levelTrianglesF(ITRI, 3, 1) = 255
                        _levelTrianglesF(ITRI, 3, 2) = 255
                    Else
                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZMAX)
                    End If


                    ITRI = ITRI + 1
                ElseIf (ZMIN > contourValue(contourValue.Length - 1)) Then 'ALL DATA ABOVE MAXIMUM CONTOUR LEVEL
                    ' The whole triangle is above the highest level: one piece colored from ZMIN.
                    _levelTrianglesF(ITRI, 0, 0) = pointXY(0, 0)
                    _levelTrianglesF(ITRI, 0, 1) = pointXY(0, 1)
                    _levelTrianglesF(ITRI, 1, 0) = pointXY(1, 0)
                    _levelTrianglesF(ITRI, 1, 1) = pointXY(1, 1)
                    _levelTrianglesF(ITRI, 2, 0) = pointXY(2, 0)
                    _levelTrianglesF(ITRI, 2, 1) = pointXY(2, 1)
                    ' This white test checks ZMean < SMALL where the two branches above check
                    ' equality; the other two conditions match theirs.
                    If ((settings.IsFOSContour AndAlso ZMean > 1000.0) OrElse ZMean < SMALL OrElse ZMean > 1.7014117E+38F) Then
                        _levelTrianglesF(ITRI, 3, 0) = 255
                        _levelTrianglesF(ITRI, 3, 1) = 255
                        _levelTrianglesF(ITRI, 3, 2) = 255
                    Else
                        AddContourFloodColor(settings, regionColor, _levelTrianglesF, ITRI, 3, ZMIN)
                    End If
                    ITRI = ITRI + 1
                End If

                ' Every stored triangle becomes one fill entry with its three vertices and the
                ' color read from slot 3.
                For z = 0 To ITRI - 1

                    Dim c As Byte() = {_levelTrianglesF(z, 3, 0), _levelTrianglesF(z, 3, 1), _levelTrianglesF(z, 3, 2)}

                    fill.Add(New ContourFillTriangled(regionNumber, c, _levelTrianglesF(z, 0, 0), _levelTrianglesF(z, 0, 1),
                            _levelTrianglesF(z, 1, 0), _levelTrianglesF(z, 1, 1), _levelTrianglesF(z, 2, 0), _levelTrianglesF(z, 2, 1)))

                Next
                ' Each quad becomes two triangles fanned from corner 0, (0, 1, 2) and (0, 2, 3),
                ' both colored from slot 4. The fan covers the quad only while its corners are in
                ' ring order. For the edge quads of Cases 4, 6 and 8, the second triangle has zero
                ' area.
                For z = 0 To IQUAD - 1

                    Dim c As Byte() = {_levelQuadsF(z, 4, 0), _levelQuadsF(z, 4, 1), _levelQuadsF(z, 4, 2)}
                    fill.Add(New ContourFillTriangled(regionNumber, c, _levelQuadsF(z, 0, 0), _levelQuadsF(z, 0, 1),
                            _levelQuadsF(z, 1, 0), _levelQuadsF(z, 1, 1), _levelQuadsF(z, 2, 0), _levelQuadsF(z, 2, 1)))
                    fill.Add(New ContourFillTriangled(regionNumber, c, _levelQuadsF(z, 0, 0), _levelQuadsF(z, 0, 1),
                           _levelQuadsF(z, 2, 0), _levelQuadsF(z, 2, 1), _levelQuadsF(z, 3, 0), _levelQuadsF(z, 3, 1)))

                Next

                ' Each pentagon becomes three triangles fanned from corner 0, (0, 1, 2), (0, 2, 3)
                ' and (0, 3, 4), all colored from slot 5.
                For z = 0 To IPOLY - 1
                    Dim c As Byte() = {_levelPolysF(z, 5, 0), _levelPolysF(z, 5, 1), _levelPolysF(z, 5, 2)}
                    fill.Add(New ContourFillTriangled(regionNumber, c, _levelPolysF(z, 0, 0), _levelPolysF(z, 0, 1),
                             _levelPolysF(z, 1, 0), _levelPolysF(z, 1, 1), _levelPolysF(z, 2, 0), _levelPolysF(z, 2, 1)))
                    fill.Add(New ContourFillTriangled(regionNumber, c, _levelPolysF(z, 0, 0), _levelPolysF(z, 0, 1),
                             _levelPolysF(z, 2, 0), _levelPolysF(z, 2, 1), _levelPolysF(z, 3, 0), _levelPolysF(z, 3, 1)))
                    fill.Add(New ContourFillTriangled(regionNumber, c, _levelPolysF(z, 0, 0), _levelPolysF(z, 0, 1),
                             _levelPolysF(z, 3, 0), _levelPolysF(z, 3, 1), _levelPolysF(z, 4, 0), _levelPolysF(z, 4, 1)))
                Next


            End Sub

        End Class
    End Class
End Namespace
