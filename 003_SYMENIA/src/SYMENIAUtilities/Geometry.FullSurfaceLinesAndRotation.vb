' Builds "full" surface lines and converts coordinates for display and rotation.
' GetFullSurfaceLines extends each input line that stops short of the common X extent by splicing
' in the start or end of neighbouring lines that share its endpoint, and records the X values
' where lines meet. It relies on the two private connect helpers to find those neighbours. The
' GetMouseScreenCoord overloads map scaled world coordinates to clamped integer pixel positions.
' RotateModel turns the model's loads, crack data, regions, boundaries, supports and surfaces
' about a common origin, using RotateOneSurface for grid-defined surfaces, and then asks the model
' to recalculate its geometry; RotateRegions_3D applies a rotation to 2D region sections cut from
' the 3D model.
Imports LZ4
Imports SYMENIA.MathFunctions.comparer
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utility
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.EvneRa.SVSFEModel
Imports SYMENIA.SYMENIAUtilities.Geometry

Namespace SYMENIAUtilities
Partial Public Class Geometry

    ''' <summary>
    ''' Produces one extended line in fsl for each line in sl, in the same order, plus the distinct
    ''' junction X values in jp. It reads each line's first point as its smallest X and its last
    ''' point as its largest X, so the points are expected to run in increasing X.
    ''' </summary>
    Public Shared Sub GetFullSurfaceLines(ByVal sl As List(Of Polygon2d), ByRef fsl As List(Of Polygon2d), ByRef jp As List(Of Double))
        ' fsl and jp are ByRef, so a Nothing argument receives a new list, while a supplied list
        ' is emptied and refilled in place.
        If fsl Is Nothing Then
            fsl = New List(Of Polygon2d)
        Else
            fsl.Clear()
        End If
        If jp Is Nothing Then
            jp = New List(Of Double)
        Else
            jp.Clear()
        End If
        ' Finds the common extent. For example, lines running 0..100, 5..60 and 0..100 give xMin 0
        ' and xMax 100. An empty sl leaves both values at their sentinels and adds nothing, while
        ' a line with no points throws at sl(i)(0).
        Dim xMin As Double = Double.MaxValue
        Dim xMax As Double = Double.MinValue
        For i As Integer = 0 To sl.Count - 1
            If xMin > sl(i)(0).X Then
                xMin = sl(i)(0).X
            End If
            If xMax < sl(i)(sl(i).Count - 1).X Then
                xMax = sl(i)(sl(i).Count - 1).X
            End If
        Next
        For i As Integer = 0 To sl.Count - 1
            Dim startline As New List(Of Integer)
            Dim startIntersectIndex As New List(Of Integer)
            Dim EndLine As New List(Of Integer)
            Dim EndIntersectIndex As New List(Of Integer)

            ' A line that starts after xMin must borrow the start of a neighbour that passes
            ' through its first point. If no neighbour matches, the data cannot be joined and an
            ' exception is thrown.
            If sl(i)(0).X > xMin Then
                ConnectToLineAtStart(sl, startline, startIntersectIndex, xMin, i)
                If startIntersectIndex.Count = 0 Then
                    Throw New IndexOutOfRangeException("Data integrity error")
                End If
            End If

            ' This mirrors the start case for a line that ends before xMax, borrowing the tail of
            ' a neighbour that passes through its last point.
            If sl(i)(sl(i).Count - 1).X < xMax Then
                ConnectToLineAtEnd(sl, EndLine, EndIntersectIndex, xMax, i)
                If EndIntersectIndex.Count = 0 Then
                    Throw New IndexOutOfRangeException("Data integrity error")
                End If
            End If

            ' Appending exactly one polygon per input line keeps fsl(i) paired with sl(i).
            fsl.Add(New Polygon2d)
            ' Inserting at index 0 while k counts down puts the borrowed points in ascending
            ' order. For example, a shared point at index 3 inserts p2, then p1 before it, then
            ' p0, giving p0,p1,p2 ahead of line i. Later entries come from the recursive chain
            ' further back, so their points land in front of the earlier ones.
            For j As Integer = 0 To startline.Count - 1
                'get all points
                For k As Integer = startIntersectIndex(j) - 1 To 0 Step -1
                    fsl(fsl.Count - 1).Insert(0, sl(startline(j))(k))
                Next
                ' The shared point itself is not copied, because line i's own first point equals
                ' it, but its X is a junction. Contains compares Doubles exactly, so values
                ' differing only by rounding are both kept.
                Dim v As Vector2d = sl(startline(j))(startIntersectIndex(j))
                If Not (jp.Contains(v.X)) Then
                    jp.Add(v.X)
                End If
                v = Nothing
            Next

            For j As Integer = 0 To sl(i).Count - 1
                fsl(fsl.Count - 1).Add(sl(i)(j))
                ' Compares interior points of line i with interior points of line i-1. A
                ' coincident point with either neighbour differing is where the two lines meet or
                ' part, so its X is a junction. Points that overlap together with both neighbours
                ' add nothing. Excluding both lines' endpoints keeps the j±1 and k±1 indexes in
                ' range.
                If i > 0 Then
                    If j > 0 Then
                        If j < sl(i).Count - 1 Then
                            For k As Integer = 1 To sl(i - 1).Count - 2
                                'Compare if line points are equal
                                If sl(i - 1)(k).X = sl(i)(j).X AndAlso sl(i - 1)(k).Y = sl(i)(j).Y Then
                                    'check if both points above belows are equal
                                    If sl(i - 1)(k - 1).X <> sl(i)(j - 1).X OrElse
                                       sl(i - 1)(k - 1).Y <> sl(i)(j - 1).Y OrElse
                                       sl(i - 1)(k + 1).X <> sl(i)(j + 1).X OrElse
                                       sl(i - 1)(k + 1).Y <> sl(i)(j + 1).Y Then

                                        Dim v As Vector2d = sl(i)(j)
                                        If Not (jp.Contains(v.X)) Then
                                            jp.Add(v.X)
                                        End If
                                        v = Nothing
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If

            Next
            ' The tail of each end neighbour is appended after the shared point, in its own order.
            ' Chained entries follow, continuing the line toward xMax.
            For j As Integer = 0 To EndLine.Count - 1
                For k As Integer = EndIntersectIndex(j) + 1 To sl(EndLine(j)).Count - 1
                    fsl(fsl.Count - 1).Add(sl(EndLine(j))(k))
                Next
                Dim v As Vector2d = sl(EndLine(j))(EndIntersectIndex(j))
                If Not (jp.Contains(v.X)) Then
                    jp.Add(v.X)
                End If
                v = Nothing
            Next
        Next
    End Sub

    ''' <summary>
    ''' Matches the first point of line surfaceIndex against every point of line surfaceIndex-1,
    ''' using exact X and Y equality. On a match it records the line and the point index. If that
    ''' line also starts after limitMin, it recurses so the chain keeps extending backwards. Only
    ''' when the previous line has no match is the next line tried, and that branch never recurses.
    ''' If nothing is added, the caller treats it as an error.
    ''' </summary>
    Private Shared Sub ConnectToLineAtStart(ByVal sl As List(Of Polygon2d), ByVal startLines As List(Of Integer), ByVal startIndexes As List(Of Integer), ByVal limitMin As Double, ByVal surfaceIndex As Integer)
        'check previous line (i-1)
        If (surfaceIndex > 0) Then
            For k As Integer = 0 To sl(surfaceIndex - 1).Count - 1
                If sl(surfaceIndex - 1)(k).X = sl(surfaceIndex)(0).X AndAlso sl(surfaceIndex - 1)(k).Y = sl(surfaceIndex)(0).Y Then
                    startLines.Add(surfaceIndex - 1)
                    startIndexes.Add(k)
                    If sl(surfaceIndex - 1)(0).X > limitMin AndAlso surfaceIndex - 1 > 0 Then
                        ConnectToLineAtStart(sl, startLines, startIndexes, limitMin, surfaceIndex - 1)
                    End If
                    Return
                End If
            Next
        End If

        'check next line (i+1)
        If (surfaceIndex < sl.Count - 1) Then
            For k As Integer = 0 To sl(surfaceIndex + 1).Count - 1
                If sl(surfaceIndex + 1)(k).X = sl(surfaceIndex)(0).X AndAlso sl(surfaceIndex + 1)(k).Y = sl(surfaceIndex)(0).Y Then
                    startLines.Add(surfaceIndex + 1)
                    startIndexes.Add(k)
                    Return
                End If
            Next
        End If

    End Sub

    Private Shared Sub ConnectToLineAtEnd(ByVal sl As List(Of Polygon2d), ByVal endLines As List(Of Integer), ByVal endIndexes As List(Of Integer), ByVal limitMax As Double, ByVal surfaceIndex As Integer)
        'check previous line (i-1)
        If (surfaceIndex > 0) Then
            For k As Integer = 0 To sl(surfaceIndex - 1).Count - 1
                If sl(surfaceIndex - 1)(k).X = sl(surfaceIndex)(sl(surfaceIndex).Count - 1).X AndAlso sl(surfaceIndex - 1)(k).Y = sl(surfaceIndex)(sl(surfaceIndex).Count - 1).Y Then
                    endLines.Add(surfaceIndex - 1)
                    endIndexes.Add(k)
                    If sl(surfaceIndex - 1)(sl(surfaceIndex - 1).Count - 1).X < limitMax AndAlso surfaceIndex - 1 > 0 Then
                        ConnectToLineAtEnd(sl, endLines, endIndexes, limitMax, surfaceIndex - 1)
                    End If
                    Return
                End If
            Next
        End If

        'check next line (i+1)
        If (surfaceIndex < sl.Count - 1) Then
            For k As Integer = 0 To sl(surfaceIndex + 1).Count - 1
                If sl(surfaceIndex + 1)(k).X = sl(surfaceIndex)(sl(surfaceIndex).Count - 1).X AndAlso sl(surfaceIndex + 1)(k).Y = sl(surfaceIndex)(sl(surfaceIndex).Count - 1).Y Then
                    endLines.Add(surfaceIndex + 1)
                    endIndexes.Add(k)
                    Return
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Maps a point to pixels for the Single case. For example, with ViewLeft 0, ViewRight 100,
    ''' Width 800 and HorizontalScale 1, x = 25 gives (25 - 0) * 800 / 100 = 200.
    ''' </summary>
    Public Shared Function GetMouseScreenCoord(x As Single, y As Single,
                                               ByVal ViewRight As Single, ByVal ViewLeft As Single,
                                               ByVal ViewTop As Single, ByVal ViewBottom As Single,
                                               ByVal HorizontalScale As Single, ByVal VerticalScale As Single,
                                               ByVal Width As Integer, ByVal Height As Integer) As Integer()


        ' The returned array holds the column first and the row second. An axis whose view span is
        ' zero keeps its default of 0.
        Dim dCoord() As Single = New Single(1) {}
        Dim iCoord() As Integer = New Integer(1) {}
        Try

            If ViewRight - ViewLeft <> 0 Then
                dCoord(0) = (x * HorizontalScale - ViewLeft) * Width / (ViewRight - ViewLeft)
                ' Clamping to ±1e9 keeps the value inside Int32 range before CInt, which rounds to
                ' the nearest integer with halves going to even.
                If dCoord(0) < -1000000000 Then
                    iCoord(0) = -1000000000
                ElseIf dCoord(0) > 1000000000 Then
                    iCoord(0) = 1000000000
                Else
                    iCoord(0) = CInt(dCoord(0))
                End If
            End If

            If ViewTop - ViewBottom <> 0 Then
                ' Y is flipped because pixel rows grow downward. For example, with ViewBottom 0,
                ' ViewTop 50, Height 400 and y = 10, the result is 400 * (1 - 0.2) = 320. A y at
                ' ViewTop maps to 0 and one at ViewBottom maps to Height.
                dCoord(1) = Height * (1 - ((y * VerticalScale - ViewBottom) / (ViewTop - ViewBottom)))
                If dCoord(1) < -1000000000 Then
                    iCoord(1) = -1000000000
                ElseIf dCoord(1) > 1000000000 Then
                    iCoord(1) = 1000000000
                Else
                    iCoord(1) = CInt(dCoord(1))
                End If
            End If
        Catch ex As Exception

        End Try
        ' Any exception is swallowed, such as CInt throwing on a NaN result. The array is then
        ' returned with only the axes already converted, and the rest stay 0.
        Return iCoord

    End Function

    ''' <summary>
    ''' Same mapping as the Single overload, computed in Double precision, with the same zero-span,
    ''' clamping and exception behaviour.
    ''' </summary>
    Public Shared Function GetMouseScreenCoord(x As Double, y As Double,
                                               ByVal ViewRight As Double, ByVal ViewLeft As Double,
                                               ByVal ViewTop As Double, ByVal ViewBottom As Double,
                                               ByVal HorizontalScale As Double, ByVal VerticalScale As Double,
                                               ByVal Width As Integer, ByVal Height As Integer) As Integer()


        Dim dCoord() As Double = New Double(1) {}
        Dim iCoord() As Integer = New Integer(1) {}
        Try

            If ViewRight - ViewLeft <> 0 Then
                dCoord(0) = (x * HorizontalScale - ViewLeft) * Width / (ViewRight - ViewLeft)
                If dCoord(0) < -1000000000 Then
                    iCoord(0) = -1000000000
                ElseIf dCoord(0) > 1000000000 Then
                    iCoord(0) = 1000000000
                Else
                    iCoord(0) = CInt(dCoord(0))
                End If
            End If

            If ViewTop - ViewBottom <> 0 Then
                dCoord(1) = Height * (1 - ((y * VerticalScale - ViewBottom) / (ViewTop - ViewBottom)))
                If dCoord(1) < -1000000000 Then
                    iCoord(1) = -1000000000
                ElseIf dCoord(1) > 1000000000 Then
                    iCoord(1) = 1000000000
                Else
                    iCoord(1) = CInt(dCoord(1))
                End If
            End If
        Catch ex As Exception

        End Try
        Return iCoord

    End Function

    ''' <summary>
    ''' Rotates every positional part of the model about the RotationOrigin from the slope analysis
    ''' settings by deltaAngle. It finishes by recalculating derived geometry.
    ''' </summary>
    Public Shared Sub RotateModel(ByVal svFEDataSource As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource,
                                  ByVal deltaAngle As Double)
        ' A zero angle or a missing model returns before anything is touched, including the final
        ' recalculation.
        If svFEDataSource Is Nothing OrElse deltaAngle = 0.0 Then Return
        Dim origin As Vector2d = svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationOrigin
        'rotate all the force
        If Not (svFEDataSource.slpSlope3D.PointLoadList Is Nothing) AndAlso svFEDataSource.slpSlope3D.PointLoadList.Count > 0 Then
            Dim pl As Slope_DEF.Point_Load_3D
            For i As Integer = 0 To svFEDataSource.slpSlope3D.PointLoadList.Count - 1
                ' Each point load is read, rotated and written back to index i, so the list holds
                ' the changed values whether the element is a structure or a class. The acting
                ' point turns about the model origin, while the horizontal force components turn
                ' about (0, 0), which changes only their direction.
                pl = svFEDataSource.slpSlope3D.PointLoadList(i)
                'Rotate the force location
                Geometry.RotateZ(pl.ActingPoint.X, pl.ActingPoint.Y, origin, deltaAngle,
                                 pl.ActingPoint.X, pl.ActingPoint.Y)
                'Rotate the force vector
                Geometry.RotateZ(pl.forceH, pl.forceHy, 0, 0.0, deltaAngle, pl.forceH, pl.forceHy)
                'update the value in the list.
                svFEDataSource.slpSlope3D.PointLoadList(i) = pl
            Next
        End If

        If Not (svFEDataSource.slpSlope3D.DistributedLoadList Is Nothing) AndAlso svFEDataSource.slpSlope3D.DistributedLoadList.Count > 0 Then
            Dim dl As Slope_DEF.Distributed_Load_3D
            For i As Integer = 0 To svFEDataSource.slpSlope3D.DistributedLoadList.Count - 1
                ' For distributed loads, only the horizontal force components are turned here,
                ' about (0, 0).
                dl = svFEDataSource.slpSlope3D.DistributedLoadList(i)
                Geometry.RotateZ(dl.forceH, dl.forceHy, 0, 0.0, deltaAngle, dl.forceH, dl.forceHy)
                svFEDataSource.slpSlope3D.DistributedLoadList(i) = dl
            Next
        End If

        'Rotate Tension Crack.
        If svFEDataSource.slpSlope3D.Tension_Crack.TensionOption = Constant.TENSION_CRACK_TYPE_3D.BY_Location Then
            If Not (svFEDataSource.slpSlope3D.Tension_Crack.tensionCrackPolyline Is Nothing) Then
                ' The polyline is cast to Points2 so each vertex can be read by index, rotated as
                ' a copy and stored back at the same index.
                For i As Integer = 0 To CType(svFEDataSource.slpSlope3D.Tension_Crack.tensionCrackPolyline, Points2).Count - 1
                    Dim pCoord As Vec2 = CType(svFEDataSource.slpSlope3D.Tension_Crack.tensionCrackPolyline, Points2)(i)
                    Geometry.RotateZ(pCoord.X, pCoord.Y, origin, deltaAngle, pCoord.X, pCoord.Y)
                    CType(svFEDataSource.slpSlope3D.Tension_Crack.tensionCrackPolyline, Points2)(i) = pCoord
                Next
            End If
        ElseIf svFEDataSource.slpSlope3D.Tension_Crack.TensionOption = Constant.TENSION_CRACK_TYPE_3D.BY_Surface Then
            If Not (svFEDataSource.slpSlope3D.Tension_Crack.TensionCrackSurface Is Nothing) Then
                ' DATA surfaces go through RotateOneSurface, which converts them to mesh nodes
                ' first, while MESH surfaces have their existing nodes rotated directly. The
                ' surface is then assigned back to the tension crack.
                Dim onesurface As SYMENIA.SVSFEModels.OneSurface = svFEDataSource.slpSlope3D.Tension_Crack.TensionCrackSurface
                If onesurface.SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
                    RotateOneSurface(onesurface, deltaAngle, origin)
                ElseIf onesurface.SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH Then
                    Dim jj As Integer
                    For jj = 0 To onesurface.MeshNodes.Count - 1
                        onesurface.MeshNodes(jj).RotateZ(origin.X, origin.Y, deltaAngle)
                    Next jj
                End If
                svFEDataSource.slpSlope3D.Tension_Crack.TensionCrackSurface = onesurface

            End If
        ElseIf svFEDataSource.slpSlope3D.Tension_Crack.TensionOption = Constant.TENSION_CRACK_TYPE_3D.BY_DEPTH Then
            'NO DEPTH currently--Dec 2021

        End If


        'Rotate Regions 
        If Not (svFEDataSource.RegionInfoList Is Nothing) AndAlso svFEDataSource.RegionInfoList.Count > 0 Then
            Dim oneregion As SYMENIA.SVSFEModels.OneRegion
            For i As Integer = 0 To svFEDataSource.RegionInfoList.Count - 1
                ' Rotates circle centres and polygon vertices of each region in place, then stores
                ' the region back at its index.
                oneregion = svFEDataSource.RegionInfoList(i)
                If oneregion.CircleList.Count > 0 Then
                    For j As Integer = 0 To oneregion.CircleList.Count - 1
                        CType(oneregion.CircleList(j), SYMENIA.SVSFEModels.OneRegionCircle).point0.Rotate(origin, deltaAngle)
                    Next
                End If
                If oneregion.PolygonList.Count > 0 Then
                    For j As Integer = 0 To oneregion.PolygonList.Count - 1
                        Dim polygon As SYMENIA.SVSFEModels.OneRegionPolygon = oneregion.PolygonList(j)

                        ' Only the first nVertex entries of pVertex are treated as vertices.
                        For k As Integer = 0 To polygon.nVertex - 1
                            polygon.pVertex(k).Rotate(origin, deltaAngle)
                        Next
                        polygon = Nothing
                    Next
                End If
                svFEDataSource.RegionInfoList(i) = oneregion
            Next
        End If
        'Rotate Boundary
        If Not (svFEDataSource.BoundaryEntities Is Nothing) AndAlso svFEDataSource.BoundaryEntities.Count > 0 Then
            Dim onegeo As SYMENIA.SYMENIAEntities.GeometryNode
            For i As Integer = 0 To svFEDataSource.BoundaryEntities.Count - 1
                ' Every point of each boundary entity is turned about the same origin as the rest
                ' of the model.
                onegeo = svFEDataSource.BoundaryEntities(i)

                For j As Integer = 0 To onegeo.Points.Count - 1
                    onegeo.Points(j).RotateZ(origin.X, origin.Y, deltaAngle)
                Next
                svFEDataSource.BoundaryEntities(i) = onegeo
            Next
        End If

        'rotate the support
        If Not (svFEDataSource.slpSlope3D.SupportList Is Nothing) AndAlso svFEDataSource.slpSlope3D.SupportList.Count > 0 Then
            For i As Integer = 0 To svFEDataSource.slpSlope3D.SupportList.Count - 1
                ' The same origin and angle are applied to all five support points: the acting
                ' point, both "another" points, and the start and end points.
                Dim spt As Slope_DEF.SUPPORT_3D = svFEDataSource.slpSlope3D.SupportList(i)
                'Rotate the force location
                Geometry.RotateZ(spt.ActingPoint.X, spt.ActingPoint.Y, origin, deltaAngle,
                                 spt.ActingPoint.X, spt.ActingPoint.Y)

                Geometry.RotateZ(spt.anotherEnd.X, spt.anotherEnd.Y, origin, deltaAngle,
                                 spt.anotherEnd.X, spt.anotherEnd.Y)

                Geometry.RotateZ(spt.anotherStart.X, spt.anotherStart.Y, origin, deltaAngle,
                                 spt.anotherStart.X, spt.anotherStart.Y)
                Geometry.RotateZ(spt.PointEnd.X, spt.PointEnd.Y, origin, deltaAngle,
                                 spt.PointEnd.X, spt.PointEnd.Y)
                Geometry.RotateZ(spt.PointStart.X, spt.PointStart.Y, origin, deltaAngle,
                                 spt.PointStart.X, spt.PointStart.Y)
                spt = Nothing
            Next
        End If

        'Rotation of Surface Defined
        If Not (svFEDataSource.SurfaceInfoList Is Nothing) AndAlso svFEDataSource.SurfaceInfoList.Count > 0 Then
            ' Defined surfaces, water tables, final water tables and piezometric surfaces share
            ' the same DATA and MESH handling as the tension crack surface.
            For i As Integer = 0 To svFEDataSource.SurfaceInfoList.Count - 1
                Dim osrf As SVSFEModels.OneSurface = svFEDataSource.SurfaceInfoList(i)
                If osrf.SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
                    RotateOneSurface(osrf, deltaAngle, origin)
                ElseIf osrf.SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH Then
                    Dim jj As Integer
                    For jj = 0 To osrf.MeshNodes.Count - 1
                        osrf.MeshNodes(jj).RotateZ(origin.X, origin.Y, deltaAngle)
                    Next jj
                End If
            Next
        End If
        'rotation water table surface
        If Not (svFEDataSource.WaterTable3DInfoList Is Nothing) AndAlso svFEDataSource.WaterTable3DInfoList.Count > 0 Then
            ' Water table surfaces follow the same DATA and MESH split.
            For i As Integer = 0 To svFEDataSource.WaterTable3DInfoList.Count - 1
                Dim osrf As SVSFEModels.OneSurface = svFEDataSource.WaterTable3DInfoList(i)
                If osrf.SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
                    RotateOneSurface(osrf, deltaAngle, origin)
                ElseIf osrf.SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH Then
                    Dim jj As Integer
                    For jj = 0 To osrf.MeshNodes.Count - 1
                        osrf.MeshNodes(jj).RotateZ(origin.X, origin.Y, deltaAngle)
                    Next jj
                End If
            Next
        End If
        'rotation water table surface final
        If Not (svFEDataSource.WaterTable3DInfoList_Final Is Nothing) AndAlso svFEDataSource.WaterTable3DInfoList_Final.Count > 0 Then
            ' The final water table list is handled identically to the initial one.
            For i As Integer = 0 To svFEDataSource.WaterTable3DInfoList_Final.Count - 1
                Dim osrf As SVSFEModels.OneSurface = svFEDataSource.WaterTable3DInfoList_Final(i)
                If osrf.SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
                    RotateOneSurface(osrf, deltaAngle, origin)
                ElseIf osrf.SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH Then
                    Dim jj As Integer
                    For jj = 0 To osrf.MeshNodes.Count - 1
                        osrf.MeshNodes(jj).RotateZ(origin.X, origin.Y, deltaAngle)
                    Next jj
                End If
            Next
        End If
        'rotation piezometric surface
        If Not (svFEDataSource.Piezometric3DInfoList Is Nothing) AndAlso svFEDataSource.Piezometric3DInfoList.Count > 0 Then
            ' Piezometric surfaces use the same DATA and MESH handling.
            For i As Integer = 0 To svFEDataSource.Piezometric3DInfoList.Count - 1
                Dim osrf As SVSFEModels.OneSurface = svFEDataSource.Piezometric3DInfoList(i)
                If osrf.SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
                    RotateOneSurface(osrf, deltaAngle, origin)
                ElseIf osrf.SurfaceOption = SVSFEModels.GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH Then
                    Dim jj As Integer
                    For jj = 0 To osrf.MeshNodes.Count - 1
                        osrf.MeshNodes(jj).RotateZ(origin.X, origin.Y, deltaAngle)
                    Next jj
                End If
            Next
        End If

        ' Runs after every coordinate has changed so derived geometry reflects the rotated model.
        ' It must stay the last step.
        svFEDataSource.RecalculateGeometry(True)

    End Sub

    ''' <summary>
    ''' Converts a grid-defined surface into mesh nodes and rotates each node about rotationOrigin.
    ''' </summary>
    Private Shared Sub RotateOneSurface(ByVal aSurface As SVSFEModels.OneSurface,
                                  ByVal rotationAngle As Double,
                                  ByVal rotationOrigin As Vector2d)
        ' An angle of exactly 180 or -180 returns at once, leaving the surface neither converted
        ' nor rotated.
        If rotationAngle = 180.0 OrElse rotationAngle = -180.0 Then Exit Sub

        'convert the surface from GRID to mesh.
        aSurface.ConvertSurfaceGridtoMesh()
        ' The loop relies on the conversion above having filled MeshNodes.
        For j As Integer = 0 To aSurface.MeshNodes.Count - 1
            aSurface.MeshNodes(j).RotateZ(rotationOrigin.X, rotationOrigin.Y, rotationAngle)
        Next
    End Sub

    ''' <summary>
    ''' Rotates region circle centres and polygon vertices of a 2D section taken from the 3D model.
    ''' Each 2D X is turned into a plan point (x1, z1) according to the cut, that point is rotated,
    ''' and a rotated coordinate is written back while Y is kept.
    ''' </summary>
    Public Shared Sub RotateRegions_3D(ByVal RegionInfoList_3Dto2D As ArrayList, ByVal rotationAngle As Single,
                                    ByVal rotationOrigin As Vector2d, ByVal sngWidth As Double,
                                    ByVal sngCenter As Double, ByVal cutDirection As Integer, viewMode As SVSFEModels.GeneralDEF.VIEW_MODE, minX As Double)
        Dim x1, z1, dTemp As System.Double

        ' Angles of 0, 180 and -180 leave the regions untouched.
        If rotationAngle <> 0 AndAlso rotationAngle <> 180 AndAlso rotationAngle <> -180 Then
            If Not (RegionInfoList_3Dto2D Is Nothing) AndAlso RegionInfoList_3Dto2D.Count > 0 Then
                Dim oneregion As SYMENIA.SVSFEModels.OneRegion
                For i As Integer = 0 To RegionInfoList_3Dto2D.Count - 1
                    oneregion = RegionInfoList_3Dto2D(i)
                    If oneregion.CircleList.Count > 0 Then
                        For j As Integer = 0 To oneregion.CircleList.Count - 1
                            Dim region_circle As SYMENIA.SVSFEModels.OneRegionCircle = oneregion.CircleList(j)
                            ' Y is saved so it can be restored unchanged after the plan rotation.
                            dTemp = region_circle.point0.Y
                            ' For an X cut, the section lies at plan x = sngCenter and its 2D X is
                            ' the plan z. For a Z cut, it lies at z = sngCenter and its 2D X is
                            ' the plan x. Any other cutDirection value leaves the point unchanged.
                            If cutDirection = 0 Then 'X
                                x1 = sngCenter
                                z1 = region_circle.point0.X
                            ElseIf cutDirection = 1 Then 'Z
                                z1 = sngCenter
                                x1 = region_circle.point0.X
                            ElseIf cutDirection = 2 Then 'Slope
                                x1 = region_circle.point0.X
                                ' For a slope cut, z follows the line z = x * sngWidth +
                                ' sngCenter. For example, sngWidth 0.5, sngCenter 10 and X = 4
                                ' give the plan point (4, 12) before rotation.
                                z1 = (x1 * sngWidth) + sngCenter
                            End If


                            ' Rotation happens about rotationOrigin in the plan, with x1 and z1
                            ' overwritten by the result.
                            Geometry.RotateZ(x1, z1, rotationOrigin, rotationAngle, x1, z1)

                            ' Writes back the rotated plan coordinate that runs along the cut: x1
                            ' for an X cut and z1 for a Z cut.
                            If cutDirection = 0 Then 'X
                                region_circle.point0.X = x1
                                region_circle.point0.Y = dTemp
                            ElseIf cutDirection = 1 Then 'Z
                                region_circle.point0.X = z1
                                region_circle.point0.Y = dTemp
                            ElseIf cutDirection = 2 Then 'Slope
                                ' For a slope cut, X is updated only in view modes YZ_2D and SD_2D.
                                ' Other view modes keep the unrotated X.
                                If viewMode = SVSFEModels.GeneralDEF.VIEW_MODE.YZ_2D Then
                                    region_circle.point0.X = x1
                                ElseIf viewMode = SVSFEModels.GeneralDEF.VIEW_MODE.SD_2D Then
                                    region_circle.point0.X = x1    'Get Actual X Coordinate During contouring.
                                End If
                                region_circle.point0.Y = dTemp
                            End If
                            ' The circle is stored back at index j, followed later by the region
                            ' at index i, so the lists hold the updated values.
                            oneregion.CircleList(j) = region_circle

                        Next
                    End If
                    If oneregion.PolygonList.Count > 0 Then

                        For j As Integer = 0 To oneregion.PolygonList.Count - 1
                            Dim polygon As SYMENIA.SVSFEModels.OneRegionPolygon = oneregion.PolygonList(j)
                            ' Polygon vertices follow the same cut, rotate and write-back steps as
                            ' the circle centres above.
                            For k As Integer = 0 To polygon.nVertex - 1
                                dTemp = polygon.pVertex(k).Y
                                If cutDirection = 0 Then 'X
                                    x1 = sngCenter
                                    z1 = polygon.pVertex(k).X
                                ElseIf cutDirection = 1 Then 'Z
                                    x1 = polygon.pVertex(k).X
                                    z1 = sngCenter
                                ElseIf cutDirection = 2 Then 'Slope
                                    x1 = polygon.pVertex(k).X
                                    z1 = (x1 * sngWidth) + sngCenter
                                End If

                                Geometry.RotateZ(x1, z1, rotationOrigin, rotationAngle, x1, z1)

                                If cutDirection = 0 Then 'X
                                    polygon.pVertex(k).X = x1
                                    polygon.pVertex(k).Y = dTemp
                                ElseIf cutDirection = 1 Then 'Z
                                    polygon.pVertex(k).X = z1
                                    polygon.pVertex(k).Y = dTemp
                                ElseIf cutDirection = 2 Then 'Slope
                                    If viewMode = SVSFEModels.GeneralDEF.VIEW_MODE.YZ_2D Then
                                        polygon.pVertex(k).X = x1
                                    ElseIf viewMode = SVSFEModels.GeneralDEF.VIEW_MODE.SD_2D Then
                                        polygon.pVertex(k).X = x1 'Get Actual X Coordinate During contouring.
                                    End If
                                    polygon.pVertex(k).Y = dTemp
                                End If
                            Next
                            ' Each polygon and then its region are stored back into their lists
                            ' after all their vertices are updated.
                            oneregion.PolygonList(j) = polygon
                        Next

                    End If
                    RegionInfoList_3Dto2D(i) = oneregion
                Next
            End If
        End If


    End Sub


End Class
End Namespace
