Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SYMENIAEntities

Namespace SVSFEModels.EvneRa.S3D

Public Module SlopeUtils
    ''' <summary>
    ''' Hybrid ellipsoids count as in use only when the option is on and the curvature set is
    ''' anything other than exactly one value within 0.001 of 2. An empty list counts as hybrid,
    ''' because Count &lt;&gt; 1 short-circuits before the first element is read.
    ''' </summary>
    Public Function IsHybridEllipsoidInUse(ds As SYMENIAFrontEndModelSource) As Boolean
        Dim gs = ds?.GlobalModelSettings?.SlopeAnalysisSettings
        Dim sl = ds?.slpSlope3D
        ' Missing settings or a missing 3D model report no hybrid instead of throwing.
        If gs Is Nothing OrElse sl Is Nothing Then Return False 'impossible
        If gs.EnableHybridEllipsoid = False Then Return False

        Select Case gs.SearchMethod
            Case SVSFEModels.EvneRa.Common.Constant.SEARCH_METHOD.GridAndTangent
                If sl.Centergrid?.Curvatures Is Nothing Then Return False
                Return (sl.Centergrid.Curvatures.Count <> 1) OrElse (Not sl.Centergrid.Curvatures(0).IsWithinTolerance(2, 0.001F))

            Case SVSFEModels.EvneRa.Common.Constant.SEARCH_METHOD.EntryAndExit3D
                If sl.EntryAndExit?.Curvatures Is Nothing Then Return False
                Return (sl.EntryAndExit.Curvatures.Count <> 1) OrElse (Not sl.EntryAndExit.Curvatures(0).IsWithinTolerance(2, 0.001F))

            Case SVSFEModels.EvneRa.Common.Constant.SEARCH_METHOD.FullySpecified3D
                If sl.Specified_EllipsoidList Is Nothing Then Return False
                ' Fully specified surfaces also need the specified ellipsoid option checked.
                If Not gs.blnChecked_Ellipsoid Then Return False
                Return (sl.Specified_EllipsoidList.Count <> 1) OrElse (Not sl.Specified_EllipsoidList(0).ny.IsWithinTolerance(2, 0.001F))

            ' These search methods always count as hybrid once the option is enabled.
            Case SVSFEModels.EvneRa.Common.Constant.SEARCH_METHOD.SlopeSearch3D, SVSFEModels.EvneRa.Common.Constant.SEARCH_METHOD.CuckooSearch_Ellipsoid
                Return True
        End Select
        Return False
    End Function

    'This Function checks if there is at least a layer with fluid material and a layer with bedrock material.
    Public Function TestBedRockAndFluidLayer(svDataSource As SYMENIAFrontEndModelSource) As Boolean
        ' The result lives in the two flags. The return value is False both on success and after
        ' an exception, and in the second case the flags hold only what was found before the
        ' failure.
        Try
            ' Both flags are cleared first so that a model without bedrock or fluid material does
            ' not keep a stale True.
            svDataSource.slpSlope3D.HasBedRockLayer = False
            svDataSource.slpSlope3D.HasFluidMaterial = False
            '//////////////////////////////////////////////////////////////////////////
            '// Test all material of all layers in regions and change 
            '// slpSlope3D.HasBedRockLayer to TRUE if at least one material is
            '// bedrock material
            '//////////////////////////////////////////////////////////////////////////
            Dim ndx_region, ndx_layer As Integer
            Dim one_region As OneRegion
            Dim one_Soil As Materials.OneSoil

            For ndx_region = 0 To svDataSource.RegionInfoList.Count - 1
                one_region = CType(svDataSource.RegionInfoList(ndx_region), OneRegion)
                ' Layers lie between consecutive surfaces, so n surfaces give layer indices 0 to n
                ' - 2.
                For ndx_layer = 0 To svDataSource.SurfaceInfoList.Count - 2

                    ' Soils that are not found are skipped rather than failing the scan.
                    one_Soil = svDataSource.SoilByKey(one_region.RegionLayerSoilIndex(ndx_layer))

                    If one_Soil IsNot Nothing Then
                        If one_Soil.MaterialStrengthIndex = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Bedrock Then
                            svDataSource.slpSlope3D.HasBedRockLayer = True
                        End If
                        If one_Soil.MaterialStrengthIndex = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Fluid Then
                            svDataSource.slpSlope3D.HasFluidMaterial = True
                        End If
                    End If
                Next
            Next ndx_region
            Return False
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.ToString, "HasBedRockLayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Fills Zs, in order, with the surface elevations, then the water table, piezometric and final
    ''' drawdown water table elevations at (x, y). Returns False when a water table (errCode 100) or
    ''' piezometric surface (errCode 101) has no elevation here; Zs is then only partly filled.
    ''' </summary>
    Public Function Slope_ColumnAndSurfaceIntersection_ZValues(svFEDataSource As SYMENIAFrontEndModelSource, ByVal x As Double, ByVal y As Double,
                                                               ByRef Zs As Double(), Optional ByRef blnInside As Boolean = True) As Boolean
        Dim ndx_Surface, ndx_wt_surface, surfaceCount As Integer
        Dim oneElevationValue As GeneralDEF.GRID_Z

        Dim wtSurfaceEntities = svFEDataSource.GetEntityNonSync(Of GroupingEntity)(GroupingEntity.Groups.EG_WaterTable).Collection
        Dim pzSurfaceEntities = svFEDataSource.GetEntityNonSync(Of GroupingEntity)(GroupingEntity.Groups.EG_Piezometric).Collection

        Dim zArrayList() As GeneralDEF.GRID_Z

        zArrayList = svFEDataSource.GetElevationsForOnePoint(x, y)
        '////////////////////////////////////////////////////////////////
        'Check if this point is inside the search region or not
        '////////////////////////////////////////////////////////////////
        blnInside = True
        ' Any unset surface marks the point outside, but the elevations are still copied and the
        ' function can still return True.
        For Each oneElevationValue In zArrayList
            If oneElevationValue.isSet = 0 Then
                blnInside = False
            End If
        Next
        surfaceCount = svFEDataSource.SurfaceInfoList.Count - 1 'MAPPED: Wts.Count
        If svFEDataSource.Has_WaterTableLine Then surfaceCount += 1
        If svFEDataSource.Has_PiezometricLine Then surfaceCount += svFEDataSource.Piezometric3DInfoList.Count
        If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDown Then surfaceCount += 1
        ' The upper bound reserves one slot per extra surface. With 3 surfaces, a water table, 2
        ' piezometric surfaces and rapid drawdown it is 2 + 1 + 2 + 1 = 6: Zs(0..2) surfaces,
        ' Zs(3) water table, Zs(4..5) piezometric, Zs(6) final water table. Preserve keeps earlier
        ' values in slots not overwritten below.
        ReDim Preserve Zs(surfaceCount)

        For ndx_Surface = 0 To svFEDataSource.SurfaceInfoList.Count - 1
            Zs(ndx_Surface) = zArrayList(ndx_Surface).Z
        Next ndx_Surface

        '------------------------
        'Calculation for WaterTable 3D and WaterTable Constant Line Items
        '------------------------
        surfaceCount = svFEDataSource.SurfaceInfoList.Count
        'changed July 2010 to accomodate upto 4 WaterTable
        If svFEDataSource.Has_WaterTableLine Then
            For ndx_wt_surface = 0 To svFEDataSource.WaterTable3DInfoList.Count - 1
                oneElevationValue = svFEDataSource.GetElevationForOnePointAtOneSurface(DirectCast(wtSurfaceEntities(ndx_wt_surface), SYMENIA.SYMENIAEntities.GeometryNode), svFEDataSource.WaterTable3DInfoList(ndx_wt_surface).SurfaceConstant, x, y, 0, False)
                If oneElevationValue.isSet = 1 Then
                    Zs(surfaceCount + ndx_wt_surface) = oneElevationValue.Z

                Else
                    GlobalSettings.errCode = 100
                    Return False

                End If
            Next
            ' Moves past the single water table slot reserved in the sizing above.
            surfaceCount = surfaceCount + 1
        End If

        'Calculation for Piezometric 3D
        If svFEDataSource.Has_PiezometricLine Then
            For ndx_wt_surface = 0 To svFEDataSource.Piezometric3DInfoList.Count - 1 'MAPPED: Pzs.Count
                oneElevationValue = svFEDataSource.GetElevationForOnePointAtOneSurface(
                    DirectCast(pzSurfaceEntities(ndx_wt_surface), SYMENIA.SYMENIAEntities.GeometryNode),
                    svFEDataSource.Piezometric3DInfoList(ndx_wt_surface).SurfaceConstant,
                    x, y, 0, False)
                If oneElevationValue.isSet = 1 Then
                    'extended to four WTs, 29-May-2014
                    Zs(surfaceCount + ndx_wt_surface) = oneElevationValue.Z 'MAPPED: pszArray
                Else
                    GlobalSettings.errCode = 101
                    Return False
                End If
            Next 'MAPPED: Pzs_var
            surfaceCount = surfaceCount + svFEDataSource.Piezometric3DInfoList.Count 'MAPPED: Pzs.Count
        End If
        If svFEDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDown = True Then
            For ndx_wt_surface = 0 To svFEDataSource.WaterTable3DInfoList_Final.Count - 1 'MAPPED: Wts_Final.Count
                ' Final water tables sit in the same grouping after the initial ones, hence the
                ' WaterTable3DInfoList.Count offset.
                oneElevationValue = svFEDataSource.GetElevationForOnePointAtOneSurface(
                    DirectCast(wtSurfaceEntities(ndx_wt_surface + svFEDataSource.WaterTable3DInfoList.Count), SYMENIA.SYMENIAEntities.GeometryNode),
                    svFEDataSource.WaterTable3DInfoList_Final(ndx_wt_surface).SurfaceConstant,
                    x, y, 0, False)
                If oneElevationValue.isSet = 1 Then
                    Zs(surfaceCount + ndx_wt_surface) = oneElevationValue.Z 'MAPPED: Wts_Final_var.Z

                Else
                    GlobalSettings.errCode = 100
                    Return False

                End If
            Next
            surfaceCount = surfaceCount + 1
        End If

        Return True
    End Function

    ''' <summary>
    ''' Determine which wedges are enabled for the given subIndex.
    ''' </summary>
    ''' <param name="subIndex">The linear index of this beddingGroup and slipGroup in the wedge and bedding combination table.</param>
    ''' <param name="numBeds">Number of beddings in one beddingGroup (without the slip guide below and on ground surface), interpolated beddings 
    ''' excluded.</param>
    ''' <param name="numWedges">Number of wedges available in the wedge group at subIndex. Only applicable when SearchMethodSlope3D = 15.</param>
    ''' <param name="combinatorial">The options of combinatorial slip modes.</param>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function EnabledWedgesFlags(subIndex As Integer, numBeds As Integer, numWedges As Integer,
                                       combinatorial As Common.AnalysisSettings.CombinatorialSlipModes) _
                                          As Model.SlipEnabledFlags
        Dim wedgesEnabledFlags As New Model.SlipEnabledFlags()
        If numWedges <= 0 Then Return wedgesEnabledFlags
        If combinatorial = Common.AnalysisSettings.CombinatorialSlipModes.EveryCombination Then
            'Return only those wedges in the wedge group at this beddingIndex 
            Dim wedgesFlags = New Model.SlipEnabledFlags(subIndex \ (numBeds + 1))
            For ir = 0 To numWedges - 1
                wedgesEnabledFlags(ir) = wedgesFlags(ir)
            Next
        ElseIf combinatorial = Common.AnalysisSettings.CombinatorialSlipModes.One Then
            ' Group 0 gives -1 and enables nothing. Group k enables slip k - 1, with wedges
            ' numbered before general surfaces, so only groups 1 to numWedges reach a wedge.
            Dim ir = subIndex \ (numBeds + 1) - 1 'crossBedIndex
            If ir >= 0 AndAlso ir < numWedges Then
                wedgesEnabledFlags(ir) = True
            End If
        Else
            wedgesEnabledFlags = New Model.SlipEnabledFlags(True)
        End If
        Return wedgesEnabledFlags
    End Function

    ''' <summary>
    ''' Determine which general surfaces are enabled for the given subIndex.
    ''' </summary>
    ''' <param name="subIndex">The linear index of this beddingGroup and slipGroup in the wedge and bedding combination table.</param>
    ''' <param name="numBeds">Number of beddings in one beddingGroup (without the slip guide below and on ground surface), interpolated beddings 
    ''' excluded.</param>
    ''' <param name="numWedges">Number of wedges available in the wedge group. Only applicable when SearchMethodSlope3D = 15.</param>
    ''' <param name="numSurfaces">Number of general surfaces available in the combination table.</param>
    ''' <param name="combinatorial">The options of combinatorial slip modes.</param>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function EnabledSurfacesFlags(subIndex As Integer, numBeds As Integer, numWedges As Integer, numSurfaces As Integer,
                                         combinatorial As Common.AnalysisSettings.CombinatorialSlipModes) _
                                            As Model.SlipEnabledFlags

        Dim surfacesEnabledFlag As New Model.SlipEnabledFlags()
        If numSurfaces <= 0 Then Return surfacesEnabledFlag
        If combinatorial = Common.AnalysisSettings.CombinatorialSlipModes.EveryCombination Then
            'Return only those surfaces in the wedge group at this beddingIndex
            Dim selSurfaceFlags = New Model.SlipEnabledFlags(subIndex \ (numBeds + 1))

            For ir = 0 To numSurfaces - 1
                ' General surfaces follow the wedges in the same flag set, which is why reading is
                ' offset by numWedges.
                surfacesEnabledFlag(ir) = selSurfaceFlags(ir + numWedges)
            Next

        ElseIf combinatorial = Common.AnalysisSettings.CombinatorialSlipModes.One Then
            Dim ir = subIndex \ (numBeds + 1) - 1 'crossBedIndex
            ' Only groups numWedges + 1 to numWedges + numSurfaces select a general surface;
            ' the wedge offset is stripped to get the surface index.
            If ir >= numWedges AndAlso ir < numWedges + numSurfaces Then
                surfacesEnabledFlag(ir - numWedges) = True
            End If
        Else
            surfacesEnabledFlag = New Model.SlipEnabledFlags(True)
        End If
        Return surfacesEnabledFlag
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function EnabledBeddingFlag(subIndex As Integer, numBeds As Integer) As Integer
        ' The sub index packs two things: sub index = group * (numBeds + 1) + (bedding + 1). With
        ' numBeds 2, sub index 7 gives bedding 7 Mod 3 - 1 = 0. Sub index 6 gives -1, which means
        ' no bedding in this combination.
        Dim iBedding = subIndex Mod (numBeds + 1) - 1 'beddingIndex
        Return iBedding
    End Function

    ''' <summary>
    ''' Determine the total number of slip surfaces in each bedding group, including wedges and general surfaces.
    ''' </summary>
    ''' <param name="dataSrc"></param>
    ''' <param name="numBeds"></param>
    ''' <param name="numWedges"></param>
    ''' <param name="numSurfs"></param>
    ''' <returns>Total number of surfaces</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension>
    Public Function GetCombinedSurfaceCounts(ByVal dataSrc As SYMENIAFrontEndModelSource, ByRef numBeds As Integer, ByRef numWedges As Integer, ByRef numSurfs As Integer) As Integer
        Dim sl = dataSrc.slpSlope3D
        Dim gs = dataSrc.GlobalModelSettings.SlopeAnalysisSettings

        numBeds = 0
        numWedges = 0
        numSurfs = 0

        'Wholly specified search method
        If gs.SearchMethod = Common.Constant.SEARCH_METHOD.FullySpecified3D Then
            'Wholly specified ellipsoid not mistakenly checked
            If Not gs.blnChecked_Ellipsoid OrElse sl.Specified_EllipsoidList.IsNullOrEmpty Then
                ' The out counts stay zero on this early return.
                Return 1 'only one empty model if there were no specified ellipsoids and "Enable specified ellipsoid" is checked
            End If
        End If

        If Not dataSrc.BeddingGuides.IsNullOrEmpty AndAlso dataSrc.GlobalModelSettings.SlopeAnalysisSettings.BeddingsShapeMass Then
            ' Each pair of adjacent guides yields its interpolations plus one. For example, 3
            ' guides with 1 interpolation give (1 + 1) * (3 - 1) = 4 beddings; a single guide
            ' gives 0.
            numBeds = (sl.NumInterpBeddingsBetweenGuides + 1) * (dataSrc.BeddingGuides.Count - 1)
        End If
        If dataSrc.UseWedges Then numWedges = sl.Specified_WedgeList.Count
        If dataSrc.UseWeakSurfaces Then numSurfs = sl.Specified_GeneralSurfaceList.Count

        ' The extra sub group covers the case with no bedding, matching the -1 from
        ' EnabledBeddingFlag.
        Dim numSubGroups = numBeds + 1 'without interpolations
        Dim totalCount As Integer
        ' Combinations gives 2^(wedges + surfaces) flag sets per sub group. For example, 2 wedges,
        ' 1 surface and 4 beddings give 8 * 5 = 40. One gives (3 + 1) * 5 = 20, where the extra 1
        ' is the group with nothing enabled. The Integer shift yields the right power of two only
        ' while wedges plus surfaces stay below 31.
        If gs.Combinatorial = Common.AnalysisSettings.CombinatorialSlipModes.EveryCombination Then
            'All enabled will be generated
            totalCount = (1 << (numSurfs + numWedges)) * numSubGroups
        ElseIf gs.Combinatorial = Common.AnalysisSettings.CombinatorialSlipModes.One Then
            'Only one is enabled each time
            totalCount = (numSurfs + numWedges + 1) * numSubGroups
        Else
            ' Any other mode gives one combination per sub group.
            totalCount = numSubGroups
        End If
        Return totalCount
    End Function
    <Runtime.CompilerServices.Extension>
    Public Sub SetSlipsEnabledFlags(slips As IEnumerable(Of Common.Slope_DEF.OneSlipSurface_3D), ByVal dataSrc As SYMENIAFrontEndModelSource)
        Dim sl = dataSrc.slpSlope3D
        Dim numBeds, numWedges, numSurfaces As Integer
        Dim numSubIndex = dataSrc.GetCombinedSurfaceCounts(numBeds, numWedges, numSurfaces)

        If slips IsNot Nothing Then
            ' A null collection and null entries are skipped.
            For Each slip In slips
                If slip IsNot Nothing Then slip.SetEnabledFlags(numBeds, numWedges, numSurfaces, dataSrc.GlobalModelSettings.SlopeAnalysisSettings.Combinatorial)
            Next
        End If
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function UseWedges(dataSrc As SYMENIAFrontEndModelSource) As Boolean
        ' Without specified wedges the result is always False, whatever the options say.
        If dataSrc.slpSlope3D.Specified_WedgeList.IsNullOrEmpty Then Return False
        Dim gs = dataSrc.GlobalModelSettings.SlopeAnalysisSettings
        ' An SOLROTOR master honours only the wedge option; otherwise the moving-wedges method also
        ' enables wedges.
        If dataSrc.IsSOLROTORMaster Then
            Return gs.blnChecked_Wedges
        Else
            Return (gs.SearchMethod = Common.Constant.SEARCH_METHOD.MovingWedges) OrElse gs.blnChecked_Wedges
        End If
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function UseWeakSurfaces(dataSrc As SYMENIAFrontEndModelSource) As Boolean
        If dataSrc.slpSlope3D.Specified_GeneralSurfaceList.IsNullOrEmpty Then Return False
        Return dataSrc.GlobalModelSettings.SlopeAnalysisSettings.blnChecked_GeneralSurfaces
    End Function
End Module

Public Module BeddingGeometry
    ''' <summary>
    ''' Interpolate the beddingAngle of the base shear slice by check the bedding strike line below the shear slice. 
    ''' </summary>
    ''' <param name="ix"></param>
    ''' <param name="iy"></param>
    ''' <param name="baseZ"></param>
    ''' <param name="beds"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension>
    Public Function InterpolateBeddingAngle(ix As Integer, iy As Integer, baseZ As Double, beds As List(Of SVCommon.Geometry.RegularGrid3)) As Double
        If beds Is Nothing OrElse beds.Count = 0 Then Return Double.NaN
        Dim zL, zC, zR As Double
        Dim iCenter = beds(0).ElevIndex(ix, iy)
        Dim dX = beds(0).CellSize.X
        If beds.Count = 1 Then
            GetBeddingAdjacentZs(beds(0), ix, iy, zL, zC, zR)
            Return BeddingAngle(zL, zC, zR, dX)
        End If
        'find the intersection segment
        If baseZ < beds.First.Elevs(iCenter) Then
            GetBeddingAdjacentZs(beds.First, ix, iy, zL, zC, zR)
            Return BeddingAngle(zL, zC, zR, dX)
        ElseIf baseZ >= beds.Last.Elevs(iCenter) Then
            GetBeddingAdjacentZs(beds.Last, ix, iy, zL, zC, zR)
            Return BeddingAngle(zL, zC, zR, dX)
        End If
        Dim zCb, zLb, zRb As Double '_below
        For i = 1 To beds.Count - 1
            Dim bedZ = beds(i).Elevs(iCenter)
            If baseZ < bedZ Then
                'Interpolate from previous 
                Dim bedLastZ = beds(i - 1).Elevs(iCenter)
                Dim dZ = Math.Abs(bedZ - bedLastZ)
                ' Beds closer than 0.001 use the upper bed directly to avoid dividing by a
                ' near-zero gap.
                If dZ < 0.001 Then
                    GetBeddingAdjacentZs(beds(i), ix, iy, zL, zC, zR)
                Else
                    ' This is the fraction of the way from the lower bed to the upper one. For
                    ' example, beds at 10 and 14 with baseZ 11 give r = 0.25 and zC = 10 + 4 *
                    ' 0.25 = 11.
                    Dim r = (baseZ - bedLastZ) / dZ
                    GetBeddingAdjacentZs(beds(i), ix, iy, zL, zC, zR)
                    GetBeddingAdjacentZs(beds(i - 1), ix, iy, zLb, zCb, zRb)
                    zC = zCb + Math.Abs(zC - zCb) * r
                    zL = zLb + Math.Abs(zL - zLb) * r
                    zR = zRb + Math.Abs(zR - zRb) * r
                End If
                Exit For
            End If
        Next
        Return BeddingAngle(zL, zC, zR, dX)
    End Function

    Private Sub GetBeddingAdjacentZs(bed As SVCommon.Geometry.RegularGrid3, ix As Integer, iy As Integer, ByRef zL As Double, ByRef zC As Double, ByRef zR As Double)
        Dim iCenter = bed.ElevIndex(ix, iy)
        ' The x neighbours are read at iCenter - 1 and iCenter + 1, which relies on ElevIndex
        ' storing x-adjacent points next to each other. At either row end the missing side is NaN.
        zL = If(ix > 0, bed.Elevs(iCenter - 1), Double.NaN)
        zC = bed.Elevs(iCenter)
        zR = If(ix + 1 < bed.NumPointsX, bed.Elevs(iCenter + 1), Double.NaN)
    End Sub

    ''' <summary>
    ''' Returns the slope along x in degrees. With both neighbours it is a central difference, for
    ''' example zL 10, zR 12, dx 1 give atan(1) = 45. At a row end it is one-sided, and a grid one
    ''' point wide returns NaN.
    ''' </summary>
    Private Function BeddingAngle(zL As Double, zC As Double, zR As Double, dx As Double) As Double
        If Not Double.IsNaN(zL) AndAlso Not Double.IsNaN(zR) Then
            Return Math.Atan((zR - zL) / 2 / dx) * 57.29577951308232
        ElseIf Not Double.IsNaN(zL) Then
            Return Math.Atan((zC - zL) / dx) * 57.29577951308232
        ElseIf Not Double.IsNaN(zR) Then
            Return Math.Atan((zR - zC) / dx) * 57.29577951308232
        Else
            Return Double.NaN
        End If
    End Function
End Module

Public Module BeddingGenerator
    ''' <summary>
    ''' Guides must be ordered bottom to top. Each pair yields interpolations + 1 beddings starting
    ''' at the lower guide, and the top guide itself is not emitted. For example, 3 guides with 2
    ''' interpolations give 6 beddings, with pair 0 at r = 0, 1/3 and 2/3. A single guide gives an
    ''' empty list.
    ''' </summary>
    Public Function FromBeddingGuides(colGrid As Model.ColumnGrid, guides As ICollection(Of SYMENIA.SYMENIAEntities.GeometryNode), interpolations As Integer) As List(Of SVCommon.Geometry.RegularGrid3)
        If guides Is Nothing OrElse guides.Count = 0 Then Return New List(Of SVCommon.Geometry.RegularGrid3)

        Dim beddings((guides.Count - 1) * (interpolations + 1) - 1) As SVCommon.Geometry.RegularGrid3
        ' Each iteration writes only slots layerBegin to layerBegin + interpolations and owns its
        ' own pCell, so the parallel iterations share no writable state.
        Threading.Tasks.Parallel.For(0, guides.Count - 1,
            Sub(iLayer As Integer)
                Dim layerBegin As Integer = iLayer * (interpolations + 1)
                'BeddingsFromTwoGuides
                Dim intpBeds(interpolations) As SVCommon.Geometry.RegularGrid3
                For i = 0 To interpolations
                    intpBeds(i) = New SVCommon.Geometry.RegularGrid3(colGrid.rect, colGrid.nx, colGrid.ny)
                    beddings(layerBegin + i) = intpBeds(i)
                Next
                Dim pCell As SVCommon.Geometry.Vector2d = New SVCommon.Geometry.Vector2d()
                For yIndex = 0 To colGrid.ny - 1
                    Dim py = intpBeds(0).GetY(yIndex)
                    For xIndex = 0 To colGrid.nx - 1
                        Dim px = intpBeds(0).GetX(xIndex)
                        'solve for global-system x,y from un-rotated grid's {px,py}
                        pCell.SetValues(px, py) 'non-rotated grid point
                        ' The column grid is unrotated, so each point is turned back by the
                        ' rotation angle into world coordinates before the guides are sampled.
                        If Not Double.IsNaN(colGrid.rotationAngle) AndAlso colGrid.rotationAngle <> 0.0 Then
                            pCell.Rotate(colGrid.rotationOrigin, -colGrid.rotationAngle) 'rotated world grid point
                        End If
                        Dim upperZ As Double = guides(iLayer + 1).GetInterpolatedElevation(pCell.X, pCell.Y, False)
                        Dim lowerZ As Double = guides(iLayer).GetInterpolatedElevation(pCell.X, pCell.Y, False)
                        If Not Double.IsNaN(upperZ) AndAlso Not Double.IsNaN(lowerZ) Then
                            'set grid point elevation @iLayer
                            For nd = 0 To interpolations
                                Dim r = nd / (interpolations + 1)
                                intpBeds(nd)(xIndex, yIndex) = lowerZ + r * (upperZ - lowerZ)
                            Next
                        Else
                            ' Where only one guide covers the point, every bedding takes that
                            ' guide's elevation. Where neither does, every bedding gets the fixed
                            ' value 100000 rather than NaN.
                            For nd = 0 To interpolations
                                If Not Double.IsNaN(upperZ) Then
                                    intpBeds(nd)(xIndex, yIndex) = upperZ
                                ElseIf Not Double.IsNaN(lowerZ) Then
                                    intpBeds(nd)(xIndex, yIndex) = lowerZ
                                Else
                                    intpBeds(nd)(xIndex, yIndex) = 100000 'FAILED
                                End If
                            Next
                        End If
                    Next
                Next
            End Sub)
        Return beddings.ToList
    End Function

    Public Sub CreateBeddings(FEDataSource As SYMENIAFrontEndModelSource)
        ' Only 3D models with at least one guide are processed; otherwise the existing Beddings
        ' are left unchanged.
        If FEDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION OrElse FEDataSource.BeddingGuides Is Nothing OrElse FEDataSource.BeddingGuides.Count = 0 Then Return
        'bedding guides also specify the on-ground surface and slip guide layer
        Dim unRotated = Model.ColumnGrid.MakeNonRotated(FEDataSource)
        ' The geometry cache is rebuilt before elevations are sampled whenever the first guide has
        ' no bounding box.
        If FEDataSource.BeddingGuides(0).BoundingBox Is Nothing Then FEDataSource.BeddingGuides.RebuildGeometryCache()
        FEDataSource.slpSlope3D.Beddings = BeddingGenerator.FromBeddingGuides(unRotated,
                                                                              (From e As SYMENIA.SYMENIAEntities.EntityBase In FEDataSource.BeddingGuides Select DirectCast(e, SYMENIA.SYMENIAEntities.GeometryNode)).ToList,
                                                                              FEDataSource.slpSlope3D.NumInterpBeddingsBetweenGuides)
    End Sub

End Module
End Namespace
