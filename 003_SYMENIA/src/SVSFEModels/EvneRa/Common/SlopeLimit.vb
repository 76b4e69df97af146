Imports SYMENIA.SVSFEModels.EvneRa.S3D.Model
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.S3DCommon

Namespace SVSFEModels.EvneRa.Common
''' <summary>
''' Define the slope limit
''' </summary>
''' <remarks></remarks>
Public Class SlopeLimit
    ''' <summary>
    ''' Find the Y coordinate that is directly above the ground surface at the specified X coordinate
    ''' </summary>
    ''' <param name="x">X coordinate</param>
    ''' <param name="GroundSurfaceEdgeList">The list of edges that define the ground suface</param>
    ''' <param name="EdgeList">The list of all edge of the model</param>
    ''' <param name="blnDONE">True indicated that the method successfully finished</param>
    ''' <param name="isVertical">True if the edge is a vertical line</param>
    ''' <param name="edgeIndex">Index of the edge that form the shoulder</param>
    ''' <returns>The Y coordinate if successful otherwise returns MinValue of the double data type</returns>
    ''' <remarks>isVertical is set to true if the edge is vertical. In this case, the return Y value is the higher end of the vertical edge.</remarks>
    Public Shared Function TopY_From_GroundSurfaceX(ByVal x As Double, ByVal GroundSurfaceEdgeList As List(Of Integer), ByVal EdgeList As List(Of GeneralDEF.Edge), ByRef isVertical As Boolean, ByRef blnDONE As Boolean, Optional ByRef edgeIndex As Integer = -1) As Double
        Dim y As Double
        Dim y1 As Double = Double.MinValue
        Dim i As Integer
        Dim p1 As SYMENIA.CalroTec.Geometry.SIMPLE_2D_POINT_D
        Dim p2 As SYMENIA.CalroTec.Geometry.SIMPLE_2D_POINT_D
        Dim mEdge As GeneralDEF.Edge
        Dim yVertical As Double
        blnDONE = False
        isVertical = False
        For i = 0 To GroundSurfaceEdgeList.Count - 1
            ' GroundSurfaceEdgeList holds 1-based edge numbers, while EdgeList is 0-based.
            mEdge = EdgeList(GroundSurfaceEdgeList(i) - 1)
            If mEdge.Position = GeneralDEF.EDGE_POSITION.Upper Then
                p1 = mEdge.Point1
                p2 = mEdge.Point2

                ' The EqualLimit tolerance lets an x at a shared vertex match both adjacent edges.
                ' The higher of the two heights is then kept.
                If x >= System.Math.Min(p1.X, p2.X) - Constant.EqualLimit AndAlso x <= System.Math.Max(p1.X, p2.X) + Constant.EqualLimit Then        'x is within the edge range
                    If Math.Abs(p2.X - p1.X) < Constant.EqualLimit Then
                        ' A vertical edge has no single height at x, so its upper end is used,
                        ' rounded to single precision.
                        y = CSng(Math.Max(p1.Y, p2.Y))
                        isVertical = True
                        yVertical = y
                    Else
                        ' Linear interpolation along the edge. For example, an edge (0,0)-(10,5)
                        ' at x = 4 gives y = 0 + 4*5/10 = 2.
                        y = p1.Y + ((x - p1.X) * (p2.Y - p1.Y)) / (p2.X - p1.X)
                    End If
                    ' Where several exterior edges cover x, the highest one is the ground surface.
                    If y > y1 Then
                        y1 = y
                        If isVertical AndAlso yVertical <> y1 Then
                            isVertical = False
                        End If
                        edgeIndex = GroundSurfaceEdgeList(i) - 1        'get the last one
                    End If
                    blnDONE = True
                End If
            End If
        Next i
        ' Stays Double.MinValue with blnDONE False when no exterior edge covers x.
        Return y1
    End Function

    ''' <summary>
    ''' Find the Y coordinate that is directly above the ground surface at the specified X coordinate
    ''' </summary>
    ''' <param name="x">X coordinate</param>
    ''' <param name="GroundSurfaceEdgeList">The list of edges that define the ground suface</param>
    ''' <param name="EdgeList">The list of all edge of the model</param>
    ''' <param name="isVertical">True if the edge is a vertical line</param>
    ''' <returns>(blnDONE, yValue): blnDONE is true if the method successfully finished and the corresponding Y coordinate
    ''' is located in Item2.</returns>
    Public Shared Function TopY_From_GroundSurfaceX(ByVal x As Double, ByVal GroundSurfaceEdgeList As List(Of Integer), ByVal EdgeList As List(Of GeneralDEF.Edge), ByRef isVertical As Boolean) As (Boolean, Double)
        Dim y As Double
        Dim blnDONE As Boolean = False
        y = TopY_From_GroundSurfaceX(x, GroundSurfaceEdgeList, EdgeList, isVertical, blnDONE)
        Return (blnDONE, y)
    End Function

    ''' <summary>
    ''' Find the X coordinate that is closest to the original specified x coordinate and is located
    ''' directly next to the left or the right of the specified y coordinate.
    ''' </summary>
    ''' <param name="x">Original X coordinate</param>
    ''' <param name="y">Specified Y coordinate</param>
    ''' <param name="GroundSurfaceEdgeList">The list of edges that define the ground suface</param>
    ''' <param name="EdgeList">The list of all edge of the model</param>
    ''' <param name="isHorizontal">True if the edge is horrizontel</param>
    ''' <returns>(blnDONE, xValue): If successful then blnDONE is set to true and xValue is the closest X coordinate</returns>
    ''' <remarks>isHorizontal is set to true if the edge is horizontal</remarks>
    Public Shared Function ClosestX_From_GroundSurfaceY(ByVal x As Double, ByVal y As Double, ByVal GroundSurfaceEdgeList As List(Of Integer), ByVal EdgeList As List(Of GeneralDEF.Edge), ByRef isHorizontal As Boolean) As (Boolean, Double)
        Dim i As Integer
        Dim xMM As Double = x
        Dim xLen As Double = Double.MaxValue
        Dim xc As Double
        Dim xHorizontal As Double
        Dim p1 As SYMENIA.CalroTec.Geometry.SIMPLE_2D_POINT_D
        Dim p2 As SYMENIA.CalroTec.Geometry.SIMPLE_2D_POINT_D
        Dim checkedEdge As GeneralDEF.Edge
        Dim edgeIndex As Integer
        Dim blnDONE As Boolean = False
        isHorizontal = False
        For i = 0 To GroundSurfaceEdgeList.Count - 1
            edgeIndex = GroundSurfaceEdgeList(i) - 1
            checkedEdge = EdgeList(edgeIndex)
            If checkedEdge.Position = GeneralDEF.EDGE_POSITION.Upper Then
                p1 = checkedEdge.Point1
                p2 = checkedEdge.Point2                        'surface edge is defined counter clockwise and at y = y coordinate

                If y >= System.Math.Min(p1.Y, p2.Y) - Constant.EqualLimit AndAlso y <= System.Math.Max(p1.Y, p2.Y) + Constant.EqualLimit Then         'y is within edge range
                    If Math.Abs(p2.Y - p1.Y) < Constant.EqualLimit Then
                        ' A horizontal edge has no single crossing at y, so its right end (larger
                        ' X) is used, rounded to single precision.
                        xc = CSng(Math.Max(p1.X, p2.X))
                        isHorizontal = True
                        xHorizontal = xc
                    Else
                        ' For example, an edge (0,0)-(10,5) at y = 2 gives x = 0 + 2*10/5 = 4.
                        xc = p1.X + ((y - p1.Y) * (p2.X - p1.X)) / (p2.Y - p1.Y)
                    End If

                    ' Strict comparison: on equal distance, the first edge in the list wins.
                    If Math.Abs(xc - x) < xLen Then
                        xMM = xc
                        xLen = Math.Abs(xc - x)
                        If isHorizontal AndAlso xHorizontal <> xMM Then
                            isHorizontal = False
                        End If
                        edgeIndex = i
                    End If
                    blnDONE = True
                End If
            End If
        Next i
        ' Returns the input x unchanged with blnDONE False when no exterior edge reaches height y.
        Return (blnDONE, xMM)
    End Function

    ''' <summary>
    ''' Create default slope limit: two points at one-third (left point) and two-third (right point) 
    ''' of the original slope limit X distance. This function doesn't work for 3D model.
    ''' </summary>
    ''' <param name="theSource"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Set_Default_SlopeLimit(ByVal theSource As SYMENIAFrontEndModelSource) As Boolean
        Dim slpCoord As Double
        Dim y As Double
        Dim blnDONE As Boolean
        Dim blnIsVertical As Boolean

        If theSource.slpSlope2D.SlopeLimit.blnUseSecondLimit Then
            theSource.slpSlope2D.SlopeLimit.firstPtL = theSource.slpSlope2D.SlopeLimit.PtLeftUpper
            ' One third of the span from PtLeftLower to PtRightUpper. For example, 0 and 30 give
            ' 10, and the second left point below gets 20.
            slpCoord = theSource.slpSlope2D.SlopeLimit.PtLeftLower.X + (theSource.slpSlope2D.SlopeLimit.PtRightUpper.X - theSource.slpSlope2D.SlopeLimit.PtLeftLower.X) / 3
            ' X is rounded before its height is looked up, so the stored Y matches the stored X.
            theSource.slpSlope2D.SlopeLimit.firstPtR.X = Math.Round(slpCoord, 3)
            y = TopY_From_GroundSurfaceX(theSource.slpSlope2D.SlopeLimit.firstPtR.X, theSource.GroundSurfaceEdgeList, theSource.EdgeList, blnIsVertical, blnDONE)
            theSource.slpSlope2D.SlopeLimit.firstPtR.Y = Math.Round(y, 3)
            ' Points already written stay changed when a later lookup fails.
            If Not blnDONE Then Return False

            slpCoord = theSource.slpSlope2D.SlopeLimit.PtLeftLower.X + (theSource.slpSlope2D.SlopeLimit.PtRightUpper.X - theSource.slpSlope2D.SlopeLimit.PtLeftLower.X) * 2 / 3
            theSource.slpSlope2D.SlopeLimit.SecondPtL.X = Math.Round(slpCoord, 3)
            y = TopY_From_GroundSurfaceX(theSource.slpSlope2D.SlopeLimit.SecondPtL.X, theSource.GroundSurfaceEdgeList, theSource.EdgeList, blnIsVertical, blnDONE)
            theSource.slpSlope2D.SlopeLimit.SecondPtL.Y = Math.Round(y, 3)
            If Not blnDONE Then Return False

            theSource.slpSlope2D.SlopeLimit.SecondPtR = theSource.slpSlope2D.SlopeLimit.PtRightUpper

        Else
            theSource.slpSlope2D.SlopeLimit.firstPtL = theSource.slpSlope2D.SlopeLimit.PtLeftUpper
            theSource.slpSlope2D.SlopeLimit.firstPtR = theSource.slpSlope2D.SlopeLimit.PtRightUpper
        End If
        Return True

    End Function
    ''' <summary>
    ''' Set default setting for slope limit. It only works for 3D model
    ''' </summary>
    ''' <param name="svFEDataSource"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Set_Initial_SlopeLimit_3D(ByVal svFEDataSource As SYMENIAFrontEndModelSource) As Boolean
        If svFEDataSource.slpSlope3D Is Nothing Then
            svFEDataSource.slpSlope3D = New Slope3D()
        End If
        'set default slope limit
        If svFEDataSource.slpSlope3D.RotationAngle = 0 OrElse Not svFEDataSource.SlopeSolverIsRunning Then
            Dim bbox As SYMENIA.CalroTec.Geometry.BoundingBox3d = svFEDataSource.PhysicalBoundingBox()
            With svFEDataSource.slpSlope3D.SlopeLimit
                .XS = bbox.MinX
                .YS = bbox.MinY
                .XE = bbox.MaxX
                .YE = bbox.MaxY
                .zMin = bbox.MinZ
                .zMax = bbox.MaxZ
            End With
            ' nX grid points give nX - 1 intervals. For example, XS = 0, XE = 100, nX = 11 gives
            ' dx = 10. nX and nY must be at least 2.
            svFEDataSource.slpSlope3D.dx = (svFEDataSource.slpSlope3D.SlopeLimit.XE - svFEDataSource.slpSlope3D.SlopeLimit.XS) / (svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.nX - 1)
            svFEDataSource.slpSlope3D.dy = (svFEDataSource.slpSlope3D.SlopeLimit.YE - svFEDataSource.slpSlope3D.SlopeLimit.YS) / (svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.nY - 1)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Set valid coordinate for the slope limit, making sure that and edge or point coordinate cannot cross over
    ''' another edge or point coordinate.
    ''' </summary>
    ''' <param name="theSource"></param>
    ''' <param name="ShowMessage">True indicates that a modal dialog will be shown to notify the user that input coordinates are incorrect</param>
    ''' <returns></returns>
    ''' <remarks>This method is only useful for 2D models</remarks>
    Public Shared Function ValidateSlopeLimitData(ByVal theSource As SYMENIAFrontEndModelSource, Optional ByVal ShowMessage As Boolean = False) As Boolean
        ' No 2D checks apply to 3D models, which are always reported valid here.
        If theSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then Return True

        If theSource.slpSlope2D Is Nothing Then Return False
        If theSource.slpSlope2D.SlopeLimit Is Nothing Then Return False
        With theSource.slpSlope2D.SlopeLimit
            ' Defaults overwrite any user-entered points before they are checked.
            If .blnUseDefaults Then Set_Default_SlopeLimit(theSource)
            'Make sure points are not crossing each other
            If ShowMessage AndAlso .firstPtL.X > .firstPtR.X Then
                MessageBox.Show(GlobalSettings.Language.Translate("RightXCoordinateMustBeGreaterThanTheLeftXCoordinate"), GlobalSettings.Language.Translate("TR_ErrorInInput"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            If ShowMessage AndAlso .blnUseSecondLimit Then
                If .SecondPtL.X > .SecondPtR.X Then
                    MessageBox.Show(GlobalSettings.Language.Translate("RightXCoordinateMustBeGreaterThanTheLeftXCoordinate"), GlobalSettings.Language.Translate("TR_ErrorInInput"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                If .firstPtR.X > .SecondPtL.X Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TheFirstRightXCoordinateMustBeLessThanTheSecondLeftXCoordinate"), GlobalSettings.Language.Translate("TR_ErrorInInput"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                If .SecondPtR.X <= .PtLeftUpper.X Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TheCoordinateMustBeBetweenTheSlopeBoundaries"), GlobalSettings.Language.Translate("TR_ErrorInInput"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
            End If

            If ShowMessage Then
                If .firstPtL.X >= .PtRightUpper.X Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TheCoordinateMustBeBetweenTheSlopeBoundaries"), GlobalSettings.Language.Translate("TR_ErrorInInput"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
            End If

            If .firstPtL.X > .firstPtR.X Then
                ' The sentinel sits far left of the slope, so the left-boundary check further down
                ' snaps this point back to PtLeftUpper. That check must stay after this step.
                .firstPtL.X = Single.MinValue
            End If

            ' When the outer two points coincide, the one farther from its own boundary is pushed
            ' out. For example, with a slope from 0 to 30 (midpoint 15), coinciding points at 20
            ' move the left point to PtLeftUpper. Points at 10 send the right point to the right
            ' boundary through the Single.MaxValue sentinel.
            If .firstPtL.X = .SecondPtR.X AndAlso .blnUseSecondLimit Then
                If .firstPtL.X > (.PtLeftUpper.X + .PtRightUpper.X) / 2 Then
                    .firstPtL.X = Single.MinValue
                Else
                    .SecondPtR.X = Single.MaxValue
                End If
            ElseIf .firstPtL.X = .firstPtR.X AndAlso Not .blnUseSecondLimit Then
                If .firstPtL.X > (.PtLeftUpper.X + .PtRightUpper.X) / 2 Then
                    .firstPtL.X = Single.MinValue
                Else
                    .firstPtR.X = Single.MaxValue
                End If
            End If

            If .firstPtR.X > .SecondPtL.X AndAlso .blnUseSecondLimit Then
                .firstPtR.X = (.firstPtL.X + .SecondPtL.X) / 2
            End If

            If .SecondPtL.X > .SecondPtR.X AndAlso .blnUseSecondLimit Then
                .SecondPtL.X = (.firstPtR.X + .SecondPtR.X) / 2
            End If

            If .SecondPtR.X <= .PtLeftUpper.X AndAlso .blnUseSecondLimit Then
                .SecondPtR = .PtRightUpper
            End If

            If .SecondPtL.X < .PtLeftUpper.X AndAlso .blnUseSecondLimit Then
                .SecondPtL.X = (.firstPtR.X + .SecondPtR.X) / 2
                If .firstPtR.X < .PtLeftUpper.X Then
                    ' Both neighbours are off the slope, so place SecondPtL two thirds of the way
                    ' from PtLeftUpper to SecondPtR. For example, 0 and 30 give 20.
                    .SecondPtL.X = .PtLeftUpper.X + ((.SecondPtR.X - .PtLeftUpper.X) * 2 / 3)
                End If
            End If

            If .firstPtR.X < .PtLeftUpper.X Then
                If .blnUseSecondLimit Then
                    .firstPtR.X = (.firstPtL.X + .SecondPtL.X) / 2
                    ' firstPtL may still be out of range here, possibly even Single.MinValue,
                    ' because it is only clamped further down. So the midpoint above is replaced
                    ' by a point halfway between PtLeftUpper and SecondPtL.
                    If .firstPtL.X < .PtLeftUpper.X Then
                        .firstPtR.X = .PtLeftUpper.X + ((.SecondPtL.X - .PtLeftUpper.X) / 2)
                    End If
                Else
                    .firstPtR = .PtRightUpper
                End If
            End If

            ' Runs after the firstPtR fixes, which rely on the unclamped firstPtL. Moving this
            ' clamp earlier changes where those fixes place firstPtR.
            If .firstPtL.X < .PtLeftUpper.X Then
                .firstPtL = .PtLeftUpper
            End If

            If .firstPtL.X >= .PtRightUpper.X Then
                .firstPtL = .PtLeftUpper
            End If

            ' When the second limit is used, a firstPtR at PtRightLower.X is also moved. This
            ' leaves room for the second pair to its right.
            If .firstPtR.X > .PtRightUpper.X OrElse (.firstPtR.X = .PtRightLower.X AndAlso .blnUseSecondLimit) Then
                If .blnUseSecondLimit Then
                    .firstPtR.X = (.firstPtL.X + .SecondPtL.X) / 2
                    ' If SecondPtL is also past the slope, the midpoint would fall outside. Use
                    ' one third of the way from firstPtL to PtRightUpper instead.
                    If .SecondPtL.X > .PtRightUpper.X Then .firstPtR.X = .firstPtL.X + ((.PtRightUpper.X - .firstPtL.X) / 3)

                Else
                    .firstPtR = .PtRightUpper
                End If
            End If

            If .SecondPtL.X > .PtRightUpper.X AndAlso .blnUseSecondLimit Then
                .SecondPtL.X = (.firstPtR.X + .SecondPtR.X) / 2
                ' If SecondPtR is also past the slope, for example at the Single.MaxValue
                ' sentinel, go halfway from firstPtR to PtRightUpper instead.
                If .SecondPtR.X > .PtRightUpper.X Then .SecondPtL.X = .firstPtR.X + (.PtRightUpper.X - .firstPtR.X) / 2
            End If

            If .SecondPtR.X > .PtRightUpper.X AndAlso .blnUseSecondLimit Then
                .SecondPtR = .PtRightUpper
            End If

            ' X values may have moved above, so every Y is recomputed to put the points back on
            ' the ground surface.
            CalculateSlopeLimitCoord(theSource.slpSlope2D.SlopeLimit, theSource.GroundSurfaceEdgeList, theSource.EdgeList, -1)
        End With

        Return True
    End Function

    ''' <summary>
    ''' Set valid coordinate for the slope limit, making sure that and edge or point coordinate cannot cross over
    ''' another edge or point coordinate.
    ''' </summary>
    ''' <param name="SlopeLimit"></param>
    ''' <param name="ShowMessage">True indicates that a modal dialog will be shown to notify the user that input coordinates are incorrect</param>
    ''' <returns></returns>
    ''' <remarks>This method is only useful for 3D models</remarks>
    Public Shared Function ValidateSlopeLimitData_3D(ByVal SlopeLimit As Slope_DEF.SlopeLimit_3D, ByVal ShowMessage As Boolean) As Boolean

        With SlopeLimit
            ' Equal start and end are rejected too, since the grid would have zero width. The
            ' result is False whether or not a message is shown.
            If .XS >= .XE Then
                If ShowMessage Then MessageBox.Show(GlobalSettings.Language.Translate("startXCoordinateMustBeLessThanTheEndXCoordinate"), GlobalSettings.Language.Translate("TR_ErrorInInput"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            If .YS >= .YE Then
                If ShowMessage Then MessageBox.Show(GlobalSettings.Language.Translate("StartYCoordinateMustBeLessThanTheEndYCoordinate"), GlobalSettings.Language.Translate("TR_ErrorInInput"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

        End With
        Return True
    End Function

    ''' <summary>
    ''' Obtain y coordinate of the 02 points which specified the slope limit. pointIndex is the index
    ''' of one of four points of the slope limit. Only the y coordinate of this point is calculated.
    ''' If pointIndex = -1, y coordinate of the four points are calculated.
    ''' </summary>
    ''' <param name="SlopeLimit"></param>
    ''' <param name="GroundSurfaceEdgeList"></param>
    ''' <param name="EdgeList"></param>
    ''' <param name="pointIndex"></param>
    ''' <returns></returns>
    ''' <remarks>This method is only valid for 2D models. pointIndex = 0: firstPtL, 1: firstPtR, 2: SecondPtL, 3: SecondPtR</remarks>
    Public Shared Function CalculateSlopeLimitCoord(ByVal SlopeLimit As Slope_DEF.SlopeLimit, ByVal GroundSurfaceEdgeList As List(Of Integer), ByVal EdgeList As List(Of GeneralDEF.Edge), Optional ByVal pointIndex As Integer = -1) As Boolean
        Dim blnDone As Boolean
        Dim blnIsVertical As Boolean
        Dim y As Double
        ' Stops at the first point whose X lies off the ground surface. Points handled before it
        ' keep their new Y.
        If pointIndex = -1 OrElse pointIndex = 0 Then
            y = TopY_From_GroundSurfaceX(SlopeLimit.firstPtL.X, GroundSurfaceEdgeList, EdgeList, blnIsVertical, blnDone)
            If Not blnDone Then
                Return False
            End If
            ' Unlike Set_Default_SlopeLimit, the Y stored here is not rounded.
            SlopeLimit.firstPtL.Y = y
        End If

        If pointIndex = -1 OrElse pointIndex = 1 Then
            y = TopY_From_GroundSurfaceX(SlopeLimit.firstPtR.X, GroundSurfaceEdgeList, EdgeList, blnIsVertical, blnDone)

            If Not blnDone Then
                Return False
            End If
            SlopeLimit.firstPtR.Y = y
        End If
        ' The second pair is left untouched when the second limit is off, even if pointIndex names
        ' it.
        If SlopeLimit.blnUseSecondLimit Then
            If pointIndex = -1 OrElse pointIndex = 2 Then
                y = TopY_From_GroundSurfaceX(SlopeLimit.SecondPtL.X, GroundSurfaceEdgeList, EdgeList, blnIsVertical, blnDone)
                If Not blnDone Then
                    Return False
                End If
                SlopeLimit.SecondPtL.Y = y
            End If
            If pointIndex = -1 OrElse pointIndex = 3 Then
                y = TopY_From_GroundSurfaceX(SlopeLimit.SecondPtR.X, GroundSurfaceEdgeList, EdgeList, blnIsVertical, blnDone)
                If Not blnDone Then
                    Return False
                End If
                SlopeLimit.SecondPtR.Y = y
            End If
        End If
        Return True
    End Function

End Class

End Namespace
