' Converts legacy seismic boundary-condition sets into modern GeneralDEF entries, and defines
' small holder classes whose public fields carry the state their methods work on.
' ConvertLegacySeismicBCs runs two delegate converters over every point set and surface set. It
' then folds together entries with equal settings. The continue closures walk back along a
' region's vertices to find an inherited point setting and pass it to the parent's axis copier,
' while the segment, key and index closures give predicates over flux, solid and seismic
' conditions, and ValidIDsClosure prunes applied IDs. Each copy constructor accepts Nothing and
' skips the link to a parent or companion closure (region, settings, parent, segments, points), so
' that link must be assigned separately.
Imports SYMENIA.Model
Namespace SVSFEModels

    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

        Partial Friend NotInheritable Class LegacyBCConversionClosure
            ''' <summary>
            ''' Called with the full point-set list, the current set, two flags, a layer ID (-1
            ''' outside three-dimensional systems) and the output list that the converter appends
            ''' to.
            ''' </summary>
            Public seismicPointConverter As Action(Of SeismicBoundaryConditionSetList, SeismicBoundaryConditionSet, Boolean, Boolean, Integer, List(Of GeneralDEF.BC_SEISMIC))
            ''' <summary>
            ''' Called once per region for each surface set, with the set, the region's first shape
            ''' index (or -1), the region index, the set key and the output list.
            ''' </summary>
            Public seismicSurfaceConverter As Action(Of SeismicBoundaryConditionSet, Integer, Integer, Integer, List(Of GeneralDEF.BC_SEISMIC))

            ''' <summary>
            ''' Appends converted point and surface entries to modernBCs, then merges entries with
            ''' equal settings. seismicPointConverter, seismicSurfaceConverter and owner must be set before the call.
            ''' </summary>
            Friend Sub ConvertLegacySeismicBCs(ByVal legacyPointBCs As SeismicBoundaryConditionSetList, ByVal legacySurfaceBCs As SeismicBoundaryConditionSetList, ByVal modernBCs As List(Of GeneralDEF.BC_SEISMIC))
                ' add front amd back points
                For Each oneBcSet In legacyPointBCs
                    ' A set whose key fails IsKeyValid, or that holds no conditions, adds nothing
                    ' and is not visited per layer.
                    If oneBcSet.IsKeyValid() AndAlso oneBcSet.SeismicBoundaryConditions.Count > 0 Then
                        ' loop thorugh sedimentlayers for sidewall points
                        If owner.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                            ' There is one pass per SurfaceInfoList entry, so an empty list gives
                            ' no calls for the set; with three entries, layers 0 and 1 each get
                            ' three calls and layer 2 gets two, eight in all.
                            For layerID = 0 To owner.SurfaceInfoList.Count - 1
                                ' Only the last layer (Count - 1) skips the (True, False) call;
                                ' every other layer gets it before the two calls below.
                                If layerID < owner.SurfaceInfoList.Count - 1 Then
                                    seismicPointConverter.Invoke(legacyPointBCs, oneBcSet, True, False, layerID, modernBCs)
                                End If

                                seismicPointConverter.Invoke(legacyPointBCs, oneBcSet, False, True, layerID, modernBCs)
                                seismicPointConverter.Invoke(legacyPointBCs, oneBcSet, False, False, layerID, modernBCs)
                            Next
                        Else
                            ' Outside three-dimensional systems there is no layer loop: layer -1
                            ' is passed and the (False, True) combination is never requested.
                            seismicPointConverter.Invoke(legacyPointBCs, oneBcSet, True, False, -1, modernBCs)
                            seismicPointConverter.Invoke(legacyPointBCs, oneBcSet, False, False, -1, modernBCs)
                        End If
                    End If
                Next

                For Each oneBcSet In legacySurfaceBCs
                    If oneBcSet.IsKeyValid() AndAlso oneBcSet.SeismicBoundaryConditions.Count > 0 Then
                        ' The key is read once per set and handed unchanged to the converter for
                        ' every region.
                        Dim bcKey = oneBcSet.Key

                        ' Every region gets one converter call per valid surface set, even a
                        ' region with no shapes.
                        For regionID = 0 To owner.RegionInfoList.Count - 1
                            Dim oneRegion = CType(owner.RegionInfoList(regionID), OneRegion)
                            ' Stays -1 when the region has neither polygons nor circles; the
                            ' converter is still invoked with that value.
                            Dim prevShapeIndex = -1

                            If oneRegion.PolygonList.Count > 0 Then
                                ' Polygons take precedence: only the first polygon's shapeIndex is
                                ' used, even when the region also has circles.
                                prevShapeIndex = CType(oneRegion.PolygonList(0), OneRegionPolygon).shapeIndex
                            ElseIf oneRegion.CircleList.Count > 0 Then
                                prevShapeIndex = CType(oneRegion.CircleList(0), OneRegionCircle).shapeIndex
                            End If

                            seismicSurfaceConverter.Invoke(oneBcSet, prevShapeIndex, regionID, bcKey, modernBCs)
                        Next

                    End If
                Next

                '#Issue 243 need to combine bcs with same property
                For i = modernBCs.Count - 1 To 0 Step -1

                    ' Because i runs downward and j only looks below i, RemoveAt(i) shifts only
                    ' entries that were already processed. The next i - 1 therefore still points
                    ' at an unvisited entry. The scan also covers entries that were in modernBCs
                    ' before this call.
                    For j = i - 1 To 0 Step -1
                        If modernBCs(i).HasSameSettingsAs(modernBCs(j)) Then
                            ' The eight applied-ID lists of entry i are appended with AddRange, so
                            ' an ID present in both entries appears twice afterwards; all other
                            ' fields of entry j are kept as they were.
                            modernBCs(j).AppliedPointPointIDs.AddRange(modernBCs(i).AppliedPointPointIDs)
                            modernBCs(j).AppliedPointSurfaceIDs.AddRange(modernBCs(i).AppliedPointSurfaceIDs)
                            modernBCs(j).AppliedSegmentSegmentIDs.AddRange(modernBCs(i).AppliedSegmentSegmentIDs)
                            modernBCs(j).AppliedSegmentSurfaceIDs.AddRange(modernBCs(i).AppliedSegmentSurfaceIDs)
                            modernBCs(j).AppliedSidewallLayerIDs.AddRange(modernBCs(i).AppliedSidewallLayerIDs)
                            modernBCs(j).AppliedSidewallSegmentIDs.AddRange(modernBCs(i).AppliedSidewallSegmentIDs)
                            modernBCs(j).AppliedSurfaceBoundaryIDs.AddRange(modernBCs(i).AppliedSurfaceBoundaryIDs)
                            modernBCs(j).AppliedSurfaceSurfaceIDs.AddRange(modernBCs(i).AppliedSurfaceSurfaceIDs)
                            modernBCs.RemoveAt(i)
                            ' Stopping at the nearest earlier match still collapses whole chains.
                            ' With equal entries at 0, 2 and 4, entry 4 merges into 2; when i
                            ' reaches 2, that entry, now holding both ID sets, merges into 0,
                            ' leaving one entry.
                            Exit For
                        End If
                    Next
                Next
            End Sub
        End Class

        ''' <summary>
        ''' State for resolving one point condition whose axis setting may be Continue, by falling
        ''' back to earlier vertices of the region polygon.
        ''' </summary>
        Friend NotInheritable Class SolidPointContinueClosure
            Public curCouplePointID As Integer
            Public couplePointID As Integer
            Public lastLegacyBCSet As SolidBoundaryConditionSet
            Public curLegacyPointBC As GeneralDEF.BC_SOLID
            Public newModernBC As GeneralDEF.BC_SOLID
            ''' <summary>
            ''' Not copied by the constructor below; it must be set before ApplyContinuedSetting,
            ''' which reads everything else through region.settings.
            ''' </summary>
            Public region As SolidRegionClosure

            ''' <summary>
            ''' Copies the walk position and condition references but not region, so a copy must be
            ''' given its region before use.
            ''' </summary>
            Public Sub New(ByVal other As SolidPointContinueClosure)
                If other IsNot Nothing Then
                    curCouplePointID = other.curCouplePointID
                    couplePointID = other.couplePointID
                    lastLegacyBCSet = other.lastLegacyBCSet
                    curLegacyPointBC = other.curLegacyPointBC
                    newModernBC = other.newModernBC
                End If
            End Sub

            ''' <summary>
            ''' Resolves the setting for one axis and passes the resolved legacy condition to the
            ''' parent's solidAxisCopier. Each call restarts the walk, so the same instance can be
            ''' reused for several axes.
            ''' </summary>
            Friend Sub ApplyContinuedSetting(ByVal axis As Integer)
                ' Resetting here keeps a previous axis's walk from shortening this one.
                curCouplePointID = couplePointID
                ' The first set comes from couplePointKey; only later steps take keys from the
                ' polygon's vertices.
                lastLegacyBCSet = region.settings.legacyPointBCs.ItemByKey(region.settings.couplePointKey)
                ' A surfaceID of -1 selects condition 0; any other value is used directly as the
                ' index.
                curLegacyPointBC = lastLegacyBCSet.SolidBoundaryConditions(If(region.settings.surfaceID = -1, 0, region.settings.surfaceID))

                ' Steps back while the axis is Continue and an earlier vertex exists. From
                ' couplePointID 3, if vertices 3 and 2 say Continue and vertex 1 does not, vertex
                ' 1's condition is used. Vertex 0 is used even if it still says Continue.
                While curLegacyPointBC(region.settings.isFront, axis, region.settings.isSecondary) = SVSBCSettings.USER_BC_TYPE.Continue AndAlso curCouplePointID > 0
                    curCouplePointID -= 1
                    ' Each step re-reads the set by the key of pVertex(curCouplePointID), then
                    ' picks the condition with the same surfaceID rule as above.
                    lastLegacyBCSet = region.settings.legacyPointBCs.ItemByKey(region.oneRegion.pVertex(curCouplePointID).Key)
                    curLegacyPointBC = lastLegacyBCSet.SolidBoundaryConditions(If(region.settings.surfaceID = -1, 0, region.settings.surfaceID))
                End While
                ' Only the resolved legacy setting for this axis reaches solidAxisCopier, together with
                ' newModernBC.
                region.settings.parent.solidAxisCopier.Invoke(curLegacyPointBC, newModernBC, region.settings.isFront, axis, region.settings.isSecondary)
            End Sub
        End Class

        ''' <summary>
        ''' Parameters shared by a point walk: the set list to search, the starting key, the
        ''' condition index and the two flags passed to the axis indexer and the copier.
        ''' </summary>
        Friend NotInheritable Class SolidPointSettingsClosure
            Public legacyPointBCs As SolidBoundaryConditionSetList
            Public couplePointKey As Integer
            Public surfaceID As Integer
            Public isFront As Boolean
            Public isSecondary As Boolean
            ''' <summary>
            ''' Supplies solidAxisCopier and seismicAxisCopier; the copy constructor does not copy
            ''' it, so it must be set on every copy.
            ''' </summary>
            Public parent As LegacyBCConversionClosure

            Public Sub New(ByVal other As SolidPointSettingsClosure)
                If other IsNot Nothing Then
                    legacyPointBCs = other.legacyPointBCs
                    couplePointKey = other.couplePointKey
                    surfaceID = other.surfaceID
                    isFront = other.isFront
                    isSecondary = other.isSecondary
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Pairs the polygon whose pVertex list the walk follows with its settings; only oneRegion
        ''' is copied, so settings must be reassigned.
        ''' </summary>
        Friend NotInheritable Class SolidRegionClosure
            Public oneRegion As OneRegionPolygon
            Public settings As SolidPointSettingsClosure

            Public Sub New(ByVal other As SolidRegionClosure)
                If other IsNot Nothing Then
                    oneRegion = other.oneRegion
                End If
            End Sub
        End Class

        Friend NotInheritable Class SeismicPointContinueClosure
            Public curCouplePointID As Integer
            Public couplePointID As Integer
            Public lastLegacyBCSet As SeismicBoundaryConditionSet
            Public curLegacyPointBC As GeneralDEF.BC_SEISMIC
            Public newModernBC As GeneralDEF.BC_SEISMIC
            Public region As SeismicRegionClosure

            Public Sub New(ByVal other As SeismicPointContinueClosure)
                If other IsNot Nothing Then
                    curCouplePointID = other.curCouplePointID
                    couplePointID = other.couplePointID
                    lastLegacyBCSet = other.lastLegacyBCSet
                    curLegacyPointBC = other.curLegacyPointBC
                    newModernBC = other.newModernBC
                End If
            End Sub

            ''' <summary>
            ''' Same walk as the solid version, over seismic sets, ending in seismicAxisCopier.
            ''' </summary>
            Friend Sub ApplyContinuedSetting(ByVal axis As Integer)
                ' Reset per call, for the same reason as in the solid walk, so consecutive axes
                ' each start from couplePointID.
                curCouplePointID = couplePointID
                lastLegacyBCSet = region.settings.legacyPointBCs.ItemByKey(region.settings.couplePointKey)
                curLegacyPointBC = lastLegacyBCSet.SeismicBoundaryConditions(If(region.settings.surfaceID = -1, 0, region.settings.surfaceID))

                ' Stops at the first setting that is not Continue, or at vertex 0, whichever comes
                ' first.
                While curLegacyPointBC(region.settings.isFront, axis, region.settings.isSecondary) = SVSBCSettings.USER_BC_TYPE.Continue AndAlso curCouplePointID > 0
                    curCouplePointID -= 1
                    lastLegacyBCSet = region.settings.legacyPointBCs.ItemByKey(region.oneRegion.pVertex(curCouplePointID).Key)
                    curLegacyPointBC = lastLegacyBCSet.SeismicBoundaryConditions(If(region.settings.surfaceID = -1, 0, region.settings.surfaceID))
                End While
                ' curLegacyPointBC here may come from an earlier vertex than the one newModernBC
                ' describes.
                region.settings.parent.seismicAxisCopier.Invoke(curLegacyPointBC, newModernBC, region.settings.isFront, axis, region.settings.isSecondary)
            End Sub
        End Class

        Friend NotInheritable Class SeismicPointSettingsClosure
            Public legacyPointBCs As SeismicBoundaryConditionSetList
            Public couplePointKey As Integer
            Public surfaceID As Integer
            Public isFront As Boolean
            Public isSecondary As Boolean
            Public parent As LegacyBCConversionClosure

            Public Sub New(ByVal other As SeismicPointSettingsClosure)
                If other IsNot Nothing Then
                    legacyPointBCs = other.legacyPointBCs
                    couplePointKey = other.couplePointKey
                    surfaceID = other.surfaceID
                    isFront = other.isFront
                    isSecondary = other.isSecondary
                End If
            End Sub
        End Class

        Friend NotInheritable Class SeismicRegionClosure
            Public oneRegion As OneRegionPolygon
            Public settings As SeismicPointSettingsClosure

            Public Sub New(ByVal other As SeismicRegionClosure)
                If other IsNot Nothing Then
                    oneRegion = other.oneRegion
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Holds the segment being examined, the segment before it and the sidewall layer, for
        ''' matching flux conditions; parent is not copied.
        ''' </summary>
        Friend NotInheritable Class FluxSegmentClosure
            Public segmentID As Integer
            Public prevSegmentID As Integer
            Public layerID As Integer
            Public parent As LegacyBCConversionClosure

            Public Sub New(ByVal other As FluxSegmentClosure)
                If other IsNot Nothing Then
                    segmentID = other.segmentID
                    prevSegmentID = other.prevSegmentID
                    layerID = other.layerID
                End If
            End Sub

            ''' <summary>
            ''' True when b covers this segment but not the previous one, or when the two IDs are
            ''' equal, so it picks a condition that starts at this segment. In three-dimensional
            ''' systems the check uses sidewalls of layerID.
            ''' </summary>
            Friend Function IsMatchingSegment(ByVal b As GeneralDEF.BC_FLUX_HEAT_CHEM) As Boolean
                Dim result As Boolean

                If parent.owner.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    ' With segmentID 5 and prevSegmentID 4, a condition referencing 4 and 5 gives
                    ' False and one referencing only 5 gives True; with both IDs 5, referencing 5
                    ' is enough.
                    result = b.ContainsReferenceSegment(segmentID) AndAlso (segmentID = prevSegmentID OrElse Not b.ContainsReferenceSegment(prevSegmentID))
                Else
                    result = b.ContainsReferenceSidewall(layerID, segmentID) AndAlso (segmentID = prevSegmentID OrElse Not b.ContainsReferenceSidewall(layerID, prevSegmentID))
                End If

                Return result
            End Function
        End Class

        Friend NotInheritable Class SolidSegmentClosure
            Public isApplicable As Boolean
            Public segmentID As Integer
            Public prevSegmentID As Integer
            Public layerID As Integer
            Public parent As LegacyBCConversionClosure

            Public Sub New(ByVal other As SolidSegmentClosure)
                If other IsNot Nothing Then
                    isApplicable = other.isApplicable
                    segmentID = other.segmentID
                    prevSegmentID = other.prevSegmentID
                    layerID = other.layerID
                End If
            End Sub

            ''' <summary>
            ''' The same start-of-run test as the flux version, but using the 2D segment check. If
            ''' isApplicable is False the result is False before b is looked at.
            ''' </summary>
            Friend Function IsMatchingSegment(ByVal b As GeneralDEF.BC_SOLID) As Boolean
                Dim result As Boolean

                If parent.owner.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    result = isApplicable AndAlso (b.ContainsReferenceSegment2D(segmentID) AndAlso (segmentID = prevSegmentID OrElse Not b.ContainsReferenceSegment2D(prevSegmentID)))
                Else
                    result = isApplicable AndAlso (b.ContainsReferenceSidewall(layerID, segmentID) AndAlso (segmentID = prevSegmentID OrElse Not b.ContainsReferenceSidewall(layerID, prevSegmentID)))
                End If

                Return result
            End Function
        End Class

        Friend NotInheritable Class SeismicSegmentClosure
            Public isApplicable As Boolean
            Public segmentID As Integer
            Public prevSegmentID As Integer
            Public layerID As Integer
            Public parent As LegacyBCConversionClosure

            Public Sub New(ByVal other As SeismicSegmentClosure)
                If other IsNot Nothing Then
                    isApplicable = other.isApplicable
                    segmentID = other.segmentID
                    prevSegmentID = other.prevSegmentID
                    layerID = other.layerID
                End If
            End Sub

            ''' <summary>
            ''' Seismic counterpart of the solid test; the isApplicable flag and the 2D or sidewall
            ''' choice behave identically.
            ''' </summary>
            Friend Function IsMatchingSegment(ByVal b As GeneralDEF.BC_SEISMIC) As Boolean
                Dim result As Boolean

                If parent.owner.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    result = isApplicable AndAlso (b.ContainsReferenceSegment2D(segmentID) AndAlso (segmentID = prevSegmentID OrElse Not b.ContainsReferenceSegment2D(prevSegmentID)))
                Else
                    result = isApplicable AndAlso (b.ContainsReferenceSidewall(layerID, segmentID) AndAlso (segmentID = prevSegmentID OrElse Not b.ContainsReferenceSidewall(layerID, prevSegmentID)))
                End If

                Return result
            End Function
        End Class

        Friend NotInheritable Class FluxKeyClosure
            Public key As Integer

            Public Sub New(ByVal other As FluxKeyClosure)
                If other IsNot Nothing Then
                    key = other.key
                End If
            End Sub

            ''' <summary>
            ''' Compares key equality only; no other field of b is examined.
            ''' </summary>
            Friend Function HasKey(ByVal b As GeneralDEF.BC_FLUX_HEAT_CHEM) As Boolean
                Return b.Key = key
            End Function
        End Class

        Friend NotInheritable Class SolidKeyClosure
            Public key As Integer

            Public Sub New(ByVal other As SolidKeyClosure)
                If other IsNot Nothing Then
                    key = other.key
                End If
            End Sub

            Friend Function HasKey(ByVal b As GeneralDEF.BC_SOLID) As Boolean
                Return b.Key = key
            End Function
        End Class

        Friend NotInheritable Class SeismicKeyClosure
            Public key As Integer

            Public Sub New(ByVal other As SeismicKeyClosure)
                If other IsNot Nothing Then
                    key = other.key
                End If
            End Sub

            Friend Function HasKey(ByVal b As GeneralDEF.BC_SEISMIC) As Boolean
                Return b.Key = key
            End Function
        End Class

        ''' <summary>
        ''' validIDs must be set before any Remove method runs; an empty set removes every checked
        ''' ID.
        ''' </summary>
        Friend NotInheritable Class ValidIDsClosure
            Public validIDs As HashSet(Of Integer)

            Public Sub New(ByVal other As ValidIDsClosure)
                If other IsNot Nothing Then
                    validIDs = other.validIDs
                End If
            End Sub

            ''' <summary>
            ''' Only AppliedSegmentIDs is filtered; the lists are changed in place.
            ''' </summary>
            Friend Sub RemoveInvalidFluxIDs(ByVal bcs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))
                For Each bc In bcs
                    ' Indices run downward so RemoveAt does not shift entries that have not yet
                    ' been checked.
                    For i = bc.AppliedSegmentIDs.Count - 1 To 0 Step -1
                        If Not validIDs.Contains(bc.AppliedSegmentIDs(i)) Then
                            bc.AppliedSegmentIDs.RemoveAt(i)
                        End If
                    Next
                Next
            End Sub

            ''' <summary>
            ''' Filters AppliedPointPointIDs and AppliedSegmentSegmentIDs against the same set; the
            ''' other applied-ID lists of each condition are left untouched.
            ''' </summary>
            Friend Sub RemoveInvalidSolidIDs(ByVal bcs As List(Of GeneralDEF.BC_SOLID))
                For Each bc In bcs
                    For i = bc.AppliedPointPointIDs.Count - 1 To 0 Step -1
                        If Not validIDs.Contains(bc.AppliedPointPointIDs(i)) Then
                            bc.AppliedPointPointIDs.RemoveAt(i)
                        End If
                    Next
                    For i = bc.AppliedSegmentSegmentIDs.Count - 1 To 0 Step -1
                        If Not validIDs.Contains(bc.AppliedSegmentSegmentIDs(i)) Then
                            bc.AppliedSegmentSegmentIDs.RemoveAt(i)
                        End If
                    Next
                Next
            End Sub

            ''' <summary>
            ''' Same pruning as the solid version, applied to the same two lists of each seismic
            ''' condition.
            ''' </summary>
            Friend Sub RemoveInvalidSeismicIDs(ByVal bcs As List(Of GeneralDEF.BC_SEISMIC))
                For Each bc In bcs
                    For i = bc.AppliedPointPointIDs.Count - 1 To 0 Step -1
                        If Not validIDs.Contains(bc.AppliedPointPointIDs(i)) Then
                            bc.AppliedPointPointIDs.RemoveAt(i)
                        End If
                    Next
                    For i = bc.AppliedSegmentSegmentIDs.Count - 1 To 0 Step -1
                        If Not validIDs.Contains(bc.AppliedSegmentSegmentIDs(i)) Then
                            bc.AppliedSegmentSegmentIDs.RemoveAt(i)
                        End If
                    Next
                Next
            End Sub
        End Class

        ''' <summary>
        ''' A copy shares the same list object, since only the reference is assigned, so later
        ''' changes through either closure are seen by both.
        ''' </summary>
        Friend NotInheritable Class SegmentIDsClosure
            Public segmentIDs As List(Of Integer)

            Public Sub New(ByVal other As SegmentIDsClosure)
                If other IsNot Nothing Then
                    segmentIDs = other.segmentIDs
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Points into a SegmentIDsClosure that several index closures can share; segments is not
        ''' copied and must be assigned.
        ''' </summary>
        Friend NotInheritable Class SolidSegmentIndexClosure
            Public index As Integer
            Public segments As SegmentIDsClosure

            Public Sub New(ByVal other As SolidSegmentIndexClosure)
                If other IsNot Nothing Then
                    index = other.index
                End If
            End Sub

            Friend Function ContainsSegment(ByVal bc As GeneralDEF.BC_SOLID) As Boolean
                ' index must be within segments.segmentIDs, or the list indexer throws.
                Return bc.ContainsReferenceSegment2D(segments.segmentIDs(index))
            End Function
        End Class

        Friend NotInheritable Class SeismicSegmentIndexClosure
            Public index As Integer
            Public segments As SegmentIDsClosure

            Public Sub New(ByVal other As SeismicSegmentIndexClosure)
                If other IsNot Nothing Then
                    index = other.index
                End If
            End Sub

            Friend Function ContainsSegment(ByVal bc As GeneralDEF.BC_SEISMIC) As Boolean
                Return bc.ContainsReferenceSegment2D(segments.segmentIDs(index))
            End Function
        End Class

        Friend NotInheritable Class PointIDsClosure
            Public pointIDs As List(Of Integer)

            Public Sub New(ByVal other As PointIDsClosure)
                If other IsNot Nothing Then
                    pointIDs = other.pointIDs
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Point counterpart of the segment index closure; points is not copied and must be
        ''' assigned.
        ''' </summary>
        Friend NotInheritable Class SolidPointIndexClosure
            Public index As Integer
            Public points As PointIDsClosure

            Public Sub New(ByVal other As SolidPointIndexClosure)
                If other IsNot Nothing Then
                    index = other.index
                End If
            End Sub

            Friend Function ContainsPoint(ByVal bc As GeneralDEF.BC_SOLID) As Boolean
                ' index must be within points.pointIDs, or the list indexer throws.
                Return bc.ContainsReferencePoint2D(points.pointIDs(index))
            End Function
        End Class

        Friend NotInheritable Class SeismicPointIndexClosure
            Public index As Integer
            Public points As PointIDsClosure

            Public Sub New(ByVal other As SeismicPointIndexClosure)
                If other IsNot Nothing Then
                    index = other.index
                End If
            End Sub

            Friend Function ContainsPoint(ByVal bc As GeneralDEF.BC_SEISMIC) As Boolean
                Return bc.ContainsReferencePoint2D(points.pointIDs(index))
            End Function
        End Class

        ''' <summary>
        ''' Explicit numbers fix each mode's integer value, 0 to 16 without gaps, so reordering
        ''' members does not change them.
        ''' </summary>
        <Serializable>
        Public Enum TopSurfaceDisplayModes As Integer
            None = 0
            Elevation = 1
            SitePhoto = 2
            Fos = 3
            WaterTable = 4
            Piezo01 = 5
            Piezo02 = 6
            Piezo03 = 7
            Piezo04 = 8
            Piezo05 = 9
            ElevationWaterDepth = 10
            FluxSectionAtZeroDepth = 11
            PiezometricHeadAboveTopSurface = 12
            WaterDepth = 13
            WaterPressureAtZeroDepth = 14
            WaterVelocityAndContour = 15
            MaterialIndex = 16
        End Enum

        ''' <summary>
        ''' Model category values of the project manager's category filter (a list of integers).
        ''' </summary>
        Public Enum MODEL_CATEGORY As Integer
            MY_MODELS = 0
            LIBRARY_DISTRIBUTION = 1
            EXAMPLES = 2
            BENCHMARKS = 3
        End Enum

        ''' <summary>
        ''' Model origin values of the project manager's origin filter (a list of integers).
        ''' </summary>
        Public Enum MODEL_ORIGIN As Integer
            LICENSED_STANDARD = 0
            LICENSED_ADVANCED = 1
            GSE_ENTITLEMENTS = 2
        End Enum
    End Class
End Namespace
