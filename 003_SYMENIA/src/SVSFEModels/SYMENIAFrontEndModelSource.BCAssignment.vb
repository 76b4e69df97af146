' Links boundary conditions (BCs) to model geometry and keeps boundary names consistent along runs
' of neighbouring boundary segments. The assign methods add a segment, sidewall, line or point
' reference to one BC. They then call the naming routine, which uses FindRelatedBoundarySegments
' to collect the run of external-polygon vertices referenced by the same BC keys and gives the
' whole run one BoundaryName in the mesh point settings. The usage queries and RemoveFromAllBC
' choose their lists by the current software ID and by whether the system is 3D, and read the
' per-module BC lists held by this class. Naming reads the BC references, so references must
' change before names are set.
Imports SYMENIA.SVSFE
Imports SYMENIA.Utility
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports System.Xml.Serialization
Imports NLog

Namespace SVSFEModels

    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

        ''' <summary>
        ''' XmlArrayItem tells the serializer to read each Region element as OneRegion. Code below
        ''' casts every entry of this untyped ArrayList to OneRegion.
        ''' </summary>
        ' <XmlArray("Regions")>
        ' <XmlArrayItem("Region", GetType(OneRegion))>
        ' Public RegionInfoList As ArrayList

        Private Function FindRelatedBoundarySegments(bcList As List(Of BC_SEISMIC), segmentID As Integer, ByRef regionID As Integer, ByRef firstPointIndex As Integer) As List(Of Integer)

            ' A missing BC list gives -1 for both outputs and an empty result, so the public
            ' overload can pass every module's list without checking it first.
            If (bcList Is Nothing) Then
                regionID = -1
                firstPointIndex = -1
                Return New List(Of Integer)
            End If


            ' Each of the three helpers scans one ID list of a BC in linear order. A BC counts as
            ' referencing an ID when any one of its three lists holds it, so sidewall segment,
            ' segment and point IDs are all matched against the same key here.
            Dim seismic_2D_SegmentExists As Func(Of BC_SEISMIC, Integer, Boolean) =
                Function(bc, sid)
                    For i = 0 To bc.AppliedSidewallSegmentIDs.Count - 1
                        If (bc.AppliedSidewallSegmentIDs(i) = sid) Then
                            Return True
                        End If
                    Next
                    Return False
                End Function

            Dim seismic_3D_SegmentExists As Func(Of BC_SEISMIC, Integer, Boolean) =
                Function(bc, sid)
                    For i = 0 To bc.AppliedSegmentSegmentIDs.Count - 1
                        If (bc.AppliedSegmentSegmentIDs(i) = sid) Then
                            Return True
                        End If
                    Next
                    Return False
                End Function

            Dim seismic_2D_PointExists As Func(Of BC_SEISMIC, Integer, Boolean) =
                Function(bc, sid)
                    For i = 0 To bc.AppliedPointPointIDs.Count - 1
                        If (bc.AppliedPointPointIDs(i) = sid) Then
                            Return True
                        End If
                    Next
                    Return False
                End Function

            ' Returns the keys of the referencing BCs in bcList order. The query is deferred and
            ' runs again on each enumeration. Order matters, because the run search below compares
            ' these sequences with SequenceEqual, which is order-sensitive.
            Dim bcContainsSID As Func(Of Integer, IEnumerable(Of Integer)) =
                Function(sid)
                    Return bcList.Where(Function(bc) seismic_2D_SegmentExists(bc, sid) OrElse
                                                        seismic_3D_SegmentExists(bc, sid) OrElse
                                                        seismic_2D_PointExists(bc, sid)).Select(Function(bc) bc.Key)
                End Function

            ' Regions are scanned in list order and the first hit returns at once, so a key found
            ' in two regions resolves to the earlier region.
            For curRegionID = 0 To RegionInfoList.Count - 1
                Dim oneRegion As OneRegion = RegionInfoList(curRegionID)

                ' Only the first polygon of a region is searched, and polygons after index 0 are
                ' never examined. Vertex keys serve as segment IDs.
                If (oneRegion.PolygonList.Count > 0) Then
                    Dim externalPolygon As OneRegionPolygon = oneRegion.PolygonList(0)

                    For cur2DSegment = 0 To externalPolygon.nVertex - 1
                        If (externalPolygon.pVertex(cur2DSegment).Key = segmentID) Then

                            Dim matchingBCs As IEnumerable(Of Integer) = bcContainsSID(segmentID)

                            ' If no BC references the matching vertex, the search goes on through
                            ' the remaining vertices and regions. It can then end in the not-found
                            ' result.
                            If (matchingBCs.Count > 0) Then

                                ' Walks backward while each earlier vertex is referenced by
                                ' exactly the same BC keys. On the first mismatch the index is
                                ' stepped back, so firstEqual rests on the last vertex that still
                                ' matched. The walk stops at index 0 and does not wrap to the last
                                ' vertex.
                                Dim firstEqual = cur2DSegment
                                Dim curEqual = True
                                While (firstEqual > 0 AndAlso curEqual)
                                    firstEqual -= 1
                                    curEqual = bcContainsSID(externalPolygon.pVertex(firstEqual).Key).SequenceEqual(matchingBCs)
                                    If (Not curEqual) Then
                                        firstEqual += 1
                                    End If
                                End While

                                ' Mirror of the backward walk. lastEqual ends on the furthest
                                ' matching vertex and never passes nVertex - 1.
                                Dim lastEqual = cur2DSegment
                                curEqual = True
                                While (lastEqual < externalPolygon.nVertex - 1 AndAlso curEqual)
                                    lastEqual += 1
                                    curEqual = bcContainsSID(externalPolygon.pVertex(lastEqual).Key).SequenceEqual(matchingBCs)
                                    If (Not curEqual) Then
                                        lastEqual -= 1
                                    End If
                                End While

                                regionID = curRegionID
                                firstPointIndex = firstEqual

                                ' Null vertices become -1 so the projection does not fail, and the
                                ' range is inclusive. Example: vertex keys 10,11,12,13 referenced
                                ' by BC keys {}, {5}, {5}, {5,7}, with segmentID 12. The backward
                                ' walk keeps index 1 and stops at 0. The forward walk stops at 3.
                                ' The result is 11,12 with firstPointIndex 1.
                                Return externalPolygon.pVertex.Select(Function(x) If(x Is Nothing, -1, x.Key)).ToList.GetRange(firstEqual, lastEqual - firstEqual + 1)
                            End If
                        End If
                    Next

                End If

                ' The circle is checked only after the polygon search of the same region has
                ' returned nothing. Only the first circle and its point0 are considered, and a
                ' match returns just that one key with index 0.
                If (oneRegion.CircleList.Count > 0) Then
                    Dim circle As OneRegionCircle = oneRegion.CircleList(0)
                    If (circle.point0.Key = segmentID AndAlso bcContainsSID(segmentID).Count > 0) Then

                        regionID = curRegionID
                        firstPointIndex = 0

                        Return New List(Of Integer) From {segmentID}
                    End If
                End If
            Next

            ' Not found: the same -1 outputs and empty list as for a missing BC list.
            regionID = -1
            firstPointIndex = -1
            Return New List(Of Integer)
        End Function

        ''' <summary>
        ''' Runs the run search against every module's BC list and concatenates the runs of the
        ''' modules that are enabled. The region and index outputs are discarded.
        ''' </summary>
        Public Function FindRelatedBoundarySegments(segmentID As Integer) As IEnumerable(Of Integer)
            Dim retList As New List(Of Integer)

            Dim regIDOut As Integer = -1
            Dim firstPointIndex As Integer = -1

            ' Each call overwrites regIDOut and firstPointIndex, so only the last call's values
            ' would remain, and they are never read. All seven lists are searched even when a
            ' module is disabled. Only the appending below is gated.
            Dim SVFLUX_BC_SIDS As List(Of Integer) = FindRelatedBoundarySegments(SVFLUX_BCs, segmentID, regIDOut, firstPointIndex)
            Dim SVCHEM_BC_SIDS As List(Of Integer) = FindRelatedBoundarySegments(SVCHEM_BCs, segmentID, regIDOut, firstPointIndex)
            Dim SVGasDiffusion_BC_SIDS As List(Of Integer) = FindRelatedBoundarySegments(SVGasDiffusion_BCs, segmentID, regIDOut, firstPointIndex)
            Dim SVHEAT_BC_SIDS As List(Of Integer) = FindRelatedBoundarySegments(SVHEAT_BCs, segmentID, regIDOut, firstPointIndex)
            Dim SVAIR_BC_SIDS As List(Of Integer) = FindRelatedBoundarySegments(SVAIR_BCs, segmentID, regIDOut, firstPointIndex)
            Dim SVSOLID_BC_SIDS As List(Of Integer) = FindRelatedBoundarySegments(SVSOLID_BCs, segmentID, regIDOut, firstPointIndex)
            Dim SVSEISMIC_BC_SIDS As List(Of Integer) = FindRelatedBoundarySegments(SVSEISMIC_BCs, segmentID, regIDOut, firstPointIndex)

            Dim addThoseSegments As Action(Of List(Of Integer)) =
                Sub(list)
                    retList.AddRange(list)
                End Sub

            ' Runs are appended in this fixed module order. When several enabled modules reference
            ' the same segment, the same key can appear more than once in the result.
            If HasSVFlux() Then
                addThoseSegments(SVFLUX_BC_SIDS)
            End If

            If HasSVChemAqueousSolute() Then
                addThoseSegments(SVCHEM_BC_SIDS)
            End If

            If HasSVChemGaseousSolute() Then
                addThoseSegments(SVGasDiffusion_BC_SIDS)
            End If

            If HasSVHeat() Then
                addThoseSegments(SVHEAT_BC_SIDS)
            End If

            If HasSVAirFlow() Then
                addThoseSegments(SVAIR_BC_SIDS)
            End If

            If HasSVSolid() Then
                addThoseSegments(SVSOLID_BC_SIDS)
            End If

            If HasSVSeismic() Then
                addThoseSegments(SVSEISMIC_BC_SIDS)
            End If

            Return retList.AsEnumerable()
        End Function

