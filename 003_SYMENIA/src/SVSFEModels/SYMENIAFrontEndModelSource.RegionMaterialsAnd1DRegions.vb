' Keeps material references consistent when a material is removed, checks that the model's regions
' and layers have soil assignments before use, and finds the extreme regions and points of a
' one-dimensional model. Every method walks RegionInfoList, casting each item to OneRegion, and
' the checks look up soils through SoilByKey. The rules a check applies depend on SystemType, the
' current solver and the software ID. The number of layers is taken as one less than the number of
' surfaces in SurfaceInfoList. The check methods report failure in a MessageBox and return a
' Boolean.
Imports System.Xml.Serialization
Imports SYMENIA.Utility
Imports SYMENIA.Prinotec2DXML
Imports SYMENIA.SVSFEModels.EvneRa.S3D.Model
Imports SYMENIA.SVSFEModels.Materials
Imports Newtonsoft.Json

Namespace SVSFEModels
    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

        ' Public Property ProjectID As String
        ' Public Property ModelID As String
        ' Public Property slpSlope3D As Slope3D

        ''' <summary>
        ''' The list is an untyped ArrayList. XmlArrayItem names OneRegion so XmlSerializer can read
        ''' and write its items, and every method here casts the items to OneRegion.
        ''' </summary>
        ' <XmlArray("Regions")>
        ' <XmlArrayItem("Region", GetType(OneRegion))>
        ' Public RegionInfoList As ArrayList

#Region "There are two public data lists that define many features that extend beyond the boundary of any single region."
        ' <XmlArray("Surfaces")>
        ' <XmlArrayItem("Surface", GetType(OneSurface))>
        ' Public SurfaceInfoList As List(Of OneSurface)

        ' <XmlArray("Soils")>
        ' <XmlArrayItem("Soil", GetType(OneSoil))>
        ' Public SoilInfoList As List(Of OneSoil)
#End Region

#Region "These commnad sets are used in many forms to define the aspects of the common model configuration."

