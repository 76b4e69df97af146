Imports SYMENIA.CalroTec.Geometry
Namespace CalroTec.Algorithms
Public Class PolygonFixer
    ''' <summary>
    ''' Return multiple polygons that are valid from the supplied polygon set.  Invalid polygons in extensions will be removed, and holes will be preserved
    ''' </summary>
    ''' <param name="polyPoints">The polygon to fix</param>
    Public Shared Function GetFixedPolys(ByVal polyPoints As IList(Of Vec2), Optional ByVal tolerance As Double = 1.0E-09) As IList(Of PolyWithHoles2)

        ' Both SegmentFixer thresholds take the one tolerance. The fixed segments are then rebuilt
        ' into polygons with holes.
        Dim sFixer As New SegmentFixer(tolerance, tolerance, True)
        sFixer.AddGeometry(New Poly2(polyPoints))
        sFixer.Fix(True)
        Return SegmentsToPolys.ToPolys(sFixer.GetSegments, True, False, False)
    End Function

End Class
End Namespace
