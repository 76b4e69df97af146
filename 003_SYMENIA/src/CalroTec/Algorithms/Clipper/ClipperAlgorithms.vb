' Option enumerations for polygon clipping and offsetting: the boolean operation, the subject or
' clip role, the fill rule, the corner join and the end style, plus internal edge direction and
' side flags.
Namespace CalroTec.Algorithms.Clipper

Public Enum ClipType
    ctIntersection
    ctUnion
    ctDifference
    ctXor
    ctUndefined
End Enum
Public Enum PolyType
    ptSubject
    ptClip
End Enum
Public Enum PolyFillType
    pftEvenOdd
    pftNonZero
    pftPositive
    pftNegative
End Enum
Public Enum JoinType
    jtSquare
    jtRound
    jtMiter
End Enum
Public Enum EndType
    etClosedPolygon
    etClosedLine
    etOpenButt
    etOpenSquare
    etOpenRound
End Enum

Friend Enum Direction
    dRightToLeft
    dLeftToRight
End Enum

Friend Enum EdgeSide
    esLeft
    esRight
End Enum

End Namespace
