' Cuts a vertical section through a layered model volume along a plane's right direction and turns
' it into two-dimensional regions and surface profiles. Column positions come from where the
' clipped region outlines and their holes cross the section line, plus evenly spaced extra points.
' Whichever public function runs first computes them once, and that same step sets the plane-local
' transform that both functions use for their output. CalculateRegions samples every surface at
' each column, builds cells between adjacent surfaces and columns, and merges neighbouring cells
' of the same layer and soil into polygons. CalculateSurface samples one geometry node at the same
' columns.
Imports NLog
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels

Namespace CalroTec.Algorithms
Public Class ColumnSlicer
    Dim dataSource As SYMENIAFrontEndModelSource
    Dim plane As Plane3d
    Dim numColumns As Integer
    ''' <summary>
    ''' Column positions sorted by distance along the plane's right vector. Nothing until
    ''' CalcColumnPoints runs, and still Nothing if the section line crosses no region.
    ''' </summary>
    Dim colPoints As IOrderedEnumerable(Of Vector3d) = Nothing
    ''' <summary>
    ''' Maps section points into the plane's local coordinates. It is set only in CalcColumnPoints,
    ''' so both public functions call that first.
    ''' </summary>
    Dim transform As Matrix4d

    ''' <summary>
    ''' A strip of merged cells in one layer band: matching top and bottom points, left to right.
    ''' regionId is the region index found for the strip's first cell.
    ''' </summary>
    Private Structure SlicedRegionColumnRecord
        Dim topPoints As List(Of Vector3d)
        Dim botPoints As List(Of Vector3d)
        Dim regionId As Integer
        Dim originalRegionId As Integer
        Dim layerId As Integer
        Dim soilId As Integer
    End Structure

    Sub New(dataSource As SYMENIAFrontEndModelSource, plane As Plane3d, numColumns As Integer)
        Me.dataSource = dataSource
        Me.plane = plane
        Me.numColumns = numColumns
    End Sub

    Public Function CalculateRegions() As List(Of OneRegion)
        Dim mv = dataSource.ModelVolume
        Dim ans As New List(Of OneRegion)
        If colPoints Is Nothing Then CalcColumnPoints()
        If colPoints Is Nothing Then Return ans
        ' Indexed as (surface, column). Surface 0 is the bottom and the last surface is the top.
        Dim geomPoints(mv.Surfaces.Count() - 1, colPoints.Count - 1) As Vector3d

        ' Runs top-down so the surface above is already sampled when a lower one is clamped. For
        ' example, if the top reads 10 and the next surface interpolates to 12, the lower value
        ' becomes 10.
        For layer As Integer = mv.Surfaces.Count - 1 To 0 Step -1
            For i = 0 To colPoints.Count - 1
                Dim p = colPoints(i).ToVector2d()
                Dim z = mv.Surfaces(layer).GetInterpolatedElevation(p).RoundToGeoDec()
                If layer < mv.Surfaces.Count() - 1 Then
                    Dim zTop = geomPoints(layer + 1, i).Z
                    If z > zTop Then
                        z = zTop
                    End If
                End If

                geomPoints(layer, i) = New Vector3d(p.X, p.Y, z)
            Next
        Next


        ' Narrows the columns to the run that contains the plane point. An outside column before
        ' the point moves the start past it; the first outside column at or after the point ends
        ' the run just before it.
        Dim lastColStartIndexWithoutSlicing As Integer = 0
        Dim firstColEndIndexWithoutSlicing As Integer = colPoints.Count - 1

        Dim rightV = plane.Right
        For i = lastColStartIndexWithoutSlicing To firstColEndIndexWithoutSlicing
            Dim firstPoint = New Vector3d(geomPoints(0, i))
            ' Levels the point to the plane point's height, so the dot product below measures
            ' horizontal position only.
            firstPoint.Z = plane.Point.Z
            If Not mv.ClippedRegions.Any(Function(r) r.ContainsNotInHole(firstPoint.X, firstPoint.Y)) Then
                Dim x As Double = (firstPoint - plane.Point).Dot(rightV)
                If x < 0 Then
                    lastColStartIndexWithoutSlicing = i + 1
                Else
                    firstColEndIndexWithoutSlicing = i - 1
                    Exit For
                End If
            End If
        Next


        Dim regionRecords As New List(Of SlicedRegionColumnRecord)()
        ' Records whether the previous cell in this row was accepted. Only such a cell may be
        ' extended by the next one.
        Dim lastPolyInRegionAndLayer = True
        For layer = 0 To mv.Surfaces.Count - 2
            For i = lastColStartIndexWithoutSlicing To firstColEndIndexWithoutSlicing - 1
                Dim topLeft = geomPoints(layer + 1, i)
                Dim topRight = geomPoints(layer + 1, i + 1)
                Dim botLeft = geomPoints(layer, i)
                Dim botRight = geomPoints(layer, i + 1)

                ' A NaN corner means a surface is undefined here, so the cell is dropped.
                Dim isThinPolyPinchOut As Boolean = Double.IsNaN(topLeft.Z) OrElse Double.IsNaN(topRight.Z) OrElse Double.IsNaN(botRight.Z) OrElse Double.IsNaN(botLeft.Z)
                ' A zero-thickness left edge forces a new strip instead of extending the previous
                ' one.
                Dim isBottomPolyPinchOut = topLeft.Z.IsWithinTolerance(botLeft.Z, 0.001)
                Dim isTopPolyPinchOut As Boolean
                If layer < mv.Surfaces.Count() - 2 Then
                    'try to reject pinch outs from two-dim regions. Two-dim regions will have both points at zero thickness, while a layer higher up will have a flat bottom at zero but a thicker existing region.
                    isTopPolyPinchOut = isThinPolyPinchOut OrElse ((topLeft.Z = botLeft.Z AndAlso topRight.Z = botRight.Z))
                Else
                    'Last layer we can't reject two-dim pinch outs. Just check for thinness of layer
                    isTopPolyPinchOut = topLeft.Z.IsWithinTolerance(botLeft.Z, 0.0011) AndAlso topRight.Z.IsWithinTolerance(botRight.Z, 0.0011)
                End If

                ' The midpoint of the top edge decides the region. The first clipped region
                ' containing it outside its holes wins.
                Dim centerPoint = (topLeft + topRight) / 2.0
                Dim regionIndex As Integer = -1

                For Each region In mv.ClippedRegions
                    If region.ContainsNotInHole(centerPoint.X, centerPoint.Y) Then
                        regionIndex = region.EntityRegionIndex
                        Exit For
                    End If
                Next

                If regionIndex >= 0 AndAlso Not isThinPolyPinchOut AndAlso Not isTopPolyPinchOut Then
                    Dim oldRegion As OneRegion = dataSource.RegionInfoList.Item(regionIndex)
                    Dim soilIndex As Integer = oldRegion.RegionLayerSoilIndex.Item(layer)

                    ' SlicedRegionColumnRecord is a structure, so this is a copy. Its point lists
                    ' are still the same list objects, so the Add calls below change the stored
                    ' record.
                    Dim lastPoly As SlicedRegionColumnRecord
                    If regionRecords.Count <= 0 Then
                        lastPoly = New SlicedRegionColumnRecord()
                    Else
                        lastPoly = regionRecords.Item(regionRecords.Count - 1)
                    End If


                    ' Extends the last strip only when all of these hold: this is not the first
                    ' column of the run, it is the same band, the previous cell was accepted, the
                    ' soil matches, and the left edge has thickness. The region index itself is
                    ' not compared.
                    If (i > lastColStartIndexWithoutSlicing AndAlso lastPoly.layerId = layer + 1 AndAlso lastPolyInRegionAndLayer AndAlso soilIndex = lastPoly.soilId AndAlso Not isBottomPolyPinchOut) Then
                        lastPoly.topPoints.Add(topRight)
                        lastPoly.botPoints.Add(botRight)
                    Else
                        Dim currentPoly = New SlicedRegionColumnRecord()
                        currentPoly.topPoints = New List(Of Vector3d) From {topLeft, topRight}
                        currentPoly.botPoints = New List(Of Vector3d) From {botLeft, botRight}

                        currentPoly.regionId = regionIndex
                        currentPoly.originalRegionId = oldRegion.RegionID
                        currentPoly.layerId = layer + 1
                        currentPoly.soilId = soilIndex
                        regionRecords.Add(currentPoly)
                    End If

                    lastPolyInRegionAndLayer = True
                Else
                    lastPolyInRegionAndLayer = False
                End If

            Next
        Next

        ' parse geometry records into regions
        Dim regionNames = dataSource.GetUniqueRegionNames(regionRecords.Count)
        ' Only strips with a soil index above zero become regions, and they are numbered from 1 in
        ' output order.
        For Each regionRecord In regionRecords.Where(Function(b) b.soilId > 0)
            Dim newRegion = GeneralCode.CreateOneNewRegion(ans.Count + 1, regionNames(ans.Count), GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION, Nothing, dataSource.ModelProcessDetailsList, dataSource.WaterTable2DInfoList)
            newRegion.RegionSoilIndex = regionRecord.soilId
            newRegion.OriginalRegionID = regionRecord.originalRegionId
            newRegion.OriginalLayerID = regionRecord.layerId
            Dim region = New OneRegionPolygon(dataSource)
            For Each p In regionRecord.topPoints
                p = transform * p
                region.AppendPoint(dataSource, CSng(p.X), CSng(p.Y))
            Next

            ' Bottom points are walked right to left, so the top and bottom together form one
            ' closed ring. A bottom corner equal to a top corner (a zero-thickness end) is
            ' dropped, so no point is repeated.
            Dim botPoints = regionRecord.botPoints.AsEnumerable().Reverse()
            If botPoints.First() = regionRecord.topPoints.Last() Then botPoints = botPoints.Skip(1)
            If botPoints.Last() = regionRecord.topPoints.First() Then botPoints = botPoints.Take(botPoints.Count() - 1)
            For Each p In botPoints
                p = transform * p
                region.AppendPoint(dataSource, CSng(p.X), CSng(p.Y))
            Next

            newRegion.PolygonList.Add(region)
            ans.Add(newRegion)
        Next
        Return ans
    End Function

    Private Sub CalcColumnPoints()
        transform = plane.GetTransformToLocalCoords()
        Dim initialColPoints As New List(Of Vector3d)
        Dim rightV = plane.Right
        ' Returns the crossings of a polygon with the line through the plane point along the right
        ' vector, lifted to 3D.
        Dim polyColGetter = Function(poly As Polygon2d) poly.IntersectWithLine(plane.Point.ToVector2d(), rightV.ToVector2d()).Select(Function(p) p.ToVector3d())
        ' Removes duplicate points and orders them by projection onto the right vector.
        Dim sortF = Function(points As IEnumerable(Of Vector3d)) points.Distinct().OrderBy(Function(p) (p - plane.Point).Dot(rightV))

        For Each crossing In dataSource.ModelVolume.ClippedRegions
            initialColPoints.AddRange(polyColGetter(crossing.Data))
            If Not (crossing.Holes Is Nothing) Then
                For Each hole In crossing.Holes
                    initialColPoints.AddRange(polyColGetter(hole))
                Next
            End If
        Next

        If initialColPoints.Count = 0 Then
            LogManager.GetCurrentClassLogger().Warn("Slice through {0} resulted in no geometry!", plane.Point)
            colPoints = Nothing
            Return
        Else
            Dim sortedPoints = sortF(initialColPoints)
            Dim startPoint = sortedPoints.First()
            ' Step for the evenly spaced extra columns. For example, with crossings at 0, 3 and 8
            ' and numColumns 4, the step is 2. The points 2, 4 and 6 are added, giving 0, 2, 3, 4,
            ' 6, 8.
            Dim rightD = (sortedPoints.Last() - startPoint) / numColumns

            For i = 1 To numColumns - 1
                initialColPoints.Add(startPoint + i * rightD)
            Next

            colPoints = sortF(initialColPoints)
        End If
    End Sub

    Public Function CalculateSurface(geom As GeometryNode) As List(Of Vector2d)
        Dim finalPoints As New List(Of Vector2d)

        If colPoints Is Nothing Then CalcColumnPoints()
        If colPoints Is Nothing Then Return finalPoints

        For i = 0 To colPoints.Count - 1
            Dim p = New Vector3d(colPoints(i))
            ' The elevation is rounded the same way as in CalculateRegions, so the profile and the
            ' region boundaries agree at each column.
            p.Z = geom.GetInterpolatedElevation(p.X, p.Y).RoundToGeoDec()
            finalPoints.Add((transform * p).ToVector2d())
        Next
        Return finalPoints
    End Function
End Class
End Namespace
