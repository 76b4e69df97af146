' Imports model files into the front-end model data source, creates new 2D slope models, and
' switches the thread's UI culture. LoadModel reads a file with the template reader, accepts only
' single-process standard 2D models, sets the global software ID and the shared SlipPlane 3D flag,
' then hands off to Recalculate. The private Recalculate and Populate routines rebuild derived
' front-end entities from the list data held in svFEModelDataSource: grouping containers,
' contoured regions, feature lines, water tables and external loads. After each batch of additions
' they call RebuildEntityLookupCache so that lookups by key can find the new entities.
' CreateNew2DEvneRaModel builds a fresh model in memory and Generate2DModel stamps and writes it,
' while the culture helpers share OriginalCulture so RestoreOriginalUICulture can undo the last
' change.
Imports System.IO
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Interfaces
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SYMENIAArtWork
Imports SYMENIA.SYMENIAArtWork.Enum
Imports SYMENIA.SYMENIABaseClass
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SYMENIAEntities.FileEntityHelper
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.S2D
Imports SYMENIA.SVSFEModels.SYMENIAProjectAndModel
Imports SYMENIA.Model
Imports SYMENIA.View
Imports SYMENIA.NetApi
Imports System.Globalization
Imports System.Threading

Partial Module RenleLor
    ''' <summary>
    ''' One instance for the whole module, created on first use of the module and never replaced
    ''' because the field is ReadOnly.
    ''' </summary>
    Friend ReadOnly Plax As New PrinotecDotNet_API
    ''' <summary>
    ''' Holds the UI culture that was in effect before the last ChangeUICultureTo call; Nothing
    ''' means there is nothing to restore, which RestoreOriginalUICulture checks before it assigns
    ''' anything.
    ''' </summary>
    Private OriginalCulture As CultureInfo = Nothing

    ''' <summary>
    ''' Reads fileName into model and prepares it for use. ModelImporter is set before the read, so
    ''' the flag is already in place while ReadWithTemplate runs. Both rejections below throw
    ''' InvalidDataException after the read has filled model, so in that case the caller's model
    ''' object still holds the data that was read.
    ''' </summary>
    Sub LoadModel(fileName As String, model As LanroRenModel)
        model.ModelImporter = True
        model.ReadWithTemplate(fileName)

        ' The system type comes from the file that was just read, so this check can only take
        ' place after ReadWithTemplate.
        Select Case model.svFEModelDataSource.SystemType
            Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
                ' This version of the importer does not support multiprocess models.
                If model.svFEModelDataSource.ModelProcessDetailsList.Count > 1 Then
                    ' A model whose ModelProcessDetailsList holds two or more entries is refused,
                    ' while one or zero entries pass.
                    Throw New InvalidDataException("Only single-process models are supported by the importer at this time.")
                End If

                ' Set the global software ID.  This should be reworked eventually and driven off the model settings.
                GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA

                ' Update interfaces
                model.svFEModelDataSource.RebuildEntityLookupCache()
                ' Is3D is assigned through the SlipPlane type name, so it is shared state for
                ' later code in the process. It is true only when SolrotorMode is
                ' ThreeDimensional, even though the system type on this path is always
                ' TWO_DIMMENSION. The lookup cache is rebuilt before this line and before
                ' Recalculate runs.
                SlipPlane.Is3D = model.svFEModelDataSource.SolrotorMode = SOLROTORModes.ThreeDimensional

                ' Recalculate model
                Recalculate(model)

            ' Every system type other than TWO_DIMMENSION is rejected, including THREE_DIMMENSION, again
            ' after the file has already been read into model.
            Case Else
                Throw New InvalidDataException("Only standard 2D models are supported by the importer at this time.")
        End Select
    End Sub

    ''' <summary>
    ''' Turns one water-table or piezometric polyline feature into a GeometryNode in
    ''' WaterTableEntities. Passing Nothing for watertableline makes the call do nothing. label and
    ''' index only shape the entity name: index 2 with label "Piezo" gives "2_PiezoTable2D".
    ''' FinalWaterTableLineKey defaults to -1, which keeps the feature's own LineKey, and any value
    ''' of zero or more replaces it.
    ''' </summary>
    Private Sub DrawOneWaterTableLine2D(model As LanroRenModel, watertableline As OneFeature, label As String, index As Integer, Optional FinalWaterTableLineKey As Integer = -1)
        Dim WaterLine2D As Polygon3d
        Dim FrontEndEntity As SYMENIAEntities.GeometryNode
        Dim OnePoint As OneRegionPoint

        If watertableline IsNot Nothing Then
            WaterLine2D = New Polygon3d
            ' Vertices 0 to nVertex-1 are copied in order. Empty slots are skipped instead of
            ' ending the loop, so a polyline with one missing vertex gives one point fewer. Z is
            ' fixed at 0.0 for every point.
            For j = 0 To watertableline.Polyline.nVertex - 1
                OnePoint = watertableline.Polyline.pVertex(j)
                If OnePoint Is Nothing = False Then
                    WaterLine2D.Add(New SYMENIA.CalroTec.Geometry.Vector3d(OnePoint.X, OnePoint.Y, 0.0#))
                End If
            Next

            ' The entity key is the polyline's shapeIndex rather than a fresh unique ID, so the
            ' key follows the source feature.
            FrontEndEntity = New SYMENIAEntities.GeometryNode(watertableline.Polyline.shapeIndex, index & "_" & label & "Table2D", SYMENIAEntities.GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE, WaterLine2D)
            If FinalWaterTableLineKey < 0 Then
                FrontEndEntity.LineKey = watertableline.LineKey
            Else
                FrontEndEntity.LineKey = FinalWaterTableLineKey
            End If
            FrontEndEntity.PointKey = 399
            ' The starting visibility follows the feature's own Show flag; the model-wide check
            ' further down can still hide the entity.
            FrontEndEntity.Visible = watertableline.Show
            ' Whole-object and segment picking are on and point and cell picking are off, so
            ' single vertices of a water line cannot be picked.
            FrontEndEntity.SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
            FrontEndEntity.SelectionModeEnabled(GeneralDEF.SelectionMode.Points) = False
            FrontEndEntity.SelectionModeEnabled(GeneralDEF.SelectionMode.LineSegments) = True
            FrontEndEntity.SelectionModeEnabled(GeneralDEF.SelectionMode.ObjectCells) = False
            ' The geometry cache is rebuilt after all properties are set and before the entity is
            ' added, so it reflects the final vertex list.
            FrontEndEntity.RebuildGeometryCache()
            model.svFEModelDataSource.WaterTableEntities.Add(FrontEndEntity)
            ' The cache is rebuilt right after the Add so the new entity can be found by key
            ' before the water entities are updated below.
            model.svFEModelDataSource.RebuildEntityLookupCache()

            ' Update the water table surface - create it of it doesn't exist
            ConvertFromLegacy.UpdateWaterEntities(model.svFEModelDataSource, True, False)

            ' When the model-wide setting hides water-table lines, the last entry of
            ' WaterTableEntities is hidden regardless of the feature's Show flag. That is the slot
            ' where the Add above placed this entity.
            If GeneralCode.ShowWaterTableLine(model.svFEModelDataSource) = False Then
                model.svFEModelDataSource.WaterTableEntities(model.svFEModelDataSource.WaterTableEntities.Count - 1).Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates one ExternalLoad entity for each line load and each distributed load in the active
    ''' load source and appends it to ExternalLoads. For each kind of load the source is picked
    ''' once: slpSlope2D when the model has EvneRa and that object exists, otherwise the solid model
    ''' settings when HasSVSolid is set and those settings exist, otherwise nothing is added. The
    ''' collection is not cleared here, so each call appends another full set.
    ''' </summary>
    Private Sub RecalculateExternalLoads(model As LanroRenModel)
        Dim LineLoadList As List(Of SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad) = Nothing

        If model.svFEModelDataSource.HasEvneRa AndAlso model.svFEModelDataSource.slpSlope2D IsNot Nothing Then
            LineLoadList = model.svFEModelDataSource.slpSlope2D.LineLoadList
        ElseIf model.svFEModelDataSource.HasSVSolid AndAlso Not (model.svFEModelDataSource.GlobalModelSettings.SolidModelSettings Is Nothing) Then
            LineLoadList = model.svFEModelDataSource.GlobalModelSettings.SolidModelSettings.LineLoadList
        End If
        If LineLoadList IsNot Nothing Then
            ' Each line load becomes an entity with a fresh unique ID, and the distributed-load
            ' argument is passed as Nothing. One constructor therefore serves both kinds, and the
            ' argument that is not Nothing decides which kind is built. Stage and unit type come
            ' from the current global settings.
            For Each OneLineLoad As SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad In LineLoadList
                ' Build Front-End Slice Entities
                Dim NewExtLoad As ExternalLoad = New SYMENIAEntities.ExternalLoad(model.svFEModelDataSource.GetUniqueIndexID, OneLineLoad, Nothing, model.svFEModelDataSource.GlobalModelSettings.StageIndexSelected, model.svFEModelDataSource.GlobalModelSettings.UnitType, False)
                With NewExtLoad
                    .Visible = True
                    ' All selection modes are switched off and then only EntireObject is switched
                    ' back on, so a load can be picked only as a whole.
                    .DisableAllSelection()
                    .SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
                    .RebuildGeometryCache()
                End With
                model.svFEModelDataSource.ExternalLoads.Add(NewExtLoad)
            Next
        End If

        Dim DistributedLoadList As List(Of SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad) = Nothing
        Dim DistributedLoadListOneList As List(Of SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad) = Nothing

        If model.svFEModelDataSource.HasEvneRa AndAlso model.svFEModelDataSource.slpSlope2D IsNot Nothing Then
            DistributedLoadList = model.svFEModelDataSource.slpSlope2D.DistributedLoadList
        ElseIf model.svFEModelDataSource.HasSVSolid AndAlso Not (model.svFEModelDataSource.GlobalModelSettings.SolidModelSettings Is Nothing) Then
            DistributedLoadList = model.svFEModelDataSource.GlobalModelSettings.SolidModelSettings.DistributedLoadList
        End If
        If DistributedLoadList IsNot Nothing Then
            ' Follows the same pattern as the line loads, with the line-load argument set to
            ' Nothing and the distributed load passed third.
            For Each OneDistributedLoad As SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad In DistributedLoadList
                ' Build Front-End Slice Entities
                Dim NewExtLoad As ExternalLoad = New SYMENIAEntities.ExternalLoad(model.svFEModelDataSource.GetUniqueIndexID, Nothing, OneDistributedLoad, model.svFEModelDataSource.GlobalModelSettings.StageIndexSelected, model.svFEModelDataSource.GlobalModelSettings.UnitType, False)
                With NewExtLoad
                    .Visible = True
                    .DisableAllSelection()
                    .SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
                    .RebuildGeometryCache()
                End With
                model.svFEModelDataSource.ExternalLoads.Add(NewExtLoad)
            Next
        End If
        If DistributedLoadListOneList IsNot Nothing Then
            For Each OneDistributedLoad As SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad In DistributedLoadListOneList
                ' Build Front-End Slice Entities
                Dim NewExtLoad As ExternalLoad = New SYMENIAEntities.ExternalLoad(model.svFEModelDataSource.GetUniqueIndexID, Nothing, OneDistributedLoad, model.svFEModelDataSource.GlobalModelSettings.StageIndexSelected, model.svFEModelDataSource.GlobalModelSettings.UnitType, False)
                With NewExtLoad
                    .Visible = True
                    .DisableAllSelection()
                    .SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
                    .RebuildGeometryCache()
                End With
                model.svFEModelDataSource.ExternalLoads.Add(NewExtLoad)
            Next
        End If

        ' Rebuild our linker search
        model.svFEModelDataSource.RebuildEntityLookupCache()

    End Sub

    ''' <summary>
    ''' Makes sure the contoured top-surface region exists and adds one contoured region for each
    ''' surface. If the top region already exists, its points and mesh are emptied instead of
    ''' replacing the entity, so its key and display settings survive.
    ''' ContouredSurfaceRegionEntities is only appended to here, and PopulateDefaultRegionGeometry
    ''' is the routine in this module that empties it. Calling this twice without that step adds a
    ''' second set with the same keys.
    ''' </summary>
    Private Sub EnsureContouredSurfaceRegionsExist(model As LanroRenModel)
        ' Cache the Top and create if required.  
        If model.svFEModelDataSource.ContouredTopSurfaceRegionEntity Is Nothing Then
            ' Inside the With initializer, .Key reads the key just passed to the constructor, so
            ' the name is "ContouredTopSurfaceRegion" followed by
            ' CONTOURED_TOP_SURFACE_REGION_KEY. The region starts hidden and filled, with no
            ' outline and no palette color.
            Dim GeoEntity = New SYMENIAEntities.GeometryNode(SYMENIAFrontEndModelSource.CONTOURED_TOP_SURFACE_REGION_KEY,
                                                                     "",
                                                                     New SYMENIA.CalroTec.Geometry.Polygon3d,
                                                                     New List(Of Integer)) With {
                .Name = "ContouredTopSurfaceRegion" & .Key,
                .UsePaletteColor = False,
                .Visible = False,
                .ShowFill = True,
                .ShowLines = False
            }
            ' Selection is disabled entirely, so the region cannot be picked in the view.
            GeoEntity.DisableAllSelection()
            GeoEntity.RebuildGeometryCache()
            model.svFEModelDataSource.InternalEntities.Add(GeoEntity)
        Else
            With model.svFEModelDataSource.ContouredTopSurfaceRegionEntity
                ' Each list is cleared only when it is present; a list that is Nothing stays
                ' Nothing and is not created.
                If .PointsCurrent IsNot Nothing Then
                    .PointsCurrent.Clear()
                End If
                If .MeshCurrent IsNot Nothing Then
                    .MeshCurrent.Clear()
                End If
            End With
        End If

        ' Keys are offset by one from the base. With three surfaces, i runs from 0 to 2 and the
        ' keys are base+1, base+2 and base+3, so the base value itself is not used. An empty
        ' SurfaceInfoList adds no regions.
        For i As Integer = 0 To model.svFEModelDataSource.SurfaceInfoList.Count - 1
            Dim GeoEntity = New SYMENIAEntities.GeometryNode(SYMENIAFrontEndModelSource.CONTOURED_SURFACE_REGIONS_KEY_BASE + i + 1,
                                                                     "",
                                                                     New SYMENIA.CalroTec.Geometry.Polygon3d,
                                                                     New List(Of Integer)) With {
                .Name = "ContouredSurfaceRegion" & .Key,
                .UsePaletteColor = False,
                .Visible = False,
                .ShowFill = True,
                .ShowLines = False
            }
            GeoEntity.DisableAllSelection()
            GeoEntity.RebuildGeometryCache()
            model.svFEModelDataSource.ContouredSurfaceRegionEntities.Add(GeoEntity)
        Next
        ' Runs once after the loop so that all the new keys can be found.
        model.svFEModelDataSource.RebuildEntityLookupCache()
    End Sub

    ''' <summary>
    ''' Creates or refreshes the elevation contour settings, but only for 3D models; for any other
    ''' system type the method does nothing. Initialization runs when the settings are missing or
    ''' when InitializeNeeded reports that they do not fit the current surface count. Initialize
    ''' receives the region count, the surface list and the contour template.
    ''' </summary>
    Private Sub InitializeContourSettingsIfRequired(model As LanroRenModel)
        If model.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            If model.svFEModelDataSource.EleContourSettings Is Nothing OrElse
                    model.svFEModelDataSource.EleContourSettings.InitializeNeeded(model.svFEModelDataSource.SurfaceInfoList.Count) = True Then
                ' Settings are created only when missing, so existing settings keep their template
                ' key and are initialized again in place.
                If model.svFEModelDataSource.EleContourSettings Is Nothing Then
                    model.svFEModelDataSource.EleContourSettings = New SVSFEModels.ElevationContourSettings
                End If
                ' The template is fetched with the key held in the settings, so a newly created
                ' settings object uses whatever key its constructor gave it.
                Dim template As ContourTemplate = model.viewTemplate.AllContourTemplates.ItemByKey(model.svFEModelDataSource.EleContourSettings.ContourTemplateKey)
                model.svFEModelDataSource.EleContourSettings.Initialize(model.svFEModelDataSource.RegionInfoList.Count, model.svFEModelDataSource.SurfaceInfoList, template)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Makes sure every grouping container is present in the data source and empties some of them
    ''' so they can be filled again. Each group uses the same test: if its accessor returns Nothing,
    ''' a new GroupingEntity with the collection key and display name is added. Otherwise the
    ''' existing group is cleared, or, for groups with no Else branch, keeps its contents. Most
    ''' groups go to InternalEntities; backend slices go to ExternalUserEntities1, and site photos,
    ''' slip planes, material meshes, bedding guides and scatter data go to UserEntities.
    ''' </summary>
    Private Sub PopulateDefaultGeometry(model As LanroRenModel)
        ' Ensure that the region and surface entity data is populated if it does not exist
        PopulateDefaultRegionGeometry(model)
        Dim svSource As SYMENIAFrontEndModelSource = model.svFEModelDataSource

        ' Cache the Top and create if required.  
        If svSource.ContouredTopSurfaceRegionEntity Is Nothing Then
            Dim GeoEntity = New SYMENIAEntities.GeometryNode(SYMENIAFrontEndModelSource.CONTOURED_TOP_SURFACE_REGION_KEY,
                                                                     "",
                                                                     New SYMENIA.CalroTec.Geometry.Polygon3d,
                                                                     New List(Of Integer)) With {
                .Name = "ContouredTopSurfaceRegion" & .Key,
                .UsePaletteColor = False,
                .Visible = False,
                .ShowFill = True,
                .ShowLines = False
            }
            GeoEntity.DisableAllSelection()
            GeoEntity.RebuildGeometryCache()
            svSource.InternalEntities.Add(GeoEntity)
        Else
            With svSource.ContouredTopSurfaceRegionEntity
                If .PointsCurrent IsNot Nothing Then
                    .PointsCurrent.Clear()
                End If
                If .MeshCurrent IsNot Nothing Then
                    .MeshCurrent.Clear()
                End If
            End With
        End If

        ' Populate our structured grouping for surfaces, water table
        If svSource.SurfaceEntities Is Nothing Then
            ' Surfaces, water tables, flux sections, block searches, plots and piezometric
            ' surfaces are emptied when present. RecalculateWaterTable refills WaterTableEntities
            ' by appending, so this clear keeps the water lines from being added twice.
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.SURFACE_COLLECTION_KEY, "Surfaces"))
        Else
            svSource.SurfaceEntities.Clear()
        End If
        If svSource.WaterTableEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.WATER_TABLE_COLLECTION_KEY, "Water Tables"))
        Else
            svSource.WaterTableEntities.Clear()
        End If
        If svSource.FluxSectionEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.FLUX_SECTION_COLLECTION_KEY, "Flux Sections"))
        Else
            svSource.FluxSectionEntities.Clear()
        End If
        If svSource.BlockSearchEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.BLOCK_SEARCH_COLLECTION_KEY, "Block Searchs"))
        Else
            svSource.BlockSearchEntities.Clear()
        End If
        If svSource.PlotsEntites Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.PLOT_COLLECTION_KEY, "Plots"))
        Else
            svSource.PlotsEntites.Clear()
        End If
        If svSource.PiezometricSurfaces Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.PIEZOMETRIC_SURFACE_COLLECTION_KEY, "Piezometric Surfaces"))
        Else
            svSource.PiezometricSurfaces.Clear()
        End If
        If svSource.EntityFromKey(SYMENIAFrontEndModelSource.REGION_BOUNDARY_COLLECTION_KEY) Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.REGION_BOUNDARY_COLLECTION_KEY, "Region Boundaries"))
        Else
            ' This group is found by key through EntityFromKey. DirectCast throws
            ' InvalidCastException if the entity at that key is not a GroupingEntity.
            DirectCast(svSource.EntityFromKey(SYMENIAFrontEndModelSource.REGION_BOUNDARY_COLLECTION_KEY), SYMENIAEntities.GroupingEntity).Collection.Clear()
        End If
        If svSource.SlopeSurfaceEntities Is Nothing Then
            ' From here on, most groups are only created when missing and are never cleared, so
            ' their entities carry over between calls. ExternalLoads is one of these groups, so
            ' RecalculateExternalLoads appends to whatever it already holds.
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.SLOPE_SURFACE_COLLECTION_KEY, "Slope Surfaces"))
        End If
        If svSource.BackEndSlices Is Nothing Then
            svSource.ExternalUserEntities1.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.BACKEND_SLICE_COLLECTION_KEY, "Backend Slices"))
        End If
        If (svSource.SitePhotos Is Nothing) Then
            svSource.UserEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.SITE_PHOTO_COLLECTION_KEY, "Site Photos"))
        End If
        If (svSource.SlipPlanes Is Nothing) Then
            svSource.UserEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.SLIP_PLANES_COLLECTION_KEY, "Slip Planes"))
        End If
        If (svSource.MaterialMeshes Is Nothing) Then
            svSource.UserEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.MATERIAL_MESH_COLLECTION_KEY, "Material Meshes"))
        End If

        If (svSource.BeddingGuides Is Nothing) Then
            svSource.UserEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.BEDDING_COLLECTION_KEY, "Bedding Guides"))
        End If

        If (svSource.BeddingsVis Is Nothing) Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.BEDDING_VIS_COLLECTION_KEY, "Beddings"))
        End If

        If (svSource.ScatterDataEntities Is Nothing) Then
            svSource.UserEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.SCATTER_DATA_COLLECTION_KEY, "Scatter Data"))
        End If

        If svSource.SlopeReinforcements Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.SLOPE_REINFORCEMENTS_COLLECTION_KEY, "Slope Reinforcements"))
        End If

        If svSource.SpecifiedSlips2D Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.SPECIFIED_SLIPS2D_KEY, "Specified Slip Surfaces"))
        End If

        If svSource.ExternalLoads Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.EXTERNAL_LOADS_KEY, "External Loads"))
        End If

        If svSource.TempFoSGridParts Is Nothing Then
            ' Temporary grid parts, internal boundaries, crease lines, mesh lines and region
            ' unions are cleared when present. RecalculateModel refills the boundary, crease and
            ' mesh line groups with fresh keys.
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.TEMP_FOS_GRIDS_KEY, "Temp FoS Grid Parts"))
        Else
            svSource.TempFoSGridParts.Clear()
        End If

        If svSource.InternalBoundaryEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.INTERNAL_BOUNDARY_COLLECTION_KEY, "Internal Boundaries"))
        Else
            svSource.InternalBoundaryEntities.Clear()
        End If

        If svSource.CreaseLineEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.CREASE_LINE_COLLECTION_KEY, "Crease Lines"))
        Else
            svSource.CreaseLineEntities.Clear()
        End If

        If svSource.MeshLineEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.MESH_LINE_COLLECTION_KEY, "Mesh Lines"))
        Else
            svSource.MeshLineEntities.Clear()
        End If

        If svSource.RiverEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.RIVER_COLLECTION_KEY, "Rivers"))
        End If

        If svSource.TunnelEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.TUNNEL_COLLECTION_KEY, "Tunnels"))
        End If

        If svSource.WellEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.WELL_COLLECTION_KEY, "Wells"))
        End If

        If svSource.GeoProMeshes Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.GEOPRO_MESH_COLLECTION_KEY, "GeoPro Meshes"))
        End If

        If svSource.FoSBandEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.FOS_BAND_COLLECTION_KEY, "FoS Bands"))
        End If

        If svSource.TensionCrackEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.TENSION_CRACK_COLLECTION_KEY, "Tension Cracks"))
        End If

        If svSource.TensionCrackTextureEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.TENSION_CRACK_TEXTURE_COLLECTION_KEY, "Tension Crack Textures"))
        End If

        If svSource.UnionRegionEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.UNION_REGIONS_COLLECTION_KEY, "Region Unions"))
        Else
            svSource.UnionRegionEntities.Clear()
        End If

        ' One rebuild at the end makes every group added above available to lookups by key.
        svSource.RebuildEntityLookupCache()
    End Sub

    ''' <summary>
    ''' Creates or empties the two region groups, original regions and contoured surface regions.
    ''' Both are cleared when present, so region entities are always rebuilt from scratch
    ''' afterwards. No cache rebuild happens here, so a caller that needs these groups by key must
    ''' rebuild the cache, as PopulateDefaultGeometry does at its end.
    ''' </summary>
    Private Sub PopulateDefaultRegionGeometry(model As LanroRenModel)
        Dim svSource As SYMENIAFrontEndModelSource = model.svFEModelDataSource

        If svSource.OriginalRegionEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.ORIGINAL_REGIONS_COLLECTION_KEY, "Original Regions"))
        Else
            svSource.OriginalRegionEntities.Clear()
        End If

        If svSource.ContouredSurfaceRegionEntities Is Nothing Then
            svSource.InternalEntities.Add(New SYMENIAEntities.GroupingEntity(SYMENIAFrontEndModelSource.CONTOURED_SURFACE_REGION_COLLECTION_KEY, "Contoured Surface Regions"))
        Else
            svSource.ContouredSurfaceRegionEntities.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Brings derived geometry up to date. Slope models take the slope-specific path, which also
    ''' regenerates the random fields when all three random-field settings exist; other models use
    ''' the data source's own RecalculateGeometry. After that, for 3D models only, any slice
    ''' position that is still NaN is centred on the bounding box of the original regions.
    ''' </summary>
    Private Sub RecalculateGeometry(model As LanroRenModel)
        With model.svFEModelDataSource
            ' Models whose process list includes EVNERA take the slope-specific geometry
            ' update. All other models fall back to the data source's own RecalculateGeometry.
            If .ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.EVNERA) Then
                Call SVSFEModels.EvneRa.S2D.SlopeUtils.UpdateGeometries(model.svFEModelDataSource)
                'Geometry updates required after opening the project from older GEO file.

                'update RFEM random field contours
                If (.GlobalModelSettings.SlopeAnalysisSettings IsNot Nothing) AndAlso (.GlobalModelSettings.SlopeAnalysisSettings.RandomFieldSettings IsNot Nothing) AndAlso (.GlobalModelSettings.SlopeAnalysisSettings.SpatiaVariability IsNot Nothing) Then
                    'Set minX, minY, dx, dy for fast extraction random field values
                    SVSFEModels.EvneRa.Common.RFEM.Calculate_MinXY_dxdy(.RegionInfoList, .GlobalModelSettings.SlopeAnalysisSettings.RandomFieldSettings, .SoilInfoList)

                    'Load RFEM random fields
                    SVSFEModels.EvneRa.Common.RFEM.Generate_Random_Fields(.GlobalModelSettings.SlopeAnalysisSettings.SpatiaVariability.iSeed, .SoilInfoList, .GlobalModelSettings.SlopeAnalysisSettings.SpatiaVariability, .GlobalModelSettings.SlopeAnalysisSettings.RandomFieldSettings)

                    ' The template is looked up with the key stored in RandomFieldSettings and is
                    ' used only if the value range is initialized again below.
                    Dim mainTemplate As ContourTemplate = model.viewTemplate.AllContourTemplates.ItemByKey(.GlobalModelSettings.SlopeAnalysisSettings.RandomFieldSettings.ContourTemplateKey)

                    With .GlobalModelSettings.SlopeAnalysisSettings.RandomFieldSettings
                        ' The range counts as unset when there are no contour levels or when
                        ' minValue is greater than maxValue. For example, min 5 and max 2 forces
                        ' initialization, while min 2 and max 5 with levels present keeps the
                        ' stored range.
                        If (.ContourLevels Is Nothing) OrElse (.minValue > .maxValue) Then
                            'Initialize (Intrinsic) min/max values for the random fields
                            .InitializeMinMaxValues(model.svFEModelDataSource, mainTemplate)
                        End If
                    End With
                End If

            Else
                'Otherwise, rebuild the geometry
                .RecalculateGeometry()
            End If

            'System cannot handle a non-aligned slice view, so check if we have an empty slice key...and valid
            'data to align it with.
            If .SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' NaN marks a slice position that has never been set. It is filled only when the
                ' original regions exist and have a bounding box: for a box spanning Y from 10 to
                ' 50, the XZ slice is placed at Y = 30. If no entity exists under XZSliceViewKey,
                ' the value stays NaN.
                If Double.IsNaN(.XZSliceValue) AndAlso .OriginalRegionEntities IsNot Nothing AndAlso .OriginalRegionEntities.GeometricBoundingBox IsNot Nothing Then
                    ' DirectCast gives Nothing for a missing key but throws InvalidCastException
                    ' if the key holds something other than a ModelSlice.
                    Dim sliceEntity = DirectCast(.EntityFromKey(.XZSliceViewKey), ModelSlice)

                    If sliceEntity IsNot Nothing Then
                        .XZSliceValue = .OriginalRegionEntities.GeometricBoundingBox.MidpointY
                        ' The stored value and the plane point are set together so that they
                        ' agree.
                        sliceEntity.PlanePoint.Y = .XZSliceValue
                    End If
                End If

                ' Applies the same rule to the YZ slice, using the X midpoint of the box and the X
                ' of the plane point.
                If Double.IsNaN(.YZSliceValue) AndAlso .OriginalRegionEntities IsNot Nothing AndAlso .OriginalRegionEntities.GeometricBoundingBox IsNot Nothing Then
                    Dim sliceEntity = DirectCast(.EntityFromKey(.YZSliceViewKey), ModelSlice)

                    If sliceEntity IsNot Nothing Then
                        .YZSliceValue = .OriginalRegionEntities.GeometricBoundingBox.MidpointX
                        sliceEntity.PlanePoint.X = .YZSliceValue
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds derived front-end entities from the model's list data in a fixed order. The order
    ''' is: 3D contour settings, region data, 3D contoured regions, the three line-feature groups,
    ''' then plan geometry for 3D or removal of plan entities for 2D, and finally region data, water
    ''' tables and external loads. The line-feature collections are appended to here, not cleared;
    ''' PopulateDefaultGeometry is where they are emptied.
    ''' </summary>
    Private Sub RecalculateModel(model As LanroRenModel)
        ' Initialize the contoured settings if it's not yet been initialized (if needed)
        If (model.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
            InitializeContourSettingsIfRequired(model)
        End If

        ' Runs for every system type, before the contoured regions and feature lines are added.
        ConvertFromLegacy.RebuildRegionData(model.svFEModelDataSource)

        ' Ensure data to map defaults is present
        If (model.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
            EnsureContouredSurfaceRegionsExist(model)
        End If

        'update internal boundaries
        model.svFEModelDataSource.ClearFeatureEntityMap(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine)

        ' For the internal boundary feature at list index k, a fresh key is drawn and the entity
        ' is named "InternalBoundary_" plus that key, so key 57 gives "InternalBoundary_57". The
        ' map then records key 57 against index k, which ties the entity back to its feature.
        For index = 0 To model.svFEModelDataSource.FeatureInfoList.Count - 1
            ' DirectCast throws InvalidCastException if the list holds anything other than a
            ' OneFeature.
            Dim feature = DirectCast(model.svFEModelDataSource.FeatureInfoList(index), OneFeature)
            Dim featureKey = model.svFEModelDataSource.GetUniqueIndexID()
            Dim featureName = "InternalBoundary_" & featureKey
            Dim entity = feature.ToEntity(featureKey, featureName)

            With entity
                ' Unlike the water-table lines, these features also allow point selection, so
                ' single vertices can be picked.
                .SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
                .SelectionModeEnabled(GeneralDEF.SelectionMode.Points) = True
                .SelectionModeEnabled(GeneralDEF.SelectionMode.LineSegments) = True
                .SelectionModeEnabled(GeneralDEF.SelectionMode.ObjectCells) = False
                .RebuildGeometryCache()
                model.svFEModelDataSource.InternalBoundaryEntities.Add(entity)
            End With

            model.svFEModelDataSource.AddFeatureToEntityMap(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine, featureKey, index)
        Next

        'update creaseline
        model.svFEModelDataSource.ClearFeatureEntityMap(GeneralDEF.FEATURE_TYPE.CreaseLine)

        ' Crease lines follow the same pattern: names are "CreaseLine_" plus the key, they use
        ' their own map type, and each key comes from GetUniqueIndexID.
        For index = 0 To model.svFEModelDataSource.CreaseLineList.Count - 1
            Dim feature = DirectCast(model.svFEModelDataSource.CreaseLineList(index), OneFeature)
            Dim featureKey = model.svFEModelDataSource.GetUniqueIndexID()
            Dim featureName = "CreaseLine_" & featureKey
            Dim entity = feature.ToEntity(featureKey, featureName)

            With entity
                .SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
                .SelectionModeEnabled(GeneralDEF.SelectionMode.Points) = True
                .SelectionModeEnabled(GeneralDEF.SelectionMode.LineSegments) = True
                .SelectionModeEnabled(GeneralDEF.SelectionMode.ObjectCells) = False
                .RebuildGeometryCache()
                model.svFEModelDataSource.CreaseLineEntities.Add(entity)
            End With

            model.svFEModelDataSource.AddFeatureToEntityMap(GeneralDEF.FEATURE_TYPE.CreaseLine, featureKey, index)
        Next

        'update meshline
        model.svFEModelDataSource.ClearFeatureEntityMap(GeneralDEF.FEATURE_TYPE.MeshLine)

        ' Mesh lines repeat the pattern under the MeshLine map type, with names such as
        ' "MeshLine_" plus the key.
        For index = 0 To model.svFEModelDataSource.MeshLineList.Count - 1
            Dim feature = DirectCast(model.svFEModelDataSource.MeshLineList(index), OneFeature)
            Dim featureKey = model.svFEModelDataSource.GetUniqueIndexID()
            Dim featureName = "MeshLine_" & featureKey
            Dim entity = feature.ToEntity(featureKey, featureName)

            With entity
                .SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
                .SelectionModeEnabled(GeneralDEF.SelectionMode.Points) = True
                .SelectionModeEnabled(GeneralDEF.SelectionMode.LineSegments) = True
                .SelectionModeEnabled(GeneralDEF.SelectionMode.ObjectCells) = False ' this is technically not implemented
                .RebuildGeometryCache()
                model.svFEModelDataSource.MeshLineEntities.Add(entity)
            End With

            model.svFEModelDataSource.AddFeatureToEntityMap(GeneralDEF.FEATURE_TYPE.MeshLine, featureKey, index)
        Next

        ' Update the plan geometry and mesh from loaded data
        Dim lookupKeyList As List(Of Integer)
        If (model.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
            lookupKeyList = New List(Of Integer) From {
                SYMENIAFrontEndModelSource.MODEL_KEY,
                SYMENIAFrontEndModelSource.CRITICAL_MASS_KEY
            }

            ' Add the backend clipper if it already exists.
            If model.svFEModelDataSource.ModelVolumeCurrent IsNot Nothing AndAlso model.svFEModelDataSource.ModelVolumeCurrent Is model.svFEModelDataSource.ModelVolumeBackend(-1) Then
                lookupKeyList.Add(model.svFEModelDataSource.ModelVolumeBackend(-1).Key)
            End If

            ' EnsureModelVolumeExists runs before ModelVolume is used by the two Clear calls, so
            ' both act on the volume it leaves in place.
            ConvertFromLegacy.EnsureModelVolumeExists(model.svFEModelDataSource)
            model.svFEModelDataSource.ModelVolume.Regions.Clear()
            model.svFEModelDataSource.ModelVolume.Surfaces.Clear()

            If model.svFEModelDataSource.DefaultInitialRegion IsNot Nothing Then
                ' A default region left from an earlier run is removed, and the cache is rebuilt
                ' so the old entity drops out of lookups before a new default region may be added
                ' below.
                model.svFEModelDataSource.InternalEntities.Remove(model.svFEModelDataSource.DefaultInitialRegion)
                model.svFEModelDataSource.RebuildEntityLookupCache()
            End If

            Dim surfaceList As New List(Of GeometryNode)

            ' If there are no regions defined, regenerate the default region from the surface boundary.
            If model.svFEModelDataSource.RegionInfoList.Count = 1 AndAlso model.svFEModelDataSource.RegionInfoList(0).GetPolygonCount = 0 AndAlso model.svFEModelDataSource.RegionInfoList(0).CircleList.Count = 0 Then
                ' The condition means exactly one region that has neither polygons nor circles.
                ' Two regions, or one region with any polygon or circle, take the Else branch.
                Dim surfaceAreaBoundary = ModelGeometry.SurfacesBoundary(model.svFEModelDataSource.SurfaceInfoList.Cast(Of OneSurface))

                ' A boundary that is Nothing or empty skips both the default region and the
                ' surface update, so in that case no surface entities are built here.
                If surfaceAreaBoundary IsNot Nothing AndAlso surfaceAreaBoundary.Count > 0 Then
                    Dim geomEntity = New GeometryNode(
                                SYMENIAFrontEndModelSource.DEFAULT_REGION_KEY,
                                "DefaultRegion",
                                GeometryNode.GEOMETRY_DATA_TYPE.REGION,
                                Nothing)

                    geomEntity.Points = New Polygon3d
                    ' Boundary points keep their X and Y, and Z is set to NaN for every point, so
                    ' the region holds plan coordinates only.
                    geomEntity.Points.AddRange(surfaceAreaBoundary.Select(Function(p) New Vector3d(p.X, p.Y, Double.NaN)))
                    geomEntity.Visible = True
                    geomEntity.DisableAllSelection()
                    geomEntity.RebuildGeometryCache()

                    model.svFEModelDataSource.InternalEntities.Add(geomEntity)
                    model.svFEModelDataSource.RebuildEntityLookupCache()

                    ' The plan geometry must be updated first so it can be found to map the respective points.
                    UpdateGeometrySurfaceEntities(model, surfaceList)
                    model.svFEModelDataSource.RebuildEntityLookupCache()
                End If
            Else
                ' When real regions are present, the surfaces are built first and the cache is
                ' rebuilt so they can be found. The model volume is then assembled from
                ' surfaceList and clipped by the region list.
                UpdateGeometrySurfaceEntities(model, surfaceList)
                model.svFEModelDataSource.RebuildEntityLookupCache()

                ConvertFromLegacy.BuildModelVolume(model.svFEModelDataSource, surfaceList, False)
                ModelGeometry.BuildClippedRegions(model.svFEModelDataSource.ModelVolume, model.svFEModelDataSource.RegionInfoList)
            End If

            ' Update the data region boundary now that we have populated geometry for it.
            Dim xMin As Double, xMax As Double
            Dim yMin As Double, yMax As Double
            model.svFEModelDataSource.GetTrueModelBoundary(xMin, xMax, yMin, yMax)

            If xMin > xMax OrElse yMin > yMax Then
                xMin = model.svFEModelDataSource.BoundingBox.MinX
                xMax = model.svFEModelDataSource.BoundingBox.MaxX
                yMin = model.svFEModelDataSource.BoundingBox.MinY
                yMax = model.svFEModelDataSource.BoundingBox.MaxY
            End If

            ' The bounding box is recomputed before the region boundary heights are set and before
            ' the water table surface is rebuilt.
            model.svFEModelDataSource.RecalculateBoundingBox()
            ConvertFromLegacy.SetRegionBoundaryHeights(model.svFEModelDataSource)

            ' Rebuild surface and other 3D items preserving existing data
            RecalculateWaterTableSurface(model)

            If model.svFEModelDataSource.PiezometricSurfaces IsNot Nothing Then
                For propIdx As Integer = 0 To model.svFEModelDataSource.PiezometricSurfaces.Count - 1
                    Dim geo = DirectCast(model.svFEModelDataSource.PiezometricSurfaces(propIdx), GeometryNode)
                    If geo IsNot Nothing Then
                        Dim propKey = geo.Key
                        lookupKeyList.Add(propKey)
                    End If
                Next
            End If

            If model.svFEModelDataSource.WaterTableEntities IsNot Nothing Then
                For propIdx As Integer = 0 To model.svFEModelDataSource.WaterTableEntities.Count - 1
                    Dim geo = DirectCast(model.svFEModelDataSource.WaterTableEntities(propIdx), GeometryNode)
                    If geo IsNot Nothing Then
                        Dim propKey = geo.Key
                        lookupKeyList.Add(propKey)
                    End If
                Next
            End If
            For Each SoilMeshEntity In model.svFEModelDataSource.MaterialMeshes
                lookupKeyList.Add(SoilMeshEntity.Key)
            Next
            For Each BeddingEntity In model.svFEModelDataSource.BeddingGuides
                lookupKeyList.Add(BeddingEntity.Key)
            Next

            If model.svFEModelDataSource.BlockModelEnt IsNot Nothing Then
                lookupKeyList.Add(model.svFEModelDataSource.BlockModelEnt.Key)
            End If

            If model.svFEModelDataSource.SlopeSolverIsRunning Then
                lookupKeyList.Clear()
            End If
        Else
            ' For the standard 2D system we remove the plan view geometry.
            If model.svFEModelDataSource.ModelVolume IsNot Nothing Then
                ' In 2D, the plan-view volume and the slice entity are removed from
                ' InternalEntities when present, and each is checked on its own.
                model.svFEModelDataSource.InternalEntities.Remove(model.svFEModelDataSource.ModelVolume)
            End If
            If model.svFEModelDataSource.SDSliceEntity IsNot Nothing Then
                model.svFEModelDataSource.InternalEntities.Remove(model.svFEModelDataSource.SDSliceEntity)
            End If
        End If

        ' These last steps run for both 2D and 3D. Region data is recalculated before the water
        ' tables and loads are drawn, and the cache is rebuilt once at the end.
        ConvertFromLegacy.RecalculateRegionData(model.svFEModelDataSource)
        RecalculateWaterTable(model)
        RecalculateExternalLoads(model)

        model.svFEModelDataSource.RebuildEntityLookupCache()
    End Sub

    Private Sub RecalculateMyBase(model As LanroRenModel)
        With model.svFEModelDataSource
            .RebuildEntityLookupCache()
            .RecalculateBoundingBox()
        End With
    End Sub


    Private Sub RecalculateWaterTable(model As LanroRenModel)
        ' Update the Piezometric lines for any geo types.
        If model.svFEModelDataSource.Has_PiezometricLine OrElse model.svFEModelDataSource.Has_SVSOLIDIC_PiezometricLine Then
            ' Runs when either kind of piezometric line is present; both kinds are read from
            ' Piezoline2DInfoList.
            For i = 0 To model.svFEModelDataSource.Piezoline2DInfoList.Count - 1
                Dim oneFeature = DirectCast(model.svFEModelDataSource.Piezoline2DInfoList(i), OneFeature)

                If GeneralCode.IsWaterTableDisplayInCurrentStage(model.svFEModelDataSource, i + 1, GeneralDEF.PIEZOLINE_TYPE.PIEZO_LINE) Then
                    DrawOneWaterTableLine2D(model, oneFeature, "Piezo", i)
                End If
            Next
        End If

        ' Update the Water Table Lines
        If model.svFEModelDataSource.Has_WaterTableLine() Then
            ' old integrated slope reads water properties after Front-End model data is populated
            For i = 0 To model.svFEModelDataSource.WaterTable2DInfoList.Count - 1
                Dim oneFeature = DirectCast(model.svFEModelDataSource.WaterTable2DInfoList(i), OneFeature)

                If GeneralCode.IsWaterTableDisplayInCurrentStage(model.svFEModelDataSource, i + 1, GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE) Then
                    DrawOneWaterTableLine2D(model, oneFeature, "Water", i)
                End If
            Next
        End If

        ' Draw final water table line
        If Not (model.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings Is Nothing) Then
            ' This pass is skipped when SlopeAnalysisSettings is Nothing, when drawdown is
            ' switched off, or when the final list is Nothing.
            If (model.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDown = True) Then
                If model.svFEModelDataSource.WaterTable2DInfoList_Final IsNot Nothing Then
                    For i = 0 To model.svFEModelDataSource.WaterTable2DInfoList_Final.Count - 1
                        Dim oneFeature = DirectCast(model.svFEModelDataSource.WaterTable2DInfoList_Final(i), OneFeature)

                        DrawOneWaterTableLine2D(model, oneFeature, "FinalWater", i)

                    Next
                End If
            End If
        End If

        ' Makes every water line drawn above available to lookups by key.
        model.svFEModelDataSource.RebuildEntityLookupCache()
    End Sub

    Private Sub RecalculateWaterTableSurface(model As LanroRenModel)
        'Rebuilds water table entities
        'This is because the way the water table entities are implemented, Material Mesh are depending on their surfaces
        'In old GEO files, a Material Mesh can define up to 2 boundary water tables (top and bottom), but there are only 1 water table entity
        'This is brutally force disassociating boundary water tables when loading old GEO files so we can have consistent boundary water tables
        'before adjusting LANROREN GEO for SYMENIA Legacy
        ConvertFromLegacy.UpdateWaterEntities(model.svFEModelDataSource, True, False)
    End Sub

    ''' <summary>
    ''' Builds the surface entities into a fresh list and then appends them to the caller's list, so
    ''' existing entries are kept: a list holding 2 surfaces that receives 3 new ones ends up with
    ''' 5. If the caller passes Nothing, the surfaces are still built in the data source but none
    ''' are handed back.
    ''' </summary>
    Private Sub UpdateGeometrySurfaceEntities(model As LanroRenModel, ByRef frontEndSurfaces As List(Of GeometryNode))
        Dim newFrontEndSurfaces As List(Of GeometryNode) = New List(Of GeometryNode)

        ConvertFromLegacy.UpdateGeometrySurfaceEntities(model.svFEModelDataSource, True, newFrontEndSurfaces)

        If frontEndSurfaces IsNot Nothing Then
            frontEndSurfaces.AddRange(newFrontEndSurfaces)
        End If
    End Sub

    ''' <summary>
    ''' Builds a new, empty 2D slope model in memory and returns it through theModel. A OneModel
    ''' record carries the identity, the process list and the dates, and its values are copied into
    ''' a new LanroRenModel whose data source holds the actual settings. theModel is assigned only
    ''' at the end, so if any step throws, the caller's reference is unchanged. Nothing is written
    ''' to disk except the project directory, and that only when blnConsiderProject is True.
    ''' </summary>
    Sub CreateNew2DEvneRaModel(ByRef theModel As LanroRenModel, slopeDirection As Constant.SLOPE_DIRECTION, unitType As GeneralDEF.UNIT_TYPE,
                                strFilePath As String, projectName As String, blnConsiderProject As Boolean)
        ' The model ID is the file name without folder or extension, with spaces trimmed: a path
        ' ending in " My Slope .geo" gives "My Slope".
        Dim model = New OneModel() With {
            .ModelID = Trim(Path.GetFileNameWithoutExtension(strFilePath)),
            .ApplicationID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA,
            .ModelProcessDetailsList = New ArrayList()
        }

        model.ModelProcessDetailsList.Add(GlobalSettings.SYMENIA_SOFTWARE.EVNERA)
        ' With ModelSystem set to TWO_DIMMENSION here, the data source below gets a Slope2D and
        ' none of the 3D-only search or rotation settings.
        model.ModelSystem = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
        model.IsTransient = False
        model.Solver = GlobalSettings.SOLVER.NONE

        Dim aModel = New LanroRenModel With {
            .LanroRenVersion = GlobalSettings.SoftwareVersion,
            .ApplicationID = model.ApplicationID,
            .svFEModelDataSource = New SYMENIAFrontEndModelSource With {
                .ArtWorks = New SYMENIAArtWorkSource()
            }
        }
        ' The data source's system type is copied from the record, which makes every later
        ' THREE_DIMMENSION test in this method false.
        aModel.svFEModelDataSource.SystemType = model.ModelSystem

        aModel.svFEModelDataSource.ModelOrigin = model.ModelOrigin
        aModel.svFEModelDataSource.TransientProblem = model.IsTransient
        aModel.svFEModelDataSource.SeismicResponses = False
        aModel.svFEModelDataSource.ModelID = model.ModelID
        ' The data source and the OneModel record each get their own Guid.NewGuid value, so the
        ' two GUIDs differ.
        aModel.svFEModelDataSource.ModelGUID = Guid.NewGuid()
        ' The same ArrayList instance is assigned, so a later change through either reference
        ' shows up in both.
        aModel.svFEModelDataSource.ModelProcessDetailsList = model.ModelProcessDetailsList

        aModel.SelectedSolver = model.Solver

        model.ModelGUID = Guid.NewGuid()
        aModel.viewTemplate = New LanroRenTemplate()

        ' Global settings are built from the process list, which at this point holds only EVNERA.
        aModel.svFEModelDataSource.GlobalModelSettings = New SVSFEModelSettings(aModel.svFEModelDataSource.ModelProcessDetailsList)

        ' Any unit type other than IMPERIAL becomes METRIC.
        If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            ' LanroRen only(no integrated slope analysis)
            aModel.svFEModelDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL
        Else
            aModel.svFEModelDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.METRIC
        End If

        ' This test always passes here because ApplicationID was set to EVNERA above, and the 2D
        ' branch creates a Slope2D.
        If model.ApplicationID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then

            If aModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                aModel.svFEModelDataSource.slpSlope3D = New SVSFEModels.EvneRa.S3D.Model.Slope3D
            Else
                aModel.svFEModelDataSource.slpSlope2D = New SVSFEModels.EvneRa.S2D.Model.Slope2D()
            End If
            ' This is required because this is for the first time direction get set
            If aModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings Is Nothing Then
                ' Analysis settings are created only if SVSFEModelSettings did not already provide
                ' them, and the 3D search method default does not apply to this 2D model.
                aModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings = New AnalysisSettings
                ' Conditional settings
                If aModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    aModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod = Constant.SEARCH_METHOD.Dynamic
                End If
            End If
            With aModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings
                'Set direction based on user selection
                .SlipSurfaceDirection = slopeDirection

                If aModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    ' This is used when created a 3D model to convert it to 2D view.
                    If slopeDirection = Constant.SLOPE_DIRECTION.Right_To_Left Then
                        .RotationEnabled = True
                    End If

                    .SearchMethod = Constant.SEARCH_METHOD.Dynamic
                End If
            End With
        End If

        ' Creation and modification times come from two separate Date.Now reads, so they can
        ' differ by a few ticks. Each is then copied into ModelSettings and from there back into
        ' the record.
        aModel.svFEModelDataSource.CreationDate = Date.Now
        aModel.svFEModelDataSource.LastModifiedDate = Date.Now
        aModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.createDate = aModel.svFEModelDataSource.CreationDate
        aModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.modifyDate = aModel.svFEModelDataSource.LastModifiedDate

        model.CreateDate = aModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.createDate
        model.ModifyDate = aModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.modifyDate
        model.AppVersion = aModel.LanroRenVersion
        ' A model plot and a variable legend plot are registered on the new data source before the
        ' model is returned.
        SYMENIAOutputSettings.AddModelPlot(aModel.svFEModelDataSource)
        SYMENIAOutputSettings.AddVarLegendPlot(aModel.svFEModelDataSource)

        ' Only create the directory if we are considering the database information.
        If blnConsiderProject Then
            Call LanroRenModel.CreateFileDirectory(strFilePath, projectName, model.ModelSystem, model.IsTransient, model.ModelID)
        End If

        theModel = aModel

    End Sub

    ''' <summary>
    ''' Stamps a creation date on an existing model and writes it to fileName. The date set here
    ''' replaces the one CreateNew2DEvneRaModel assigned. Only the creation date changes;
    ''' LastModifiedDate and modifyDate keep their earlier values.
    ''' </summary>
    Sub Generate2DModel(aModel As LanroRenModel, fileName As String)
        Dim EnsureSoilsCreated As Integer = 0
        If EnsureSoilsCreated > 0 Then
            Dim msgStr As String =
                EnsureSoilsCreated.ToString() & " new soil(s) added"
            msgStr =
                EnsureSoilsCreated.ToString() &
                " new soil(s) have been added to the new model """ & Path.GetFileName(aModel.svFEModelDataSource.ProjectParentPath) & """." & Environment.NewLine &
                "User is responsible for adding material properties for these new materials."
        End If

        ' The data source date and its copy in ModelSettings are set together, so the written file
        ' carries the same value in both.
        aModel.svFEModelDataSource.CreationDate = Date.Now
        aModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.createDate = aModel.svFEModelDataSource.CreationDate

        ' Save the model to a file
        aModel.Write(fileName)

    End Sub


    ''' <summary>
    ''' Returns a OneFeature constructed for aModel and lineKey.
    ''' </summary>
    Private Function BuildWaterTableForLANROREN(aModel As LanroRenModel, kd As SYMENIAEntities.GeometryNodeKeyData, lineKey As Integer) As OneFeature
        Dim Pline2D As New OneFeature(aModel, lineKey)
        Dim p As New OneRegionPolygon(aModel.svFEModelDataSource)
        Return Pline2D
    End Function

    ''' <summary>
    ''' Looks up a UI language name in the current user's registry, reading the 64-bit view, and
    ''' falls back to "en". It walks Software and three nested subkeys below it. Each level uses ?.,
    ''' so a missing key makes the remaining levels Nothing and the search ends with the fallback.
    ''' Under the last key, each value name is treated as a path prefix: the first one that the
    ''' running executable's path starts with, and whose value is not blank, is returned.
    ''' </summary>
    Private Function GetPRINOTECLanguageSetting() As String
        ' Get the startup language to sync up with PRINOTEC if PRINOTEC is installed.
        ' EVNERA will work with ENGLISH as default but will use the PRINOTEC language override if set.
        Dim pversions As Microsoft.Win32.RegistryKey =
            Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser,
                                                    Microsoft.Win32.RegistryView.Registry64)
        ' Each opened key has its own Try/Finally, so every key is closed in reverse order even
        ' when the Return inside the loop leaves early or a read throws.
        Try
            Dim swkey As Microsoft.Win32.RegistryKey = pversions.OpenSubKey("Software")
            Try
                Dim bsWkey As Microsoft.Win32.RegistryKey = swkey?.OpenSubKey("Bentley")
                Try
                    Dim PlwKey As Microsoft.Win32.RegistryKey = bsWkey?.OpenSubKey("Prinotec")
                    Try
                        Dim plLangWkey As Microsoft.Win32.RegistryKey = PlwKey?.OpenSubKey("Language")
                        Try
                            If plLangWkey IsNot Nothing Then
                                Dim valList As String() = plLangWkey.GetValueNames()
                                For Each valName In valList
                                    ' StartsWith with a single string argument compares
                                    ' case-sensitively using the current culture, so a name that
                                    ' differs from the executable path only in letter case does
                                    ' not match. Example: a value name of C:\Tools matches an
                                    ' executable at C:\Tools\App\run.exe. Because this is a plain
                                    ' prefix test, C:\Tools also matches C:\ToolsOld\run.exe.
                                    If System.Windows.Forms.Application.ExecutablePath.StartsWith(valName) Then
                                        Dim val As Object = plLangWkey.GetValue(valName)
                                        ' A value that is Nothing or only whitespace is skipped,
                                        ' and the search moves on to the next name instead of
                                        ' stopping.
                                        If val IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CStr(val)) Then
                                            Return CStr(val)
                                        End If
                                    End If
                                Next
                            End If
                        Finally
                            plLangWkey?.Close()
                        End Try
                    Finally
                        PlwKey?.Close()
                    End Try
                Finally
                    bsWkey?.Close()
                End Try
            Finally
                swkey?.Close()
            End Try
        Finally
            pversions.Close()
        End Try

        ' Reached when no key or value matched; the public wrapper below passes the result
        ' straight to CultureInfo.GetCultureInfo.
        Return "en"
    End Function

    ''' <summary>
    ''' Applies the registry language, or "en", as the current thread's UI culture, and saves the
    ''' previous culture for RestoreOriginalUICulture.
    ''' </summary>
    Public Sub ChangeUICultureToPRINOTECCulture()
        Dim prinotecLang As String = GetPRINOTECLanguageSetting()
        ChangeUICultureTo(prinotecLang)
    End Sub

    ''' <summary>
    ''' Saves the current UI culture and switches the calling thread to name. Only CurrentUICulture
    ''' changes; CurrentCulture, which drives number and date formatting, is not touched.
    ''' CultureInfo.GetCultureInfo throws CultureNotFoundException for an unknown name, and
    ''' OriginalCulture has already been overwritten by then. A second call before restoring
    ''' replaces the saved culture with the one set by the first call. OriginalCulture is a single
    ''' module-wide field, while the culture belongs to each thread.
    ''' </summary>
    Public Sub ChangeUICultureTo(name As String)
        OriginalCulture = Thread.CurrentThread.CurrentUICulture
        Thread.CurrentThread.CurrentUICulture =
            CultureInfo.GetCultureInfo(name)
    End Sub

    ''' <summary>
    ''' Does nothing when no culture is saved. After restoring it clears the field, so a repeated
    ''' call does nothing until ChangeUICultureTo runs again, and the restore applies to whichever
    ''' thread calls it.
    ''' </summary>
    Public Sub RestoreOriginalUICulture()
        If OriginalCulture IsNot Nothing Then
            Thread.CurrentThread.CurrentUICulture = OriginalCulture
            OriginalCulture = Nothing
        End If

    End Sub

End Module