#End Region

        ''' <summary>
        ''' Clears every reference to a removed material by setting it to -1, the value this code
        ''' uses for no material. The change reaches regions (through OneRegion), specified wedges,
        ''' moving wedges, specified general surfaces and plot settings. Only exact matches change:
        ''' references to higher indices are left as they are, so any renumbering must be done
        ''' elsewhere.
        ''' </summary>
        Public Sub RemoveMaterialIndexReference(materialIndex As Integer)
            For i As Integer = 0 To RegionInfoList.Count - 1
                ' Each region clears its own references, including any per-layer or per-stage ones
                ' it holds.
                CType(RegionInfoList(i), OneRegion).RemoveMaterialIndexReference(materialIndex)
            Next

            ' The slope checks test for Nothing and an empty list first, so a model with no 3D
            ' slope data skips these loops.
            If slpSlope3D IsNot Nothing AndAlso slpSlope3D.Specified_WedgeList IsNot Nothing AndAlso slpSlope3D.Specified_WedgeList.Count > 0 Then
                For j As Integer = 0 To slpSlope3D.Specified_WedgeList.Count - 1
                    ' The element is read into a local, changed and written back to the list
                    ' below. This keeps the change even if Wedge is a value type, where a change
                    ' to the local alone would be lost.
                    Dim wedge As EvneRa.Common.Slope_DEF.Wedge = slpSlope3D.Specified_WedgeList(j)
                    If wedge.Discontinuity_Soil_Index = materialIndex Then
                        wedge.Discontinuity_Soil_Index = -1
                    End If
                    slpSlope3D.Specified_WedgeList(j) = wedge
                Next
            End If

            If slpSlope3D IsNot Nothing AndAlso slpSlope3D.Moving_WedgeList IsNot Nothing AndAlso slpSlope3D.Moving_WedgeList.Count > 0 Then
                For j As Integer = 0 To slpSlope3D.Moving_WedgeList.Count - 1
                    ' Moving wedges follow the same read, change and write-back pattern as
                    ' specified wedges.
                    Dim movingWedge As EvneRa.Common.Slope_DEF.Moving_Wedge = slpSlope3D.Moving_WedgeList(j)
                    If movingWedge.Discontinuity_Soil_Index = materialIndex Then
                        movingWedge.Discontinuity_Soil_Index = -1
                    End If
                    slpSlope3D.Moving_WedgeList(j) = movingWedge
                Next
            End If

            If slpSlope3D IsNot Nothing AndAlso slpSlope3D.Specified_GeneralSurfaceList IsNot Nothing AndAlso slpSlope3D.Specified_GeneralSurfaceList.Count > 0 Then
                For j As Integer = 0 To slpSlope3D.Specified_GeneralSurfaceList.Count - 1
                    ' General surfaces are matched on the same Discontinuity_Soil_Index field as
                    ' the wedges.
                    Dim surface As OneSurface = slpSlope3D.Specified_GeneralSurfaceList(j)
                    If surface.Discontinuity_Soil_Index = materialIndex Then
                        surface.Discontinuity_Soil_Index = -1
                    End If
                    slpSlope3D.Specified_GeneralSurfaceList(j) = surface
                Next
            End If

            ' Plot settings refer to a material through SoilIndex, and this block clears matching
            ' ones in the same way.
            If Not IsNothing(OutputSettings.PlotSettingList) AndAlso OutputSettings.PlotSettingList.Count > 0 Then
                Dim plotSetting As GeneralDEF.PLOT_SETTINGS
                For i As Integer = 0 To OutputSettings.PlotSettingList.Count - 1
                    plotSetting = CType(OutputSettings.PlotSettingList(i), GeneralDEF.PLOT_SETTINGS)
                    If plotSetting.SoilIndex = materialIndex Then
                        plotSetting.SoilIndex = -1
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Tests one region for one layer index. In 3D the result is True only if the index lies
        ''' inside RegionLayerSoilIndex, that soil exists, and the region has at least one polygon
        ''' or circle. For example, with two layer entries and intSurfaceIndex 2 the first test
        ''' fails and the method falls through to return False. In 2D the test is inverted: the
        ''' result is False only when the soil is missing and the region has geometry, so a region
        ''' with no shapes passes.
        ''' </summary>
        Public Function Check_OneRegionHasMaterial(aRegion As OneRegion, intSurfaceIndex As Integer) As Boolean
            If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                If aRegion.RegionLayerSoilIndex.Count > intSurfaceIndex Then
                    If SoilByKey(aRegion.RegionLayerSoilIndex(intSurfaceIndex)) IsNot Nothing Then
                        If aRegion.PolygonList.Count > 0 OrElse aRegion.CircleList.Count > 0 Then
                            Return True
                        End If
                    End If
                    Return False
                End If
            Else
                ' A region with no soil but also no polygons or circles is not counted as a
                ' failure.
                If SoilByKey(aRegion.RegionSoilIndex) Is Nothing Then
                    If aRegion.PolygonList.Count > 0 OrElse aRegion.CircleList.Count > 0 Then
                        Return False
                    End If
                End If
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' A 3D model passes if at least one region-layer pair holds a material; a 2D model always
        ''' passes. The search stops at the first match. With the GP solver, a pair counts if its
        ''' layer has soil in any stage. Otherwise the soil must exist and the region must have
        ''' geometry.
        ''' </summary>
        Public Function Check_1RegionLayerCombinationMustHaveAMaterial() As Boolean
            If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Dim region As OneRegion
                For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                    region = CType(RegionInfoList(regionIndex), OneRegion)
                    ' Layers lie between surfaces, so n surfaces give n-1 layers. With 4 surfaces,
                    ' layerIndex runs from 0 to 2.
                    For layerIndex As Integer = 0 To SurfaceInfoList.Count - 2
                        If CurrentSolver() = GlobalSettings.SOLVER.GP Then
                            If region.RegionLayerSoil_Set_InAny_Stage_3D(GlobalModelSettings.TotalStages(), layerIndex) Then
                                Return True
                            End If
                        ElseIf region.RegionLayerSoilIndex.Count > layerIndex AndAlso SoilByKey(region.RegionLayerSoilIndex(layerIndex)) IsNot Nothing Then
                            If region.PolygonList.Count > 0 OrElse region.CircleList.Count > 0 Then
                                Return True
                            End If
                        End If
                    Next
                Next
                ' The message is prefixed with the project and model IDs so the user can tell
                ' which model failed.
                MessageBox.Show(ProjectID & ": " & ModelID & " - " & GlobalSettings.Language.Translate("AtLeast1RegionLayerCombinationMustHaveAMaterial", Nothing, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("CheckRegionsHaveMaterials", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Collects failures in allHaveMaterials and shows a single message at the end, not one per
        ''' region. The FLEXPDE and EVNERA branches in 3D, and the EVNERA branch in 2D, return True
        ''' as soon as one region has a material. That early return skips both the message and the
        ''' remaining regions.
        ''' </summary>
        Public Function Check_ALLRegionsHaveMaterials() As Boolean
            Dim region As OneRegion
            Dim allHaveMaterials As Boolean = True
            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                region = CType(RegionInfoList(regionIndex), OneRegion)
                If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    For layerIndex As Integer = 0 To SurfaceInfoList.Count - 2
                        If CurrentSolver() = GlobalSettings.SOLVER.FLEXPDE OrElse GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
                            If region.RegionLayerSoilIndex.Count > layerIndex AndAlso SoilByKey(region.RegionLayerSoilIndex(layerIndex)) IsNot Nothing AndAlso (region.PolygonList.Count > 0 OrElse region.CircleList.Count > 0) Then
                                Return True
                            End If
                        ElseIf CurrentSolver() = GlobalSettings.SOLVER.GP Then
                            ' For GP, every stage of the model must assign a soil to this region
                            ' and layer.
                            If Not region.RegionLayerSoil_Set_InALL_Stage_3D(GlobalModelSettings.TotalStages(), layerIndex) Then
                                allHaveMaterials = False
                            End If
                        ElseIf region.RegionLayerSoilIndex.Count > layerIndex AndAlso SoilByKey(region.RegionLayerSoilIndex(layerIndex)) Is Nothing Then
                            If region.PolygonList.Count > 0 OrElse region.CircleList.Count > 0 Then
                                allHaveMaterials = False
                            End If
                        End If
                    Next
                Else
                    If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
                        If SoilByKey(region.RegionSoilIndex) IsNot Nothing AndAlso (region.PolygonList.Count > 0 OrElse region.CircleList.Count > 0) Then
                            Return True
                        End If
                    ElseIf CurrentSolver() = GlobalSettings.SOLVER.GP Then
                        ' The 2D GP case applies the same every-stage rule to the region's single
                        ' soil.
                        If Not region.RegionSoil_Set_InALL_Stage_2D(GlobalModelSettings.TotalStages()) Then
                            allHaveMaterials = False
                        End If
                    ElseIf SoilByKey(region.RegionSoilIndex) Is Nothing Then
                        If region.PolygonList.Count > 0 OrElse region.CircleList.Count > 0 Then
                            allHaveMaterials = False
                        End If
                    End If
                End If
            Next
            If Not allHaveMaterials Then
                MessageBox.Show(ProjectID & ": " & ModelID & " - " & GlobalSettings.Language.Translate("AllRegionsMustBeAssignedAMaterial", Nothing, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("CheckRegionsHaveMaterials", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End If
            Return allHaveMaterials
        End Function

        ''' <summary>
        ''' Returns True when some layer has no soil in any region, listing the layers in a message,
        ''' or when there are no regions or no soils. That early return shows no message. A layer
        ''' counts as having soil once any single region supplies one, and the inner loop then
        ''' stops.
        ''' </summary>
        Public Function IsLayerVoid() As Boolean
            Dim region As OneRegion = Nothing
            Dim voidLayers As New List(Of Integer)
            Dim layerHasSoil As Boolean = False
            If IsNothing(RegionInfoList) OrElse RegionInfoList.Count = 0 OrElse IsNothing(SoilInfoList) OrElse SoilInfoList.Count = 0 Then
                Return True
            End If

            For layerIndex As Integer = 0 To SurfaceInfoList.Count - 2
                layerHasSoil = False
                For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                    region = CType(RegionInfoList(regionIndex), OneRegion)
                    ' The stage check runs only for GP models with at least one stage; all other
                    ' cases use the plain per-layer soil index.
                    If CurrentSolver() = GlobalSettings.SOLVER.GP AndAlso GlobalModelSettings.StageInfoList IsNot Nothing AndAlso GlobalModelSettings.StageInfoList.Count >= 1 Then
                        ' Stage settings are rebuilt before they are read, so the per-layer,
                        ' per-stage lists match the current layers and stages. The call repeats
                        ' for every layer and region pair.
                        region.ReallocateLayerStageSettings(Me, True)
                        For stageIndex As Integer = 0 To GlobalModelSettings.StageInfoList.Count - 1
                            ' The guards check each level of the nested LayerStageSettings list
                            ' before indexing. A stage counts only if its soilIndex is positive
                            ' and the stage exists for this layer.
                            If region.LayerStageSettings IsNot Nothing AndAlso region.LayerStageSettings.Count > layerIndex AndAlso region.LayerStageSettings(layerIndex) IsNot Nothing AndAlso region.LayerStageSettings(layerIndex).Count > stageIndex AndAlso region.LayerStageSettings(layerIndex)(stageIndex).soilIndex > 0 AndAlso region.StageExists(True, layerIndex, stageIndex) Then
                                layerHasSoil = True
                                Exit For
                            End If
                        Next
                        If layerHasSoil Then
                            Exit For
                        End If
                    ElseIf region.RegionLayerSoilIndex(layerIndex) <> -1 Then
                        layerHasSoil = True
                        Exit For
                    End If
                Next
                If Not layerHasSoil Then
                    ' Void layers are stored one-based for display: layerIndex 0 is reported as
                    ' "Layer 1".
                    voidLayers.Add(layerIndex + 1)
                End If
            Next

            If voidLayers.Count > 0 Then
                Dim layerText As String = ""
                For i As Integer = 0 To voidLayers.Count - 1
                    layerText = layerText & Environment.NewLine & "Layer " & voidLayers(i).ToString()
                Next
                MessageBox.Show(GlobalSettings.Language.Translate("TR_TheseLayersAreCompletelyVOID", Nothing, Nothing, Nothing, Nothing, Nothing) & Environment.NewLine & layerText, GlobalSettings.Language.Translate("CheckRegionsHaveMaterials", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Returns True if the region list is empty or any region has incomplete geometry.
        ''' Incomplete means no polygons or circles at all, a polygon with no vertices, or a circle
        ''' whose centre lacks valid coordinates. It returns at the first such region, so one bad
        ''' region makes the whole result True.
        ''' </summary>
        Public Function IsRegionGeometryEmpty() As Boolean
            If IsNothing(RegionInfoList) OrElse RegionInfoList.Count = 0 Then
                Return True
            End If
            Dim region As OneRegion
            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                region = CType(RegionInfoList(regionIndex), OneRegion)
                If region.PolygonList.Count = 0 AndAlso region.CircleList.Count = 0 Then
                    Return True
                End If
                ' Scanning backwards does not change the result; any empty polygon returns True.
                For polygonIndex As Integer = region.PolygonList.Count - 1 To 0 Step -1
                    If CType(region.PolygonList(polygonIndex), OneRegionPolygon).pVertex.Count() = 0 Then
                        Return True
                    End If
                Next
                For circleIndex As Integer = region.CircleList.Count - 1 To 0 Step -1
                    If Not CType(region.CircleList(circleIndex), OneRegionCircle).point0.HasValidCoordinates Then
                        Return True
                    End If
                Next
            Next
            Return False
        End Function

        ''' <summary>
        ''' Returns True as soon as any polygon has a vertex or any circle has a valid centre. This
        ''' is not the negation of IsRegionGeometryEmpty: with one complete region and one empty
        ''' region, both methods return True.
        ''' </summary>
        Public Function IsOneRegionGeometryNOTEmpty() As Boolean
            If IsNothing(RegionInfoList) OrElse RegionInfoList.Count = 0 Then
                Return False
            End If
            Dim region As OneRegion
            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                region = CType(RegionInfoList(regionIndex), OneRegion)
                If region.PolygonList.Count > 0 Then
                    For polygonIndex As Integer = region.PolygonList.Count - 1 To 0 Step -1
                        If CType(region.PolygonList(polygonIndex), OneRegionPolygon).pVertex.Count() > 0 Then
                            Return True
                        End If
                    Next
                End If
                If region.CircleList.Count > 0 Then
                    For circleIndex As Integer = region.CircleList.Count - 1 To 0 Step -1
                        If CType(region.CircleList(circleIndex), OneRegionCircle).point0.HasValidCoordinates Then
                            Return True
                        End If
                    Next
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Uses phase 1 as the default.
        ''' </summary>
        Public Function Get1DTopRegion() As OneRegion
            Return Get1DTopRegion(1)
        End Function

        ''' <summary>
        ''' Picks the region whose Get1DTopY value is greatest. Because the comparison is strict,
        ''' the first region wins a tie. The result is Nothing when no region yields a value. The
        ''' region returned is the result of Clone, not the item stored in RegionInfoList.
        ''' </summary>
        Public Function Get1DTopRegion(thePhaseNumber As Integer) As OneRegion
            Dim maxY As Double = Double.MinValue
            Dim topPoint As OneRegionPoint = Nothing
            Dim topRegion As OneRegion = Nothing
            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                Dim region As OneRegion = CType(RegionInfoList(regionIndex), OneRegion)
                Dim topY As Double? = region.Get1DTopY(topPoint)
                If topY.HasValue AndAlso topY.Value > maxY Then
                    maxY = topY.Value
                    topRegion = CType(region.Clone(), OneRegion)
                End If
            Next
            Return topRegion
        End Function

        ''' <summary>
        ''' Picks the region with the lowest Get1DBottomY value. The comparison uses &lt;=, so on a
        ''' tie the later region wins: if two regions both bottom out at -5, the second is returned.
        ''' </summary>
        Public Function Get1DBottomRegion() As OneRegion
            Dim minY As Double = Double.MaxValue
            Dim bottomRegion As OneRegion = Nothing
            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                Dim region As OneRegion = CType(RegionInfoList(regionIndex), OneRegion)
                Dim bottomY As Double? = region.Get1DBottomY()
                If bottomY.HasValue AndAlso bottomY.Value <= minY Then
                    minY = bottomY.Value
                    bottomRegion = CType(region.Clone(), OneRegion)
                End If
            Next
            Return bottomRegion
        End Function

        ''' <summary>
        ''' Picks the region with the smallest Get1DLeftX value. The comparison uses &lt;=, so on a
        ''' tie the later region wins.
        ''' </summary>
        Public Function Get1DLeftRegion() As OneRegion
            Dim minX As Double = Double.MaxValue
            Dim leftRegion As OneRegion = Nothing
            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                Dim region As OneRegion = CType(RegionInfoList(regionIndex), OneRegion)
                Dim leftX As Double? = region.Get1DLeftX()
                If leftX.HasValue AndAlso leftX.Value <= minX Then
                    minX = leftX.Value
                    leftRegion = CType(region.Clone(), OneRegion)
                End If
            Next
            Return leftRegion
        End Function

        ''' <summary>
        ''' Picks the region with the largest Get1DRightX value. The comparison is strict, so on a
        ''' tie the first region wins.
        ''' </summary>
        Public Function Get1DRightRegion() As OneRegion
            Dim maxX As Double = Double.MinValue
            Dim rightRegion As OneRegion = Nothing
            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                Dim region As OneRegion = CType(RegionInfoList(regionIndex), OneRegion)
                Dim rightX As Double? = region.Get1DRightX()
                If rightX.HasValue AndAlso rightX.Value > maxX Then
                    maxX = rightX.Value
                    rightRegion = CType(region.Clone(), OneRegion)
                End If
            Next
            Return rightRegion
        End Function

        ''' <summary>
        ''' Returns the largest X reported by any region and sets theTopPoint to a clone of the
        ''' point that region reported with it. If regions report 3.0 and 7.5, the result is 7.5
        ''' with that region's point. When no region reports a value, the result is Nothing and
        ''' theTopPoint is left unchanged.
        ''' </summary>
        Public Function Get1DMaxXPoint(Optional ByRef theTopPoint As OneRegionPoint = Nothing) As Double?
            Dim maxX As Double = Double.MinValue
            Dim point As OneRegionPoint = Nothing
            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                Dim x As Double? = CType(RegionInfoList(regionIndex), OneRegion).Get1DMaxX(point)
                If x.HasValue AndAlso x.Value > maxX Then
                    maxX = x.Value
                    ' This relies on Get1DMaxX setting point whenever it returns a value, since
                    ' point starts as Nothing.
                    theTopPoint = CType(point.Clone(), OneRegionPoint)
                End If
            Next
            ' Double.MinValue serves as the sentinel that no value was found.
            If maxX <> Double.MinValue Then
                Return New Double?(maxX)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Mirrors Get1DMaxXPoint for the smallest X, using Double.MaxValue as the sentinel.
        ''' theTopPoint receives the point that gave the minimum.
        ''' </summary>
        Public Function Get1DMinXPoint(Optional ByRef theTopPoint As OneRegionPoint = Nothing) As Double?
            Dim minX As Double = Double.MaxValue
            Dim point As OneRegionPoint = Nothing
            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                Dim x As Double? = CType(RegionInfoList(regionIndex), OneRegion).Get1DMinX(point)
                If x.HasValue AndAlso x.Value < minX Then
                    minX = x.Value
                    theTopPoint = CType(point.Clone(), OneRegionPoint)
                End If
            Next
            If minX <> Double.MaxValue Then
                Return New Double?(minX)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns the highest Y over all regions and sets theTopPoint to a clone of the point that
        ''' gave it. The result is Nothing when no region reports a top.
        ''' </summary>
        Public Function Get1DTopPoint(Optional ByRef theTopPoint As OneRegionPoint = Nothing) As Double?
            Dim maxY As Double = Double.MinValue
            Dim point As OneRegionPoint = Nothing
            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                Dim y As Double? = CType(RegionInfoList(regionIndex), OneRegion).Get1DTopY(point)
                If y.HasValue AndAlso y.Value > maxY Then
                    maxY = y.Value
                    theTopPoint = CType(point.Clone(), OneRegionPoint)
                End If
            Next
            If maxY <> Double.MinValue Then
                Return New Double?(maxY)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns only the lowest Y, with no point. Ties do not matter here because only the value
        ''' is kept.
        ''' </summary>
        Public Function Get1DBottomPoint() As Double?
            Dim minY As Double = Double.MaxValue
            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                Dim y As Double? = CType(RegionInfoList(regionIndex), OneRegion).Get1DBottomY()
                If y.HasValue AndAlso y.Value <= minY Then
                    minY = y.Value
                End If
            Next
            If minY <> Double.MaxValue Then
                Return New Double?(minY)
            Else
                Return Nothing
            End If
        End Function

    End Class

End Namespace
