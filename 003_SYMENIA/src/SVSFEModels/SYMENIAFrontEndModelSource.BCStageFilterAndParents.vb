' Matches boundary conditions against one vertex, segment or sidewall, and merges legacy per-point
' flux conditions into a list of modern conditions. BCStageFilter holds one lookup's key, surface
' index, kind flags, stage list and a set of delegate fields. Its dispatch methods pick a delegate
' by system dimension and kind, and its per-reference methods pair a reference check with the
' stage delegate. The private functions walk region polygons and internal polylines to find the
' earlier vertex a continuing point inherits from. ConvertFluxHeatChemBC uses that walk, then
' ConvertQueuedFluxHeatChemBC to attach the point to a matching modern condition or to create one.
Imports System.Math
Imports System.Xml.Serialization
Imports SYMENIA.Base
Imports SYMENIA.FEModels.MeshConst
Imports SYMENIA.GeomModels
Imports System.Runtime.CompilerServices
Imports SYMENIA.SVSFEModels
Imports SYMENIA.stomps.meshConverter
Imports SYMENIA.stomps
Imports SYMENIA.Utility.GlobalUtility

Namespace SVSFEModels


    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

        Partial Friend NotInheritable Class BCStageFilter
            ''' <summary>
            ''' Stage list of the lookup; when Nothing, the flux and solid stage checks in this
            ''' class pass without calling compareStages.
            ''' </summary>
            Public stageList As List(Of Boolean)
            ''' <summary>
            ''' Compares the lookup's stage list with a condition's stage list; FluxStageMatches
            ''' passes True as the third argument and SolidStageMatches passes False.
            ''' </summary>
            Public compareStages As Func(Of List(Of Boolean), List(Of Boolean), Boolean, Boolean)
            ''' <summary>
            ''' Key of the vertex or segment being matched, searched for in each condition's
            ''' reference lists; the 3D lookups pair it with surfaceIndex.
            ''' </summary>
            Public key As Integer
            ''' <summary>
            ''' The methods below call these delegate fields rather than each other, so every
            ''' delegate a call path reaches must be assigned first, or invoking it throws
            ''' NullReferenceException.
            ''' </summary>
            Public fluxStageFilter As Func(Of GeneralDEF.BC_FLUX_HEAT_CHEM, Boolean)
            Public surfaceIndex As Integer
            ''' <summary>
            ''' When set, FluxMatches rejects any condition whose BCType is 1 before any other check
            ''' runs.
            ''' </summary>
            Public skipTypeOne As Boolean
            Public fluxSegmentFilter As Func(Of GeneralDEF.BC_FLUX_HEAT_CHEM, Boolean)
            Public fluxSidewallFilter As Func(Of GeneralDEF.BC_FLUX_HEAT_CHEM, Boolean)
            ''' <summary>
            ''' isSegment takes priority over isLine in every branch below; with neither set, the
            ''' lookup is treated as a point.
            ''' </summary>
            Public isSegment As Boolean
            Public isLine As Boolean
            ''' <summary>
            ''' The solid and seismic delegate sets mirror each other: one stage check, 2D segment
            ''' and point lookups, and 3D segment, line and point lookups, chosen by SolidMatches
            ''' and SeismicMatches.
            ''' </summary>
            Public solidStageFilter As Func(Of GeneralDEF.BC_SOLID, Boolean)
            Public solidSegmentFilter2D As Func(Of GeneralDEF.BC_SOLID, Boolean)
            Public solidPointFilter2D As Func(Of GeneralDEF.BC_SOLID, Boolean)
            Public solidSegmentFilter3D As Func(Of GeneralDEF.BC_SOLID, Boolean)
            Public solidLineFilter3D As Func(Of GeneralDEF.BC_SOLID, Boolean)
            Public solidPointFilter3D As Func(Of GeneralDEF.BC_SOLID, Boolean)
            Public seismicStageFilter As Func(Of GeneralDEF.BC_SEISMIC, Boolean)
            Public seismicSegmentFilter2D As Func(Of GeneralDEF.BC_SEISMIC, Boolean)
            Public seismicPointFilter2D As Func(Of GeneralDEF.BC_SEISMIC, Boolean)
            Public seismicSegmentFilter3D As Func(Of GeneralDEF.BC_SEISMIC, Boolean)
            Public seismicLineFilter3D As Func(Of GeneralDEF.BC_SEISMIC, Boolean)
            Public seismicPointFilter3D As Func(Of GeneralDEF.BC_SEISMIC, Boolean)
            ''' <summary>
            ''' Supplies SystemType, which decides between the 2D and 3D delegates and the label
            ''' format.
            ''' </summary>
            Public owner As SYMENIAFrontEndModelSource

            ''' <summary>
            ''' Passes unless the lookup has a stage list and the condition has staging switched on
            ''' with its own stage list; only then does compareStages decide.
            ''' </summary>
            Friend Function FluxStageMatches(bc As GeneralDEF.BC_FLUX_HEAT_CHEM) As Boolean
                If stageList IsNot Nothing AndAlso bc.blnStage_CBC AndAlso bc.StageValueList_CBC IsNot Nothing Then
                    Return compareStages(stageList, bc.StageValueList_CBC, True)
                End If
                Return True
            End Function

            Friend Function FluxSegmentMatches(bc As GeneralDEF.BC_FLUX_HEAT_CHEM) As Boolean
                ' AndAlso short-circuits, so the stage delegate runs only for conditions that
                ' reference this segment key.
                Return bc.ContainsReferenceSegment(key) AndAlso fluxStageFilter(bc)
            End Function

            Friend Function FluxSidewallMatches(bc As GeneralDEF.BC_FLUX_HEAT_CHEM) As Boolean
                Return bc.ContainsReferenceSidewall(surfaceIndex, key) AndAlso fluxStageFilter(bc)
            End Function

            ''' <summary>
            ''' Every system type other than 3D, including both 1D types, takes the segment path;
            ''' only 3D matches sidewalls on surfaceIndex.
            ''' </summary>
            Friend Function FluxMatches(bc As GeneralDEF.BC_FLUX_HEAT_CHEM) As Boolean
                If skipTypeOne AndAlso bc.BCType = 1 Then
                    Return False
                ElseIf owner.SystemType <> SYSTEM_TYPE.THREE_DIMMENSION Then
                    Return fluxSegmentFilter(bc)
                Else
                    Return fluxSidewallFilter(bc)
                End If
            End Function

            ''' <summary>
            ''' Chooses segment, line or point staging by the kind flags. When that staging is on
            ''' and stageList exists, it passes if any present X, Y or Z free list matches, and
            ''' fails if none does or all are Nothing. Example: isSegment set, blnStageSegment on,
            ''' Free_Segment_X Nothing and Free_Segment_Y matching gives True at the Y check. With
            ''' staging off or stageList Nothing, it passes.
            ''' </summary>
            Friend Function SolidStageMatches(bc As GeneralDEF.BC_SOLID) As Boolean
                If isSegment Then
                    If stageList IsNot Nothing AndAlso bc.blnStageSegment Then
                        If bc.Free_Segment_X IsNot Nothing AndAlso compareStages(stageList, bc.Free_Segment_X, False) Then Return True
                        If bc.Free_Segment_Y IsNot Nothing AndAlso compareStages(stageList, bc.Free_Segment_Y, False) Then Return True
                        If bc.Free_Segment_Z IsNot Nothing AndAlso compareStages(stageList, bc.Free_Segment_Z, False) Then Return True
                        Return False
                    End If
                ElseIf isLine Then
                    If stageList IsNot Nothing AndAlso bc.blnStageLine Then
                        If bc.Free_Line_X IsNot Nothing AndAlso compareStages(stageList, bc.Free_Line_X, False) Then Return True
                        If bc.Free_Line_Y IsNot Nothing AndAlso compareStages(stageList, bc.Free_Line_Y, False) Then Return True
                        If bc.Free_Line_Z IsNot Nothing AndAlso compareStages(stageList, bc.Free_Line_Z, False) Then Return True
                        Return False
                    End If
                Else
                    If stageList IsNot Nothing AndAlso bc.blnStagePoint Then
                        If bc.Free_Point_X IsNot Nothing AndAlso compareStages(stageList, bc.Free_Point_X, False) Then Return True
                        If bc.Free_Point_Y IsNot Nothing AndAlso compareStages(stageList, bc.Free_Point_Y, False) Then Return True
                        If bc.Free_Point_Z IsNot Nothing AndAlso compareStages(stageList, bc.Free_Point_Z, False) Then Return True
                        Return False
                    End If
                End If
                Return True
            End Function

            ''' <summary>
            ''' The 2D lookups ignore surfaceIndex; the 3D lookups below locate the reference by
            ''' both surfaceIndex and key.
            ''' </summary>
            Friend Function SolidSegment2DMatches(bc As GeneralDEF.BC_SOLID) As Boolean
                Return bc.ContainsReferenceSegment2D(key) AndAlso solidStageFilter(bc)
            End Function

            Friend Function SolidPoint2DMatches(bc As GeneralDEF.BC_SOLID) As Boolean
                Return bc.ContainsReferencePoint2D(key) AndAlso solidStageFilter(bc)
            End Function

            Friend Function SolidSidewallMatches(bc As GeneralDEF.BC_SOLID) As Boolean
                Return bc.ContainsReferenceSidewall(surfaceIndex, key) AndAlso solidStageFilter(bc)
            End Function

            Friend Function SolidSegment3DMatches(bc As GeneralDEF.BC_SOLID) As Boolean
                Return bc.ContainsReferenceSegment3D(surfaceIndex, key) AndAlso solidStageFilter(bc)
            End Function

            Friend Function SolidPoint3DMatches(bc As GeneralDEF.BC_SOLID) As Boolean
                Return bc.ContainsReferencePoint3D(surfaceIndex, key) AndAlso solidStageFilter(bc)
            End Function

            ''' <summary>
            ''' In 2D only segment and point delegates exist, so a line lookup (isLine without
            ''' isSegment) falls to solidPointFilter2D. In 3D each of the three kinds has its own
            ''' delegate.
            ''' </summary>
            Friend Function SolidMatches(bc As GeneralDEF.BC_SOLID) As Boolean
                If owner.SystemType <> SYSTEM_TYPE.THREE_DIMMENSION Then
                    If isSegment Then
                        Return solidSegmentFilter2D(bc)
                    End If
                    Return solidPointFilter2D(bc)
                End If
                If isSegment Then
                    Return solidSegmentFilter3D(bc)
                ElseIf isLine Then
                    Return solidLineFilter3D(bc)
                Else
                    Return solidPointFilter3D(bc)
                End If
            End Function

            Friend Function SeismicSegment2DMatches(bc As GeneralDEF.BC_SEISMIC) As Boolean
                Return bc.ContainsReferenceSegment2D(key) AndAlso seismicStageFilter(bc)
            End Function

            Friend Function SeismicPoint2DMatches(bc As GeneralDEF.BC_SEISMIC) As Boolean
                Return bc.ContainsReferencePoint2D(key) AndAlso seismicStageFilter(bc)
            End Function

            Friend Function SeismicSidewallMatches(bc As GeneralDEF.BC_SEISMIC) As Boolean
                Return bc.ContainsReferenceSidewall(surfaceIndex, key) AndAlso seismicStageFilter(bc)
            End Function

            Friend Function SeismicSegment3DMatches(bc As GeneralDEF.BC_SEISMIC) As Boolean
                Return bc.ContainsReferenceSegment3D(surfaceIndex, key) AndAlso seismicStageFilter(bc)
            End Function

            Friend Function SeismicPoint3DMatches(bc As GeneralDEF.BC_SEISMIC) As Boolean
                Return bc.ContainsReferencePoint3D(surfaceIndex, key) AndAlso seismicStageFilter(bc)
            End Function

            ''' <summary>
            ''' Same dispatch as SolidMatches, over the seismic delegates.
            ''' </summary>
            Friend Function SeismicMatches(bc As GeneralDEF.BC_SEISMIC) As Boolean
                If owner.SystemType <> SYSTEM_TYPE.THREE_DIMMENSION Then
                    If isSegment Then
                        Return seismicSegmentFilter2D(bc)
                    End If
                    Return seismicPointFilter2D(bc)
                End If
                If isSegment Then
                    Return seismicSegmentFilter3D(bc)
                ElseIf isLine Then
                    Return seismicLineFilter3D(bc)
                Else
                    Return seismicPointFilter3D(bc)
                End If
            End Function
        End Class

#Region " Boundary Conditions "

        ''' <summary>
        ''' Builds a readable label for a vertex key: region name, then in 3D a layer or surface
        ''' name, then coordinates rounded to three decimals. Only points get the @ marker. Example:
        ''' a 2D point at X = 2.5, Y = 1.23456 in region A gives A @(2.5, 1.235), with the decimal
        ''' separator set by the current culture. A key found in no region gives _42_ for key 42.
        ''' </summary>
        Private Function bcKeyToLabel(key As Integer, surfaceIndex As Integer, isSegment As Boolean, isLine As Boolean) As String
            Dim regionIndex As Integer = 0
            ' regionIndex comes back -1 exactly when the returned point is Nothing, so the name
            ' lookup below never indexes RegionInfoList with -1.
            Dim OneRegionPoint As OneRegionPoint = Get_RegionPoint_Pointer(key, regionIndex)
            ' A negative regionIndex leaves the region name empty.
            Dim RegionName As String = If(regionIndex > -1, CType(RegionInfoList(regionIndex), OneRegion).RegionName, "")
            Dim pointMarker = If(isSegment OrElse isLine, "", "@")
            If OneRegionPoint Is Nothing Then
                Return "_" & key.ToString & "_"
            ElseIf SystemType = SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return RegionName & " " & pointMarker & "(" & Math.Round(OneRegionPoint.Y, 3) & ")"
            ElseIf SystemType = SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return RegionName & " " & pointMarker & "(" & Math.Round(OneRegionPoint.X, 3) & ")"
            ElseIf SystemType = SYSTEM_TYPE.THREE_DIMMENSION Then
                ' In 3D, segments are labelled by layer number counted from 1, so surfaceIndex = 0 shows
                ' "Layer 1". Other kinds use the name of surface surfaceIndex, so it must be a valid index
                ' into SurfaceInfoList.
                Return RegionName & " / " & If(isSegment, "Layer " & (surfaceIndex + 1).ToString, SurfaceInfoList(surfaceIndex).CurrentSurfaceName) & " " & pointMarker & "(" & Math.Round(OneRegionPoint.X, 3) & ", " & Math.Round(OneRegionPoint.Y, 3) & ")"
            Else
                Return RegionName & " " & pointMarker & "(" & Math.Round(OneRegionPoint.X, 3) & ", " & Math.Round(OneRegionPoint.Y, 3) & ")"
            End If
        End Function
        ''' <summary>
        ''' The region polygon vertex with this key, and in regionIndex the index of the first region that
        ''' holds it; Nothing and -1 when no region holds it.
        ''' </summary>
        Private Function Get_RegionPoint_Pointer(ByVal key As Integer, ByRef regionIndex As Integer) As OneRegionPoint
            ' The ByRef parameter is the loop counter, so on a hit it already holds the region
            ' index. This scans every polygon of every region, while the parent searches below
            ' look only at each region's first polygon.
            For regionIndex = 0 To RegionInfoList.Count - 1
                For Each oPolygon As OneRegionPolygon In CType(RegionInfoList(regionIndex), OneRegion).PolygonList
                    For k As Integer = 0 To oPolygon.nVertex - 1
                        If oPolygon.pVertex(k).Key = key Then Return oPolygon.pVertex(k)
                    Next
                Next
            Next
            ' After a full loop the counter equals RegionInfoList.Count, so it is reset to -1 to
            ' signal no match.
            regionIndex = -1
            Return Nothing
        End Function
        ''' <summary>
        ''' The group inherit check of a point without a condition: no boundary-condition group in this
        ''' model source hands its condition on to member points, so the check never passes.
        ''' </summary>
        Private Function Get_group_inherit_check(ByVal surfaceIndex As Integer, ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal key As Integer) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Finds the condition a continuing point inherits. It locates bcKey in each region's first
        ''' polygon, or failing that in each internal boundary polyline, then walks back along that
        ''' vertex list while the condition is a continue. Returns True with the key and condition
        ''' of the vertex where the walk stops, if that vertex is not a continue and has a
        ''' condition. Otherwise returns False and leaves parentKey and parentBC untouched.
        ''' </summary>
        Private Function GetBC_Parent(ByVal legacyPointBCs As SYMENIA.Model.BoundaryConditionSetList, ByVal bcKey As Integer, ByVal surfaceIndex As Integer, ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByRef parentKey As Integer, ByRef parentBC As GeneralDEF.BC_FLUX_HEAT_CHEM) As Boolean

            Dim oRegion As OneRegion
            Dim oPolygon As OneRegionPolygon
            Dim i As Integer
            Dim k As Integer
            Dim pointIndex As Integer
            Dim pointBC As SYMENIA.Model.BoundaryConditionSet
            Dim pointOneBC As GeneralDEF.BC_FLUX_HEAT_CHEM
            Dim oFeature As OneFeature

            'region feature polygon
            For i = 0 To RegionInfoList.Count - 1
                oRegion = CType(RegionInfoList(i), OneRegion)
                If oRegion.PolygonList.Count > 0 Then
                    oPolygon = CType(oRegion.PolygonList(0), OneRegionPolygon)
                    For k = 0 To oPolygon.nVertex - 1
                        If oPolygon.pVertex(k).Key = bcKey Then
                            pointIndex = k
                            pointBC = legacyPointBCs.ItemByKey(bcKey)
                            ' surfaceIndex -1 reads condition slot 0, here and in every lookup
                            ' below.
                            pointOneBC = pointBC.BoundaryConditions(If(surfaceIndex = -1, 0, surfaceIndex))
                            'check every point before and select the one contains BC
                            While pointOneBC.Is_ContinueBC(softwareID) AndAlso pointIndex > 0
                                pointIndex -= 1
                                pointBC = legacyPointBCs.ItemByKey(oPolygon.pVertex(pointIndex).Key)
                                pointOneBC = pointBC.BoundaryConditions(If(surfaceIndex = -1, 0, surfaceIndex))
                            End While
                            ' A walk that ended at index 0 still on a continue, or on a vertex
                            ' with no condition, yields no parent.
                            If pointOneBC.Is_ContinueBC(softwareID) = False Then
                                If (pointOneBC.Is_NoBC(softwareID) = False) OrElse Get_group_inherit_check(surfaceIndex, softwareID, pointBC.Key) = True Then
                                    parentKey = pointBC.Key
                                    parentBC = pointOneBC
                                    Return True
                                End If
                            End If
                            Return False
                        End If
                    Next
                End If
            Next
            'polylines
            Dim InternalPolylines As ArrayList = GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine)

            'check internal polylines
            For i = 0 To InternalPolylines.Count - 1
                oFeature = CType(InternalPolylines(i), OneFeature)
                For k = 0 To oFeature.Polyline.nVertex - 1
                    If oFeature.Polyline.pVertex(k).Key = bcKey Then
                        pointIndex = k
                        pointBC = legacyPointBCs.ItemByKey(bcKey)
                        pointOneBC = pointBC.BoundaryConditions(If(surfaceIndex = -1, 0, surfaceIndex))
                        'check every point before and select the one contains BC
                        While pointOneBC.Is_ContinueBC(softwareID) AndAlso pointIndex > 0
                            pointIndex -= 1
                            pointBC = legacyPointBCs.ItemByKey(oFeature.Polyline.pVertex(pointIndex).Key)
                            pointOneBC = pointBC.BoundaryConditions(If(surfaceIndex = -1, 0, surfaceIndex))
                        End While
                        If pointOneBC.Is_ContinueBC(softwareID) = False Then
                            If (pointOneBC.Is_NoBC(softwareID) = False) OrElse Get_group_inherit_check(surfaceIndex, softwareID, pointBC.Key) = True Then
                                parentKey = pointBC.Key
                                parentBC = pointOneBC
                                Return True
                            End If
                        End If
                        Return False
                    End If
                Next
            Next
            Return False
        End Function
        ''' <summary>
        ''' Solid counterpart of GetBC_Parent, searching only the first polygon of each region.
        ''' Continue and default are judged over all directions for the kind given by isSegment and
        ''' isLine, through AreAllContinue and AreAllDefaults.
        ''' </summary>
        Private Function GetBC_SolidProsity_Parent(ByVal legacyPointBCs As SYMENIA.Model.SolidBoundaryConditionSetList, ByVal bcKey As Integer, isSegment As Boolean, isLine As Boolean, ByVal surfaceIndex As Integer, ByRef parentKey As Integer, ByRef parentBC As GeneralDEF.BC_SOLID) As Boolean
            For i = 0 To RegionInfoList.Count - 1
                Dim oRegion = CType(RegionInfoList(i), OneRegion)
                If oRegion.PolygonList.Count > 0 Then
                    Dim oPolygon = CType(oRegion.PolygonList(0), OneRegionPolygon)
                    For j = 0 To oPolygon.nVertex - 1
                        If oPolygon.pVertex(j).Key = bcKey Then
                            Dim pointIndex = j
                            Dim pointBC = legacyPointBCs.ItemByKey(bcKey)
                            Dim pointOneBC = pointBC.SolidBoundaryConditions(If(surfaceIndex = -1, 0, surfaceIndex))
                            'check every point before and select the one contains BC
                            While pointOneBC.AreAllContinue(SystemType, isSegment, isLine) AndAlso (pointIndex > 0)
                                pointIndex -= 1
                                pointBC = legacyPointBCs.ItemByKey(oPolygon.pVertex(pointIndex).Key)
                                pointOneBC = pointBC.SolidBoundaryConditions(If(surfaceIndex = -1, 0, surfaceIndex))
                            End While
                            ' parentKey is written before the test below, so the caller sees the
                            ' key of the last walked vertex even when the function returns False;
                            ' parentBC is written only on True.
                            parentKey = pointBC.Key
                            Dim foundBC = pointOneBC
                            Dim index = j
                            Dim bcTypeLoop = Sub(tracker As Integer) 'bc type loop
                                                 If Not foundBC.AreAllContinue(SystemType, isSegment, isLine) AndAlso Not foundBC.AreAllDefaults(SystemType, isSegment, isLine) Then
                                                     Return 'found parent
                                                 End If
                                             End Sub
                            bcTypeLoop(0)
                            bcTypeLoop(1)
                            bcTypeLoop(2)
                            ' A parent must be neither all-continue nor all-default. A walk that
                            ' ends at index 0 on a continue, or on a vertex with only defaults,
                            ' gives False.
                            If Not foundBC.AreAllContinue(SystemType, isSegment, isLine) AndAlso Not foundBC.AreAllDefaults(SystemType, isSegment, isLine) Then
                                parentBC = foundBC
                                Return True 'found parent
                            End If
                            Return False 'no parent found
                        End If
                    Next
                End If
            Next
            Return False 'no parent found
        End Function
        ''' <summary>
        ''' Seismic counterpart of the solid search, using the same walk and the same rule that
        ''' parentKey is set even on False. Its default test takes only the system type and
        ''' isSegment.
        ''' </summary>
        Private Function GetBC_Seismic_Parent(ByVal legacyPointBCs As SYMENIA.Model.SeismicBoundaryConditionSetList, ByVal bcKey As Integer, isSegment As Boolean, isLine As Boolean, ByVal surfaceIndex As Integer, ByRef parentKey As Integer, ByRef parentBC As GeneralDEF.BC_SEISMIC) As Boolean
            For i = 0 To RegionInfoList.Count - 1
                Dim oRegion = CType(RegionInfoList(i), OneRegion)
                If oRegion.PolygonList.Count > 0 Then
                    Dim oPolygon = CType(oRegion.PolygonList(0), OneRegionPolygon)
                    For j = 0 To oPolygon.nVertex - 1
                        If oPolygon.pVertex(j).Key = bcKey Then
                            Dim pointIndex = j
                            Dim pointBC = legacyPointBCs.ItemByKey(bcKey)
                            Dim pointOneBC = pointBC.SeismicBoundaryConditions(If(surfaceIndex = -1, 0, surfaceIndex))
                            'check every point before and select the one contains BC
                            While pointOneBC.AreAllContinue(SystemType, isSegment, isLine) AndAlso (pointIndex > 0)
                                pointIndex -= 1
                                pointBC = legacyPointBCs.ItemByKey(oPolygon.pVertex(pointIndex).Key)
                                pointOneBC = pointBC.SeismicBoundaryConditions(If(surfaceIndex = -1, 0, surfaceIndex))
                            End While
                            parentKey = pointBC.Key
                            Dim foundBC = pointOneBC
                            Dim index = j
                            Dim bcTypeLoop = Sub(tracker As Integer)
                                                 If Not foundBC.AreAllContinue(SystemType, isSegment, isLine) AndAlso Not foundBC.AreAllDefaults(SystemType, isSegment) Then
                                                     Return 'found parent
                                                 End If
                                             End Sub
                            bcTypeLoop(0)
                            bcTypeLoop(1)
                            bcTypeLoop(2)
                            If Not foundBC.AreAllContinue(SystemType, isSegment, isLine) AndAlso Not foundBC.AreAllDefaults(SystemType, isSegment) Then
                                parentBC = foundBC
                                Return True 'found parent
                            End If
                            Return False 'no parent found
                        End If
                    Next
                End If
            Next
            Return False 'no parent found
        End Function
        ''' <summary>
        ''' Merges one segment into the modern condition list. If a modern condition already
        ''' references the parent key (a segment outside 3D, a sidewall on surfaceIndex in 3D), the
        ''' segment is added to the first such condition. Otherwise a copy of bc referencing both
        ''' segment and parent is added. Example: parent 5 and segment 7 with no match create a
        ''' condition on 7 and 5; a later call with parent 5 and segment 8 adds 8 to that condition.
        ''' </summary>
        Private Sub ConvertQueuedFluxHeatChemBC(ByVal bc As GeneralDEF.BC_FLUX_HEAT_CHEM, segmentParentKey As Integer, segmentKey As Integer, surfaceIndex As Integer, ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal modernBCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))

            ' The query is deferred; Count and the index below each enumerate it over modernBCs as
            ' it stands at that moment.
            Dim linkedBC = modernBCs.Where(Function(x As GeneralDEF.BC_FLUX_HEAT_CHEM)
                                               Return (SystemType <> SYSTEM_TYPE.THREE_DIMMENSION AndAlso x.ContainsReferenceSegment(segmentParentKey)) OrElse (SystemType = SYSTEM_TYPE.THREE_DIMMENSION AndAlso x.ContainsReferenceSidewall(surfaceIndex, segmentParentKey))
                                           End Function)
            If linkedBC.Count > 0 Then
                ' When the segment is its own parent, the matched condition already references it,
                ' so nothing is added.
                If segmentParentKey <> segmentKey Then
                    If SystemType <> SYSTEM_TYPE.THREE_DIMMENSION Then
                        linkedBC(0).AddReferenceSegment(segmentKey)
                    Else
                        linkedBC(0).AddReferenceSidewall(surfaceIndex, segmentKey)
                    End If
                End If
            Else
                ' The copy, not bc, receives the fresh key from GetUniqueIndexID, the title and
                ' the references.
                Dim mbc As GeneralDEF.BC_FLUX_HEAT_CHEM = bc.Clone
                mbc.Key = GetUniqueIndexID()
                ' The title labels the parent as a segment (isSegment True, isLine False), so in
                ' 3D it reads Layer n, where n = surfaceIndex + 1.
                mbc.Title = mbc.DisplayName(softwareID) & " / " & bcKeyToLabel(segmentParentKey, surfaceIndex, True, False)
                If SystemType <> SYSTEM_TYPE.THREE_DIMMENSION Then
                    mbc.AddReferenceSegment(segmentKey)
                    If segmentParentKey <> segmentKey Then
                        mbc.AddReferenceSegment(segmentParentKey)
                    End If
                Else
                    mbc.AddReferenceSidewall(surfaceIndex, segmentKey)
                    If segmentParentKey <> segmentKey Then
                        mbc.AddReferenceSidewall(surfaceIndex, segmentParentKey)
                    End If
                End If
                modernBCs.Add(mbc)
            End If

        End Sub
        ''' <summary>
        ''' Converts one legacy point condition for surface surfaceIndex (-1 meaning slot 0). A
        ''' continuing point joins the modern condition of its parent found by GetBC_Parent. A point
        ''' with its own condition starts, or finds, a modern condition keyed by itself.
        ''' </summary>
        Private Sub ConvertFluxHeatChemBC(ByVal legacyPointBCs As SYMENIA.Model.BoundaryConditionSetList, ByVal pointBC As SYMENIA.Model.BoundaryConditionSet, ByVal surfaceIndex As Integer, ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal modernBCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))
            Dim pointOneBC = pointBC.BoundaryConditions(If(surfaceIndex = -1, 0, surfaceIndex))
            If pointOneBC.Is_ContinueBC(softwareID) Then
                Dim parentKey As Integer = -1
                ' pointOneBC is passed ByRef and replaced by the parent's condition when a parent
                ' is found, so the test below checks the parent rather than this point.
                If GetBC_Parent(legacyPointBCs, pointBC.Key, surfaceIndex, softwareID, parentKey, pointOneBC) Then
                    If Not pointOneBC.Is_ContinueBC(softwareID) AndAlso (Not pointOneBC.Is_NoBC(softwareID) OrElse Get_group_inherit_check(surfaceIndex, softwareID, parentKey)) Then
                        ConvertQueuedFluxHeatChemBC(pointOneBC, parentKey, pointBC.Key, surfaceIndex, softwareID, modernBCs)
                    End If
                End If
            Else
                If Not pointOneBC.Is_NoBC(softwareID) OrElse Get_group_inherit_check(surfaceIndex, softwareID, pointBC.Key) Then
                    Dim pointExistsInRegionPolygon As Boolean = False
                    ' In the 1D system types, only points in the first half of a region's first
                    ' polygon qualify. k runs to nVertex \ 2 - 1, for example 0 to 2 for 6
                    ' vertices and 0 to 1 for 5. In all other system types every such point
                    ' qualifies.
                    If SystemType = SYSTEM_TYPE.ONE_DIMENSION_H OrElse SystemType = SYSTEM_TYPE.ONE_DIMENSION_V Then
                        For i = 0 To RegionInfoList.Count - 1
                            Dim oRegion = CType(RegionInfoList(i), OneRegion)
                            If oRegion.PolygonList.Count > 0 Then
                                Dim oPolygon = CType(oRegion.PolygonList(0), OneRegionPolygon)
                                For k = 0 To oPolygon.nVertex \ 2 - 1
                                    If oPolygon.pVertex(k).Key = pointBC.Key Then
                                        pointExistsInRegionPolygon = True
                                        Exit For
                                    End If
                                Next
                            End If
                            ' The Exit For above leaves only the vertex loop, so the region loop
                            ' is left here.
                            If pointExistsInRegionPolygon Then Exit For
                        Next
                    Else
                        pointExistsInRegionPolygon = True
                    End If
                    If pointExistsInRegionPolygon Then
                        ' The point is passed as its own parent, so the queued call either creates
                        ' a condition on it or finds one already referencing it and adds nothing.
                        ConvertQueuedFluxHeatChemBC(pointOneBC, pointBC.Key, pointBC.Key, surfaceIndex, softwareID, modernBCs)
                    End If
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
