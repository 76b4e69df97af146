' Converts parsed SlideBlocks data (vertices, triangular cells, boundary polylines, materials,
' slope limits, cracks, surfaces, water lines and loads) into the front-end model. Some results go
' into the shared XML document ImportSlideFile.MyXML and others into ImportSlideFile.myModel's
' data source. CreateRegions is the core path: GetAllBoundries splits the flat boundary table into
' polylines, RefineExterior closes the exterior, RefineBoundry trims dangling ends, MakeEdges
' turns them into directed edge keys, and GetListNewAlgorithm walks the cells along those keys to
' yield one vertex-number polygon and one material per region. GetIndex keeps a module-wide sorted
' list of issued IDs, so no ID it returns repeats within the process.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF


Namespace SlideConverter


Friend Module Geometry

    ''' <summary>
    ''' Absolute tolerance used only by the second pass of GetIDOfBoundry: a boundary point matches
    ''' a vertex when both the X and Y differences are at most 0.001, so (10.0008, 5) matches vertex
    ''' (10, 5).
    ''' </summary>
    Private Const GEOMETRY_TOLERANCE As Double = 0.001

    ''' <summary>
    ''' Vertex coordinates are kept as their original strings so CreateRegions can write them back
    ''' to XML as text; the ground-edge test converts them with CDbl before comparing.
    ''' </summary>
    Structure SlopePoint
        Dim X As String
        Dim Y As String

    End Structure

    ''' <summary>
    ''' Writes the model extents into the template XML: the bounding-box attributes, every axis node
    ''' that holds a lower or upper X or Y bound, the axis title midpoints, the decimal-digit counts
    ''' and the four children of Model_Dimension. Double.Parse uses the current culture, so the four
    ''' strings must use its decimal separator.
    ''' </summary>
    Friend Sub ProcessBoundries(xMin As String, xMax As String, yMin As String, yMax As String)

        Dim A As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Bounding_Box"
        ' Keys 0, 1, 3 and 4 carry xMin, yMin, xMax and yMax; no entry is made for key 2.
        Dim ar As New Dictionary(Of Integer, String)
        ar.Add(0, xMin)
        ar.Add(1, yMin)
        ar.Add(3, xMax)
        ar.Add(4, yMax)
        ChangeElementAttributes(A, ar)

        ' Nodes in al_1 take xMin, al_2 xMax, al_3 yMin and al_4 yMax. The 3D axis groups also
        ' carry an XMLOriginal variant, so a new axis node has to be added to the list for its
        ' bound. The Y axes' CrossAtValue nodes are here and get xMin, while the X axes'
        ' CrossAtValue nodes are in al_3 and get yMin.
        Dim al_1 As New List(Of String)
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/X0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/XMLdblX0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/XMLnewX0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/X0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/CrossAtValue")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/TitleX0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/XMLdblX0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/XMLnewX0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/X0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/XMLOriginalX0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/XMLdblX0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/XMLnewX0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/X0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/CrossAtValue")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/TitleX0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/XMLOriginalX0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/XMLdblX0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/XMLnewX0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/X0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/XMLOriginalX0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/XMLdblX0")
        al_1.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/XMLnewX0")

        ' B, C, D and E all hold the same Model_Dimension path; only the child index used with
        ' each at the end differs.
        Dim B As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Dimension"
        Dim al_2 As New List(Of String)
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/X1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/XMLdblX1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/XMLnewX1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/X1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/XMLdblX1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/XMLnewX1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/X1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/XMLOriginalX1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/XMLdblX1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/XMLnewX1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/X1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/XMLOriginalX1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/XMLdblX1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/XMLnewX1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/X1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/XMLOriginalX1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/XMLdblX1")
        al_2.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/XMLnewX1")

        Dim C As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Dimension"
        Dim al_3 As New List(Of String)
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/Y0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/CrossAtValue")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/TitleY0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/XMLdblY0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/XMLnewY0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/Y0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/XMLdblY0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/XMLnewY0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/Y0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/CrossAtValue")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/TitleY0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/XMLOriginalY0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/XMLdblY0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/XMLnewY0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/Y0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/XMLOriginalY0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/XMLdblY0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/XMLnewY0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/Y0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/XMLOriginalY0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/XMLdblY0")
        al_3.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/XMLnewY0")


        Dim D As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Dimension"
        Dim al_4 As New List(Of String)
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/Y1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/XMLdblY1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/XMLnewY1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/Y1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/XMLdblY1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/XMLnewY1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/Y1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/XMLOriginalY1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/XMLdblY1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/XMLnewY1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/Y1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/XMLOriginalY1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/XMLnewY1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/XMLdblY1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/Y1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/XMLOriginalY1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/XMLdblY1")
        al_4.Add("/SVSXMLModel/SYMENIA_Front_End_Model/AxisZ3Dinfo/XMLnewY1")
        Dim E As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Model_Dimension"

        ' No path appears in two of the four lists, and none is rewritten by the title and digit
        ' lines below, so the order of these loops does not matter.
        For ij As Integer = 0 To al_1.Count - 1
            ChangeElementNode(al_1(ij), xMin)
        Next

        For ij As Integer = 0 To al_2.Count - 1
            ChangeElementNode(al_2(ij), xMax)
        Next

        For ij As Integer = 0 To al_3.Count - 1
            ChangeElementNode(al_3(ij), yMin)
        Next

        For ij As Integer = 0 To al_4.Count - 1
            ChangeElementNode(al_4(ij), yMax)
        Next

        ' Title positions are centred: xMin 0 and xMax 100 give 50.
        ChangeElementNode("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/TitleX0", ((Double.Parse(xMin) + Double.Parse(xMax)) / 2).ToString)
        ' Digit count is the absolute value of Int(Log10(range)), with Int rounding down: a range
        ' of 100 gives 2, a range of 5 gives 0, and a range of 0.5 gives Log10 of about -0.30, Int
        ' -1, so 1.
        ChangeElementNode("/SVSXMLModel/SYMENIA_Front_End_Model/AxisXinfo/NumberDecimalDigits", Math.Abs(Int(Math.Log10(Double.Parse(xMax) - Double.Parse(xMin)))).ToString)
        ChangeElementNode("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/TitleY0", ((Double.Parse(yMin) + Double.Parse(yMax)) / 2).ToString)
        ChangeElementNode("/SVSXMLModel/SYMENIA_Front_End_Model/AxisYinfo/NumberDecimalDigits", Math.Abs(Int(Math.Log10(Double.Parse(yMax) - Double.Parse(yMin)))).ToString)
        ChangeElementNode("/SVSXMLModel/SYMENIA_Front_End_Model/AxisX3Dinfo/TitleX0", ((Double.Parse(xMin) + Double.Parse(xMax)) / 2).ToString)
        ChangeElementNode("/SVSXMLModel/SYMENIA_Front_End_Model/AxisY3Dinfo/TitleY0", ((Double.Parse(yMin) + Double.Parse(yMax)) / 2).ToString)

        ' Model_Dimension children 0 to 3 receive xMin, xMax, yMin and yMax in that order.
        ChangeElementNodeChildN(B, xMin, 0)
        ChangeElementNodeChildN(C, xMax, 1)
        ChangeElementNodeChildN(D, yMin, 2)
        ChangeElementNodeChildN(E, yMax, 3)

    End Sub

    ''' <summary>
    ''' Builds the region, edge and ground-surface-edge XML from the cell mesh. GetListNewAlgorithm
    ''' returns polygons of vertex numbers and their materials, and the vertices dictionary turns
    ''' them into coordinates. Polygon i is written into Region node i, so the template starts with
    ''' one Region node, from which every later region is cloned. The edge list then receives one
    ''' entry per polygon side, so a side shared by two regions is written once for each.
    ''' </summary>
    Friend Sub CreateRegions(vs As SlideBlocks.Vertices, cs As SlideBlocks.Cells, ginfos As SlideBlocks.GeometryInfos, matInfos As SlideBlocks.MaterialTypes)
        Dim regionXmlId As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Regions"
        Dim edgeLocation As String = "/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/Edges"
        Dim groundEdgeLocation As String = "/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/GroundSurfaceEdges"
        Dim vertices As New Dictionary(Of String, SlopePoint)
        Dim OrderedPolygonMats As New List(Of String)
        ' This is a separate copy of the exterior. GetAllBoundries builds new lists on every call,
        ' so closing this copy with RefineExterior does not touch the copy GetListNewAlgorithm
        ' makes. Item 0 is taken as the exterior boundary.
        Dim exboud As SlideBlocks.GeometryInfos = GetAllBoundries(ginfos, vs).Item(0)
        RefineExterior(exboud)

        ' Maps each vertex number to its coordinate strings. Dictionary.Add throws if two vertices
        ' share a number, and a polygon entry that is not a key throws KeyNotFoundException in the
        ' lookups below.
        For i As Integer = 0 To vs.Numbers.Count - 1
            Dim SPoint As SlopePoint
            SPoint.X = vs.Xs(i)
            SPoint.Y = vs.Ys(i)
            vertices.Add(vs.Numbers(i), SPoint)
        Next

        'Get ordered lists of vertex numbers defining geometry
        Dim OrderedPolygons As List(Of List(Of String)) = GetListNewAlgorithm(vs, cs, ginfos, OrderedPolygonMats)

        Dim regionNameNode As String = "RegionName"
        ' Selected once before the loop and indexed by i, so entry i has to be the Region node
        ' that polygon i is written into.
        Dim xmlRegionList As Xml.XmlNodeList = ImportSlideFile.MyXML.SelectNodes("/SVSXMLModel/SYMENIA_Front_End_Model/Regions/Region")

        For i As Integer = 0 To OrderedPolygons.Count - 1

            ' Region names are 1-based: the third polygon becomes R3, with ID 3 on its cloned
            ' node.
            Dim RegionID As String = "R" & (i + 1).ToString
            ' Region 1 reuses the template's first Region node. Each later one is cloned from node
            ' 0 with a new ID and a ShapeIndex from GetIndex, which keeps node i in step with
            ' polygon i.
            If i > 0 Then
                Dim cloneRegionAttr As New Dictionary(Of String, String)
                cloneRegionAttr.Add("ID", (i + 1).ToString)
                Dim cloneRegionChildAttr As New Dictionary(Of String, String)
                cloneRegionChildAttr.Add("ShapeIndex", CStr(GetIndex()))
                CloneXmlChildNode(regionXmlId, 0, "Region", cloneRegionAttr, cloneRegionChildAttr)

            End If
            ChangeElementNodeChildOfChildN(regionXmlId, i, regionNameNode, RegionID)

            Dim ListxPoint As New List(Of String)
            Dim ListyPoint As New List(Of String)

            For J As Integer = 0 To OrderedPolygons(i).Count - 1
                ListxPoint.Add(vertices(OrderedPolygons(i).Item(J)).X)
                ListyPoint.Add(vertices(OrderedPolygons(i).Item(J)).Y)
            Next

            ' Coordinates are passed in the order GetListNewAlgorithm traced the outline.
            ChangePolygonElementValues(regionXmlId, i, ListxPoint.ToArray, ListyPoint.ToArray)

            ' The material recorded for polygon i is looked up by position in SoilNames, and that
            ' position selects the Soil node whose first attribute becomes the region's SoilID_2D.
            ' When the name is absent, IndexOf gives -1 and SoilID_2D keeps its template or cloned
            ' text.
            Dim soilIndex As Integer = matInfos.SoilNames.IndexOf(OrderedPolygonMats(i))

            If soilIndex >= 0 Then
                xmlRegionList.Item(i).SelectSingleNode("SoilID_2D").InnerText = ImportSlideFile.MyXML.SelectNodes("/SVSXMLModel/SYMENIA_Front_End_Model/Soils/Soil").Item(soilIndex).Attributes(0).Value
            End If
        Next
        ' create edges
        Dim EdgeCount As Integer = 0

        Dim allEdges As New List(Of Integer)
        allEdges.Clear()

        ' Side k of a polygon runs from vertex k to vertex (k + 1) Mod Count, which closes the
        ' ring: polygon 1, 2, 3 yields 1-2, 2-3 and 3-1. EdgeCount is a running 1-based number
        ' across all polygons.
        For i As Integer = 0 To OrderedPolygons.Count - 1
            For j As Integer = 0 To OrderedPolygons(i).Count - 1

                EdgeCount = EdgeCount + 1
                ' The first three edges go into EL nodes already present. Each further edge first
                ' clones node 0 and is then written at index EdgeCount - 1.
                If EdgeCount > 3 Then
                    CloneXmlChildNode(edgeLocation, 0, "EL")
                End If

                Dim edgeListX As New List(Of String)
                Dim edgeListY As New List(Of String)

                edgeListX.Add(vertices(OrderedPolygons(i).Item(j)).X)
                edgeListX.Add(vertices(OrderedPolygons(i).Item((j + 1) Mod OrderedPolygons(i).Count)).X)
                edgeListY.Add(vertices(OrderedPolygons(i).Item(j)).Y)
                edgeListY.Add(vertices(OrderedPolygons(i).Item((j + 1) Mod OrderedPolygons(i).Count)).Y)
                ChangeEdgeElementValues(edgeLocation, EdgeCount - 1, edgeListX.ToArray, edgeListY.ToArray)

            Next

        Next

        ' The second pass recounts the same running edge numbers to find the sides that lie on the
        ' exterior. Because RefineExterior closed exboud, the pairs k, k + 1 for k up to Count - 2
        ' include the last-to-first side.
        EdgeCount = 0
        Dim gedgeCount As Integer = 0

        For i As Integer = 0 To OrderedPolygons.Count - 1
            For j As Integer = 0 To OrderedPolygons(i).Count - 1

                EdgeCount = EdgeCount + 1

                For k As Integer = 0 To exboud.Vertex_X.Count - 2

                    ' A match needs exact Double equality after CDbl on the stored strings, and
                    ' the same direction: side a-b matches only if the exterior lists a and then b
                    ' consecutively, and b-a does not match.
                    If exboud.Vertex_X(k) = CDbl(vertices(OrderedPolygons(i).Item(j)).X) And exboud.Vertex_Y(k) = CDbl(vertices(OrderedPolygons(i).Item(j)).Y) And exboud.Vertex_X(k + 1) = CDbl(vertices(OrderedPolygons(i).Item((j + 1) Mod OrderedPolygons(i).Count)).X) And exboud.Vertex_Y(k + 1) = CDbl(vertices(OrderedPolygons(i).Item((j + 1) Mod OrderedPolygons(i).Count)).Y) Then
                        gedgeCount = gedgeCount + 1
                        ' A matching side has its edge entry flagged through SetInnerFlag and gets
                        ' a ground-edge entry holding its 1-based edge number. As with the EL
                        ' nodes, the first three GL nodes are reused and later ones are cloned.
                        SetInnerFlag(edgeLocation, EdgeCount - 1)
                        If gedgeCount > 3 Then CloneXmlChildNode(groundEdgeLocation, 0, "GL")
                        ChangeOuterEdgeValues(groundEdgeLocation, gedgeCount - 1, EdgeCount)

                    End If
                Next
            Next
        Next

    End Sub

    ''' <summary>
    ''' Traces region outlines through the triangle mesh. Each cell string "a,b,c" is a triangle
    ''' with directed sides a-b, b-c and c-a, and the keys from MakeEdges mark where an outline
    ''' runs. From a starting cell, the walk pivots around the last outline vertex, lastvx, crossing
    ''' to the neighbour across any non-outline side and appending vertices along outline sides
    ''' until it returns to the first vertex. vpos holds each cell's state: 0 unclaimed, rn claimed
    ''' this round, a smaller positive value owned by an earlier region, -1 set aside.
    ''' </summary>
    Friend Function GetListNewAlgorithm(vs As SlideBlocks.Vertices, cs As SlideBlocks.Cells, ginfos As SlideBlocks.GeometryInfos, ByRef materialIDs As List(Of String)) As List(Of List(Of String))
        ' Item 0, the exterior, is closed into a ring; every other boundary only loses dangling
        ' end points, so its edges stay open.
        Dim allb As List(Of SlideBlocks.GeometryInfos) = GetAllBoundries(ginfos, vs)
        Dim exboud As SlideBlocks.GeometryInfos = allb.Item(0)
        Dim corExt As List(Of SlideBlocks.GeometryInfos) = New List(Of SlideBlocks.GeometryInfos)
        Dim corBoud As SlideBlocks.GeometryInfos

        RefineExterior(exboud)
        corExt.Add(exboud)
        For i As Integer = 1 To allb.Count - 1
            corBoud = RefineBoundry(allb(i), allb, i)
            corExt.Add(corBoud)
        Next

        ' Exterior sides are one-way keys and interior sides two-way (see MakeEdges), so an
        ' exterior side counts only when crossed in its listed direction.
        Dim edges As List(Of String) = MakeEdges(corExt)

        Dim allPolygons As New List(Of List(Of String))
        Dim currentPolygon As New List(Of String)
        Dim vpos As New List(Of Integer)
        Dim nextRound As Boolean

        ' One state slot per cell, all starting at 0.
        For i As Integer = 0 To cs.Vertices.Count - 1
            vpos.Add(0)
        Next

        nextRound = True
        Dim newN As Integer = 0
        Dim NewN2 As Integer = 0
        Dim newCount As Integer = 0
        Dim newVertices As String = ""
        Dim rn As Integer = 1
        ' The first region pivots on the first vertex of cell 0.
        Dim lastvx As String = cs.Vertices.Item(0).Split(",")(0)
        Dim firstRound As Boolean = True
        Dim nextCellCounter As Integer = -1
        Dim nextCellIndex As Integer = 0

        ' Runs while some cell is unclaimed or claimed by the current round; cells set to -1 or
        ' owned by earlier regions no longer keep it going.
        Do While SearchNotFinished(vpos, rn)
            newCount = newCount + 1
            ' Guard for a walk that never closes: more than 20 iterations per cell aborts the
            ' import, for example at iteration 2001 with 100 cells.
            If newCount > vpos.Count * 20 Then
                Throw New NotSupportedException("There is an error in the SLIDE geometry that is preventing proper import. Please fix the original data and retry.")
            End If
            If nextRound Then

                ' newN is 0 at the start of each region and right after Correct, and the cell
                ' index is reset to 0 then.
                If newN = 0 Then NewN2 = 0

                ' Region 1 starts at cell NewN2, which is 0 at first and later the neighbour
                ' FindCell found. For later regions the first step takes the lowest unclaimed cell
                ' and pivots on its first vertex, and further steps use the neighbour cell.
                If rn = 1 Then
                    firstRound = False
                    newVertices = cs.Vertices.Item(NewN2)
                Else

                    If firstRound Then

                        nextCellCounter = FindNextCellIndex(vpos, rn)
                        NewN2 = nextCellCounter
                        ' No unclaimed cell is left, so the walk ends; any partial polygon is
                        ' added after the loop.
                        If nextCellCounter = -1 Then
                            Exit Do
                        End If
                        newVertices = cs.Vertices.Item(nextCellCounter)
                        lastvx = newVertices.Split(",")(0)
                        firstRound = False

                    Else
                        newVertices = cs.Vertices.Item(NewN2)
                    End If

                End If

                Dim v1 As String = newVertices.Split(",")(0)
                Dim v2 As String = newVertices.Split(",")(1)
                Dim v3 As String = newVertices.Split(",")(2)

                ' Rotates the triangle so v1 is the pivot, keeping its winding, which makes v1-v2
                ' the side leaving the pivot.
                ReorderV1V2V3(v1, v2, v3, lastvx)

                ' v1-v2 is an outline side. The first such side seeds the polygon with v1, and v2
                ' is then appended unless it is already present.
                If edges.Contains(v1 & "-" & v2) AndAlso nextRound <> False Then
                    If currentPolygon.Count = 0 Then
                        currentPolygon.Add(v1)
                        vpos.Item(NewN2) = rn
                        lastvx = v2
                    End If

                    If Not currentPolygon.Contains(v2) Then
                        currentPolygon.Add(v2)
                        vpos(NewN2) = rn
                        lastvx = v2
                    Else
                        ' Reaching a vertex already in the polygon ends the region. It is a proper
                        ' close only when that vertex is the first one; otherwise a
                        ' self-intersection is logged with the coordinates found by using the
                        ' vertex number as a 1-based index into vs.
                        If currentPolygon.Item(0) <> v2 Then
                            ImportSlideFile.MakeLog("Region R" & rn.ToString & " contains a self-intersection at (" & vs.Xs(CInt(v2) - 1).ToString & "," & vs.Ys(CInt(v2) - 1).ToString & "). This is not a valid region definition and will prevent the geometry for this region from being imported correctly.")
                        End If
                        nextRound = False

                    End If

                    ' After v2 the walk continues along v2-v3 and then v3-v1 while those are also
                    ' outline sides, so one triangle can add up to three vertices.
                    If edges.Contains(v2 & "-" & v3) AndAlso nextRound <> False Then

                        If Not currentPolygon.Contains(v3) Then
                            currentPolygon.Add(v3)

                            vpos(NewN2) = rn
                            lastvx = v3
                        Else
                            If currentPolygon.Item(0) <> v3 Then
                                ImportSlideFile.MakeLog("Region R" & rn.ToString & " contains a self-intersection at (" & vs.Xs(CInt(v3) - 1).ToString & "," & vs.Ys(CInt(v3) - 1).ToString & "). This is not a valid region definition and will prevent the geometry for this region from being imported correctly.")
                            End If
                            nextRound = False

                        End If

                        If edges.Contains(v3 & "-" & v1) AndAlso nextRound <> False Then

                            If Not currentPolygon.Contains(v1) Then
                                currentPolygon.Add(v1)
                                vpos(NewN2) = rn
                                lastvx = v1
                            Else
                                If currentPolygon.Item(0) <> v1 Then
                                    ImportSlideFile.MakeLog("Region R" & rn.ToString & " contains a self-intersection at (" & vs.Xs(CInt(v1) - 1).ToString & "," & vs.Ys(CInt(v1) - 1).ToString & "). This is not a valid region definition and will prevent the geometry for this region from being imported correctly.")
                                End If
                                nextRound = False

                            End If

                        Else
                            ' v3-v1 is not an outline side. The pivot becomes v3, this cell is
                            ' claimed, and the walk moves to the cell holding the reverse side
                            ' v1-v3; if no cell holds it, the region stops.
                            lastvx = v3
                            vpos(NewN2) = rn
                            If Not FindCell(v1 & "-" & v3, cs, NewN2) Then
                                nextRound = False
                            End If
                            ' The neighbour's state decides the next step. If an earlier region
                            ' owns it, Correct relabels this round's cells with that region's
                            ' number and restarts with an empty polygon. If this round already
                            ' visited it before any outline side was found, it is set to -1 and
                            ' firstRound is raised. Otherwise it is claimed for this region.
                            If vpos(NewN2) > 0 And vpos(NewN2) < rn AndAlso nextRound <> False Then
                                Correct(rn, vpos, NewN2, currentPolygon, firstRound, newN)
                            ElseIf vpos(NewN2) = rn And currentPolygon.Count = 0 Then
                                vpos(NewN2) = -1
                                firstRound = True
                            ElseIf nextRound Then
                                vpos(NewN2) = rn
                            End If
                        End If

                    Else
                        ' v2-v3 is not an outline side: the pivot is v2 and the walk moves to the
                        ' cell holding v3-v2, with the same state checks as the v3-v1 case.
                        lastvx = v2
                        vpos(NewN2) = rn
                        If Not FindCell(v3 & "-" & v2, cs, NewN2) Then
                            nextRound = False
                        End If
                        If vpos(NewN2) > 0 And vpos(NewN2) < rn AndAlso nextRound <> False Then
                            Correct(rn, vpos, NewN2, currentPolygon, firstRound, newN)

                        ElseIf vpos(NewN2) = rn And currentPolygon.Count = 0 Then
                            vpos(NewN2) = -1
                            firstRound = True
                        ElseIf nextRound Then
                            vpos(NewN2) = rn
                        End If
                    End If

                Else
                    ' v1-v2 is not an outline side, so nothing is appended: the pivot stays v1 and
                    ' the walk turns to the cell holding v2-v1, the next triangle around the same
                    ' vertex.
                    lastvx = v1
                    vpos(NewN2) = rn
                    If Not FindCell(v2 & "-" & v1, cs, NewN2) Then
                        nextRound = False
                    End If
                    If vpos(NewN2) > 0 And vpos(NewN2) < rn AndAlso nextRound <> False Then
                        Correct(rn, vpos, NewN2, currentPolygon, firstRound, newN)

                    ElseIf vpos(NewN2) = rn And currentPolygon.Count = 0 Then
                        vpos(NewN2) = -1
                        firstRound = True
                    ElseIf nextRound Then
                        vpos(NewN2) = rn
                    End If

                End If

                ' Counts steps within a region; Correct sets it to -1, so this increment returns
                ' it to 0.
                newN = newN + 1

            Else
                ' The region is closed. It is stored, it takes the material of the cell owning its
                ' first directed side, and region rn + 1 starts from the lowest unclaimed cell. If
                ' FindCell finds no such cell, nextCellIndex keeps its previous value.
                newN = 0
                allPolygons.Add(currentPolygon)
                FindCell(currentPolygon.Item(0) & "-" & currentPolygon.Item(1), cs, nextCellIndex)
                materialIDs.Add(cs.Materials(nextCellIndex))
                currentPolygon = New List(Of String)
                rn = rn + 1
                nextRound = True
                firstRound = True
            End If
        Loop

        ' A polygon still open when the loop ends, through Exit Do or the loop condition, is kept
        ' together with its material.
        If currentPolygon.Count > 0 Then
            allPolygons.Add(currentPolygon)
            FindCell(currentPolygon.Item(0) & "-" & currentPolygon.Item(1), cs, nextCellIndex)
            materialIDs.Add(cs.Materials(nextCellIndex))
        End If

        Return allPolygons

    End Function

    ''' <summary>
    ''' Hands every cell claimed in round rn to the region that owns cell c by copying vPos(c) into
    ''' them. For rn 3, cells 4 and 9 marked 3, and vPos(c) equal to 2, both cells become 2. It then
    ''' empties the polygon, raises the flag passed in (the caller's firstRound), and sets n to -1
    ''' so the caller's next increment restarts the step count at 0.
    ''' </summary>
    Private Sub Correct(rn As Integer,
                        vPos As List(Of Integer),
                        c As Integer,
                        ByRef vList As List(Of String),
                        ByRef nextRound As Boolean,
                        ByRef n As Integer)

        Dim wList As List(Of Integer) = GetAllWrongs(rn, vPos)

        For Each number In wList
            vPos.Item(number) = vPos.Item(c)
        Next

        vList = New List(Of String)
        nextRound = True
        n = -1

    End Sub
    ''' <summary>
    ''' Returns the lowest-index cell whose state is still 0, or -1 when there is none.
    ''' </summary>
    Private Function FindNextCellIndex(vpos As List(Of Integer), rn As Integer) As Integer

        For i As Integer = 0 To vpos.Count - 1
            If vpos.Item(i) = 0 Then Return i
        Next
        Return -1

    End Function
    ''' <summary>
    ''' Collects, in ascending order, the indexes of cells whose state equals rn.
    ''' </summary>
    Private Function GetAllWrongs(rn As Integer, vpos As List(Of Integer)) As List(Of Integer)
        Dim clist As New List(Of Integer)
        For i = 0 To vpos.Count - 1
            If vpos.Item(i) = rn Then
                clist.Add(i)
            End If
        Next
        Return clist
    End Function

    ''' <summary>
    ''' Rotates the triple so the member equal to v comes first, keeping cyclic order: (4, 7, 9)
    ''' becomes (7, 9, 4) for v = 7 and (9, 4, 7) for v = 9. When v matches none, the triple is
    ''' unchanged.
    ''' </summary>
    Private Sub ReorderV1V2V3(ByRef v1 As String, ByRef v2 As String, ByRef v3 As String, v As String)
        Dim bv1 As String = v1
        Dim bv2 As String = v2
        Dim bv3 As String = v3

        If v = v1 Then
            v1 = bv1
            v2 = bv2
            v3 = bv3
        End If
        If v = v2 Then
            v1 = bv2
            v2 = bv3
            v3 = bv1
        End If

        If v = v3 Then
            v1 = bv3
            v2 = bv1
            v3 = bv2
        End If
    End Sub

    ''' <summary>
    ''' True while any cell is unclaimed (0) or belongs to the current round (rn).
    ''' </summary>
    Private Function SearchNotFinished(ls As List(Of Integer), rn As Integer) As Boolean

        For i As Integer = 0 To ls.Count - 1
            If ls.Item(i) = 0 Or ls.Item(i) = rn Then Return True
        Next

        Return False

    End Function

    ''' <summary>
    ''' Finds the first cell, in list order, with a directed side v1-v2, v2-v3 or v3-v1 equal to the
    ''' "a-b" key, comparing vertex numbers as strings. With consistently wound triangles, asking
    ''' for the reverse of a side finds the neighbour across it. cellIndex is left unchanged when
    ''' nothing matches, and the loop counts cs.Numbers while reading cs.Vertices, so both lists
    ''' need the same length.
    ''' </summary>
    Private Function FindCell(edge As String, cs As SlideBlocks.Cells, ByRef cellIndex As Integer) As Boolean
        Dim e1 As String = edge.Split("-")(0)
        Dim e2 As String = edge.Split("-")(1)

        For i As Integer = 0 To cs.Numbers.Count - 1
            Dim v1 As String = cs.Vertices.Item(i).Split(",")(0)
            Dim v2 As String = cs.Vertices.Item(i).Split(",")(1)
            Dim v3 As String = cs.Vertices.Item(i).Split(",")(2)
            If e1 = v1 AndAlso e2 = v2 Then
                cellIndex = i
                Return True
            ElseIf e1 = v2 AndAlso e2 = v3 Then
                cellIndex = i
                Return True
            ElseIf e1 = v3 AndAlso e2 = v1 Then
                cellIndex = i
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Builds directed "a-b" keys from consecutive vertex numbers of each boundary. Boundary 0, the
    ''' exterior, gets only its listed direction; every other boundary gets both, so interior 5, 6,
    ''' 7 yields 5-6, 6-5, 6-7 and 7-6.
    ''' </summary>
    Private Function MakeEdges(allb As List(Of SlideBlocks.GeometryInfos)) As List(Of String)
        Dim elist As New List(Of String)
        For j As Integer = 0 To allb.Count - 1
            Dim tempgi As SlideBlocks.GeometryInfos = allb.Item(j)
            For i As Integer = 0 To allb.Item(j).VericeNumber.Count - 2
                elist.Add(tempgi.VericeNumber.Item(i) & "-" & tempgi.VericeNumber.Item(i + 1))
                If j > 0 Then
                    elist.Add(tempgi.VericeNumber.Item(i + 1) & "-" & tempgi.VericeNumber.Item(i))
                End If
            Next
        Next
        Return elist
    End Function

    ''' <summary>
    ''' Closes the exterior ring by appending a copy of entry 0 to each parallel list, so 1, 2, 3
    ''' becomes 1, 2, 3, 1 and the consecutive pairs include 3-1. Each call appends again, so it
    ''' runs once per set of lists.
    ''' </summary>
    Private Sub RefineExterior(ByRef exboud As SlideBlocks.GeometryInfos)
        exboud.ABI.Add(exboud.ABI.Item(0))
        exboud.Disc_XY.Add(exboud.Disc_XY.Item(0))
        exboud.EndFlag.Add(exboud.EndFlag.Item(0))
        exboud.MaterialType.Add(exboud.MaterialType.Item(0))
        exboud.VericeNumber.Add(exboud.VericeNumber.Item(0))
        exboud.Vertex_X.Add(exboud.Vertex_X.Item(0))
        exboud.Vertex_Y.Add(exboud.Vertex_Y.Item(0))
        exboud.Visible.Add(exboud.Visible.Item(0))
    End Sub

    ''' <summary>
    ''' Resolves a coordinate to a vertex number. An exact match anywhere wins; only if there is
    ''' none does a second pass accept the first vertex within GEOMETRY_TOLERANCE on both axes.
    ''' Returns "nf" when neither pass finds one.
    ''' </summary>
    Private Function GetIDOfBoundry(x As Double, y As Double, vs As SlideBlocks.Vertices) As String
        Dim Allb As New List(Of SlideBlocks.GeometryInfos)

        For i As Integer = 0 To vs.Numbers.Count - 1
            If x = vs.Xs(i) And y = vs.Ys(i) Then
                Return vs.Numbers.Item(i)
            End If
        Next

        For i As Integer = 0 To vs.Numbers.Count - 1
            If Math.Abs(x - vs.Xs(i)) <= GEOMETRY_TOLERANCE AndAlso Math.Abs(y - vs.Ys(i)) <= GEOMETRY_TOLERANCE Then
                Return vs.Numbers.Item(i)
            End If
        Next

        Return "nf"
    End Function

    ''' <summary>
    ''' Drops dangling ends from an interior boundary. Its first and last points are kept only if
    ''' some point of any boundary, other than the same position of this one, has exactly the same X
    ''' and Y, so a closed boundary keeps its ends because they match each other. A line
    ''' (0,5)-(4,5)-(10,5) whose (10,5) appears nowhere else loses that point. The survivors form a
    ''' new GeometryInfos in order, and each removed point is logged.
    ''' </summary>
    Private Function RefineBoundry(ByRef target As SlideBlocks.GeometryInfos, all As List(Of SlideBlocks.GeometryInfos), ind As Integer) As SlideBlocks.GeometryInfos
        Dim cheindxs As New List(Of Integer)
        Dim internalB As Boolean

        For i As Integer = 0 To target.Vertex_X.Count - 1
            ' Only the two ends are tested; interior points are kept as they are.
            If i = 0 Or i = target.Vertex_X.Count - 1 Then
                internalB = False
                For j = 0 To all.Count - 1
                    For k = 0 To all.Item(j).Vertex_X.Count - 1
                        If Not (j = ind And k = i) Then
                            If all.Item(j).Vertex_X.Item(k) = target.Vertex_X.Item(i) And all.Item(j).Vertex_Y.Item(k) = target.Vertex_Y.Item(i) Then
                                internalB = True
                                Exit For
                            End If
                        End If
                    Next
                    If internalB = True Then Exit For
                Next
                If internalB = False Then
                    cheindxs.Add(i)
                End If
            End If
        Next

        Dim ch As SlideBlocks.GeometryInfos = New SlideBlocks.GeometryInfos
        ch.ABI = New List(Of String)
        ch.Disc_XY = New List(Of Double)
        ch.EndFlag = New List(Of String)
        ch.MaterialType = New List(Of String)
        ch.Vertex_X = New List(Of Double)
        ch.Vertex_Y = New List(Of Double)
        ch.Visible = New List(Of String)
        ch.VericeNumber = New List(Of String)

        For i = 0 To target.Vertex_X.Count - 1
            If Not cheindxs.Contains(i) Then
                ch.MaterialType.Add(target.MaterialType.Item(i))
                ch.ABI.Add(target.ABI.Item(i))
                ch.Vertex_X.Add(target.Vertex_X.Item(i))
                ch.Vertex_Y.Add(target.Vertex_Y.Item(i))
                ch.Visible.Add(target.Visible.Item(i))
                ch.Disc_XY.Add(target.Disc_XY.Item(i))
                ch.EndFlag.Add(target.EndFlag.Item(i))
                ch.VericeNumber.Add(target.VericeNumber.Item(i))
            End If
        Next

        If cheindxs.Count > 0 Then
            ImportSlideFile.MakeLog("The following points were removed during import and may require attention in the original SLIDE model:")
            For Each indx In cheindxs
                ImportSlideFile.MakeLog("  (" & target.Vertex_X.Item(indx).ToString & "," & target.Vertex_Y.Item(indx).ToString & ")")
            Next
        End If

        Return ch

    End Function

    ''' <summary>
    ''' Splits the flat boundary table into separate boundaries. Entries accumulate until one has an
    ''' EndFlag other than "0", which closes the current boundary, and each entry gets its vertex
    ''' number through GetIDOfBoundry. Entries after the last nonzero flag are not returned.
    ''' </summary>
    Private Function GetAllBoundries(ginfos As SlideBlocks.GeometryInfos, vs As SlideBlocks.Vertices) As List(Of SlideBlocks.GeometryInfos)
        Dim Allb As New List(Of SlideBlocks.GeometryInfos)
        Dim startb As Boolean = True
        Dim tempgi As SlideBlocks.GeometryInfos = New SlideBlocks.GeometryInfos

        For i As Integer = 0 To ginfos.EndFlag.Count - 1
            If startb = True Then
                tempgi = New SlideBlocks.GeometryInfos
                tempgi.MaterialType = New List(Of String)
                tempgi.EndFlag = New List(Of String)
                tempgi.Vertex_X = New List(Of Double)
                tempgi.Vertex_Y = New List(Of Double)
                tempgi.ABI = New List(Of String)
                tempgi.Disc_XY = New List(Of Double)
                tempgi.Visible = New List(Of String)
                tempgi.VericeNumber = New List(Of String)
                startb = False
            End If

            tempgi.MaterialType.Add(ginfos.MaterialType.Item(i))
            tempgi.EndFlag.Add(ginfos.EndFlag.Item(i))
            tempgi.Vertex_X.Add(ginfos.Vertex_X.Item(i))
            tempgi.Vertex_Y.Add(ginfos.Vertex_Y.Item(i))
            tempgi.ABI.Add(ginfos.ABI.Item(i))
            tempgi.Disc_XY.Add(ginfos.Disc_XY.Item(i))
            tempgi.Visible.Add(ginfos.Visible.Item(i))

            tempgi.VericeNumber.Add(GetIDOfBoundry(ginfos.Vertex_X.Item(i), ginfos.Vertex_Y.Item(i), vs))

            If ginfos.EndFlag.Item(i) <> "0" Then
                Allb.Add(tempgi)
                startb = True
            End If
        Next

        Return Allb
    End Function

    ''' <summary>
    ''' Writes the slope-limit points from sl, then the four extreme corners of the vertex set. With
    ''' secondaryLimit set, the second-limit flag and both point pairs are written; otherwise only
    ''' the first pair is, and the second-limit nodes keep their existing text.
    ''' </summary>
    Friend Sub SetSlopeLimits(sl As SlideBlocks.SlopeLimit, vs As SlideBlocks.Vertices)
        If sl.secondaryLimit = True Then
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/blnUseSecondLimit").InnerText = "true"
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/firstPtL/x").InnerText = sl.X1.ToString
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/firstPtL/y").InnerText = sl.Y1.ToString
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/firstPtR/x").InnerText = sl.X2.ToString
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/firstPtR/y").InnerText = sl.Y2.ToString
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/SecondPtL/x").InnerText = sl.X3.ToString
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/SecondPtL/y").InnerText = sl.Y3.ToString
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/SecondPtR/x").InnerText = sl.X4.ToString
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/SecondPtR/y").InnerText = sl.Y4.ToString

        Else
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/firstPtL/x").InnerText = sl.X1.ToString
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/firstPtL/y").InnerText = sl.Y1.ToString
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/firstPtR/x").InnerText = sl.X2.ToString
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/firstPtR/y").InnerText = sl.Y2.ToString
        End If

        ' Corners come from vertices lying exactly on the minimum and maximum X, with the highest
        ' Y on each side as the upper point and the lowest as the lower. Vertices at X = 0 with Y
        ' 2, 8 and 5 give left upper (0, 8) and left lower (0, 2).
        Dim minX As Double = GetMin(vs.Xs)
        Dim maxX As Double = GetMax(vs.Xs)
        Dim minY As Double = GetMin(vs.Ys)
        Dim maxY As Double = GetMax(vs.Ys)
        Dim XPath As String
        Dim YPath As String
        XPath = "/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtLeftUpper/x"
        YPath = "/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtLeftUpper/y"
        Dim XPath2 As String
        Dim YPath2 As String
        XPath2 = "/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtLeftLower/x"
        YPath2 = "/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtLeftLower/y"
        Dim XPath3 As String
        Dim YPath3 As String
        XPath3 = "/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtRightUpper/x"
        YPath3 = "/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtRightUpper/y"
        Dim XPath4 As String
        Dim YPath4 As String
        XPath4 = "/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtRightLower/x"
        YPath4 = "/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtRightLower/y"

        Dim LeftUx, LeftUy, LeftLx, LeftLy, RightUx, RightUy, RightLx, RightLy As Double
        LeftUx = 0
        LeftUy = 0
        LeftLx = 0
        LeftLy = 0
        RightUx = 0
        RightUy = 0
        RightLx = 0
        RightLy = 0

        Dim yl As New List(Of Double)
        Dim yr As New List(Of Double)
        For i As Integer = 0 To vs.Xs.Count - 1
            If vs.Xs(i) = minX Then
                yl.Add(vs.Ys(i))
            End If
            If vs.Xs(i) = maxX Then
                yr.Add(vs.Ys(i))
            End If
        Next

        LeftUx = minX
        LeftUy = GetMax(yl)
        LeftLx = minX
        LeftLy = GetMin(yl)
        RightUx = maxX
        RightUy = GetMax(yr)
        RightLx = maxX
        RightLy = GetMin(yr)

        ChangeElementNode(XPath, LeftUx)
        ChangeElementNode(YPath, LeftUy)
        ChangeElementNode(XPath2, LeftLx)
        ChangeElementNode(YPath2, LeftLy)
        ChangeElementNode(XPath3, RightUx)
        ChangeElementNode(YPath3, RightUy)
        ChangeElementNode(XPath4, RightLx)
        ChangeElementNode(YPath4, RightLy)
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/blnUseDefaults").InnerText = "false"
    End Sub

    Friend Sub SetEdgesLists(Allboundaries As List(Of SlideBlocks.GeometryInfos))

    End Sub

    ''' <summary>
    ''' Issued IDs fall between KEY_BASE_FE and KEY_BASE_FE + KEY_RANGE_FE, that is 100000 to
    ''' 999999.
    ''' </summary>
    Public Const KEY_BASE_FE As Integer = 100000
    Public Const KEY_RANGE_FE As Integer = 899999

    Private _keysInUse As New List(Of Integer)
    ''' <summary>
    ''' Kept in ascending order by InsertIndexID, it holds every ID GetIndex has returned since the
    ''' module was loaded, and uniqueness is checked against it.
    ''' </summary>
    Private _indexIDs As New List(Of Integer)


    ''' <summary>
    ''' Draws random candidates until one is new, and throws after 100000 attempts. Rnd() lies in
    ''' [0, 1) and CInt rounds, so CInt(Rnd() * 899999) spans 0 to 899999 and the candidate spans
    ''' 100000 to 999999. Randomize reseeds from the system timer on every call.
    ''' </summary>
    Public Function GetIndex() As Integer
        Dim maxAttempts As Integer = KEY_BASE_FE
        Randomize()
        While maxAttempts > 0
            Dim candidate As Integer = CInt(Rnd() * KEY_RANGE_FE) + KEY_BASE_FE

            If InsertIndexID(candidate) Then
                Return candidate
            End If

            maxAttempts -= 1
        End While

        Throw New Exception("Failed to generate a unique index ID")
    End Function

    ''' <summary>
    ''' Keeps _indexIDs sorted. When the value is absent, BinarySearch returns the bitwise
    ''' complement of its insertion point, and Xor -1 reverses that complement. For list (100200,
    ''' 500000) and id 300000 it returns -2, which becomes 1, so the id goes between them. A value
    ''' already present returns False with nothing inserted.
    ''' </summary>
    Private Function InsertIndexID(id As Integer) As Boolean
        Dim index As Integer = _indexIDs.BinarySearch(id)
        If index >= 0 Then
            Return False
        End If

        index = index Xor (-1)
        _indexIDs.Insert(index, id)

        Return True
    End Function

    ''' <summary>
    ''' An empty list returns Double.MaxValue, and the GetMax overloads return Double.MinValue or
    ''' Single.MinValue, so empty input raises no error.
    ''' </summary>
    Private Function GetMin(l As List(Of Double)) As Double
        Dim min As Double = Double.MaxValue
        For Each val As Double In l
            If min > val Then
                min = val
            End If
        Next
        Return min
    End Function

    Private Function GetMax(l As List(Of Double)) As Double
        Dim max As Double = Double.MinValue
        For Each val As Double In l
            If max < val Then
                max = val
            End If
        Next
        Return max
    End Function

    Private Function GetMax(l As List(Of Single)) As Single
        Dim max As Single = Single.MinValue
        For Each val As Single In l
            If max < val Then
                max = val
            End If
        Next
        Return max
    End Function

    ''' <summary>
    ''' Turns the first tension-crack entry, a comma-separated list of 1-based vertex numbers, into
    ''' XML crack points and marks tension cracks on with the Line option. The Points node's first
    ''' child is cloned once for each vertex beyond the second, so 4 vertices give 2 clones and the
    ''' count reaches the vertex count when the template holds two points. Coordinates are then
    ''' written by walking the sibling nodes in order.
    ''' </summary>
    Public Sub processTensionCracks(tensionCrack As SlideBlocks.tensionCrack, vs As SlideBlocks.Vertices)
        Dim temp As New List(Of String)
        Dim igind As String = tensionCrack.vertices(0)
        temp.AddRange(igind.Split(","))
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/TensionCracks/nVertex").InnerText = temp.Count
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/blnTensionCrack").InnerText = "true"
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/TensionCracks/TensionOption").InnerText = "Line"

        Dim d = ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/TensionCracks/Points")
        For i As Integer = 3 To temp.Count
            d.AppendChild(d.ChildNodes(0).CloneNode(True))
        Next
        d = d.ChildNodes(0)
        For i As Integer = 0 To temp.Count - 1
            ' The vertex number minus 1 indexes vs, so "3" reads the third vertex; the string
            ' converts to a number implicitly.
            d.SelectSingleNode("x").InnerText = vs.Xs.Item(temp.Item(i) - 1)
            d.SelectSingleNode("y").InnerText = vs.Ys.Item(temp.Item(i) - 1)
            If i < temp.Count - 1 Then d = d.NextSibling
        Next

    End Sub

    ''' <summary>
    ''' Replaces the data source's fully specified surfaces with one per entry of slideSurfaces and
    ''' switches the search method to FullySpecified. Each entry is a comma-separated list of
    ''' 1-based vertex numbers, and the first and last points also become LeftPoint and RightPoint.
    ''' </summary>
    Public Sub processSurfaces(slideSurfaces As SlideBlocks.slideSurfaces, vertices As SlideBlocks.Vertices)
        Dim tmp As New List(Of String)
        Dim tmpval As String
        Dim regBoundaryBox(1, vertices.Numbers.Count - 1) As Single

        ImportSlideFile.myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnCrackforReverseCurvature = False
        ImportSlideFile.myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod = SYMENIA.SVSFEModels.EvneRa.Common.Constant.SEARCH_METHOD.FullySpecified
        ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.FullySpecifiedSurfaceList.Clear()

        'Fully specified surfaces
        For i As Integer = 0 To slideSurfaces.Numbers.Count - 1

            Dim tsrf As New FullySpecified_Surface
            tmpval = slideSurfaces.vertices(i)
            tmp.Clear()
            tmp.AddRange(tmpval.Split(","))
            Dim tvertices As Integer = tmp.Count
            tsrf.nVertex = tvertices

            ' An upper bound of nVertex - 1 gives exactly nVertex points.
            tsrf.pVertex = New SYMENIA.CalroTec.Geometry.SIMPLE_2D_POINT_D(tsrf.nVertex - 1) {}
            Dim vv As Integer
            For j As Integer = 0 To tvertices - 1
                vv = CInt(tmp.Item(j)) - 1
                tsrf.pVertex(j).X = vertices.Xs.Item(vv)
                tsrf.pVertex(j).Y = vertices.Ys.Item(vv)
                tsrf.pVertex(j).SELECTED = False
            Next

            tsrf.LeftPoint.X = tsrf.pVertex(0).X
            tsrf.LeftPoint.Y = tsrf.pVertex(0).Y
            tsrf.LeftPoint.SELECTED = False

            tsrf.RightPoint.X = tsrf.pVertex(tvertices - 1).X
            tsrf.RightPoint.Y = tsrf.pVertex(tvertices - 1).Y
            tsrf.RightPoint.SELECTED = False

            ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.FullySpecifiedSurfaceList.Add(tsrf)

        Next

    End Sub

    ''' <summary>
    ''' Loads the water table, drawdown line and piezometric lines as polylines from comma-separated
    ''' 1-based vertex lists, then sets each region's pore-water type from its soil's material
    ''' entries. Only WaterTable2DInfoList is cleared here; the drawdown goes to
    ''' WaterTable2DInfoList_Final, and each piezo line is appended to Piezoline2DInfoList.
    ''' regBoundaryBox is a 2-by-vertex-count buffer reused for every line, with X in row 0 and Y in
    ''' row 1; only the first tmp.Count columns are passed on.
    ''' </summary>
    Public Sub processWaterTable(waterTable As SlideBlocks.waterTable, vertices As SlideBlocks.Vertices, mt As SlideBlocks.MaterialTypes,
                                 piezos As SlideBlocks.piezos, ByRef drawdownLine As SlideBlocks.drawdownLine)
        Dim tmp As New List(Of String)
        Dim tmpval As String
        Dim regBoundaryBox(1, vertices.Numbers.Count - 1) As Double

        ImportSlideFile.myModel.svFEModelDataSource.WaterTable2DInfoList.Clear()

        ' An empty vertex string means there is no water table, and it is skipped.
        If Not waterTable.Vertices = "" Then
            tmpval = waterTable.Vertices
            tmp.AddRange(tmpval.Split(","))
            For i As Integer = 0 To tmp.Count - 1
                regBoundaryBox(0, i) = vertices.Xs(tmp.Item(i) - 1)
                regBoundaryBox(1, i) = vertices.Ys(tmp.Item(i) - 1)
            Next

            Dim wtable As New SVSFEModels.OneFeature(ImportSlideFile.myModel, 199)
            wtable.AddOnePolyline(ImportSlideFile.myModel, tmp.Count, regBoundaryBox)
            ImportSlideFile.myModel.svFEModelDataSource.WaterTable2DInfoList.Add(wtable)
        End If

        ' Same conversion as the water table, reusing the buffer after tmp is cleared.
        If Not drawdownLine.Vertices = "" Then
            tmpval = drawdownLine.Vertices
            tmp.Clear()
            tmp.AddRange(tmpval.Split(","))
            For i As Integer = 0 To tmp.Count - 1
                regBoundaryBox(0, i) = vertices.Xs(tmp.Item(i) - 1)
                regBoundaryBox(1, i) = vertices.Ys(tmp.Item(i) - 1)
            Next

            Dim wtable As New SVSFEModels.OneFeature(ImportSlideFile.myModel, 199)
            wtable.AddOnePolyline(ImportSlideFile.myModel, tmp.Count, regBoundaryBox)
            ImportSlideFile.myModel.svFEModelDataSource.WaterTable2DInfoList_Final.Add(wtable)
        End If


        For i As Integer = 0 To piezos.Numbers.Count - 1

            Dim pline As New SVSFEModels.OneFeature(ImportSlideFile.myModel, 197)
            Dim nextval As String = piezos.Vertices(i)
            tmp.Clear()

            tmp.AddRange(nextval.Split(","))

            For j As Integer = 0 To tmp.Count - 1
                regBoundaryBox(0, j) = vertices.Xs.Item(tmp.Item(j) - 1)
                regBoundaryBox(1, j) = vertices.Ys.Item(tmp.Item(j) - 1)
            Next

            pline.clear()
            pline.AddOnePolyline(ImportSlideFile.myModel, tmp.Count, regBoundaryBox)
            ImportSlideFile.myModel.svFEModelDataSource.Piezoline2DInfoList.Add(pline)

        Next

        ' For each region, the soil whose SoilIndex equals RegionSoilIndex is found, and its
        ' position inner_pi in SoilInfoList picks the entries of mt.wtables and mt.piezos, so
        ' those lists follow SoilInfoList order. A wtables value of "0" or "" gives NONE and
        ' anything else gives WATER_TABLE; a nonempty piezos value then overrides it with
        ' PIEZO_LINE and that number. A region with no matching soil is left unchanged.
        Dim i1 As Integer = 0
        Dim etyp As New SVSFEModels.OneRegion
        For Each reg As SVSFEModels.OneRegion In ImportSlideFile.myModel.svFEModelDataSource.RegionInfoList

            Dim inner_pi As Integer = 0
            Dim etp As New SVSFEModels.Materials.OneSoil
            For Each sol As SVSFEModels.Materials.OneSoil In ImportSlideFile.myModel.svFEModelDataSource.SoilInfoList
                If sol.SoilIndex = reg.RegionSoilIndex Then
                    If mt.wtables.Item(inner_pi) = "0" Or mt.wtables.Item(inner_pi) = "" Then
                        reg.WaterPiezoType = SVSFEModels.GeneralDEF.PIEZOLINE_TYPE.NONE
                    Else
                        reg.WaterPiezoType = SVSFEModels.GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE
                    End If

                    If Not mt.piezos.Item(inner_pi) = "" Then
                        reg.WaterPiezoNumber = mt.piezos.Item(inner_pi)
                        reg.WaterPiezoType = SVSFEModels.GeneralDEF.PIEZOLINE_TYPE.PIEZO_LINE
                    End If
                End If

                inner_pi = inner_pi + 1
            Next
            i1 = i1 + 1
        Next



    End Sub

    ''' <summary>
    ''' Converts the load table into distributed and line loads. Arrow size comes from the model
    ''' bounding box, and each load gets a region from boundary tests; any other load type is only
    ''' logged.
    ''' </summary>
    Public Sub processForces(forces As SlideBlocks.forces)

        Dim ard As Single = 1
        ard = ard * (ImportSlideFile.myModel.svFEModelDataSource.ModelGeometricBoundingBox.MaxX - ImportSlideFile.myModel.svFEModelDataSource.ModelGeometricBoundingBox.MinX)
        ard = ard * (ImportSlideFile.myModel.svFEModelDataSource.ModelGeometricBoundingBox.MaxY - ImportSlideFile.myModel.svFEModelDataSource.ModelGeometricBoundingBox.MinY)
        ' Arrow length is a tenth of the square root of the bounding-box area: 100 by 25 gives the
        ' square root of 2500, which is 50, so 5.
        ard = 0.1 * ard ^ 0.5

        For i As Integer = 0 To forces.Numbers.Count - 1

            Dim forceType As Integer = forces.type(i)

            If forceType = SlideBlocks.forces.ForceType.ftDistributed Then

                Dim dload As New SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad

                dload.ActingPoint_S.X = forces.X1s(i)
                dload.ActingPoint_S.Y = forces.Y1s(i)
                dload.ActingPoint_E.X = forces.X2s(i)
                dload.ActingPoint_E.Y = forces.Y2s(i)
                dload.Anglefrom = forces.angle(i)
                ' The angle is brought into (-180, 180] by whole turns: 270 becomes -90 and -200
                ' becomes 160.
                While dload.Anglefrom > 180
                    dload.Anglefrom -= 360
                End While
                While dload.Anglefrom < -180
                    dload.Anglefrom += 360
                End While
                ' The start magnitude is load2 and the end magnitude is load; LoadList keeps the
                ' same order, and its maximum scales the arrows.
                dload.MagnitudeOfSP = forces.load2(i)
                dload.MagnitudeOfEP = forces.load(i)
                dload.LoadList.Add(CSng(forces.load2(i)))
                dload.LoadList.Add(CSng(forces.load(i)))

                Dim sp As New SIMPLE_2D_POINT_D
                sp.X = forces.X1s.Item(i)
                sp.Y = forces.Y1s.Item(i)
                Dim ep As New SIMPLE_2D_POINT_D
                ep.X = forces.X2s.Item(i)
                ep.Y = forces.Y2s.Item(i)

                ' Arrow tails sit ard back along the load direction, scaled by each end's share of
                ' the larger load. With ard 5, angle 90 and loads of 10 at the start and 20 at the
                ' end, the start tail is 2.5 below its point and the end tail 5 below.
                Dim bsp As New SIMPLE_2D_POINT_D
                bsp.X = forces.X1s(i) - ard * System.Math.Cos(Math.PI * dload.Anglefrom / 180) * dload.MagnitudeOfSP / GetMax(dload.LoadList)
                bsp.Y = forces.Y1s(i) - ard * System.Math.Sin(Math.PI * dload.Anglefrom / 180) * dload.MagnitudeOfSP / GetMax(dload.LoadList)
                Dim bep As New SIMPLE_2D_POINT_D
                bep.X = forces.X2s(i) - ard * System.Math.Cos(Math.PI * dload.Anglefrom / 180) * dload.MagnitudeOfEP / GetMax(dload.LoadList)
                bep.Y = forces.Y2s(i) - ard * System.Math.Sin(Math.PI * dload.Anglefrom / 180) * dload.MagnitudeOfEP / GetMax(dload.LoadList)

                Dim c1 As New SIMPLE_2D_POINT_D(((bsp.X + bep.X) / 2), ((bsp.Y + bep.Y) / 2))
                Dim c2 As New SIMPLE_2D_POINT_D(((sp.X + ep.X) / 2), ((sp.Y + ep.Y) / 2))

                ' Stored as three tail-head pairs: start, midpoint, end.
                dload.LinesList.Add(bsp)
                dload.LinesList.Add(sp)
                dload.LinesList.Add(c1)
                dload.LinesList.Add(c2)
                dload.LinesList.Add(bep)
                dload.LinesList.Add(ep)

                dload.blnConstantChecked = False
                dload.totalHead = 0.0
                dload.Show = True
                dload.Orientation = SYMENIA.SVSFEModels.EvneRa.Common.Constant.LOAD_ORIENTATION.Angle_from_Horizontal
                dload.blnSet = True
                dload.Omega = 0.0
                dload.LoadAction = SYMENIA.SVSFEModels.EvneRa.Common.Eurocode7.LOAD_ACTION.PERMANENT
                dload.AngleBoundary = 0.0
                dload.blnStageIt = False
                dload.LineStroke.LineColor = Drawing.Color.Red
                dload.LineStroke.LineStyle = SYMENIA.SVSCAD.CADDEF.SYMENIA_LINE_STYLE.SOLID
                dload.LineStroke.LineWeight = 2
                dload.LineStroke.XmlLineColor = "NamedColor:Red"

                ' -1 means no region. The loop below picks the last region whose polygon boundary
                ' holds both points within 0.0005, failing that the first region whose boundary
                ' holds the end point, and otherwise leaves -1.
                dload.RegionID = -1

                'Assign region ID
                For Each R As SVSFEModels.OneRegion In ImportSlideFile.myModel.svFEModelDataSource.RegionInfoList
                    For Each P As SVSFEModels.OneRegionPolygon In R.PolygonList
                        Dim regionPolygon As New Polygon2d
                        For iPointIndex As Integer = 0 To P.nVertex - 1
                            Dim v As New Vector2d
                            v.X = P.pVertex(iPointIndex).X
                            v.Y = P.pVertex(iPointIndex).Y
                            regionPolygon.Add(v)
                        Next
                        If regionPolygon.PointOnPolygonBoundary(dload.ActingPoint_E.X, dload.ActingPoint_E.Y, 0.0005) Then
                            If dload.RegionID = -1 Then
                                dload.RegionID = R.RegionID
                            End If
                            If regionPolygon.PointOnPolygonBoundary(dload.ActingPoint_S.X, dload.ActingPoint_S.Y, 0.0005) Then ' if the point 1 and point 2 are in same region
                                dload.RegionID = R.RegionID
                            End If
                        End If
                    Next
                Next
                'End of Assign region ID
                ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.DistributedLoadList.Add(dload)
            ElseIf forceType = SlideBlocks.forces.ForceType.ftLine Then

                Dim lload As New SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad

                lload.ActingPoint.X = forces.X1s(i)
                lload.ActingPoint.Y = forces.Y1s(i)
                lload.Anglefrom = forces.angle(i)
                While lload.Anglefrom > 180
                    lload.Anglefrom -= 360
                End While
                While lload.Anglefrom < -180
                    lload.Anglefrom += 360
                End While
                lload.Magnitude = forces.load(i)
                ' The starting point lies ard back from the acting point along the load direction,
                ' so the arrow ends at the acting point; ard 5 and angle 0 put it 5 to the left.
                lload.StartingPoint.X = lload.ActingPoint.X - ard * System.Math.Cos(Math.PI * lload.Anglefrom / 180)
                lload.StartingPoint.Y = lload.ActingPoint.Y - ard * System.Math.Sin(Math.PI * lload.Anglefrom / 180)
                lload.Show = True
                lload.Orientation = SYMENIA.SVSFEModels.EvneRa.Common.Constant.LOAD_ORIENTATION.Angle_from_Horizontal
                lload.blnHaveBeenAssigned = False
                lload.blnSet = True
                lload.Omega = 0.0
                lload.LoadAction = SYMENIA.SVSFEModels.EvneRa.Common.Eurocode7.LOAD_ACTION.PERMANENT
                lload.AngleBoundary = 0.0
                lload.blnStageIt = False
                lload.LineStroke.LineColor = Drawing.Color.Red
                lload.LineStroke.LineStyle = SYMENIA.SVSCAD.CADDEF.SYMENIA_LINE_STYLE.SOLID
                lload.LineStroke.LineWeight = 2
                lload.LineStroke.XmlLineColor = "NamedColor:Red"


                'Assign region ID
                For Each R As SVSFEModels.OneRegion In ImportSlideFile.myModel.svFEModelDataSource.RegionInfoList
                    For Each P As SVSFEModels.OneRegionPolygon In R.PolygonList
                        Dim regionPolygon As New Polygon2d
                        For iPointIndex As Integer = 0 To P.nVertex - 1
                            Dim v As New Vector2d
                            v.X = P.pVertex(iPointIndex).X
                            v.Y = P.pVertex(iPointIndex).Y
                            regionPolygon.Add(v)
                        Next
                        ' The last region whose polygon boundary holds the acting point within
                        ' 0.0005 sets RegionID; if none does, it is not set here.
                        If regionPolygon.PointOnPolygonBoundary(lload.ActingPoint.X, lload.ActingPoint.Y, 0.0005) Then
                            lload.RegionID = R.RegionID
                        End If
                    Next
                Next
                'End of Assign region ID
                ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.LineLoadList.Add(lload)
            Else
                ' The index in the message is 0-based.
                ImportSlideFile.MakeLog("Load number " & CStr(i) & " unkwnon.")
            End If

        Next
    End Sub

End Module
End Namespace
