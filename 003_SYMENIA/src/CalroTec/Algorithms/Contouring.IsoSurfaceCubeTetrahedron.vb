Imports System.Drawing.Imaging
Imports System.Windows
Imports Newtonsoft.Json
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIABaseClass
Imports SYMENIA.SVSFEModels
Imports SYMENIA.Utility
Namespace CalroTec.Algorithms
    Partial Public Class Contouring
        Partial Private Class ContouringCalculator
            'Calculate cube data
            '
            'X
            '|   4 ------ 8
            '|  /|       /|
            '| / |      / |
            '5 ------6   |
            '|  3-----|---7
            '| /      |  /
            '|/       | /
            '1 ------ 2 ---->Y
            Public Shared Sub CalculateIsoSurface_Cube(ByVal fill As ContourFilld, ByVal settings As SYMENIAContourSettings, ByVal contourValue As Single(), ByVal deltaX As Single, ByVal deltaY As Single, ByVal deltaZ As Single, ByVal regionNumber As Integer, ByVal gridX As ArrayList, ByVal gridY As ArrayList, ByVal gridZ As ArrayList, ByVal dataValueList As ArrayList, ByVal xIndex As Integer, ByVal yIndex As Integer, ByVal zIndex As Integer)
                'Cube is built of six tetrahedra
                'X
                '|   4 ------ 8
                '|  /|       /|
                '| / |      / |
                '5 ------6   |
                '|  3-----|---7
                '| /      |  /
                '|/       | /
                '1 ------ 2 ---->Y
                For tetrahedronIter As Integer = 0 To 5
                    'Dimensions: ContourValue, node index (4 nodes per triangle - the last one is used to store original node index and its data value), node info (x, y, z)
                    Dim vcTriangles(contourValue.Length - 1, 3, 2) As Single
                    'Each contour value has 4 nodes
                    Dim vTrianglesValues(contourValue.Length - 1) As Integer
                    '3 corners of a triangle. Each corner has its 3D coordinates (3)
                    Dim trianglesXYZ(2, 2) As Single
                    '3 corners of a triangle. Each corner has 1 data value
                    Dim trianglesValues(2) As Single
                    ' Each tetrahedron gives four triangles, so one cube passes 6 × 4 = 24
                    ' triangles on. vcTriangles and vTrianglesValues are created once per
                    ' tetrahedron and handed to all four of its triangles. Whatever the triangle
                    ' routine leaves in them is therefore seen by the next face of the same
                    ' tetrahedron. Moving their allocation into or out of this loop changes that.
                    For vertexIter As Integer = 0 To 3
                        'Make single triangle
                        For threeVertexesIter As Integer = 0 To 2
                            'ALWAYS use the same sequence of three vertexes for ALL tetrahedron (0 - 1 - 2)
                            'This sequence determines the orientation of the triangle, and we want all triangles
                            'to be oriented the same way
                            Dim value As Single
                            ' Grid values are laid out with x fastest, then y, then z: index =
                            ' nx*ny*z + nx*y + x. With nx = 10, ny = 5 and node (x 2, y 3, z 1)
                            ' this gives 50 + 30 + 2 = 82. Each element must be an
                            ' SYMENIAInitialConditions.DATA_VALUE, or the cast throws.
                            value = CSng(CType(dataValueList(gridX.Count * gridY.Count * (zIndex + ContouringTables.caseCubeTetrahedra(tetrahedronIter, vertexIter, threeVertexesIter, 2)) + gridX.Count * (yIndex + ContouringTables.caseCubeTetrahedra(tetrahedronIter, vertexIter, threeVertexesIter, 1)) + xIndex + ContouringTables.caseCubeTetrahedra(tetrahedronIter, vertexIter, threeVertexesIter, 0)), SVSFEModels.SYMENIAInitialConditions.DATA_VALUE).Value)
                            ' Table offsets are added to xIndex, yIndex and zIndex. The caller
                            ' must keep every index plus offset inside the grid on that axis,
                            ' otherwise the ArrayList access throws.
                            trianglesXYZ(threeVertexesIter, 0) = CType(gridX(xIndex + ContouringTables.caseCubeTetrahedra(tetrahedronIter, vertexIter, threeVertexesIter, 0)), Single)
                            trianglesXYZ(threeVertexesIter, 1) = CType(gridY(yIndex + ContouringTables.caseCubeTetrahedra(tetrahedronIter, vertexIter, threeVertexesIter, 1)), Single)
                            trianglesXYZ(threeVertexesIter, 2) = CType(gridZ(zIndex + ContouringTables.caseCubeTetrahedra(tetrahedronIter, vertexIter, threeVertexesIter, 2)), Single)
                            trianglesValues(threeVertexesIter) = value
                        Next
                        'Sorcery
                        CalculateIsoSurface_Triangle(fill, settings, contourValue, deltaX, deltaY, deltaZ, regionNumber, vcTriangles, vTrianglesValues, trianglesXYZ, trianglesValues)
                    Next
                Next
            End Sub
            '
            'X
            '|   4 ------ 8
            '|  /|       /|
            '| / |      / |
            '5 ------6   |
            '|  3-----|---7
            '| /      |  /
            '|/       | /
            '1 ------ 2 ---->Y
            Public Shared Sub CalculateIsoSurface_Cube(ByVal fill As ContourFilld, ByVal settings As SYMENIAContourSettings, ByVal contourValue As Double(), ByVal deltaX As Double, ByVal deltaY As Double, ByVal deltaZ As Double, ByVal regionNumber As Integer, ByVal gridX As Double(), ByVal gridY As Double(), ByVal gridZ As Double(), ByVal dataValueList As Double(), ByVal xIndex As Integer, ByVal yIndex As Integer, ByVal zIndex As Integer)
                'Cube is built of six tetrahedra
                'X
                '|   4 ------ 8
                '|  /|       /|
                '| / |      / |
                '5 ------6   |
                '|  3-----|---7
                '| /      |  /
                '|/       | /
                '1 ------ 2 ---->Y
                For tetrahedronIter As Integer = 0 To 5
                    'Dimensions: ContourValue, node index (4 nodes per triangle - the last one is used to store original node index and its data value), node info (x, y, z)
                    Dim vcTriangles(contourValue.Length - 1, 3, 2) As Double
                    'Each contour value has 4 nodes
                    Dim vTrianglesValues(contourValue.Length - 1) As Integer
                    '3 corners of a triangle. Each corner has its 3D coordinates (3)
                    Dim trianglesXYZ(2, 2) As Double
                    '3 corners of a triangle. Each corner has 1 data value
                    Dim trianglesValues(2) As Double
                    ' The split is the same as in the single-precision overload: 24 triangles per
                    ' cube. vcTriangles and vTrianglesValues are shared only by the four faces of
                    ' one tetrahedron.
                    For vertexIter As Integer = 0 To 3
                        'Make single triangle
                        For threeVertexesIter As Integer = 0 To 2
                            'ALWAYS use the same sequence of three vertexes for ALL tetrahedron (0 - 1 - 2)
                            'This sequence determines the orientation of the triangle, and we want all triangles
                            'to be oriented the same way
                            Dim value As Double
                            ' The layout is the same, with x fastest, so dataValueList must hold
                            ' gridX.Length * gridY.Length * gridZ.Length values in that order.
                            ' With nx = 10, ny = 5, node (2, 3, 1) is at 82.
                            value = dataValueList(gridX.Length * gridY.Length * ((zIndex + ContouringTables.caseCubeTetrahedra(tetrahedronIter, vertexIter, threeVertexesIter, 2))) + gridX.Length * ((yIndex + ContouringTables.caseCubeTetrahedra(tetrahedronIter, vertexIter, threeVertexesIter, 1))) + xIndex + ContouringTables.caseCubeTetrahedra(tetrahedronIter, vertexIter, threeVertexesIter, 0))
                            ' As in the single-precision overload, each index plus its table
                            ' offset must stay below the array length on that axis, or the access
                            ' throws.
                            trianglesXYZ(threeVertexesIter, 0) = CType(gridX(xIndex + ContouringTables.caseCubeTetrahedra(tetrahedronIter, vertexIter, threeVertexesIter, 0)), Double)
                            trianglesXYZ(threeVertexesIter, 1) = CType(gridY(yIndex + ContouringTables.caseCubeTetrahedra(tetrahedronIter, vertexIter, threeVertexesIter, 1)), Double)
                            trianglesXYZ(threeVertexesIter, 2) = CType(gridZ(zIndex + ContouringTables.caseCubeTetrahedra(tetrahedronIter, vertexIter, threeVertexesIter, 2)), Double)
                            trianglesValues(threeVertexesIter) = value
                        Next
                        'Sorcery
                        CalculateIsoSurface_Triangle(fill, settings, contourValue, deltaX, deltaY, deltaZ, regionNumber, vcTriangles, vTrianglesValues, trianglesXYZ, trianglesValues)
                    Next
                Next
            End Sub
            'Calculate tetrahedron data
            '
            'X
            '|    1
            '|   /|\
            '|  / | \
            '| /  |  \
            '|/   |   \
            '2 ------ \
            '|\   |    \
            '| \  |     \
            '|  \ |      \
            '|   \|       \
            '|    3 ------ 4 ------->Y
            '  \ *.|      /
            '   \   |*   /
            '    \  |  .*
            '     \ | /   *
            '      \|/      *
            '       5 --------- 6
            Public Shared Sub CalculateIsoSurface_Tetrahedron(ByVal fill As ContourFilld, ByVal settings As SYMENIAContourSettings, ByVal contourValue As Single(), ByVal deltaX As Single, ByVal deltaY As Single, ByVal deltaZ As Single, ByVal regionNumber As Integer, ByVal nodesInfo As Single(,), ByVal varIndex As Integer, ByVal xIndex As Integer, ByVal yIndex As Integer, ByVal zIndex As Integer, ByVal cellNodeIDs As Integer(,), ByVal cellIndex As Integer, ByVal faceIndex As Integer, ByVal useAllFaces As Boolean)
                'Dimensions: ContourValue, node index (4 nodes per triangle - the last one is used to store original node index and its data value), node info (x, y, z)
                Dim vcTriangles(contourValue.Length - 1, 3, 2) As Single
                'Each contour value has 4 nodes
                Dim vTrianglesValues(contourValue.Length - 1) As Integer
                '3 corners of a triangle. Each corner has its 3D coordinates (3)
                Dim trianglesXYZ(2, 2) As Single
                '3 corners of a triangle. Each corner has 1 data value
                Dim trianglesValues(2) As Single
                ' nodesInfo holds one row per node. xIndex, yIndex, zIndex and varIndex select its
                ' columns, whereas in the cube methods they are grid positions. vcTriangles and
                ' vTrianglesValues are shared by every face handled in this one call.
                Dim currentCellNodeId1 As Integer
                Dim currentCellNodeId2 As Integer
                Dim currentCellNodeId3 As Integer
                Dim currentCellNodeId4 As Integer
                ' Node IDs in cellNodeIDs are 1-based, and subtracting 1 gives the row in
                ' nodesInfo. An ID of 0 becomes -1, and the row access throws.
                currentCellNodeId1 = cellNodeIDs(cellIndex, 0) - 1
                currentCellNodeId2 = cellNodeIDs(cellIndex, 1) - 1
                currentCellNodeId3 = cellNodeIDs(cellIndex, 2) - 1
                currentCellNodeId4 = cellNodeIDs(cellIndex, 3) - 1
                'Tetrgone can have up to 4 triangular faces
                'Calculate contour for each triangle on XY plane
                'Every face creates one triangle
                For triangleIter = 0 To 3
                    'Calculate the surface only if user requested all faces, or if the current face is the one requested
                    If (triangleIter = faceIndex OrElse useAllFaces) Then
                        'Calculate contour for the specified face
                        Select Case triangleIter
                            ' When useAllFaces is False, only the face equal to faceIndex is
                            ' computed, and a faceIndex outside 0 to 3 yields no triangles. When
                            ' useAllFaces is True, faceIndex is ignored.
                            Case 0
                                '1 - 2 - 3
                                trianglesXYZ(0, 0) = nodesInfo(currentCellNodeId1, xIndex)
                                trianglesXYZ(0, 1) = nodesInfo(currentCellNodeId1, yIndex)
                                trianglesXYZ(0, 2) = nodesInfo(currentCellNodeId1, zIndex)
                                trianglesXYZ(1, 0) = nodesInfo(currentCellNodeId2, xIndex)
                                trianglesXYZ(1, 1) = nodesInfo(currentCellNodeId2, yIndex)
                                trianglesXYZ(1, 2) = nodesInfo(currentCellNodeId2, zIndex)
                                trianglesXYZ(2, 0) = nodesInfo(currentCellNodeId3, xIndex)
                                trianglesXYZ(2, 1) = nodesInfo(currentCellNodeId3, yIndex)
                                trianglesXYZ(2, 2) = nodesInfo(currentCellNodeId3, zIndex)
                                trianglesValues(0) = nodesInfo(currentCellNodeId1, varIndex)
                                trianglesValues(1) = nodesInfo(currentCellNodeId2, varIndex)
                                trianglesValues(2) = nodesInfo(currentCellNodeId3, varIndex)
                            ' Nodes are stored in the order 1, 4, 2, not in the order of the
                            ' label. Across the faces 1-2-3, 1-4-2, 1-3-4 and 2-4-3, every shared
                            ' edge runs one way in one face and the other way in its neighbour, so
                            ' all four faces have the same winding relative to the cell. Swapping
                            ' two corners in any one case flips that face against the other three.
                            Case 1
                                '1 - 2 - 4
                                trianglesXYZ(0, 0) = nodesInfo(currentCellNodeId1, xIndex)
                                trianglesXYZ(0, 1) = nodesInfo(currentCellNodeId1, yIndex)
                                trianglesXYZ(0, 2) = nodesInfo(currentCellNodeId1, zIndex)
                                trianglesXYZ(1, 0) = nodesInfo(currentCellNodeId4, xIndex)
                                trianglesXYZ(1, 1) = nodesInfo(currentCellNodeId4, yIndex)
                                trianglesXYZ(1, 2) = nodesInfo(currentCellNodeId4, zIndex)
                                trianglesXYZ(2, 0) = nodesInfo(currentCellNodeId2, xIndex)
                                trianglesXYZ(2, 1) = nodesInfo(currentCellNodeId2, yIndex)
                                trianglesXYZ(2, 2) = nodesInfo(currentCellNodeId2, zIndex)
                                trianglesValues(0) = nodesInfo(currentCellNodeId1, varIndex)
                                trianglesValues(1) = nodesInfo(currentCellNodeId4, varIndex)
                                trianglesValues(2) = nodesInfo(currentCellNodeId2, varIndex)
                            Case 2
                                '1 - 3 - 4
                                trianglesXYZ(0, 0) = nodesInfo(currentCellNodeId1, xIndex)
                                trianglesXYZ(0, 1) = nodesInfo(currentCellNodeId1, yIndex)
                                trianglesXYZ(0, 2) = nodesInfo(currentCellNodeId1, zIndex)
                                trianglesXYZ(1, 0) = nodesInfo(currentCellNodeId3, xIndex)
                                trianglesXYZ(1, 1) = nodesInfo(currentCellNodeId3, yIndex)
                                trianglesXYZ(1, 2) = nodesInfo(currentCellNodeId3, zIndex)
                                trianglesXYZ(2, 0) = nodesInfo(currentCellNodeId4, xIndex)
                                trianglesXYZ(2, 1) = nodesInfo(currentCellNodeId4, yIndex)
                                trianglesXYZ(2, 2) = nodesInfo(currentCellNodeId4, zIndex)
                                trianglesValues(0) = nodesInfo(currentCellNodeId1, varIndex)
                                trianglesValues(1) = nodesInfo(currentCellNodeId3, varIndex)
                                trianglesValues(2) = nodesInfo(currentCellNodeId4, varIndex)
                            ' The stored order is 2, 4, 3, for the same reason as Case 1. Keep it
                            ' so this face winds the same way as the other three.
                            Case 3
                                '2 - 3 - 4
                                trianglesXYZ(0, 0) = nodesInfo(currentCellNodeId2, xIndex)
                                trianglesXYZ(0, 1) = nodesInfo(currentCellNodeId2, yIndex)
                                trianglesXYZ(0, 2) = nodesInfo(currentCellNodeId2, zIndex)
                                trianglesXYZ(1, 0) = nodesInfo(currentCellNodeId4, xIndex)
                                trianglesXYZ(1, 1) = nodesInfo(currentCellNodeId4, yIndex)
                                trianglesXYZ(1, 2) = nodesInfo(currentCellNodeId4, zIndex)
                                trianglesXYZ(2, 0) = nodesInfo(currentCellNodeId3, xIndex)
                                trianglesXYZ(2, 1) = nodesInfo(currentCellNodeId3, yIndex)
                                trianglesXYZ(2, 2) = nodesInfo(currentCellNodeId3, zIndex)
                                trianglesValues(0) = nodesInfo(currentCellNodeId2, varIndex)
                                trianglesValues(1) = nodesInfo(currentCellNodeId4, varIndex)
                                trianglesValues(2) = nodesInfo(currentCellNodeId3, varIndex)
                        End Select
                        ' Every case overwrites all nine coordinates and all three values, so
                        ' nothing from the previous face reaches this triangle. vcTriangles and
                        ' vTrianglesValues are not reset between faces.
                        CalculateIsoSurface_Triangle(fill, settings, contourValue, deltaX, deltaY, deltaZ, regionNumber, vcTriangles, vTrianglesValues, trianglesXYZ, trianglesValues)
                    End If
                Next
            End Sub
            'Calculate tetrahedron data
            '
            'X
            '|    1
            '|   /|\
            '|  / | \
            '| /  |  \
            '|/   |   \
            '2 ------ \
            '|\   |    \
            '| \  |     \
            '|  \ |      \
            '|   \|       \
            '|    3 ------ 4 ------->Y
            '  \ *.|      /
            '   \   |*   /
            '    \  |  .*
            '     \ | /   *
            '      \|/      *
            '       5 --------- 6
            Public Shared Sub CalculateIsoSurface_Tetrahedron(ByVal fill As ContourFilld, ByVal settings As SYMENIAContourSettings, ByVal contourValue As Double(), ByVal deltaX As Double, ByVal deltaY As Double, ByVal deltaZ As Double, ByVal regionNumber As Integer, ByVal nodesInfo As Double(,), ByVal varIndex As Integer, ByVal xIndex As Integer, ByVal yIndex As Integer, ByVal zIndex As Integer, ByVal cellNodeIDs As Integer(,), ByVal cellIndex As Integer, ByVal faceIndex As Integer, ByVal useAllFaces As Boolean)
                'Dimensions: ContourValue, node index (4 nodes per triangle - the last one is used to store original node index and its data value), node info (x, y, z)
                Dim vcTriangles(contourValue.Length - 1, 3, 2) As Double
                'Each contour value has 4 nodes
                Dim vTrianglesValues(contourValue.Length - 1) As Integer
                '3 corners of a triangle. Each corner has its 3D coordinates (3)
                Dim trianglesXYZ(2, 2) As Double
                '3 corners of a triangle. Each corner has 1 data value
                Dim trianglesValues(2) As Double
                ' nodesInfo rows are nodes, and the index parameters are column numbers. The
                ' working arrays are shared by all faces handled in this call.
                Dim currentCellNodeId1 As Integer
                Dim currentCellNodeId2 As Integer
                Dim currentCellNodeId3 As Integer
                Dim currentCellNodeId4 As Integer
                ' Node IDs are 1-based, as in the single-precision overload. An ID of 0 gives -1
                ' and the row access throws.
                currentCellNodeId1 = cellNodeIDs(cellIndex, 0) - 1
                currentCellNodeId2 = cellNodeIDs(cellIndex, 1) - 1
                currentCellNodeId3 = cellNodeIDs(cellIndex, 2) - 1
                currentCellNodeId4 = cellNodeIDs(cellIndex, 3) - 1
                'Tetrgone can have up to 4 triangular faces
                'Calculate contour for each triangle on XY plane
                'Every face creates one triangle
                For triangleIter = 0 To 3
                    'Calculate the surface only if user requested all faces, or if the current face is the one requested
                    If (triangleIter = faceIndex OrElse useAllFaces) Then
                        'Calculate contour for the specified face
                        Select Case triangleIter
                            ' Face selection follows the same rule as above. A faceIndex outside 0
                            ' to 3 with useAllFaces False produces nothing.
                            Case 0
                                '1 - 2 - 3
                                trianglesXYZ(0, 0) = nodesInfo(currentCellNodeId1, xIndex)
                                trianglesXYZ(0, 1) = nodesInfo(currentCellNodeId1, yIndex)
                                trianglesXYZ(0, 2) = nodesInfo(currentCellNodeId1, zIndex)
                                trianglesXYZ(1, 0) = nodesInfo(currentCellNodeId2, xIndex)
                                trianglesXYZ(1, 1) = nodesInfo(currentCellNodeId2, yIndex)
                                trianglesXYZ(1, 2) = nodesInfo(currentCellNodeId2, zIndex)
                                trianglesXYZ(2, 0) = nodesInfo(currentCellNodeId3, xIndex)
                                trianglesXYZ(2, 1) = nodesInfo(currentCellNodeId3, yIndex)
                                trianglesXYZ(2, 2) = nodesInfo(currentCellNodeId3, zIndex)
                                trianglesValues(0) = nodesInfo(currentCellNodeId1, varIndex)
                                trianglesValues(1) = nodesInfo(currentCellNodeId2, varIndex)
                                trianglesValues(2) = nodesInfo(currentCellNodeId3, varIndex)
                            ' Stored as 1, 4, 2 so the winding stays consistent with the other
                            ' faces, as in the single-precision Case 1.
                            Case 1
                                '1 - 2 - 4
                                trianglesXYZ(0, 0) = nodesInfo(currentCellNodeId1, xIndex)
                                trianglesXYZ(0, 1) = nodesInfo(currentCellNodeId1, yIndex)
                                trianglesXYZ(0, 2) = nodesInfo(currentCellNodeId1, zIndex)
                                trianglesXYZ(1, 0) = nodesInfo(currentCellNodeId4, xIndex)
                                trianglesXYZ(1, 1) = nodesInfo(currentCellNodeId4, yIndex)
                                trianglesXYZ(1, 2) = nodesInfo(currentCellNodeId4, zIndex)
                                trianglesXYZ(2, 0) = nodesInfo(currentCellNodeId2, xIndex)
                                trianglesXYZ(2, 1) = nodesInfo(currentCellNodeId2, yIndex)
                                trianglesXYZ(2, 2) = nodesInfo(currentCellNodeId2, zIndex)
                                trianglesValues(0) = nodesInfo(currentCellNodeId1, varIndex)
                                trianglesValues(1) = nodesInfo(currentCellNodeId4, varIndex)
                                trianglesValues(2) = nodesInfo(currentCellNodeId2, varIndex)
                            Case 2
                                '1 - 3 - 4
                                trianglesXYZ(0, 0) = nodesInfo(currentCellNodeId1, xIndex)
                                trianglesXYZ(0, 1) = nodesInfo(currentCellNodeId1, yIndex)
                                trianglesXYZ(0, 2) = nodesInfo(currentCellNodeId1, zIndex)
                                trianglesXYZ(1, 0) = nodesInfo(currentCellNodeId3, xIndex)
                                trianglesXYZ(1, 1) = nodesInfo(currentCellNodeId3, yIndex)
                                trianglesXYZ(1, 2) = nodesInfo(currentCellNodeId3, zIndex)
                                trianglesXYZ(2, 0) = nodesInfo(currentCellNodeId4, xIndex)
                                trianglesXYZ(2, 1) = nodesInfo(currentCellNodeId4, yIndex)
                                trianglesXYZ(2, 2) = nodesInfo(currentCellNodeId4, zIndex)
                                trianglesValues(0) = nodesInfo(currentCellNodeId1, varIndex)
                                trianglesValues(1) = nodesInfo(currentCellNodeId3, varIndex)
                                trianglesValues(2) = nodesInfo(currentCellNodeId4, varIndex)
                            ' Stored as 2, 4, 3 to match the winding of the other three faces.
                            Case 3
                                '2 - 3 - 4
                                trianglesXYZ(0, 0) = nodesInfo(currentCellNodeId2, xIndex)
                                trianglesXYZ(0, 1) = nodesInfo(currentCellNodeId2, yIndex)
                                trianglesXYZ(0, 2) = nodesInfo(currentCellNodeId2, zIndex)
                                trianglesXYZ(1, 0) = nodesInfo(currentCellNodeId4, xIndex)
                                trianglesXYZ(1, 1) = nodesInfo(currentCellNodeId4, yIndex)
                                trianglesXYZ(1, 2) = nodesInfo(currentCellNodeId4, zIndex)
                                trianglesXYZ(2, 0) = nodesInfo(currentCellNodeId3, xIndex)
                                trianglesXYZ(2, 1) = nodesInfo(currentCellNodeId3, yIndex)
                                trianglesXYZ(2, 2) = nodesInfo(currentCellNodeId3, zIndex)
                                trianglesValues(0) = nodesInfo(currentCellNodeId2, varIndex)
                                trianglesValues(1) = nodesInfo(currentCellNodeId4, varIndex)
                                trianglesValues(2) = nodesInfo(currentCellNodeId3, varIndex)
                        End Select
                        ' Only trianglesXYZ and trianglesValues are replaced for each face.
                        ' vcTriangles and vTrianglesValues carry over between the faces of this
                        ' cell.
                        CalculateIsoSurface_Triangle(fill, settings, contourValue, deltaX, deltaY, deltaZ, regionNumber, vcTriangles, vTrianglesValues, trianglesXYZ, trianglesValues)
                    End If
                Next
            End Sub
        End Class
    End Class
End Namespace
