Imports CytaDex
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
Public Module SegmentsToPolys

    ''' <summary>
    ''' nonIntersecting is passed straight to the arrangement. With evenOddFill, regions come from
    ''' the nesting tree instead of GetPolys.
    ''' </summary>
    Public Function ToPolys(segs As IList(Of LineSegment2), nonIntersecting As Boolean, Optional evenOddFill As Boolean = False, Optional expandPinched As Boolean = False) As List(Of PolyWithHoles2)
        Dim polys As List(Of PolyWithHoles2) = New List(Of PolyWithHoles2)
        Using arrange As Arrangement2 = New Arrangement2()
            arrange.AddSegments(segs, nonIntersecting)
            If Not evenOddFill Then
                polys = arrange.GetPolys()
            Else
                Dim tree As Arrangement2.PolyTreeNode = arrange.GetPolyTree()
                AddNestedTreeNodesRecursive(polys, tree)
            End If
        End Using

        If expandPinched Then
          MakeExpandedPinchPolys(polys)
        End If

        Return polys
    End Function

    Public Sub MakeExpandedPinchPolys(polys As List(Of PolyWithHoles2))
        '= = = = = Find self-pinched polys and expand them = = = =
        For Each polyHoles In polys
            Using arrange As Arrangement2 = New Arrangement2()
                arrange.AddSegments(polyHoles.poly.ToLineSegments(), True)
                'Need to redo the same arrangement but with "nonintersecting" satisfied
                '    Otherwise, self-pinched points result in multiple identical poly loops with change in direction
                Dim pcList = arrange.GetPolys()
                ' More than one loop means the outline touches itself.
                If pcList.Count > 1 Then
                    Dim outerPc? = arrange.GetOuterPoly()
                    If outerPc.HasValue Then
                        'We assume the outer polygon lies ~on polyHoles.poly, and just take its vertices as the outer-most ones
                        '   so that the expanded polygon is stuffed with holes as desired.
                        polyHoles.poly.P = outerPc.Value.holes(0).P
                        ' The vertex count filter keeps the full outline from being added as its
                        ' own hole.
                        For Each pc In pcList.Where(Function(candidate) candidate.poly.Count < polyHoles.poly.Count)
                            If polyHoles.poly.PointInside(pc.poly.FindAnInsidePoint()) Then
                                polyHoles.holes.Add(pc.poly)
                            End If
                        Next
                    End If
                End If
            End Using
        Next

        '= = = = = Erase any internal holes filled by our expanded polygons = = = =
        '=== Note, this still leaves some artifacts, likely originating in the polygon offsets,
        '===     enclosed inside the expanded polygons
        For Each pc In polys
            'Walk backwards for safe removal
            For i = pc.holes.Count - 1 To 0 Step -1
                Dim hole As Poly2 = pc.holes(i)
                Using arrange As Arrangement2 = New Arrangement2()
                    arrange.AddSegments(hole.ToLineSegments(), True)
                    Dim pcList = arrange.GetPolys()
                    ' A hole that splits into several loops is replaced by those loops. They are
                    ' appended past the current index, so the backward walk does not revisit them.
                    If pcList.Count > 1 Then
                        'We remove the hole and replace it with the multiple exterior polys
                        pc.holes.RemoveAt(i)
                        For Each pcIn In pcList
                            pc.holes.Add(pcIn.poly)
                        Next
                    End If
                End Using
            Next
        Next
    End Sub

    Private Sub AddNestedTreeNodesRecursive(polys As List(Of PolyWithHoles2), node As Arrangement2.PolyTreeNode)
        Dim holes As List(Of Poly2) = New List(Of Poly2)()
        For Each subNodeList In node.holes
            For Each subNode In subNodeList.Item2
                holes.Add(subNode.outer)
                AddNestedTreeNodesRecursive(polys, subNode)
            Next
        Next
        ' Odd depths are filled and even depths are empty. Each filled node takes the outers of
        ' its direct children as holes, and those children recurse as separate regions.
        If node.depth Mod 2 = 1 Then
            polys.Add(New PolyWithHoles2(node.outer, holes))
        End If
    End Sub
End Module
End Namespace
