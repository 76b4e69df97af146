Imports SYMENIA.CalroTec

Namespace SVSFEModels
    <Serializable()>
    <Xml.Serialization.XmlRoot("REGION_POLYGON")>
    Public Class OneRegionPolygon
        Public Const InvalidID As Integer = -1
        ''' <summary>
        ''' Stays InvalidID when the parameterless constructor is used, which XmlSerializer needs.
        ''' The getter throws while the index is invalid, so check IsValidID first. XmlSerializer
        ''' reads this getter when writing, so an object whose index was never set throws during
        ''' serialization.
        ''' </summary>
        Private _shapeIndex As Integer = InvalidID

        ''' <summary>
        ''' Is the shape currently selected or not.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Selected As Boolean
        ''' <summary>
        ''' nVertex counts the vertices in use and can be smaller than pVertex.Length after
        ''' RecalculateGeometry. Some members loop to nVertex and others loop over the whole array.
        ''' </summary>
        Public nVertex As Integer = 0
        <Xml.Serialization.XmlArray("Points")>
        <Xml.Serialization.XmlArrayItem("P")>
        Public pVertex() As OneRegionPoint
        ''' <summary>
        ''' Not serialized, so it stays NULL after loading until RecalculateGeometry runs.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public pointsDirection As SYMENIAUtilities.Geometry.POINTS_DIRECTION = SYMENIAUtilities.Geometry.POINTS_DIRECTION.NULL

        Public ProbPara As EvneRa.Common.Slope_DEF.ProbabilityParameters

        Public Location_Option As SVSFEModels.EvneRa.Common.Constant.LINE_LOCATION_OPTION = SVSFEModels.EvneRa.Common.Constant.LINE_LOCATION_OPTION.MEAN

        Public nVertex_max As Integer
        <Xml.Serialization.XmlArray("Points_max")>
        <Xml.Serialization.XmlArrayItem("Point")>
        Public pVertex_max() As SVCommon.Geometry.SIMPLE_2D_POINT_D

        Public nVertex_min As Integer
        <Xml.Serialization.XmlArray("Points_min")>
        <Xml.Serialization.XmlArrayItem("Point")>
        Public pVertex_min() As SVCommon.Geometry.SIMPLE_2D_POINT_D

        Public Function IsValidID() As Boolean
            Return _shapeIndex <> InvalidID
        End Function

        <Xml.Serialization.XmlAttribute("ShapeIndex")>
        Public Property shapeIndex As Integer
            Get
                If _shapeIndex = InvalidID Then
                    Throw New Exception("Invalid shape index ID!")
                End If
                Return _shapeIndex
            End Get
            Set(value As Integer)
                _shapeIndex = value
            End Set
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Takes a unique index from the data source, so IsValidID holds from construction.
        ''' </summary>
        Public Sub New(svDataSource As SYMENIAFrontEndModelSource)
            _shapeIndex = svDataSource.GetUniqueIndexID()
        End Sub

        ''' <summary>
        ''' With no vertices, the minimum comes back as Double.MaxValue and the maximum as
        ''' Double.MinValue, so min is greater than max.
        ''' </summary>
        Public Sub GetBoundingBox(ByRef xMin As Double, ByRef xMax As Double, ByRef yMin As Double, ByRef yMax As Double)
            Dim pPoint As OneRegionPoint
            Dim j As Integer

            xMin = Double.MaxValue
            yMin = Double.MaxValue
            xMax = Double.MinValue
            yMax = Double.MinValue

            For j = 0 To nVertex - 1
                pPoint = pVertex(j)
                If xMin > pPoint.X Then xMin = pPoint.X
                If yMin > pPoint.Y Then yMin = pPoint.Y
                If xMax < pPoint.X Then xMax = pPoint.X
                If yMax < pPoint.Y Then yMax = pPoint.Y
                pPoint = Nothing
            Next j
        End Sub

        Public Function AppendPoint(svDataSource As SYMENIAFrontEndModelSource, x As Double, y As Double) As Integer
            ' Inserts at nVertex. If nVertex is below the array length, the new point lands before
            ' the trailing entries rather than at the very end.
            Return InsertPoint(svDataSource, nVertex, x, y)
        End Function

        Public Function AppendPoint(svDataSource As SYMENIAFrontEndModelSource, p As OneRegionPoint) As Integer
            Return InsertPoint(svDataSource, nVertex, p)
        End Function

        ''' <summary>
        ''' Insert a point with the given coordinates x and y as the index point in the polygon. All of the points after
        ''' the inserted point will be shifted accordingly to create an empty slot for the new point.
        ''' </summary>
        ''' <param name="index">The vertex index at which the new point will be inserted.</param>
        ''' <param name="x">x-Coordinates of the new point.</param>
        ''' <param name="y">y-Coordinates of the new point.</param>
        ''' <returns>The key (unique ID) of the newly inserted point.</returns>
        Public Function InsertPoint(svDataSource As SYMENIAFrontEndModelSource, index As Integer, x As Double, y As Double) As Integer
            Dim j As Integer
            If Not pVertex Is Nothing Then
                ' Trims trailing Nothing entries but always leaves at least one element. nVertex
                ' is then reset to the array length, so any trailing entry that
                ' RecalculateGeometry left out of nVertex is counted again.
                While (1)
                    ' Make sure there is not empty element in the last element of the array.
                    ' This prevents unexpected points sitting at (0, 0) when it gets written to the output XML file.
                    If pVertex.Length > 1 AndAlso pVertex(pVertex.Length - 1) Is Nothing Then
                        ReDim Preserve pVertex(pVertex.Length - 2) '(Re-Create the array to get rid of that bad point)
                        nVertex = pVertex.Length
                    Else
                        Exit While
                    End If
                End While
            End If
            ' Valid indexes are 0 to Count inclusive, and Count means append. With no array yet,
            ' the check uses nVertex, which is normally 0.
            If index < 0 OrElse index > If(pVertex Is Nothing, nVertex, pVertex.Count) Then
                Throw New ArgumentException("Index out of range")
            End If
            ' The array grows by one and the shift runs from the end downward, so each element is
            ' copied before it is overwritten. For example, inserting at 1 into 3 points sets
            ' p(3)=p(2), then p(2)=p(1), and p(1) then takes the new point.
            nVertex = If(pVertex Is Nothing, nVertex + 1, pVertex.Count + 1)
            ReDim Preserve pVertex(nVertex - 1)
            For j = nVertex - 1 To index + 1 Step -1
                pVertex(j) = pVertex(j - 1)
            Next j


            pVertex(index) = New OneRegionPoint(svDataSource, Nothing)
            ' Coordinates are rounded to 9 decimals, the same precision argument GetPointIndex
            ' uses, so a point inserted at 1.0000000004 is found again at 1.0.
            pVertex(index).X = Math.Round(x, 9)
            pVertex(index).Y = Math.Round(y, 9)
            pVertex(index).ResetDefaultBCs(svDataSource, index)

            ' The new vertex takes its node spacing from the vertex before it. A point inserted at
            ' index 0 keeps whatever spacing its settings already hold.
            If index > 0 Then
                With svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(pVertex(index).Key)
                    .NodeSpacing = svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(pVertex(index - 1).Key).NodeSpacing
                End With
            End If

            Return pVertex(index).Key
        End Function

        ''' <summary>
        ''' Insert a point with the given coordinates x and y as the index point in the polygon. All of the points after
        ''' the inserted point will be shifted accordingly to create an empty slot for the new point.
        ''' </summary>
        ''' <param name="index">The vertex index at which the new point will be inserted.</param>
        ''' <param name="p">The point to insert.</param>
        ''' <returns>The key (unique ID) of the newly inserted point.</returns>
        Public Function InsertPoint(svDataSource As SYMENIAFrontEndModelSource, index As Integer, p As OneRegionPoint) As Integer
            Dim j As Integer
            If Not pVertex Is Nothing Then
                While (1)
                    ' Make sure there is not empty element in the last element of the array.
                    ' This prevents unexpected points sitting at (0, 0) when it gets written to the output XML file.
                    If pVertex.Length > 1 AndAlso pVertex(pVertex.Length - 1) Is Nothing Then
                        ReDim Preserve pVertex(pVertex.Length - 2) '(Re-Create the array to get rid of that bad point)
                        nVertex = pVertex.Length
                    Else
                        Exit While
                    End If
                End While
            End If
            If index < 0 OrElse index > If(pVertex Is Nothing, nVertex, pVertex.Count) Then
                Throw New ArgumentException("Index out of range")
            End If
            nVertex = If(pVertex Is Nothing, nVertex + 1, pVertex.Count + 1)
            ReDim Preserve pVertex(nVertex - 1)
            For j = nVertex - 1 To index + 1 Step -1
                pVertex(j) = pVertex(j - 1)
            Next j
            ' The point is cloned and given a fresh key, so it does not share a key, and the
            ' settings looked up by that key, with p. Unlike the x,y overload, its coordinates are
            ' not rounded.
            pVertex(index) = p.Clone()
            pVertex(index).Key = svDataSource.GetUniqueIndexID()
            pVertex(index).ResetDefaultBCs(svDataSource, index)

            If index > 0 Then
                With svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(pVertex(index).Key)
                    .NodeSpacing = svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(pVertex(index - 1).Key).NodeSpacing
                End With
            End If

            Return pVertex(index).Key
        End Function

        ''' <summary>
        ''' Delete a point with the given index </summary>
        ''' <param name="index">Vertex index of the point to be removed.</param>
        Public Sub DeletePoint(index As Integer)
            ' Bounds are checked against nVertex. Deleting the last remaining point leaves an
            ' empty array, not Nothing.
            If index < 0 OrElse index >= nVertex Then
                Throw New ArgumentException("Index out of range")
            End If
            For j As Integer = index To nVertex - 2
                pVertex(j) = pVertex(j + 1)
            Next j
            nVertex -= 1
            ReDim Preserve pVertex(nVertex - 1)
        End Sub

        ''' <summary>
        ''' The offsets are subtracted, so an offset of (2, 3) moves (5, 5) to (3, 2). The whole
        ''' array is shifted, including entries beyond nVertex, and Nothing entries are skipped.
        ''' </summary>
        Public Sub Shift(offsetX As Double, offsetY As Double)
            If Not pVertex Is Nothing AndAlso pVertex.Length > 0 Then
                For i As Integer = 0 To pVertex.Length - 1
                    If Not pVertex(i) Is Nothing Then
                        pVertex(i).X -= offsetX
                        pVertex(i).Y -= offsetY
                    End If
                Next i
            End If
        End Sub

        ''' <summary>
        ''' Connect the last and the first point of the polygon, and then update all geometric info of the polygon.
        ''' </summary>
        Public Sub RecalculateGeometry()
            ' RecalculateGeometry needs at least one vertex. The closing duplicate is detected by
            ' exact equality and dropped only by reducing nVertex, so the array keeps that
            ' element. This method must run before InteriorAngle, which reads the edge data it
            ' computes.
            If pVertex(nVertex - 1).X = pVertex(0).X AndAlso pVertex(nVertex - 1).Y = pVertex(0).Y Then
                '''only if the last point is identical to the first point, then remove it.
                nVertex -= 1
            End If
            For j As Integer = 0 To nVertex - 1    'for each point
                pVertex(j).RecalculateAsPolygon(pVertex, nVertex, j)
            Next j
            ' Orientation is computed last, over the reduced vertex count.
            pointsDirection = SYMENIAUtilities.Geometry.TestPolygonCCWorCW(nVertex, pVertex)
        End Sub

        ''' <summary>
        ''' Law of cosines at this vertex. side is the chord from the previous point to the end
        ''' point, and cTheta = (L² + P² − side²) / (2·L·P), with L = Length and P = the distance to
        ''' the previous point. For example, with the previous point at (0,1), the vertex at (0,0)
        ''' and the end at (1,0): L = P = 1 and side = √2, so cTheta = 0, which gives 90°.
        ''' </summary>
        Public Function InteriorAngle(pointIndex As Integer) As Double
            Dim pPoint As OneRegionPoint, side As Double
            Dim bInside, bOnBoundary As Boolean
            Dim cTheta As Double, dAngle As Double
            Dim bResult As Boolean

            pPoint = pVertex(pointIndex)
            side = Math.Sqrt((pPoint.EndX - pPoint.PrevX) * (pPoint.EndX - pPoint.PrevX) + (pPoint.EndY - pPoint.PrevY) * (pPoint.EndY - pPoint.PrevY))
            bResult = SYMENIAUtilities.Geometry.PointInsidePolygonIncludeBoundary(pVertex, nVertex, pPoint.MidX, pPoint.MidY, bInside, bOnBoundary)
            cTheta = ((pPoint.Length * pPoint.Length + pPoint.DistanceTo(pPoint.PrevX, pPoint.PrevY) * pPoint.DistanceTo(pPoint.PrevX, pPoint.PrevY) - side * side) / 2 / pPoint.Length) / pPoint.DistanceTo(pPoint.PrevX, pPoint.PrevY)
            ' Clamping keeps rounding error from pushing Acos outside [-1, 1]. When a neighbour
            ' coincides with the vertex, L or P is zero and the result is not a meaningful angle.
            If cTheta > 1 Then cTheta = 1
            If cTheta < -1 Then cTheta = -1
            dAngle = Math.Acos(cTheta) * 180 / Math.PI
            ' When the Mid point of the vertex fails the polygon test, the angle is taken as
            ' reflex, 360 minus the computed angle.
            If Not bResult Then dAngle = 360 - dAngle
            Return dAngle
        End Function


        ''' <summary>
        ''' Each point is reset with its own vertex index, up to nVertex.
        ''' </summary>
        Public Sub ResetDefaultBCs(
                svDataSource As SYMENIAFrontEndModelSource,
                Optional surfaceIndex As Integer = InvalidID,
                Optional blnFixSides As Boolean = False)
            Dim i As Integer
            Dim point As OneRegionPoint

            For i = 0 To nVertex - 1
                point = pVertex(i)
                point.ResetDefaultBCs(svDataSource, i, surfaceIndex, blnFixSides)
            Next
        End Sub

        ''' <summary>
        ''' Walks back to the nearest earlier vertex that has a boundary name. Vertex 0 returns its
        ''' own name even when it has none. Recursion depth equals pointIndex, and softwareID is
        ''' only passed along.
        ''' </summary>
        Public Function GetParentBCBoundaryName2D(svDataSource As SYMENIAFrontEndModelSource,
                                                  softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                                  pointIndex As Integer) As String
            Dim point As FlexPDE.PointSettings
            point = svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(pVertex(pointIndex).Key)
            If point.HasBoundaryName() OrElse pointIndex <= 0 Then
                Return point.BoundaryName
            Else
                '''Continue to the previous point
                Return GetParentBCBoundaryName2D(svDataSource, softwareID, pointIndex - 1)
            End If
        End Function

        ''' <summary>
        ''' Analyses are tried in the order flow, chemical, heat and air flow, and only those in
        ''' ModelProcessDetailsList are checked. The first one in effect returns True.
        ''' </summary>
        Public Function IsInternalBCInEffect(
                svDataSource As SYMENIAFrontEndModelSource,
                index As Integer,
                Optional surfaceIndex As Integer = InvalidID) As Boolean
            If svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) AndAlso
                    IsInternalBCInEffect(svDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, index, surfaceIndex) Then
                Return True
            ElseIf svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX) AndAlso
                    IsInternalBCInEffect(svDataSource, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, index, surfaceIndex) Then
                Return True
            ElseIf svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT) AndAlso
                    IsInternalBCInEffect(svDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, index, surfaceIndex) Then
                Return True
            ElseIf svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW) AndAlso
                    IsInternalBCInEffect(svDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, index, surfaceIndex) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Scans vertices 0 to index in order and carries a state: an internal BC turns it on, a
        ''' Continue BC keeps it on only if it is already on, and any other BC, including Nothing,
        ''' turns it off. A vertex with no BCs leaves the state unchanged. For example, vertex 0
        ''' internal and vertices 1 and 2 Continue give True at index 2, and an ordinary BC at
        ''' vertex 3 gives False at index 3.
        ''' </summary>
        Public Function IsInternalBCInEffect(
                svDataSource As SYMENIAFrontEndModelSource,
                softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                index As Integer,
                Optional surfaceIndex As Integer = InvalidID) As Boolean
            Dim bcself As GeneralDEF.BC_FLUX_HEAT_CHEM
            Dim i As Integer
            Dim point As OneRegionPoint

            ' In 2D the surface index is always 0, whatever the caller passes.
            If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                surfaceIndex = 0
            End If

            IsInternalBCInEffect = False
            For i = 0 To index
                point = pVertex(i)
                For Each bcself In svDataSource.GetPointBC(softwareID, point.Key, surfaceIndex)
                    If bcself Is Nothing Then
                        IsInternalBCInEffect = False
                    ElseIf bcself.IsInternal(softwareID) Then
                        IsInternalBCInEffect = True
                    ElseIf IsInternalBCInEffect AndAlso bcself(softwareID) = SVSBCSettings.USER_BC_TYPE.Continue Then
                        IsInternalBCInEffect = True
                    Else
                        IsInternalBCInEffect = False
                    End If
                Next
                point = Nothing
            Next
        End Function

        Public Sub FixSVSolidBCs(
                svDataSource As SYMENIAFrontEndModelSource,
                isSegment As Boolean,
                Optional surfaceIndex As Integer = InvalidID)

        End Sub

        Public Sub FixSVSeismicBCs(
                svDataSource As SYMENIAFrontEndModelSource,
                isSegment As Boolean,
                Optional surfaceIndex As Integer = InvalidID)

        End Sub

        ''' <summary>
        ''' Here the analyses are selected through the Has flags rather than through
        ''' ModelProcessDetailsList.
        ''' </summary>
        Public Function ContainsInternalBCSingularity(
                svDataSource As SYMENIAFrontEndModelSource,
                Optional surfaceIndex As Integer = InvalidID) As Boolean
            If svDataSource.HasSVFlux AndAlso ContainsInternalBCSingularity(svDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, surfaceIndex) Then
                Return True
            ElseIf svDataSource.HasChemFlux AndAlso ContainsInternalBCSingularity(svDataSource, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, surfaceIndex) Then
                Return True
            ElseIf svDataSource.HasSVHeat AndAlso ContainsInternalBCSingularity(svDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, surfaceIndex) Then
                Return True
            ElseIf svDataSource.HasSVAirFlow AndAlso ContainsInternalBCSingularity(svDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, surfaceIndex) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' There is some issues with FlexPDE/Viewer when there are more than 1 boundaries in the same section with different internal BCs.
        ''' For example, the value of the given internal BC should be constant inside the given boundary. But if there are 2 boundaries
        ''' close together in the same section with different predefined internal BC values, the values close the middle between these 2
        ''' boundaries may become weird in FlexPDE/Viewer solution. So we try to detect those sections here, and we will add an extract
        ''' point between those point to avoid the problem caused by that.
        ''' </summary>
        Private Function ContainsInternalBCSingularity(
                svDataSource As SYMENIAFrontEndModelSource,
                softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                Optional surfaceIndex As Integer = InvalidID) As Boolean
            Dim point As OneRegionPoint
            Dim j, k As Integer
            Dim bcself As GeneralDEF.BC_FLUX_HEAT_CHEM
            Dim region As OneRegion
            Dim polygon As OneRegionPolygon
            Dim prevBC_Internal, firstBC_Internal As Boolean

            If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                surfaceIndex = 0
            End If
            prevBC_Internal = False
            firstBC_Internal = False
            For j = 0 To nVertex - 1
                point = pVertex(j)
                ' Only the first BC of each point is used because of the Exit For below. A point
                ' with no BCs leaves prevBC_Internal as it was.
                For Each bcself In svDataSource.GetPointBC(softwareID, point.Key, surfaceIndex)
                    ' A missing BC counts as not internal.
                    Dim thisBC_Internal = (Not bcself Is Nothing AndAlso bcself.IsInternal(softwareID))
                    If j = 0 Then
                        firstBC_Internal = thisBC_Internal
                    End If
                    ' We only consider it to be separated when the BC change from internal to external.
                    ' This should avoid a false positive such as when the BC change from PH to MS.
                    If j > 0 AndAlso prevBC_Internal <> thisBC_Internal Then '(Something's wrong here! We may have 2 internal boundaries in the same section.
                        ' Find the region and polygon of the current point
                        If Not bcself Is Nothing AndAlso bcself(softwareID) <> SVSBCSettings.USER_BC_TYPE.Continue Then
                            For k = 0 To svDataSource.RegionInfoList.Count - 1
                                region = CType(svDataSource.RegionInfoList(k), OneRegion)
                                For L As Integer = 0 To region.PolygonList.Count - 1
                                    polygon = CType(region.PolygonList(L), OneRegionPolygon)
                                    If SYMENIAUtilities.Geometry.PointInsidePolygonExcludeBoundary(polygon.pVertex, polygon.nVertex, point.X, point.Y, False, False) Then
                                        Return True
                                    End If
                                Next
                            Next
                        End If
                    End If
                    ' Wrap-around check between the last and the first vertex. The containment
                    ' test here uses the coordinates of vertex 0.
                    If j = nVertex - 1 AndAlso firstBC_Internal <> thisBC_Internal Then
                        If firstBC_Internal <> thisBC_Internal Then
                            'Something's wrong here! We may have 2 internal boundaries in the same section.
                            For k = 0 To svDataSource.RegionInfoList.Count - 1
                                region = CType(svDataSource.RegionInfoList(k), OneRegion)
                                For L As Integer = 0 To region.PolygonList.Count - 1
                                    polygon = CType(region.PolygonList(L), OneRegionPolygon)
                                    If SYMENIAUtilities.Geometry.PointInsidePolygonExcludeBoundary(polygon.pVertex, polygon.nVertex, pVertex(0).X, pVertex(0).Y, False, False) Then
                                        Return True
                                    End If
                                Next
                            Next
                        End If
                    End If
                    prevBC_Internal = thisBC_Internal
                    Exit For
                Next
                point = Nothing
            Next
            Return False
        End Function

        ''' <summary>
        ''' Get the smallest X-coordinate of the polygon points.
        ''' </summary>
        ''' <returns>xmin if it is in the polygon, and if the return is nothing, it means not in the polygon</returns>
        Public Function GetMinXPoint(Optional ByRef theTopPoint As OneRegionPoint = Nothing) As Double?
            ' Scans the whole array, but only points where IsPolygon is set. Strict < keeps the
            ' first of tied points. theTopPoint is a clone, so changing it does not touch the
            ' polygon. Returns Nothing when no polygon point exists.
            Dim xmin As Double = Double.MaxValue
            If Not pVertex Is Nothing Then
                For j As Integer = 0 To pVertex.Length - 1
                    Dim pCurrent As OneRegionPoint = pVertex(j)
                    If pCurrent.IsPolygon AndAlso pCurrent.X < xmin Then
                        xmin = pCurrent.X
                        theTopPoint = pCurrent.Clone
                    End If
                Next
            End If

            If xmin <> Double.MaxValue Then
                GetMinXPoint = xmin
            Else
                GetMinXPoint = Nothing
            End If

        End Function

        ''' <summary>
        ''' Get the largest X-coordinate of the polygon points.
        ''' </summary>
        ''' <returns>xmax if it is in the polygon, and if the return is nothing, it means not in the polygon</returns>
        Public Function GetMaxXPoint(Optional ByRef theTopPoint As OneRegionPoint = Nothing) As Double?
            Dim xmax As Double = Double.MinValue
            If Not pVertex Is Nothing Then
                For j As Integer = 0 To pVertex.Length - 1
                    Dim pCurrent As OneRegionPoint = pVertex(j)
                    ' >= keeps the last of tied points, unlike GetMinXPoint.
                    If pCurrent.IsPolygon AndAlso pCurrent.X >= xmax Then
                        xmax = pCurrent.X
                        theTopPoint = pCurrent.Clone
                    End If
                Next
            End If

            If xmax <> Double.MinValue Then
                GetMaxXPoint = xmax
            Else
                GetMaxXPoint = Nothing
            End If

        End Function

        ''' <summary>
        ''' Get the largest Y-coordinate of the polygon points.
        ''' </summary>
        ''' <returns>ymax if it is in the polygon, and if the return is nothing, it means not in the polygon</returns>
        Public Function GetMaxYPoint(Optional ByRef theTopPoint As OneRegionPoint = Nothing) As Double?
            Dim ymax As Double = Double.MinValue

            If Not pVertex Is Nothing Then
                For j As Integer = 0 To pVertex.Length - 1
                    Dim pCurrent As OneRegionPoint = pVertex(j)
                    ' Strict > keeps the first of tied points.
                    If pCurrent.IsPolygon AndAlso pCurrent.Y > ymax Then
                        ymax = pCurrent.Y
                        theTopPoint = pCurrent.Clone
                    End If
                Next
            End If

            If ymax <> Double.MinValue Then
                GetMaxYPoint = ymax
            Else
                GetMaxYPoint = Nothing
            End If

        End Function

        ''' <summary>
        ''' Get the smallest Y-coordinate of the polygon points.
        ''' </summary>
        ''' <returns>ymin if it is in the polygon, and if the return is nothing, it means not in the polygon</returns>
        Public Function GetMinYPoint() As Double?
            Dim ymin As Double = Double.MaxValue
            If Not pVertex Is Nothing Then
                For j As Integer = 0 To pVertex.Length - 1
                    Dim pCurrent As OneRegionPoint = pVertex(j)
                    ' <= keeps the last of tied points.
                    If pCurrent.IsPolygon AndAlso pCurrent.Y <= ymin Then
                        ymin = pCurrent.Y
                    End If
                Next
            End If
            If ymin <> Double.MaxValue Then
                GetMinYPoint = ymin
            Else
                GetMinYPoint = Nothing
            End If

        End Function

        ''' <summary>
        ''' Get the leftmost X-coordinate of the polygon points.
        ''' </summary>
        Public Function GetLeftPoint() As Double?
            Dim xmin As Double = Double.MaxValue
            If Not pVertex Is Nothing Then
                For j As Integer = 0 To pVertex.Length - 1
                    Dim pCurrent As OneRegionPoint = pVertex(j)
                    If pCurrent.IsPolygon AndAlso pCurrent.X <= xmin Then
                        xmin = pCurrent.X
                    End If
                Next
            End If

            If xmin <> Double.MaxValue Then
                GetLeftPoint = xmin
            Else
                GetLeftPoint = Nothing
            End If

        End Function

        ''' <summary>
        ''' Get the rightmost X-coordinate of the polygon points.
        ''' </summary>
        Public Function GetRightPoint() As Double?
            Dim xmax As Double = Double.MinValue

            If Not pVertex Is Nothing Then
                For j As Integer = 0 To pVertex.Length - 1
                    Dim pCurrent As OneRegionPoint = pVertex(j)
                    If pCurrent.IsPolygon AndAlso pCurrent.X > xmax Then
                        xmax = pCurrent.X
                    End If
                Next
            End If

            If xmax <> Double.MinValue Then
                GetRightPoint = xmax
            Else
                GetRightPoint = Nothing
            End If

        End Function

        ''' <summary>
        ''' Return the index of the polygon point that is close to the given input X and Y (with precision considered).
        ''' </summary>
        ''' <param name="x">X-Coordinate of the given point</param>
        ''' <param name="y">Y-Coordinate of the given point</param>
        ''' <returns>The index of the polygon point that is close to the given input X and Y (-1, if not exists.)</returns>
        Public Function GetPointIndex(x As Double, y As Double) As Integer
            ' Returns the first match among the first nVertex points. -1 here equals InvalidID.
            For i As Integer = 0 To nVertex - 1
                If SVCommon.Geometry.General.EquivalentTo(pVertex(i).X, x, 9) AndAlso SVCommon.Geometry.General.EquivalentTo(pVertex(i).Y, y, 9) Then
                    Return i
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' The probabilistic parameters count only when include is set and the main, min and max
        ''' point sets are all non-empty.
        ''' </summary>
        Public Function Have_Prob_Parameters() As Boolean

            If ProbPara IsNot Nothing AndAlso ProbPara.include Then
                Return nVertex > 0 AndAlso nVertex_min > 0 AndAlso nVertex_max > 0
            End If

            Return False

        End Function

        ''' <summary>
        ''' Convert to a standard SVCommon Polygon2d class.
        ''' </summary>
        ''' <returns>A SVCommon Polygon2d object.</returns>
        Public Function ToPolygon2d() As SVCommon.Geometry.Polygon2d
            ' Copies only the first nVertex points, so a closing duplicate that
            ' RecalculateGeometry dropped is left out.
            Dim p As New SVCommon.Geometry.Polygon2d(nVertex)
            For idx As Integer = 0 To nVertex - 1
                p.Add(New SVCommon.Geometry.Vector2d(pVertex(idx).X, pVertex(idx).Y))
            Next
            Return p
        End Function
    End Class
End Namespace
