' Checks whether a boundary condition's assignment to a point or edge is allowed, and builds
' readable location labels for any that are not. Edges are identified by the key of their starting
' vertex, so every routine here searches region polygons, region circles or feature polylines for
' a matching vertex key. CheckAssignmentsValidForBCType gathers the offending locations and
' appends grouped messages to a caller-owned string. It uses GetSegmentSidewallDescription, which
' finds the owning region or feature through GetRegionIndexByKey or GetFeatureIndexByKey.
' AddPointsToMatchExistingPoint copies assignments from a set of IDs to another ID across each
' enabled module's boundary-condition collections.
Imports System.Xml.Serialization

Namespace SVSFEModels
    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource


        '======================================================================================
        '   SYMENIA GRID GENERATION Materials Properties
        '======================================================================================

        '==================================================================================
        '   Global Model File information, regions, features, elements, materials
        '==================================================================================
        ''' <summary>
        ''' XmlArrayItem names the element type so XmlSerializer can read the untyped ArrayList.
        ''' Every item must be a OneRegion, and a OneFeature in the list below, for the casts in
        ''' this file.
        ''' </summary>
        ' <XmlArray("Regions")> <XmlArrayItem("Region", GetType(OneRegion))> Public RegionInfoList As ArrayList
        ' <XmlArray("InternalBoundaryLines")> <XmlArrayItem("InternalBoundaryLine", GetType(OneFeature))> Public FeatureInfoList As ArrayList



        'Check the validty of various segment and points with BCs assigned
        Public Sub CheckAssignmentsValidForBCType(regionIndex As Integer, polygonIndex As Integer, ptIndex As Integer, bcKey As Integer, type As String, isFeatureBC As Boolean, ByRef errorMessages As String)
            ' Each of the four lists holds location labels for one rule group. They are turned
            ' into message blocks only at the end, so a list that stays empty adds nothing to
            ' errorMessages.
            Dim seismicPointsAndSegments As New List(Of String)
            Dim fluxOuterEdges As New List(Of String)
            Dim fluxInnerEdges As New List(Of String)
            Dim bcAppliedToInternalSegments As New List(Of String)
            ' Any exception inside this block ends the check quietly. Examples are an out-of-range
            ' regionIndex or a lookup that fails. errorMessages keeps whatever was appended before
            ' the failure, and the caller gets no other signal. errorMessages must not be Nothing,
            ' because its Length is read before anything is appended.
            Try

                'Seismic Boundary Conditions can only be applied to external segments 
                If HasSVSeismic() AndAlso isFeatureBC = False Then

                    ' Only "Point" and "Line_Segment" assignments are tested for the seismic rule;
                    ' any other type string skips it.
                    If type = "Point" OrElse type = "Line_Segment" Then
                        Dim seismic_BC As GeneralDEF.BC_SEISMIC = GetSEISMIC_BC_ByKey(bcKey)
                        ' The condition is read at positions 0, 1 and 2, and the rule fires if any
                        ' of the three user types is non-reflecting or dynamic force. In this
                        ' branch the first argument is always False, because type has to be
                        ' "Point" or "Line_Segment" to get here.
                        Dim type1 As SVSBCSettings.USER_BC_TYPE = seismic_BC(type = "Segment", 0, type = "Line_Segment")
                        Dim type2 As SVSBCSettings.USER_BC_TYPE = seismic_BC(type = "Segment", 1, type = "Line_Segment")
                        Dim type3 As SVSBCSettings.USER_BC_TYPE = seismic_BC(type = "Segment", 2, type = "Line_Segment")

                        If type1 = SVSBCSettings.USER_BC_TYPE.SEISMIC_NONREFLECTING OrElse type2 = SVSBCSettings.USER_BC_TYPE.SEISMIC_NONREFLECTING OrElse type3 = SVSBCSettings.USER_BC_TYPE.SEISMIC_NONREFLECTING OrElse type1 = SVSBCSettings.USER_BC_TYPE.SESIMIC_DYNAMIC_FORCE OrElse type2 = SVSBCSettings.USER_BC_TYPE.SESIMIC_DYNAMIC_FORCE OrElse type3 = SVSBCSettings.USER_BC_TYPE.SESIMIC_DYNAMIC_FORCE Then
                            ' regionIndex is a zero-based index into RegionInfoList. Only the
                            ' region's first polygon is scanned.
                            Dim sourceRegion As OneRegion = CType(RegionInfoList(regionIndex), OneRegion)
                            If sourceRegion.PolygonList.Count > 0 Then
                                Dim polygon As OneRegionPolygon = CType(sourceRegion.PolygonList(0), OneRegionPolygon)
                                For segIndex As Integer = 0 To polygon.nVertex - 1
                                    Dim pt1 As OneRegionPoint = polygon.pVertex(segIndex)
                                    ' Mod wraps the last vertex back to the first to close the
                                    ' polygon. For example, with nVertex 4, segIndex 3 pairs
                                    ' vertex 3 with vertex 0.
                                    Dim pt2 As OneRegionPoint = polygon.pVertex(((segIndex + 1) Mod (polygon.nVertex)))
                                    If pt1.Key = ptIndex Then
                                        If type = "Line_Segment" Then
                                            ' The {0:F3} format always prints three decimals, so
                                            ' 2.5 becomes "2.500". The Math.Round labels built in
                                            ' GetSegmentSidewallDescription would print "2.5"
                                            ' instead.
                                            seismicPointsAndSegments.Add("Segment: (" & String.Format("{0:F3}", pt1.X) & ", " & String.Format("{0:F3}", pt1.Y) & ") - (" & String.Format("{0:F3}", pt2.X) & ", " & String.Format("{0:F3}", pt2.Y) & ")")
                                        ElseIf type = "Point" Then
                                            seismicPointsAndSegments.Add("Point: (" & String.Format("{0:F3}", pt1.X) & ", " & String.Format("{0:F3}", pt1.Y) & ")")
                                        End If
                                    End If
                                Next

                            End If
                        End If

                    End If
                End If


                ' Flux, chemistry, heat and air-flow conditions are checked by whether the edge
                ' lies on the model's outer boundary.
                If HasSVFlux() OrElse HasChemFlux() OrElse HasSVHeat() OrElse HasSVAirFlow() Then
                    'Next segments in a region
                    If GlobalSettings.SoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.SVSOLID AndAlso isFeatureBC = False Then
                        ' The user type is looked up once per call and reused for every matching
                        ' vertex.
                        Dim fluxType As SVSBCSettings.USER_BC_TYPE = GetFLUXHEATCHEMAIR_BC_ByKey(GlobalSettings.SoftwareID, bcKey).BCUserType(GlobalSettings.SoftwareID)
                        Dim region As OneRegion = CType(RegionInfoList(regionIndex), OneRegion)
                        'check that the point and/or segment is on the outer boundary and if not, add it to the array of invalid points and segments for this BC
                        If region.PolygonList.Count > 0 Then
                            Dim polygon As OneRegionPolygon = CType(region.PolygonList(0), OneRegionPolygon)
                            For segIndex As Integer = 0 To polygon.nVertex - 1
                                ' A vertex counts only if its key matches and
                                ' GeneralCode.RegionStageIncluded accepts the region with these
                                ' arguments.
                                If polygon.pVertex(segIndex).Key = ptIndex AndAlso GeneralCode.RegionStageIncluded(Me, regionIndex, 0, -1) Then
                                    ' On outer edges the interface-style types (contact jump,
                                    ' geomembrane, resistance, inner insulation) are rejected. On
                                    ' inner edges the exterior types (Cauchy, climate, outer
                                    ' insulation) are rejected. Types in neither list pass in both
                                    ' places.
                                    If IsOuterEdge(regionIndex, polygonIndex, segIndex) Then
                                        Select Case fluxType
                                            Case SVSBCSettings.USER_BC_TYPE.Contact_Jump, SVSBCSettings.USER_BC_TYPE.Geomembrane, SVSBCSettings.USER_BC_TYPE.Resistance, SVSBCSettings.USER_BC_TYPE.Inner_Insulation
                                                ' The label comes from GetSegmentSidewallDescription
                                                ' with surfIdx -1. That gives the "Segment: (x1, y1)
                                                ' - (x2, y2) on Region: name" form, with the region
                                                ' found again by key over all regions rather than by
                                                ' regionIndex.
                                                fluxOuterEdges.Add(GetSegmentSidewallDescription(ptIndex, type, False, -1))
                                        End Select
                                    Else
                                        Select Case fluxType
                                            Case SVSBCSettings.USER_BC_TYPE.Cauchy, SVSBCSettings.USER_BC_TYPE.Climate, SVSBCSettings.USER_BC_TYPE.Outer_Insulation
                                                fluxInnerEdges.Add(GetSegmentSidewallDescription(ptIndex, type, False, -1))
                                        End Select
                                    End If
                                End If
                            Next
                        End If

                        ' A circular region is matched through the key of its point0. Only the
                        ' exterior types are tested here, and no outer-edge or stage test is made.
                        If region.CircleList.Count > 0 Then
                            Dim circle As OneRegionCircle = CType(region.CircleList(0), OneRegionCircle)
                            If circle.point0.Key = ptIndex Then
                                Select Case fluxType
                                    Case SVSBCSettings.USER_BC_TYPE.Cauchy, SVSBCSettings.USER_BC_TYPE.Climate, SVSBCSettings.USER_BC_TYPE.Outer_Insulation
                                        fluxInnerEdges.Add(GetSegmentSidewallDescription(ptIndex, type, False, -1))
                                End Select
                            End If
                        End If
                    End If
                End If
                ' The feature check depends only on isFeatureBC, not on which modules are enabled.
                If isFeatureBC Then

                    Dim chemType As SVSBCSettings.USER_BC_TYPE = GetFLUXHEATCHEMAIR_BC_ByKey(GlobalSettings.SoftwareID, bcKey).BCUserType(GlobalSettings.SoftwareID)
                    Select Case chemType
                        Case SVSBCSettings.USER_BC_TYPE.Zero_Flux, SVSBCSettings.USER_BC_TYPE.Unit_Gradient, SVSBCSettings.USER_BC_TYPE.Gradient, SVSBCSettings.USER_BC_TYPE.Review_Boundary

                            ' Here regionIndex is used as an index into FeatureInfoList, and the
                            ' feature's Polyline is what gets scanned.
                            Dim oneFeature As OneRegionPolygon = CType(CType(FeatureInfoList(regionIndex), OneFeature).Polyline, OneRegionPolygon)
                            ' A feature polyline is open, so the loop stops at nVertex - 2 and
                            ' there is no closing edge. For example, 3 vertices give segments 0-1
                            ' and 1-2 only.
                            For segIndex As Integer = 0 To oneFeature.nVertex - 2
                                Dim pt1 As OneRegionPoint = oneFeature.pVertex(segIndex)
                                Dim pt2 As OneRegionPoint = oneFeature.pVertex(segIndex + 1)
                                ' Only assignments typed "Segment" are reported here; points on a
                                ' feature are not.
                                If pt1.Key = ptIndex AndAlso type = "Segment" Then
                                    bcAppliedToInternalSegments.Add("Segment: (" & String.Format("{0:F3}", pt1.X) & ", " & String.Format("{0:F3}", pt1.Y) & ") - (" & String.Format("{0:F3}", pt2.X) & ", " & String.Format("{0:F3}", pt2.Y) & ")")
                                End If
                            Next
                    End Select

                End If

                ' Message blocks are appended in a fixed order: seismic, outer edges, inner edges,
                ' internal boundaries. Each block is a heading line followed by one location per
                ' line.
                If seismicPointsAndSegments.Count + fluxOuterEdges.Count + fluxInnerEdges.Count + bcAppliedToInternalSegments.Count > 0 Then

                    If seismicPointsAndSegments.Count > 0 Then
                        ' The blank-line separator is added only when earlier text exists, so the
                        ' first block starts at the very beginning of the string. Repeated calls
                        ' keep appending to the same string.
                        If errorMessages.Length > 0 Then
                            errorMessages += Chr(13) + Chr(10) + Chr(13) + Chr(10)
                        End If
                        Dim seismic_BC As GeneralDEF.BC_SEISMIC = GetSEISMIC_BC_ByKey(bcKey)
                        ' The display name is taken from the seismic condition using the same
                        ' Point / Line_Segment flags the caller passed in as type.
                        errorMessages += "The " & seismic_BC.DisplayName(SystemType, type = "Point", type = "Line_Segment") & " Boundary Condition is not valid on Points and Line Segments"
                        For Each oneError As String In seismicPointsAndSegments
                            errorMessages += Chr(13) + Chr(10) + oneError
                        Next
                    End If

                    If fluxOuterEdges.Count > 0 Then
                        If errorMessages.Length > 0 Then
                            errorMessages += Chr(13) + Chr(10) + Chr(13) + Chr(10)
                        End If
                        Dim chemType As GeneralDEF.BC_FLUX_HEAT_CHEM = GetFLUXHEATCHEMAIR_BC_ByKey(GlobalSettings.SoftwareID, bcKey)
                        ' Each flux-style heading looks the condition up again by key and uses its
                        ' display name for the current product.
                        errorMessages += "The " & chemType.DisplayName(GlobalSettings.SoftwareID) & " Boundary Condition is not valid on the outer edges of the model"
                        For Each oneError As String In fluxOuterEdges
                            errorMessages += Chr(13) + Chr(10) + oneError
                        Next
                    End If
                    If fluxInnerEdges.Count > 0 Then
                        If errorMessages.Length > 0 Then
                            errorMessages += Chr(13) + Chr(10) + Chr(13) + Chr(10)
                        End If
                        Dim chemType As GeneralDEF.BC_FLUX_HEAT_CHEM = GetFLUXHEATCHEMAIR_BC_ByKey(GlobalSettings.SoftwareID, bcKey)
                        errorMessages += "The " & chemType.DisplayName(GlobalSettings.SoftwareID) & " Boundary Condition is not valid on the inner edges of the model. A Region with no material assignment can lead to this issue."
                        For Each oneError As String In fluxInnerEdges
                            errorMessages += Chr(13) + Chr(10) + oneError
                        Next
                    End If
                    If bcAppliedToInternalSegments.Count > 0 Then
                        If errorMessages.Length > 0 Then
                            errorMessages += Chr(13) + Chr(10) + Chr(13) + Chr(10)
                        End If
                        Dim chemType As GeneralDEF.BC_FLUX_HEAT_CHEM = GetFLUXHEATCHEMAIR_BC_ByKey(GlobalSettings.SoftwareID, bcKey)
                        errorMessages += "The " & chemType.DisplayName(GlobalSettings.SoftwareID) & " Boundary Condition is not valid on Internal Boundaries"
                        For Each oneError As String In bcAppliedToInternalSegments
                            errorMessages += Chr(13) + Chr(10) + oneError
                        Next
                    End If
                End If

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Builds a readable label for the edge, sidewall or circle that starts at pointKey.
        ''' Features are searched when IsFeature is True and regions otherwise. It returns an empty
        ''' string when nothing matches or a lookup fails.
        ''' </summary>
        Public Function GetSegmentSidewallDescription(pointKey As Integer, type As String, Optional IsFeature As Boolean = False, Optional surfIdx As Integer = -1) As String
            Dim retString As String = ""
            Dim typeStr As String = ""
            Try
                If IsFeature = True Then
                    ' GetFeatureIndexByKey returns -1 when no feature has the key. Indexing the
                    ' list with -1 then throws, the exception is caught, and the result is "".
                    Dim idx As Integer = GetFeatureIndexByKey(pointKey)
                    Dim oneFeature As OneFeature = CType(FeatureInfoList(idx), OneFeature)
                    If oneFeature.Polyline.nVertex > 0 Then
                        Dim polygon As OneRegionPolygon = oneFeature.Polyline
                        ' Every matching vertex overwrites retString, so the last match wins.
                        ' Unlike the open-polyline loop in the check above, this edge wraps with
                        ' Mod.
                        For segIndex As Integer = 0 To polygon.nVertex - 1
                            If polygon.pVertex(segIndex).Key = pointKey Then
                                Dim pt1 As OneRegionPoint = polygon.pVertex(segIndex)
                                Dim pt2 As OneRegionPoint = polygon.pVertex((segIndex + 1) Mod polygon.nVertex)
                                typeStr = "Segment: "
                                ' surfIdx -1 means a plain segment ending at the next vertex. Any
                                ' other value uses pt1's own EndX/EndY as the end point and shows
                                ' the layer as surfIdx + 1, so surfIdx 0 prints "Layer: 1".
                                If surfIdx = -1 Then
                                    ' Math.Round to 3 places is followed by the default
                                    ' number-to-text conversion, so 1.23456 shows as "1.235" and
                                    ' 2.5 as "2.5". The feature number is idx + 1, so the first
                                    ' feature shows as 1.
                                    retString = typeStr & "(" & Math.Round(pt1.X, 3) & ", " & Math.Round(pt1.Y, 3) & ") - (" & Math.Round(pt2.X, 3) & ", " & Math.Round(pt2.Y, 3) & ") on Internal Boundary: " & (idx + 1)
                                Else
                                    retString = typeStr & "(" & Math.Round(pt1.X, 3) & ", " & Math.Round(pt1.Y, 3) & ") - (" & Math.Round(pt1.EndX(), 3) & ", " & Math.Round(pt1.EndY(), 3) & ") on Internal Boundary: " & (idx + 1) & ", Layer: " & (surfIdx + 1)
                                End If
                            End If
                        Next
                    End If
                Else
                    ' The region is found by key rather than passed in. If no region holds the
                    ' key, the -1 index throws, the exception is caught, and "" is returned.
                    Dim sourceRegion As OneRegion = CType(RegionInfoList(GetRegionIndexByKey(pointKey)), OneRegion)
                    If sourceRegion.PolygonList.Count > 0 Then
                        Dim polygon As OneRegionPolygon = CType(sourceRegion.PolygonList(0), OneRegionPolygon)
                        For segIndex As Integer = 0 To polygon.nVertex - 1
                            If polygon.pVertex(segIndex).Key = pointKey Then
                                Dim pt1 As OneRegionPoint = polygon.pVertex(segIndex)
                                If surfIdx = -1 Then
                                    typeStr = "Segment: "
                                    Dim pt2 As OneRegionPoint = polygon.pVertex((segIndex + 1) Mod polygon.nVertex)
                                    retString = typeStr & "(" & Math.Round(pt1.X, 3) & ", " & Math.Round(pt1.Y, 3) & ") - (" & Math.Round(pt2.X, 3) & ", " & Math.Round(pt2.Y, 3) & ") on Region: " & (sourceRegion.RegionName)
                                Else
                                    ' type only chooses the label prefix for layered entries:
                                    ' "Line_Segment" gives "Line Segment: ", and anything else
                                    ' gives "Sidewall: ".
                                    If type = "Line_Segment" Then
                                        typeStr = "Line Segment: "
                                    Else
                                        typeStr = "Sidewall: "
                                    End If
                                    retString = typeStr & "(" & Math.Round(pt1.X, 3) & ", " & Math.Round(pt1.Y, 3) & ") - (" & Math.Round(pt1.EndX(), 3) & ", " & Math.Round(pt1.EndY(), 3) & ") on Region: " & (sourceRegion.RegionName) & ", Layer: " & (surfIdx + 1)
                                End If
                            End If
                        Next
                    ElseIf sourceRegion.CircleList.Count > 0 Then
                        Dim circle As OneRegionCircle = CType(sourceRegion.CircleList(0), OneRegionCircle)
                        If circle.point0.Key = pointKey Then
                            If surfIdx = -1 Then
                                typeStr = "Segment: "
                            Else
                                typeStr = "Sidewall: "
                            End If
                            ' The circle is described by its centre and radius, with the length
                            ' units for the current unit settings appended directly after the
                            ' radius.
                            retString = typeStr & "(" & Math.Round(circle.point0.X, 3) & ", " & Math.Round(circle.point0.Y, 3) & ") " & "Radius: " & Math.Round(circle.radius, 3) & GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, GlobalModelSettings.UnitType, GlobalModelSettings.UnitS.time, "Length", "") & " on Region: " & sourceRegion.RegionName & ", Layer: " & (surfIdx + 1)
                        End If
                    End If
                End If
                ' retString is still "" here if no vertex or circle matched.
                Return retString
            Catch ex As Exception

            End Try

            Return retString
        End Function

        'Index is zero based 
        Public Function GetRegionIndexByKey(key As Integer) As Integer
            For idx As Integer = 0 To RegionInfoList.Count - 1
                Dim oneRegion As OneRegion = CType(RegionInfoList(idx), OneRegion)
                If oneRegion.PolygonList.Count > 0 Then
                    Dim polygon As OneRegionPolygon = CType(oneRegion.PolygonList(0), OneRegionPolygon)
                    For segIndex As Integer = 0 To polygon.nVertex - 1
                        If polygon.pVertex(segIndex).Key = key Then
                            Return idx
                        End If
                    Next
                ElseIf oneRegion.CircleList.Count > 0 Then
                    Dim circle As OneRegionCircle = CType(oneRegion.CircleList(0), OneRegionCircle)
                    If circle.point0.Key = key Then
                        Return idx
                    End If
                End If
            Next
            ' -1 means no region holds the key. Callers that index with this value without
            ' checking will throw.
            Return -1
        End Function

        ''' <summary>
        ''' Returns the zero-based index of the first feature whose polyline has a vertex with this
        ''' key, or -1 when none does. Every vertex is checked, including the last.
        ''' </summary>
        Public Function GetFeatureIndexByKey(key As Integer) As Integer
            For idx As Integer = 0 To FeatureInfoList.Count - 1
                Dim oneFeature As OneFeature = CType(FeatureInfoList(idx), OneFeature)
                Dim polygon As OneRegionPolygon = oneFeature.Polyline
                For segIndex As Integer = 0 To polygon.nVertex - 1
                    If polygon.pVertex(segIndex).Key = key Then
                        Return idx
                    End If
                Next
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Any boundary-condition ID list that contains one of pointsToAdd also gains
        ''' existingSegmentID, appended at the end. The ID is added once per list, however many of
        ''' the given IDs were found in it.
        ''' </summary>
        Public Sub AddPointsToMatchExistingPoint(existingSegmentID As Integer, pointsToAdd As IEnumerable(Of Integer))

            ' Handles a single list of IDs. A Nothing list is skipped through the ?. operators.
            ' After the first add the Contains test is true, so the loop adds at most one entry.
            Dim updateList = Sub(list1 As List(Of Integer))
                                 Dim foundPoints = list1?.Where(Function(a) pointsToAdd.Contains(a)).ToList()
                                 If foundPoints?.Any Then
                                     For Each foundPnt In foundPoints
                                         If Not list1.Contains(existingSegmentID) Then
                                             list1.Add(existingSegmentID)
                                         End If
                                     Next
                                 End If
                             End Sub

            ' Handles paired lists where entry i of list1 belongs with entry i of list2. Adding
            ' existingSegmentID to list1 together with 0 to list2 keeps both lists the same
            ' length. For example, IDs {5, 8} with layers {1, 2} and pointsToAdd {8} become {5, 8,
            ' 12} and {1, 2, 0} for existingSegmentID 12.
            Dim updateList2 = Sub(list1 As List(Of Integer), list2 As List(Of Integer))
                                  Dim foundPoints = list1.Where(Function(a) pointsToAdd.Contains(a)).ToList()
                                  If foundPoints?.Any Then
                                      For Each foundPnt In foundPoints
                                          If list1.Contains(foundPnt) AndAlso Not list1.Contains(existingSegmentID) Then
                                              list1.Add(existingSegmentID)
                                              list2.Add(0)
                                          End If
                                      Next
                                  End If
                              End Sub

            ' Each module's collection is updated only when that module is enabled and its
            ' collection exists. Flux-style modules have a plain segment list plus paired sidewall
            ' lists.
            If Me.HasSVFlux AndAlso SVFLUX_BCs IsNot Nothing Then
                For Each fluxBC As GeneralDEF.BC_FLUX_HEAT_CHEM In SVFLUX_BCs
                    updateList(fluxBC.AppliedSegmentIDs)
                    updateList2(fluxBC.AppliedSidewallSegmentIDs, fluxBC.AppliedSidewallLayerIDs)
                Next
            End If
            If Me.HasSVChemAqueousSolute AndAlso SVCHEM_BCs IsNot Nothing Then
                For Each chemBC As GeneralDEF.BC_FLUX_HEAT_CHEM In SVCHEM_BCs
                    updateList(chemBC.AppliedSegmentIDs)
                    updateList2(chemBC.AppliedSidewallSegmentIDs, chemBC.AppliedSidewallLayerIDs)
                Next
            End If
            If Me.HasSVChemGaseousSolute AndAlso SVGasDiffusion_BCs IsNot Nothing Then
                For Each chemBC As GeneralDEF.BC_FLUX_HEAT_CHEM In SVGasDiffusion_BCs
                    updateList(chemBC.AppliedSegmentIDs)
                    updateList2(chemBC.AppliedSidewallSegmentIDs, chemBC.AppliedSidewallLayerIDs)
                Next
            End If
            If Me.HasSVHeat AndAlso SVHEAT_BCs IsNot Nothing Then
                For Each heatBC As GeneralDEF.BC_FLUX_HEAT_CHEM In SVHEAT_BCs
                    updateList(heatBC.AppliedSegmentIDs)
                    updateList2(heatBC.AppliedSidewallSegmentIDs, heatBC.AppliedSidewallLayerIDs)
                Next
            End If
            If Me.HasSVAirFlow AndAlso SVAIR_BCs IsNot Nothing Then
                For Each airBC As GeneralDEF.BC_FLUX_HEAT_CHEM In SVAIR_BCs
                    updateList(airBC.AppliedSegmentIDs)
                    updateList2(airBC.AppliedSidewallSegmentIDs, airBC.AppliedSidewallLayerIDs)
                Next
            End If

            ' Solid and seismic conditions keep three paired lists each: points with surfaces,
            ' segments with surfaces, and sidewalls with layers. The same copy is applied to each
            ' pair.
            If Me.HasSVSolid AndAlso SVSOLID_BCs IsNot Nothing Then
                For Each solidBC As GeneralDEF.BC_SOLID In SVSOLID_BCs
                    updateList2(solidBC.AppliedPointPointIDs, solidBC.AppliedPointSurfaceIDs)
                    updateList2(solidBC.AppliedSegmentSegmentIDs, solidBC.AppliedSegmentSurfaceIDs)
                    updateList2(solidBC.AppliedSidewallSegmentIDs, solidBC.AppliedSidewallLayerIDs)
                Next
            End If

            If Me.HasSVSeismic AndAlso SVSEISMIC_BCs IsNot Nothing Then
                For Each seismicBC As GeneralDEF.BC_SEISMIC In SVSEISMIC_BCs
                    updateList2(seismicBC.AppliedPointPointIDs, seismicBC.AppliedPointSurfaceIDs)
                    updateList2(seismicBC.AppliedSegmentSegmentIDs, seismicBC.AppliedSegmentSurfaceIDs)
                    updateList2(seismicBC.AppliedSidewallSegmentIDs, seismicBC.AppliedSidewallLayerIDs)
                Next
            End If

        End Sub

    End Class

End Namespace
