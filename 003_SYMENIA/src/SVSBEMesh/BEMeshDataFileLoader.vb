' Reads a .DAT mesh result file through an ImportAcuMeshDATFile importer into the model's BE mesh
' data source, then builds or refreshes the FEA states and zone nodes of the supplied front-end
' data source. ReadDataFile first creates any missing data-source objects. It then fills the
' variable name list, including the custom variable slots, and clamps the variable indexes held by
' stored display settings to that list. Next it takes one of two paths. With fewer than two
' distinct time steps it makes one state per loaded stage; otherwise, if more than one
' time-and-stage index was loaded, it makes one state per index. With blnJustLoadData, existing
' states and zone nodes are kept and only their Zone references are reattached; otherwise new
' states and zone nodes are created. Importer progress and completion events go to
' UpdateStatusPanelInformation, which does nothing here unless a derived class overrides it.
Imports SYMENIA.Model
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Importers
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels.Variables
Imports SYMENIA.View

Namespace SVSBEMesh
    Public Class BEMeshDataFileLoader
        ''' <summary>
        ''' Model whose front-end, BE and mesh data sources and view template are read, created or
        ''' filled by ReadDataFile.
        ''' </summary>
        Private _model As LanroRenModel

        Public Sub New(model As LanroRenModel)
            _model = model
        End Sub

        ''' <summary>
        ''' Replaced by a new importer on each ReadDataFile call; because the field is WithEvents,
        ''' the Handles clauses below follow whichever instance is currently assigned.
        ''' </summary>
        Private WithEvents _importer As ImportAcuMeshDATFile = Nothing


        ''' <summary>
        ''' Status text hook called before reading and from the importer events; the base version
        ''' ignores the text.
        ''' </summary>
        Protected Overridable Sub UpdateStatusPanelInformation(text As String)

        End Sub

        ''' <summary>
        ''' Returns True once states and zones have been set up. It returns False when neither a
        ''' stage nor a transient layout applies, or when blnJustLoadData is set and the existing
        ''' states do not match the loaded data. blnReadDATForIC is only forwarded to
        ''' GetCustomVariables.
        ''' </summary>
        Public Function ReadDataFile(svDataSource As SYMENIAFrontEndModelSource, filename As String, theCurrentCustomVariableNames As List(Of String), blnJustLoadData As Boolean, Optional blnReadDATForIC As Boolean = False) As Boolean
            'this part of code is copied from wxListView::ReadDatFile

            If _model.svFEModelDataSource Is Nothing Then
                ' Created here because the mesh data source's modelID is copied from it a few
                ' lines below.
                _model.svFEModelDataSource = New SYMENIAFrontEndModelSource
            End If

            If _model.svBEModelDataSource Is Nothing Then
                _model.svBEModelDataSource = New SYMENIAAcuMeshDataSource()
            End If

            If _model.svBEModelDataSource.svBEMeshDataSource Is Nothing Then
                _model.svBEModelDataSource.svBEMeshDataSource = New SVSBEMeshDataSource()
            End If

            ' Ties the mesh data source to the same model ID as the front-end model source.
            _model.svBEModelDataSource.svBEMeshDataSource.modelID = _model.svFEModelDataSource.ModelID

            'Clear HashSets
            svDataSource.RebuildEntityLookupCache()

            ' Starting contour template shared by every zone handled in this call: a full load
            ' rewrites its Key and Name per zone, and a data-only load may replace it with a
            ' stored template.
            Dim theContourTemplate = New ContourTemplate({},
                                                         400,
                                                         "Default")
            'Read states
            UpdateStatusPanelInformation(" Reading the .DAT file... (0%)")

            With _model.svBEModelDataSource.svBEMeshDataSource
                If svDataSource.SlopeSolverIsRunning Then
                    ' While the slope solver runs, the slot count follows the caller's current
                    ' custom names; otherwise it is the fixed default count.
                    .NumCustomVariableNames = theCurrentCustomVariableNames.Count
                Else
                    .NumCustomVariableNames = SVSBEMeshDataSource.DEFAULT_NUM_CUSTOMVARIABLESLOTS
                End If

                _importer = New ImportAcuMeshDATFile(.NumCustomVariableNames)
                ' The importer receives the time/stage indexes and region layers currently
                ' selected on the mesh data source; its Zones, Loaded* lists and TimeUnit are read
                ' after this call.
                _importer.Read(filename, _model.svBEModelDataSource.svBEMeshDataSource.SelectedTimeAndStageIndexes, _model.svBEModelDataSource.svBEMeshDataSource.SelectedRegionLayers)

                .VariableNames = _importer.Variables

                .CustomVariableNames = GetCustomVariables(svDataSource,
                                                          theCurrentCustomVariableNames,
                                                          .NumCustomVariableNames,
                                                          .VariableNames,
                                                          blnReadDATForIC)

                ' Custom names overwrite the last NumCustomVariableNames entries of VariableNames,
                ' and empty names keep the importer's entry. Example: 10 names, 3 slots, custom
                ' index 1 is written to position 10 - 3 + 1 = 8. This relies on VariableNames
                ' holding at least NumCustomVariableNames entries.
                For i = 0 To .CustomVariableNames.Count - 1
                    If String.IsNullOrEmpty(.CustomVariableNames(i)) Then
                        Continue For
                    End If
                    ' A non-empty custom name past the last slot has nowhere to go, so the load
                    ' stops with an exception.
                    If i >= .NumCustomVariableNames Then
                        Throw New System.IO.InvalidDataException("There is insufficient space for the solver to process import DAT file data, please contact the developers.")
                    End If
                    .VariableNames.Item(.VariableNames.Count - .NumCustomVariableNames + i) = .CustomVariableNames(i)
                Next

                ' Any entries left past the slot count are null or empty here, because a non-empty
                ' one would have thrown above. Trimming them keeps CustomVariableNames the same
                ' length as the slot count.
                If .CustomVariableNames.Count - .NumCustomVariableNames > 0 Then
                    .CustomVariableNames.RemoveRange(.NumCustomVariableNames, .CustomVariableNames.Count - .NumCustomVariableNames)
                End If

                ' Blanking settings are touched only when they already hold a non-empty name list
                ' of a different size. The list is replaced, and each stored index is capped at
                ' the new last position, e.g. index 12 with 10 names becomes 9.
                If If(.ValueBlankingSettings?.VariableNames?.Count, 0) > 0 AndAlso
                    .ValueBlankingSettings.VariableNames.Count <> .VariableNames.Count Then
                    .ValueBlankingSettings.VariableNames = .VariableNames

                    For Each theVariableInfo As LayerSettingStructures.VALUE_BLANKING In .ValueBlankingSettings.LayerInfoList
                        theVariableInfo.variableIndex = Math.Min(theVariableInfo.variableIndex,
                                                                 .ValueBlankingSettings.VariableNames.Count - 1)
                    Next
                End If

                ' Flow line settings get the same treatment: a new name list when the size
                ' differs, with the U, V and W indexes and every per-path index capped at the last
                ' valid position.
                If If(.FlowLineSettings?.VariableNames?.Count, 0) > 0 AndAlso
                   .FlowLineSettings.VariableNames.Count <> .VariableNames.Count Then
                    .FlowLineSettings.VariableNames = .VariableNames

                    .FlowLineSettings.UIndex = Math.Min(.FlowLineSettings.UIndex, .FlowLineSettings.VariableNames.Count - 1)
                    .FlowLineSettings.VIndex = Math.Min(.FlowLineSettings.VIndex, .FlowLineSettings.VariableNames.Count - 1)
                    .FlowLineSettings.WIndex = Math.Min(.FlowLineSettings.WIndex, .FlowLineSettings.VariableNames.Count - 1)

                    For Each theFlowPathTimeInfo As FLOW_PATH_TIME In .FlowLineSettings.FlowPathTimeInfoList
                        theFlowPathTimeInfo.u_index = Math.Min(theFlowPathTimeInfo.u_index, .FlowLineSettings.VariableNames.Count - 1)
                        theFlowPathTimeInfo.v_index = Math.Min(theFlowPathTimeInfo.v_index, .FlowLineSettings.VariableNames.Count - 1)
                        theFlowPathTimeInfo.w_index = Math.Min(theFlowPathTimeInfo.w_index, .FlowLineSettings.VariableNames.Count - 1)
                    Next
                End If

                ' Particle path settings follow the same rule as the flow line settings above.
                If If(.ParticlePathSettings?.VariableNames?.Count, 0) > 0 AndAlso
                   .ParticlePathSettings.VariableNames.Count <> .VariableNames.Count Then
                    .ParticlePathSettings.VariableNames = .VariableNames

                    .ParticlePathSettings.UIndex = Math.Min(.ParticlePathSettings.UIndex, .ParticlePathSettings.VariableNames.Count - 1)
                    .ParticlePathSettings.VIndex = Math.Min(.ParticlePathSettings.VIndex, .ParticlePathSettings.VariableNames.Count - 1)
                    .ParticlePathSettings.WIndex = Math.Min(.ParticlePathSettings.WIndex, .ParticlePathSettings.VariableNames.Count - 1)

                    For Each theParticleVarInfo As LayerParticleTrackingSettings.PARTICLE_VAR In .ParticlePathSettings.VarInfoList
                        theParticleVarInfo.u_index = Math.Min(theParticleVarInfo.u_index, .ParticlePathSettings.VariableNames.Count - 1)
                        theParticleVarInfo.v_index = Math.Min(theParticleVarInfo.v_index, .ParticlePathSettings.VariableNames.Count - 1)
                        theParticleVarInfo.w_index = Math.Min(theParticleVarInfo.w_index, .ParticlePathSettings.VariableNames.Count - 1)
                    Next
                End If

                ' With no states container yet, a grouping entity is added and the lookup cache
                ' rebuilt, so that the state lookups used below can see it.
                If svDataSource.FEAStates Is Nothing Then
                    svDataSource.ExternalUserEntities1.Add(New GroupingEntity(60007,
                                                                        "FEA States"))
                    svDataSource.RebuildEntityLookupCache()
                ElseIf Not blnJustLoadData Then
                    ' A full load discards all previous states and any contour and general
                    ' iso-surfaces before creating new ones.
                    svDataSource.FEAStates.Clear()
                    If svDataSource.ContourIsoSurfaces IsNot Nothing Then
                        svDataSource.ContourIsoSurfaces.Clear()
                    End If
                    If svDataSource.GeneralIsoSurfaces IsNot Nothing Then
                        svDataSource.GeneralIsoSurfaces.Clear()
                    End If
                Else
                    ' A data-only load keeps the zone nodes but detaches their zones, so that the
                    ' reattach loops below can find free nodes by Zone Is Nothing.
                    For Each theAcuMeshFEAState As AcuMeshFEAState In svDataSource.FEAStates
                        For Each tmpNode As ZoneNode In theAcuMeshFEAState.Collection
                            tmpNode.Zone = Nothing
                        Next
                    Next
                End If

                ' The name lists are rebuilt from the loaded zones, each name stored once in
                ' first-seen order.
                .RegionNames.Clear()
                .LayerNames.Clear()
                .RegionLayerNames.Clear()

                'Assign each zone to each State based on the zone's stage number
                If _importer.AvailableDistinctTimeSteps.Count < 2 Then
                    'This is stage solution, all zones have the time time and should be assigned to one state
                    'states are selected based on the zone's stage number
                    Dim runAsInitialCondition = False

                    ' Only SVFEA with exactly 2 stages and preconditioning display off, or the GP,
                    ' FEHM and SEISMIC solvers, mark the first stage as an initial condition; any
                    ' other solver leaves the flag False.
                    If svDataSource.CurrentSolver = GlobalSettings.SOLVER.SVFEA Then
                        If Not svDataSource.GlobalModelSettings Is Nothing Then
                            runAsInitialCondition = (svDataSource.GlobalModelSettings.SelectData.STAGES = 2 AndAlso
                                    svDataSource.GlobalModelSettings.SelectData.SSPreConditioningDisplay = False) 'runAsInitialCondition when stages = 2 and Precondition = False
                        End If

                    ElseIf svDataSource.CurrentSolver = GlobalSettings.SOLVER.GP OrElse svDataSource.CurrentSolver = GlobalSettings.SOLVER.FEHM OrElse svDataSource.CurrentSolver = GlobalSettings.SOLVER.SEISMIC Then
                        runAsInitialCondition = True
                    End If

                    If blnJustLoadData Then
                        ' Existing states can be reused only if there is one per loaded stage. A 3D
                        ' model also needs its iso-surfaces, which the full load clears.
                        If svDataSource.FEAStates.Count <> _importer.LoadedDistinctStages.Count OrElse (svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION AndAlso svDataSource.ContourIsoSurfaces.Count = 0) Then
                            ' By this point the existing zone nodes have already had their Zone
                            ' references cleared above.
                            Return False
                        End If
                        For stateNumber As Integer = 0 To _importer.LoadedDistinctStages.Count - 1
                            With DirectCast(svDataSource.FEAStates(stateNumber), AcuMeshFEAState)
                                ' Example: SVFEA with STAGES = 2, preconditioning off and 3 loaded
                                ' stages gives InitialCondition True for state 0 only; with a
                                ' single loaded stage no state is flagged.
                                .InitialCondition = stateNumber = 0 AndAlso
                                    _importer.LoadedDistinctStages.Count > 1 AndAlso
                                    runAsInitialCondition
                                .Transient = False
                                .Stage = stateNumber + 1
                                .StageTotal = _importer.LoadedDistinctStages.Count
                            End With
                        Next
                    Else
                        For stateNumber As Integer = 0 To _importer.LoadedDistinctStages.Count - 1
                            ' Each new state gets a unique key and is named "State" followed by
                            ' its position, e.g. "State0".
                            Dim aState = New AcuMeshFEAState(_model.svFEModelDataSource.GetUniqueIndexID(),
                                                           "State" &
                                                           stateNumber)
                            aState.InitialCondition = stateNumber = 0 AndAlso
                                _importer.LoadedDistinctStages.Count > 1 AndAlso
                                runAsInitialCondition
                            aState.Transient = False
                            aState.Stage = stateNumber + 1
                            aState.StageTotal = _importer.LoadedDistinctStages.Count

                            svDataSource.FEAStates.Add(aState)
                        Next
                    End If

                    ' Rebuilt so that FEAState(stateNumber) below resolves the states just added
                    ' or updated.
                    svDataSource.RebuildEntityLookupCache()

                    ' A zone's state is the position of its TimeAndStageIndex within
                    ' LoadedTimeAndStageIndexes, e.g. loaded [4, 7, 9] and zone index 7 gives
                    ' state 1. In this branch that position is used directly as a stage state
                    ' number.
                    For zoneNumber = 0 To _importer.Zones.Count - 1
                        'assign zones to states
                        Dim stateNumber = -1
                        For iloop = 0 To _importer.LoadedTimeAndStageIndexes.Count - 1
                            If _importer.LoadedTimeAndStageIndexes(iloop) = _importer.Zones(zoneNumber).TimeAndStageIndex Then
                                stateNumber = iloop
                                Exit For
                            End If
                        Next
                        ' An unmatched zone ends the whole zone loop, so later zones are neither
                        ' attached nor added to the name lists.
                        If stateNumber = -1 Then Exit For

                        If blnJustLoadData Then
                            ' The zone goes to the first node in the state that is still free.
                            ' Zones are therefore matched to existing nodes in node order.
                            For Each aZoneNode As ZoneNode In svDataSource.FEAState(stateNumber)
                                If aZoneNode.Zone Is Nothing Then
                                    aZoneNode.Zone = _importer.Zones(zoneNumber)
                                    aZoneNode.EnableRtc = Not svDataSource.SlopeSolverIsRunning

                                    ' Picks up the node's stored contour template when the view
                                    ' holds one under the node's key and the current template key
                                    ' is not a custom one.
                                    If Not TemplateBase.IsTemplateKeyCustom(theContourTemplate.Key) _
                                       AndAlso _model.viewTemplate IsNot Nothing _
                                       AndAlso _model.viewTemplate.AllContourTemplates.ExistsByKey(aZoneNode.ContourSettings.ContourTemplateKey) Then
                                        theContourTemplate = _model.viewTemplate.AllContourTemplates.ItemByKey(aZoneNode.ContourSettings.ContourTemplateKey)
                                    End If

                                    Exit For
                                End If
                            Next
                        Else
                            'update the zoneNode's data
                            Dim newKey = _model.svFEModelDataSource.GetUniqueIndexID()
                            ' A new node is keyed and named from a fresh unique ID, e.g. key 57
                            ' gives "Zone57".
                            Dim aZoneNode = New ZoneNode(newKey,
                                                         "Zone" & newKey, _importer.Zones(zoneNumber))
                            aZoneNode.EnableRtc = Not svDataSource.SlopeSolverIsRunning
                            aZoneNode.Visible = True
                            aZoneNode.ContourSettings.ShowContours = True
                            aZoneNode.ContourSettings.Range = GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM
                            ' When a view template exists and the key is not custom, the shared
                            ' template takes this zone's key and name and a copy is stored in the
                            ' view. Each zone therefore has its own template; without a view
                            ' template, every node refers to the starting template's key.
                            If Not TemplateBase.IsTemplateKeyCustom(theContourTemplate.Key) _
                                      AndAlso _model.viewTemplate IsNot Nothing Then
                                theContourTemplate.Key = newKey
                                theContourTemplate.Name = "ZonesContourTemplate" & newKey.ToString()
                                _model.viewTemplate.AllContourTemplates.Add(New ContourTemplate(theContourTemplate))
                            End If

                            aZoneNode.ContourSettings.ContourTemplateKey = theContourTemplate.Key
                            ' Copies the chosen template's values into the node's contour
                            ' settings.
                            aZoneNode.ContourSettings.SynchronizeFromTemplate(theContourTemplate)

                            If svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION Then

                                ' NotTrue also holds when any part of the settings chain is
                                ' Nothing. Such 3D zones keep their colour but get alpha 128 out
                                ' of 255, so they are drawn half transparent.
                                If (svDataSource.GlobalModelSettings?.SolidModelSettings?.Pseudo3DAnalysis).NotTrue Then
                                    aZoneNode.FillColor = Color.FromArgb(128, aZoneNode.FillColor)
                                End If

                            End If
                            svDataSource.FEAState(stateNumber).Add(aZoneNode)
                        End If

                        ' Layer, region and region-layer names are collected once each, from zones
                        ' that matched a state.
                        If Not .LayerNames.Contains(_importer.Zones(zoneNumber).LayerName) Then
                            .LayerNames.Add(_importer.Zones(zoneNumber).LayerName)
                        End If

                        If Not .RegionNames.Contains(_importer.Zones(zoneNumber).RegionName) Then
                            .RegionNames.Add(_importer.Zones(zoneNumber).RegionName)
                        End If

                        If Not .RegionLayerNames.Contains(_importer.Zones(zoneNumber).RegionLayerName) Then
                            .RegionLayerNames.Add(_importer.Zones(zoneNumber).RegionLayerName)
                        End If
                    Next
                    ' Rebuilt after the nodes were added so that lookups include them.
                    svDataSource.RebuildEntityLookupCache()
                ElseIf _importer.LoadedTimeAndStageIndexes.Count > 1 Then
                    'this is transient solution, states are based on time steps
                    'create a state for each time step
                    If blnJustLoadData Then
                        ' A data-only reload needs exactly one existing state per loaded
                        ' time-and-stage index, and a 3D model also needs iso-surfaces that a full
                        ' load would have cleared.
                        If svDataSource.FEAStates.Count <> _importer.LoadedTimeAndStageIndexes.Count OrElse (svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION AndAlso svDataSource.ContourIsoSurfaces.Count = 0) Then
                            Return False
                        End If
                        For stateNumber As Integer = 0 To _importer.LoadedTimeAndStageIndexes.Count - 1
                            With DirectCast(svDataSource.FEAStates(stateNumber), AcuMeshFEAState)
                                .Transient = True
                                ' Time and Stage are left as they were; only the transient flag
                                ' and stage total are refreshed.
                                .StageTotal = _importer.LoadedDistinctStages.Count
                            End With
                        Next
                    Else
                        For statenumber = 0 To _importer.LoadedTimeAndStageIndexes.Count - 1
                            Dim aState = New AcuMeshFEAState(_model.svFEModelDataSource.GetUniqueIndexID(),
                                                            "State" &
                                                            statenumber)
                            aState.Transient = True
                            aState.StageTotal = _importer.LoadedDistinctStages.Count
                            ' Time starts at 0 and is set from the state's zones further down.
                            aState.Time = 0.0
                            svDataSource.FEAStates.Add(aState)
                        Next
                    End If

                    svDataSource.RebuildEntityLookupCache()

                    For zoneNumber = 0 To _importer.Zones.Count - 1
                        'Assign zones to states
                        Dim stateNumber = -1
                        ' Same mapping as the stage branch, but here each loaded time-and-stage
                        ' index has its own state.
                        For iloop = 0 To _importer.LoadedTimeAndStageIndexes.Count - 1
                            If _importer.LoadedTimeAndStageIndexes(iloop) = _importer.Zones(zoneNumber).TimeAndStageIndex Then
                                stateNumber = iloop
                                Exit For
                            End If
                        Next
                        ' An unmatched zone ends the loop here as well.
                        If stateNumber = -1 Then Exit For
                        If blnJustLoadData Then
                            For Each aZoneNode As ZoneNode In svDataSource.FEAState(stateNumber)
                                If aZoneNode.Zone Is Nothing Then
                                    aZoneNode.Zone = _importer.Zones(zoneNumber)
                                    aZoneNode.EnableRtc = Not svDataSource.SlopeSolverIsRunning

                                    If Not TemplateBase.IsTemplateKeyCustom(theContourTemplate.Key) _
                                       AndAlso _model.viewTemplate IsNot Nothing _
                                       AndAlso _model.viewTemplate.AllContourTemplates.ExistsByKey(aZoneNode.ContourSettings.ContourTemplateKey) Then
                                        theContourTemplate = _model.viewTemplate.AllContourTemplates.ItemByKey(aZoneNode.ContourSettings.ContourTemplateKey)
                                    End If

                                    Exit For
                                End If
                            Next
                        Else
                            Dim aZone As Zoned = _importer.Zones(zoneNumber)
                            Dim newKey = _model.svFEModelDataSource.GetUniqueIndexID()
                            Dim aZoneNode = New ZoneNode(newKey,
                                                         "Zone" & newKey, aZone)
                            aZoneNode.EnableRtc = Not svDataSource.SlopeSolverIsRunning
                            aZoneNode.Visible = True
                            aZoneNode.ContourSettings.ShowContours = True
                            aZoneNode.ContourSettings.Range = GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM
                            If Not TemplateBase.IsTemplateKeyCustom(theContourTemplate.Key) _
                                   AndAlso _model.viewTemplate IsNot Nothing Then
                                theContourTemplate.Key = newKey
                                theContourTemplate.Name = "ZonesContourTemplate" & newKey.ToString()
                                _model.viewTemplate.AllContourTemplates.Add(New ContourTemplate(theContourTemplate))
                            End If
                            aZoneNode.ContourSettings.ContourTemplateKey = theContourTemplate.Key
                            aZoneNode.ContourSettings.SynchronizeFromTemplate(theContourTemplate)

                            If svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION Then

                                If (svDataSource.GlobalModelSettings?.SolidModelSettings?.Pseudo3DAnalysis).NotTrue Then
                                    aZoneNode.FillColor = Color.FromArgb(128, aZoneNode.FillColor)
                                End If

                                ' A Nothing result from the nullable chain is treated as False by
                                ' If, so this block runs only when Pseudo3DAnalysis is set to
                                ' True.
                                If svDataSource.GlobalModelSettings?.SolidModelSettings?.Pseudo3DAnalysis Then
                                    aZoneNode.ContourSettings.SkipLineSorting = True
                                    ' The last depositional filling entry's EndTime is taken as
                                    ' the final time. Only zones at exactly that time are included
                                    ' in calculations for the current stage. This needs
                                    ' Pseudo3DModel to have at least one filling entry.
                                    Dim maxtime = svDataSource.Pseudo3DModel.DepositionalFillingData(svDataSource.Pseudo3DModel.DepositionalFillingData.Count - 1).EndTime
                                    If (aZone.CurrentTime = maxtime) Then
                                        'Max Time
                                        aZoneNode.Zone.IncludeInCalculationsForCurrentStage = True
                                    Else
                                        'not Max time
                                        aZoneNode.Zone.IncludeInCalculationsForCurrentStage = False
                                    End If
                                End If

                            End If
                            svDataSource.FEAState(stateNumber).Add(aZoneNode)
                            ' The state's time, stage and description come from its zone; if
                            ' several zones map to one state, the last one written wins.
                            DirectCast(svDataSource.FEAStates(stateNumber), AcuMeshFEAState).Time = aZone.CurrentTime
                            DirectCast(svDataSource.FEAStates(stateNumber), AcuMeshFEAState).Stage = aZone.StageNumber
                            DirectCast(svDataSource.FEAStates(stateNumber), AcuMeshFEAState).FriendlyDescription = aZone.FriendlyDescription

                        End If

                        If Not .LayerNames.Contains(_importer.Zones(zoneNumber).LayerName) Then
                            .LayerNames.Add(_importer.Zones(zoneNumber).LayerName)
                        End If

                        If Not .RegionNames.Contains(_importer.Zones(zoneNumber).RegionName) Then
                            .RegionNames.Add(_importer.Zones(zoneNumber).RegionName)
                        End If

                        If Not .RegionLayerNames.Contains(_importer.Zones(zoneNumber).RegionLayerName) Then
                            .RegionLayerNames.Add(_importer.Zones(zoneNumber).RegionLayerName)
                        End If
                    Next

                    svDataSource.RebuildEntityLookupCache()
                    For stateNumber = 0 To svDataSource.FEAStates.Count - 1
                        ' Every state's TimeTotal is the Time of the last state, e.g. times 0, 5
                        ' and 10 give TimeTotal 10 for all three.
                        DirectCast(svDataSource.FEAStates(stateNumber), AcuMeshFEAState).TimeTotal = DirectCast(svDataSource.FEAStates(svDataSource.FEAStates.Count - 1), AcuMeshFEAState).Time
                        DirectCast(svDataSource.FEAStates(stateNumber), AcuMeshFEAState).TimeUnit = _importer.TimeUnit
                    Next
                Else
                    'no data
                    Return False
                End If

                ' Runs after every zone has been attached, so the extremes cover all zones in each
                ' state, for both stage and transient loads.
                For stateNumber = 0 To svDataSource.FEAStates.Count - 1
                    DirectCast(svDataSource.FEAStates(stateNumber), AcuMeshFEAState).RecalculateMaxMin()
                Next
            End With
            Return True
        End Function

        ''' <summary>
        ''' Reports the importer's percentage in the same text format as the initial 0% message.
        ''' </summary>
        Private Sub Importer_ImportProgress(percent As Integer) Handles _importer.ImportProgress
            UpdateStatusPanelInformation(" Reading the .DAT file... (" & percent.ToString() & "%)")
        End Sub

        ''' <summary>
        ''' Reports whether the importer finished or aborted the read.
        ''' </summary>
        Private Sub Importer_ImportComplete(success As Boolean) Handles _importer.ImportComplete
            If success Then
                UpdateStatusPanelInformation(" Reading the .DAT file... Done")
            Else
                UpdateStatusPanelInformation(" Reading the .DAT file... Aborted!")
            End If
        End Sub
    End Class

End Namespace
