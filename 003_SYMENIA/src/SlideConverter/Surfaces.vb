' Writes the trial slip-surface search setup into the model being built. This covers a center grid
' and a radius grid, the search options, or explicit centers and radii. setGrids and
' setGridSearchOptions write through XPath into the shared MyXML document, and setGrids also reads
' the slope limit points already stored there, so those points must be written before it runs.
' correctTangents works instead on the myModel object model: it rebuilds the radius grid from
' slope limit points raised to the highest vertex, and drops the grid when the ground dips below
' its top edge. setCenterRadius switches to fully specified surfaces and fills one cloned C node
' per center.
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF

Namespace SlideConverter
Module Surfaces
    ''' <summary>
    ''' In the file we want to set the grids
    '''<see cref=" Slope2DBlock"/>
    ''' </summary>
    ''' <param name="gr">from the slide2D</param>
    Friend Sub setGrids(ByVal gr As SlideBlocks.grids, ByVal sl As SlideBlocks.SlopeLimit, ByVal md As SlideBlocks.ModelDescription)
        'Let's set the Center Grid
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/CenterGrid/TopLeft/x").InnerText = gr.X1s(0)
        ' Only index 0 of each list is used. X1s pairs with the left corners and X2s with the
        ' right, while Y1s gives the bottom and Y2s the top, so the center grid is an axis-aligned
        ' rectangle.
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/CenterGrid/TopLeft/y").InnerText = gr.Y2s(0)
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/CenterGrid/BottomLeft/x").InnerText = gr.X1s(0)
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/CenterGrid/BottomLeft/y").InnerText = gr.Y1s(0)
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/CenterGrid/BottomRight/x").InnerText = gr.X2s(0)
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/CenterGrid/BottomRight/y").InnerText = gr.Y1s(0)
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/CenterGrid/TopRight/x").InnerText = gr.X2s(0)
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/CenterGrid/TopRight/y").InnerText = gr.Y2s(0)
        'les increments
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/CenterGrid/XIncreasement").InnerText = gr.nxs(0)
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/CenterGrid/YIncreasement").InnerText = gr.nys(0)

        'Let's set the Radius Grid
        'the points we have at hand from the new model
        Dim lup_xx As Double = CDbl(ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtLeftUpper/x").InnerText)
        Dim lup_yy As Double = CDbl(ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtLeftUpper/y").InnerText)
        Dim rup_xx As Double = CDbl(ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtRightUpper/x").InnerText)
        Dim rup_yy As Double = CDbl(ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtRightUpper/y").InnerText)
        'The other points need not change
        Dim difference As Double = Math.Abs(rup_yy - lup_yy)
        Dim Delta_x As Double = Math.Abs(rup_xx - lup_xx)
        'A quarter of Delta_x is the gap distance for the X on the both sides
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/RadiusGrid/TopLeft/x").InnerText = lup_xx + Delta_x / 4
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/RadiusGrid/BottomLeft/x").InnerText = lup_xx + Delta_x / 4
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/RadiusGrid/BottomRight/x").InnerText = rup_xx - Delta_x / 4
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/RadiusGrid/TopRight/x").InnerText = rup_xx - Delta_x / 4
        ' In both branches the top edge runs from the left upper Y to the right upper Y. The
        ' bottom sits lower by the full height on one side and by half on the other. With the
        ' points above (difference 10), right to left gives bottom-left 5 and bottom-right 10. Any
        ' other direction text takes the Else branch, which gives bottom-left 0 and bottom-right
        ' 15.
        If md.Direction = "right to left" Then
            ' see initial_conditions
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/RadiusGrid/TopLeft/y").InnerText = lup_yy
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/RadiusGrid/BottomRight/y").InnerText = rup_yy - difference
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/RadiusGrid/TopRight/y").InnerText = rup_yy
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/RadiusGrid/BottomLeft/y").InnerText = lup_yy - difference * 0.5
        Else
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/RadiusGrid/TopLeft/y").InnerText = lup_yy
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/RadiusGrid/BottomRight/y").InnerText = rup_yy - difference * 0.5
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/RadiusGrid/TopRight/y").InnerText = rup_yy
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/RadiusGrid/BottomLeft/y").InnerText = lup_yy - difference
        End If
    End Sub

    '==============================================================================
    'Sub:  correctTangents
    ''' <summary>
    ''' Reset the radial grid taking in consideration the GroundSegmentsTop not to be below y (of left upper point or of right upper poin
    ''' ts (if we are turning from right to left))
    '''<see cref=" Slope2DBlock"/>
    ''' </summary>
    ''' <param name="gr">from the slide2D</param>
    ''' <param name="sl">from the slide2D</param>
    ''' <param name="vertices"></param>
    Friend Sub correctTangents(ByVal gr As SlideBlocks.grids, ByVal sl As SlideBlocks.SlopeLimit, ByVal md As SlideBlocks.ModelDescription, ByVal vertices As SlideBlocks.Vertices)
        ' First: lets find the left upper point and the right upper point from the new model
        'Then we determine different coordinates for Radius grid
        Dim llup_xx As Double = ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.SlopeLimit.PtLeftUpper.X
        Dim llup_yy As Double = ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.SlopeLimit.PtLeftUpper.Y
        Dim lrup_xx As Double = ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.SlopeLimit.PtRightUpper.X
        Dim lrup_yy As Double = ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.SlopeLimit.PtRightUpper.Y

        ' Coordinates from the object model are kept unless IsValidCoordinate rejects them. In
        ' that case the node text from the XML is used instead, converted implicitly to Double.
        If Not SYMENIA.CalroTec.Geometry.General.IsValidCoordinate(llup_xx) Then llup_xx = ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtLeftUpper/x").InnerText
        If Not SYMENIA.CalroTec.Geometry.General.IsValidCoordinate(llup_yy) Then llup_yy = ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtLeftUpper/y").InnerText
        If Not SYMENIA.CalroTec.Geometry.General.IsValidCoordinate(lrup_xx) Then lrup_xx = ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtRightUpper/x").InnerText
        If Not SYMENIA.CalroTec.Geometry.General.IsValidCoordinate(lrup_yy) Then lrup_yy = ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/SlopeLimit/PtRightUpper/y").InnerText
        ' For right to left, the right upper point is raised to the highest vertex if it lies
        ' lower; otherwise the left one is raised. Its X becomes that of the first vertex whose Y
        ' equals the maximum exactly, so Xs and Ys must be parallel lists. For example, Ys
        ' [0,12,12] moves a point at y 10 up to y 12, with X taken from Xs(1).
        If md.Direction = "right to left" Then
            'The point R is always the highest
            If lrup_yy < vertices.Ys.Max Then
                lrup_yy = vertices.Ys.Max()
                lrup_xx = vertices.Xs(vertices.Ys.FindIndex(Function(xx) xx = lrup_yy))
            End If
        Else
            'T left upper point is the highest
            If llup_yy < vertices.Ys.Max Then
                llup_yy = vertices.Ys.Max()
                llup_xx = vertices.Xs(vertices.Ys.FindIndex(Function(xx) xx = llup_yy))
            End If
        End If

        'The other points need not change
        Dim difference As Double = Math.Abs(lrup_yy - llup_yy)
        ' Unlike in setGrids, delta_x keeps its sign here. The corner formulas give the same
        ' layout as setGrids only when the right point lies to the right of the left point.
        Dim delta_x As Double = lrup_xx - llup_xx

        'This is the square form
        'A quarter of delta_x is the gap distance for the X on the both sides
        ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid.TopLeft.X = llup_xx + delta_x / 4
        ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid.BottomLeft.X = llup_xx + delta_x / 4
        ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid.BottomRight.X = lrup_xx - delta_x / 4
        ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid.TopRight.X = lrup_xx - delta_x / 4
        'RadiusGrid
        If md.Direction = "right to left" Then
            ' see initial_conditions
            ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid.TopLeft.Y = llup_yy
            ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid.BottomRight.Y = lrup_yy - difference
            ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid.TopRight.Y = lrup_yy
            ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid.BottomLeft.Y = llup_yy - difference * 0.5
        Else
            ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid.TopLeft.Y = llup_yy
            ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid.BottomRight.Y = lrup_yy - difference * 0.5
            ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid.TopRight.Y = lrup_yy
            ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid.BottomLeft.Y = llup_yy - difference
        End If

        'Let not the Grid below the crest
        Dim crestPoints3d As SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.Grid = ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid
        ' The ground is projected over the X span of the top edge just assigned. A Nothing result
        ' skips the check and keeps the grid.
        Dim TopGroundLayer As SYMENIA.CalroTec.Geometry.Polygon3d = ImportSlideFile.myModel.svFEModelDataSource.GroundSegmentsTop.ProjectRangeOnCache(crestPoints3d.TopLeft.X, crestPoints3d.TopRight.X)
        If TopGroundLayer IsNot Nothing Then
            For i As Integer = 0 To TopGroundLayer.Count - 1
                ' yyy is the Y of the top edge at the ground point's X, found by linear
                ' interpolation between TopLeft and TopRight. For example, an edge from (10,10) to
                ' (30,20) gives yyy 15 at x 20, so a ground point at (20,14) counts as below the
                ' edge.
                Dim yyy As Double = crestPoints3d.TopLeft.Y - ((crestPoints3d.TopLeft.Y - crestPoints3d.TopRight.Y) / (crestPoints3d.TopLeft.X - crestPoints3d.TopRight.X)) * (crestPoints3d.TopLeft.X - TopGroundLayer(i).X)
                If TopGroundLayer.Item(i).Y < yyy Then
                    ' The first ground point below the edge sets the whole radius grid to Nothing
                    ' and returns. Code that reads RadiusGrid afterwards can therefore find
                    ' Nothing.
                    ImportSlideFile.myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid = Nothing
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes rinc as the radius grid's Y increment and turns two numeric flags into text. A value
    ''' of 0 gives "false", and any other value, including a negative one, gives "true".
    ''' </summary>
    Friend Sub setGridSearchOptions(ByVal grSearch As SlideBlocks.gridSearch)
        'This is radial Grid increments
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/CenterRadiusGrid/RadiusGrid/YIncreasement").InnerText = grSearch.rinc
        If grSearch.composite = 0 Then
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/blnCompositeIncluded").InnerText = "false"
        Else
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/blnCompositeIncluded").InnerText = "true"
        End If
        If grSearch.reverse_curvature = 0 Then
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/blnCrackforReverseCurvature").InnerText = "false"
        Else
            ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/blnCrackforReverseCurvature").InnerText = "true"
        End If
    End Sub

    ''' <summary>
    ''' The existing C node serves as a template. After entry i is written, a clone of the node is
    ''' appended to its parent and becomes the next target, so each center gets its own node.
    ''' </summary>
    Friend Sub setCenterRadius(ByVal centers As SlideBlocks.Centers)
        'This is Center_And_Radius_CircularSurface
        ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SearchMethod").InnerText = "FullySpecified"
        Dim nodo As Xml.XmlNode
        Dim i As Integer
        nodo = ImportSlideFile.MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/Center_And_Radius_Slip_Surfaces/C")
        ' The loop count comes from Numbers, while the values come from Xs, Ys and Rs at the same
        ' index, so those lists need at least as many entries. With zero centers the template
        ' keeps its old content. AppendChild adds the clone at the end of the parent, so
        ' NextSibling reaches it only when the C node is its parent's last child.
        For i = 0 To centers.Numbers.Count - 1
            nodo.SelectSingleNode("CenterPoint/x").InnerText = centers.Xs(i).ToString
            nodo.SelectSingleNode("CenterPoint/y").InnerText = centers.Ys(i).ToString
            nodo.SelectSingleNode("Radius").InnerText = centers.Rs(i).ToString
            If i < centers.Numbers.Count - 1 Then
                ' The clone is taken after the values are written. Each new node therefore starts
                ' as a copy of the previous entry and is overwritten on the next pass.
                nodo.ParentNode.AppendChild(nodo.Clone())
                nodo = nodo.NextSibling
            End If
        Next
    End Sub

End Module
End Namespace