#Region "Methods to get and set names using related segments"
        ''' <summary>
        ''' Find all the related boundary segments and set them their name
        ''' </summary>
        ''' <param name="segmentID"></param>
        ''' <returns></returns>
        Public Function SetSequentialBoundarySegmentCommonName(segmentID As Integer, newCommonName As String) As String

            ' Writes the given name to every related segment found through ItemByKey and returns
            ' the name unchanged. When the segment belongs to no run, nothing is written.
            Dim relatedSegmentsEnum = FindRelatedBoundarySegments(segmentID)

            For Each someSegmentID In relatedSegmentsEnum
                GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(someSegmentID).BoundaryName = newCommonName
            Next

            Return newCommonName
        End Function

        ''' <summary>
        ''' Find all the related boundary segments, search for existing names, assign a unique name of not found, set all the segments to the same name 
        ''' </summary>
        ''' <param name="segmentID"></param>
        ''' <returns></returns>
        Public Function SetSequentialBoundarySegmentCommonName(segmentID As Integer) As String

            ' The result is backed by a List, so the two loops below enumerate the same keys in
            ' the same order.
            Dim relatedSegmentsEnum = FindRelatedBoundarySegments(segmentID)

            Dim curBoundaryName As String = ""

            ' The first segment of the run, in polygon order, that exists in the point settings
            ' and has a non-empty name supplies the name. Exit For stops there, so any differing
            ' names later in the run are overwritten below.
            For Each someSegmentID In relatedSegmentsEnum
                If (GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ExistsByKey(someSegmentID) AndAlso
                    GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(someSegmentID).HasBoundaryName) Then

                    Dim sidBoundaryName As String = GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(someSegmentID).BoundaryName

                    If (String.IsNullOrEmpty(curBoundaryName) AndAlso Not String.IsNullOrEmpty(sidBoundaryName)) Then
                        curBoundaryName = sidBoundaryName
                        Exit For
                    End If
                End If
            Next

            ' When no segment in the run has a name, a fresh one comes from GetUniqueBoundaryName.
            ' This also happens for an empty run, in which case the new name is returned but
            ' assigned to nothing.
            If (String.IsNullOrEmpty(curBoundaryName)) Then
                curBoundaryName = GetUniqueBoundaryName()
            End If

            For Each someSegmentID In relatedSegmentsEnum
                GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(someSegmentID).BoundaryName = curBoundaryName
            Next

            Return curBoundaryName
        End Function

        ''' <summary>
        ''' Renames every vertex of each region's external polygon. Once the first vertex of a run
        ''' has been named, its neighbours find that name and reuse it, so each run ends with a
        ''' single name. Circles are not visited.
        ''' </summary>
        Public Sub SetAllSequentialBoundarySegmentCommonNames()

            For curRegionID = 0 To RegionInfoList.Count - 1
                Dim oneRegion As OneRegion = RegionInfoList(curRegionID)

                If (oneRegion.PolygonList.Count > 0) Then
                    Dim externalPolygon As OneRegionPolygon = oneRegion.PolygonList(0)

                    For cur2DSegment = 0 To externalPolygon.nVertex - 1
                        SetSequentialBoundarySegmentCommonName(externalPolygon.pVertex(cur2DSegment).Key)
                    Next
                End If
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Returns True when some BC other than byKeyToIgnore, belonging to the current software
        ''' with its module enabled, references the entity in a stage that is also active in
        ''' currentStageIncludeList. isSegment and isLine choose the kind of entity, and surfaceID
        ''' is read only in 3D.
        ''' </summary>
        Private Function IsSegmentUsedByBC_Except_Internal(segmentID As Integer, byKeyToIgnore As Integer, isSegment As Boolean, isLine As Boolean, surfaceID As Integer, treatZeroFluxAsUnassigned As Boolean, currentStageIncludeList As List(Of Boolean)) As Boolean

            ' True when some index is active in both lists. Example: [False, True, True] against
            ' [True, True, False] matches at index 1. The loop runs over stageList1's count, so
            ' stageList2 must be at least that long.
            Dim atLeastOneStageMatch As Func(Of List(Of Boolean), List(Of Boolean), Boolean, Boolean) =
                Function(stageList1, stageList2, active)
                    For i = 0 To stageList1.Count - 1
                        If stageList1(i) = active AndAlso
                           stageList1(i) = stageList2(i) Then
                            Return True
                        End If
                    Next
                    Return False
                End Function

            Dim isFluxBCInStage As Func(Of BC_FLUX_HEAT_CHEM, Boolean) =
                Function(bc)
                    ' In 2D the flux check passes isSegment to ContainRefSegment. In 3D it chooses
                    ' sidewall or point. isLine is read only by the solid and seismic checks.
                    If (SystemType <> SYSTEM_TYPE.THREE_DIMMENSION) Then
                        If bc.ContainRefSegment(segmentID, isSegment, treatZeroFluxAsUnassigned) AndAlso atLeastOneStageMatch(bc.IncludeInStagesList, currentStageIncludeList, True) Then
                            Return True
                        End If
                    Else
                        If isSegment AndAlso 'checking segment
                            bc.ContainRefSidewall(surfaceID, segmentID, treatZeroFluxAsUnassigned) AndAlso
                           atLeastOneStageMatch(bc.IncludeInStagesList, currentStageIncludeList, True) Then
                            Return True
                        End If

                        If Not isSegment AndAlso 'checking point
                           bc.ContainRefPoint(surfaceID, segmentID, treatZeroFluxAsUnassigned) AndAlso
                           atLeastOneStageMatch(bc.IncludeInStagesList, currentStageIncludeList, True) Then
                            Return True
                        End If
                    End If
                    Return False
                End Function

            ' Each 3D check is a separate If, so more than one could run if both flags were set.
            ' The wrappers below never set isSegment and isLine together.
            Dim isSolidBCInStage As Func(Of BC_SOLID, Boolean) =
                Function(bc)
                    If (SystemType <> SYSTEM_TYPE.THREE_DIMMENSION) Then
                        If bc.ContainRefSegment(segmentID, isSegment, treatZeroFluxAsUnassigned) AndAlso atLeastOneStageMatch(bc.IncludeInStagesList, currentStageIncludeList, True) Then
                            Return True
                        End If
                    Else
                        If isSegment AndAlso 'checking segment
                           bc.ContainRefSidewall(surfaceID, segmentID, treatZeroFluxAsUnassigned) AndAlso
                           atLeastOneStageMatch(bc.IncludeInStagesList, currentStageIncludeList, True) Then
                            Return True
                        End If

                        If isLine AndAlso 'checking line
                           bc.ContainsReferenceSegment3D(surfaceID, segmentID) AndAlso
                           atLeastOneStageMatch(bc.IncludeInStagesList, currentStageIncludeList, True) Then
                            Return True
                        End If

                        If Not isSegment AndAlso Not isLine AndAlso 'checking point
                           bc.ContainRefPoint(surfaceID, segmentID, treatZeroFluxAsUnassigned) AndAlso
                           atLeastOneStageMatch(bc.IncludeInStagesList, currentStageIncludeList, True) Then
                            Return True
                        End If
                    End If
                    Return False
                End Function

            ' Seismic BCs ignore treatZeroFluxAsUnassigned. In 2D the isLine flag is not read, so
            ' a 2D query is either a segment or a point.
            Dim isSeismicBCInStage As Func(Of BC_SEISMIC, Boolean) =
                Function(bc)
                    If (SystemType <> SYSTEM_TYPE.THREE_DIMMENSION) Then
                        If isSegment Then 'checking segment
                            If bc.ContainsReferenceSegment2D(segmentID) AndAlso atLeastOneStageMatch(bc.IncludeInStagesList, currentStageIncludeList, True) Then
                                Return True
                            End If
                        Else 'checking point
                            If bc.ContainsReferencePoint2D(segmentID) AndAlso atLeastOneStageMatch(bc.IncludeInStagesList, currentStageIncludeList, True) Then
                                Return True
                            End If
                        End If
                    Else
                        If isSegment Then 'checking segment
                            If bc.ContainsReferenceSidewall(surfaceID, segmentID) AndAlso atLeastOneStageMatch(bc.IncludeInStagesList, currentStageIncludeList, True) Then
                                Return True
                            End If
                        ElseIf isLine Then

                            If bc.ContainsReferenceSegment3D(surfaceID, segmentID) AndAlso atLeastOneStageMatch(bc.IncludeInStagesList, currentStageIncludeList, True) Then
                                Return True
                            End If
                        Else
                            If bc.ContainsReferencePoint3D(surfaceID, segmentID) AndAlso atLeastOneStageMatch(bc.IncludeInStagesList, currentStageIncludeList, True) Then
                                Return True
                            End If
                        End If
                    End If

                    Return False
                End Function

            ' Only the lists of the current software are consulted. Any other software ID falls
            ' through to False.
            Select Case GlobalSettings.SoftwareID
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    If (HasSVFlux() AndAlso SVFLUX_BCs IsNot Nothing) Then
                        For Each bc In SVFLUX_BCs
                            If (bc.Key <> byKeyToIgnore AndAlso isFluxBCInStage(bc)) Then
                                Return True
                            End If
                        Next
                    End If

                ' CHEMFLUX checks the aqueous list and then the gaseous list. Both go through the
                ' flux check, and a hit in either returns True.
                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    If (HasSVChemAqueousSolute() AndAlso SVCHEM_BCs IsNot Nothing) Then
                        For Each bc In SVCHEM_BCs
                            If (bc.Key <> byKeyToIgnore AndAlso isFluxBCInStage(bc)) Then
                                Return True
                            End If
                        Next
                    End If

                    If (HasSVChemGaseousSolute() AndAlso SVGasDiffusion_BCs IsNot Nothing) Then
                        For Each bc In SVGasDiffusion_BCs
                            If (bc.Key <> byKeyToIgnore AndAlso isFluxBCInStage(bc)) Then
                                Return True
                            End If
                        Next
                    End If

                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                    If (HasSVHeat() AndAlso SVHEAT_BCs IsNot Nothing) Then
                        For Each bc In SVHEAT_BCs
                            If (bc.Key <> byKeyToIgnore AndAlso isFluxBCInStage(bc)) Then
                                Return True
                            End If
                        Next
                    End If

                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    If (HasSVAirFlow() AndAlso SVAIR_BCs IsNot Nothing) Then
                        For Each bc In SVAIR_BCs
                            If (bc.Key <> byKeyToIgnore AndAlso isFluxBCInStage(bc)) Then
                                Return True
                            End If
                        Next
                    End If

                Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                    If (HasSVSolid() AndAlso SVSOLID_BCs IsNot Nothing) Then
                        For Each bc In SVSOLID_BCs
                            If (bc.Key <> byKeyToIgnore AndAlso isSolidBCInStage(bc)) Then
                                Return True
                            End If
                        Next
                    End If

                Case GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
                    If (HasSVSeismic() AndAlso SVSEISMIC_BCs IsNot Nothing) Then
                        For Each bc In SVSEISMIC_BCs
                            If (bc.Key <> byKeyToIgnore AndAlso isSeismicBCInStage(bc)) Then
                                Return True
                            End If
                        Next
                    End If

            End Select

            Return False
        End Function

        ''' <summary>
        ''' The wrappers fix the entity flags. 2D segment passes (True, False, -1), 2D point (False,
        ''' False, -1), 3D sidewall (True, False, surface), 3D segment (False, True, surface) and 3D
        ''' point (False, False, surface). The -1 surface is never read in 2D.
        ''' </summary>
        Public Function Is2DSegmentUsedByBC(segmentID As Integer, bcKeyToIgnore As Integer, treatZeroFluxAsUnassigned As Boolean, currentStageIncludeList As List(Of Boolean)) As Boolean
            Return IsSegmentUsedByBC_Except_Internal(segmentID, bcKeyToIgnore, True, False, -1, treatZeroFluxAsUnassigned, currentStageIncludeList)
        End Function
        Public Function Is2DPointUsedByBC(segmentID As Integer, bcKeyToIgnore As Integer, treatZeroFluxAsUnassigned As Boolean, currentStageIncludeList As List(Of Boolean)) As Boolean
            Return IsSegmentUsedByBC_Except_Internal(segmentID, bcKeyToIgnore, False, False, -1, treatZeroFluxAsUnassigned, currentStageIncludeList)
        End Function

        Public Function Is3DSidewallUsedByBC(segmentID As Integer, surfaceID As Integer, bcKeyToIgnore As Integer, treatZeroFluxAsUnassigned As Boolean, currentStageIncludeList As List(Of Boolean)) As Boolean
            Return IsSegmentUsedByBC_Except_Internal(segmentID, bcKeyToIgnore, True, False, surfaceID, treatZeroFluxAsUnassigned, currentStageIncludeList)
        End Function
        Public Function Is3DSegmentUsedByBC(segmentID As Integer, surfaceID As Integer, bcKeyToIgnore As Integer, treatZeroFluxAsUnassigned As Boolean, currentStageIncludeList As List(Of Boolean)) As Boolean
            Return IsSegmentUsedByBC_Except_Internal(segmentID, bcKeyToIgnore, False, True, surfaceID, treatZeroFluxAsUnassigned, currentStageIncludeList)
        End Function
        Public Function Is3DPointUsedByBC(segmentID As Integer, surfaceID As Integer, bcKeyToIgnore As Integer, treatZeroFluxAsUnassigned As Boolean, currentStageIncludeList As List(Of Boolean)) As Boolean
            Return IsSegmentUsedByBC_Except_Internal(segmentID, bcKeyToIgnore, False, False, surfaceID, treatZeroFluxAsUnassigned, currentStageIncludeList)
        End Function

        ''' <summary>
        ''' Strips the key from every BC of the current software, whether or not its module is
        ''' enabled. Flux-type lists do only a 2D segment or 3D sidewall removal and do not read
        ''' isSegment or isLine.
        ''' </summary>
        Public Sub RemoveFromAllBC(pointKey As Integer, surfaceID As Integer, isSegment As Boolean, isLine As Boolean)

            Select Case GlobalSettings.SoftwareID

                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    If (SVCHEM_BCs IsNot Nothing) Then
                        For Each oneBC As BC_FLUX_HEAT_CHEM In SVCHEM_BCs
                            If (SystemType <> SYSTEM_TYPE.THREE_DIMMENSION) Then
                                oneBC.RemoveReferenceSegment(pointKey)
                            Else
                                oneBC.RemoveReferenceSidewall(surfaceID, pointKey)
                            End If
                        Next
                    End If

                    If (SVGasDiffusion_BCs IsNot Nothing) Then
                        For Each oneBC As BC_FLUX_HEAT_CHEM In SVGasDiffusion_BCs
                            If (SystemType <> SYSTEM_TYPE.THREE_DIMMENSION) Then
                                oneBC.RemoveReferenceSegment(pointKey)
                            Else
                                oneBC.RemoveReferenceSidewall(surfaceID, pointKey)
                            End If
                        Next
                    End If

                ' These three products share one path through the BCs indexer, keyed by the
                ' current software ID.
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    If (BCs(GlobalSettings.SoftwareID) IsNot Nothing) Then
                        For Each oneBC As BC_FLUX_HEAT_CHEM In BCs(GlobalSettings.SoftwareID)
                            If (SystemType <> SYSTEM_TYPE.THREE_DIMMENSION) Then
                                oneBC.RemoveReferenceSegment(pointKey)
                            Else
                                oneBC.RemoveReferenceSidewall(surfaceID, pointKey)
                            End If
                        Next
                    End If

                Case GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
                    If (SVSEISMIC_BCs IsNot Nothing) Then
                        For Each oneBC As BC_SEISMIC In SVSEISMIC_BCs
                            If (SystemType <> SYSTEM_TYPE.THREE_DIMMENSION) Then
                                If (isSegment) Then
                                    oneBC.RemoveReferenceSegment2D(pointKey)
                                Else
                                    oneBC.RemoveReferencePoint2D(pointKey)
                                End If
                            Else
                                If (isSegment) Then
                                    oneBC.RemoveReferenceSidewall(surfaceID, pointKey)
                                ElseIf (isLine) Then
                                    oneBC.RemoveReferenceSegment3D(surfaceID, pointKey)
                                Else
                                    oneBC.RemoveReferencePoint3D(surfaceID, pointKey)
                                End If
                            End If
                        Next
                    End If

                Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                    If (SVSOLID_BCs IsNot Nothing) Then
                        For Each oneBC As BC_SOLID In SVSOLID_BCs
                            If (SystemType <> SYSTEM_TYPE.THREE_DIMMENSION) Then
                                If (isSegment) Then
                                    oneBC.RemoveReferenceSegment2D(pointKey)
                                Else
                                    oneBC.RemoveReferencePoint2D(pointKey)
                                End If
                            Else
                                If (isSegment) Then
                                    oneBC.RemoveReferenceSidewall(surfaceID, pointKey)
                                ElseIf (isLine) Then
                                    oneBC.RemoveReferenceSegment3D(surfaceID, pointKey)
                                Else
                                    oneBC.RemoveReferencePoint3D(surfaceID, pointKey)
                                End If
                            End If
                        Next
                    End If

            End Select

            ' After the references are removed, the segment's boundary name is cleared, but only
            ' if the point settings hold that key. This runs for every software ID, including ones
            ' that matched no case above.
            If (GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ExistsByKey(pointKey)) Then
                GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(pointKey).BoundaryName = ""
            End If

        End Sub


        ''' <summary>
        ''' isSegment and isLine are not read for flux-type BCs. The reference is added before
        ''' renaming because the naming step finds the run through the BC references. Renaming first
        ''' would group the segment by its old BC set.
        ''' </summary>
        Public Sub AssignToBCFlux(bcToAssignFlux As BC_FLUX_HEAT_CHEM, pointKey As Integer, surfaceID As Integer, isSegment As Boolean, isLine As Boolean)
            If (SystemType <> SYSTEM_TYPE.THREE_DIMMENSION) Then
                bcToAssignFlux.AddReferenceSegment(pointKey)
            Else
                bcToAssignFlux.AddReferenceSidewall(surfaceID, pointKey)
            End If
            SetSequentialBoundarySegmentCommonName(pointKey)
        End Sub

        ''' <summary>
        ''' The same 2D segment or point and 3D sidewall, line or point split as the solid usage
        ''' check. After the reference is added, the segment's run is renamed so its neighbours
        ''' share a name.
        ''' </summary>
        Public Sub AssignToBCSolid(bcToAssignSolid As BC_SOLID, pointKey As Integer, surfaceID As Integer, isSegment As Boolean, isLine As Boolean)
            If (SystemType <> SYSTEM_TYPE.THREE_DIMMENSION) Then
                If (isSegment) Then
                    bcToAssignSolid.AddReferenceSegment2D(pointKey)
                Else
                    bcToAssignSolid.AddReferencePoint2D(pointKey)
                End If
            Else
                If (isSegment) Then
                    bcToAssignSolid.AddReferenceSidewall(surfaceID, pointKey)
                ElseIf (isLine) Then
                    bcToAssignSolid.AddReferenceSegment3D(surfaceID, pointKey)
                Else
                    bcToAssignSolid.AddReferencePoint3D(surfaceID, pointKey)
                End If
            End If
            SetSequentialBoundarySegmentCommonName(pointKey)
        End Sub

        ''' <summary>
        ''' The same dispatch as for solid BCs, applied to a seismic BC, followed by the same
        ''' renaming of the run.
        ''' </summary>
        Public Sub AssignToBCSeismic(bcToAssignSeismic As BC_SEISMIC, pointKey As Integer, surfaceID As Integer, isSegment As Boolean, isLine As Boolean)
            If (SystemType <> SYSTEM_TYPE.THREE_DIMMENSION) Then
                If (isSegment) Then
                    bcToAssignSeismic.AddReferenceSegment2D(pointKey)
                Else
                    bcToAssignSeismic.AddReferencePoint2D(pointKey)
                End If
            Else
                If (isSegment) Then
                    bcToAssignSeismic.AddReferenceSidewall(surfaceID, pointKey)
                ElseIf (isLine) Then
                    bcToAssignSeismic.AddReferenceSegment3D(surfaceID, pointKey)
                Else
                    bcToAssignSeismic.AddReferencePoint3D(surfaceID, pointKey)
                End If
            End If
            SetSequentialBoundarySegmentCommonName(pointKey)
        End Sub

        ''' <summary>
        ''' Each entry is (key, BC object, title). The Object element lets flux, solid and seismic
        ''' BCs share one list type. Null lists and unlisted software IDs give an empty list.
        ''' </summary>
        Public Function GetAvailableBCsFor(softwareID As GlobalSettings.SYMENIA_SOFTWARE) As List(Of (Integer, Object, String))
            Dim retVal As New List(Of (Integer, Object, String))

            Select Case softwareID
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX,
                     GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    If (BCs(softwareID) IsNot Nothing) Then
                        For Each bc In BCs(softwareID)
                            retVal.Add((bc.Key, bc, bc.Title))
                        Next
                    End If
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
                    If (SVSEISMIC_BCs IsNot Nothing) Then
                        For Each bc In SVSEISMIC_BCs
                            retVal.Add((bc.Key, bc, bc.Title))
                        Next
                    End If
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                    If (SVSOLID_BCs IsNot Nothing) Then
                        For Each bc In SVSOLID_BCs
                            retVal.Add((bc.Key, bc, bc.Title))
                        Next
                    End If
            End Select

            Return retVal
        End Function

    End Class


End Namespace
