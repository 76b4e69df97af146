' Turns legacy SYMENIA.Model boundary-condition sets for flux/heat-chemistry, solid and seismic
' settings into lists of GeneralDEF condition objects, which the caller passes in as modernBCs and
' which are filled in place. LegacyBCConversionClosure keeps one delegate field per step, and
' ConvertFluxBCs and ConvertSolidBCs drive the work by invoking converters through those fields,
' first for every point set and then for every surface set crossed with every region, before
' folding together entries whose settings match. Converters drop entries with default or no-BC
' settings, resolve Continue settings by walking back along the first polygon of a region, and
' pass what is left to adders. An adder either appends a reference to an entry it matches or
' clones the condition under a key from owner.GetUniqueIndexID() with a composed title. The
' delegate fields and owner must be assigned before any conversion runs, since none of them is
' checked for Nothing.
Namespace SVSFEModels
    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

        ' Delegate shapes of the conversion closures held by LegacyBCConversionClosure (ResolveContinueFunction passes the parent key ByRef).
        Friend Delegate Function SegmentLabelFunction(Of T1, T2, T3, T4, TResult)(a1 As T1, a2 As T2, a3 As T3, a4 As T4) As TResult
        ''' <summary>
        ''' Shape of boundaryLabeler; the surface adders call it as (boundaryKey, surfaceIndex) and
        ''' put its text after " / " in the title of each new entry.
        ''' </summary>
        Friend Delegate Function BoundaryLabelFunction(Of T1, T2, TResult)(a1 As T1, a2 As T2) As TResult
        ''' <summary>
        ''' In both resolvers the ByRef sixth argument comes back as the key of the vertex a
        ''' Continue setting was taken from, and the Boolean result says whether the point key was
        ''' found in any region polygon; callers seed that argument with -1.
        ''' </summary>
        Friend Delegate Function ResolveContinueFunction(Of T1, T2, T3, T4, T5, T6, T7, TResult)(a1 As T1, a2 As T2, a3 As T3, a4 As T4, a5 As T5, ByRef a6 As T6, a7 As T7) As TResult
        ''' <summary>
        ''' Shape of the axis copiers; the fourth argument is the axis, and each caller invokes it
        ''' three times with 0, 1 and 2 so that all directions are copied.
        ''' </summary>
        Friend Delegate Sub CopyAxisSettingSub(Of T1, T2, T3, T4, T5)(a1 As T1, a2 As T2, a3 As T3, a4 As T4, a5 As T5)
        ''' <summary>
        ''' Argument order for the point adders: condition, original point key used for the title,
        ''' segment flag, line flag, parent key, segment key, surface index and the list being
        ''' built.
        ''' </summary>
        Friend Delegate Sub AddPointBCSub(Of T1, T2, T3, T4, T5, T6, T7, T8)(a1 As T1, a2 As T2, a3 As T3, a4 As T4, a5 As T5, a6 As T6, a7 As T7, a8 As T8)
        ''' <summary>
        ''' Flux surface adder shape; unlike the solid and seismic form it also carries the software
        ''' ID, which the flux condition needs for its display name.
        ''' </summary>
        Friend Delegate Sub AddFluxSurfaceBCSub(Of T1, T2, T3, T4, T5, T6)(a1 As T1, a2 As T2, a3 As T3, a4 As T4, a5 As T5, a6 As T6)
        Friend Delegate Sub AddSurfaceBCSub(Of T1, T2, T3, T4, T5)(a1 As T1, a2 As T2, a3 As T3, a4 As T4, a5 As T5)
        ''' <summary>
        ''' The flux point converter gets the surface index but no segment or line flags, because
        ''' ConvertFluxPointBC always labels and references its entries as segments.
        ''' </summary>
        Friend Delegate Sub ConvertFluxPointBCSub(Of T1, T2, T3, T4, T5)(a1 As T1, a2 As T2, a3 As T3, a4 As T4, a5 As T5)
        Friend Delegate Sub ConvertFluxSurfaceBCSub(Of T1, T2, T3, T4, T5, T6)(a1 As T1, a2 As T2, a3 As T3, a4 As T4, a5 As T5, a6 As T6)
        ''' <summary>
        ''' Point converters take the two flags and the surface index (-1 outside 3D); surface
        ''' converters take a boundary key, a region index and a surface index.
        ''' </summary>
        Friend Delegate Sub ConvertPointBCSub(Of T1, T2, T3, T4, T5, T6)(a1 As T1, a2 As T2, a3 As T3, a4 As T4, a5 As T5, a6 As T6)
        Friend Delegate Sub ConvertSurfaceBCSub(Of T1, T2, T3, T4, T5)(a1 As T1, a2 As T2, a3 As T3, a4 As T4, a5 As T5)

        Partial Friend NotInheritable Class LegacyBCConversionClosure
            ''' <summary>
            ''' Delegate fields through which the conversion methods call one another. Every call
            ''' site invokes them directly, so each field a conversion reaches must be assigned
            ''' first or the call throws a NullReferenceException.
            ''' </summary>
            Public solidAxisCopier As CopyAxisSettingSub(Of GeneralDEF.BC_SOLID, GeneralDEF.BC_SOLID, Boolean, Integer, Boolean)
            Public seismicAxisCopier As CopyAxisSettingSub(Of GeneralDEF.BC_SEISMIC, GeneralDEF.BC_SEISMIC, Boolean, Integer, Boolean)
            ''' <summary>
            ''' Builds the text after " / " in point and flux segment titles from a key, a surface
            ''' index and the two flags; the point adders pass the original point key, while
            ''' ConvertFluxPointBC passes the resolved parent key.
            ''' </summary>
            Public segmentLabeler As SegmentLabelFunction(Of Integer, Integer, Boolean, Boolean, String)
            Public solidContinueResolver As ResolveContinueFunction(Of SYMENIA.Model.SolidBoundaryConditionSetList, Integer, Boolean, Boolean, Integer, Integer, GeneralDEF.BC_SOLID, Boolean)
            Public solidPointAdder As AddPointBCSub(Of GeneralDEF.BC_SOLID, Integer, Boolean, Boolean, Integer, Integer, Integer, List(Of GeneralDEF.BC_SOLID))
            Public seismicContinueResolver As ResolveContinueFunction(Of SYMENIA.Model.SeismicBoundaryConditionSetList, Integer, Boolean, Boolean, Integer, Integer, GeneralDEF.BC_SEISMIC, Boolean)
            Public seismicPointAdder As AddPointBCSub(Of GeneralDEF.BC_SEISMIC, Integer, Boolean, Boolean, Integer, Integer, Integer, List(Of GeneralDEF.BC_SEISMIC))
            Public boundaryLabeler As BoundaryLabelFunction(Of Integer, Integer, String)
            Public fluxSurfaceAdder As AddFluxSurfaceBCSub(Of GeneralDEF.BC_FLUX_HEAT_CHEM, Integer, Integer, Integer, GlobalSettings.SYMENIA_SOFTWARE, List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))
            Public solidSurfaceAdder As AddSurfaceBCSub(Of GeneralDEF.BC_SOLID, Integer, Integer, Integer, List(Of GeneralDEF.BC_SOLID))
            Public seismicSurfaceAdder As AddSurfaceBCSub(Of GeneralDEF.BC_SEISMIC, Integer, Integer, Integer, List(Of GeneralDEF.BC_SEISMIC))
            Public fluxPointConverter As ConvertFluxPointBCSub(Of SYMENIA.Model.BoundaryConditionSetList, SYMENIA.Model.BoundaryConditionSet, Integer, GlobalSettings.SYMENIA_SOFTWARE, List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))
            Public fluxSurfaceConverter As ConvertFluxSurfaceBCSub(Of SYMENIA.Model.BoundaryConditionSet, Integer, Integer, Integer, GlobalSettings.SYMENIA_SOFTWARE, List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))
            Public solidPointConverter As ConvertPointBCSub(Of SYMENIA.Model.SolidBoundaryConditionSetList, SYMENIA.Model.SolidBoundaryConditionSet, Boolean, Boolean, Integer, List(Of GeneralDEF.BC_SOLID))
            Public solidSurfaceConverter As ConvertSurfaceBCSub(Of SYMENIA.Model.SolidBoundaryConditionSet, Integer, Integer, Integer, List(Of GeneralDEF.BC_SOLID))
            ''' <summary>
            ''' Supplies SystemType, which chooses between 2D and 3D references, RegionInfoList and
            ''' SurfaceInfoList, which the loops walk, and GetUniqueIndexID, the source of every new
            ''' entry key.
            ''' </summary>
            Public owner As SYMENIAFrontEndModelSource

            ''' <summary>
            ''' Adds one point-type solid condition to modernBCs. When segmentParentKey differs from
            ''' segmentKey the setting was continued from the parent, and the entry built for that
            ''' parent is looked up so the continued segment can join it instead of becoming a copy.
            ''' With equal keys a found entry is left untouched, and with no match a clone is added
            ''' holding the segment key and, for segments only, the parent key as well.
            ''' </summary>
            Friend Sub AddSolidPointBC(bc As GeneralDEF.BC_SOLID, originalPointBCKey As Integer, isSegment As Boolean, isLine As Boolean, segmentParentKey As Integer, segmentKey As Integer, surfaceIndex As Integer, modernBCs As List(Of GeneralDEF.BC_SOLID))
                Dim matcher As New SYMENIAFrontEndModelSource.SolidSegmentClosure(Nothing)
                matcher.parent = Me
                matcher.isApplicable = isSegment
                matcher.segmentID = segmentParentKey
                matcher.prevSegmentID = segmentKey
                matcher.layerID = surfaceIndex
                ' matcher is configured from the segment flag, the parent and current keys and the
                ' surface index; only entries its IsMatchingSegment accepts are reused. The Where
                ' is lazy, so Count and each ElementAtOrDefault below run the test again over the
                ' list.
                Dim matches As IEnumerable(Of GeneralDEF.BC_SOLID) = modernBCs.Where(AddressOf matcher.IsMatchingSegment)
                If matches.Count() > 0 Then
                    ' With equal keys nothing is appended to a found entry; only a continued
                    ' segment or point, whose key differs from its parent's, adds its own key.
                    If segmentParentKey <> segmentKey Then
                        ' Outside 3D references carry no surface index; in 3D the segment flag is
                        ' tested before the line flag, so a call with both set is recorded as a
                        ' sidewall.
                        If owner.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                            If isSegment Then
                                matches.ElementAtOrDefault(0).AddReferenceSegment2D(segmentKey)
                            Else
                                matches.ElementAtOrDefault(0).AddReferencePoint2D(segmentKey)
                            End If
                        ElseIf isSegment Then
                            matches.ElementAtOrDefault(0).AddReferenceSidewall(surfaceIndex, segmentKey)
                        ElseIf isLine Then
                            matches.ElementAtOrDefault(0).AddReferenceSegment3D(surfaceIndex, segmentKey)
                        Else
                            matches.ElementAtOrDefault(0).AddReferencePoint3D(surfaceIndex, segmentKey)
                        End If
                    End If
                Else
                    ' The clone takes its key from owner.GetUniqueIndexID(), and its title joins
                    ' the clone's DisplayName for the current system type and flags with the label
                    ' built from the original point key and surface index.
                    Dim newBC As GeneralDEF.BC_SOLID = CType(bc.Clone(), GeneralDEF.BC_SOLID)
                    newBC.Key = owner.GetUniqueIndexID()
                    newBC.Title = newBC.DisplayName(owner.SystemType, isSegment, isLine) & " / " & segmentLabeler.Invoke(originalPointBCKey, surfaceIndex, isSegment, isLine)
                    ' All three axes are copied from bc through solidAxisCopier, as axes 0, 1 and
                    ' 2.
                    solidAxisCopier.Invoke(bc, newBC, isSegment, 0, isLine)
                    solidAxisCopier.Invoke(bc, newBC, isSegment, 1, isLine)
                    solidAxisCopier.Invoke(bc, newBC, isSegment, 2, isLine)
                    If owner.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        If isSegment Then
                            newBC.AddReferenceSegment2D(segmentKey)
                            ' A continued segment records both its own key and its parent's key;
                            ' points and 3D lines record only segmentKey, even when the parent
                            ' differs.
                            If segmentParentKey <> segmentKey Then
                                newBC.AddReferenceSegment2D(segmentParentKey)
                            End If
                        Else
                            newBC.AddReferencePoint2D(segmentKey)
                        End If
                    ElseIf isSegment Then
                        newBC.AddReferenceSidewall(surfaceIndex, segmentKey)
                        If segmentParentKey <> segmentKey Then
                            newBC.AddReferenceSidewall(surfaceIndex, segmentParentKey)
                        End If
                    ElseIf isLine Then
                        newBC.AddReferenceSegment3D(surfaceIndex, segmentKey)
                    Else
                        newBC.AddReferencePoint3D(surfaceIndex, segmentKey)
                    End If
                    modernBCs.Add(newBC)
                End If
            End Sub

            ''' <summary>
            ''' Converts one legacy solid point set for a single combination of segment flag, line
            ''' flag and surface index. ConvertSolidBCs calls this several times per set, once per
            ''' flag combination and surface.
            ''' </summary>
            Friend Sub ConvertSolidPointBC(legacyPointBCs As SYMENIA.Model.SolidBoundaryConditionSetList, pointBC As SYMENIA.Model.SolidBoundaryConditionSet, isSegment As Boolean, isLine As Boolean, surfaceIndex As Integer, modernBCs As List(Of GeneralDEF.BC_SOLID))
                ' -1 maps to condition 0; in 3D the condition at the surface index is read, so the
                ' set must hold one for every surface index it is called with.
                Dim solidBC As GeneralDEF.BC_SOLID = pointBC.SolidBoundaryConditions(If(surfaceIndex = -1, 0, surfaceIndex))
                ' If any of the three directions is Continue, the entry is converted only when solidContinueResolver
                ' returns True and the settings are not all defaults. Otherwise the default check
                ' and the usage check below decide.
                If solidBC(isSegment, 0, isLine) = SVSBCSettings.USER_BC_TYPE.Continue OrElse solidBC(isSegment, 1, isLine) = SVSBCSettings.USER_BC_TYPE.Continue OrElse solidBC(isSegment, 2, isLine) = SVSBCSettings.USER_BC_TYPE.Continue Then
                    ' Starts at -1 and is passed to solidContinueResolver and then on to solidPointAdder as the segment parent
                    ' key.
                    Dim parentKey As Integer = -1
                    ' The resolver runs first and writes parentKey; AreAllDefaults is only asked
                    ' when it returns True. A point not found in any region polygon is dropped
                    ' even if its other axes hold settings.
                    If solidContinueResolver.Invoke(legacyPointBCs, pointBC.Key, isSegment, isLine, surfaceIndex, parentKey, solidBC) AndAlso Not solidBC.AreAllDefaults(owner.SystemType, isSegment, isLine) Then
                        ' parentKey goes in as segmentParentKey and the point's own key as
                        ' segmentKey, so AddSolidPointBC can tell a continued point from its
                        ' parent by comparing the two.
                        solidPointAdder.Invoke(solidBC, pointBC.Key, isSegment, isLine, parentKey, pointBC.Key, surfaceIndex, modernBCs)
                    End If
                ElseIf Not solidBC.AreAllDefaults(owner.SystemType, isSegment, isLine) Then
                    ' isUsed filters only one-dimensional systems; every other system type treats
                    ' the point as used.
                    Dim isUsed As Boolean = False
                    If owner.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse owner.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                        For regionIndex As Integer = 0 To owner.RegionInfoList.Count - 1
                            Dim regionInfo As OneRegion = CType(owner.RegionInfoList(regionIndex), OneRegion)
                            If regionInfo.PolygonList.Count > 0 Then
                                Dim polygon As OneRegionPolygon = CType(regionInfo.PolygonList(0), OneRegionPolygon)
                                ' Only the first nVertex \ 2 vertices are searched; with nVertex =
                                ' 7 that is indices 0 to 2, and with nVertex = 1 the loop does not
                                ' run.
                                For vertexIndex As Integer = 0 To polygon.nVertex \ 2 - 1
                                    If polygon.pVertex(vertexIndex).Key = pointBC.Key Then
                                        isUsed = True
                                        Exit For
                                    End If
                                Next
                            End If
                            ' Stops the region loop at the first polygon that holds the point.
                            If isUsed Then
                                Exit For
                            End If
                        Next
                    Else
                        isUsed = True
                    End If
                    If isUsed Then
                        ' Passing the point's key as both parent and segment key marks a setting
                        ' that was not continued, so a matching entry gets no extra reference and
                        ' a new entry records the key once.
                        solidPointAdder.Invoke(solidBC, pointBC.Key, isSegment, isLine, pointBC.Key, pointBC.Key, surfaceIndex, modernBCs)
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Seismic form of AddSolidPointBC: same matching, title, three-axis copy and reference
            ''' rules, using seismicAxisCopier and seismic entries.
            ''' </summary>
            Friend Sub AddSeismicPointBC(bc As GeneralDEF.BC_SEISMIC, originalPointBCKey As Integer, isSegment As Boolean, isLine As Boolean, segmentParentKey As Integer, segmentKey As Integer, surfaceIndex As Integer, modernBCs As List(Of GeneralDEF.BC_SEISMIC))
                Dim matcher As New SYMENIAFrontEndModelSource.SeismicSegmentClosure(Nothing)
                matcher.parent = Me
                matcher.isApplicable = isSegment
                matcher.segmentID = segmentParentKey
                matcher.prevSegmentID = segmentKey
                matcher.layerID = surfaceIndex
                Dim matches As IEnumerable(Of GeneralDEF.BC_SEISMIC) = modernBCs.Where(AddressOf matcher.IsMatchingSegment)
                If matches.Count() > 0 Then
                    If segmentParentKey <> segmentKey Then
                        If owner.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                            If isSegment Then
                                matches.ElementAtOrDefault(0).AddReferenceSegment2D(segmentKey)
                            Else
                                matches.ElementAtOrDefault(0).AddReferencePoint2D(segmentKey)
                            End If
                        ElseIf isSegment Then
                            matches.ElementAtOrDefault(0).AddReferenceSidewall(surfaceIndex, segmentKey)
                        ElseIf isLine Then
                            matches.ElementAtOrDefault(0).AddReferenceSegment3D(surfaceIndex, segmentKey)
                        Else
                            matches.ElementAtOrDefault(0).AddReferencePoint3D(surfaceIndex, segmentKey)
                        End If
                    End If
                Else
                    Dim newBC As GeneralDEF.BC_SEISMIC = CType(bc.Clone(), GeneralDEF.BC_SEISMIC)
                    newBC.Key = owner.GetUniqueIndexID()
                    newBC.Title = newBC.DisplayName(owner.SystemType, isSegment, isLine) & " / " & segmentLabeler.Invoke(originalPointBCKey, surfaceIndex, isSegment, isLine)
                    seismicAxisCopier.Invoke(bc, newBC, isSegment, 0, isLine)
                    seismicAxisCopier.Invoke(bc, newBC, isSegment, 1, isLine)
                    seismicAxisCopier.Invoke(bc, newBC, isSegment, 2, isLine)
                    If owner.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        If isSegment Then
                            newBC.AddReferenceSegment2D(segmentKey)
                            If segmentParentKey <> segmentKey Then
                                newBC.AddReferenceSegment2D(segmentParentKey)
                            End If
                        Else
                            newBC.AddReferencePoint2D(segmentKey)
                        End If
                    ElseIf isSegment Then
                        newBC.AddReferenceSidewall(surfaceIndex, segmentKey)
                        If segmentParentKey <> segmentKey Then
                            newBC.AddReferenceSidewall(surfaceIndex, segmentParentKey)
                        End If
                    ElseIf isLine Then
                        newBC.AddReferenceSegment3D(surfaceIndex, segmentKey)
                    Else
                        newBC.AddReferencePoint3D(surfaceIndex, segmentKey)
                    End If
                    modernBCs.Add(newBC)
                End If
            End Sub

            Friend Sub ConvertSeismicPointBC(legacyPointBCs As SYMENIA.Model.SeismicBoundaryConditionSetList, pointBC As SYMENIA.Model.SeismicBoundaryConditionSet, isSegment As Boolean, isLine As Boolean, surfaceIndex As Integer, modernBCs As List(Of GeneralDEF.BC_SEISMIC))
                ' Seismic form of ConvertSolidPointBC; the seismic AreAllDefaults takes no line
                ' flag, so its default check depends only on the system type and segment flag.
                Dim seismicBC As GeneralDEF.BC_SEISMIC = pointBC.SeismicBoundaryConditions(If(surfaceIndex = -1, 0, surfaceIndex))
                If seismicBC(isSegment, 0, isLine) = SVSBCSettings.USER_BC_TYPE.Continue OrElse seismicBC(isSegment, 1, isLine) = SVSBCSettings.USER_BC_TYPE.Continue OrElse seismicBC(isSegment, 2, isLine) = SVSBCSettings.USER_BC_TYPE.Continue Then
                    Dim parentKey As Integer = -1
                    ' As with solid points, a Continue entry is added only when the resolver finds
                    ' the point in a region polygon.
                    If seismicContinueResolver.Invoke(legacyPointBCs, pointBC.Key, isSegment, isLine, surfaceIndex, parentKey, seismicBC) AndAlso Not seismicBC.AreAllDefaults(owner.SystemType, isSegment) Then
                        seismicPointAdder.Invoke(seismicBC, pointBC.Key, isSegment, isLine, parentKey, pointBC.Key, surfaceIndex, modernBCs)
                    End If
                ElseIf Not seismicBC.AreAllDefaults(owner.SystemType, isSegment) Then
                    Dim isUsed As Boolean = False
                    ' Same vertex-usage rule as for solid point conditions: in 1D-H or 1D-V
                    ' a point must be a vertex in the first half of some region's first polygon.
                    If owner.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse owner.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                        For regionIndex As Integer = 0 To owner.RegionInfoList.Count - 1
                            Dim regionInfo As OneRegion = CType(owner.RegionInfoList(regionIndex), OneRegion)
                            If regionInfo.PolygonList.Count > 0 Then
                                Dim polygon As OneRegionPolygon = CType(regionInfo.PolygonList(0), OneRegionPolygon)
                                For vertexIndex As Integer = 0 To polygon.nVertex \ 2 - 1
                                    If polygon.pVertex(vertexIndex).Key = pointBC.Key Then
                                        isUsed = True
                                        Exit For
                                    End If
                                Next
                            End If
                            If isUsed Then
                                Exit For
                            End If
                        Next
                    Else
                        ' Systems other than 1D-H and 1D-V count every point as used.
                        isUsed = True
                    End If
                    If isUsed Then
                        If Not isSegment Then
                            owner.GetUniqueIndexID()
                        End If
                        ' Point key passed as both parent and segment key, so no parent reference
                        ' is recorded for a setting that was not continued.
                        seismicPointAdder.Invoke(seismicBC, pointBC.Key, isSegment, isLine, pointBC.Key, pointBC.Key, surfaceIndex, modernBCs)
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Adds a flux surface condition under keyModern. If an entry with that key is already
            ''' in modernBCs, the boundary key and surface index are appended to its two surface
            ''' lists, which stay paired by position; otherwise a clone takes the key, a title from
            ''' its DisplayName for softwareID plus the boundary label, and the same pair.
            ''' </summary>
            Friend Sub AddFluxSurfaceBC(bc As GeneralDEF.BC_FLUX_HEAT_CHEM, keyModern As Integer, boundaryKey As Integer, surfaceIndex As Integer, softwareID As GlobalSettings.SYMENIA_SOFTWARE, modernBCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))
                Dim matcher As New SYMENIAFrontEndModelSource.FluxKeyClosure(Nothing)
                matcher.key = keyModern
                ' HasKey tests entries against matcher.key; the first hit is the one updated.
                Dim matches As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = modernBCs.Where(AddressOf matcher.HasKey)
                If matches.Count() > 0 Then
                    matches.ElementAtOrDefault(0).AppliedSurfaceBoundaryIDs.Add(boundaryKey)
                    matches.ElementAtOrDefault(0).AppliedSurfaceSurfaceIDs.Add(surfaceIndex)
                    Return
                End If
                Dim newBC As GeneralDEF.BC_FLUX_HEAT_CHEM = CType(bc.Clone(), GeneralDEF.BC_FLUX_HEAT_CHEM)
                newBC.Key = keyModern
                newBC.Title = newBC.DisplayName(softwareID) & " / " & boundaryLabeler.Invoke(boundaryKey, surfaceIndex)
                newBC.AppliedSurfaceBoundaryIDs.Add(boundaryKey)
                newBC.AppliedSurfaceSurfaceIDs.Add(surfaceIndex)
                modernBCs.Add(newBC)
            End Sub

            ''' <summary>
            ''' Converts the condition for one region of a legacy surface set: regionIndex selects
            ''' which of the set's BoundaryConditions is read, so it must be a valid index there.
            ''' Conditions that report Is_SurfaceNoBC for the software are skipped before any key is
            ''' drawn.
            ''' </summary>
            Friend Sub ConvertFluxSurfaceBC(pointBC As SYMENIA.Model.BoundaryConditionSet, boundaryKey As Integer, regionIndex As Integer, surfaceIndex As Integer, softwareID As GlobalSettings.SYMENIA_SOFTWARE, modernBCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))
                Dim fluxBC As GeneralDEF.BC_FLUX_HEAT_CHEM = pointBC.BoundaryConditions(regionIndex)
                If Not fluxBC.Is_SurfaceNoBC(softwareID) Then
                    ' A new key is drawn for each converted region, so each call reaches
                    ' fluxSurfaceAdder with its own keyModern; entries with equal settings are
                    ' combined later by the merge loop in ConvertFluxBCs.
                    Dim keyModern As Integer = owner.GetUniqueIndexID()
                    fluxSurfaceAdder.Invoke(fluxBC, keyModern, boundaryKey, surfaceIndex, softwareID, modernBCs)
                End If
            End Sub

            ''' <summary>
            ''' Solid form of AddFluxSurfaceBC. The title and the three-axis copy always use the
            ''' surface view, segment flag True and line flag False, and the title uses the 3D
            ''' display name whatever owner.SystemType is; the axis copier still addresses constants
            ''' with owner.SystemType.
            ''' </summary>
            Friend Sub AddSolidSurfaceBC(bc As GeneralDEF.BC_SOLID, keyModern As Integer, boundaryKey As Integer, surfaceIndex As Integer, modernBCs As List(Of GeneralDEF.BC_SOLID))
                Dim matcher As New SYMENIAFrontEndModelSource.SolidKeyClosure(Nothing)
                matcher.key = keyModern
                Dim matches As IEnumerable(Of GeneralDEF.BC_SOLID) = modernBCs.Where(AddressOf matcher.HasKey)
                If matches.Count() > 0 Then
                    matches.ElementAtOrDefault(0).AppliedSurfaceBoundaryIDs.Add(boundaryKey)
                    matches.ElementAtOrDefault(0).AppliedSurfaceSurfaceIDs.Add(surfaceIndex)
                    Return
                End If
                Dim newBC As GeneralDEF.BC_SOLID = CType(bc.Clone(), GeneralDEF.BC_SOLID)
                newBC.Key = keyModern
                newBC.Title = newBC.DisplayName(GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, True, False) & " / " & boundaryLabeler.Invoke(boundaryKey, surfaceIndex)
                solidAxisCopier.Invoke(bc, newBC, True, 0, False)
                solidAxisCopier.Invoke(bc, newBC, True, 1, False)
                solidAxisCopier.Invoke(bc, newBC, True, 2, False)
                newBC.AppliedSurfaceBoundaryIDs.Add(boundaryKey)
                newBC.AppliedSurfaceSurfaceIDs.Add(surfaceIndex)
                ' The surface stage flag is copied to the line, point and segment stage flags so
                ' all four agree on the new entry.
                newBC.blnStageLine = newBC.blnStageSurface
                newBC.blnStagePoint = newBC.blnStageSurface
                newBC.blnStageSegment = newBC.blnStageSurface
                modernBCs.Add(newBC)
            End Sub

            ''' <summary>
            ''' Reads the solid condition for this region from the surface set and converts it only
            ''' when it differs from the defaults for a surface (segment flag True, line flag False)
            ''' under the current system type.
            ''' </summary>
            Friend Sub ConvertSolidSurfaceBC(pointBC As SYMENIA.Model.SolidBoundaryConditionSet, boundaryKey As Integer, regionIndex As Integer, surfaceIndex As Integer, modernBCs As List(Of GeneralDEF.BC_SOLID))
                Dim solidBC As GeneralDEF.BC_SOLID = pointBC.SolidBoundaryConditions(regionIndex)
                If Not solidBC.AreAllDefaults(owner.SystemType, True, False) Then
                    Dim keyModern As Integer = owner.GetUniqueIndexID()
                    solidSurfaceAdder.Invoke(solidBC, keyModern, boundaryKey, surfaceIndex, modernBCs)
                End If
            End Sub

            ''' <summary>
            ''' Seismic form of AddSolidSurfaceBC; it copies the three axes but does not touch the
            ''' stage flags.
            ''' </summary>
            Friend Sub AddSeismicSurfaceBC(bc As GeneralDEF.BC_SEISMIC, keyModern As Integer, boundaryKey As Integer, surfaceIndex As Integer, modernBCs As List(Of GeneralDEF.BC_SEISMIC))
                Dim matcher As New SYMENIAFrontEndModelSource.SeismicKeyClosure(Nothing)
                matcher.key = keyModern
                Dim matches As IEnumerable(Of GeneralDEF.BC_SEISMIC) = modernBCs.Where(AddressOf matcher.HasKey)
                If matches.Count() > 0 Then
                    matches.ElementAtOrDefault(0).AppliedSurfaceBoundaryIDs.Add(boundaryKey)
                    matches.ElementAtOrDefault(0).AppliedSurfaceSurfaceIDs.Add(surfaceIndex)
                    Return
                End If
                Dim newBC As GeneralDEF.BC_SEISMIC = CType(bc.Clone(), GeneralDEF.BC_SEISMIC)
                newBC.Key = keyModern
                newBC.Title = newBC.DisplayName(GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, True, False) & " / " & boundaryLabeler.Invoke(boundaryKey, surfaceIndex)
                seismicAxisCopier.Invoke(bc, newBC, True, 0, False)
                seismicAxisCopier.Invoke(bc, newBC, True, 1, False)
                seismicAxisCopier.Invoke(bc, newBC, True, 2, False)
                newBC.AppliedSurfaceBoundaryIDs.Add(boundaryKey)
                newBC.AppliedSurfaceSurfaceIDs.Add(surfaceIndex)
                modernBCs.Add(newBC)
            End Sub

            Friend Sub ConvertSeismicSurfaceBC(pointBC As SYMENIA.Model.SeismicBoundaryConditionSet, boundaryKey As Integer, regionIndex As Integer, surfaceIndex As Integer, modernBCs As List(Of GeneralDEF.BC_SEISMIC))
                Dim seismicBC As GeneralDEF.BC_SEISMIC = pointBC.SeismicBoundaryConditions(regionIndex)
                ' The seismic default check takes only the system type and segment flag True;
                ' non-default conditions get a new key and go to seismicSurfaceAdder.
                If Not seismicBC.AreAllDefaults(owner.SystemType, True) Then
                    Dim keyModern As Integer = owner.GetUniqueIndexID()
                    seismicSurfaceAdder.Invoke(seismicBC, keyModern, boundaryKey, surfaceIndex, modernBCs)
                End If
            End Sub

            ''' <summary>
            ''' Fills modernBCs with flux conditions in three passes: point sets through
            ''' fluxPointConverter, surface sets through fluxSurfaceConverter for every region, then
            ''' a merge of entries with equal settings. Sets whose key is not valid or that hold no
            ''' conditions are skipped in both passes.
            ''' </summary>
            Friend Sub ConvertFluxBCs(legacyPointBCs As SYMENIA.Model.BoundaryConditionSetList, legacySurfaceBCs As SYMENIA.Model.BoundaryConditionSetList, softwareID As GlobalSettings.SYMENIA_SOFTWARE, modernBCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))
                For Each pointBC As SYMENIA.Model.BoundaryConditionSet In legacyPointBCs
                    If pointBC.IsKeyValid() AndAlso pointBC.BoundaryConditions.Count > 0 Then
                        If owner.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                            ' In 3D a point set is converted once per surface index except the
                            ' last: with four surfaces that is 0, 1 and 2, and a list of one
                            ' surface gives no pass. Other systems convert once with -1.
                            For surfaceIndex As Integer = 0 To owner.SurfaceInfoList.Count - 2
                                fluxPointConverter.Invoke(legacyPointBCs, pointBC, surfaceIndex, softwareID, modernBCs)
                            Next
                        Else
                            fluxPointConverter.Invoke(legacyPointBCs, pointBC, -1, softwareID, modernBCs)
                        End If
                    End If
                Next
                For Each surfaceBC As SYMENIA.Model.BoundaryConditionSet In legacySurfaceBCs
                    If surfaceBC.IsKeyValid() AndAlso surfaceBC.BoundaryConditions.Count > 0 Then
                        Dim surfaceKey As Integer = surfaceBC.Key
                        ' Every region gets its own conversion of the surface set, keyed by the
                        ' shape index of the region's first polygon, else its first circle, else
                        ' -1.
                        For regionIndex As Integer = 0 To owner.RegionInfoList.Count - 1
                            Dim regionInfo As OneRegion = CType(owner.RegionInfoList(regionIndex), OneRegion)
                            Dim shapeIndex As Integer = -1
                            If regionInfo.PolygonList.Count > 0 Then
                                shapeIndex = CType(regionInfo.PolygonList(0), OneRegionPolygon).shapeIndex
                            ElseIf regionInfo.CircleList.Count > 0 Then
                                shapeIndex = CType(regionInfo.CircleList(0), OneRegionCircle).shapeIndex
                            End If
                            ' Argument order matters: shapeIndex is received as boundaryKey,
                            ' regionIndex picks the condition, and the set's own key is received
                            ' as surfaceIndex, so the entry records the shape index and the set
                            ' key as its surface pair.
                            fluxSurfaceConverter.Invoke(surfaceBC, shapeIndex, regionIndex, surfaceKey, softwareID, modernBCs)
                        Next
                    End If
                Next
                ' Folds duplicates from the end: each entry is compared with the ones before it,
                ' nearest first, and on the first with the same settings its reference lists are
                ' appended there and the later entry is removed. Removing at outerIndex leaves all
                ' lower indices valid for the next pass. With entries A, B, A2 where A2 matches A,
                ' the pass at index 2 merges A2 into A and leaves A, B; three equal entries
                ' collapse step by step into the first.
                For outerIndex As Integer = modernBCs.Count - 1 To 0 Step -1
                    For innerIndex As Integer = outerIndex - 1 To 0 Step -1
                        If modernBCs(outerIndex).HasSameSettingsAs(modernBCs(innerIndex)) Then
                            modernBCs(innerIndex).AppliedSegmentIDs.AddRange(modernBCs(outerIndex).AppliedSegmentIDs)
                            modernBCs(innerIndex).AppliedSidewallLayerIDs.AddRange(modernBCs(outerIndex).AppliedSidewallLayerIDs)
                            modernBCs(innerIndex).AppliedSidewallSegmentIDs.AddRange(modernBCs(outerIndex).AppliedSidewallSegmentIDs)
                            modernBCs(innerIndex).AppliedSurfaceBoundaryIDs.AddRange(modernBCs(outerIndex).AppliedSurfaceBoundaryIDs)
                            modernBCs(innerIndex).AppliedSurfaceSurfaceIDs.AddRange(modernBCs(outerIndex).AppliedSurfaceSurfaceIDs)
                            ' Exit For leaves the inner loop right after the removal, so the
                            ' removed index is never read again.
                            modernBCs.RemoveAt(outerIndex)
                            Exit For
                        End If
                    Next
                Next
            End Sub

            ''' <summary>
            ''' Solid counterpart of ConvertFluxBCs: point sets are converted once per segment, line
            ''' and point view, surface sets once per region, and the list is then merged by
            ''' settings.
            ''' </summary>
            Friend Sub ConvertSolidBCs(legacyPointBCs As SYMENIA.Model.SolidBoundaryConditionSetList, legacySurfaceBCs As SYMENIA.Model.SolidBoundaryConditionSetList, modernBCs As List(Of GeneralDEF.BC_SOLID))
                For Each pointBC As SYMENIA.Model.SolidBoundaryConditionSet In legacyPointBCs
                    If pointBC.IsKeyValid() AndAlso pointBC.SolidBoundaryConditions.Count > 0 Then
                        If owner.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                            ' In 3D each surface index gets line and point conversions, and every
                            ' index but the last also a segment (sidewall) conversion; with three
                            ' surfaces that is segments at 0 and 1 and lines and points at 0, 1
                            ' and 2.
                            For surfaceIndex As Integer = 0 To owner.SurfaceInfoList.Count - 1
                                If surfaceIndex < owner.SurfaceInfoList.Count - 1 Then
                                    solidPointConverter.Invoke(legacyPointBCs, pointBC, True, False, surfaceIndex, modernBCs)
                                End If
                                solidPointConverter.Invoke(legacyPointBCs, pointBC, False, True, surfaceIndex, modernBCs)
                                solidPointConverter.Invoke(legacyPointBCs, pointBC, False, False, surfaceIndex, modernBCs)
                            Next
                        Else
                            ' Outside 3D only the segment view and the point view are converted,
                            ' with surface index -1; the line view is not.
                            solidPointConverter.Invoke(legacyPointBCs, pointBC, True, False, -1, modernBCs)
                            solidPointConverter.Invoke(legacyPointBCs, pointBC, False, False, -1, modernBCs)
                        End If
                    End If
                Next
                For Each surfaceBC As SYMENIA.Model.SolidBoundaryConditionSet In legacySurfaceBCs
                    If surfaceBC.IsKeyValid() AndAlso surfaceBC.SolidBoundaryConditions.Count > 0 Then
                        Dim surfaceKey As Integer = surfaceBC.Key
                        For regionIndex As Integer = 0 To owner.RegionInfoList.Count - 1
                            Dim regionInfo As OneRegion = CType(owner.RegionInfoList(regionIndex), OneRegion)
                            Dim shapeIndex As Integer = -1
                            If regionInfo.PolygonList.Count > 0 Then
                                shapeIndex = CType(regionInfo.PolygonList(0), OneRegionPolygon).shapeIndex
                            ElseIf regionInfo.CircleList.Count > 0 Then
                                shapeIndex = CType(regionInfo.CircleList(0), OneRegionCircle).shapeIndex
                            End If
                            ' As for flux, shapeIndex arrives as boundaryKey and the set key as
                            ' surfaceIndex.
                            solidSurfaceConverter.Invoke(surfaceBC, shapeIndex, regionIndex, surfaceKey, modernBCs)
                        Next
                    End If
                Next
                ' Same backward fold as in ConvertFluxBCs, but solid entries also carry point and
                ' segment lists, so all eight reference lists are appended before the later entry
                ' is removed.
                For outerIndex As Integer = modernBCs.Count - 1 To 0 Step -1
                    For innerIndex As Integer = outerIndex - 1 To 0 Step -1
                        If modernBCs(outerIndex).HasSameSettingsAs(modernBCs(innerIndex)) Then
                            modernBCs(innerIndex).AppliedPointPointIDs.AddRange(modernBCs(outerIndex).AppliedPointPointIDs)
                            modernBCs(innerIndex).AppliedPointSurfaceIDs.AddRange(modernBCs(outerIndex).AppliedPointSurfaceIDs)
                            modernBCs(innerIndex).AppliedSegmentSegmentIDs.AddRange(modernBCs(outerIndex).AppliedSegmentSegmentIDs)
                            modernBCs(innerIndex).AppliedSegmentSurfaceIDs.AddRange(modernBCs(outerIndex).AppliedSegmentSurfaceIDs)
                            modernBCs(innerIndex).AppliedSidewallLayerIDs.AddRange(modernBCs(outerIndex).AppliedSidewallLayerIDs)
                            modernBCs(innerIndex).AppliedSidewallSegmentIDs.AddRange(modernBCs(outerIndex).AppliedSidewallSegmentIDs)
                            modernBCs(innerIndex).AppliedSurfaceBoundaryIDs.AddRange(modernBCs(outerIndex).AppliedSurfaceBoundaryIDs)
                            modernBCs(innerIndex).AppliedSurfaceSurfaceIDs.AddRange(modernBCs(outerIndex).AppliedSurfaceSurfaceIDs)
                            modernBCs.RemoveAt(outerIndex)
                            Exit For
                        End If
                    Next
                Next
            End Sub

            ''' <summary>
            ''' solidAxisCopier: copies one axis (type first, then constant) from a legacy condition to a modern one.
            ''' </summary>
            Friend Sub CopySolidAxisSetting(oldBC As GeneralDEF.BC_SOLID, newBC As GeneralDEF.BC_SOLID, isSegment As Boolean, axis As Integer, isLine As Boolean)
                ' Both entries are addressed with the same segment flag, axis and line flag, and
                ' the constant also with owner.SystemType, so the copy lands in the same slot it
                ' came from.
                newBC(isSegment, axis, isLine) = oldBC(isSegment, axis, isLine)
                newBC.BCConstant(owner.SystemType, isSegment, axis, isLine) = oldBC.BCConstant(owner.SystemType, isSegment, axis, isLine)
            End Sub

            ''' <summary>
            ''' seismicAxisCopier: the seismic form of CopySolidAxisSetting.
            ''' </summary>
            Friend Sub CopySeismicAxisSetting(oldBC As GeneralDEF.BC_SEISMIC, newBC As GeneralDEF.BC_SEISMIC, isSegment As Boolean, axis As Integer, isLine As Boolean)
                newBC(isSegment, axis, isLine) = oldBC(isSegment, axis, isLine)
                newBC.BCConstant(owner.SystemType, isSegment, axis, isLine) = oldBC.BCConstant(owner.SystemType, isSegment, axis, isLine)
            End Sub

            ''' <summary>
            ''' solidContinueResolver: resolves each Continue axis of bc from the earlier vertices of the region polygon
            ''' holding couplePointKey. parentKey becomes the key of the vertex the setting came from.
            ''' False when no region polygon holds the key.
            ''' </summary>
            Friend Function ResolveSolidContinue(legacyPointBCs As SYMENIA.Model.SolidBoundaryConditionSetList, couplePointKey As Integer, isFront As Boolean, isSecondary As Boolean, surfaceID As Integer, ByRef parentKey As Integer, bc As GeneralDEF.BC_SOLID) As Boolean
                ' One settings closure is shared by every region and walk in this call and carries
                ' the lookup inputs and this closure as parent.
                Dim settings As New SolidPointSettingsClosure(Nothing) With {.legacyPointBCs = legacyPointBCs, .couplePointKey = couplePointKey, .surfaceID = surfaceID, .isFront = isFront, .isSecondary = isSecondary, .parent = Me}
                For Each regionInfo As OneRegion In owner.RegionInfoList
                    If regionInfo.PolygonList.Count = 0 Then Continue For
                    ' Only the first polygon of each region is searched; regions with no polygon
                    ' are skipped.
                    Dim region As New SolidRegionClosure(Nothing) With {.oneRegion = CType(regionInfo.PolygonList(0), OneRegionPolygon), .settings = settings}
                    For vertexIndex As Integer = 0 To region.oneRegion.nVertex - 1
                        ' Returns at the first vertex with the point key, so later regions that
                        ' share the point are not examined.
                        If region.oneRegion.pVertex(vertexIndex).Key <> couplePointKey Then Continue For
                        Dim resolvedIndex As Integer = vertexIndex
                        ' Each axis still set to Continue gets its own walk starting at this
                        ' vertex; axes with any other type are skipped.
                        For axis As Integer = 0 To 2
                            If bc(isFront, axis, isSecondary) <> SVSBCSettings.USER_BC_TYPE.Continue Then Continue For
                            Dim walk As New SolidPointContinueClosure(Nothing) With {.couplePointID = vertexIndex, .newModernBC = bc, .region = region}
                            walk.ApplyContinuedSetting(axis)
                            ' The walk reports where it stopped in curCouplePointID, and the
                            ' lowest index over all axes wins. For a point at vertex 5 whose axis
                            ' 0 walk stops at 3 and axis 2 walk at 1, resolvedIndex becomes 1.
                            ' With no Continue axis it stays at the point's own index, so
                            ' parentKey equals couplePointKey.
                            resolvedIndex = Math.Min(resolvedIndex, walk.curCouplePointID)
                        Next
                        parentKey = region.oneRegion.pVertex(resolvedIndex).Key
                        Return True
                    Next
                Next
                ' False leaves parentKey as the caller set it.
                Return False
            End Function

            ''' <summary>
            ''' seismicContinueResolver: the seismic form of ResolveSolidContinue.
            ''' </summary>
            Friend Function ResolveSeismicContinue(legacyPointBCs As SYMENIA.Model.SeismicBoundaryConditionSetList, couplePointKey As Integer, isFront As Boolean, isSecondary As Boolean, surfaceID As Integer, ByRef parentKey As Integer, bc As GeneralDEF.BC_SEISMIC) As Boolean
                ' Seismic form: same search over first polygons and the same lowest-index rule,
                ' using the seismic closures.
                Dim settings As New SeismicPointSettingsClosure(Nothing) With {.legacyPointBCs = legacyPointBCs, .couplePointKey = couplePointKey, .surfaceID = surfaceID, .isFront = isFront, .isSecondary = isSecondary, .parent = Me}
                For Each regionInfo As OneRegion In owner.RegionInfoList
                    If regionInfo.PolygonList.Count = 0 Then Continue For
                    Dim region As New SeismicRegionClosure(Nothing) With {.oneRegion = CType(regionInfo.PolygonList(0), OneRegionPolygon), .settings = settings}
                    For vertexIndex As Integer = 0 To region.oneRegion.nVertex - 1
                        If region.oneRegion.pVertex(vertexIndex).Key <> couplePointKey Then Continue For
                        Dim resolvedIndex As Integer = vertexIndex
                        For axis As Integer = 0 To 2
                            If bc(isFront, axis, isSecondary) <> SVSBCSettings.USER_BC_TYPE.Continue Then Continue For
                            Dim walk As New SeismicPointContinueClosure(Nothing) With {.couplePointID = vertexIndex, .newModernBC = bc, .region = region}
                            walk.ApplyContinuedSetting(axis)
                            resolvedIndex = Math.Min(resolvedIndex, walk.curCouplePointID)
                        Next
                        parentKey = region.oneRegion.pVertex(resolvedIndex).Key
                        Return True
                    Next
                Next
                Return False
            End Function

            ''' <summary>
            ''' fluxPointConverter: converts one legacy flux segment condition. A Continue segment takes the
            ''' condition of the nearest earlier non-Continue segment of its region polygon, and joins
            ''' the modern entry that already holds that segment; otherwise a new entry is made.
            ''' </summary>
            Friend Sub ConvertFluxPointBC(legacyPointBCs As SYMENIA.Model.BoundaryConditionSetList, pointBC As SYMENIA.Model.BoundaryConditionSet, surfaceIndex As Integer, softwareID As GlobalSettings.SYMENIA_SOFTWARE, modernBCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))
                ' Outside 3D surfaceIndex is -1 and condition 0 is read; the same index is used
                ' for every earlier vertex the walk reads.
                Dim conditionIndex As Integer = If(surfaceIndex = -1, 0, surfaceIndex)
                Dim fluxBC As GeneralDEF.BC_FLUX_HEAT_CHEM = pointBC.BoundaryConditions(conditionIndex)
                ' parentKey starts as the segment's own key; it changes only if the backward walk
                ' moves to an earlier vertex.
                Dim parentKey As Integer = pointBC.Key
                If fluxBC.Is_ContinueBC(softwareID) Then
                    For Each regionInfo As OneRegion In owner.RegionInfoList
                        If regionInfo.PolygonList.Count = 0 Then Continue For
                        Dim polygon As OneRegionPolygon = CType(regionInfo.PolygonList(0), OneRegionPolygon)
                        For vertexIndex As Integer = 0 To polygon.nVertex - 1
                            If polygon.pVertex(vertexIndex).Key <> pointBC.Key Then Continue For
                            ' Steps back one vertex at a time until a non-Continue condition is
                            ' found or vertex 0 is reached. For vertex keys 10, 20, 30 with 30 and
                            ' 20 set to Continue and 10 not, the walk ends at 10, so parentKey is
                            ' 10 and fluxBC is 10's condition. ItemByKey must find every vertex
                            ' key it is given in legacyPointBCs.
                            While fluxBC.Is_ContinueBC(softwareID) AndAlso vertexIndex > 0
                                vertexIndex -= 1
                                parentKey = polygon.pVertex(vertexIndex).Key
                                fluxBC = legacyPointBCs.ItemByKey(parentKey).BoundaryConditions(conditionIndex)
                            End While
                            Exit For
                        Next
                        ' The region search stops once a walk has moved; if the point sat at
                        ' vertex 0 or was not found, later regions are tried.
                        If parentKey <> pointBC.Key Then Exit For
                    Next
                End If
                ' A condition still Continue after the walk (it reached vertex 0) or set to no BC
                ' adds nothing.
                If fluxBC.Is_NoBC(softwareID) OrElse fluxBC.Is_ContinueBC(softwareID) Then Return

                ' matcher looks for the entry built for the parent segment on this layer, given
                ' the parent key, this segment's key and the surface index.
                Dim matcher As New SYMENIAFrontEndModelSource.FluxSegmentClosure(Nothing) With {.parent = Me, .segmentID = parentKey, .prevSegmentID = pointBC.Key, .layerID = surfaceIndex}
                Dim match As GeneralDEF.BC_FLUX_HEAT_CHEM = modernBCs.Where(AddressOf matcher.IsMatchingSegment).FirstOrDefault()
                ' No match: a clone gets a new key, a title labelled with the parent key as a
                ' segment, and the parent reference when the segment was continued, then joins
                ' modernBCs.
                If match Is Nothing Then
                    match = CType(fluxBC.Clone(), GeneralDEF.BC_FLUX_HEAT_CHEM)
                    match.Key = owner.GetUniqueIndexID()
                    match.Title = match.DisplayName(softwareID) & " / " & segmentLabeler.Invoke(parentKey, surfaceIndex, True, False)
                    If parentKey <> pointBC.Key Then AddFluxSegmentReference(match, surfaceIndex, parentKey)
                    modernBCs.Add(match)
                ElseIf parentKey = pointBC.Key Then
                    Return
                End If
                ' Reached for new entries and for matches of continued segments: this segment's
                ' key is recorded, so a continued segment ends up on the same entry as its parent.
                AddFluxSegmentReference(match, surfaceIndex, pointBC.Key)
            End Sub

            ''' <summary>
            ''' Outside 3D the key is a plain segment reference; in 3D it is a sidewall reference on
            ''' layer surfaceIndex.
            ''' </summary>
            Private Sub AddFluxSegmentReference(bc As GeneralDEF.BC_FLUX_HEAT_CHEM, surfaceIndex As Integer, segmentKey As Integer)
                If owner.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    bc.AddReferenceSegment(segmentKey)
                Else
                    bc.AddReferenceSidewall(surfaceIndex, segmentKey)
                End If
            End Sub
        End Class

    End Class

End Namespace
