' Builds shared lookup tables once and uses the line table to cut one triangle into contour
' segments, one segment per contour level it crosses. For each level, each of the three vertex
' values is coded as below, on or above the level. That code indexes caseTabLine, and the case
' number chooses which vertices or interpolated edge points form the segment. The segment is then
' added to that level's line collection, and its length is added to the collection's running
' total. The flood and tetrahedra tables are filled here for use by other members. The
' AddContourFloodColor overloads write one point's RGB into a per-level colour array taken from
' the colour map.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utilities
Imports System.Collections.Concurrent
Imports SYMENIA.CalroTec.Threading

Namespace CalroTec.Algorithms
Partial Public Class Contouring

    Partial Private Class ContouringTables

        ''' <summary>
        ''' Runs once, before any shared member of ContouringTables is first used, so every lookup
        ''' sees filled tables. The ReDim bounds are upper bounds, giving 3x3x3 tables and a 6x4x3x3
        ''' table. The Initialize calls must come after ReDim, because ReDim without Preserve clears
        ''' the arrays.
        ''' </summary>
        Shared Sub New()
            ' Each index is a vertex sign code plus one, for vertices 0, 1 and 2 in order: 0 means
            ' the vertex is below the contour, 1 on it, 2 above it.
            ReDim caseTabLine(2, 2, 2)
            ReDim caseTabFlood(2, 2, 2)
            ReDim caseCubeTetrahedra(5, 3, 2, 2)
            InitializeCaseForContourLines()
            InitializeCaseForContourFlood()
            InitializeCaseForCubeTetrahedra()
        End Sub

        ''' <summary>
        ''' Maps each sign pattern to a case of the Select Case in CalculateContourLine2D_Segment.
        ''' Case 0 gives no segment. Cases 1 to 3 are an edge lying on the contour (0-1, 1-2, 2-0).
        ''' Cases 4 to 6 are a vertex on the contour paired with a crossing on the opposite edge.
        ''' Cases 7 to 9 are two crossed edges.
        ''' </summary>
        Private Shared Sub InitializeCaseForContourLines()
            ' All below (0,0,0) and all above (2,2,2) give 0. A single vertex on the contour with
            ' the other two on the same side, such as (0,0,1), also gives 0, because only a point
            ' touches the level.
            caseTabLine(0, 0, 0) = 0 : caseTabLine(0, 0, 1) = 0 : caseTabLine(0, 0, 2) = 8
            caseTabLine(0, 1, 0) = 0 : caseTabLine(0, 1, 1) = 2 : caseTabLine(0, 1, 2) = 5
            ' For (0,2,2), vertex 0 is below and the others above, so edges 2-0 and 0-1 are
            ' crossed (case 9). The mirrored pattern (2,0,0) crosses the same edges and gets the
            ' same case.
            caseTabLine(0, 2, 0) = 7 : caseTabLine(0, 2, 1) = 6 : caseTabLine(0, 2, 2) = 9

            caseTabLine(1, 0, 0) = 0 : caseTabLine(1, 0, 1) = 3 : caseTabLine(1, 0, 2) = 4
            ' Two vertices on the contour give the edge between them. If all three are on it,
            ' (1,1,1) gives case 2, so only edge 1-2 is emitted.
            caseTabLine(1, 1, 0) = 1 : caseTabLine(1, 1, 1) = 2 : caseTabLine(1, 1, 2) = 1
            caseTabLine(1, 2, 0) = 4 : caseTabLine(1, 2, 1) = 3 : caseTabLine(1, 2, 2) = 0

            caseTabLine(2, 0, 0) = 9 : caseTabLine(2, 0, 1) = 6 : caseTabLine(2, 0, 2) = 7
            caseTabLine(2, 1, 0) = 5 : caseTabLine(2, 1, 1) = 2 : caseTabLine(2, 1, 2) = 0
            caseTabLine(2, 2, 0) = 8 : caseTabLine(2, 2, 1) = 0 : caseTabLine(2, 2, 2) = 0
        End Sub

        ''' <summary>
        ''' All 27 index combinations are assigned explicitly, with values 0 to 22. The three
        ''' patterns with one index at 1 and the others at 0 share value 1. The three with one index
        ''' at 1 and the others at 2 share value 2. (0,0,0) is 0, (2,2,2) is 21 and (1,1,1) is 22.
        ''' </summary>
        Private Shared Sub InitializeCaseForContourFlood()
            caseTabFlood(0, 0, 0) = 0
            caseTabFlood(0, 0, 1) = 1
            caseTabFlood(0, 1, 0) = 1
            caseTabFlood(1, 0, 0) = 1
            caseTabFlood(2, 2, 1) = 2
            caseTabFlood(2, 1, 2) = 2
            caseTabFlood(1, 2, 2) = 2
            caseTabFlood(1, 1, 0) = 3
            caseTabFlood(1, 1, 2) = 4
            caseTabFlood(0, 1, 1) = 5
            caseTabFlood(2, 1, 1) = 6
            caseTabFlood(1, 0, 1) = 7
            caseTabFlood(1, 2, 1) = 8
            caseTabFlood(1, 0, 2) = 9
            caseTabFlood(1, 2, 0) = 10
            caseTabFlood(0, 1, 2) = 11
            caseTabFlood(2, 1, 0) = 12
            caseTabFlood(0, 2, 1) = 13
            caseTabFlood(2, 0, 1) = 14
            caseTabFlood(0, 0, 2) = 15
            caseTabFlood(0, 2, 0) = 16
            caseTabFlood(2, 0, 0) = 17
            caseTabFlood(0, 2, 2) = 18
            caseTabFlood(2, 0, 2) = 19
            caseTabFlood(2, 2, 0) = 20
            caseTabFlood(2, 2, 2) = 21
            caseTabFlood(1, 1, 1) = 22
        End Sub

        ''' <summary>
        ''' Fills all 216 entries explicitly, and every value is 0 or 1. The first index runs 0 to
        ''' 5, the second 0 to 3, and the last two 0 to 2 each.
        ''' </summary>
        Private Shared Sub InitializeCaseForCubeTetrahedra()
            caseCubeTetrahedra(0, 0, 0, 0) = 0 : caseCubeTetrahedra(0, 0, 0, 1) = 0 : caseCubeTetrahedra(0, 0, 0, 2) = 0
            caseCubeTetrahedra(0, 0, 1, 0) = 1 : caseCubeTetrahedra(0, 0, 1, 1) = 0 : caseCubeTetrahedra(0, 0, 1, 2) = 0
            caseCubeTetrahedra(0, 0, 2, 0) = 1 : caseCubeTetrahedra(0, 0, 2, 1) = 0 : caseCubeTetrahedra(0, 0, 2, 2) = 1
            caseCubeTetrahedra(0, 1, 0, 0) = 1 : caseCubeTetrahedra(0, 1, 0, 1) = 0 : caseCubeTetrahedra(0, 1, 0, 2) = 0
            caseCubeTetrahedra(0, 1, 1, 0) = 1 : caseCubeTetrahedra(0, 1, 1, 1) = 1 : caseCubeTetrahedra(0, 1, 1, 2) = 0
            caseCubeTetrahedra(0, 1, 2, 0) = 1 : caseCubeTetrahedra(0, 1, 2, 1) = 0 : caseCubeTetrahedra(0, 1, 2, 2) = 1
            caseCubeTetrahedra(0, 2, 0, 0) = 0 : caseCubeTetrahedra(0, 2, 0, 1) = 0 : caseCubeTetrahedra(0, 2, 0, 2) = 0
            caseCubeTetrahedra(0, 2, 1, 0) = 1 : caseCubeTetrahedra(0, 2, 1, 1) = 0 : caseCubeTetrahedra(0, 2, 1, 2) = 1
            caseCubeTetrahedra(0, 2, 2, 0) = 1 : caseCubeTetrahedra(0, 2, 2, 1) = 1 : caseCubeTetrahedra(0, 2, 2, 2) = 0
            caseCubeTetrahedra(0, 3, 0, 0) = 0 : caseCubeTetrahedra(0, 3, 0, 1) = 0 : caseCubeTetrahedra(0, 3, 0, 2) = 0
            caseCubeTetrahedra(0, 3, 1, 0) = 1 : caseCubeTetrahedra(0, 3, 1, 1) = 1 : caseCubeTetrahedra(0, 3, 1, 2) = 0
            caseCubeTetrahedra(0, 3, 2, 0) = 1 : caseCubeTetrahedra(0, 3, 2, 1) = 0 : caseCubeTetrahedra(0, 3, 2, 2) = 0

            caseCubeTetrahedra(1, 0, 0, 0) = 0 : caseCubeTetrahedra(1, 0, 0, 1) = 0 : caseCubeTetrahedra(1, 0, 0, 2) = 0
            caseCubeTetrahedra(1, 0, 1, 0) = 1 : caseCubeTetrahedra(1, 0, 1, 1) = 1 : caseCubeTetrahedra(1, 0, 1, 2) = 0
            caseCubeTetrahedra(1, 0, 2, 0) = 1 : caseCubeTetrahedra(1, 0, 2, 1) = 0 : caseCubeTetrahedra(1, 0, 2, 2) = 1
            caseCubeTetrahedra(1, 1, 0, 0) = 0 : caseCubeTetrahedra(1, 1, 0, 1) = 0 : caseCubeTetrahedra(1, 1, 0, 2) = 0
            caseCubeTetrahedra(1, 1, 1, 0) = 1 : caseCubeTetrahedra(1, 1, 1, 1) = 1 : caseCubeTetrahedra(1, 1, 1, 2) = 1
            caseCubeTetrahedra(1, 1, 2, 0) = 1 : caseCubeTetrahedra(1, 1, 2, 1) = 1 : caseCubeTetrahedra(1, 1, 2, 2) = 0
            caseCubeTetrahedra(1, 2, 0, 0) = 0 : caseCubeTetrahedra(1, 2, 0, 1) = 0 : caseCubeTetrahedra(1, 2, 0, 2) = 0
            caseCubeTetrahedra(1, 2, 1, 0) = 1 : caseCubeTetrahedra(1, 2, 1, 1) = 0 : caseCubeTetrahedra(1, 2, 1, 2) = 1
            caseCubeTetrahedra(1, 2, 2, 0) = 1 : caseCubeTetrahedra(1, 2, 2, 1) = 1 : caseCubeTetrahedra(1, 2, 2, 2) = 1
            caseCubeTetrahedra(1, 3, 0, 0) = 1 : caseCubeTetrahedra(1, 3, 0, 1) = 1 : caseCubeTetrahedra(1, 3, 0, 2) = 0
            caseCubeTetrahedra(1, 3, 1, 0) = 1 : caseCubeTetrahedra(1, 3, 1, 1) = 1 : caseCubeTetrahedra(1, 3, 1, 2) = 1
            caseCubeTetrahedra(1, 3, 2, 0) = 1 : caseCubeTetrahedra(1, 3, 2, 1) = 0 : caseCubeTetrahedra(1, 3, 2, 2) = 1

            caseCubeTetrahedra(2, 0, 0, 0) = 0 : caseCubeTetrahedra(2, 0, 0, 1) = 0 : caseCubeTetrahedra(2, 0, 0, 2) = 0
            caseCubeTetrahedra(2, 0, 1, 0) = 1 : caseCubeTetrahedra(2, 0, 1, 1) = 0 : caseCubeTetrahedra(2, 0, 1, 2) = 1
            caseCubeTetrahedra(2, 0, 2, 0) = 0 : caseCubeTetrahedra(2, 0, 2, 1) = 0 : caseCubeTetrahedra(2, 0, 2, 2) = 1
            caseCubeTetrahedra(2, 1, 0, 0) = 0 : caseCubeTetrahedra(2, 1, 0, 1) = 0 : caseCubeTetrahedra(2, 1, 0, 2) = 1
            caseCubeTetrahedra(2, 1, 1, 0) = 1 : caseCubeTetrahedra(2, 1, 1, 1) = 1 : caseCubeTetrahedra(2, 1, 1, 2) = 1
            caseCubeTetrahedra(2, 1, 2, 0) = 0 : caseCubeTetrahedra(2, 1, 2, 1) = 0 : caseCubeTetrahedra(2, 1, 2, 2) = 0
            caseCubeTetrahedra(2, 2, 0, 0) = 0 : caseCubeTetrahedra(2, 2, 0, 1) = 0 : caseCubeTetrahedra(2, 2, 0, 2) = 1
            caseCubeTetrahedra(2, 2, 1, 0) = 1 : caseCubeTetrahedra(2, 2, 1, 1) = 0 : caseCubeTetrahedra(2, 2, 1, 2) = 1
            caseCubeTetrahedra(2, 2, 2, 0) = 1 : caseCubeTetrahedra(2, 2, 2, 1) = 1 : caseCubeTetrahedra(2, 2, 2, 2) = 1
            caseCubeTetrahedra(2, 3, 0, 0) = 1 : caseCubeTetrahedra(2, 3, 0, 1) = 0 : caseCubeTetrahedra(2, 3, 0, 2) = 1
            caseCubeTetrahedra(2, 3, 1, 0) = 0 : caseCubeTetrahedra(2, 3, 1, 1) = 0 : caseCubeTetrahedra(2, 3, 1, 2) = 0
            caseCubeTetrahedra(2, 3, 2, 0) = 1 : caseCubeTetrahedra(2, 3, 2, 1) = 1 : caseCubeTetrahedra(2, 3, 2, 2) = 1

            caseCubeTetrahedra(3, 0, 0, 0) = 0 : caseCubeTetrahedra(3, 0, 0, 1) = 0 : caseCubeTetrahedra(3, 0, 0, 2) = 0
            caseCubeTetrahedra(3, 0, 1, 0) = 1 : caseCubeTetrahedra(3, 0, 1, 1) = 1 : caseCubeTetrahedra(3, 0, 1, 2) = 0
            caseCubeTetrahedra(3, 0, 2, 0) = 1 : caseCubeTetrahedra(3, 0, 2, 1) = 1 : caseCubeTetrahedra(3, 0, 2, 2) = 1
            caseCubeTetrahedra(3, 1, 0, 0) = 0 : caseCubeTetrahedra(3, 1, 0, 1) = 0 : caseCubeTetrahedra(3, 1, 0, 2) = 0
            caseCubeTetrahedra(3, 1, 1, 0) = 1 : caseCubeTetrahedra(3, 1, 1, 1) = 1 : caseCubeTetrahedra(3, 1, 1, 2) = 1
            caseCubeTetrahedra(3, 1, 2, 0) = 0 : caseCubeTetrahedra(3, 1, 2, 1) = 1 : caseCubeTetrahedra(3, 1, 2, 2) = 0
            caseCubeTetrahedra(3, 2, 0, 0) = 0 : caseCubeTetrahedra(3, 2, 0, 1) = 0 : caseCubeTetrahedra(3, 2, 0, 2) = 0
            caseCubeTetrahedra(3, 2, 1, 0) = 0 : caseCubeTetrahedra(3, 2, 1, 1) = 1 : caseCubeTetrahedra(3, 2, 1, 2) = 0
            caseCubeTetrahedra(3, 2, 2, 0) = 1 : caseCubeTetrahedra(3, 2, 2, 1) = 1 : caseCubeTetrahedra(3, 2, 2, 2) = 0
            caseCubeTetrahedra(3, 3, 0, 0) = 1 : caseCubeTetrahedra(3, 3, 0, 1) = 1 : caseCubeTetrahedra(3, 3, 0, 2) = 0
            caseCubeTetrahedra(3, 3, 1, 0) = 0 : caseCubeTetrahedra(3, 3, 1, 1) = 1 : caseCubeTetrahedra(3, 3, 1, 2) = 0
            caseCubeTetrahedra(3, 3, 2, 0) = 1 : caseCubeTetrahedra(3, 3, 2, 1) = 1 : caseCubeTetrahedra(3, 3, 2, 2) = 1

            caseCubeTetrahedra(4, 0, 0, 0) = 0 : caseCubeTetrahedra(4, 0, 0, 1) = 0 : caseCubeTetrahedra(4, 0, 0, 2) = 0
            caseCubeTetrahedra(4, 0, 1, 0) = 1 : caseCubeTetrahedra(4, 0, 1, 1) = 1 : caseCubeTetrahedra(4, 0, 1, 2) = 1
            caseCubeTetrahedra(4, 0, 2, 0) = 0 : caseCubeTetrahedra(4, 0, 2, 1) = 0 : caseCubeTetrahedra(4, 0, 2, 2) = 1
            caseCubeTetrahedra(4, 1, 0, 0) = 0 : caseCubeTetrahedra(4, 1, 0, 1) = 0 : caseCubeTetrahedra(4, 1, 0, 2) = 0
            caseCubeTetrahedra(4, 1, 1, 0) = 0 : caseCubeTetrahedra(4, 1, 1, 1) = 1 : caseCubeTetrahedra(4, 1, 1, 2) = 0
            caseCubeTetrahedra(4, 1, 2, 0) = 1 : caseCubeTetrahedra(4, 1, 2, 1) = 1 : caseCubeTetrahedra(4, 1, 2, 2) = 1
            caseCubeTetrahedra(4, 2, 0, 0) = 0 : caseCubeTetrahedra(4, 2, 0, 1) = 0 : caseCubeTetrahedra(4, 2, 0, 2) = 0
            caseCubeTetrahedra(4, 2, 1, 0) = 0 : caseCubeTetrahedra(4, 2, 1, 1) = 0 : caseCubeTetrahedra(4, 2, 1, 2) = 1
            caseCubeTetrahedra(4, 2, 2, 0) = 0 : caseCubeTetrahedra(4, 2, 2, 1) = 1 : caseCubeTetrahedra(4, 2, 2, 2) = 0
            caseCubeTetrahedra(4, 3, 0, 0) = 0 : caseCubeTetrahedra(4, 3, 0, 1) = 1 : caseCubeTetrahedra(4, 3, 0, 2) = 0
            caseCubeTetrahedra(4, 3, 1, 0) = 0 : caseCubeTetrahedra(4, 3, 1, 1) = 0 : caseCubeTetrahedra(4, 3, 1, 2) = 1
            caseCubeTetrahedra(4, 3, 2, 0) = 1 : caseCubeTetrahedra(4, 3, 2, 1) = 1 : caseCubeTetrahedra(4, 3, 2, 2) = 1

            caseCubeTetrahedra(5, 0, 0, 0) = 0 : caseCubeTetrahedra(5, 0, 0, 1) = 1 : caseCubeTetrahedra(5, 0, 0, 2) = 0
            caseCubeTetrahedra(5, 0, 1, 0) = 1 : caseCubeTetrahedra(5, 0, 1, 1) = 1 : caseCubeTetrahedra(5, 0, 1, 2) = 1
            caseCubeTetrahedra(5, 0, 2, 0) = 0 : caseCubeTetrahedra(5, 0, 2, 1) = 0 : caseCubeTetrahedra(5, 0, 2, 2) = 1
            caseCubeTetrahedra(5, 1, 0, 0) = 0 : caseCubeTetrahedra(5, 1, 0, 1) = 1 : caseCubeTetrahedra(5, 1, 0, 2) = 0
            caseCubeTetrahedra(5, 1, 1, 0) = 0 : caseCubeTetrahedra(5, 1, 1, 1) = 1 : caseCubeTetrahedra(5, 1, 1, 2) = 1
            caseCubeTetrahedra(5, 1, 2, 0) = 1 : caseCubeTetrahedra(5, 1, 2, 1) = 1 : caseCubeTetrahedra(5, 1, 2, 2) = 1
            caseCubeTetrahedra(5, 2, 0, 0) = 0 : caseCubeTetrahedra(5, 2, 0, 1) = 1 : caseCubeTetrahedra(5, 2, 0, 2) = 1
            caseCubeTetrahedra(5, 2, 1, 0) = 0 : caseCubeTetrahedra(5, 2, 1, 1) = 0 : caseCubeTetrahedra(5, 2, 1, 2) = 1
            caseCubeTetrahedra(5, 2, 2, 0) = 1 : caseCubeTetrahedra(5, 2, 2, 1) = 1 : caseCubeTetrahedra(5, 2, 2, 2) = 1
            caseCubeTetrahedra(5, 3, 0, 0) = 0 : caseCubeTetrahedra(5, 3, 0, 1) = 1 : caseCubeTetrahedra(5, 3, 0, 2) = 0
            caseCubeTetrahedra(5, 3, 1, 0) = 0 : caseCubeTetrahedra(5, 3, 1, 1) = 0 : caseCubeTetrahedra(5, 3, 1, 2) = 1
            caseCubeTetrahedra(5, 3, 2, 0) = 0 : caseCubeTetrahedra(5, 3, 2, 1) = 1 : caseCubeTetrahedra(5, 3, 2, 2) = 1
        End Sub

    End Class '/////////////////////////////////////////////////////////////////////////////////////////////////////////////////

    Partial Private Class ContouringCalculator

        ''' <summary>
        ''' Shared, so one buffer serves every caller. Its shape is 257 level slots (0 to 256), 4
        ''' point slots and 3 colour channels.
        ''' </summary>
        Private Shared _levelTrianglesF(256, 3, 2) As Single 'Rouge, Vert, Bleu : [niveau][pointdetriangle]([rgb])
        ''' <summary>
        ''' Same layout as the triangle buffer but with 5 point slots per level.
        ''' </summary>
        Private Shared _levelQuadsF(256, 4, 2) As Single 'Rouge, Vert, Bleu : [niveau][pointdequad]([rgb])
        ''' <summary>
        ''' Same layout with 6 point slots per level.
        ''' </summary>
        Private Shared _levelPolysF(256, 5, 2) As Single 'Rouge, Vert, Bleu : [niveau][pointdequad]([rgb])

        ''' <summary>
        ''' Double counterparts of the three Single buffers, with identical shapes; they match the
        ''' Double overload of AddContourFloodColor.
        ''' </summary>
        Private Shared _levelTrianglesD(256, 3, 2) As Double 'Rouge, Vert, Bleu : [niveau][pointdetriangle]([rgb])
        Private Shared _levelQuadsD(256, 4, 2) As Double 'Rouge, Vert, Bleu : [niveau][pointdequad]([rgb])
        Private Shared _levelPolysD(256, 5, 2) As Double 'Rouge, Vert, Bleu : [niveau][pointdequad]([rgb])

        ''' <summary>
        ''' Writes one point's RGB into levelData at (levelIndex, pointIndex), widening the Byte
        ''' channels to Single. The minimum-bound test runs first, then the maximum-bound test, then
        ''' the normal colour map. Example: ColorLevels 0 to 10, datum -2, CustomMinBoundingColor
        ''' set and ContourOutOfRange(-2) true gives outOfRangeColor. If ContourOutOfRange(-2) is
        ''' false, it falls through to ContourColor(-2). outOfRangeColor needs at least three
        ''' elements.
        ''' </summary>
        Private Shared Sub AddContourFloodColor(ByVal settings As SYMENIABaseClass.SYMENIAContourSettings, ByVal outOfRangeColor() As Byte, ByRef levelData(,,) As Single, ByVal levelIndex As Integer, ByVal pointIndex As Integer, ByVal datum As Single)
            ' AndAlso short-circuits, so ColorLevels(0) is read only when CustomMinBoundingColor
            ' is set; only then must ColorLevels be non-empty. All three conditions must hold for
            ' the override to apply.
            If settings.CustomMinBoundingColor AndAlso datum < settings.GetColorMap().ColorLevels(0) AndAlso settings.GetColorMap().ContourOutOfRange(datum) Then
                levelData(levelIndex, pointIndex, 0) = outOfRangeColor(0)
                levelData(levelIndex, pointIndex, 1) = outOfRangeColor(1)
                levelData(levelIndex, pointIndex, 2) = outOfRangeColor(2)
                Return
            ElseIf settings.CustomMaxBoundingColor AndAlso datum > settings.GetColorMap().ColorLevels(settings.GetColorMap().ColorLevels.Length - 1) AndAlso settings.GetColorMap().ContourOutOfRange(datum) Then
                levelData(levelIndex, pointIndex, 0) = outOfRangeColor(0)
                levelData(levelIndex, pointIndex, 1) = outOfRangeColor(1)
                levelData(levelIndex, pointIndex, 2) = outOfRangeColor(2)
                Return
            End If

            ' Reached for in-range data and for out-of-range data when a bound flag is off or
            ' ContourOutOfRange rejects it. Channels 0, 1 and 2 are copied, so the returned array
            ' must hold at least three bytes.
            Dim dc() As Byte = settings.GetColorMap().ContourColor(datum)
            levelData(levelIndex, pointIndex, 0) = dc(0)
            levelData(levelIndex, pointIndex, 1) = dc(1)
            levelData(levelIndex, pointIndex, 2) = dc(2)
        End Sub

        ''' <summary>
        ''' Double overload with the same rules as the Single one. The bound comparisons are made on
        ''' the Double datum, but each colour-map call receives the value narrowed by CSng.
        ''' </summary>
        Private Shared Sub AddContourFloodColor(ByVal settings As SYMENIABaseClass.SYMENIAContourSettings, ByVal outOfRangeColor() As Byte, ByRef levelData(,,) As Double, ByVal levelIndex As Integer, ByVal pointIndex As Integer, ByVal datum As Double)
            If settings.CustomMinBoundingColor AndAlso datum < settings.GetColorMap().ColorLevels(0) AndAlso settings.GetColorMap().ContourOutOfRange(CSng(datum)) Then
                levelData(levelIndex, pointIndex, 0) = outOfRangeColor(0)
                levelData(levelIndex, pointIndex, 1) = outOfRangeColor(1)
                levelData(levelIndex, pointIndex, 2) = outOfRangeColor(2)
                Return
            ElseIf settings.CustomMaxBoundingColor AndAlso datum > settings.GetColorMap().ColorLevels(settings.GetColorMap().ColorLevels.Length - 1) AndAlso settings.GetColorMap().ContourOutOfRange(CSng(datum)) Then
                levelData(levelIndex, pointIndex, 0) = outOfRangeColor(0)
                levelData(levelIndex, pointIndex, 1) = outOfRangeColor(1)
                levelData(levelIndex, pointIndex, 2) = outOfRangeColor(2)
                Return
            End If

            Dim dc() As Byte = settings.GetColorMap().ContourColor(CSng(datum))
            levelData(levelIndex, pointIndex, 0) = dc(0)
            levelData(levelIndex, pointIndex, 1) = dc(1)
            levelData(levelIndex, pointIndex, 2) = dc(2)
        End Sub

        ''' <summary>
        ''' Adds, for each contour level the triangle crosses, one straight segment to lines(i),
        ''' where i is that level's index in contourValue. pointXY holds vertex p's x at (p,0) and y
        ''' at (p,1); pointValues holds the three vertex values. lines must have at least as many
        ''' entries as contourValue.
        ''' </summary>
        Public Shared Sub CalculateContourLine2D_Segment(ByVal lines As ContourLinesd, ByVal settings As SYMENIABaseClass.SYMENIAContourSettings, ByVal contourValue() As Single, ByVal regionNumber As Integer,
                                        ByVal pointXY As Single(,), ByVal pointValues() As Single)
            ' mi1 to mi3 hold each vertex's sign relative to the current level (-1, 0 or 1); va
            ' holds the signed offsets.
            Dim mi1, mi2, mi3 As Integer
            Dim va(2) As Single
            Dim ci As Integer

            ' Bounding box test
            Dim i As Integer
            ' The triangle's value range, used to skip the whole triangle and then each level that
            ' falls outside it.
            Dim maxValue As Single = Math.Max(pointValues(0), pointValues(1))
            maxValue = Math.Max(maxValue, pointValues(2))
            Dim minValue As Single = Math.Min(pointValues(0), pointValues(1))
            minValue = Math.Min(minValue, pointValues(2))
            ' Declared outside the loop, but every case that reaches the Add call assigns all
            ' four, so no stale endpoint carries over between levels.
            Dim x1, y1, x2, y2 As Single
            ' Assumes contourValue is ascending, so index 0 is the lowest level and the last index
            ' the highest. If any vertex equals Single.MaxValue, maxValue equals it and the
            ' triangle is skipped. And evaluates all three operands, none of which has side
            ' effects.
            If (maxValue >= contourValue(0) And minValue <= contourValue(contourValue.Length - 1) And maxValue < Single.MaxValue) Then
                For i = 0 To contourValue.Length - 1
                    Dim currentContour As Single

                    ' Load contours values for this level
                    currentContour = contourValue(i)

                    ' Should contour level be calculated?
                    If ((minValue <= currentContour) And (currentContour <= maxValue)) Then
                        Dim p As Integer

                        For p = 0 To 2
                            ' Signed offset of each vertex from the level. The segment lies where
                            ' the linear interpolation of these offsets is zero.
                            va(p) = pointValues(p) - currentContour
                        Next p

                        'Codage en ternaire du triangle
                        mi1 = 0
                        mi2 = 0
                        mi3 = 0

                        If (va(0) > 0) Then
                            mi1 = 1
                        ElseIf (va(0) < 0) Then
                            mi1 = -1
                        End If

                        If (va(1) > 0) Then
                            mi2 = 1
                        ElseIf (va(1) < 0) Then
                            mi2 = -1
                        End If

                        If (va(2) > 0) Then
                            mi3 = 1
                        ElseIf (va(2) < 0) Then
                            mi3 = -1
                        End If

                        'Chargement de la table ternaire
                        ci = ContouringTables.caseTabLine(mi1 + 1, mi2 + 1, mi3 + 1)

                        ' Cases 1 to 3 join two vertices, cases 4 to 6 join a vertex to an edge
                        ' crossing, and cases 7 to 9 join two edge crossings.
                        Select Case ci
                            Case 0
                                ' Continue For goes to the next contour level i, since the inner
                                ' For p loop has already ended.
                                Continue For
                            Case 1
                                x1 = pointXY(0, 0)
                                y1 = pointXY(0, 1)
                                x2 = pointXY(1, 0)
                                y2 = pointXY(1, 1)
                            Case 2
                                x1 = pointXY(1, 0)
                                y1 = pointXY(1, 1)
                                x2 = pointXY(2, 0)
                                y2 = pointXY(2, 1)
                            Case 3
                                x1 = pointXY(2, 0)
                                y1 = pointXY(2, 1)
                                x2 = pointXY(0, 0)
                                y2 = pointXY(0, 1)
                            Case 4
                                x1 = pointXY(0, 0)
                                y1 = pointXY(0, 1)
                                ' Zero crossing on edge 1-2: P = (va2*P1 - va1*P2)/(va2 - va1).
                                ' The table sends only patterns with va1 and va2 of strictly
                                ' opposite sign here, so the divisor is never zero. For example,
                                ' va1 = -1 and va2 = 3 gives (3*P1 + P2)/4, a quarter of the way
                                ' from P1 to P2.
                                x2 = (va(2) * pointXY(1, 0) - va(1) * pointXY(2, 0)) / (va(2) - va(1))
                                y2 = (va(2) * pointXY(1, 1) - va(1) * pointXY(2, 1)) / (va(2) - va(1))
                            Case 5
                                x1 = pointXY(1, 0)
                                y1 = pointXY(1, 1)
                                ' The same formula on edge 2-0, with vertex 1 the one lying on the
                                ' contour.
                                x2 = (va(0) * pointXY(2, 0) - va(2) * pointXY(0, 0)) / (va(0) - va(2))
                                y2 = (va(0) * pointXY(2, 1) - va(2) * pointXY(0, 1)) / (va(0) - va(2))
                            Case 6
                                x1 = pointXY(2, 0)
                                y1 = pointXY(2, 1)
                                ' The same formula on edge 0-1, with vertex 2 the one lying on the
                                ' contour.
                                x2 = (va(1) * pointXY(0, 0) - va(0) * pointXY(1, 0)) / (va(1) - va(0))
                                y2 = (va(1) * pointXY(0, 1) - va(0) * pointXY(1, 1)) / (va(1) - va(0))
                            Case 7
                                ' Only vertex 1 is on its own side of the contour, so the segment
                                ' runs from the crossing on edge 0-1 to the crossing on edge 1-2.
                                x1 = (va(1) * pointXY(0, 0) - va(0) * pointXY(1, 0)) / (va(1) - va(0))
                                y1 = (va(1) * pointXY(0, 1) - va(0) * pointXY(1, 1)) / (va(1) - va(0))
                                x2 = (va(2) * pointXY(1, 0) - va(1) * pointXY(2, 0)) / (va(2) - va(1))
                                y2 = (va(2) * pointXY(1, 1) - va(1) * pointXY(2, 1)) / (va(2) - va(1))
                            Case 8
                                ' Only vertex 2 is on its own side of the contour, so edges 1-2
                                ' and 2-0 are crossed.
                                x1 = (va(2) * pointXY(1, 0) - va(1) * pointXY(2, 0)) / (va(2) - va(1))
                                y1 = (va(2) * pointXY(1, 1) - va(1) * pointXY(2, 1)) / (va(2) - va(1))
                                x2 = (va(0) * pointXY(2, 0) - va(2) * pointXY(0, 0)) / (va(0) - va(2))
                                y2 = (va(0) * pointXY(2, 1) - va(2) * pointXY(0, 1)) / (va(0) - va(2))
                            Case 9
                                ' Example: P0 = (0,0), P1 = (2,0), P2 = (0,4), values 0, 2 and 4,
                                ' level 1. Then va = (-1, 1, 3) and the index is (0,2,2), giving
                                ' case 9. Edge 2-0 yields (0,1) and edge 0-1 yields (1,0), so the
                                ' segment length is about 1.414.
                                x1 = (va(0) * pointXY(2, 0) - va(2) * pointXY(0, 0)) / (va(0) - va(2))
                                y1 = (va(0) * pointXY(2, 1) - va(2) * pointXY(0, 1)) / (va(0) - va(2))
                                x2 = (va(1) * pointXY(0, 0) - va(0) * pointXY(1, 0)) / (va(1) - va(0))
                                y2 = (va(1) * pointXY(0, 1) - va(0) * pointXY(1, 1)) / (va(1) - va(0))
                        End Select

                        ' The colour is set again on every processed level, even when the segment
                        ' is later dropped. OverrideColor is reset first so that a previous
                        ' level's override does not persist.
                        lines(i).OverrideColor = False
                        lines(i).Color = settings.GetColorMap().ContourColor(currentContour)
                        ' For FOS contours, a level within 0.0001 of 1 is forced to black and
                        ' marked as overridden. And evaluates both operands.
                        If (settings.IsFOSContour And Math.Abs(currentContour - 1.0F) <= 0.0001) Then
                            lines(i).OverrideColor = True
                            lines(i).Color(0) = 0
                            lines(i).Color(1) = 0
                            lines(i).Color(2) = 0
                        End If

                        ' Segment length, used both to drop zero-length segments and to accumulate
                        ' LineLength.
                        Dim distance As Single = CType(Math.Sqrt((x1 - x2) * (x1 - x2) + (y1 - y2) * (y1 - y2)), Single)
                        ' Skips segments whose two endpoints coincide, such as an interpolated
                        ' point landing exactly on the paired vertex.
                        If (distance <> 0) Then
                            ' For FOS contours, the segment is dropped when pointValues(0) exceeds
                            ' 1000; only vertex 0 is tested.
                            If Not settings.IsFOSContour OrElse Not (pointValues(0) > 1000) Then
                                ' Each kept segment records its length and regionNumber, and the
                                ' level's total length grows by the same amount.
                                lines(i).Add(New ContourLineSegmentd(distance, regionNumber, x1, y1, x2, y2))
                                lines(i).LineLength += distance
                            End If
                        End If
                    End If
                Next i
            End If
        End Sub

    End Class '/////////////////////////////////////////////////////////////////////////////////////////////////////////////////


End Class
End Namespace
