Namespace SVSFEModels
''' <summary>
''' Model feature used to define features that show up on output plots
''' </summary>
<Serializable()>
<System.Xml.Serialization.XmlRoot("Feature")>
Public Class OneFeature : Implements ICloneable

    Private _ShowFeature As Boolean = True
    Private _showWaterTableOutsideModel As Boolean = True
    Private _linekey As Integer = 199
    Private _polyline As New OneRegionPolygon 'the polyline associated with this feature

    ''' <summary>
    ''' Use a list of layers to limit where this feature is made
    ''' </summary>
    <System.Xml.Serialization.XmlArray("LimitedLayers_Feature"), System.Xml.Serialization.XmlArrayItem("LLF", GetType(Boolean))>
    Public LimitedLayers As ArrayList

    ''' <summary>
    ''' Use a list of surfaces to limit where this feature is made
    ''' </summary>
    <System.Xml.Serialization.XmlArray("LimitedSurfaces_Feature"), System.Xml.Serialization.XmlArrayItem("LSF", GetType(Boolean))>
    Public LimitedSurfaces As ArrayList


    ''' <summary>
    ''' Switch to tell whether this feature is highlighted or not
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore>
    Public Selected As Boolean = False

    ''' <summary>
    ''' Class constructor
    ''' </summary>
    Sub New()
        ' XmlSerializer requires a parameterless constructor. A feature made this way keeps the
        ' default line key 199 and the polyline's default shape index.
        Me.Selected = False
    End Sub

    ''' <summary>
    ''' Class constructor
    ''' </summary>
    ''' <param name="objSYMENIAModel">model this feature belongs to</param>
    ''' <param name="lineKey">line key identifying this feature</param>
    Public Sub New(objSYMENIAModel As Model.LanroRenModel, lineKey As Integer)
        MyClass.New(objSYMENIAModel.svFEModelDataSource, lineKey)
    End Sub

    ''' <summary>
    ''' Class constructor
    ''' </summary>
    ''' <param name="feDataSource">Data source reference</param>
    ''' <param name="lineKey">line key identifying this feature</param>
    Public Sub New(feDataSource As SYMENIAFrontEndModelSource, lineKey As Integer)
        Me.Selected = False
        ' Each feature's polyline gets its own index from the data source.
        Me._polyline.shapeIndex = feDataSource.GetUniqueIndexID
        Me._linekey = lineKey

    End Sub

    ''' <summary>
    ''' Clear out the feature
    ''' </summary>
    Public Sub clear()
        'delete all points
        Me._polyline.nVertex = 0
    End Sub

    ''' <summary>
    ''' Add one polyline to this feature
    ''' </summary>
    ''' <param name="objSYMENIAModel">model this feature belongs to</param>
    ''' <param name="n">number of vertices in the polyline</param>
    ''' <param name="points">points (as an array (xpts, ypts))</param>
    ''' <returns>The polyline created</returns>
    Public Function AddOnePolyline(objSYMENIAModel As Model.LanroRenModel, n As Integer, points As Double(,)) As OneRegionPolygon

        'set vertices
        Me.Polyline.nVertex = n
        ' With n = 0 this makes an empty array. points(0, i) holds X and points(1, i) holds Y, and
        ' n must not exceed the second dimension.
        Dim apoints As OneRegionPoint() = New OneRegionPoint(Me.Polyline.nVertex - 1) {}
        For i As Integer = 0 To n - 1
            Dim onepoint As New OneRegionPoint(objSYMENIAModel.svFEModelDataSource)
            onepoint.X = points(0, i)
            onepoint.Y = points(1, i)
            apoints(i) = onepoint
        Next

        'set points and select it
        Polyline.pVertex = apoints
        Polyline.Selected = True
        Return Polyline
    End Function


    ''' <summary>
    ''' Add one polyline to this feature
    ''' </summary>
    ''' <param name="n">number of vertices in the polyline</param>
    ''' <param name="oneline">vertices that define this polyline</param>
    ''' <returns>The polyline created</returns>
    Public Function AddOnePolyline(n As Integer, oneline As SYMENIA.CalroTec.Geometry.Polygon2d) As OneRegionPolygon

        'set vertices
        Me.Polyline.nVertex = n
        Dim apoints As OneRegionPoint() = New OneRegionPoint(Me.Polyline.nVertex - 1) {}
        For i As Integer = 0 To n - 1
            ' Unlike the other overloads, these points are made without the data source and the
            ' polyline is not selected.
            Dim onepoint As New OneRegionPoint
            onepoint.X = oneline(i).X
            onepoint.Y = oneline(i).Y
            apoints(i) = onepoint
        Next

        'set points
        Polyline.pVertex = apoints
        Return Polyline
    End Function


    ''' <summary>
    ''' Add one polyline to this feature, this version is used by Bentley's GINT
    ''' </summary>
    ''' <param name="objSYMENIAModel">model this feature belongs to</param>
    ''' <param name="pxList">vertex X coordinates</param>
    ''' <param name="pyList">vertex Y coordinates</param>
    ''' <returns>The polyline created</returns>
    Public Function AddOnePolyline(objSYMENIAModel As Model.LanroRenModel, pxList As ArrayList, pyList As ArrayList) As OneRegionPolygon

        'set vertices
        Me.Polyline.nVertex = pxList.Count
        ' pyList must have at least as many items as pxList, and each item is converted with CDbl.
        Dim apoints As OneRegionPoint() = New OneRegionPoint(Me.Polyline.nVertex - 1) {}
        For i As Integer = 0 To Me.Polyline.nVertex - 1
            Dim onepoint As New OneRegionPoint(objSYMENIAModel.svFEModelDataSource)
            onepoint.X = CDbl(pxList(i))
            onepoint.Y = CDbl(pyList(i))
            apoints(i) = onepoint
        Next

        'set points and select it
        Polyline.pVertex = apoints
        Polyline.Selected = True
        Return Polyline
    End Function


    ''' <summary>
    ''' Clamp water table X-coordinates to the bounding box (horizontal portions of water table
    ''' that could be longer than that of the bounding box)
    ''' </summary>
    ''' <param name="bb">bounding box used to clamp (minimum and maximum X coordinates)</param>
    Private Sub ClampPolylineXCoordinates(bb As GeneralDEF.BOUNDING_BOX)
        ' A polyline with fewer than three vertices is not clamped, reversed or trimmed.
        If Me._polyline.nVertex < 3 Then Exit Sub
        Dim increase As Boolean = True

        'see if water table is increasing
        If Me._polyline.pVertex(0).X > Me._polyline.pVertex(Me._polyline.nVertex - 1).X Then
            increase = False
        End If

        'clamp the points
        For i As Integer = 1 To Me._polyline.nVertex - 1
            If increase Then
                If Me._polyline.pVertex(i).X < Me._polyline.pVertex(i - 1).X Then
                    Me._polyline.pVertex(i).X = Me._polyline.pVertex(i - 1).X
                End If
            Else
                If Me._polyline.pVertex(i).X > Me._polyline.pVertex(i - 1).X Then
                    Me._polyline.pVertex(i).X = Me._polyline.pVertex(i - 1).X
                End If
            End If
        Next

        'reverse the vertices if the points are providede in a decreasing order
        If increase = False Then
            Dim p As OneRegionPoint
            ' Pairs are swapped from the outside in, and with an odd count the middle vertex stays
            ' put. For example, 5 vertices swap (0,4) and (1,3). Afterwards X is non-decreasing
            ' from the first vertex to the last.
            For i As Integer = 0 To (Me._polyline.nVertex \ 2) - 1
                p = CType(Me._polyline.pVertex(i).Clone, OneRegionPoint)
                Me._polyline.pVertex(i) = CType(Me._polyline.pVertex(Me._polyline.nVertex - 1 - i).Clone, OneRegionPoint)
                Me._polyline.pVertex(Me._polyline.nVertex - 1 - i) = p
            Next
        End If

        'remove any vertices that might be outside the bounding box
        Dim n As Integer = 10000
        Dim pointDeleted As Boolean = False
        Do
            pointDeleted = False
            For i As Integer = 0 To Me._polyline.nVertex - 2
                ' A vertex is dropped only when it and the next one both lie left of MinX, so the
                ' last outside vertex stays and the line still reaches the box edge. The scan
                ' restarts after each deletion because the indices shift.
                If Me._polyline.pVertex(i).X < bb.MinX AndAlso Me._polyline.pVertex(i + 1).X < bb.MinX Then
                    Me._polyline.DeletePoint(i)
                    pointDeleted = True
                    Exit For
                End If
            Next
            n -= 1
        Loop While pointDeleted AndAlso n > 0
        Do
            pointDeleted = False
            For i As Integer = Me._polyline.nVertex - 1 To 1 Step -1
                ' This mirrors the left trim, scanning from the end. The outermost vertex beyond
                ' MaxX is kept and any further ones are dropped.
                If Me._polyline.pVertex(i).X > bb.MaxX AndAlso Me._polyline.pVertex(i - 1).X > bb.MaxX Then
                    Me._polyline.DeletePoint(i)
                    pointDeleted = True
                    Exit For
                End If
            Next
            n -= 1
        Loop While pointDeleted AndAlso n > 0

    End Sub

    ''' <summary>
    ''' Calculate the bounding box of the model using region boundaries
    ''' </summary>
    ''' <param name="svDataSource">Data source reference</param>
    ''' <param name="boundingBox">bounding box passed back to the sub with minimum and maximum X and Y that provides
    ''' the maximum extent of the model's regions</param>
    Private Sub CalculateRealBoundingBox(svDataSource As SYMENIAFrontEndModelSource, ByRef boundingBox As GeneralDEF.BOUNDING_BOX)
        ' The box starts inverted so that any vertex replaces it. With no region shapes it is
        ' returned still inverted, with MinX at Double.MaxValue.
        boundingBox.MinX = Double.MaxValue
        boundingBox.MinY = Double.MaxValue
        boundingBox.MaxX = Double.MinValue
        boundingBox.MaxY = Double.MinValue

        'get the bounding box from the list of regions
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim maxi = svDataSource.RegionInfoList.Count - 1
        Dim onePolygon As OneRegionPolygon
        Dim oneCircle As OneRegionCircle
        For i = 0 To maxi

            'Get bounding box of polygon regions
            Dim oneRegionInfo As OneRegion = CType(svDataSource.RegionInfoList.Item(i), OneRegion)
            Dim maxj = oneRegionInfo.PolygonList.Count - 1
            For j = 0 To maxj
                onePolygon = CType(oneRegionInfo.PolygonList.Item(j), OneRegionPolygon)
                Dim maxk = onePolygon.nVertex - 1
                For k = 0 To maxk
                    If onePolygon.pVertex(k).X < boundingBox.MinX Then boundingBox.MinX = onePolygon.pVertex(k).X
                    If onePolygon.pVertex(k).X > boundingBox.MaxX Then boundingBox.MaxX = onePolygon.pVertex(k).X
                    If onePolygon.pVertex(k).Y < boundingBox.MinY Then boundingBox.MinY = onePolygon.pVertex(k).Y
                    If onePolygon.pVertex(k).Y > boundingBox.MaxY Then boundingBox.MaxY = onePolygon.pVertex(k).Y
                Next
            Next

            'Get bounding box of circular regions
            Dim maxj2 = oneRegionInfo.CircleList.Count - 1
            For j = 0 To maxj2
                oneCircle = CType(oneRegionInfo.CircleList.Item(j), OneRegionCircle)
                ' A circle counts by its centre plus or minus its radius. For example, centre X 10
                ' with radius 3 spans 7 to 13.
                If oneCircle.point0.X - oneCircle.radius < boundingBox.MinX Then boundingBox.MinX = oneCircle.point0.X - oneCircle.radius
                If oneCircle.point0.X + oneCircle.radius > boundingBox.MaxX Then boundingBox.MaxX = oneCircle.point0.X + oneCircle.radius
                If oneCircle.point0.Y - oneCircle.radius < boundingBox.MinY Then boundingBox.MinY = oneCircle.point0.Y - oneCircle.radius
                If oneCircle.point0.Y + oneCircle.radius > boundingBox.MaxY Then boundingBox.MaxY = oneCircle.point0.Y + oneCircle.radius
            Next
        Next
    End Sub

    ''' <summary>
    ''' Add more points to make left and right boundaries of the watetable polyline be the same
    ''' or longer than the bounding box
    ''' </summary>
    ''' <param name="svDataSource">Data source reference</param>
    ''' <param name="bb">bounding box used to clamp (minimum and maximum X coordinates)</param>
    Private Sub AddPolylineEndPoints(svDataSource As SYMENIAFrontEndModelSource, bb As GeneralDEF.BOUNDING_BOX)

        'add end points on the left
        If Me._polyline.pVertex(0).X < Me._polyline.pVertex(Me._polyline.nVertex - 1).X Then
            If Me._polyline.pVertex(0).X > bb.MinX Then
                ' The extension copies the end vertex, so the added point keeps its Y and the line
                ' runs flat to MinX. For example, a first vertex at (2, 10) with MinX 0 gets (0,
                ' 10) in front of it. A vertex already at or beyond MinX is moved onto MinX
                ' instead.
                Dim p As OneRegionPoint = CType(Me._polyline.pVertex(0).Clone(), OneRegionPoint)
                p.X = bb.MinX
                Me._polyline.InsertPoint(svDataSource, 0, p)
            Else
                Me._polyline.pVertex(0).X = bb.MinX
            End If
        Else
            If Me._polyline.pVertex(Me._polyline.nVertex - 1).X > bb.MinX Then
                Dim p As OneRegionPoint = CType(Me._polyline.pVertex(Me._polyline.nVertex - 1).Clone(), OneRegionPoint)
                p.X = bb.MinX
                Me._polyline.AppendPoint(svDataSource, p)
            Else
                Me._polyline.pVertex(Me._polyline.nVertex - 1).X = bb.MinX
            End If
        End If

        'add points on the right
        If Me._polyline.pVertex(0).X < Me._polyline.pVertex(Me._polyline.nVertex - 1).X Then
            If Me._polyline.pVertex(Me._polyline.nVertex - 1).X < bb.MaxX Then
                Dim p As OneRegionPoint = CType(Me._polyline.pVertex(Me._polyline.nVertex - 1).Clone(), OneRegionPoint)
                p.X = bb.MaxX
                Me._polyline.AppendPoint(svDataSource, p)
            Else
                Me._polyline.pVertex(Me._polyline.nVertex - 1).X = bb.MaxX
            End If
        Else
            If Me._polyline.pVertex(0).X < bb.MaxX Then
                Dim p As OneRegionPoint = CType(Me._polyline.pVertex(0).Clone(), OneRegionPoint)
                p.X = bb.MaxX
                Me._polyline.InsertPoint(svDataSource, 0, p)
            Else
                Me._polyline.pVertex(0).X = bb.MaxX
            End If
        End If
    End Sub


    ''' <summary>
    ''' Add maissing points in water table polyline to keep it within defined regions
    ''' If the added points coridcide with exisiting points, it will not be added
    ''' Only one point is added perodic call to this sub
    ''' </summary>
    ''' <param name="svDataSource">Data source reference</param>
    ''' <returns>True if a water table point has been added</returns>
    Private Function AddMissingPolylinePoints(svDataSource As SYMENIAFrontEndModelSource) As Boolean
        Dim result As Boolean
        Dim p0 As New OneRegionPoint
        Dim p1 As New OneRegionPoint
        Dim ip0 As Boolean
        Dim ip1 As Boolean
        Dim intersection As OneRegionPoint

        ' At most one point is inserted per call, and the loop stops after an insertion because
        ' the indices after it shift. The caller repeats the call until it returns False.
        For i As Integer = 0 To Me._polyline.nVertex - 2
            p0.X = Me._polyline.pVertex(i).X
            p0.Y = Me._polyline.pVertex(i).Y
            p1.X = Me._polyline.pVertex(i + 1).X
            p1.Y = Me._polyline.pVertex(i + 1).Y

            'find if either point inside or outside
            ip0 = SYMENIAUtilities.Geometry.PointInsideRegions(svDataSource.SystemType, svDataSource.RegionInfoList, p0.X, p0.Y)
            ip1 = SYMENIAUtilities.Geometry.PointInsideRegions(svDataSource.SystemType, svDataSource.RegionInfoList, p1.X, p1.Y)

            'if ip0 and ip1 both equals true (inside polygons) then we can exit the loop
            If (ip0 And ip1) Then Continue For

            'find all line x polygon intersections
            intersection = SYMENIAUtilities.Geometry.LineWithRegionGeometryIntersection(svDataSource, p0, p1, ip0, ip1, True)

            'if found an intersection, add as a point to the watertable
            If Not intersection.EquivalentTo(Me._polyline.pVertex(i), 3) AndAlso Not intersection.EquivalentTo(Me._polyline.pVertex(i + 1), 3) Then
                Dim skipNext As Boolean = False
                Dim skipPrev As Boolean = False
                If i <> 0 AndAlso intersection.EquivalentTo(Me._polyline.pVertex(i - 1), 3) Then skipNext = True
                If i <> (Me._polyline.nVertex - 2) AndAlso intersection.EquivalentTo(Me._polyline.pVertex(i + 2), 3) Then skipPrev = True
                If Not (skipNext OrElse skipPrev) Then
                    ' The new vertex is copied from the next vertex so any other data it carries
                    ' is kept, and only X and Y are replaced.
                    Dim p As OneRegionPoint = CType(Me._polyline.pVertex(i + 1).Clone(), OneRegionPoint)
                    p.X = intersection.X
                    p.Y = intersection.Y
                    Me._polyline.InsertPoint(svDataSource, i + 1, p)
                    result = True
                    Exit For
                End If
            End If
        Next
        'if not found return false
        Return result
    End Function

    ''' <summary>
    ''' Remove extraneous points from the watertable polyline (points outside polygons)
    ''' Only one point is removed perodic call to this sub
    ''' </summary>
    ''' <returns>True if a water table point has been removed</returns>
    Private Function RemoveExtraPolylinePoints(svDataSource As SYMENIAFrontEndModelSource) As Boolean
        Dim result As Boolean
        'do not remove point if there are less than 3 points in the polyline
        If Me._polyline.nVertex < 3 Then Return False
        Dim p0 As OneRegionPoint
        ' Only interior vertices are tested, so the two ends placed on the box edges stay even
        ' when they lie outside every region.
        For i As Integer = 1 To Me._polyline.nVertex - 2
            p0 = CType(Me._polyline.pVertex(i).Clone(), OneRegionPoint)
            If SYMENIAUtilities.Geometry.PointInsideRegions(svDataSource.SystemType, svDataSource.RegionInfoList, p0.X, p0.Y) = False Then
                'remove any point that does not belong inside any region
                Me._polyline.DeletePoint(i)
                result = True
                Exit For
            End If
        Next
        'if none found then return false
        Return result
    End Function


    ''' <summary>
    ''' Level off daylighted portion of the waternet polyline
    ''' </summary>
    ''' <param name="svDataSource">Data source reference</param>
    Private Sub LevelOffDaylightedWaterTableSections(svDataSource As SYMENIAFrontEndModelSource)
        'level off any daylighted sections of the watertable
        For i As Integer = 0 To Me._polyline.nVertex - 2
            Dim p0 As OneRegionPoint = CType(Me._polyline.pVertex(i).Clone, OneRegionPoint)
            Dim p1 As OneRegionPoint = CType(Me._polyline.pVertex(i + 1).Clone, OneRegionPoint)
            'if the line is inside the region then continue
            If SYMENIAUtilities.Geometry.LineInsideRegions(svDataSource, p0, p1) Then Continue For
            ' A daylighted first or last segment is made flat by copying the Y of its inner vertex
            ' to its end vertex.
            If i = 0 Then
                Me._polyline.pVertex(i).Y = Me._polyline.pVertex(i + 1).Y
            ElseIf i = Me._polyline.nVertex - 2 Then
                Me._polyline.pVertex(i + 1).Y = Me._polyline.pVertex(i).Y
            Else
                ' An inner daylighted segment is replaced by a level line at the mean Y, widened
                ' halfway toward both neighbours and cut against the region geometry. For example,
                ' Y values 10 and 14 give 12, and p0.X 20 with a previous X of 10 moves to 15.
                Dim newy As Double = (Me._polyline.pVertex(i).Y + Me._polyline.pVertex(i + 1).Y) / 2
                p0.X -= (p0.X - Me._polyline.pVertex(i - 1).X) / 2
                p0.Y = newy
                p1.X += (Me._polyline.pVertex(i + 2).X - p1.X) / 2
                p1.Y = newy
                ' Each call moves p0 or p1 onto the crossing it returns, so the second call,
                ' made with the same points, finds the other crossing.
                Dim intersection1 As OneRegionPoint = CType(SYMENIAUtilities.Geometry.LineWithRegionGeometryIntersection(svDataSource, p0, p1, True, True, True).Clone, OneRegionPoint)
                Dim intersection2 As OneRegionPoint = CType(SYMENIAUtilities.Geometry.LineWithRegionGeometryIntersection(svDataSource, p0, p1, True, True, True).Clone, OneRegionPoint)
                ' The two results are stored left to right so the vertices stay in increasing X
                ' order.
                If intersection1.X < intersection2.X Then
                    Me._polyline.pVertex(i) = intersection1
                    Me._polyline.pVertex(i + 1) = intersection2
                Else
                    Me._polyline.pVertex(i) = intersection2
                    Me._polyline.pVertex(i + 1) = intersection1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' This routine makes sure that the watertable poly line is defined at boundaries
    ''' and is contained only inside regions
    ''' </summary>
    ''' <param name="svDataSource">Data source reference</param>
    Public Sub RebuildWaterTablePolyline(svDataSource As SYMENIAFrontEndModelSource)

        'get a copy of the watertable polyline
        If Me._polyline IsNot Nothing AndAlso Me._polyline.nVertex <> 0 Then

            'round all up watertable points to avoid rounding errors
            For i As Integer = 0 To Me._polyline.nVertex - 1
                Me._polyline.pVertex(i).Round(9)
            Next

            'create bounding box
            Dim bb As New GeneralDEF.BOUNDING_BOX
            Me.CalculateRealBoundingBox(svDataSource, bb)

            'alter coordinates of the watertable polyline vertices
            Me.ClampPolylineXCoordinates(bb)
            Me.AddPolylineEndPoints(svDataSource, bb)

            'add missing points to the watertable
            Dim n As Integer = 10000
            While Me.AddMissingPolylinePoints(svDataSource) AndAlso n > 0
                n -= 1
            End While

            'remove extraneous points from the watertable
            n = Me._polyline.nVertex - 1
            While Me.RemoveExtraPolylinePoints(svDataSource) AndAlso n > 0
                n -= 1
            End While

            'level off daylighted portions of the poly line
            Me.LevelOffDaylightedWaterTableSections(svDataSource)

            'remove the vertices lying outside the model
            If Me.ShowWaterTableOutsideModel = False AndAlso Me._polyline.nVertex > 2 Then
                ' A vertex is kept if it lies inside or on the boundary of any original region
                ' entity. With no entities nothing is marked, and every vertex stays.
                Dim withinTheModelList As New List(Of Integer)
                Dim withinTheModel As Boolean = False
                For i As Integer = 0 To Me._polyline.pVertex.Count - 1
                    If svDataSource.OriginalRegionEntities Is Nothing Then Continue For
                    For Each node As SYMENIAEntities.EntityBase In svDataSource.OriginalRegionEntities
                        Dim geoNode As SYMENIAEntities.GeometryNode = CType(node, SYMENIAEntities.GeometryNode)
                        If geoNode.PointsCurrent.PointInsidePolygonIncludeBoundary(Me._polyline.pVertex(i).X, Me._polyline.pVertex(i).Y) = True Then
                            withinTheModel = True
                        End If
                    Next
                    If Not withinTheModel Then withinTheModelList.Add(i)
                    withinTheModel = False
                Next
                ' Indices were gathered in ascending order. Deleting from the highest down keeps
                ' the lower ones valid, because each deletion shifts later vertices back by one.
                ' For example, deleting 2 and then 5 would remove what was vertex 6.
                withinTheModelList.Reverse()
                For Each i As Integer In withinTheModelList
                    Me._polyline.DeletePoint(i)
                Next
            End If

            'make sure that there are no duplicated points
            Me.RemoveDuplicatedWaterTablePoints()

        End If
    End Sub

    ''' <summary>
    ''' Remove duplicated pixel coordinates assigned to the water table polyline.
    ''' </summary>
    ''' <remarks>
    ''' This may happen when running the interpolation process or via other means of doing external manipulations
    ''' of SVFlux model data
    ''' </remarks>
    Public Sub RemoveDuplicatedWaterTablePoints()
        ' The scan runs backwards so that deleting i leaves the lower indices unchanged. Only
        ' neighbouring vertices are compared, so a run of equal points shrinks to its first point.
        For i As Integer = Me._polyline.nVertex - 1 To 1 Step -1
            Dim p As OneRegionPoint = Me._polyline.pVertex(i)
            If Me._polyline.pVertex(i - 1).EquivalentTo(p, 3) Then Me._polyline.DeletePoint(i)
        Next
    End Sub

    ''' <summary>
    ''' This looks for a region polygon edge running exactly from x0 to x1, in either direction,
    ''' with both ends at or below wtY, and keeps the highest such pair in y0 and y1. X is compared
    ''' for exact equality. When no edge matches it returns False and leaves both values at
    ''' Double.MinValue.
    ''' </summary>
    Private Function FindHighestLineSegment(svDataSource As SYMENIAFrontEndModelSource, x0 As Double, x1 As Double, wtY As Double, ByRef y0 As Double, ByRef y1 As Double) As Boolean
        Dim result As Boolean
        Dim found As Boolean = False
        y0 = Double.MinValue
        y1 = Double.MinValue
        For irgn = 0 To svDataSource.RegionInfoList.Count - 1
            Dim rgn As OneRegion = CType(svDataSource.RegionInfoList(irgn), OneRegion)
            For ipoly = 0 To rgn.PolygonList.Count - 1
                Dim poly As OneRegionPolygon = CType(rgn.PolygonList(ipoly), OneRegionPolygon)
                For k As Integer = 0 To poly.nVertex - 1
                    Dim p0 As OneRegionPoint = poly.pVertex(k)
                    ' Mod closes the polygon with the edge from the last vertex back to the first.
                    Dim p1 As OneRegionPoint = poly.pVertex((k + 1) Mod poly.nVertex)
                    ' The kept pair is replaced only when both ends are higher than it.
                    If p0.X = x0 AndAlso p1.X = x1 AndAlso p0.Y > y0 AndAlso p0.Y <= wtY AndAlso p1.Y > y1 AndAlso p1.Y <= wtY Then
                        y0 = p0.Y
                        y1 = p1.Y
                        found = True
                    End If
                    If p0.X = x1 AndAlso p1.X = x0 AndAlso p0.Y > y1 AndAlso p0.Y <= wtY AndAlso p1.Y > y0 AndAlso p1.Y <= wtY Then
                        y1 = p0.Y
                        y0 = p1.Y
                        found = True
                    End If
                Next
            Next
        Next
        If found Then
            result = True
        Else
            result = False
        End If
        Return result
    End Function


    ''' <summary>
    ''' Populates one list with vertices of polygons (smaller daylighter polygons are made)
    ''' that make up the daylighted waternet above region boundaries. Another list populates
    ''' a flag if the polygon is sitting on the waternet. It is always true expet for the second
    ''' polygons in a sequence of daylighted polygons of uniform wiodth.
    ''' </summary>
    ''' <param name="svDataSource">Data source reference</param>
    ''' <param name="thePolygons">List that geratess a list of point collections that form polygons
    '''                           making up daylighted sections of the water table polyline.</param>
    Public Sub GetDaylightedWaterTablePolygons(svDataSource As SYMENIAFrontEndModelSource,
                                               ByRef thePolygons As List(Of List(Of SVCommon.Geometry.SIMPLE_2D_POINT_D)))

        ' An empty polyline returns before thePolygons is cleared, so the list keeps its previous
        ' contents.
        If Me._polyline.pVertex Is Nothing OrElse Me._polyline.nVertex = 0 Then Return

        'recover solution domain model boundaries
        Dim minX As Double
        Dim minY As Double
        Dim maxX As Double
        Dim maxY As Double
        Dim prevlX As Double
        Dim prevlY As Double
        'determine upper and lower bounds on the waternet
        Dim xExtPoints As New List(Of Double)
        Dim wnPoints As New List(Of Double)
        Dim dlPoints As New List(Of SYMENIA.CalroTec.Geometry.SIMPLE_2D_POINT_D)
        Dim dlSideFlag As New List(Of Boolean)
        Dim dlLowerBound As New List(Of Double)
        Dim onLeftSide As Boolean
        'clear out external geometry lists
        thePolygons.Clear()

        'get the model bounding box
        svDataSource.GetTrueModelBoundary(minX, minY, maxX, maxY, True)

        'get external geometry X coordinates (from points defining
        'left and right sides of the model boundary, as weel as any
        'critical geometry X coordinates). Insert any missing points
        'coming from the watertable polyline.
        svDataSource.GetExternalGeometryXCoordinates(xExtPoints)
        For i As Integer = 0 To Me._polyline.nVertex - 1
            ' BinarySearch needs xExtPoints sorted, and inserting at Not index keeps it sorted.
            ' For example, in 0, 10, 20 a search for 15 returns -3, Not gives 2, and 15 goes
            ' before 20. An X already present is not added twice.
            Dim index As Integer = xExtPoints.BinarySearch(Me._polyline.pVertex(i).X)
            If index < 0 Then
                index = Not index
                xExtPoints.Insert(index, Me._polyline.pVertex(i).X)
            End If
        Next

        'find starting daylight wn points (y coordinates)
        prevlX = Me._polyline.pVertex(0).X
        prevlY = Me._polyline.pVertex(0).Y

        'for each x points in "xExtPoints" find the waternet y points
        For Each xPoint As Double In xExtPoints

            'reset X and Y values
            Dim found As Boolean = False
            ' Vertex X must be non-decreasing, as RebuildWaterTablePolyline leaves it. Every entry
            ' of xExtPoints gets exactly one Y in wnPoints, and the two lists are read together by
            ' index below.
            For i As Integer = 0 To Me._polyline.nVertex - 2
                If xPoint >= Me._polyline.pVertex(i).X AndAlso xPoint <= Me._polyline.pVertex(i + 1).X Then
                    SYMENIAUtilities.Geometry.LineLine2DIntersected(xPoint, minY, xPoint, maxY,
                                                    Me._polyline.pVertex(i).X, Me._polyline.pVertex(i).Y,
                                                    Me._polyline.pVertex(i + 1).X, Me._polyline.pVertex(i + 1).Y,
                                                    prevlX, prevlY, True)
                    wnPoints.Add(prevlY)
                    found = True
                    Exit For
                End If
            Next
            'couldn't find appropriate points for interpolation insert the
            'next y point if one already exists
            If Not found Then
                wnPoints.Add(prevlY)
            End If
        Next

        'find upper left and right daylighted polygon points
        onLeftSide = False
        For i As Integer = 0 To xExtPoints.Count - 1
            Dim presoulactpt = New OneRegionPoint()

            presoulactpt.X = xExtPoints(i)
            presoulactpt.Y = wnPoints(i)

            If (presoulactpt.IsInternalRegionPoint(svDataSource)) Then
                onLeftSide = False
            Else
                Dim daylightpolypt = New SVCommon.Geometry.SIMPLE_2D_POINT_D()

                daylightpolypt.X = xExtPoints(i)
                daylightpolypt.Y = wnPoints(i)
                dlPoints.Add(daylightpolypt)
                dlSideFlag.Add(onLeftSide)
                onLeftSide = True
            End If
        Next

        'create a list of lower Y bounds for all daylighted points
        For Each crtPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D In dlPoints
            dlLowerBound.Add(svDataSource.FindDaylightedLowerBound(crtPoint.X, crtPoint.Y))
        Next
        'make polygons starting from the water table (wn points)
        For i As Integer = 0 To dlPoints.Count - 2
            ' Vertices go top left, top right, bottom right, bottom left. The tops lie on the
            ' water table and the bottoms at the lower bounds found above.
            Dim apolygon = New List(Of SYMENIA.CalroTec.Geometry.SIMPLE_2D_POINT_D)
            Dim Point As New SVCommon.Geometry.SIMPLE_2D_POINT_D()

            Point.X = dlPoints(i).X
            Point.Y = dlPoints(i).Y
            apolygon.Add(Point)
            Point.X = dlPoints(i + 1).X
            Point.Y = dlPoints(i + 1).Y
            apolygon.Add(Point)
            Point.X = dlPoints(i + 1).X
            Point.Y = dlLowerBound(i + 1)
            apolygon.Add(Point)
            Point.X = dlPoints(i).X
            Point.Y = dlLowerBound(i)
            apolygon.Add(Point)
            ' A polygon is made only between two daylighted points that are next to each other in
            ' xExtPoints, never across an internal stretch. It is skipped when the top equals the
            ' lower bound at both X values, that is, when both sides have zero height.
            If dlSideFlag(i + 1) Then
                If apolygon(1).Y <> apolygon(2).Y OrElse apolygon(0).Y <> apolygon(3).Y Then
                    thePolygons.Add(apolygon)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Clone this object
    ''' </summary>
    ''' <returns>copy of this object</returns>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return CType(SYMENIAUtilities.Miscelllaneous.CloneObject(Me), OneFeature)
    End Function

    ''' <summary>
    ''' Convert the object to a Feature node to be used by the Layer Manager
    ''' </summary>
    ''' <returns>The Geometry node used to represent this feature in the Layer Manager (adds LINE, TEXT, ATTRIBUTE, etc nodes)</returns>
    Public Function ToEntity(key As Integer, name As String) As SYMENIA.SYMENIAEntities.GeometryNode

        Dim points As New SYMENIA.CalroTec.Geometry.Polygon3d()
        For Each p As OneRegionPoint In Me.Polyline.pVertex

            ' A vertex at exactly (0, 0) is treated like a missing one and skipped, so a real
            ' point at the origin is not drawn.
            If p Is Nothing OrElse (p.X = 0 AndAlso p.Y = 0) Then Continue For

            points.Add(New SYMENIA.CalroTec.Geometry.Vector3d(p.X, p.Y, 0))

        Next

        ' The line is visible in plan view only, and every vertex has Z set to 0.
        Dim entity = New SYMENIAEntities.GeometryNode(key, name, SYMENIAEntities.GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE, points) With {
            .LineKey = Me.LineKey,
            .Visible = Me.Show,
            .PerSceneVisibility = New Dictionary(Of SYMENIADataSource.DisplayView, Boolean) From {
                {SYMENIADataSource.DisplayView.PlanView, True},
                {SYMENIADataSource.DisplayView.XYZView, False},
                {SYMENIADataSource.DisplayView.XZSlice, False},
                {SYMENIADataSource.DisplayView.YZSlice, False},
                {SYMENIADataSource.DisplayView.SDSlice, False},
                {SYMENIADataSource.DisplayView.XYZFlyby, False}
            }
        }

        Return entity
    End Function

#Region "Property Set/Get"
    ''' <summary>
    ''' Show the feature on the drawing
    ''' </summary>
    ''' <returns>True if feature displayed</returns>
    Public Property Show() As Boolean
        Get
            Return Me._ShowFeature
        End Get
        Set(ByVal value As Boolean)
            Me._ShowFeature = value
        End Set
    End Property

    ''' <summary>
    ''' Show the portion of water table feature outside the model boundary
    ''' </summary>
    ''' <returns>True if portion of the feature outside the domain are being displayed</returns>
    Public Property ShowWaterTableOutsideModel() As Boolean
        Get
            Return Me._showWaterTableOutsideModel
        End Get
        Set(ByVal value As Boolean)
            Me._showWaterTableOutsideModel = value
        End Set
    End Property


    ''' <summary>
    ''' Data object keys used to specify attributes
    ''' </summary>
    ''' <returns>The key assigned to this feature</returns>
    Public Property LineKey() As Integer
        Get
            Return Me._linekey
        End Get
        Set(ByVal value As Integer)
            Me._linekey = value
        End Set
    End Property

    ''' <summary>
    ''' The polyline associated with this feature layer
    ''' </summary>
    ''' <returns>Region polyline referencd by this feature</returns>
    Public Property Polyline() As OneRegionPolygon
        Get
            Return Me._polyline
        End Get
        Set(ByVal value As OneRegionPolygon)
            Me._polyline = value
        End Set
    End Property
#End Region

End Class
End Namespace
