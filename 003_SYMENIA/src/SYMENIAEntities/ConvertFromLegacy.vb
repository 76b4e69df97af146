' Converts the legacy region, surface, water, weak-surface and tension-crack records held by a
' SYMENIAFrontEndModelSource into GeometryNode display entities, and writes them back into that
' source's entity lists. RebuildRegionData drives the region path: BuildRegionEntity turns each
' circle or polygon into an outline, heights or void visibility are set next, and region meshes
' are recomputed last. GeometryNodeFromSurface builds the node for every surface path except
' cracks drawn by location. EnsureModelVolumeExists must precede BuildModelVolume, which expects
' UpdateGeometrySurfaceEntities' surface list in SurfaceInfoList order. All state is shared
' through the data source, and several updaters finish with RebuildEntityLookupCache so later key
' lookups find the new entities.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralCode
Imports CytaDex.Math
Imports CytaDex.GeometryTree
Imports SYMENIA.SYMENIAUtilities

Namespace SYMENIAEntities
''' <summary>
''' Holds no fields of its own; apart from reading GlobalSettings, each routine reads and writes
''' only the SYMENIAFrontEndModelSource passed in, plus the back-end source for tension cracks.
''' </summary>
Public Module ConvertFromLegacy
    ''' <summary>
    ''' NEW CODE - Code that rebuilds surface, layer and region geometry entities on the fly from old data structures (note the front end data structures will be eventually disposed or cleaned after transition is fully complete)
    ''' </summary>
    ''' <param name="FEDataSource"></param>
    Public Sub RebuildRegionData(FEDataSource As SYMENIAFrontEndModelSource)

        '''------------------------------------------------------------------------------------------
        FEDataSource.ClearOriginalRegionMap()
        ' The key map and the entity list are both emptied first, so a repeat call rebuilds from
        ' scratch instead of appending second copies of the same regions.
        FEDataSource.OriginalRegionEntities.Clear()
        '''------------------------------------------------------------------------------------------
        '''  Establish the master list sequencing of regions using the RHS sequencing....(work around for region ordering being reversed)
        ''' Without this process the "layer 1 material in the svSoil order " will be reversed.... 
        '''------------------------------------------------------------------------------------------
        For rgnInd = FEDataSource.RegionInfoList.Count - 1 To 0 Step -1
            Dim rgn As OneRegion = CType(FEDataSource.RegionInfoList(rgnInd), OneRegion)
            FEDataSource.AddRegionToOriginalRegionMap(rgnInd, rgn.RegionID, rgn.RegionName)
            Dim entity As GeometryNode = Nothing
            ' Only the first circle, or else the first polygon, of a region is converted. A region
            ' with neither still gets an entity: the polygon branch builds it from an empty
            ' outline.
            If rgn.CircleList.Count > 0 Then
                Dim theCircle As OneRegionCircle = CType(rgn.CircleList(0), OneRegionCircle)
                ' A circle is approximated by a regular polygon of cSeg vertices. The default is
                ' 20; under the GP or FEHM solvers it is the mesh settings' CIRCLE_NODES, or that
                ' of a freshly built MESH_SETTINGS when the model carries none.
                Dim cSeg As Integer = 20
                If FEDataSource.CurrentSolver = GlobalSettings.SOLVER.GP OrElse FEDataSource.CurrentSolver = GlobalSettings.SOLVER.FEHM Then
                    If FEDataSource.GlobalModelSettings.GeoProMeshSettings IsNot Nothing Then
                        cSeg = FEDataSource.GlobalModelSettings.GeoProMeshSettings.CIRCLE_NODES
                    Else
                        Dim tempSetting As New ObsaLor.MESH_SETTINGS
                        cSeg = tempSetting.CIRCLE_NODES
                    End If
                End If
                Dim tPnts As New Polygon3d
                For psInd As Integer = 0 To cSeg - 1
                    ' With 20 segments, vertex i sits at angle 2*pi*i/20, one every 18 degrees,
                    ' starting on the +X side of the centre. Z holds the vertex index only for
                    ' now, because BuildRegionEntity copies every point back with Z = 0.
                    Dim theta As Double = 2 * Math.PI * psInd / cSeg
                    tPnts.Add(New Vector3d(theCircle.point0.X + theCircle.radius * Math.Cos(theta), theCircle.point0.Y + theCircle.radius * Math.Sin(theta), psInd))
                Next
                Dim regionEntity As GeometryNode = BuildRegionEntity(FEDataSource, tPnts, rgn, False)
                ' The entity key, taken from the circle's shapeIndex, is recorded with the list
                ' index, region ID and name; RegionFromOriginalRegionKey later uses this entry to
                ' map an entity back to its legacy region.
                FEDataSource.AddCircleToOriginalRegionMap(regionEntity.Key, rgnInd, rgn.RegionID, rgn.RegionName, 0)
                entity = regionEntity
            Else
                Dim tempPnts As New Polygon3d
                If rgn.PolygonList.Count > 0 Then

                    Dim poly As OneRegionPolygon = CType(rgn.PolygonList(0), OneRegionPolygon)
                    ' Only the first nVertex entries of pVertex are read, so the stored vertex
                    ' count, not the array length, sets the outline size.
                    For psInd As Integer = 0 To poly.nVertex - 1
                        tempPnts.Add(New Vector3d(poly.pVertex(psInd).X, poly.pVertex(psInd).Y, psInd))
                    Next
                End If
                ' Passing True makes the outline selectable by segment and by point. It also takes
                ' the key from the polygon's shapeIndex, or from a new unique ID when the region
                ' has no polygon.
                Dim regionEntity As GeometryNode = BuildRegionEntity(FEDataSource, tempPnts, rgn, True)
                FEDataSource.AddPolygonToOriginalRegionMap(regionEntity.Key, rgnInd, rgn.RegionID, rgn.RegionName, 0)
                entity = regionEntity
            End If
            If entity IsNot Nothing Then FEDataSource.OriginalRegionEntities.Insert(0, entity)
        Next

        ' In 3D the outlines are lifted onto the top surface; in 2D the code decides instead which
        ' excluded regions stay drawn. Both steps run before RecalculateRegionData so that meshes
        ' are built from the final points. The lookup cache is rebuilt last so the new region keys
        ' resolve.
        If FEDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            SetRegionBoundaryHeights(FEDataSource)
        Else
            SetExcavatedRegionVisibility(FEDataSource)
        End If

        RecalculateRegionData(FEDataSource)
        RecalculateBoundaryData(FEDataSource)

        FEDataSource.RebuildEntityLookupCache()
    End Sub


    ''' <summary>
    ''' In 2D, sorts regions into solids (material included) and voids. It merges the solids into
    ''' one clip set and subtracts that set from each void outline to measure how much of the void
    ''' overlaps solid ground. Only voids are changed, and only by switching them visible; nothing
    ''' is hidden here. In 3D the call does nothing.
    ''' </summary>
    Public Sub SetExcavatedRegionVisibility(FEDataSource As SYMENIAFrontEndModelSource)
        If FEDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            Dim voidBoundaries As New List(Of GeometryNode)
            Dim solidBoundaries As New List(Of GeometryNode)
            For Each item As GeometryNode In FEDataSource.OriginalRegionEntities
                ' Entities whose key no longer maps to a region are skipped and keep their current
                ' visibility.
                Dim rgn As OneRegion = FEDataSource.RegionFromOriginalRegionKey(item.Key)
                If rgn IsNot Nothing Then
                    ' Uses the same RegionStageIncluded arguments as BuildRegionEntity's 2D case,
                    ' so "solid" here matches a region whose material is shown.
                    Dim blnIncluded As Boolean = RegionStageIncluded(FEDataSource, rgn.RegionID - 1, 0, -1)
                    If blnIncluded Then
                        solidBoundaries.Add(item)
                    Else
                        voidBoundaries.Add(item)
                    End If
                End If
            Next
            ' The clip runs only when both groups are non-empty. If all regions are solid, or all
            ' are void, visibility stays as BuildRegionEntity set it.
            If voidBoundaries.Count > 0 AndAlso solidBoundaries.Count > 0 Then
                Dim C2D As New Clipper.Clipper2D(False, Clipper.PolyFillType.pftEvenOdd, Clipper.PolyFillType.pftEvenOdd)
                ' Solid outlines are first merged into one union, so overlapping solids are
                ' counted once when they are subtracted; both operands use even-odd filling.
                C2D.Clips.AddRange(Clipper.Clipper2D.MakePolygonUnion((From item As GeometryNode In solidBoundaries Select item.Points.ToPolygon2d), True, True))
                For Each voidItem As GeometryNode In voidBoundaries
                    Dim voidPolygon As Polygon2d = voidItem.Points.ToPolygon2d
                    C2D.Subjects.Clear()
                    C2D.Subjects.Add(voidPolygon)
                    ' The difference leaves the part of the void that lies outside every solid.
                    Dim resultPolygons As List(Of Polygon2d) = C2D.SetOperation(Clipper.ClipType.ctDifference, 0)
                    ' A void wholly outside the solids comes back as one polygon of unchanged area
                    ' and keeps its visibility. A void of area 100 with only 60 left uncovered has
                    ' a relative change of 0.4, which is above 0.01, so it is made visible. A void
                    ' fully covered, or split into pieces, returns zero or several polygons and is
                    ' made visible too. The 1% tolerance absorbs clipping round-off.
                    If resultPolygons.Count <> 1 Then
                        voidItem.Visible = True
                    Else
                        Dim vArea As Double = voidPolygon.Area
                        If Math.Abs((resultPolygons(0).Area - vArea) / vArea) > 0.01 Then voidItem.Visible = True
                    End If
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds one REGION node from an outline and its legacy region. Visibility comes from whether
    ''' the region's material is included, the fill from the resolved soil, and the key from the
    ''' matching shape's shapeIndex. Points are stored flat at Z = 0; heights, meshes and draw order
    ''' are set later by RebuildRegionData's follow-up steps.
    ''' </summary>
    Public Function BuildRegionEntity(FEDataSource As SYMENIAFrontEndModelSource, originalPoints As Polygon3d, region As OneRegion, isPolygon As Boolean) As GeometryNode
        Dim soil As Materials.OneSoil = Nothing
        Dim showSoilMaterial As Boolean = False
        Dim vIndex As Integer
        ' In 3D a region shows material if RegionStageIncluded is true for any layer. The loop
        ' stops at Count - 2 because n surfaces bound n - 1 layers: 4 surfaces give layers 0, 1
        ' and 2. Once one layer matches, OrElse skips the call for the rest.
        If FEDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            For sInd As Integer = 0 To FEDataSource.SurfaceInfoList.Count - 2
                showSoilMaterial = showSoilMaterial OrElse RegionStageIncluded(FEDataSource, region.RegionID - 1, sInd, -1)
            Next
        Else
            showSoilMaterial = RegionStageIncluded(FEDataSource, region.RegionID - 1, 0, -1)
        End If

        ' 3D resolves the soil of layer 0 with no explicit soil key; 2D passes the region's own
        ' RegionSoilIndex. SoilByKey may give Nothing, which selects the plain white fill below.
        If FEDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            soil = FEDataSource.SoilByKey(RegionLayerStageSoilIndex(FEDataSource, region.RegionID - 1, 0, -1, -1, True))
        Else
            soil = FEDataSource.SoilByKey(RegionLayerStageSoilIndex(FEDataSource, region.RegionID - 1, -1, region.RegionSoilIndex, -1, True))
        End If
        ' Keying the node by the legacy shape's shapeIndex keeps the caller's map entry and
        ' RegionFromOriginalRegionKey in step. A fresh unique ID is used only when the region
        ' lacks a shape of the requested kind, such as the empty-outline polygon built for a
        ' region with no shapes.
        vIndex = -1
        If isPolygon AndAlso region.PolygonList.Count > 0 Then
            vIndex = CType(region.PolygonList(0), OneRegionPolygon).shapeIndex
        ElseIf Not isPolygon AndAlso region.CircleList.Count > 0 Then
            vIndex = CType(region.CircleList(0), OneRegionCircle).shapeIndex
        Else
            vIndex = FEDataSource.GetUniqueIndexID()
        End If
        Dim regionEntity As New GeometryNode(vIndex, "", GeometryNode.GEOMETRY_DATA_TYPE.REGION, Nothing)

        regionEntity.Name = "Region" & CStr(regionEntity.Key)
        regionEntity.UsePaletteColor = False

        ' A region is hidden when its Show flag is off; otherwise it is shown only if its material
        ' is included. A non-negative SoloRegion overrides both: only the region whose RegionID
        ' equals it is visible, and that one is forced visible even with Show off. SoloRegion 3
        ' hides IDs 1, 2 and 4.
        regionEntity.Visible = If(region.Show = False, False, showSoilMaterial) 'This is the GUI Visibility
        If FEDataSource.SoloRegion >= 0 AndAlso FEDataSource.SoloRegion <> region.RegionID Then
            regionEntity.Visible = False
        ElseIf FEDataSource.SoloRegion >= 0 AndAlso FEDataSource.SoloRegion = region.RegionID Then
            regionEntity.Visible = True
        End If


        ' Points is pre-sized to the outline count but filled only at the end, after all display
        ' settings are applied.
        regionEntity.Points = New Polygon3d(originalPoints.Count)
        regionEntity.LineKey = region.TemplateKey
        regionEntity.PointKey = 399

        regionEntity.ShowFill = region.FillRegion
        regionEntity.ShowLines = region.ShowBoundary
        ' Circle regions (isPolygon False) get neither segment nor point selection, so only
        ' polygon outlines expose editable handles.
        regionEntity.SelectionModeEnabled(GeneralDEF.SelectionMode.LineSegments) = isPolygon 'DON'T MAKE REGION HANDLES SELECTABLE....though the underlying points objects are still independently selectable (because of the assigned pointKey)
        regionEntity.SelectionModeEnabled(GeneralDEF.SelectionMode.Points) = isPolygon 'DON'T MAKE REGION HANDLES SELECTABLE....though the underlying points objects are still independently selectable (because of the assigned pointKey)
        ' The 2D ray-trace flag is set for every system other than three-dimensional.
        regionEntity.rayTrace2D = (FEDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION)

        ' A region with no resolved soil, or with excluded material, is drawn plain white without
        ' texture. Otherwise it takes the soil colour, and in 2D also the soil texture unless the
        ' texture name is NONE.
        If (soil Is Nothing OrElse showSoilMaterial = False) Then
            regionEntity.FillColor = Color.White
            regionEntity.FillTextureStyle = FilledEntity.TEXTURE_STYLE.None
        Else
            regionEntity.FillColor = soil.ColorUsedForFill
            If FEDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                regionEntity.FillTextureStyle = FilledEntity.TEXTURE_STYLE.None
            Else
                regionEntity.FillTextureStyle = If(soil.FillTextureName = SVSCAD.CADDEF.TEXTURE.NONE, FilledEntity.TEXTURE_STYLE.None, FilledEntity.TEXTURE_STYLE.StandardTexture)
                regionEntity.FillTexture = soil.FillTextureName
            End If
        End If

        ' In 3D, unless the top surface shows material indices, the fill keeps its RGB but gets
        ' alpha 0, so region fills vanish while outlines may still be drawn.
        If FEDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            If FEDataSource.ActiveTopSurfaceDisplayMode <> SYMENIAFrontEndModelSource.TopSurfaceDisplayModes.MaterialIndex Then
                regionEntity.FillColor = System.Drawing.Color.FromArgb(0, regionEntity.FillColor)
            End If
        End If
        ' Z is forced to 0 here; SetRegionBoundaryHeights replaces it in 3D. RebuildGeometryCache
        ' must follow the point change so the cached geometry matches the new points.
        For Each p As Vector3d In originalPoints
            regionEntity.Points.Add(New Vector3d(p.X, p.Y, 0))
        Next
        regionEntity.RebuildGeometryCache()
        Return regionEntity
    End Function

    ''' <summary>
    ''' Lifts every region outline point to the top defined surface plus one tenth of the model's Z
    ''' extent: an elevation of 50 with DeltaZ 20 gives Z = 52. With an empty surface list Z becomes
    ''' NaN; when SurfaceEntities is Nothing the points keep their Z. RebuildRegionData then
    ''' recalculates each region mesh from these heights.
    ''' </summary>
    Public Sub SetRegionBoundaryHeights(FEDataSource As SYMENIAFrontEndModelSource)
        'Since these are internal or not top most entities they are set to the height of the model disregarding the Excavation process (messy)
        If FEDataSource.SurfaceEntities IsNot Nothing Then
            Dim doesTopSurfaceExist As Boolean = FEDataSource.SurfaceEntities.Count > 0
            For Each item As GeometryNode In FEDataSource.OriginalRegionEntities
                For Each p In item.Points
                    If doesTopSurfaceExist Then
                        p.Z = FEDataSource.GetElevationAtTopDefinedSurface(p.X, p.Y) + FEDataSource.BoundingBox.DeltaZ * 0.1
                    Else
                        p.Z = Double.NaN
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies the same lift as SetRegionBoundaryHeights to BoundaryEntities, rebuilding each
    ''' entity's geometry cache right after its points change. Nothing happens unless both
    ''' SurfaceEntities and BoundaryEntities exist.
    ''' </summary>
    Public Sub SetBoundaryBoundaryHeights(FEDataSource As SYMENIAFrontEndModelSource)
        If FEDataSource.SurfaceEntities IsNot Nothing AndAlso FEDataSource.BoundaryEntities IsNot Nothing Then
            Dim doesTopSurfaceExist As Boolean = FEDataSource.SurfaceEntities.Count > 0
            For Each item As GeometryNode In FEDataSource.BoundaryEntities
                For Each p In item.Points
                    If doesTopSurfaceExist Then
                        p.Z = FEDataSource.GetElevationAtTopDefinedSurface(p.X, p.Y) + FEDataSource.BoundingBox.DeltaZ * 0.1
                    Else
                        p.Z = Double.NaN
                    End If
                Next
                item.RebuildGeometryCache()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Numbers regions 0, 1, 2 and so on in list order into CachedRegionOrder, which is why
    ''' RebuildRegionData keeps OriginalRegionEntities in RegionInfoList order. It then recomputes
    ''' each region mesh over the bounding box's Z range, extruded when the system is 3D, and resets
    ''' the ray-trace cache with Nothing. It must run after point heights are final.
    ''' </summary>
    Public Sub RecalculateRegionData(FEDataSource As SYMENIAFrontEndModelSource)
        Dim stencilShapeIndex As Integer = 0
        For Each item As GeometryNode In FEDataSource.OriginalRegionEntities
            item.CachedRegionOrder = stencilShapeIndex
            item.CalculateRegionMesh(FEDataSource.BoundingBox.MinZ, FEDataSource.BoundingBox.MaxZ, FEDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION)
            item.AmendRayTraceCache(Nothing)
            stencilShapeIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' Makes the same pass over BoundaryEntities with its own counter starting at 0, so boundary
    ''' orders reuse the same numbers as region orders. The pass is skipped when the list is
    ''' Nothing.
    ''' </summary>
    Public Sub RecalculateBoundaryData(FEDataSource As SYMENIAFrontEndModelSource)
        Dim stencilShapeIndex As Integer = 0
        If FEDataSource.BoundaryEntities IsNot Nothing Then
            For Each item As GeometryNode In FEDataSource.BoundaryEntities
                item.CachedRegionOrder = stencilShapeIndex
                item.CalculateRegionMesh(FEDataSource.BoundingBox.MinZ, FEDataSource.BoundingBox.MaxZ, FEDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION)
                item.AmendRayTraceCache(Nothing)
                stencilShapeIndex += 1
            Next
        End If
    End Sub


    ''' <summary>
    ''' 3D only: rebuilds PiezometricSurfaces and WaterTableEntities from their info lists. For each
    ''' new entity it sets visibility by whether any region refers to it, and registers the keys of
    ''' used surfaces with the XZ, YZ and SD slice entities. With rapid drawdown on, final water
    ''' tables are appended to the same water-table list.
    ''' </summary>
    Public Sub UpdateWaterEntities(FEDataSource As SYMENIAFrontEndModelSource, disableDisplay As Boolean, showFrontEndGeometry As Boolean)
        'at the moment these are only valid for evneRa3D but need to extend to the bigger systems soon if twe decide to put this code upfront in GeoPRO

        If FEDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            If FEDataSource.PiezometricSurfaces IsNot Nothing Then
                FEDataSource.PiezometricSurfaces.Clear()
            End If
            If FEDataSource.WaterTableEntities IsNot Nothing Then FEDataSource.WaterTableEntities.Clear()

            ' The bound is Count - 1, or -1 when the list is Nothing, so the loop body never runs
            ' without a list.
            Dim piezoCount As Integer = If(FEDataSource.Piezometric3DInfoList IsNot Nothing, FEDataSource.Piezometric3DInfoList.Count - 1, -1)
            For indx As Integer = 0 To piezoCount
                Dim piezometricData As OneSurface = FEDataSource.Piezometric3DInfoList.Item(indx)
                ' Key 0 means unassigned; it is replaced by a unique ID stored on the surface, so
                ' later rebuilds reuse that key. A negative key gets a unique ID for this pass
                ' only and is not written back.
                If piezometricData IsNot Nothing AndAlso piezometricData.Key = 0 Then piezometricData.Key = FEDataSource.GetUniqueIndexID()

                'THIS IS A VALID CONDITION
                Dim surfaceKey As Integer = piezometricData.Key
                If surfaceKey < 0 Then surfaceKey = FEDataSource.GetUniqueIndexID()

                Dim aGeomV As GeometryNode = Nothing
                ' GeometryNodeFromSurface may return Nothing, for missing grid data or a rejected
                ' relative reference; such surfaces are skipped and leave no list entry.
                aGeomV = GeometryNodeFromSurface(FEDataSource, Nothing, piezometricData, "Piezometric", disableDisplay, surfaceKey)

                If aGeomV IsNot Nothing Then
                    FEDataSource.PiezometricSurfaces.Add(aGeomV)

                    If FEDataSource.PiezometricSurfaces(FEDataSource.PiezometricSurfaces.Count - 1) IsNot Nothing Then
                        CType(FEDataSource.PiezometricSurfaces(FEDataSource.PiezometricSurfaces.Count - 1), FilledEntity).LineKey = 197
                        ' The newly added entity is the last in the list. A translucent surface
                        ' gets alpha 255 times Alpha: Alpha 0.5 gives CInt(127.5) = 128, since VB
                        ' rounds half to even. Otherwise the fill is made fully opaque, replacing
                        ' the alpha GeometryNodeFromSurface set.
                        If piezometricData.ShowTranslucency Then
                            CType(FEDataSource.PiezometricSurfaces(FEDataSource.PiezometricSurfaces.Count - 1), FilledEntity).FillColor =
                        Color.FromArgb(CInt((255.0! * piezometricData.Alpha)), CType(FEDataSource.PiezometricSurfaces(FEDataSource.PiezometricSurfaces.Count - 1), FilledEntity).FillColor)
                        Else
                            CType(FEDataSource.PiezometricSurfaces(FEDataSource.PiezometricSurfaces.Count - 1), FilledEntity).FillColor =
                        Color.FromArgb(255, CType(FEDataSource.PiezometricSurfaces(FEDataSource.PiezometricSurfaces.Count - 1), FilledEntity).FillColor)
                        End If
                        Dim foundEvneRa3DPiezo As Boolean = FEDataSource.HasEvneRa AndAlso FEDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1).ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.WATER_SURFACES
                        Dim foundSvolidSeepagePiezo As Boolean = GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID AndAlso FEDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1).ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.WATER_SURFACES

                        ' Piezometric surfaces are shown only with front-end geometry and only
                        ' when the initial condition uses water surfaces, either EvneRa pore
                        ' pressure or SVSOLID head.
                        If Not showFrontEndGeometry OrElse Not (foundEvneRa3DPiezo OrElse foundSvolidSeepagePiezo) Then
                            FEDataSource.PiezometricSurfaces(FEDataSource.PiezometricSurfaces.Count - 1).Visible = False
                        Else
                            ' Regions are scanned for any layer that references this surface.
                            ' Outside the GP solver, or for EVNERA, a match is a PIEZO_LINE layer
                            ' whose 1-based number equals indx + 1: the third piezometric surface
                            ' (indx 2) matches number 3. Exit For leaves only the layer loop, so
                            ' the remaining regions are still scanned; only the final flag counts.
                            Dim usedInModel As Boolean = False
                            For rgnInd As Integer = FEDataSource.RegionInfoList.Count - 1 To 0 Step -1
                                Dim rgn As OneRegion = CType(FEDataSource.RegionInfoList(rgnInd), OneRegion)
                                If FEDataSource.CurrentSolver <> GlobalSettings.SOLVER.GP OrElse GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
                                    Dim piezoIndexCount As Integer = 0
                                    If (rgn.RegionLayer_WaterPiezoNumber IsNot Nothing) AndAlso (rgn.RegionLayer_WaterPiezoType IsNot Nothing) Then
                                        ' Only the shorter of the number and type lists is
                                        ' scanned, so lists of different lengths never index past
                                        ' either one.
                                        piezoIndexCount = Math.Min(rgn.RegionLayer_WaterPiezoNumber.Count, rgn.RegionLayer_WaterPiezoType.Count)
                                    End If
                                    For sInd As Integer = 0 To piezoIndexCount - 1
                                        If rgn.RegionLayer_WaterPiezoType(sInd) = SVSFEModels.GeneralDEF.PIEZOLINE_TYPE.PIEZO_LINE AndAlso rgn.RegionLayer_WaterPiezoNumber(sInd) = indx + 1 Then
                                            usedInModel = True
                                            Exit For
                                        End If
                                    Next
                                Else
                                    ' Under the GP solver otherwise, any layer whose settings at
                                    ' the selected stage have piezoTableNum above 0 marks the
                                    ' surface as used, whatever the table number.
                                    ' LayerStageSettings is read for every layer (surface count
                                    ' minus one), and stage indexes beyond a layer's list are
                                    ' skipped.
                                    Dim sInd As Integer = FEDataSource.GlobalModelSettings.StageIndexSelected
                                    If rgn.LayerStageSettings IsNot Nothing AndAlso rgn.LayerStageSettings.Count <> 0 Then
                                        For LayerInd As Integer = 0 To FEDataSource.SurfaceInfoList.Count - 2
                                            Dim regionLayerStageSettings As List(Of GeneralDEF.REGION_STAGE_SETTINGS) = rgn.LayerStageSettings(LayerInd)
                                            If sInd < regionLayerStageSettings.Count AndAlso regionLayerStageSettings.Item(sInd).piezoTableNum > 0 Then
                                                usedInModel = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                            ' A used surface has its key added once to each existing slice entity,
                            ' and an unused one is hidden. No keys are removed from the slices
                            ' here.
                            If usedInModel Then
                                If FEDataSource.XZSliceEntity IsNot Nothing Then
                                    FEDataSource.XZSliceEntity.LayerKeysAddWithoutDuplicates(surfaceKey)
                                End If
                                If FEDataSource.YZSliceEntity IsNot Nothing Then
                                    FEDataSource.YZSliceEntity.LayerKeysAddWithoutDuplicates(surfaceKey)
                                End If
                                If FEDataSource.SDSliceEntity IsNot Nothing Then
                                    FEDataSource.SDSliceEntity.LayerKeysAddWithoutDuplicates(surfaceKey)
                                End If
                            Else
                                FEDataSource.PiezometricSurfaces(FEDataSource.PiezometricSurfaces.Count - 1).Visible = False
                            End If
                        End If
                    End If
                End If
            Next

            ' Water tables follow the piezometric pattern, but on a match the visibility is copied
            ' from the surface's ShowSurface. The first matching region ends the whole scan
            ' through the check after the layer loop.
            Dim wTableCount As Integer = If(FEDataSource.WaterTable3DInfoList IsNot Nothing, FEDataSource.WaterTable3DInfoList.Count - 1, -1)
            For indx As Integer = 0 To wTableCount
                Dim waterTableData As OneSurface = FEDataSource.WaterTable3DInfoList.Item(indx)
                If waterTableData IsNot Nothing AndAlso waterTableData.Key = 0 Then waterTableData.Key = FEDataSource.GetUniqueIndexID()

                'THIS IS A VALID CONDITION
                Dim surfaceKey As Integer = waterTableData.Key
                If surfaceKey < 0 Then surfaceKey = FEDataSource.GetUniqueIndexID()

                Dim aGeomV As GeometryNode = Nothing
                aGeomV = GeometryNodeFromSurface(FEDataSource, Nothing, waterTableData, "WaterTable", disableDisplay, surfaceKey)

                If aGeomV IsNot Nothing Then
                    FEDataSource.WaterTableEntities.Add(aGeomV)
                    If FEDataSource.WaterTableEntities(FEDataSource.WaterTableEntities.Count - 1) IsNot Nothing Then
                        CType(FEDataSource.WaterTableEntities(FEDataSource.WaterTableEntities.Count - 1), FilledEntity).LineKey = 199
                        If waterTableData.ShowTranslucency Then
                            CType(FEDataSource.WaterTableEntities(FEDataSource.WaterTableEntities.Count - 1), FilledEntity).FillColor =
                        Color.FromArgb(CInt((255.0! * waterTableData.Alpha)), CType(FEDataSource.WaterTableEntities(FEDataSource.WaterTableEntities.Count - 1), FilledEntity).FillColor)
                        Else
                            CType(FEDataSource.WaterTableEntities(FEDataSource.WaterTableEntities.Count - 1), FilledEntity).FillColor =
                        Color.FromArgb(255, CType(FEDataSource.WaterTableEntities(FEDataSource.WaterTableEntities.Count - 1), FilledEntity).FillColor)
                        End If
                        Dim usedInModel As Boolean = False
                        For rgnInd As Integer = FEDataSource.RegionInfoList.Count - 1 To 0 Step -1
                            Dim rgn As OneRegion = CType(FEDataSource.RegionInfoList(rgnInd), OneRegion)
                            ' This branch needs the region to have piezo numbers, and it reads the
                            ' type list at the same indexes, so RegionLayer_WaterPiezoType must be
                            ' at least as long as RegionLayer_WaterPiezoNumber.
                            If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA AndAlso rgn.RegionLayer_WaterPiezoNumber IsNot Nothing AndAlso rgn.RegionLayer_WaterPiezoNumber.Count > 0 Then
                                For sInd As Integer = 0 To rgn.RegionLayer_WaterPiezoNumber.Count - 1
                                    ' For EVNERA a region layer of type WATER_TABLE is required,
                                    ' whatever its number. For other software, the first region is
                                    ' enough once the water table line is shown.
                                    If FEDataSource.Has_WaterTableLine() AndAlso rgn.RegionLayer_WaterPiezoType(sInd) = SVSFEModels.GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE Then
                                        FEDataSource.WaterTableEntities(FEDataSource.WaterTableEntities.Count - 1).Visible =
                        FEDataSource.WaterTable3DInfoList.Item(indx).ShowSurface
                                        usedInModel = True
                                        Exit For
                                    End If
                                Next
                            Else
                                If FEDataSource.Has_WaterTableLine() Then
                                    FEDataSource.WaterTableEntities(FEDataSource.WaterTableEntities.Count - 1).Visible =
                        FEDataSource.WaterTable3DInfoList.Item(indx).ShowSurface
                                    usedInModel = True
                                    Exit For
                                End If
                            End If
                            If usedInModel Then Exit For
                        Next
                        If usedInModel Then
                            If FEDataSource.XZSliceEntity IsNot Nothing Then
                                FEDataSource.XZSliceEntity.LayerKeysAddWithoutDuplicates(surfaceKey)
                            End If
                            If FEDataSource.YZSliceEntity IsNot Nothing Then
                                FEDataSource.YZSliceEntity.LayerKeysAddWithoutDuplicates(surfaceKey)
                            End If
                            If FEDataSource.SDSliceEntity IsNot Nothing Then
                                FEDataSource.SDSliceEntity.LayerKeysAddWithoutDuplicates(surfaceKey)
                            End If
                        Else
                            ' A water table is hidden when it is unused, when there are no
                            ' regions, or when Has_WaterTableLine is False.
                            FEDataSource.WaterTableEntities(FEDataSource.WaterTableEntities.Count - 1).Visible = False
                        End If

                    End If
                End If
            Next

            ' Final water tables are appended to WaterTableEntities after the ordinary ones and
            ' tagged WaterTableFinal, so their names differ from the ordinary entries.
            If FEDataSource.GlobalModelSettings.SlopeAnalysisSettings IsNot Nothing AndAlso FEDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDown Then
                'process Final Water Tables
                Dim wTableCountFinal As Integer = If(FEDataSource.WaterTable3DInfoList_Final IsNot Nothing, FEDataSource.WaterTable3DInfoList_Final.Count - 1, -1)
                For indx As Integer = 0 To wTableCountFinal
                    Dim waterTableData As OneSurface = FEDataSource.WaterTable3DInfoList_Final.Item(indx)
                    If waterTableData IsNot Nothing AndAlso waterTableData.Key = 0 Then waterTableData.Key = FEDataSource.GetUniqueIndexID()

                    'THIS IS A VALID CONDITION
                    Dim surfaceKey As Integer = waterTableData.Key
                    If surfaceKey < 0 Then surfaceKey = FEDataSource.GetUniqueIndexID()
                    Dim aGeomV As GeometryNode = Nothing

                    Const surfaceNameTag As String = "WaterTableFinal"

                    ' The index is taken before Add, so it addresses the entity about to be
                    ' appended: with 2 ordinary water tables, the first final one lands at index
                    ' 2.
                    Dim waterTableEntityIndex As Integer = FEDataSource.WaterTableEntities.Count
                    aGeomV = GeometryNodeFromSurface(FEDataSource, Nothing, waterTableData, surfaceNameTag, disableDisplay, surfaceKey)

                    If aGeomV IsNot Nothing Then
                        FEDataSource.WaterTableEntities.Add(aGeomV)
                        If FEDataSource.WaterTableEntities(waterTableEntityIndex) IsNot Nothing Then
                            CType(FEDataSource.WaterTableEntities(waterTableEntityIndex), FilledEntity).LineKey = 199
                            If waterTableData.ShowTranslucency Then
                                CType(FEDataSource.WaterTableEntities(waterTableEntityIndex), FilledEntity).FillColor =
                            Color.FromArgb(CInt((255.0! * waterTableData.Alpha)), CType(FEDataSource.WaterTableEntities(waterTableEntityIndex), FilledEntity).FillColor)
                            Else
                                CType(FEDataSource.WaterTableEntities(waterTableEntityIndex), FilledEntity).FillColor =
                            Color.FromArgb(255, CType(FEDataSource.WaterTableEntities(waterTableEntityIndex), FilledEntity).FillColor)
                            End If
                            Dim usedInModel As Boolean = False

                            ' Uses the same usage rule as the ordinary water tables, with
                            ' visibility taken from the Final list's ShowSurface.
                            For rgnInd As Integer = FEDataSource.RegionInfoList.Count - 1 To 0 Step -1
                                Dim rgn As OneRegion = CType(FEDataSource.RegionInfoList(rgnInd), OneRegion)
                                If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA AndAlso rgn.RegionLayer_WaterPiezoNumber IsNot Nothing AndAlso rgn.RegionLayer_WaterPiezoNumber.Count > 0 Then
                                    For sInd As Integer = 0 To rgn.RegionLayer_WaterPiezoNumber.Count - 1
                                        If FEDataSource.Has_WaterTableLine() AndAlso rgn.RegionLayer_WaterPiezoType(sInd) = SVSFEModels.GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE Then
                                            FEDataSource.WaterTableEntities(waterTableEntityIndex).Visible = FEDataSource.WaterTable3DInfoList_Final.Item(indx).ShowSurface
                                            usedInModel = True
                                            Exit For
                                        End If
                                    Next
                                Else
                                    If FEDataSource.Has_WaterTableLine() Then
                                        FEDataSource.WaterTableEntities(waterTableEntityIndex).Visible = FEDataSource.WaterTable3DInfoList_Final.Item(indx).ShowSurface
                                        usedInModel = True
                                        Exit For
                                    End If
                                End If
                                If usedInModel Then Exit For
                            Next
                            If usedInModel Then
                                If FEDataSource.XZSliceEntity IsNot Nothing Then
                                    FEDataSource.XZSliceEntity.LayerKeysAddWithoutDuplicates(surfaceKey)
                                End If
                                If FEDataSource.YZSliceEntity IsNot Nothing Then
                                    FEDataSource.YZSliceEntity.LayerKeysAddWithoutDuplicates(surfaceKey)
                                End If
                                If FEDataSource.SDSliceEntity IsNot Nothing Then
                                    FEDataSource.SDSliceEntity.LayerKeysAddWithoutDuplicates(surfaceKey)
                                End If
                            Else
                                FEDataSource.WaterTableEntities(waterTableEntityIndex).Visible = False
                            End If
                        End If
                    End If
                Next
            End If
        End If
        ' The cache is rebuilt even for 2D models, where the lists were left untouched.
        FEDataSource.RebuildEntityLookupCache()
    End Sub

    ''' <summary>
    ''' Builds one GeometryNode per model surface in parallel and appends them, or the back-end
    ''' volume's nodes, to SurfaceEntities. In the legacy path it then clamps DATA surfaces against
    ''' their neighbours. SurfaceEntities is appended to, not cleared, and the clamping indexes it
    ''' by surface position, so it must be empty on entry for its indexes to match SurfaceInfoList.
    ''' </summary>
    Public Sub UpdateGeometrySurfaceEntities(FEDataSource As SYMENIAFrontEndModelSource,
                                             disableDisplay As Boolean, Optional ByRef frontEndSurfaces As List(Of GeometryNode) = Nothing)
        'fill in the surfaces
        Dim MEMORY_CONSTANT_THAT_MUST_NOT_CHANGE As Integer = 53000
        ' The array is sized to the surface count; with no surfaces, .Last below throws, so at
        ' least one surface is required.
        Dim surfaceGeodes(FEDataSource.SurfaceInfoList.Count - 1) As GeometryNode
        Dim mbb As BoundingBox3d = FEDataSource.ModelGeometricBoundingBox

        ' Each iteration writes only its own array slot, so results come back in surface order
        ' however the work is scheduled. Keys are s + 1 + 53000: surface 0 gets 53001 and surface
        ' 4 gets 53005. Each surface must yield a node, because selection is then set on it.
        Parallel.For(0, surfaceGeodes.Length, New ParallelOptions With {.MaxDegreeOfParallelism = Environment.ProcessorCount},
            Sub(s)
                surfaceGeodes(s) = GeometryNodeFromSurface(FEDataSource, mbb, FEDataSource.SurfaceInfoList(s), "Geometry", disableDisplay, s + 1 + MEMORY_CONSTANT_THAT_MUST_NOT_CHANGE)
                '''------------------------------------------------------------------------------------
                ''' This code disables all selection modes for the surfaces defiined by the data files
                '''----------------------------------------------------------------------------------- 
                surfaceGeodes(s).SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = False
            End Sub)

        ' The last entry of SurfaceInfoList is taken as the top; the clamping below also treats
        ' index order as bottom to top.
        FEDataSource.OriginalTopSurfaceEntity = surfaceGeodes.Last

        If frontEndSurfaces IsNot Nothing Then frontEndSurfaces.AddRange(surfaceGeodes)

        ' Refreshes the back-end volume's key-to-node links before the GeometryNode of its
        ' surfaces is read below.
        If FEDataSource.ModelVolumeBackend(-1) IsNot Nothing Then
            RecalculateVolumeLinks(FEDataSource, FEDataSource.ModelVolumeBackend(-1))
        End If
        ' When the current volume is the back-end one, its nodes go into SurfaceEntities position
        ' by position, with the front-end node used wherever the back end has none. The front-end
        ' nodes are hidden, removed from HandledByRecalculateSystem and moved into
        ' InternalEntities. RemoveByKey runs first, so a repeat call replaces them rather than
        ' adding copies.
        If FEDataSource.ModelVolumeCurrent IsNot Nothing AndAlso FEDataSource.ModelVolumeCurrent Is FEDataSource.ModelVolumeBackend(-1) Then
            Dim sIndx As Integer = -1
            For Each surface In FEDataSource.ModelVolumeBackend(-1).Surfaces
                sIndx += 1
                Dim gNode As GeometryNode = surface.GeometryNode
                If gNode IsNot Nothing Then
                    gNode.DisableAllSelection()
                    gNode.RebuildGeometryCache()
                    FEDataSource.SurfaceEntities.Add(gNode)
                Else
                    FEDataSource.SurfaceEntities.Add(surfaceGeodes(sIndx))
                End If
            Next
            For Each item As GeometryNode In surfaceGeodes
                item.Visible = False
                item.HandledByRecalculateSystem = False
                FEDataSource.InternalEntities.RemoveByKey(item.Key)
                FEDataSource.InternalEntities.Add(item)
            Next
        Else
            For Each item As GeometryNode In surfaceGeodes
                FEDataSource.SurfaceEntities.Add(item)
            Next

            ' Otherwise the front-end nodes are used, and any back-end surface nodes have their
            ' caches rebuilt but are kept hidden.
            If FEDataSource.ModelVolumeBackend(-1) IsNot Nothing AndAlso FEDataSource.ModelVolumeBackend(-1).Surfaces IsNot Nothing Then
                For Each item In (From s In FEDataSource.ModelVolumeBackend(-1).Surfaces Where s.GeometryNode IsNot Nothing)
                    item.GeometryNode.RebuildGeometryCache()
                    item.GeometryNode.Visible = False
                Next
            End If
        End If

        '''-------------------------------------------------------------------------------------------------------------
        ''' Need to perform this only for the legacy System since we UPGRADED the BEMesh process and added a constructor to 
        ''' internally build these 3 dimension surfaces from the DEM info for SVSolid (Nov 2014).
        '''-------------------------------------------------------------------------------------------------------------
        If Not (GlobalSettings.IsBackEnd AndAlso FEDataSource.IsBackendModelVolumeValid()) Then
            ' Min clamp, bottom to top from index 1: each grid node of a DATA surface with a
            ' SURFACE-based minimum is raised to at least the surface below plus the separation. A
            ' current Z of 10 over a constant surface at 12, with separation 0.5, gives 12.5.
            ' Values are read from GridZCurrent and written to GridZ.
            For indx As Integer = 1 To FEDataSource.SurfaceInfoList.Count - 1
                Dim currentS As OneSurface = CType(FEDataSource.SurfaceInfoList(indx), OneSurface)

                If currentS.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
                    If currentS.IncludeMin Then
                        If (currentS.MinOption = GeneralDEF.SURFACE_MAX_MIN_OPTION.SURFACE OrElse (currentS.MinOption = GeneralDEF.SURFACE_MAX_MIN_OPTION.SURFACE_AND_SEPARATION)) Then
                            Dim sep As Double = 0
                            ' The separation applies only with SURFACE_AND_SEPARATION and a valid
                            ' coordinate; otherwise it stays 0.
                            If (currentS.MinOption = GeneralDEF.SURFACE_MAX_MIN_OPTION.SURFACE_AND_SEPARATION) AndAlso General.IsValidCoordinate(currentS.SeparationMin) Then sep = currentS.SeparationMin
                            Dim g As GeometryNode = CType(FEDataSource.SurfaceEntities(indx), GeometryNode)
                            For xind As Integer = 0 To g.GridXCurrent.Count - 1
                                For yind As Integer = 0 To g.GridYCurrent.Count - 1
                                    If FEDataSource.SurfaceInfoList(indx - 1).SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT Then
                                        ' Grids are stored row by row along X, so node (xind,
                                        ' yind) sits at yind times nx plus xind: with nx = 4, xind
                                        ' 1 and yind 2 the index is 9. A CONSTANT neighbour gives
                                        ' its constant; any other neighbour is sampled from its
                                        ' entity.
                                        g.GridZ(yind * g.GridXCurrent.Count + xind) = Math.Max(g.GridZCurrent(yind * g.GridXCurrent.Count + xind), FEDataSource.SurfaceInfoList(indx - 1).SurfaceConstant + sep)
                                    Else
                                        g.GridZ(yind * g.GridXCurrent.Count + xind) = Math.Max(g.GridZCurrent(yind * g.GridXCurrent.Count + xind), CType(FEDataSource.SurfaceEntities(indx - 1), GeometryNode).GetInterpolatedElevation(g.GridXCurrent(xind), g.GridYCurrent(yind), False) + sep)
                                    End If
                                Next yind
                            Next xind
                            g.RebuildGeometryCache()
                            g = Nothing
                        End If
                    End If
                End If
            Next indx

            ' Max clamp, top to bottom from the second-highest surface: each node is lowered to at
            ' most the surface above minus the separation, so 30 under a constant 28 with
            ' separation 1 becomes 27.
            For indx As Integer = FEDataSource.SurfaceInfoList.Count - 2 To 0 Step -1
                Dim currentS As OneSurface = CType(FEDataSource.SurfaceInfoList(indx), OneSurface)
                If currentS.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
                    If currentS.IncludeMax Then
                        If (currentS.MaxOption = GeneralDEF.SURFACE_MAX_MIN_OPTION.SURFACE OrElse (currentS.MaxOption = GeneralDEF.SURFACE_MAX_MIN_OPTION.SURFACE_AND_SEPARATION)) Then
                            Dim sep As Double = 0
                            If (currentS.MaxOption = GeneralDEF.SURFACE_MAX_MIN_OPTION.SURFACE_AND_SEPARATION) AndAlso General.IsValidCoordinate(currentS.SeparationMax) Then sep = currentS.SeparationMax
                            Dim g As GeometryNode = CType(FEDataSource.SurfaceEntities(indx), GeometryNode)
                            For xind As Integer = 0 To g.GridXCurrent.Count - 1
                                For yind As Integer = 0 To g.GridYCurrent.Count - 1
                                    If FEDataSource.SurfaceInfoList(indx + 1).SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT Then
                                        g.GridZ(yind * g.GridXCurrent.Count + xind) = Math.Min(g.GridZCurrent(yind * g.GridXCurrent.Count + xind), FEDataSource.SurfaceInfoList(indx + 1).SurfaceConstant - sep)
                                    Else
                                        g.GridZ(yind * g.GridXCurrent.Count + xind) = Math.Min(g.GridZCurrent(yind * g.GridXCurrent.Count + xind), CType(FEDataSource.SurfaceEntities(indx + 1), GeometryNode).GetInterpolatedElevation(g.GridXCurrent(xind), g.GridYCurrent(yind), False) - sep)
                                    End If
                                Next yind
                            Next xind
                            g.RebuildGeometryCache()
                            g = Nothing
                        End If
                    End If
                End If
            Next indx
        End If
    End Sub

    ''' <summary>
    ''' Disposes and removes the previous weak-surface entities, then in 3D builds one per
    ''' Specified_GeneralSurfaceList entry. Each is given a fresh unique key, so keys change on
    ''' every call. The lookup cache is rebuilt after each step, so disposed keys stop resolving and
    ''' new ones start to.
    ''' </summary>
    Public Sub UpdateWeakSurfaces(dataSrc As SYMENIAFrontEndModelSource, disableDisplay As Boolean)
        'clear the old ones
        If dataSrc.SlopeSurfaceEntities IsNot Nothing Then
            dataSrc.SlopeSurfaceEntities.DisposeEntitiesRecursive(False, True, True)
            dataSrc.SlopeSurfaceEntities.Clear()
            dataSrc.RebuildEntityLookupCache()
        End If

        'recalculate the new ones
        If dataSrc.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso dataSrc.slpSlope3D IsNot Nothing AndAlso dataSrc.slpSlope3D.Specified_GeneralSurfaceList IsNot Nothing Then
            'Weak Layers
            For Each gs In dataSrc.slpSlope3D.Specified_GeneralSurfaceList
                dataSrc.SlopeSurfaceEntities.Add(GeometryNodeFromSurface(dataSrc, Nothing, gs, "GeneralSpecified", disableDisplay, dataSrc.GetUniqueIndexID))
            Next

            dataSrc.RebuildEntityLookupCache()

        End If

    End Sub

    ''' <summary>
    ''' Turns a OneSurface into a GeometryNode according to SurfaceOption. CONSTANT and
    ''' RELATIVE_EXPRESSION give a flat rectangle over a bounding box, DATA and MIXED give a grid,
    ''' MESH gives a triangle mesh, and RELATIVE recurses. Missing grids or a rejected relative
    ''' reference return Nothing, and an unknown option throws. key becomes the node key and, when
    ''' non-negative, its LineKey too.
    ''' </summary>
    Public Function GeometryNodeFromSurface(FEDataSource As SYMENIAFrontEndModelSource,
                                            bb As BoundingBox3d, surface As OneSurface, entityNameTag As String,
                                            disableDisplay As Boolean, Optional key As Integer = -1) As GeometryNode
        Dim theName As String = surface.CurrentSurfaceName
        'Used to label surfaces to be more descriptive
        If Not String.IsNullOrEmpty(entityNameTag) Then theName = theName & "_" & entityNameTag
        ' Only the four water and weak-surface tags mark a surface as outside the model stack. Any
        ' other tag, including Geometry and TensionCrack used in this module, is treated as a
        ' model surface and follows the Elevation display mode.
        Dim isTopLayerDefinedFromSurfaceList As Boolean = Not (entityNameTag = "Piezometric" OrElse entityNameTag = "WaterTable" OrElse entityNameTag = "GeneralSpecified" OrElse entityNameTag = "WaterTableFinal")

        ' ShowWhileEditing turns both fill and grid on, but the Elevation display mode then
        ' switches both off again for model surfaces.
        Dim fillSurface As Boolean = surface.FillSurface OrElse surface.ShowWhileEditing
        Dim showGrid As Boolean = surface.ShowGrid OrElse surface.ShowWhileEditing

        If isTopLayerDefinedFromSurfaceList AndAlso FEDataSource.ActiveTopSurfaceDisplayMode = SYMENIAFrontEndModelSource.TopSurfaceDisplayModes.Elevation Then
            fillSurface = False
            showGrid = False
        End If

        'Use model parameter if the surfaces do not provide their own.
        If bb Is Nothing Then bb = FEDataSource.ModelGeometricBoundingBox
        Dim alpha As Integer = 255
        ' Alpha 0.4 gives CInt(102.0) = 102; a surface that is not translucent stays at 255.
        If surface.ShowTranslucency Then alpha = CInt(surface.Alpha * 255.0!)
        Dim fillColor As Color = Color.FromArgb(alpha, CType(surface.FillingColor.R, Integer), CType(surface.FillingColor.G, Integer), CType(surface.FillingColor.B, Integer))

        Select Case surface.SurfaceOption
            Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT
                ' A box with any Min above Max is treated as empty. The fallback is the data
                ' source BoundingBox with its percentage margin trimmed from each side: DeltaX 120
                ' with margin 10 gives an inner width of 120 / 1.2 = 100, so 10 comes off each
                ' end. If that is still empty, WorldCoordinateBox is used.
                If bb.MinX > bb.MaxX OrElse bb.MinY > bb.MaxY OrElse bb.MinZ > bb.MaxZ Then
                    Dim sbb As New BoundingBox3d(FEDataSource.BoundingBox)
                    'add the margins (this needs to be set from the region bounding box values
                    If sbb.MinX < sbb.MaxX AndAlso sbb.MinY < sbb.MaxY AndAlso sbb.MinZ < sbb.MaxZ AndAlso FEDataSource.BoundingBoxMargin > 0.0 Then
                        Dim deltaBB As Double = sbb.DeltaX / (1 + 2 * FEDataSource.BoundingBoxMargin / 100.0)
                        Dim marginBB As Double = (sbb.DeltaX - deltaBB) / 2.0!
                        sbb.MinX += marginBB
                        sbb.MaxX -= marginBB
                        deltaBB = sbb.DeltaY / (1 + 2 * FEDataSource.BoundingBoxMargin / 100.0)
                        marginBB = (sbb.DeltaY - deltaBB) / 2.0!
                        sbb.MinY += marginBB
                        sbb.MaxY -= marginBB
                        deltaBB = sbb.DeltaZ / (1 + 2 * FEDataSource.BoundingBoxMargin / 100.0)
                        marginBB = (sbb.DeltaZ - deltaBB) / 2.0!
                        sbb.MinZ += marginBB
                        sbb.MaxZ -= marginBB
                    End If
                    bb = sbb
                End If
                If bb.MinX > bb.MaxX OrElse bb.MinY > bb.MaxY OrElse bb.MinZ > bb.MaxZ Then
                    bb = New BoundingBox3d(FEDataSource.WorldCoordinateBox)
                End If
                ' The four corners at the constant elevation run around the box in order, forming
                ' a closed rectangle.
                Dim p3d As New Polygon3d From
                {
                    New Vector3d(bb.MinX, bb.MinY, surface.SurfaceConstant), New Vector3d(bb.MaxX, bb.MinY, surface.SurfaceConstant),
                    New Vector3d(bb.MaxX, bb.MaxY, surface.SurfaceConstant), New Vector3d(bb.MinX, bb.MaxY, surface.SurfaceConstant)
                }
                Dim geomNode As GeometryNode = New GeometryNode(key, theName, GeometryNode.GEOMETRY_DATA_TYPE.POLYGON, p3d)
                geomNode.UsePaletteColor = False
                geomNode.FillColor = fillColor
                geomNode.Visible = surface.ShowSurface
                geomNode.ShowFill = fillSurface
                geomNode.ShowLines = showGrid
                geomNode.SelectionModeEnabled(GeneralDEF.SelectionMode.Points) = True
                geomNode.SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
                'add stuff
                geomNode.DisableGfx = disableDisplay
                ' The default key of -1 leaves LineKey unchanged.
                If key > -1 Then geomNode.LineKey = key
                geomNode.RebuildGeometryCache()
                Return geomNode
            Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.MIXED, GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA
                ' A surface lacking any of its X, Y or Z grid lists yields no node.
                If IsNothing(surface.GridXs) OrElse IsNothing(surface.GridYs) OrElse IsNothing(surface.GridZs) Then
                    Return Nothing
                Else
                    '''----------------------------------------------------------------------------------
                    '''  This code prevents roundoff errors from introducing mixed gpsXY/gpsBoundary values
                    ''' which can affect the MergeGeometry code.... fancy way of reducing code complexity
                    '''----------------------------------------------------------------------------------
                    Dim gx As New List(Of Double)(surface.GridXs.Count)
                    For inx = 0 To surface.GridXs.Count - 1
                        ' Coordinates are rounded to three decimals, so 12.34567 becomes 12.346.
                        gx.Add(Math.Round(surface.GridXs(inx), 3))
                    Next
                    Dim gy As New List(Of Double)(surface.GridYs.Count)
                    For inx = 0 To surface.GridYs.Count - 1
                        gy.Add(Math.Round(surface.GridYs(inx), 3))
                    Next
                    ''' We need to sort out this Min/Max stuff for surfaces based on constant/data.....(not surfaces defined by other surfaces yet...use
                    ''' existing code for that for the time being)
                    Dim gz As New List(Of Double)(surface.GridZs.Count)
                    For inx = 0 To surface.GridZs.Count - 1
                        Dim gVal As Double = surface.GridZs(inx).Z
                        ' ModifierMin acts as a floor and ModifierMax as a ceiling. The ceiling is
                        ' applied last, so it wins when the two conflict: Z 5 with floor 7 and
                        ' ceiling 6 gives 6.
                        If surface.IncludeMin AndAlso surface.MinOption = GeneralDEF.SURFACE_MAX_MIN_OPTION.CONSTANT_OR_EXPRESSION Then
                            gVal = Math.Max(gVal, surface.ModifierMin)
                        End If
                        If surface.IncludeMax AndAlso surface.MaxOption = GeneralDEF.SURFACE_MAX_MIN_OPTION.CONSTANT_OR_EXPRESSION Then
                            gVal = Math.Min(gVal, surface.ModifierMax)
                        End If
                        gz.Add(gVal)
                    Next
                    Dim geomNode As New GeometryNode(key, theName, gx, gy, gz)
                    geomNode.UsePaletteColor = False
                    geomNode.FillColor = fillColor
                    geomNode.Visible = surface.ShowSurface
                    geomNode.ShowFill = fillSurface
                    geomNode.ShowLines = showGrid
                    geomNode.SelectionModeEnabled(GeneralDEF.SelectionMode.Points) = True
                    geomNode.SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
                    'add stuff
                    geomNode.DisableGfx = disableDisplay
                    If key > -1 Then geomNode.LineKey = key
                    geomNode.RebuildGeometryCache()
                    Return geomNode
                End If
            Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH
                ' Mesh nodes and indexes are passed through as stored; no bounding box or clamping
                ' applies.
                Dim geomNode As New GeometryNode(key, theName, surface.MeshNodes, surface.MeshIndexes)
                geomNode.UsePaletteColor = False
                geomNode.FillColor = fillColor 'surface.Textured...not used here...so use FillColor
                geomNode.Visible = surface.ShowSurface
                geomNode.ShowFill = fillSurface
                geomNode.ShowLines = showGrid
                geomNode.SelectionModeEnabled(GeneralDEF.SelectionMode.Points) = True
                geomNode.SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
                If key > -1 Then geomNode.LineKey = key
                'add stuff
                geomNode.DisableGfx = disableDisplay
                geomNode.RebuildGeometryCache()
                Return geomNode
            Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.RELATIVE
                ' Only a direct self-reference and IDs above Count are rejected. The ID
                ' counts from 1, and the referenced surface may itself be RELATIVE, in which case
                ' it is followed further.
                If surface.RelativeSurfaceID = surface.SurfaceID OrElse surface.RelativeSurfaceID > FEDataSource.SurfaceInfoList.Count Then
                    Return Nothing
                Else
                    ' The recursion keeps this call's key and tag, but the name, colour and
                    ' display flags come from the referenced surface, because they are recomputed
                    ' from it.
                    Return GeometryNodeFromSurface(FEDataSource, bb, CType(FEDataSource.SurfaceInfoList(surface.RelativeSurfaceID - 1), OneSurface), entityNameTag, disableDisplay, key)
                End If
            Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.RELATIVE_EXPRESSION
                ' The passed box is ignored. A copy of ModelGeometricBoundingBox is used, with the
                ' same empty-box fallbacks as CONSTANT.
                bb = New BoundingBox3d(FEDataSource.ModelGeometricBoundingBox)
                If bb.MinX > bb.MaxX OrElse bb.MinY > bb.MaxY OrElse bb.MinZ > bb.MaxZ Then
                    Dim sbb As New BoundingBox3d(FEDataSource.BoundingBox)
                    'add the margins (this needs to be set from the region bounding box values
                    If sbb.MinX < sbb.MaxX AndAlso sbb.MinY < sbb.MaxY AndAlso sbb.MinZ < sbb.MaxZ AndAlso FEDataSource.BoundingBoxMargin > 0.0 Then
                        Dim deltaBB As Double = sbb.DeltaX / (1 + 2 * FEDataSource.BoundingBoxMargin / 100.0)
                        Dim marginBB As Double = (sbb.DeltaX - deltaBB) / 2.0!
                        sbb.MinX += marginBB
                        sbb.MaxX -= marginBB
                        deltaBB = sbb.DeltaY / (1 + 2 * FEDataSource.BoundingBoxMargin / 100.0)
                        marginBB = (sbb.DeltaY - deltaBB) / 2.0!
                        sbb.MinY += marginBB
                        sbb.MaxY -= marginBB
                        deltaBB = sbb.DeltaZ / (1 + 2 * FEDataSource.BoundingBoxMargin / 100.0)
                        marginBB = (sbb.DeltaZ - deltaBB) / 2.0!
                        sbb.MinZ += marginBB
                        sbb.MaxZ -= marginBB
                    End If
                    bb = sbb
                End If
                If bb.MinX > bb.MaxX OrElse bb.MinY > bb.MaxY OrElse bb.MinZ > bb.MaxZ Then
                    bb = New BoundingBox3d(FEDataSource.WorldCoordinateBox)
                End If
                Dim val As Double = 0.0
                ' Only a plain number is understood. TryParse uses the current culture and leaves
                ' val at 0 when the text does not parse, so any other expression gives a flat
                ' surface at elevation 0.
                Double.TryParse(surface.SurfaceMemoExpression, val)
                Dim p3d As New Polygon3d From
                {
                    New Vector3d(bb.MinX, bb.MinY, val), New Vector3d(bb.MaxX, bb.MinY, val),
                    New Vector3d(bb.MaxX, bb.MaxY, val), New Vector3d(bb.MinX, bb.MaxY, val)
                }
                Dim geomNode As New GeometryNode(key, theName, GeometryNode.GEOMETRY_DATA_TYPE.POLYGON, p3d)
                geomNode.UsePaletteColor = False
                geomNode.FillColor = fillColor
                geomNode.Visible = surface.ShowSurface
                geomNode.ShowFill = fillSurface
                geomNode.ShowLines = showGrid
                geomNode.SelectionModeEnabled(GeneralDEF.SelectionMode.Points) = True
                geomNode.SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
                'add stuff
                geomNode.DisableGfx = disableDisplay
                If key > -1 Then geomNode.LineKey = key
                geomNode.RebuildGeometryCache()
                Return geomNode
            Case Else
                Throw New IO.InvalidDataException("Unknown surface type.")
        End Select
    End Function

    ''' <summary>
    ''' Creates the model volume entity under key 50000 in InternalEntities only when ModelVolume is
    ''' Nothing. The cache is rebuilt before ModelVolume is read again to hide it in plan view. This
    ''' must run before BuildModelVolume, which uses ModelVolume without checking.
    ''' </summary>
    Public Sub EnsureModelVolumeExists(FEDataSource As SYMENIAFrontEndModelSource)
        If FEDataSource.ModelVolume Is Nothing Then
            FEDataSource.InternalEntities.Add(New ModelVolume(50000, "PRINOTEC LEModel")) 'create the new entity
            FEDataSource.RebuildEntityLookupCache()
            FEDataSource.ModelVolume.PerSceneVisibility = New Dictionary(Of SYMENIADataSource.DisplayView, Boolean) From {{SYMENIADataSource.DisplayView.PlanView, False}}
        End If
    End Sub

    ''' <summary>
    ''' Links the model volume to every region outline key and to one entry per surface, in
    ''' SurfaceInfoList order. feSurfaces must line up index by index with SurfaceInfoList, as the
    ''' list filled by UpdateGeometrySurfaceEntities does. CONSTANT surfaces and numeric
    ''' RELATIVE_EXPRESSION surfaces store an elevation instead of a key, and RecalculateVolumeLinks
    ''' then resolves the stored keys to nodes.
    ''' </summary>
    Public Sub BuildModelVolume(FEDataSource As SYMENIAFrontEndModelSource, feSurfaces As List(Of GeometryNode), showFrontEndGeometry As Boolean)
        Dim sInd As Integer = 1
        Dim mbb = New BoundingBox3d(FEDataSource.ModelGeometricBoundingBox)
        For rInd As Integer = 0 To FEDataSource.OriginalRegionEntities.Count - 1
            Dim r As GeometryNode = CType(FEDataSource.OriginalRegionEntities(rInd), GeometryNode)
            FEDataSource.ModelVolume.Regions.Add(New GeometryNodeKeyData(r.Key))
        Next
        For s = 0 To FEDataSource.SurfaceInfoList.Count - 1 Step sInd
            Dim theSurface As OneSurface = CType(FEDataSource.SurfaceInfoList(s), OneSurface)
            Dim parsedValue As Single
            If theSurface.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT Then
                FEDataSource.ModelVolume.Surfaces.Add(New GeometryNodeKeyData(theSurface.SurfaceConstant))
            ElseIf theSurface.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.RELATIVE_EXPRESSION AndAlso Single.TryParse(theSurface.SurfaceMemoExpression, parsedValue) Then
                FEDataSource.ModelVolume.Surfaces.Add(New GeometryNodeKeyData(CDbl(parsedValue)))
            Else
                FEDataSource.ModelVolume.Surfaces.Add(New GeometryNodeKeyData(feSurfaces(s).Key))
            End If
        Next

        FEDataSource.ModelVolume.Visible = showFrontEndGeometry 'FrontEnd => set
        FEDataSource.ModelVolume.RebuildGeometryCache()

        RecalculateVolumeLinks(FEDataSource, FEDataSource.ModelVolume)
    End Sub

    ''' <summary>
    ''' Returns True only if no layer of the region resolves to a soil. A region with fewer soil
    ''' entries than layers reuses its last entry: with 5 surfaces (4 layers) and 2 entries, layers
    ''' 0 to 3 read entries 0, 1, 1 and 1.
    ''' </summary>
    Private Function AllLayersInRegionAreVoid(FEDataSource As SYMENIAFrontEndModelSource, regionIndex As Integer) As Boolean
        Dim rgn As OneRegion = CType(FEDataSource.RegionInfoList(regionIndex), OneRegion)
        For surfaceInd As Integer = 0 To FEDataSource.SurfaceInfoList.Count - 2
            'layer iind corresponds with a bottom surface of surfaces
            Dim layerIndex As Integer = Math.Min(rgn.RegionLayerSoilIndex.Count - 1, surfaceInd)
            Dim soilKey As Integer = rgn.RegionLayerSoilIndex(layerIndex)
            If Not (FEDataSource.SoilByKey(RegionLayerStageSoilIndex(FEDataSource, rgn.RegionID - 1, layerIndex, soilKey, -1, True)) Is Nothing) Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Replaces each surface and region entry's GeometryNode with the entity now registered under
    ''' its key. It therefore needs an up-to-date lookup cache, and must run again whenever those
    ''' entities are rebuilt.
    ''' </summary>
    Private Sub RecalculateVolumeLinks(FEDataSource As SYMENIAFrontEndModelSource, mv As ModelVolume)
        With mv
            For Each item In .Surfaces
                item.GeometryNode = CType(FEDataSource.EntityFromKey(item.Key), GeometryNode)
            Next
            For Each item In .Regions
                item.GeometryNode = CType(FEDataSource.EntityFromKey(item.Key), GeometryNode)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the tension-crack display: a surface entity for BY_Surface, or a polyline draped
    ''' over the composite top surface for BY_Location. Crack data come from the back-end slope
    ''' source when running as back end with slope analysis, and from the front-end slope settings
    ''' otherwise. The list is cleared first, so the one new entity sits at index 0.
    ''' </summary>
    Public Sub UpdateTensionCrack_3D_Entities(FEDataSource As SYMENIAFrontEndModelSource, BEDataSource As SVSBEMesh.SYMENIAAcuMeshDataSource)
        'NOTE:: THE TENSION CRACK METHODS NEEDS TO BE VALIDATED WITH SOME DATA ITS RISKY, THERE IS A WAY TO CONSTRUCT A SURFACE 
        'WHICH IS NOT CLOSED, NOTE IF REALLY NEEDED WE COULD CONSTRUCT A 3D BOX SURFACE RIGHT AT THE LOCATION.

        If FEDataSource.slpSlope3D IsNot Nothing Then
            If FEDataSource.TensionCrackEntities IsNot Nothing Then
                FEDataSource.TensionCrackEntities.Clear()
            Else
                ' When the list is missing, a grouping entity is created under key 60032, and the
                ' cache is rebuilt before TensionCrackEntities is used below.
                FEDataSource.InternalEntities.Add(New GroupingEntity(60032, "Tension Cracks")) 'create the new entity
                FEDataSource.RebuildEntityLookupCache()
            End If
            Dim tensioCrack3D As New SVSFEModels.EvneRa.Common.Slope_DEF.Tension_Crack_3D
            If GlobalSettings.IsBackEnd AndAlso Not BEDataSource Is Nothing AndAlso Not BEDataSource.svBESlopeDataSource Is Nothing _
           AndAlso BEDataSource.SlopeBackEnd Then
                tensioCrack3D = BEDataSource.svBESlopeDataSource.TensionCracks_3D
            Else
                tensioCrack3D = FEDataSource.slpSlope3D.Tension_Crack
            End If
            If tensioCrack3D.TensionOption = SVSFEModels.EvneRa.Common.Constant.TENSION_CRACK_TYPE_3D.BY_Surface Then
                Dim crackTensionSurface As OneSurface = tensioCrack3D.TensionCrackSurface
                ' Returning here, or for an empty polyline below, skips the final
                ' RebuildEntityLookupCache.
                If crackTensionSurface Is Nothing Then Return
                ' Key 0 gets a unique ID stored on the crack surface; a negative key gets one for
                ' this pass only.
                If crackTensionSurface IsNot Nothing AndAlso crackTensionSurface.Key = 0 Then crackTensionSurface.Key = FEDataSource.GetUniqueIndexID()

                'THIS IS A VALID CONDITION
                Dim surfaceKey As Integer = crackTensionSurface.Key
                If surfaceKey < 0 Then surfaceKey = FEDataSource.GetUniqueIndexID()
                Dim geomNode As GeometryNode = Nothing
                geomNode = GeometryNodeFromSurface(FEDataSource, Nothing, crackTensionSurface,
                                                   "TensionCrack", False, surfaceKey)
                If geomNode IsNot Nothing Then
                    FEDataSource.TensionCrackEntities.Add(geomNode)
                    If FEDataSource.TensionCrackEntities(0) IsNot Nothing Then
                        Dim fEntity As FilledEntity = CType(FEDataSource.TensionCrackEntities(0), FilledEntity)
                        fEntity.LineKey = tensioCrack3D.LineKey
                        If crackTensionSurface.ShowTranslucency Then
                            fEntity.FillColor =
                Color.FromArgb(CInt((255.0! * crackTensionSurface.Alpha)), fEntity.FillColor)
                        Else
                            fEntity.FillColor =
            Color.FromArgb(255, fEntity.FillColor)
                        End If
                        fEntity.ShowFill = crackTensionSurface.FillSurface
                        fEntity.ShowLines = crackTensionSurface.ShowGrid
                        ' The crack is shown only when both the surface's ShowSurface and the
                        ' slope's blnTensionCrack flag are on. Fill and grid follow the surface's
                        ' own flags, without the ShowWhileEditing override.
                        fEntity.Visible = crackTensionSurface.ShowSurface AndAlso FEDataSource.slpSlope3D.blnTensionCrack
                    End If
                End If
            ElseIf FEDataSource.slpSlope3D.Tension_Crack.TensionOption = SVSFEModels.EvneRa.Common.Constant.TENSION_CRACK_TYPE_3D.BY_Location Then
                ' A new unique key is drawn on each call, and with it a new name made of
                ' TensionCrack_ and the key.
                Dim surfaceKey As Integer = FEDataSource.GetUniqueIndexID()
                Const surfaceNameTag As String = "TensionCrack_"
                Dim surfaceName As String = surfaceNameTag & surfaceKey
                If tensioCrack3D.tensionCrackPolyline Is Nothing OrElse CType(tensioCrack3D.tensionCrackPolyline, Points2).Count < 1 Then
                    Return
                End If

                Dim lineSegList As New List(Of LineSegment3)
                ' There is one point list per polyline segment: n vertices give n - 1 lists, and a
                ' single vertex gives an empty array, so no crack line is produced.
                Dim tmpList(CType(tensioCrack3D.tensionCrackPolyline, Points2).Count - 2) As List(Of Vec3)
                Dim bedrock As New List(Of Vec3)

                For n As Integer = 0 To CType(tensioCrack3D.tensionCrackPolyline, Points2).Count - 2
                    tmpList(n) = New List(Of Vec3)

                    Dim tcStartTemp As Vec2 = CType(tensioCrack3D.tensionCrackPolyline, Points2)(n)
                    Dim tcEndTemp As Vec2 = CType(tensioCrack3D.tensionCrackPolyline, Points2)(n + 1)

                    Dim tcStart As New Vec2(tcStartTemp.X, tcStartTemp.Y)
                    Dim tcEnd As New Vec2(tcEndTemp.X, tcEndTemp.Y)

                    Dim segmentIntersections As New SegmentIntersections
                    ' Each segment is split where it crosses triangles of the composite top
                    ' surface's cell tree. Every point, start, crossings and end, is then draped
                    ' onto the surface by interpolated elevation.
                    FEDataSource.CompositeTopSurface.cellTree.GetSegmentTriangleIntersections(tcStart, tcEnd,
                                                                                             segmentIntersections)

                    tmpList(n).Add(New Vec3(tcStart.X, tcStart.Y,
                                           FEDataSource.CompositeTopSurface.GetInterpolatedElevation(tcStart.X, tcStart.Y,
                                                                                                     False)))
                    For Each p As Vec2 In segmentIntersections.GetManagedResult()
                        'add point to the polylines this will also total the intersection code.
                        tmpList(n).Add(New Vec3(p.X, p.Y,
                                               FEDataSource.CompositeTopSurface.GetInterpolatedElevation(p.X, p.Y, False)))
                    Next
                    tmpList(n).Add(New Vec3(tcEnd.X, tcEnd.Y,
                                           FEDataSource.CompositeTopSurface.GetInterpolatedElevation(tcEnd.X, tcEnd.Y, False)))
                Next

                For Each l As List(Of Vec3) In tmpList
                    For lIdx = 0 To l.Count - 2
                        Dim start As Vec3 = l(lIdx)
                        Dim [end] As Vec3 = l(lIdx + 1)

                        ' Pieces with a NaN end, where the elevation is undefined, are dropped, so
                        ' a crack that leaves the surface breaks into gaps.
                        If Not MiscExtensions.IsNaN(start.Z) AndAlso Not MiscExtensions.IsNaN([end].Z) Then
                            lineSegList.Add(New LineSegment3(start, [end]))
                        End If
                    Next
                Next

                Dim p3d As New Polygon3d()
                Dim segPointList As New List(Of Vec3)

                ' Each piece contributes both of its endpoints, so interior points appear twice in
                ' the polyline: one segment with two crossings gives three pieces and six
                ' vertices.
                For lsIdx = 0 To lineSegList.Count - 1
                    segPointList.Add(lineSegList(lsIdx).StartPoint)
                    segPointList.Add(lineSegList(lsIdx).EndPoint)
                Next

                For Each p In segPointList
                    p3d.Add(New Vector3d(p.X, p.Y, p.Z))
                Next

                Dim geomNode As New GeometryNode(surfaceKey, surfaceName, GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE, p3d)

                If geomNode IsNot Nothing Then
                    FEDataSource.TensionCrackEntities.Add(geomNode)

                    If FEDataSource.TensionCrackEntities(0) IsNot Nothing Then
                        Dim g1 As FilledEntity = CType(FEDataSource.TensionCrackEntities(0), FilledEntity)
                        g1.ShowLines = True
                        g1.LineKey = tensioCrack3D.LineKey
                        ' The line shows only when both the crack's Show flag and blnTensionCrack
                        ' are on.
                        g1.Visible = tensioCrack3D.Show AndAlso FEDataSource.slpSlope3D.blnTensionCrack
                    End If
                End If
            Else
                ' Any other option adds nothing and leaves the list empty.
                Dim val As Integer = FEDataSource.slpSlope3D.Tension_Crack.TensionOption
            End If
            ' The rebuild makes the new crack key resolvable; it is reached only when neither
            ' early return was taken.
            FEDataSource.RebuildEntityLookupCache()
        End If
    End Sub
End Module
End Namespace
