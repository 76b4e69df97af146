Imports CytaDex
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
    ''' <summary>
    ''' Merges the points of several geometry nodes within one tolerance, so that surfaces touching
    ''' each other end up using coinciding points.
    ''' </summary>
    Public Class ApplyGlobalMergeDistance
        Private _gnmeshes As List(Of SYMENIAEntities.GeometryNode)
        Protected Meshes As List(Of Mesh)
        Public Sub New(geomNodes As List(Of SYMENIAEntities.GeometryNode))
            _gnmeshes = geomNodes
        End Sub

        Public Function Execute(Optional ByVal tol As Double = 0.00099999) As List(Of SYMENIAEntities.GeometryNode)

            'Convert List of a Node class to list of Surfaces. The surfaces contain a Mesh class that we will Merge
            Meshes = (From surf In _gnmeshes Select surf.UniMesh).ToList()

            'Whenever you merge meshes, you have to modify each of the merged mesh inds up by a certain offset
            'So first get the total number of points in order to properly offset.
            Dim totalPoints = 0
            ' offsetCountList(i) is the position of mesh i's first point in allOffsetPoints. For
            ' example, meshes of 4, 6 and 5 points get offsets 0, 4 and 10, with 15 points in all.
            Dim offsetCountList As New List(Of Integer)
            Dim allOffsetPoints As New Points3
            For Each gm In Meshes

                ' An unindexed mesh gets identity indices (vertex i is point i) and a merge at
                ' tolerance 0, so only exact duplicates collapse before the offsets are counted.
                ' This changes the UniMesh of the input nodes.
                If Not gm.indexed Then
                    gm.indexed = True
                    gm.Inds = New Indices(Enumerable.Range(0, gm.Points.Count).ToArray)
                    Dim g = CytaDex.MergeAndSimplifyMesh.Execute(gm, 0.0)
                    gm.Inds = g.Inds
                    gm.Points = g.Points
                End If

                'Merge off by one points and in the proper list
                allOffsetPoints.AddRange(gm.Points.P)

                offsetCountList.Add(totalPoints)
                totalPoints += gm.Points.Count
            Next

            ' The result is looked up by global position (offset + local index). Meshes(i) must
            ' stay in the same order as _gnmeshes(i).
            Dim newindicies = CytaDex.GlobalMergeAndSimplifyMesh.Execute(Meshes, tol)

            'We currently have the modified indices from the global merge in newindices...so let's set those values back to to the 
            'GeometryNode.
            For ctr = 0 To _gnmeshes.Count - 1
                ' Every node first receives the full combined point list, so the global indices
                ' are valid for it. The zero-tolerance cleanup below then runs on that list.
                _gnmeshes(ctr).Points.Clear()
                For ctr2 = 0 To allOffsetPoints.Count - 1
                    Dim p = allOffsetPoints.P(ctr2)
                    ' Each node gets its own copies of the points.
                    _gnmeshes(ctr).Points.Add(New Vector3d(p.X, p.Y, p.Z))
                Next

                _gnmeshes(ctr).Mesh.Clear()
                For ctr2 = 0 To Meshes(ctr).Inds.Count - 1

                    _gnmeshes(ctr).Mesh.Add(newindicies(Meshes(ctr).Inds(ctr2) + offsetCountList(ctr)))
                Next

            Next

            For ctr = 0 To _gnmeshes.Count - 1
                ' Called after Points and Mesh were replaced, before the node is cleaned.
                _gnmeshes(ctr).RebuildGeometryCache()

                Dim m As New MergeAndSimplifyMesh(_gnmeshes(ctr))
                ' Tolerance 0.0 merges only exactly equal points, so the global tolerance is
                ' applied once, in the global merge.
                Dim cleanedGN = m.Execute(0.0, False)

                _gnmeshes(ctr).Points = cleanedGN.Points
                _gnmeshes(ctr).Mesh = cleanedGN.Mesh
            Next

            Return _gnmeshes

        End Function


        Private Function ApplyCenterOffset() As Vector3d

            Dim bbox3d As New BoundingBox3d
            For Each x In _gnmeshes
                For Each xx In x.Points
                    bbox3d.Combine(xx.X, xx.Y, xx.Z)
                Next
            Next

            Dim Offset = bbox3d.Midpoint
            Offset.Round(0)

            'Corner offset subtraction
            For Each x In _gnmeshes
                For Each xx In x.Points
                    Dim q = xx - Offset
                Next
            Next

            Return Offset
        End Function

        Private Sub RestoreCenterOffset(ByVal meshList As List(Of SYMENIAEntities.GeometryNode), ByVal offset As Vector3d)
            'Corner offset subtraction
            For Each x In meshList
                For Each xx As Vector3d In x.Points
                    Dim q = xx + offset
                Next
            Next
        End Sub

        ''' <summary>
        ''' This function removes mulitple objects of like nodes. So in essence, it creates a mesh object with surfaces that share a like
        ''' distance that is greater than the Global Merge distance. So in essence, we have all of the lines that share a like
        ''' line, surface etc.
        ''' </summary>
        ''' <param name="mesh">The mesh to remove duplicate lines, et from.</param>
        ''' <returns>A Mesh without any duplicate objects.</returns>
        Private Function removeDuplicateElements(ByVal mesh As SYMENIAEntities.GeometryNode) As SYMENIAEntities.GeometryNode

            Dim cleanMeshList As New List(Of Integer)
            Dim discoverdNodes As New SortedDictionary(Of Integer, List(Of List(Of Integer)))

            ' Mesh is a flat triangle list with three indices per triangle, so its count must be a
            ' multiple of 3.
            For xCtr = 0 To mesh.Mesh.Count - 1 Step 3

                Dim xNode1 As Integer = mesh.Mesh.Item(xCtr)
                Dim xNode2 As Integer = mesh.Mesh.Item(xCtr + 1)
                Dim xNode3 As Integer = mesh.Mesh.Item(xCtr + 2)

                Dim nodesList As New List(Of Integer) From {
                                    xNode1, xNode2, xNode3
                                }

                ' The sorted copy makes vertex order irrelevant when comparing. The output keeps
                ' the original order, and so the winding.
                nodesList.Sort()

                ' Triangles are grouped by their smallest vertex, and the first triangle with a
                ' new smallest vertex is always kept.
                If Not discoverdNodes.Keys.Contains(nodesList.Item(0)) Then
                    Dim lstNodesThatHaveNode As New List(Of List(Of Integer))
                    lstNodesThatHaveNode.Add(nodesList)
                    discoverdNodes.Add(nodesList.Item(0), lstNodesThatHaveNode)

                    cleanMeshList.AddRange(New Integer() {xNode1, xNode2, xNode3})
                Else

                    Dim lstNodesThatHaveNode = discoverdNodes.Item(nodesList.Item(0))

                    For Each node In lstNodesThatHaveNode

                        If Not node.Item(1) = nodesList.Item(1) OrElse
                        Not node.Item(2) = nodesList.Item(2) Then

                            If Not node.Item(1) = nodesList.Item(2) OrElse
                        Not node.Item(2) = nodesList.Item(1) Then
                                lstNodesThatHaveNode.Add(nodesList)
                                discoverdNodes.Item(nodesList.Item(0)) = lstNodesThatHaveNode
                                cleanMeshList.AddRange(New Integer() {xNode1, xNode2, xNode3})
                                Exit For
                            End If

                        End If
                    Next

                End If

            Next

            ' The node's Mesh is replaced in place, and the same object is returned.
            mesh.Mesh = cleanMeshList
            Return mesh
        End Function

    End Class

End Namespace
