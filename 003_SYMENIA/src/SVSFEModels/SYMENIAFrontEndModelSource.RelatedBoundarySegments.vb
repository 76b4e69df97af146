' Keeps boundary-condition references in step with the model's surfaces and boundary geometry.
' ShiftSurfaceBCReferencesBy walks each BC list of the data source. When surfaces are being
' removed, it first drops entries that point past the new surface range. It then offsets the
' remaining surface indices and sidewall layer indices in place. The two
' FindRelatedBoundarySegments overloads take a vertex key and look for the run of consecutive
' boundary vertices around it that carry exactly the same BCs, matched by their position in the
' given list. They report which region, or internal boundary line, holds that run and where the
' run starts.
Imports SYMENIA.Utility
Imports SYMENIA.FlexPDE
Imports System.Xml.Serialization

Namespace SVSFEModels

    Partial Public Class SYMENIAFrontEndModelSource

        Inherits SYMENIADataSource

        '#Region " XML Serializable Properties "

        ' <XmlArray("Regions")>
        ' <XmlArrayItem("Region", GetType(OneRegion))>
        ' Public RegionInfoList As ArrayList

        ''' <summary>
        ''' shift all surface based references by surface delta. So that they are located after current surface count.
        ''' </summary>
        ''' <param name="surfaceBase">base surface index.</param>
        ''' <param name="surfaceDelta">Delta shift</param>
        ''' <param name="currentSurfaceCount">Current Surface count</param>
        ''' <remarks></remarks>
        Public Sub ShiftSurfaceBCReferencesBy(ByVal surfaceBase As Integer, ByVal surfaceDelta As Integer, currentSurfaceCount As Integer)

            ' Surface references above the post-shift surface count are invalid. For example,
            ' currentSurfaceCount 10 and surfaceDelta -2 give a limit of 8, so references to
            ' surfaces 9 and 10 are dropped. The check is only applied when surfaceDelta is
            ' negative.
            Dim isSurfaceNotValid = Function(s As Integer) s > currentSurfaceCount + surfaceDelta
            ' Sidewall layer references are judged against surfaceBase instead of the surface
            ' count, so with surfaceBase 3 any layer index of 4 or more is dropped on a negative
            ' shift.
            Dim isLayerNotValid = Function(l As Integer) l > surfaceBase

            ' The ByRef parameter lets the lambda write the shifted value back into the entry it
            ' was handed. For example, surface 5 with surfaceDelta -2 becomes 3.
            Dim increaseSurfaceIndex = Sub(ByRef s As Integer) s += surfaceDelta
            ' Layer indices move opposite to the surface delta. With surfaceDelta -2 a layer index
            ' of 4 becomes 6, and with +1 it becomes 3.
            Dim increaseLayerIndex = Sub(ByRef l As Integer) l -= surfaceDelta

            '//1. remove all not valid bcs (for surface based bc)
            If (SVSOLID_BCs IsNot Nothing) Then
                ' Solid BCs keep four pairs of parallel lists: sidewall, segment, point and
                ' surface boundary. The ID at index j in one list belongs with index j in its
                ' partner, so both are always removed together.
                For Each bc In SVSOLID_BCs
                    '//1.1 remove all not valid bcs
                    If (surfaceDelta < 0) Then

                        '//1.1.1 remove all not valid sidewall boundary BCs
                        For j As Integer = bc.AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                            ' Iterating from the end means RemoveAt never shifts an index the loop
                            ' has yet to visit. The sidewall pair is counted by its segment list
                            ' but tested on its layer list, so both lists must stay the same
                            ' length.
                            If (isLayerNotValid(bc.AppliedSidewallLayerIDs(j))) Then
                                bc.AppliedSidewallSegmentIDs.RemoveAt(j)
                                bc.AppliedSidewallLayerIDs.RemoveAt(j)
                            End If
                        Next

                        '//1.1.2 remove all not valid BC on segment
                        For j As Integer = bc.AppliedSegmentSegmentIDs.Count - 1 To 0 Step -1
                            If (isSurfaceNotValid(bc.AppliedSegmentSurfaceIDs(j))) Then
                                bc.AppliedSegmentSegmentIDs.RemoveAt(j)
                                bc.AppliedSegmentSurfaceIDs.RemoveAt(j)
                            End If
                        Next

                        '//1.1.3 remove all not valid BC on point.
                        For j As Integer = bc.AppliedPointPointIDs.Count - 1 To 0 Step -1
                            If (isSurfaceNotValid(bc.AppliedPointSurfaceIDs(j))) Then
                                bc.AppliedPointPointIDs.RemoveAt(j)
                                bc.AppliedPointSurfaceIDs.RemoveAt(j)
                            End If
                        Next

                        ' Surface boundary pairs are pruned against the same surface limit as
                        ' segments and points.
                        For j As Integer = bc.AppliedSurfaceBoundaryIDs.Count - 1 To 0 Step -1
                            If (isSurfaceNotValid(bc.AppliedSurfaceSurfaceIDs(j))) Then
                                bc.AppliedSurfaceBoundaryIDs.RemoveAt(j)
                                bc.AppliedSurfaceSurfaceIDs.RemoveAt(j)
                            End If
                        Next
                    End If

                    '//2. update all valid surface based BCs 
                    ' //2.1. update all valid sidewallBCs
                    For j As Integer = bc.AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                        ' Every entry that survived the pruning is shifted. When surfaceDelta is
                        ' zero or positive nothing was removed, so every entry is shifted.
                        increaseLayerIndex(bc.AppliedSidewallLayerIDs(j))
                    Next

                    '//2.2 update all  valid BC on segment
                    For j As Integer = bc.AppliedSegmentSegmentIDs.Count - 1 To 0 Step -1
                        increaseSurfaceIndex(bc.AppliedSegmentSurfaceIDs(j))
                    Next

                    '//2.3. update all valid BC on point.
                    For j As Integer = bc.AppliedPointPointIDs.Count - 1 To 0 Step -1
                        increaseSurfaceIndex(bc.AppliedPointSurfaceIDs(j))
                    Next

                    For j As Integer = bc.AppliedSurfaceBoundaryIDs.Count - 1 To 0 Step -1
                        increaseSurfaceIndex(bc.AppliedSurfaceSurfaceIDs(j))
                    Next
                Next
            End If

            ' Seismic BCs hold the same four pairs as solid BCs and get identical pruning and
            ' shifting.
            If SVSEISMIC_BCs IsNot Nothing Then
                For Each bc In SVSEISMIC_BCs
                    '//1.1 remove all not valid bcs
                    If (surfaceDelta < 0) Then

                        '//1.1.1 remove all not valid sidewall boundary BCs
                        For j As Integer = bc.AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                            If (isLayerNotValid(bc.AppliedSidewallLayerIDs(j))) Then
                                bc.AppliedSidewallSegmentIDs.RemoveAt(j)
                                bc.AppliedSidewallLayerIDs.RemoveAt(j)
                            End If
                        Next

                        '//1.1.2 remove all not valid BC on segment
                        For j As Integer = bc.AppliedSegmentSegmentIDs.Count - 1 To 0 Step -1
                            If (isSurfaceNotValid(bc.AppliedSegmentSurfaceIDs(j))) Then
                                bc.AppliedSegmentSegmentIDs.RemoveAt(j)
                                bc.AppliedSegmentSurfaceIDs.RemoveAt(j)
                            End If
                        Next

                        '//1.1.3 remove all not valid BC on point.
                        For j As Integer = bc.AppliedPointPointIDs.Count - 1 To 0 Step -1
                            If (isSurfaceNotValid(bc.AppliedPointSurfaceIDs(j))) Then
                                bc.AppliedPointPointIDs.RemoveAt(j)
                                bc.AppliedPointSurfaceIDs.RemoveAt(j)
                            End If
                        Next

                        For j As Integer = bc.AppliedSurfaceBoundaryIDs.Count - 1 To 0 Step -1
                            If (isSurfaceNotValid(bc.AppliedSurfaceSurfaceIDs(j))) Then
                                bc.AppliedSurfaceBoundaryIDs.RemoveAt(j)
                                bc.AppliedSurfaceSurfaceIDs.RemoveAt(j)
                            End If
                        Next
                    End If

                    '//2. update all valid surface based BCs 
                    ' //2.1. update all valid sidewallBCs
                    For j As Integer = bc.AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                        increaseLayerIndex(bc.AppliedSidewallLayerIDs(j))
                    Next

                    '//2.2 update all  valid BC on segment
                    For j As Integer = bc.AppliedSegmentSegmentIDs.Count - 1 To 0 Step -1
                        increaseSurfaceIndex(bc.AppliedSegmentSurfaceIDs(j))
                    Next

                    '//2.3. update all valid BC on point.
                    For j As Integer = bc.AppliedPointPointIDs.Count - 1 To 0 Step -1
                        increaseSurfaceIndex(bc.AppliedPointSurfaceIDs(j))
                    Next

                    For j As Integer = bc.AppliedSurfaceBoundaryIDs.Count - 1 To 0 Step -1
                        increaseSurfaceIndex(bc.AppliedSurfaceSurfaceIDs(j))
                    Next
                Next
            End If

            '//2.FLUX BCs and others
            For Each bcList In {SVFLUX_BCs, SVCHEM_BCs, SVGasDiffusion_BCs, SVHEAT_BCs, SVAIR_BCs}
                ' The five lists are gathered in one array literal so a single loop handles them
                ' all; a list that is Nothing is skipped.
                If (bcList Is Nothing) Then
                    Continue For
                End If

                ' These BC types are only handled through their sidewall and surface boundary
                ' pairs, so no segment or point lists are touched here.
                For Each bc In bcList
                    '//1.1 remove all not valid bcs
                    If (surfaceDelta < 0) Then

                        '//1.1.1 remove all not valid sidewall boundary BCs
                        For j As Integer = bc.AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                            ' Sidewall pairs are pruned against surfaceBase exactly as for solid
                            ' BCs.
                            If (isLayerNotValid(bc.AppliedSidewallLayerIDs(j))) Then
                                bc.AppliedSidewallSegmentIDs.RemoveAt(j)
                                bc.AppliedSidewallLayerIDs.RemoveAt(j)
                            End If
                        Next

                        '//1.1.2 remove all not valid BC on segment
                        For j As Integer = bc.AppliedSurfaceBoundaryIDs.Count - 1 To 0 Step -1
                            If (isSurfaceNotValid(bc.AppliedSurfaceSurfaceIDs(j))) Then
                                bc.AppliedSurfaceBoundaryIDs.RemoveAt(j)
                                bc.AppliedSurfaceSurfaceIDs.RemoveAt(j)
                            End If
                        Next
                    End If

                    '//2. update all valid surface based BCs 
                    ' //2.1. update all valid sidewallBCs
                    For j As Integer = bc.AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                        increaseLayerIndex(bc.AppliedSidewallLayerIDs(j))
                    Next

                    For j As Integer = bc.AppliedSurfaceBoundaryIDs.Count - 1 To 0 Step -1
                        increaseSurfaceIndex(bc.AppliedSurfaceSurfaceIDs(j))
                    Next
                Next
            Next

            If SVFLUX_BCs IsNot Nothing Then
                '//2.2 flux sources.
                For Each bc In SVFLUX_BCs
                    ' Pond BCs also keep a reference surface outside the paired lists. It is
                    ' shifted by surfaceDelta but is not checked against the removal limit.
                    If (bc(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) = SVSBCSettings.USER_BC_TYPE.GroundSurfacePond OrElse
                                bc(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) = SVSBCSettings.USER_BC_TYPE.GroundSurfacePond_Constant) Then
                        increaseSurfaceIndex(bc.SurfacePond_RefSurface)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Finds the longest run of consecutive vertices around the vertex keyed segmentID whose
        ''' attached BCs match those of that vertex. It returns the run's vertex keys and sets
        ''' regionID to the region index, -2 for an internal boundary line, or -1 when nothing
        ''' matches. firstPointIndex is set to the run's start index within its polygon.
        ''' </summary>
        Private Function FindRelatedBoundarySegments(ByVal bcList As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM), ByVal segmentID As Integer, ByRef regionID As Integer, ByRef firstPointIndex As Integer) As List(Of Integer)
            ' A missing list gives the same result as a search that finds nothing.
            If bcList Is Nothing Then
                regionID = -1
                firstPointIndex = -1
                Return New List(Of Integer)
            End If

            ' A BC counts as attached to a key when the key appears among its sidewall segment IDs
            ' or its applied segment IDs.
            Dim getPointEqualTo = Function(bc As GeneralDEF.BC_FLUX_HEAT_CHEM, sid As Integer)
                                      For j = 0 To bc.AppliedSidewallSegmentIDs.Count - 1
                                          If (bc.AppliedSidewallSegmentIDs(j) = sid) Then
                                              Return True
                                          End If
                                      Next
                                      Return bc.AppliedSegmentIDs.Contains(sid)
                                  End Function

            Dim getNeighbors = Function(ptID As Integer) As IEnumerable(Of Integer)
                                   ' The query is lazy, so Count and SequenceEqual each rescan
                                   ' bcList. It yields positions in bcList in list order, so two
                                   ' keys with the same attached BCs give equal sequences. For
                                   ' example, BCs 0 and 2 attached to both keys give (0, 2) for
                                   ' each.
                                   Return From bc In bcList Where getPointEqualTo(bc, ptID) Select bcList.IndexOf(bc)
                               End Function

            ' Regions are searched in order, and the first matching vertex that has at least one
            ' attached BC wins.
            For i = 0 To Me.RegionInfoList.Count - 1
                Dim pOneRegion As OneRegion = CType(RegionInfoList(i), OneRegion)

                '//was can filter the polygon by looking for the largest one.
                If (pOneRegion.PolygonList.Count > 0) Then
                    ' Only the first polygon of each region is checked.
                    Dim polygonToCheck As OneRegionPolygon = CType(pOneRegion.PolygonList(0), OneRegionPolygon)
                    For j = 0 To polygonToCheck.nVertex - 1
                        ' A matching vertex with no attached BCs is passed over, and the scan
                        ' carries on with later vertices, then circles, then other regions.
                        If (polygonToCheck.pVertex(j).Key = segmentID) Then
                            Dim adjSegments = getNeighbors(segmentID)
                            Dim boundaryName = ""
                            ' hasSetting is a nullable Boolean and has no value when any link of
                            ' the settings chain is Nothing.
                            Dim hasSetting = GlobalModelSettings?.FlexPDEMeshSettings?.AllPointSettings?.ExistsByKey(segmentID)

                            ' In effect, the boundary name is read only when the settings chain
                            ' exists, the key has a point setting, and that setting has a boundary
                            ' name. Otherwise the name stays empty.
                            If (Not hasSetting.HasValue OrElse hasSetting) AndAlso GlobalModelSettings?.FlexPDEMeshSettings?.AllPointSettings?.ItemByKey(segmentID).HasBoundaryName() AndAlso hasSetting.HasValue Then
                                boundaryName = GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(segmentID).BoundaryName
                            End If

                            '//found the segmentID in the range
                            If (adjSegments.Count > 0) Then
                                '//search from current id to left
                                Dim firstId = j
                                Dim adjSegments_First = adjSegments
                                Dim continueSearch = True
                                ' Walk left one vertex at a time. The loop stops at index 0 at the
                                ' latest, so a run never wraps from the first vertex to the last.
                                Do While (firstId > 0 AndAlso continueSearch <> False)
                                    firstId -= 1
                                    adjSegments_First = getNeighbors(polygonToCheck.pVertex(firstId).Key)

                                    Dim adjBoundaryName = ""
                                    hasSetting = GlobalModelSettings?.FlexPDEMeshSettings?.AllPointSettings?.ExistsByKey(polygonToCheck.pVertex(firstId).Key)
                                    If (Not hasSetting.HasValue OrElse hasSetting) AndAlso GlobalModelSettings?.FlexPDEMeshSettings?.AllPointSettings?.ItemByKey(polygonToCheck.pVertex(firstId).Key).HasBoundaryName() AndAlso hasSetting.HasValue Then
                                        adjBoundaryName = GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(polygonToCheck.pVertex(firstId).Key).BoundaryName
                                    End If

                                    ' AndAlso binds tighter than OrElse. A left neighbour joins
                                    ' when its BC set matches and its name equals the start
                                    ' vertex's, or when it is named and the start vertex is
                                    ' unnamed.
                                    continueSearch = adjSegments_First.SequenceEqual(adjSegments) AndAlso (adjBoundaryName = boundaryName OrElse adjBoundaryName <> "" AndAlso boundaryName = "")

                                    If (Not continueSearch) Then
                                        ' Undo the step onto the vertex that broke the run,
                                        ' leaving firstId on the leftmost match. For example, a
                                        ' mismatch at index 0 with firstId at 1 ends at 1.
                                        firstId += 1
                                    End If
                                Loop

                                '//search the right
                                Dim lastId = j
                                Dim adjSegments_Last = adjSegments
                                continueSearch = True
                                ' Walk right the same way, stopping at the last vertex index.
                                Do While (lastId < polygonToCheck.nVertex - 1 AndAlso continueSearch <> False)
                                    lastId += 1
                                    adjSegments_Last = getNeighbors(polygonToCheck.pVertex(lastId).Key)

                                    Dim adjBoundaryName = ""
                                    hasSetting = GlobalModelSettings?.FlexPDEMeshSettings?.AllPointSettings?.ExistsByKey(polygonToCheck.pVertex(lastId).Key)
                                    If (Not hasSetting.HasValue OrElse hasSetting) AndAlso GlobalModelSettings?.FlexPDEMeshSettings?.AllPointSettings?.ItemByKey(polygonToCheck.pVertex(lastId).Key).HasBoundaryName() AndAlso hasSetting.HasValue Then
                                        adjBoundaryName = GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(polygonToCheck.pVertex(lastId).Key).BoundaryName
                                    End If
                                    ' The right-hand rule differs from the left one. A right
                                    ' neighbour with a matching BC set joins when its name equals
                                    ' the start vertex's or when it has no name at all.
                                    continueSearch = adjSegments_Last.SequenceEqual(adjSegments) AndAlso (adjBoundaryName = boundaryName OrElse adjBoundaryName = "")

                                    If (Not continueSearch) Then
                                        lastId -= 1
                                    End If
                                Loop

                                regionID = i
                                firstPointIndex = firstId
                                ' Vertices are mapped to their keys, with Nothing vertices
                                ' becoming -1, and the inclusive range firstId..lastId is cut out.
                                ' For example, keys 10 to 14 with segmentID 12 at j=2, where only
                                ' 11 and 13 match, give firstId 1, lastId 3 and the list 11, 12,
                                ' 13.
                                Return polygonToCheck.pVertex.Select(Function(v) If(v Is Nothing, -1, v.Key)).ToList().GetRange(firstId, lastId - firstId + 1)
                            End If
                        End If
                    Next
                End If

                '//search the circle
                If (pOneRegion.CircleList.Count > 0) Then
                    ' Only the first circle is checked, against its point0 key. A circle yields a
                    ' one-key run starting at index 0.
                    Dim circleToCheck As OneRegionCircle = CType(pOneRegion.CircleList(0), OneRegionCircle)
                    If (circleToCheck.point0.Key = segmentID) Then
                        Dim adjSegments As IEnumerable(Of Integer) = getNeighbors(segmentID)
                        If (adjSegments.Count > 0) Then
                            regionID = i
                            firstPointIndex = 0
                            Return New List(Of Integer) From {segmentID}
                        End If
                    End If
                End If
            Next

            '//searching the internal boundary
            Dim featureList As ArrayList = Me.GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine)
            ' Internal boundary polylines are searched only after every region has failed, and
            ' without the boundary name rule.
            If (featureList IsNot Nothing AndAlso featureList.Count > 0) Then
                For i = 0 To featureList.Count - 1
                    Dim polygonToCheck As OneRegionPolygon = CType(featureList(i), OneFeature).Polyline
                    For j = 0 To polygonToCheck.nVertex - 1
                        If (polygonToCheck.pVertex(j).Key = segmentID) Then
                            Dim adjSegments As IEnumerable(Of Integer) = getNeighbors(segmentID)

                            If (adjSegments.Count > 0) Then
                                '//search from current id to left
                                Dim firstId = j
                                Dim searchRange = True
                                Do While (firstId > 0 AndAlso searchRange <> False)
                                    firstId -= 1
                                    searchRange = getNeighbors(polygonToCheck.pVertex(firstId).Key).SequenceEqual(adjSegments)
                                    If (Not searchRange) Then
                                        firstId += 1
                                    End If
                                Loop

                                '//search the right
                                Dim lastId = j
                                searchRange = True
                                Do While (lastId < polygonToCheck.nVertex - 1 AndAlso searchRange <> False)
                                    lastId += 1
                                    searchRange = getNeighbors(polygonToCheck.pVertex(lastId).Key).SequenceEqual(adjSegments)
                                    If (Not searchRange) Then
                                        lastId -= 1
                                    End If
                                Loop

                                ' -2 marks a run on an internal boundary line; the line's position
                                ' in featureList is not returned.
                                regionID = -2
                                firstPointIndex = firstId
                                Return polygonToCheck.pVertex.Select(Function(v) If(v Is Nothing, -1, v.Key)).ToList().GetRange(firstId, lastId - firstId + 1)
                            End If
                        End If
                    Next
                    '//end of search each polygons from a list of polygons
                Next
                '//end searching by feature type filtering.
            End If

            '//never found any one
            regionID = -1
            ' Reached when no region polygon, circle or internal boundary vertex with that key has
            ' attached BCs.
            firstPointIndex = -1
            Return New List(Of Integer)
        End Function

        ''' <summary>
        ''' Solid variant of the same run search over region polygons and circles. A BC is attached
        ''' when the key appears among its point, segment or sidewall segment IDs. No boundary names
        ''' are compared and internal boundary lines are not searched, so regionID ends up as a
        ''' region index or -1.
        ''' </summary>
        Private Function FindRelatedBoundarySegments(ByVal bcList As List(Of GeneralDEF.BC_SOLID), ByVal segmentID As Integer, ByRef regionID As Integer, ByRef firstPointIndex As Integer) As List(Of Integer)
            If bcList Is Nothing Then
                regionID = -1
                firstPointIndex = -1
                Return New List(Of Integer)
            End If

            Dim getSideWallEqualsTo = Function(bc As GeneralDEF.BC_SOLID, sid As Integer)
                                          For j = 0 To bc.AppliedSidewallSegmentIDs.Count - 1
                                              If (bc.AppliedSidewallSegmentIDs(j) = sid) Then
                                                  Return True
                                              End If
                                          Next

                                          Return False
                                      End Function

            Dim getSegmentEqualsTo = Function(bc As GeneralDEF.BC_SOLID, sid As Integer)
                                         For j = 0 To bc.AppliedSegmentSegmentIDs.Count - 1
                                             If (bc.AppliedSegmentSegmentIDs(j) = sid) Then
                                                 Return True
                                             End If
                                         Next

                                         Return False
                                     End Function

            Dim getPointEqualsTo = Function(bc As GeneralDEF.BC_SOLID, sid As Integer)
                                       For j = 0 To bc.AppliedPointPointIDs.Count - 1
                                           If (bc.AppliedPointPointIDs(j) = sid) Then
                                               Return True
                                           End If
                                       Next

                                       Return False
                                   End Function

            Dim getNeighbors = Function(ptID As Integer) As IEnumerable(Of Integer)
                                   ' Returns the bcList positions of every solid BC that
                                   ' references the key through any of its three ID lists.
                                   Return From bc In bcList Where getPointEqualsTo(bc, ptID) OrElse getSegmentEqualsTo(bc, ptID) OrElse getSideWallEqualsTo(bc, ptID) Select bcList.IndexOf(bc)
                               End Function

            For i = 0 To Me.RegionInfoList.Count - 1
                Dim pOneRegion As OneRegion = CType(RegionInfoList(i), OneRegion)

                '//was can filter the polygon by looking for the largest one.
                If (pOneRegion.PolygonList.Count > 0) Then
                    ' Only the first polygon of each region is considered, as in the other
                    ' overload.
                    Dim polygonToCheck As OneRegionPolygon = CType(pOneRegion.PolygonList(0), OneRegionPolygon)
                    For j = 0 To polygonToCheck.nVertex - 1
                        If (polygonToCheck.pVertex(j).Key = segmentID) Then
                            Dim adjSegments = getNeighbors(segmentID)

                            '//found the segmentID in the range
                            If (adjSegments.Count > 0) Then
                                '//search from current id to left
                                Dim firstId = j
                                Dim searchRange = True
                                Do While (firstId > 0 AndAlso searchRange <> False)
                                    firstId -= 1
                                    ' A neighbour joins the run only when its attached BC
                                    ' positions match the start vertex's exactly and in the same
                                    ' order.
                                    searchRange = getNeighbors(polygonToCheck.pVertex(firstId).Key).SequenceEqual(adjSegments)
                                    If (Not searchRange) Then
                                        firstId += 1
                                    End If
                                Loop

                                '//search the right
                                Dim lastId = j
                                searchRange = True
                                Do While (lastId < polygonToCheck.nVertex - 1 AndAlso searchRange <> False)
                                    lastId += 1
                                    searchRange = getNeighbors(polygonToCheck.pVertex(lastId).Key).SequenceEqual(adjSegments)
                                    If (Not searchRange) Then
                                        lastId -= 1
                                    End If
                                Loop

                                regionID = i
                                firstPointIndex = firstId
                                ' Same inclusive range extraction as the other overload;
                                ' firstPointIndex is the run's start within the polygon's vertex
                                ' list.
                                Return polygonToCheck.pVertex.Select(Function(v) If(v Is Nothing, -1, v.Key)).ToList().GetRange(firstId, lastId - firstId + 1)
                            End If
                        End If
                    Next
                End If

                '//search the circle
                If (pOneRegion.CircleList.Count > 0) Then
                    Dim circleToCheck As OneRegionCircle = CType(pOneRegion.CircleList(0), OneRegionCircle)
                    If (circleToCheck.point0.Key = segmentID) Then
                        Dim adjSegments As IEnumerable(Of Integer) = getNeighbors(segmentID)
                        If (adjSegments.Count > 0) Then
                            regionID = i
                            firstPointIndex = 0
                            Return New List(Of Integer) From {segmentID}
                        End If
                    End If
                End If
            Next


            '//never found any one
            regionID = -1
            ' No vertex with this key and attached BCs was found in any region polygon or circle.
            firstPointIndex = -1
            Return New List(Of Integer)
        End Function

    End Class

End Namespace
