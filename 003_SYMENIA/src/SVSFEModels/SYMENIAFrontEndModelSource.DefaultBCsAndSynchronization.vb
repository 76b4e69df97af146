' Provides region lookups by name or ID, resets default boundary conditions, and keeps boundary
' conditions (BCs) consistent between coincident edges and vertices of the region polygons, all
' working over the shared RegionInfoList of OneRegion objects. AddMissingBCReferences starts the
' synchronization: it groups segments whose endpoints match and vertices that sit at identical
' coordinates, then hands each group's start-point keys to the segment or point synchronizer.
' Those synchronizers collect the flux/heat/chem, solid and seismic BCs found on each key. For
' each BC kind they either attach every group key to all those BCs when the non-empty lists agree,
' or detach the group keys when the lists differ. Point synchronization goes through the generic
' SynchronizeSamePlaceBCs, while segment synchronization writes out the same rule once for each BC
' kind.
Imports System.Windows.Forms
Imports System.Xml.Serialization


Namespace SVSFEModels

    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

        ' <XmlArray("Regions")>
        ' <XmlArrayItem("Region", GetType(OneRegion))>
        ' Public RegionInfoList As ArrayList

        Public Function GetRegionIndex(regionName As String) As Integer


            ' Names are compared after lower-casing both sides, so "Soil" and "SOIL" find the same
            ' region. If names repeat, the first one in list order wins.
            Dim i As Integer

            For i = 0 To RegionInfoList.Count - 1
                If CType(RegionInfoList(i), OneRegion).RegionName.ToLower = regionName.ToLower Then
                    Return i
                End If
            Next i

            ' When nothing matches, an error box is shown before -1 is returned, so callers must
            ' test for -1 before they index RegionInfoList with the result.
            MessageBox.Show("No index for region: " + regionName, GlobalSettings.Language.Translate("GetRegionIndex", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return -1


        End Function

        Public Function GetRegionName(regionID As Integer) As String

            ' Linear scan by RegionID, which is separate from the list position that
            ' GetRegionIndex returns.
            Dim i As Integer
            Dim oneRegion As OneRegion

            For i = 0 To RegionInfoList.Count - 1
                oneRegion = CType(RegionInfoList(i), OneRegion)

                If oneRegion.RegionID = regionID Then
                    Return oneRegion.RegionName
                End If
            Next i

            ' An unknown ID yields a single space, not Nothing or an empty string, so callers that
            ' test for an empty name will not catch it.
            Return " "

        End Function

        Public Function HasGeometry(regionID As Integer) As Boolean


            Dim oneRegion As OneRegion

            For i As Integer = 0 To RegionInfoList.Count - 1
                oneRegion = CType(RegionInfoList(i), OneRegion)

                If oneRegion.RegionID = regionID Then
                    Return oneRegion.HasGeometry
                End If
            Next i

            ' An unknown region ID reports no geometry instead of raising an error.
            Return False
        End Function

        ''' <summary>
        ''' The surfaceIndex value, -1 when omitted, is passed through unchanged. Regions are reset
        ''' first, then internal boundary line polylines, and only the polyline calls receive the
        ''' extra False argument.
        ''' </summary>
        Public Sub ResetDefaultBCs(Optional surfaceIndex As Integer = -1)
            For i As Integer = 0 To RegionInfoList.Count - 1
                DirectCast(RegionInfoList(i), OneRegion).ResetDefaultBCs(Me, surfaceIndex)
            Next

            Dim featureIndexes As ArrayList = GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine)

            Dim intBL As OneFeature

            For j = 0 To featureIndexes.Count - 1
                ' Elements of the returned list are assigned straight to a OneFeature variable, so
                ' the list must hold feature objects and not integer positions.
                intBL = featureIndexes(j)
                intBL.Polyline.ResetDefaultBCs(Me, surfaceIndex, False)
            Next
        End Sub

        Public Sub AddMissingDefaultBCs(Optional surfaceIndex As Integer = -1)

        End Sub

        Public Sub InsertDefaultBCs(surfaceIndex As Integer)

        End Sub

        ''' <summary>
        ''' Calls IsInternalRegionPoint on every vertex of every polygon and discards the result, so
        ''' the loop has effect only through whatever that call changes.
        ''' </summary>
        Public Sub BuildInternalRegionPointTestCache()
            For r = 0 To RegionInfoList.Count - 1
                Dim _region As OneRegion = CType(RegionInfoList(r), OneRegion)
                For p = 0 To _region.PolygonList.Count - 1
                    Dim _polygon As OneRegionPolygon = CType(_region.PolygonList(p), OneRegionPolygon)
                    For i = 0 To _polygon.nVertex - 1
                        _polygon.pVertex(i).IsInternalRegionPoint(Me, False)
                    Next
                Next
            Next
        End Sub

        Public Sub AddMissingBCReferences()
            ' No synchronization is done for three-dimensional, ONE_DIMENSION_H or NULL models.
            If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION OrElse SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse SystemType = GeneralDEF.SYSTEM_TYPE.NULL Then
                Return
            End If

            Dim relatedSegments As New List(Of Integer)
            Dim relatedPoints As New List(Of Integer)

            ' These dictionaries act as sets of keys already placed in a synchronized group. Only
            ' True is ever stored, so a False check never matches in practice.
            Dim inspectedSegmentKeys As New Dictionary(Of Integer, Boolean)
            Dim inspectedPointKeys As New Dictionary(Of Integer, Boolean)

            For i = 0 To RegionInfoList.Count - 1
                Dim _region As OneRegion = RegionInfoList(i)
                For j = 0 To _region.PolygonList.Count - 1
                    Dim _polygon As OneRegionPolygon = _region.PolygonList(j)
                    For k = 0 To _polygon.nVertex - 1
                        Dim _point1 As OneRegionPoint = _polygon.pVertex(k)
                        ' The Mod wraps the last vertex back to the first to close the polygon.
                        ' With nVertex = 4, k = 3 pairs vertex 3 with vertex 0. Each segment is
                        ' identified by the key of its start vertex.
                        Dim _point2 As OneRegionPoint = _polygon.pVertex((k + 1) Mod _polygon.nVertex)


                        ' A segment already placed in a group is skipped, so every coincident
                        ' group is synchronized once.
                        If Not inspectedSegmentKeys.ContainsKey(_point1.Key) OrElse inspectedSegmentKeys(_point1.Key) = False Then

                            relatedSegments.Clear()
                            relatedSegments.Add(_point1.Key)

                            For n = 0 To RegionInfoList.Count - 1
                                Dim _region2 As OneRegion = RegionInfoList(n)
                                For l = 0 To _region2.PolygonList.Count - 1
                                    Dim _polygon2 As OneRegionPolygon = _region2.PolygonList(l)
                                    For m = 0 To _polygon2.nVertex - 1
                                        Dim _point3 As OneRegionPoint = _polygon2.pVertex(m)
                                        Dim _point4 As OneRegionPoint = _polygon2.pVertex((m + 1) Mod _polygon2.nVertex)

                                        ' Excludes the segment itself by its start key; other
                                        ' polygons, and this same polygon, are both searched.
                                        If Not _point3.Key = _point1.Key Then
                                            If Not inspectedSegmentKeys.ContainsKey(_point3.Key) OrElse inspectedSegmentKeys(_point3.Key) = False Then
                                                ' Coordinates must match exactly, in either
                                                ' direction. For example, segment (0,0)->(1,0) with
                                                ' key 5 matches another region's (1,0)->(0,0) with
                                                ' start key 12, which gives the group {5, 12}.
                                                If (_point1.X = _point3.X AndAlso _point1.Y = _point3.Y AndAlso
                                                _point2.X = _point4.X AndAlso _point2.Y = _point4.Y) OrElse
                                                (_point1.X = _point4.X AndAlso _point1.Y = _point4.Y AndAlso
                                                _point2.X = _point3.X AndAlso _point2.Y = _point3.Y) Then
                                                    relatedSegments.Add(_point3.Key)
                                                End If
                                            End If
                                        End If
                                    Next
                                Next
                            Next

                            ' A count above one means at least one coincident segment was found.
                            ' Only then are all keys marked, so later visits from the matched side
                            ' skip the group.
                            If relatedSegments.Count > 1 Then
                                Me.SynchronizeSegmentBoundaryConditionAssignments(relatedSegments)

                                For Each _key As Integer In relatedSegments
                                    inspectedSegmentKeys.Add(_key, True)
                                Next
                            End If
                        End If

                        ' Vertices get the same treatment, grouped by exact equality of X and Y
                        ' alone. Together the two passes scan every vertex against every other, so
                        ' cost grows with the square of the vertex count.
                        If Not inspectedPointKeys.ContainsKey(_point1.Key) OrElse inspectedPointKeys(_point1.Key) = False Then

                            relatedPoints.Clear()
                            relatedPoints.Add(_point1.Key)

                            For n = 0 To RegionInfoList.Count - 1
                                Dim _region2 As OneRegion = RegionInfoList(n)
                                For l = 0 To _region2.PolygonList.Count - 1
                                    Dim _polygon2 As OneRegionPolygon = _region2.PolygonList(l)
                                    For m = 0 To _polygon2.nVertex - 1
                                        Dim _point3 As OneRegionPoint = _polygon2.pVertex(m)

                                        If Not _point3.Key = _point1.Key Then
                                            If Not inspectedPointKeys.ContainsKey(_point3.Key) OrElse inspectedPointKeys(_point3.Key) = False Then
                                                If (_point1.X = _point3.X AndAlso _point1.Y = _point3.Y) Then
                                                    relatedPoints.Add(_point3.Key)
                                                End If
                                            End If
                                        End If
                                    Next
                                Next
                            Next

                            If relatedPoints.Count > 1 Then
                                Me.SynchronizePointBoundaryConditionAssignments(relatedPoints)

                                For Each _key As Integer In relatedPoints
                                    inspectedPointKeys.Add(_key, True)
                                Next
                            End If
                        End If
                    Next
                Next
            Next
        End Sub

        Private Sub SynchronizeSegmentBoundaryConditionAssignments(keys As List(Of Integer))
            ' Holds one BC sequence per key at the same index as keys, each starting empty so
            ' Concat can append to it.
            Dim pointBCs = New List(Of IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM))
            For i = 0 To keys.Count - 1
                pointBCs.Add(New GeneralDEF.BC_FLUX_HEAT_CHEM() {})
            Next

            Dim softwares As GlobalSettings.SYMENIA_SOFTWARE() = {GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX,
                                                              GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW}

            For Each software As GlobalSettings.SYMENIA_SOFTWARE In softwares
                For i = 0 To keys.Count - 1
                    ' Flux, chem, heat and airflow point BCs for a key are merged into one
                    ' sequence, so agreement is judged across all four at once.
                    pointBCs(i) = pointBCs(i).Concat(FindAllPointBCs(software, keys(i), False))
                Next
            Next

            Dim mechanicalPointBCs As New List(Of IEnumerable(Of GeneralDEF.BC_SOLID))
            Dim mechanicalSegmentBCs As New List(Of IEnumerable(Of GeneralDEF.BC_SOLID))


            For i = 0 To keys.Count - 1
                Dim key As Integer = keys(i)
                mechanicalPointBCs.Add(FindAllSolidPointBCs(keys(i), False))
                ' Only solid BCs that reference this segment's key count as on
                ' this segment. Other solid BCs found on the point are ignored.
                mechanicalSegmentBCs.Add(mechanicalPointBCs(i).Where(Function(solidBC) solidBC.ContainsReferenceSegment2D(key)))
            Next

            Dim seismicPointBCs As New List(Of IEnumerable(Of GeneralDEF.BC_SEISMIC))
            Dim seismicSegmentBCs As New List(Of IEnumerable(Of GeneralDEF.BC_SEISMIC))


            For i = 0 To keys.Count - 1
                Dim key As Integer = keys(i)
                seismicPointBCs.Add(FindAllSeismicPointBCs(keys(i), False))
                ' As for solid BCs, only seismic BCs that reference this segment's key
                ' count as on this segment.
                seismicSegmentBCs.Add(seismicPointBCs(i).Where(Function(seismicBC) seismicBC.ContainsReferenceSegment2D(key)))
            Next


            ' Unlike the solid and seismic lists, the flux lists are not filtered by segment, so
            ' every flux BC on the start point takes part.
            Dim pointFluxBC As IEnumerable(Of IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM)) = pointBCs.Where(Function(fluxBC) fluxBC.Count > 0)

            If pointFluxBC.Count > 0 Then
                ' The first non-empty list, sorted by Key, is the reference that the other lists
                ' must match.
                Dim firstPointFluxBC As IOrderedEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = pointFluxBC.First.OrderBy(Function(bc) bc.Key)

                Dim sameFluxBC As Boolean = True

                For i = 0 To keys.Count - 1
                    If pointBCs(i).Count > 0 Then
                        ' Lists are sorted by Key and then compared item by item with the BCs'
                        ' default equality. Empty lists are skipped, so a key with no BCs never
                        ' breaks agreement. Keys {5,12} with {A} and {} agree, but {A} and {B} do
                        ' not.
                        If Not pointBCs(i).OrderBy(Function(bc) bc.Key).SequenceEqual(firstPointFluxBC) Then
                            sameFluxBC = False
                            Exit For
                        End If
                    End If
                Next

                If sameFluxBC Then
                    For Each _fluxBCSegment As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM) In pointBCs
                        For Each _fluxBC As GeneralDEF.BC_FLUX_HEAT_CHEM In _fluxBCSegment
                            For i = 0 To keys.Count - 1
                                ' On agreement, every BC found receives every key in the group,
                                ' and the common name is set for that key each time.
                                _fluxBC.AddReferenceSegment(keys(i))
                                Me.SetSequentialBoundarySegmentCommonName(keys(i))
                            Next
                        Next
                    Next
                Else
                    For Each _fluxBCSegment As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM) In pointBCs
                        For Each _fluxBC As GeneralDEF.BC_FLUX_HEAT_CHEM In _fluxBCSegment
                            For i = 0 To keys.Count - 1
                                ' On disagreement, all group keys are stripped from every BC
                                ' found, including keys that the BC held before.
                                _fluxBC.RemoveReferenceSegment(keys(i))
                            Next
                        Next
                    Next

                End If
            End If

            ' Solid lists were filtered to BCs that already reference the segment, so a solid BC
            ' that sits only on the shared point does not affect the outcome.
            Dim pointMechanicalBC As IEnumerable(Of IEnumerable(Of GeneralDEF.BC_SOLID)) = mechanicalSegmentBCs.Where(Function(solidBCSegment) solidBCSegment.Count > 0)

            If pointMechanicalBC.Count > 0 Then
                Dim firstPointMechanicalBC As IOrderedEnumerable(Of GeneralDEF.BC_SOLID) = pointMechanicalBC.First.OrderBy(Function(bc) bc.Key)

                Dim sameSolidBC As Boolean = True

                For i = 0 To keys.Count - 1
                    If mechanicalSegmentBCs(i).Count > 0 Then
                        If Not mechanicalSegmentBCs(i).OrderBy(Function(bc) bc.Key).SequenceEqual(firstPointMechanicalBC) Then
                            sameSolidBC = False
                            Exit For
                        End If
                    End If
                Next

                ' Same add-or-remove rule as for flux BCs, using the 2D segment references.
                If sameSolidBC Then
                    For Each _pointBCSegment As IEnumerable(Of GeneralDEF.BC_SOLID) In mechanicalSegmentBCs
                        For Each _pointBC As GeneralDEF.BC_SOLID In _pointBCSegment
                            For i = 0 To keys.Count - 1
                                _pointBC.AddReferenceSegment2D(keys(i))
                                Me.SetSequentialBoundarySegmentCommonName(keys(i))
                            Next
                        Next
                    Next
                Else
                    For Each _pointBCSegment As IEnumerable(Of GeneralDEF.BC_SOLID) In mechanicalSegmentBCs
                        For Each _pointBC As GeneralDEF.BC_SOLID In _pointBCSegment
                            For i = 0 To keys.Count - 1
                                _pointBC.RemoveReferenceSegment2D(keys(i))
                            Next
                        Next
                    Next
                End If
            End If

            ' Seismic BCs follow the solid rule, over the segment-filtered lists.
            Dim pointSeismicBC As IEnumerable(Of IEnumerable(Of GeneralDEF.BC_SEISMIC)) = seismicSegmentBCs.Where(Function(seismicBCSegment) seismicBCSegment.Count > 0)

            If pointSeismicBC.Count > 0 Then
                Dim firstPointSeismicBC As IOrderedEnumerable(Of GeneralDEF.BC_SEISMIC) = pointSeismicBC.First.OrderBy(Function(bc) bc.Key)

                Dim sameSeismicBC As Boolean = True

                For i = 0 To keys.Count - 1
                    If seismicSegmentBCs(i).Count > 0 Then
                        If Not seismicSegmentBCs(i).OrderBy(Function(bc) bc.Key).SequenceEqual(firstPointSeismicBC) Then
                            sameSeismicBC = False
                            Exit For
                        End If
                    End If
                Next

                If sameSeismicBC Then
                    For Each _pointBCSegment As IEnumerable(Of GeneralDEF.BC_SEISMIC) In seismicSegmentBCs
                        For Each _pointBC As GeneralDEF.BC_SEISMIC In _pointBCSegment
                            For i = 0 To keys.Count - 1
                                _pointBC.AddReferenceSegment2D(keys(i))
                                Me.SetSequentialBoundarySegmentCommonName(keys(i))
                            Next
                        Next
                    Next
                Else
                    For Each _pointBCSegment As IEnumerable(Of GeneralDEF.BC_SEISMIC) In seismicSegmentBCs
                        For Each _pointBC As GeneralDEF.BC_SEISMIC In _pointBCSegment
                            For i = 0 To keys.Count - 1
                                _pointBC.RemoveReferenceSegment2D(keys(i))
                            Next
                        Next
                    Next
                End If
            End If

        End Sub

        ''' <summary>
        ''' Links or unlinks the point boundary conditions of points that stand at the same place,
        ''' by the rule of SynchronizeSegmentBoundaryConditionAssignments: when every point that
        ''' carries BCs of a kind carries the same set, each of those BCs is given all points of the
        ''' group; otherwise the group's points are taken off them.
        ''' </summary>
        Private Sub SynchronizePointBoundaryConditionAssignments(keys As List(Of Integer))
            ' Point flux BCs from the four software kinds are flattened into one list per key.
            ' They are linked with AddReferenceBoundary(-1, key) and unlinked with
            ' RemoveAllReferenceBoundary.
            Dim softwares As GlobalSettings.SYMENIA_SOFTWARE() = {GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX,
                                                              GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW}
            ' The lists are taken before any reference changes, because the finders filter the live BC lists.
            SynchronizeSamePlaceBCs(keys.Select(Function(key) softwares.SelectMany(Function(software) FindAllPointBCs(software, key, False)).ToList()).ToList(),
                                    Function(bc) bc.Key, Sub(bc, key) bc.AddReferenceBoundary(-1, key), Sub(bc, key) bc.RemoveAllReferenceBoundary(key), keys)
            ' Solid and seismic point BCs use the 2D point add and remove calls, each list taken
            ' unfiltered for its key.
            SynchronizeSamePlaceBCs(keys.Select(Function(key) FindAllSolidPointBCs(key, False).ToList()).ToList(),
                                    Function(bc) bc.Key, Sub(bc, key) bc.AddReferencePoint2D(key), Sub(bc, key) bc.RemoveReferencePoint2D(key), keys)
            SynchronizeSamePlaceBCs(keys.Select(Function(key) FindAllSeismicPointBCs(key, False).ToList()).ToList(),
                                    Function(bc) bc.Key, Sub(bc, key) bc.AddReferencePoint2D(key), Sub(bc, key) bc.RemoveReferencePoint2D(key), keys)
        End Sub

        Private Sub SynchronizeSamePlaceBCs(Of T)(pointBCs As List(Of List(Of T)), keyOf As Func(Of T, Integer), addReference As Action(Of T, Integer), removeReference As Action(Of T, Integer), keys As List(Of Integer))
            ' Points with no BCs of this kind are left out, so they neither block agreement nor
            ' get touched except by receiving keys. If no point has any, nothing changes.
            Dim withBCs As List(Of List(Of T)) = pointBCs.Where(Function(bcs) bcs.Count > 0).ToList()
            If withBCs.Count = 0 Then Return
            ' Agreement is judged on sorted key lists rather than on the BC objects. For example,
            ' point 3 with keys [7,2] and point 9 with [2,7] both sort to [2,7] and agree.
            Dim firstKeys As List(Of Integer) = withBCs(0).Select(keyOf).OrderBy(Function(k) k).ToList()
            Dim sameBCs As Boolean = withBCs.All(Function(bcs) bcs.Select(keyOf).OrderBy(Function(k) k).SequenceEqual(firstKeys))
            ' Distinct removes BCs shared by several points, so each BC receives each add or
            ' remove call once per key.
            For Each bc As T In withBCs.SelectMany(Function(bcs) bcs).Distinct()
                For Each key As Integer In keys
                    If sameBCs Then
                        addReference(bc, key)
                        Me.SetSequentialBoundarySegmentCommonName(key)
                    Else
                        removeReference(bc, key)
                    End If
                Next
            Next
        End Sub

    End Class


End Namespace
