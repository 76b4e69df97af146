' Keeps the display-side state of one mesh results data set: variable names and their overall
' ranges, per-name colour overrides, layer settings, value blanking and specific contour lines.
' _variableNames fixes the column order of every zone's Datum, and its last NumCustomVariableNames
' columns are filled by UpdateAndCalculateCustomVariables. That method then calls
' RecalculateAllStates to reapply blanking, rebuild zones and refresh the ranges.
' SetDefaultContourRanges turns those ranges into per-zone contour settings and copies them onto
' isosurfaces. After loading, SYMENIAValidate repairs entities, keys, templates and colour lists,
' and InitializeEachLayer sets up each layer, default contour variables and, in 3D, isosurfaces
' per zone.
Imports System.IO
Imports System.Threading.Tasks
Imports SYMENIA.IO
Imports SYMENIA.Model
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSCAD
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.SYMENIADataSource
Imports SYMENIA.SVSFEModels.SYMENIAInitialConditions
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.View

Namespace SVSBEMesh
    ''' <summary>
    ''' Marked serializable and disposable. Disposing releases the top-level filled entities held in
    ''' UserEntities, each under its write lock. Several properties carry XML attributes that rename
    ''' members or leave them out when saved.
    ''' </summary>
    <Serializable()>
    Public Class SVSBEMeshDataSource
        Implements IDisposable
        ''' <summary>
        ''' Shared and writable rather than a constant. The _numCustomVariableNames initializer
        ''' reads it each time an instance is built, so a change affects only instances created
        ''' afterwards.
        ''' </summary>
        Public Shared DEFAULT_NUM_CUSTOMVARIABLESLOTS As Integer = 40 ' Default number of custom variable slots

        ''' <summary>
        ''' Together with DEFAULT_VARIABLE_REVERSED this pair means "no override". Lookups for
        ''' unlisted names return it, and UpdateVariableSchemeAndReversed deletes an entry that is
        ''' set back to it instead of storing it.
        ''' </summary>
        Private Const DEFAULT_VARIABLE_COLOR_SCHEME As GeneralDEF.COLOR_SCHEME = GeneralDEF.COLOR_SCHEME.AUTUMN
        Private Const DEFAULT_VARIABLE_REVERSED As Boolean = False
        ''' <summary>
        ''' Column order for every zone's Datum table. It is also the index space used by
        ''' GetVariableIndex, the statistics arrays, blanking rules and the per-variable contour
        ''' lists. The trailing NumCustomVariableNames entries are the custom slots.
        ''' </summary>
        Private _variableNames As New List(Of String)
        ''' <summary>
        ''' Size of the custom block at the end of _variableNames. CalculateVariable treats every
        ''' one of these trailing columns as computed, whether or not a custom name was written into
        ''' it.
        ''' </summary>
        Private _numCustomVariableNames As Integer = DEFAULT_NUM_CUSTOMVARIABLESLOTS
        ''' <summary>
        ''' Names copied into the start of the custom block. Only the first Math.Min(Count,
        ''' NumCustomVariableNames) of them are used.
        ''' </summary>
        Private _customVariableNames As New List(Of String)
        ''' <summary>
        ''' Overall minimum per variable across non-initial states, rebuilt by RecalculateAllStates
        ''' together with _variableMax. Both stay Nothing until that method first runs.
        ''' </summary>
        Private _variableMin As Double()
        Private _variableMax As Double()
        ''' <summary>
        ''' The three lists starting here are index-aligned: the variable name at position i owns
        ''' the scheme and reversed flag at position i. They hold only names whose colours differ
        ''' from the defaults.
        ''' </summary>
        Private _colorMapVariables As List(Of String) = New List(Of String)
        Private _colorMapVariablesIso As List(Of String) = New List(Of String)
        Private _colorMapVariableSchemes As List(Of GeneralDEF.COLOR_SCHEME) = New List(Of GeneralDEF.COLOR_SCHEME)
        Private _colorMapVariableReversed As List(Of Boolean) = New List(Of Boolean)
        ''' <summary>
        ''' Isosurface counterparts of the zone colour lists. SYMENIAValidate_ColorMapData pads them
        ''' from the zone lists when they are shorter, so each position still gets a value.
        ''' </summary>
        Private _colorMapVariableSchemesIso As List(Of GeneralDEF.COLOR_SCHEME) = New List(Of GeneralDEF.COLOR_SCHEME)
        Private _colorMapVariableReversedIso As List(Of Boolean) = New List(Of Boolean)
        Private strFileName As String
        ''' <summary>
        ''' Holds the moment the instance was created until FileTimeTag is assigned.
        ''' </summary>
        Private dFileTimeTag As Date = Date.Now
        Private strTitle As String
        Private _isSecondaryVarsConverted As Boolean
        Private _pseudoAnalysis As Boolean = False
        ''' <summary>
        ''' NULL means not yet decided. SystemType() derives the real value from the coordinate
        ''' variable names on first use.
        ''' </summary>
        Private _systemType As GeneralDEF.SYSTEM_TYPE = GeneralDEF.SYSTEM_TYPE.NULL
        Private _layerNames As New List(Of String) ' Name of Layers Defined
        Private _regionNames As New List(Of String) ' Name of Regions 
        Private _regionLayerNames As New List(Of String) 'Name = Region + layer
        ''' <summary>
        ''' Both selections stay Nothing until assigned through their properties; nothing in this
        ''' class creates them.
        ''' </summary>
        Private _selectedTimeAndStageIndexes As List(Of Integer) = Nothing
        Private _selectedRegionLayers As List(Of String) = Nothing
        Private _userEntities As EntityCollection = Nothing
        ''' <summary>
        ''' After Clear these settings objects are Nothing. InitializeEachLayer, UpdateVectorData
        ''' and the validation methods use them without a check, so new objects must be assigned
        ''' through the matching properties before those run.
        ''' </summary>
        Private regionLayerInfo As LayerRegionSettings = New LayerRegionSettings
        Private meshLayerInfo As LayerMeshSettings = New LayerMeshSettings
        Private nodeLayerInfo As LayerNodeSettings = New LayerNodeSettings
        Private vectorLayerInfo As LayerVectorSettings = New LayerVectorSettings
        Private crossLayerInfo As LayerCrossSettings = New LayerCrossSettings
        Private flowLineLayerInfo As LayerFlowLineSettings = New LayerFlowLineSettings
        Private particlePathLayerInfo As LayerParticleTrackingSettings = New LayerParticleTrackingSettings
        Private _showSelectedNodeInfoLegend As Boolean = True
        Private _showVarDescription As Boolean = True
        Private _showIsoVarDescription As Boolean = True
        Private explosionInfo As LayerExplosionSettings = New LayerExplosionSettings
        Private valueBlankingSetting As ValueBlanking = New ValueBlanking()
        ''' <summary>
        ''' Stays -1 until a projection is chosen through SelectedProjection.
        ''' </summary>
        Private _selectedProjection As Integer = -1
        Private _contourLines As List(Of LayerContourLineSettings) = New List(Of LayerContourLineSettings)
        Private Width1D As Double = 1.0
        Private Center1D As Double = 0.6
        Private _pseudo3D_DeformedVolumeVsTime As List(Of Double())
        Private _pseudo3D_FluxCumulativeVsTimeAtTop As List(Of Double())
        Private _pseudo3D_FluxCumulativeVsTimeAtBottom As List(Of Double())

        Public modelID As String

        ''' <summary>
        ''' Starts with an empty file name and title. While the file name is empty,
        ''' InitializeEachLayer does nothing for a model that is not one-dimensional.
        ''' </summary>
        Public Sub New()
            strFileName = ""
            strTitle = ""
        End Sub

        ''' <summary>
        ''' Empties the layer, region and region-layer name lists and the specific contour lines,
        ''' and drops every layer settings object and the value blanking settings. Variable names,
        ''' statistics, colour overrides, file details and user entities are left as they are.
        ''' </summary>
        Public Sub Clear()
            _layerNames.Clear()
            _regionNames.Clear()
            _regionLayerNames.Clear()
            valueBlankingSetting = Nothing
            regionLayerInfo = Nothing
            meshLayerInfo = Nothing
            nodeLayerInfo = Nothing
            vectorLayerInfo = Nothing
            crossLayerInfo = Nothing
            flowLineLayerInfo = Nothing
            particlePathLayerInfo = Nothing
            explosionInfo = Nothing
            _contourLines.Clear()
        End Sub

        '' The current system type is used for storing multiple system types in one database
        Public Function SystemType() As GeneralDEF.SYSTEM_TYPE
            ' The type is derived lazily. When there are no variable names, CheckFor3DVariables
            ' leaves it NULL, so the check repeats on each call until names exist.
            If _systemType = GeneralDEF.SYSTEM_TYPE.NULL Then
                CheckFor3DVariables()
            End If
            Return _systemType
        End Function

        Public Function GetVariableName(index As Integer) As String
            ' Out-of-range indexes, including -1 from a failed GetVariableIndex, give an empty
            ' string instead of an exception. With 5 names, index 5 returns an empty string.
            If index < _variableNames.Count AndAlso index >= 0 Then
                Return _variableNames(index)
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Returns the internal array itself, so edits made by a caller change the stored
        ''' statistics until the next RecalculateAllStates replaces the array.
        ''' </summary>
        Public ReadOnly Property VariableMin() As Double()
            Get
                Return _variableMin
            End Get
        End Property

        Public ReadOnly Property VariableMax() As Double()
            Get
                Return _variableMax
            End Get
        End Property

        ''' <summary>
        ''' Linear search that returns the first position whose trimmed name equals strVarName
        ''' ignoring case, or -1 when there is no match or no list. Only the stored name is trimmed:
        ''' a stored " uw " matches "uw", but the argument " uw" does not match a stored "uw".
        ''' </summary>
        Public Function GetVariableIndex(strVarName As String) _
                                        As Integer

            Dim index As Integer

            If IsNothing(VariableNames) Then
                Return -1
            End If

            For index = 0 To _variableNames.Count - 1
                If String.Compare(Trim(VariableNames(index)).ToLower, strVarName.ToLower,
                                  True) = 0 Then
                    Return index
                End If
            Next index

            Return -1

        End Function

        ''' <summary>
        ''' Refreshes all states after variable values or names change. Blanking flags are computed
        ''' first for every zone. Each zone then receives its own copy of the variable names and
        ''' either a full geometry rebuild or only new vertex data, after which each state
        ''' recomputes its own min and max and its shared node list. The overall statistics are
        ''' gathered last, once every state has finished.
        ''' </summary>
        Public Sub RecalculateAllStates(feaStates As EntityCollection,
                                        Optional blnRebuildGeometryCache As Boolean = True)
            CalculateValueBlanking(feaStates)

            Parallel.ForEach(feaStates, Sub(states)
                                            Dim theState As AcuMeshFEAState = CType(states, AcuMeshFEAState)
                                            Dim theNodes = theState.Collection
                                            Parallel.ForEach(theNodes, Sub(col)
                                                                           Dim theZoneNode As ZoneNode = CType(col, ZoneNode)
                                                                           ' A new list is built for each zone, so later edits
                                                                           ' to _variableNames do not reach the zones until
                                                                           ' this method runs again.
                                                                           theZoneNode.Zone.Variables = New List(Of String)(_variableNames)
                                                                           If blnRebuildGeometryCache Then
                                                                               theZoneNode.RebuildGeometryCache()
                                                                           Else
                                                                               theZoneNode.Zone.CalculateVertexData()
                                                                           End If
                                                                       End Sub)
                                            theState.RecalculateMaxMin() 'cannot parallel as it saves its variable to state
                                            theState.BuildSharedNodeList()
                                        End Sub)

            ' The arrays are resized to the current name count on every call. With no names, ReDim
            ' to -1 gives empty arrays and the loop below does nothing.
            ReDim _variableMin(_variableNames.Count - 1)
            ReDim _variableMax(_variableNames.Count - 1)
            For varIndex As Integer = 0 To _variableNames.Count - 1
                ' The seeds are chosen so that any real value replaces them. Initial-condition
                ' states are skipped: states with ranges 2..5 and -1..3 plus an initial state at
                ' -10..0 give -1..5. If every state is initial, the seeds remain and min ends up
                ' above max.
                _variableMin(varIndex) = Double.MaxValue
                _variableMax(varIndex) = Double.MinValue
                ' Reads each state's VariableMin and VariableMax by variable position, so every
                ' state's arrays must have at least as many entries as _variableNames.
                For stateIndex As Integer = 0 To feaStates.Count - 1 'Not intital step
                    With CType(feaStates(stateIndex), AcuMeshFEAState)
                        If Not .InitialCondition Then
                            _variableMin(varIndex) = Math.Min(.VariableMin(varIndex), _variableMin(varIndex))
                            _variableMax(varIndex) = Math.Max(.VariableMax(varIndex), _variableMax(varIndex))
                        End If
                    End With
                Next stateIndex
            Next varIndex

        End Sub

        ''' <summary>
        ''' Writes the custom names into the custom block of three name lists, computes those
        ''' columns for every node of every state, and finally refreshes vector ranges for
        ''' stateIndex when the geometry was rebuilt. The value blanking list is indexed from
        ''' VariableNames.Count, so it must be at least as long as VariableNames.
        ''' </summary>
        Public Sub UpdateAndCalculateCustomVariables(theUnitType As GeneralDEF.UNIT_TYPE,
                                                     hasLargeStrain As Boolean,
                                                     gww As Single,
                                                     hasTotalStressAnalysis As Boolean,
                                                     hasCentrifugeAnalysis As Boolean,
                                                     feaStates As EntityCollection,
                                                     stateIndex As Integer,
                                                     doRebuildGeometryCache As Boolean)
            ' More custom names than slots are ignored, and fewer leave the remaining slots with
            ' their old names. Example: 50 names and 40 slots put the block at indexes 10 to 49,
            ' so 3 custom names go to indexes 10, 11 and 12.
            For i = 0 To Math.Min(CustomVariableNames.Count, NumCustomVariableNames) - 1
                VariableNames(VariableNames.Count - NumCustomVariableNames + i) = CustomVariableNames(i)
                ValueBlankingSettings.VariableNames(VariableNames.Count - NumCustomVariableNames + i) = CustomVariableNames(i)
                ' The flow line list is indexed from its own Count, so its custom block lines up
                ' with its own end even if its length differs from VariableNames.
                FlowLineSettings.VariableNames(FlowLineSettings.VariableNames.Count - NumCustomVariableNames + i) = CustomVariableNames(i)
            Next i

            CalculateVariable(theUnitType, hasLargeStrain, feaStates, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis, doRebuildGeometryCache)
            'Update Vector Data
            If doRebuildGeometryCache Then UpdateVectorData(feaStates, stateIndex)
        End Sub

        ''' <summary>
        ''' Fills the custom columns of every node. Each slot's name is mapped once to a secondary
        ''' variable kind. States are then processed in parallel: for each node the base columns are
        ''' copied into vals, and each slot's value is computed from them and written into the
        ''' node's Datum. Because vals holds only base columns, no custom value sees another.
        ''' RecalculateAllStates follows, so blanking, geometry and statistics include the new
        ''' values.
        ''' </summary>
        Private Sub CalculateVariable(theUnitType As GeneralDEF.UNIT_TYPE,
                                      hasLargeStrain As Boolean,
                                      feaStates As EntityCollection,
                                      gww As Single,
                                      hasTotalStressAnalysis As Boolean,
                                      hasCentrifugeAnalysis As Boolean,
                                      doRebuildGeometryCache As Boolean)
            ' Every slot is mapped from whatever name it currently holds, including slots that
            ' received no custom name in this call.
            Dim totVariables(NumCustomVariableNames - 1) As SecondaryVariableCalculations.SECONDARYVARIABLES
            ' Total column count. Base columns run from 0 to numCellValues -
            ' NumCustomVariableNames - 1, and the rest are computed here.
            Dim numCellValues As Integer = VariableNames.Count
            For i As Integer = 0 To NumCustomVariableNames - 1
                totVariables(i) = SecondaryVariableCalculations.GetSecondaryVariable(VariableNames(numCellValues - NumCustomVariableNames + i))
            Next

            ' Built once from the full name list and then shared, read-only, by all parallel
            ' workers.
            Dim variableIndexLookupTable As Dictionary(Of String, Integer) = SecondaryVariableCalculations.BuildVariableIndexLookupTable(VariableNames)
            ' One state per parallel iteration; the zones and nodes inside a state run
            ' sequentially on that worker.
            Parallel.For(0,
                         feaStates.Count,
                         Sub(j)
                             Dim theState As AcuMeshFEAState = CType(feaStates(j), AcuMeshFEAState)
                             For i As Integer = 0 To theState.Collection.Count - 1
                                 Dim z As Zoned = CType(theState.Collection(i), ZoneNode).Zone
                                 ' Zone nodes without a zone are skipped here.
                                 If Not z Is Nothing Then
                                     For k As Integer = 0 To z.NodeCount - 1
                                         ' A fresh buffer is made for each node, so parallel
                                         ' states never share value arrays.
                                         Dim vals(numCellValues - NumCustomVariableNames - 1) As Double
                                         For m As Integer = 0 To numCellValues - NumCustomVariableNames - 1
                                             vals(m) = CType(z.Datum(k, m), Double)
                                         Next m

                                         For m As Integer = 0 To NumCustomVariableNames - 1
                                             ' The computed value replaces this slot's column for
                                             ' the node. System type, units, strain, gww and the
                                             ' analysis flags are passed through unchanged for
                                             ' every slot.
                                             z.Datum(k, numCellValues - NumCustomVariableNames + m) = SecondaryVariableCalculations.Calculate(totVariables(m),
                                              variableIndexLookupTable,
                                              vals,
                                              SystemType(),
                                              theUnitType,
                                              hasLargeStrain,
                                              gww,
                                              hasTotalStressAnalysis,
                                              hasCentrifugeAnalysis)
                                         Next m
                                     Next k
                                 End If
                             Next i

                         End Sub)
            ' Runs only after the parallel loop completes, so blanking and statistics see every
            ' computed column; doRebuildGeometryCache chooses between a full rebuild and new
            ' vertex data.
            RecalculateAllStates(feaStates, doRebuildGeometryCache)
        End Sub

        ''' <summary>
        ''' Recomputes each zone's per-node blanked flags from ValueBlankingSettings. A zone first
        ''' gets its starting state from SetBlankingData when MatchAllConstraints and
        ''' ShowValueBlanking are both on, and from ResetBlankingData otherwise. Its BlankingMode is
        ''' then set, and every active rule is applied to each node while ShowValueBlanking is on.
        ''' With ShowValueBlanking off, only the reset runs. A Nothing collection does nothing.
        ''' </summary>
        Private Sub CalculateValueBlanking(stateCollection As EntityCollection)
            If stateCollection IsNot Nothing Then
                For stateCount As Integer = 0 To stateCollection.Count - 1
                    ' Every entity in a state's collection is cast to ZoneNode and its Zone is
                    ' used directly. Unlike CalculateVariable, this method has no check for zones
                    ' that are Nothing.
                    For iCount As Integer = 0 To CType(stateCollection(stateCount), GroupingEntity).Collection.Count - 1
                        Dim z As Zoned = CType(CType(stateCollection(stateCount), GroupingEntity).Collection(iCount), ZoneNode).Zone

                        If ValueBlankingSettings.MatchAllConstraints AndAlso ValueBlankingSettings.ShowValueBlanking Then
                            z.SetBlankingData()
                        Else
                            z.ResetBlankingData()
                        End If

                        ' BlankingMode is copied to every zone even when blanking is switched off.
                        z.BlankingMode = ValueBlankingSettings.BlankMethod

                        For i As Integer = 0 To ValueBlankingSettings.LayerInfoList.Count - 1
                            Dim layerInfo As LayerSettingStructures.VALUE_BLANKING = ValueBlankingSettings.LayerInfoList(i)

                            If ValueBlankingSettings.ShowValueBlanking AndAlso layerInfo.active Then
                                For k As Integer = 0 To z.NodeCount - 1
                                    Dim blanking As Boolean
                                    ' A compareCondition above 0 selects >=, and anything else
                                    ' selects <=. The right side is either the fixed contantValue
                                    ' or another variable at the same node. Example: a node value
                                    ' of 5 against the constant 3 gives True under >= and False
                                    ' under <=.
                                    If layerInfo.compareCondition > 0 Then
                                        If layerInfo.isConstant Then
                                            blanking = z.Datum(k, layerInfo.variable) >= layerInfo.contantValue
                                        Else
                                            blanking = z.Datum(k, layerInfo.variable) >= z.Datum(k, layerInfo.variableIndex)
                                        End If
                                    Else
                                        If layerInfo.isConstant Then
                                            blanking = z.Datum(k, layerInfo.variable) <= layerInfo.contantValue
                                        Else
                                            blanking = z.Datum(k, layerInfo.variable) <= z.Datum(k, layerInfo.variableIndex)
                                        End If
                                    End If

                                    If ValueBlankingSettings.MatchAllConstraints Then
                                        ' In match-all mode a node that is already unblanked stays
                                        ' unblanked, and otherwise takes the rule's result, so the
                                        ' rules combine with AND. Two rules giving True then False
                                        ' leave the node False.
                                        z.IsDatumBlanked(k) = If(z.IsDatumBlanked(k) = False, False, blanking)
                                    Else
                                        ' Otherwise a node that is already blanked stays blanked,
                                        ' so the rules combine with OR. True then False leaves the
                                        ' node True.
                                        z.IsDatumBlanked(k) = If(z.IsDatumBlanked(k) = True, True, blanking)
                                    End If

                                Next k
                            End If
                        Next i
                    Next iCount
                Next stateCount
            End If
        End Sub

        ''' <summary>
        ''' Calculates the default contour range for each variable for each zone node in the data set
        ''' </summary>
        ''' <param name="svDataSource">The data source containing the variable statistic information</param>
        ''' <param name="globalRange">Indicates if this range setting will set the global contour ranges or the local contour range</param>
        Public Sub SetDefaultContourRanges(svDataSource As SYMENIAFrontEndModelSource,
                                           globalRange As Boolean)
            ' Both contour lists on every zone are replaced first, so that as variables are
            ' appended in order below, position j in each list belongs to variable j. The
            ' single-variable overload relies on this, because it indexes the lists directly.
            For Each state As AcuMeshFEAState In svDataSource.FEAStates
                For Each zn As ZoneNode In state.Collection
                    zn.PerVariableGlobalContourData = New List(Of ZoneNode.ContourVariableInformation)
                    zn.PerVariableLocalContourData = New List(Of ZoneNode.ContourVariableInformation)
                Next zn
            Next state

            ' For each variable, one global range taken from all non-initial states is given to
            ' every zone, and each state's own range is given to that state's zones.
            For j As Integer = 0 To VariableNames.Count - 1
                Dim globalMin As Double
                Dim globalMax As Double
                Dim globalCInc As Double
                Dim globalLevels As Integer
                Dim globalDigits As Integer
                GetDefaultGlobalContourRange(svDataSource, j, globalMin, globalMax, globalCInc, globalLevels, globalDigits)

                For Each state As AcuMeshFEAState In svDataSource.FEAStates
                    For Each zn As ZoneNode In state.Collection
                        ' The Add happens before indexing with j. This works only because the
                        ' lists were emptied above and then grow by one entry per variable.
                        zn.PerVariableGlobalContourData.Add(New ZoneNode.ContourVariableInformation)
                        zn.PerVariableGlobalContourData(j).Populate(globalMin, globalMax, globalLevels, globalDigits)
                    Next zn
                Next state

                For Each state As AcuMeshFEAState In svDataSource.FEAStates
                    Dim localMin As Double
                    Dim localMax As Double
                    Dim localCInc As Double
                    Dim localLevels As Integer
                    Dim localDigits As Integer
                    GetDefaultLocalContourRange(state, j, localMin, localMax, localCInc, localLevels, localDigits)

                    For Each zn As ZoneNode In state.Collection
                        zn.PerVariableLocalContourData.Add(New ZoneNode.ContourVariableInformation)
                        zn.PerVariableLocalContourData(j).Populate(localMin, localMax, localLevels, localDigits)
                    Next zn
                Next
            Next j

            ' Each isosurface copies the ranges of the zone named by its TargetZoneKey into new
            ' objects through MemberCopy, so it owns its entries rather than sharing the zone's
            ' instances. Every TargetZoneKey must resolve to a ZoneNode.
            For Each entCol As EntityCollection In {svDataSource.ContourIsoSurfaces, svDataSource.GeneralIsoSurfaces}
                For Each isoEnt As Isosurfaces In entCol
                    Dim bZoneNode As ZoneNode = CType(svDataSource.EntityFromKey(isoEnt.TargetZoneKey), ZoneNode)

                    isoEnt.PerVariableLocalContourData = New List(Of ZoneNode.ContourVariableInformation)
                    For varIndex As Integer = 0 To bZoneNode.PerVariableLocalContourData.Count - 1
                        isoEnt.PerVariableLocalContourData.Add(New ZoneNode.ContourVariableInformation)
                        isoEnt.PerVariableLocalContourData(varIndex).MemberCopy(bZoneNode.PerVariableLocalContourData(varIndex))
                    Next varIndex

                    isoEnt.PerVariableGlobalContourData = New List(Of ZoneNode.ContourVariableInformation)
                    For varIndex As Integer = 0 To bZoneNode.PerVariableGlobalContourData.Count - 1
                        isoEnt.PerVariableGlobalContourData.Add(New ZoneNode.ContourVariableInformation)
                        isoEnt.PerVariableGlobalContourData(varIndex).MemberCopy(bZoneNode.PerVariableGlobalContourData(varIndex))
                    Next varIndex
                Next isoEnt
            Next entCol
        End Sub

        ''' <summary>
        ''' Calculates the default contour range for each variable for each zone node in the data set
        ''' </summary>
        ''' <param name="svDataSource">The data source containing the variable statistic information</param>
        ''' <param name="globalRange">Indicates if this range setting will set the global contour ranges or the local contour range</param>
        ''' <param name="variableIndex">The index of the variable calculate the contour settings for</param>
        Public Sub SetDefaultContourRanges(svDataSource As SYMENIAFrontEndModelSource,
                                           globalRange As Boolean,
                                           variableIndex As Integer)
            ' Recomputes one variable's ranges in place. Unlike the full overload it adds no
            ' entries, so the per-variable lists on every zone and isosurface must already hold an
            ' entry at variableIndex, as the full overload leaves them.
            Dim globalMin As Double
            Dim globalMax As Double
            Dim globalCInc As Double
            Dim globalLevels As Integer
            Dim globalDigits As Integer
            GetDefaultGlobalContourRange(svDataSource, variableIndex, globalMin, globalMax, globalCInc, globalLevels, globalDigits)
            For Each state As AcuMeshFEAState In svDataSource.FEAStates
                For Each zn As ZoneNode In state.Collection
                    zn.PerVariableGlobalContourData(variableIndex).Populate(globalMin, globalMax, globalLevels, globalDigits)
                Next zn
            Next state

            For Each state As AcuMeshFEAState In svDataSource.FEAStates
                Dim localMin As Double
                Dim localMax As Double
                Dim localCInc As Double
                Dim localLevels As Integer
                Dim localDigits As Integer
                GetDefaultLocalContourRange(state, variableIndex, localMin, localMax, localCInc, localLevels, localDigits)
                For Each zn As ZoneNode In state.Collection
                    zn.PerVariableLocalContourData(variableIndex).Populate(localMin, localMax, localLevels, localDigits)
                Next zn
            Next

            ' Refreshes only this variable's entries on each isosurface, copying them from its
            ' target zone.
            For Each entCol As EntityCollection In {svDataSource.ContourIsoSurfaces, svDataSource.GeneralIsoSurfaces}
                For Each isoEnt As Isosurfaces In entCol
                    Dim bZoneNode As ZoneNode = CType(svDataSource.EntityFromKey(isoEnt.TargetZoneKey), ZoneNode)
                    isoEnt.PerVariableLocalContourData(variableIndex).MemberCopy(bZoneNode.PerVariableLocalContourData(variableIndex))
                    isoEnt.PerVariableGlobalContourData(variableIndex).MemberCopy(bZoneNode.PerVariableGlobalContourData(variableIndex))
                Next isoEnt
            Next entCol
        End Sub

        ''' <summary>
        ''' Calculates the default contour range for each variable for each zone node in the dataset
        ''' </summary>
        ''' <param name="svDataSource">The data source containing the variable statistic information</param>
        ''' <param name="variableIndex">The index of the variable calculate the contour settings for</param>
        ''' <param name="min">The minimum for the default contour range</param>
        ''' <param name="max">The maximum for the default contour range</param>
        ''' <param name="delta">The change in value between the contour levels</param>
        ''' <param name="inc">The number of auto contours to use</param>
        ''' <returns>The minimum, maximum and increments of the global contour range</returns>
        Public Sub GetDefaultGlobalContourRange(svDataSource As SYMENIAFrontEndModelSource,
                                                variableIndex As Integer,
                                                ByRef min As Double,
                                                ByRef max As Double,
                                                ByRef delta As Double,
                                                ByRef inc As Integer,
                                                ByRef digits As Integer)
            Dim totalMin As Double = Double.MaxValue
            Dim totalMax As Double = Double.MinValue
            Dim targetNum As Integer = 10

            ' Only non-initial states whose min and max for this variable are both numbers are
            ' combined. If no state qualifies, totalMin stays Double.MaxValue and totalMax stays
            ' Double.MinValue, and they are still passed to loose_label.
            For Each state As AcuMeshFEAState In svDataSource.FEAStates
                If Not state.InitialCondition AndAlso Not Double.IsNaN(state.VariableMin(variableIndex)) AndAlso Not Double.IsNaN(state.VariableMax(variableIndex)) Then
                    totalMin = Math.Min(state.VariableMin(variableIndex), totalMin)
                    totalMax = Math.Max(state.VariableMax(variableIndex), totalMax)

                    ' For variables named ylds or yldt, the target count handed to loose_label
                    ' drops from 10 to 2. The name check runs only inside a qualifying state.
                    If VariableNames(variableIndex).ToLower = "ylds" OrElse VariableNames(variableIndex).ToLower = "yldt" Then
                        targetNum = 2
                    End If
                End If
            Next state

            Dim looseMin As Double
            Dim looseMax As Double
            Dim looseInc As Double
            Dim looseExp As Integer
            ' loose_label produces the range, step and exponent that the branches below validate
            ' before using them.
            Algorithms.loose_label(totalMin, totalMax, targetNum, looseMin, looseMax, looseInc, looseExp, True)

            ' A usable result needs a positive step and a non-empty range. The level count is the
            ' number of steps plus one: 0 to 100 with step 10 gives numInc = 11, so delta is 10
            ' and inc is 11. A count that is infinite, NaN or above 1,000,000 falls back to delta
            ' 0 and a single level, keeping the returned range.
            If looseInc > 0.0 AndAlso looseMax > looseMin Then
                min = looseMin
                max = looseMax

                Dim numInc As Double = 1 + (looseMax - looseMin) / looseInc
                If Double.IsInfinity(numInc) OrElse Double.IsNaN(numInc) OrElse numInc > 1000000 Then
                    delta = 0.0
                    inc = 1
                Else
                    delta = looseInc
                    ' CInt rounds to the nearest integer, so a count such as 10.9999999 from
                    ' floating-point division becomes 11.
                    inc = CInt(numInc)
                End If

                digits = looseExp
            Else
                min = looseMin
                max = looseMax
                delta = 0.0
                inc = 1
                digits = looseExp
            End If
        End Sub

        ''' <summary>
        ''' Calculates the default contour range for each variable for each zone node in the dataset
        ''' </summary>
        ''' <param name="state">The fea state to calculate the local contour range for</param>
        ''' <param name="variableIndex">The index of the variable calculate the contour settings for</param>
        ''' <param name="min">The minimum for the default contour range</param>
        ''' <param name="max">The maximum for the default contour range</param>
        ''' <param name="delta">The change in value between the contour levels</param>
        ''' <param name="inc">The number of auto contours to use</param>
        Public Sub GetDefaultLocalContourRange(state As AcuMeshFEAState,
                                               variableIndex As Integer,
                                               ByRef min As Double,
                                               ByRef max As Double,
                                               ByRef delta As Double,
                                               ByRef inc As Integer,
                                               ByRef digits As Integer)
            Dim looseMin As Double
            Dim looseMax As Double
            Dim looseInc As Double
            Dim looseExp As Integer
            ' Same mapping as the global version, for a single state, with no initial-condition or
            ' NaN filtering and a fixed target of 10, even for ylds and yldt.
            Algorithms.loose_label(state.VariableMin(variableIndex), state.VariableMax(variableIndex), 10, looseMin, looseMax, looseInc, looseExp, True)

            If looseInc > 0.0 AndAlso looseMax > looseMin Then
                min = looseMin
                max = looseMax

                Dim numInc As Double = 1 + (looseMax - looseMin) / looseInc
                If Double.IsInfinity(numInc) OrElse Double.IsNaN(numInc) OrElse numInc > 1000000 Then
                    delta = 0.0
                    inc = 1
                Else
                    delta = looseInc
                    inc = CInt(numInc)
                End If

                digits = looseExp
            Else
                min = looseMin
                max = looseMax
                delta = 0.0
                inc = 1
                digits = looseExp
            End If
        End Sub

        ''' <summary>
        ''' Sets the contour variable and colour map of a ZoneNode or an Isosurfaces and records the
        ''' scheme for that variable name. Either type returns True only when the name is found;
        ''' otherwise the index is set to -1 and it returns False. Other entity types return False.
        ''' </summary>
        Public Function TrySetVariableAndColorScheme(entity As EntityBase,
                                                     theVariableName As String,
                                                     colorScheme As GeneralDEF.COLOR_SCHEME,
                                                     reverseColorMap As Boolean,
                                                     viewTemplate As LanroRenTemplate) As Boolean
            ' The name is resolved case-insensitively through GetVariableIndex. The colour map,
            ' contour template and override lists are updated even when the name is not found.
            Dim curVarIdx As Integer = GetVariableIndex(theVariableName)

            If TypeOf entity Is ZoneNode Then
                Dim bZoneNode As ZoneNode = CType(entity, ZoneNode)

                bZoneNode.ContourVariableIndex = curVarIdx
                bZoneNode.ContourSettings.GetColorMap.ColorScheme = colorScheme
                bZoneNode.ContourSettings.GetColorMap.ReverseColorMap = reverseColorMap

                ' The contour template keyed by the entity is updated too. InitializeEachLayer
                ' later copies a zone's colours back from this template when the zone already has
                ' a contour variable.
                Dim contourTemplate As ContourTemplate = viewTemplate.AllContourTemplates.ItemByKey(bZoneNode.ContourSettings.ContourTemplateKey)
                contourTemplate.ColorScheme = colorScheme
                contourTemplate.ReverseColorMap = reverseColorMap

                UpdateVariableSchemeAndReversed(theVariableName, colorScheme, reverseColorMap, _colorMapVariables, _colorMapVariableSchemes, _colorMapVariableReversed)

                TrySetVariableAndColorScheme = True
                Return curVarIdx >= 0
            ElseIf TypeOf entity Is Isosurfaces Then
                Dim bIsosurfaces As Isosurfaces = DirectCast(entity, Isosurfaces)

                bIsosurfaces.ContourVariableIndex = curVarIdx
                bIsosurfaces.ContourSettings.GetColorMap.ColorScheme = colorScheme
                bIsosurfaces.ContourSettings.GetColorMap.ReverseColorMap = reverseColorMap

                Dim contourTemplate As ContourTemplate = viewTemplate.AllContourTemplates.ItemByKey(bIsosurfaces.ContourSettings.ContourTemplateKey)
                contourTemplate.ColorScheme = colorScheme
                contourTemplate.ReverseColorMap = reverseColorMap

                ' When the iso scheme list is shorter than the zone scheme list, the iso scheme
                ' and reversed lists are first padded with the zone entries at the same positions.
                If _colorMapVariableSchemesIso.Count < _colorMapVariableSchemes.Count Then
                    SYMENIAValidate_ColorMapData()
                End If

                ' Isosurface choices go to the separate iso override lists, so zone overrides for
                ' the same name are left untouched.
                UpdateVariableSchemeAndReversed(theVariableName, colorScheme, reverseColorMap, _colorMapVariablesIso, _colorMapVariableSchemesIso, _colorMapVariableReversedIso)

                TrySetVariableAndColorScheme = True
                Return curVarIdx >= 0
            End If

            Return False
        End Function

        Public Sub InitializeEachLayer(svDataSource As SYMENIAFrontEndModelSource,
                                       viewTemplate As LanroRenTemplate)
            ' AndAlso binds tighter than OrElse, so this reads as (file name set and not
            ' one-dimensional) or one-dimensional. One-dimensional models always initialize;
            ' others initialize only once FileFullName is non-empty.
            If strFileName <> "" AndAlso
               (svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso
                svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) OrElse
               svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse
               svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                ' Coordinate names handed to the mesh layer as six variable indexes. Axisymmetric
                ' models outside the FEHM solver use R and Z, and the four "dummy" names give -1
                ' unless a variable of that name exists. All other models use X, Y, Z, Xm, Ym and
                ' Zm.
                Dim coord(5) As String

                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso Not svDataSource.CurrentSolver = GlobalSettings.SOLVER.FEHM Then
                    coord(0) = "R"
                    coord(1) = "Z"
                    coord(2) = "dummy"
                    coord(3) = "dummy"
                    coord(4) = "dummy"
                    coord(5) = "dummy"
                Else
                    coord(0) = "X"
                    coord(1) = "Y"
                    coord(2) = "Z"
                    coord(3) = "Xm"
                    coord(4) = "Ym"
                    coord(5) = "Zm"
                End If

                ' Only transient 3D models name new isosurfaces by time instead of by stage.
                Dim hasTimeDep As Boolean = svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso svDataSource.TransientProblem

                ' Most layers receive the region-layer count taken from _regionLayerNames, so
                ' those names must be filled before this runs.
                valueBlankingSetting.Initialize(VariableNames)
                regionLayerInfo.Initialize(svDataSource, viewTemplate, TotalNumberOfRegionLayers)
                meshLayerInfo.Initialize(svDataSource, viewTemplate, TotalNumberOfRegionLayers, GetVariableIndex(coord(0)), GetVariableIndex(coord(1)), GetVariableIndex(coord(2)), GetVariableIndex(coord(3)), GetVariableIndex(coord(4)), GetVariableIndex(coord(5)))
                nodeLayerInfo.Initialize(TotalNumberOfRegionLayers)
                vectorLayerInfo.Initialize(TotalNumberOfRegionLayers)
                crossLayerInfo.Initialize(viewTemplate, TotalNumberOfRegionLayers)
                ' Flow lines and particle paths receive the same flux component indexes; a missing
                ' component is passed as -1.
                flowLineLayerInfo.Initialize(svDataSource.Is2DView,
                                             VariableNames, svDataSource.BoundingBox.Values(),
                                             svDataSource.RegionInfoList,
                                             GetVariableIndex("fluxx"), GetVariableIndex("fluxy"), GetVariableIndex("fluxz"))
                particlePathLayerInfo.Initialize(svDataSource.Is2DView,
                                                 VariableNames, svDataSource.BoundingBox.Values(),
                                                 svDataSource.RegionInfoList,
                                                 GetVariableIndex("fluxx"), GetVariableIndex("fluxy"), GetVariableIndex("fluxz"))

                ' Explosion settings are initialized only for 3D models; for other models they
                ' keep their previous state.
                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    explosionInfo.Initialize(TotalNumberOfRegionLayers, svDataSource.FEAStates, svDataSource.BoundingBox.Values)
                End If

                ' Runs after the mesh, region and cross settings are initialized, because it walks
                ' their layer lists to give each layer a custom line template.
                SYMENIAValidate_ContourLines(svDataSource, viewTemplate)


                ' The isosurface loop below adds to both groups, so any missing group is created
                ' under a fixed key and the entity lookup is rebuilt straight away.
                If svDataSource.ContourIsoSurfaces Is Nothing Then
                    Dim contourIsoSurfaces As EntityBase = New GroupingEntity(60009, "Contour isosurfaces")
                    svDataSource.ExternalUserEntities1.Add(contourIsoSurfaces)
                    svDataSource.RebuildEntityLookupCache()
                End If

                If svDataSource.GeneralIsoSurfaces Is Nothing Then
                    Dim generalIsoSurfaces As EntityBase = New GroupingEntity(60010, "General isosurfaces")
                    svDataSource.ExternalUserEntities1.Add(generalIsoSurfaces)
                    svDataSource.RebuildEntityLookupCache()
                End If

                With svDataSource
                    ' i counts zone nodes across all states in enumeration order and pairs the
                    ' i-th zone with the i-th entry of both isosurface groups. It advances for
                    ' every zone, whatever the system type.
                    Dim i As Integer = 0
                    For Each statesCol As AcuMeshFEAState In .FEAStates
                        For Each col As ZoneNode In statesCol.Collection
                            ' A zone without a contour variable gets a default chosen by the first
                            ' matching analysis kind in this chain. Where a branch makes several
                            ' calls, each call overwrites ContourVariableIndex, so the last call
                            ' decides the index while every call still records its colour choice.
                            If col.ContourVariableIndex < 0 Then
                                If .HasSVSolid AndAlso .HasSVFlux Then
                                    If .HasLargeStrain Then
                                        TrySetVariableAndColorScheme(col, "vr", GeneralDEF.COLOR_SCHEME.AUTUMN, False, viewTemplate)
                                    ElseIf .SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                                        TrySetVariableAndColorScheme(col, "w", GeneralDEF.COLOR_SCHEME.AUTUMN, False, viewTemplate)
                                    Else
                                        TrySetVariableAndColorScheme(col, "v", GeneralDEF.COLOR_SCHEME.AUTUMN, False, viewTemplate)
                                    End If
                                ElseIf .HasChemFlux Then
                                    ' "c" is tried first, and "cg" only if "c" is not a variable
                                    ' name.
                                    If Not TrySetVariableAndColorScheme(col, "c", GeneralDEF.COLOR_SCHEME.RED, False, viewTemplate) Then
                                        TrySetVariableAndColorScheme(col, "Cg".ToLower, GeneralDEF.COLOR_SCHEME.RED, False, viewTemplate)
                                    End If
                                ElseIf .HasSVAirFlow Then
                                    TrySetVariableAndColorScheme(col, "ua", GeneralDEF.COLOR_SCHEME.AUTUMN, False, viewTemplate)
                                ElseIf .HasSVFlux Then
                                    TrySetVariableAndColorScheme(col, "h", GeneralDEF.COLOR_SCHEME.PASTELS, False, viewTemplate)
                                    TrySetVariableAndColorScheme(col, "uw", GeneralDEF.COLOR_SCHEME.BLUE_BROWN, False, viewTemplate)
                                ElseIf .HasSVHeat Then
                                    If .GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                                        TrySetVariableAndColorScheme(col, "te", GeneralDEF.COLOR_SCHEME.TRUE_TEMPERATURE_IMPERIAL, False, viewTemplate)
                                    Else
                                        TrySetVariableAndColorScheme(col, "te", GeneralDEF.COLOR_SCHEME.TRUE_TEMPERATURE, False, viewTemplate)
                                    End If
                                ElseIf .HasSVSolid AndAlso .HasSSR Then
                                    ' This branch differs from the plain solid branch only in
                                    ' reversing the colour map for u, v and totd.
                                    TrySetVariableAndColorScheme(col, "u", GeneralDEF.COLOR_SCHEME.AUTUMN, True, viewTemplate)
                                    TrySetVariableAndColorScheme(col, "v", GeneralDEF.COLOR_SCHEME.AUTUMN, True, viewTemplate)

                                    TrySetVariableAndColorScheme(col, "ylds", GeneralDEF.COLOR_SCHEME.RED, True, viewTemplate)
                                    TrySetVariableAndColorScheme(col, "yldt", GeneralDEF.COLOR_SCHEME.RED, True, viewTemplate)
                                    TrySetVariableAndColorScheme(col, "totd", GeneralDEF.COLOR_SCHEME.AUTUMN, True, viewTemplate)
                                ElseIf .HasSVSolid Then
                                    TrySetVariableAndColorScheme(col, "u", GeneralDEF.COLOR_SCHEME.AUTUMN, False, viewTemplate)
                                    TrySetVariableAndColorScheme(col, "v", GeneralDEF.COLOR_SCHEME.AUTUMN, False, viewTemplate)

                                    TrySetVariableAndColorScheme(col, "ylds", GeneralDEF.COLOR_SCHEME.RED, True, viewTemplate)
                                    TrySetVariableAndColorScheme(col, "yldt", GeneralDEF.COLOR_SCHEME.RED, True, viewTemplate)
                                    TrySetVariableAndColorScheme(col, "totd", GeneralDEF.COLOR_SCHEME.AUTUMN, False, viewTemplate)
                                ElseIf .HasSVSeismic Then
                                    TrySetVariableAndColorScheme(col, "Ux", GeneralDEF.COLOR_SCHEME.AUTUMN, False, viewTemplate)
                                    ' Seismic zones also switch to template key 393 and turn
                                    ' colour bands off.
                                    col.ContourSettings.ContourTemplateKey = 393
                                    col.ContourSettings.UseColorBands = False
                                Else
                                    ' don't set the variable it should be set in the future
                                End If

                                If col.ContourVariableIndex < 0 Then
                                    col.ContourVariableIndex = 0 'Default contour has its own initialization
                                End If
                            Else
                                ' A zone that already has a variable takes its colours from its
                                ' contour template, so here the template, not the zone's colour
                                ' map, decides the colours.
                                Dim contourTemplate As ContourTemplate = viewTemplate.AllContourTemplates.ItemByKey(col.ContourSettings.ContourTemplateKey)
                                col.ContourSettings.GetColorMap.ColorScheme = contourTemplate.ColorScheme
                                col.ContourSettings.GetColorMap.ReverseColorMap = contourTemplate.ReverseColorMap
                            End If

                            If .SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                                ' When the groups hold fewer entries than the zones seen so far, a
                                ' new pair of contour and general isosurfaces is created for this
                                ' zone. Otherwise the existing pair at position i is re-aimed at
                                ' it.
                                If .ContourIsoSurfaces.Count <= i Then
                                    ' Generate a contour isosurfaces for each zone
                                    Dim stageText As String = "_S" + col.Zone.StageNumber.ToString
                                    If hasTimeDep AndAlso col.Zone.HasTimeIndex Then
                                        stageText = "_" + col.Zone.CurrentTime.ToString
                                    End If
                                    ' The contour isosurface starts hidden, is also hidden in plan
                                    ' view, and mirrors the zone's variable, colours and contour
                                    ' template key.
                                    Dim contoutIso As Isosurfaces = New Isosurfaces(.GetUniqueIndexID, "ContourIsosurface_" + col.Zone.RegionLayerName + stageText)
                                    contoutIso.Visible = False
                                    contoutIso.PerSceneVisibility = New Dictionary(Of SYMENIADataSource.DisplayView, Boolean) From {
                                        {SYMENIADataSource.DisplayView.PlanView, False}
                                    }
                                    contoutIso.TargetZoneKey = col.Key
                                    contoutIso.TargetFEAStateKey = statesCol.Key
                                    contoutIso.ContourVariableIndex = col.ContourVariableIndex
                                    contoutIso.ContourSettings.GetColorMap.ColorScheme = col.ContourSettings.GetColorMap.ColorScheme
                                    contoutIso.ContourSettings.GetColorMap.ReverseColorMap = col.ContourSettings.GetColorMap.ReverseColorMap
                                    contoutIso.LineKey = 143
                                    contoutIso.ContourSettings.Range = GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM
                                    contoutIso.ContourSettings.ContourTemplateKey = col.ContourSettings.ContourTemplateKey
                                    contoutIso.ContourSettings.ShowContours = True
                                    .ContourIsoSurfaces.Add(contoutIso)

                                    ' The general isosurface gets its own default variable below.
                                    ' It first uses its own key as its template key, until a
                                    ' template is created for it.
                                    Dim generalIso As Isosurfaces = New Isosurfaces(.GetUniqueIndexID, "GeneralIsosurface_" + col.Zone.RegionLayerName + stageText)
                                    generalIso.Visible = False
                                    generalIso.PerSceneVisibility = New Dictionary(Of SYMENIADataSource.DisplayView, Boolean) From {
                                        {SYMENIADataSource.DisplayView.PlanView, False}
                                    }
                                    generalIso.TargetZoneKey = col.Key
                                    generalIso.TargetFEAStateKey = statesCol.Key
                                    generalIso.LineKey = 143
                                    generalIso.ContourSettings.Range = GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM
                                    generalIso.ContourSettings.ShowContours = True
                                    generalIso.ContourSettings.ContourTemplateKey = generalIso.Key
                                    .GeneralIsoSurfaces.Add(generalIso)

                                    ' The template key comes from GeneralIsoSurfaces(0), so every
                                    ' general isosurface created here points at the template keyed
                                    ' by the first one. SYMENIAValidate_IsoSurfaces applies the
                                    ' same rule to non-custom keys on load.
                                    Dim newGenIsoTemp As ContourTemplate = New ContourTemplate(.GeneralIsoSurfaces(0).Key,
                                                                           "GeneralIsoContourTemplate" + .GeneralIsoSurfaces(0).Key.ToString,
                                                                           viewTemplate.AllContourTemplates.ItemByKey(397))
                                    viewTemplate.AllContourTemplates.Add(newGenIsoTemp)
                                    generalIso.ContourSettings.ContourTemplateKey = newGenIsoTemp.Key

                                    ' A general isosurface becomes visible only when its default
                                    ' variable exists. The flux and heat cases also fix it to a
                                    ' single level at the value listed, with the imperial heat
                                    ' case using 32.0 instead of 0.001.
                                    If .HasChemFlux Then
                                        If TrySetVariableAndColorScheme(generalIso, "c", GeneralDEF.COLOR_SCHEME.RED, False, viewTemplate) Then
                                            generalIso.Visible = True
                                        Else
                                            If TrySetVariableAndColorScheme(generalIso, "Cg".ToLower, GeneralDEF.COLOR_SCHEME.RED, False, viewTemplate) Then
                                                generalIso.Visible = True
                                            End If
                                        End If
                                    ElseIf .HasSVFlux Then
                                        If TrySetVariableAndColorScheme(generalIso, "uw", GeneralDEF.COLOR_SCHEME.BLUE_BROWN, False, viewTemplate) Then
                                            generalIso.Visible = True
                                            generalIso.LevelsToDraw = 1
                                            generalIso.SpecificLevels = New List(Of Double) From {0.001}
                                        End If
                                    ElseIf .HasSVHeat Then
                                        If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                                            If TrySetVariableAndColorScheme(generalIso, "te", GeneralDEF.COLOR_SCHEME.TRUE_TEMPERATURE_IMPERIAL, False, viewTemplate) Then
                                                generalIso.Visible = True
                                                generalIso.LevelsToDraw = 1
                                                generalIso.SpecificLevels = New List(Of Double) From {32.0}
                                            End If
                                        Else
                                            If TrySetVariableAndColorScheme(generalIso, "te", GeneralDEF.COLOR_SCHEME.TRUE_TEMPERATURE, False, viewTemplate) Then
                                                generalIso.Visible = True
                                                generalIso.LevelsToDraw = 1
                                                generalIso.SpecificLevels = New List(Of Double) From {0.001}
                                            End If
                                        End If
                                    End If
                                    If generalIso.ContourVariableIndex < 0 Then
                                        generalIso.ContourVariableIndex = 0 'Default contour has its own initialization
                                    End If
                                Else
                                    ' Existing isosurfaces are re-targeted to the current keys of
                                    ' this zone and state, because validation can renumber keys.
                                    ' Their colours are refreshed as well: the contour isosurface
                                    ' from the zone, the general one from its own template.
                                    Dim contourIsosurfaces As Isosurfaces = .ContourIsoSurfaces(i)
                                    contourIsosurfaces.TargetZoneKey = col.Key
                                    contourIsosurfaces.TargetFEAStateKey = statesCol.Key
                                    contourIsosurfaces.ContourSettings.GetColorMap.ColorScheme = col.ContourSettings.GetColorMap.ColorScheme
                                    contourIsosurfaces.ContourSettings.GetColorMap.ReverseColorMap = col.ContourSettings.GetColorMap.ReverseColorMap

                                    Dim generalIsosurfaces As Isosurfaces = .GeneralIsoSurfaces(i)
                                    generalIsosurfaces.TargetZoneKey = col.Key
                                    generalIsosurfaces.TargetFEAStateKey = statesCol.Key
                                    Dim isoContTemp As ContourTemplate = viewTemplate.AllContourTemplates.ItemByKey(generalIsosurfaces.ContourSettings.ContourTemplateKey)
                                    generalIsosurfaces.ContourSettings.GetColorMap.ColorScheme = isoContTemp.ColorScheme
                                    generalIsosurfaces.ContourSettings.GetColorMap.ReverseColorMap = isoContTemp.ReverseColorMap
                                End If
                            End If

                            i = i + 1
                        Next
                    Next
                End With

                ' Rebuilt at the end so the isosurfaces created above can be found by key.
                svDataSource.RebuildEntityLookupCache()
            End If
        End Sub

        ''' <summary>
        ''' The setter's parameter shadows the field of the same name, so the assignment stores the
        ''' argument in regionLayerInfo and leaves the value blanking field untouched.
        ''' </summary>
        Public Property RegionSettings() As LayerRegionSettings
            Get
                Return regionLayerInfo
            End Get
            Set(valueBlankingSetting As LayerRegionSettings)
                regionLayerInfo = valueBlankingSetting
            End Set
        End Property

        Public Property ValueBlankingSettings() As ValueBlanking
            Get
                Return valueBlankingSetting
            End Get
            Set(setting As ValueBlanking)
                valueBlankingSetting = setting
            End Set
        End Property

        Public Property ExplosionSettings() As LayerExplosionSettings
            Get
                Return explosionInfo
            End Get
            Set(value As LayerExplosionSettings)
                explosionInfo = value
            End Set
        End Property

        Public Property MeshSettings() As LayerMeshSettings
            Get
                Return meshLayerInfo
            End Get
            Set(value As LayerMeshSettings)
                meshLayerInfo = value
            End Set
        End Property

        Public Property NodeSettings() As LayerNodeSettings
            Get
                Return nodeLayerInfo
            End Get
            Set(value As LayerNodeSettings)
                nodeLayerInfo = value
            End Set
        End Property

        Public Property VectorSettings() As LayerVectorSettings
            Get
                Return vectorLayerInfo
            End Get
            Set(value As LayerVectorSettings)
                vectorLayerInfo = value
            End Set
        End Property

        Public Property CrossSettings() As LayerCrossSettings
            Get
                Return crossLayerInfo
            End Get
            Set(value As LayerCrossSettings)
                crossLayerInfo = value
            End Set
        End Property

        Public Property FlowLineSettings() As LayerFlowLineSettings
            Get
                Return flowLineLayerInfo
            End Get
            Set(value As LayerFlowLineSettings)
                flowLineLayerInfo = value
            End Set
        End Property

        Public Property ParticlePathSettings() As LayerParticleTrackingSettings
            Get
                Return particlePathLayerInfo
            End Get
            Set(value As LayerParticleTrackingSettings)
                particlePathLayerInfo = value
            End Set
        End Property

        Public Property ShowSelectedNodeInfoLegend() As Boolean
            Get
                Return _showSelectedNodeInfoLegend
            End Get
            Set(value As Boolean)
                _showSelectedNodeInfoLegend = value
            End Set
        End Property

        Public Property ShowVarDescription() As Boolean
            Get
                Return _showVarDescription
            End Get
            Set(value As Boolean)
                _showVarDescription = value
            End Set
        End Property

        Public Property ShowIsoVarDescription() As Boolean
            Get
                Return _showIsoVarDescription
            End Get
            Set(value As Boolean)
                _showIsoVarDescription = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the first entry of the given line type, or Nothing when there is none or the
        ''' list itself is Nothing.
        ''' </summary>
        Public Function GetContourLineSettings(lineType As LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE) As LayerContourLineSettings
            If _contourLines Is Nothing Then
                Return Nothing
            End If

            For Each contourLine As LayerContourLineSettings In _contourLines
                If contourLine.SpecificContourLineType = lineType Then
                    Return contourLine
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Keeps at most one entry per line type. Nothing is ignored, and a second entry of an
        ''' existing type is ignored so the first one stays. Assigning SpecificContourLines directly
        ''' bypasses this rule.
        ''' </summary>
        Public Sub AddContourLineSettings(settings As LayerContourLineSettings)
            If settings Is Nothing Then
                Return
            End If
            Dim settingsType As LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE = settings.SpecificContourLineType
            If GetContourLineSettings(settingsType) Is Nothing Then
                _contourLines.Add(settings)
            End If
        End Sub

        Public Property SpecificContourLines As List(Of LayerContourLineSettings)
            Get
                Return _contourLines
            End Get
            Set(value As List(Of LayerContourLineSettings))
                _contourLines = value
            End Set
        End Property


        ''' <summary>
        ''' Only the vector layer's flag is set here, and only while that settings object exists.
        ''' </summary>
        Public Sub SetNeedToRecalculate(blnRecalculateVector As Boolean, blnRecalculateValueBlanking As Boolean)
            If vectorLayerInfo IsNot Nothing Then
                vectorLayerInfo.NeedToRecalculated = blnRecalculateVector
            End If
        End Sub

        ''' <summary>
        ''' Widens the vector layer's magnitude range using the vector components at each node.
        ''' Squared magnitudes are compared and the square root is taken once at the end, which
        ''' gives the same extremes because the square root is increasing: u = 3 and v = 4 give 25
        ''' and then 5.
        ''' </summary>
        Public Sub UpdateVectorData(feaStates As EntityCollection, stateIndex As Integer)
            ' Reads _systemType directly, so a type that has not yet been derived counts as not
            ' one-dimensional.
            If feaStates Is Nothing OrElse _systemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse _systemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return
            End If

            ' Work is done only while the stored range is inverted. Once MinimumValue is at or
            ' below MaximumValue, later calls return here.
            If vectorLayerInfo.MinimumValue <= vectorLayerInfo.MaximumValue Then
                Return
            End If

            Dim uIndex As Integer = vectorLayerInfo.UIndex
            Dim vIndex As Integer = vectorLayerInfo.VIndex
            Dim wIndex As Integer = vectorLayerInfo.WIndex
            Dim minValue As Double = Double.MaxValue
            Dim maxValue As Double = Double.MinValue
            ' stateCount counts every state, initial ones included, so stateIndex is a position in
            ' feaStates.
            Dim stateCount As Integer = -1

            For Each states As AcuMeshFEAState In feaStates
                stateCount += 1
                If states.InitialCondition Then
                    Continue For
                End If

                ' With local contouring only the state at stateIndex contributes; otherwise every
                ' non-initial state does.
                If vectorLayerInfo.UseLocalContouring AndAlso stateCount <> stateIndex Then
                    Continue For
                End If

                For Each col As ZoneNode In states.Collection
                    For i As Integer = 0 To col.Zone.NodeCount - 1
                        Dim uValue As Double = 0.0
                        ' A component index of -1 counts as zero, so a 2D vector needs only u and
                        ' v.
                        If uIndex <> -1 Then
                            uValue = CDbl(col.Zone.Datum(i, uIndex))
                        End If
                        Dim vValue As Double = 0.0
                        If vIndex <> -1 Then
                            vValue = CDbl(col.Zone.Datum(i, vIndex))
                        End If
                        Dim wValue As Double = 0.0
                        If wIndex <> -1 Then
                            wValue = CDbl(col.Zone.Datum(i, wIndex))
                        End If

                        Dim value As Double
                        ' Only 3D models include w; other types ignore it even when WIndex is set.
                        If _systemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                            value = uValue * uValue + vValue * vValue + wValue * wValue
                        Else
                            value = uValue * uValue + vValue * vValue
                        End If

                        If minValue > value Then
                            minValue = value
                        End If

                        If maxValue < value Then
                            maxValue = value
                        End If
                    Next
                Next
            Next

            ' The bounds only move outward, and they are stored as Single.
            If vectorLayerInfo.MinimumValue > CSng(Math.Sqrt(minValue)) Then
                vectorLayerInfo.MinimumValue = CSng(Math.Sqrt(minValue))
            End If
            If vectorLayerInfo.MaximumValue < CSng(Math.Sqrt(maxValue)) Then
                vectorLayerInfo.MaximumValue = CSng(Math.Sqrt(maxValue))
            End If
        End Sub

        '''<Summary>
        ''' _variableNames : Read the variable names to 2Darray(VariableNames, Zone)
        ' ''' Each Variable will save the name only(not [m]) to variableNames(29,0)
        ''' </Summary>
        <Xml.Serialization.XmlArray("Variable_Names")>
        <Xml.Serialization.XmlArrayItem("VN")>
        Public Property VariableNames() As List(Of String)
            Get
                Return _variableNames
            End Get
            Set(value As List(Of String))
                ' Replacing the list does not reach zones, which keep their own copies, and does
                ' not resize the statistics arrays until RecalculateAllStates runs.
                _variableNames = value
            End Set
        End Property

        ''' <summary>
        ''' Changing this moves where the custom block starts. It must not exceed
        ''' VariableNames.Count, or the block's starting index becomes negative.
        ''' </summary>
        Public Property NumCustomVariableNames() As Integer
            Get
                Return _numCustomVariableNames
            End Get
            Set(id As Integer)
                _numCustomVariableNames = id
            End Set
        End Property

        ''' <summary>
        ''' Marked XmlIgnore, so XML serialization leaves it out, while VariableNames, which already
        ''' holds the names written into the slots, is kept.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property CustomVariableNames() As List(Of String)
            Get
                Return _customVariableNames
            End Get
            Set(name As List(Of String))
                _customVariableNames = name
            End Set
        End Property

        ''' <summary>
        ''' Returns a new list, so callers can change it without touching _variableNames. With
        ''' blnNOBlanks, names that are empty or only whitespace are dropped.
        ''' </summary>
        Public Function VariableNamesList(Optional blnNOBlanks As Boolean = False) As List(Of String)
            Dim tmpList As New List(Of String)

            For Each name As String In _variableNames
                If blnNOBlanks Then
                    If Not name.Trim() = "" Then
                        tmpList.Add(name)
                    End If
                Else
                    tmpList.Add(name)
                End If
            Next

            Return tmpList
        End Function

        Public Property ColorMapVariables() As List(Of String)
            Get
                Return _colorMapVariables
            End Get
            Set(value As List(Of String))
                _colorMapVariables = value
            End Set
        End Property

        Public Property ColorMapVariableSchemes() As List(Of GeneralDEF.COLOR_SCHEME)
            Get
                Return _colorMapVariableSchemes
            End Get
            Set(value As List(Of GeneralDEF.COLOR_SCHEME))
                _colorMapVariableSchemes = value
            End Set
        End Property

        Public Property ColorMapVariableReversed() As List(Of Boolean)
            Get
                Return _colorMapVariableReversed
            End Get
            Set(value As List(Of Boolean))
                _colorMapVariableReversed = value
            End Set
        End Property

        Public Property ColorMapVariableSchemesIso() As List(Of GeneralDEF.COLOR_SCHEME)
            Get
                Return _colorMapVariableSchemesIso
            End Get
            Set(value As List(Of GeneralDEF.COLOR_SCHEME))
                _colorMapVariableSchemesIso = value
            End Set
        End Property

        Public Property ColorMapVariableReversedIso() As List(Of Boolean)
            Get
                Return _colorMapVariableReversedIso
            End Get
            Set(value As List(Of Boolean))
                _colorMapVariableReversedIso = value
            End Set
        End Property

        ''' <summary>
        ''' Positions in variables and colorSchemes must match. Names are compared lower-cased but
        ''' not trimmed, the first match wins, and an unknown name gets the default scheme.
        ''' </summary>
        Public Shared Function GetVariableScheme(variableName As String,
                                                 variables As List(Of String),
                                                 colorSchemes As List(Of GeneralDEF.COLOR_SCHEME)) As GeneralDEF.COLOR_SCHEME
            Dim idx As Integer = -1
            For Each vName As String In variables
                idx += 1

                If vName.ToLower() = variableName.ToLower() Then
                    Return colorSchemes(idx)
                End If
            Next vName

            Return DEFAULT_VARIABLE_COLOR_SCHEME
        End Function

        ''' <summary>
        ''' Same lookup as GetVariableScheme, over the reversed flags, defaulting to not reversed.
        ''' </summary>
        Public Shared Function GetVariableReversed(variableName As String,
                                                   variables As List(Of String),
                                                   colorReverseds As List(Of Boolean)) As Boolean
            Dim idx As Integer = -1
            For Each vName As String In variables
                idx += 1

                If vName.ToLower() = variableName.ToLower() Then
                    Return colorReverseds(idx)
                End If
            Next vName

            Return DEFAULT_VARIABLE_REVERSED
        End Function

        ''' <summary>
        ''' Keeps the override lists sparse. A matching entry is updated, or removed from all three
        ''' lists when it is set back to the defaults, and a new name is appended only when it
        ''' differs from them. Example: setting "h" to PASTELS adds an entry; setting it back to
        ''' AUTUMN, not reversed, removes it. The loop returns right after a removal, so enumeration
        ''' never continues over the changed list.
        ''' </summary>
        Public Shared Sub UpdateVariableSchemeAndReversed(variableName As String,
                                                          colorScheme As GeneralDEF.COLOR_SCHEME,
                                                          colorReversed As Boolean,
                                                          variables As List(Of String),
                                                          colorSchemes As List(Of GeneralDEF.COLOR_SCHEME),
                                                          colorReverseds As List(Of Boolean))
            Dim idx As Integer = -1
            For Each vName As String In variables
                idx += 1

                If vName.ToLower() = variableName.ToLower() Then
                    If colorScheme = DEFAULT_VARIABLE_COLOR_SCHEME AndAlso colorReversed = DEFAULT_VARIABLE_REVERSED Then
                        variables.RemoveAt(idx)
                        colorSchemes.RemoveAt(idx)
                        colorReverseds.RemoveAt(idx)
                    Else
                        colorSchemes(idx) = colorScheme
                        colorReverseds(idx) = colorReversed
                    End If
                    Return
                End If
            Next vName

            If colorScheme <> DEFAULT_VARIABLE_COLOR_SCHEME OrElse colorReversed <> DEFAULT_VARIABLE_REVERSED Then
                variables.Add(variableName)
                colorSchemes.Add(colorScheme)
                colorReverseds.Add(colorReversed)
            End If
        End Sub

        ''' <summary>
        ''' Indexed read-only views over the zone and isosurface override lists; each returns the
        ''' defaults for a name with no entry.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property VariableScheme(variableName As String) As GeneralDEF.COLOR_SCHEME
            Get
                Return GetVariableScheme(variableName, _colorMapVariables, _colorMapVariableSchemes)
            End Get
        End Property

        Public ReadOnly Property VariableReversed(variableName As String) As Boolean
            Get
                Return GetVariableReversed(variableName, _colorMapVariables, _colorMapVariableReversed)
            End Get
        End Property

        Public ReadOnly Property VariableSchemeIso(variableName As String) As GeneralDEF.COLOR_SCHEME
            Get
                Return GetVariableScheme(variableName, _colorMapVariablesIso, _colorMapVariableSchemesIso)
            End Get
        End Property

        Public ReadOnly Property VariableReversedIso(variableName As String) As Boolean
            Get
                Return GetVariableReversed(variableName, _colorMapVariablesIso, _colorMapVariableReversedIso)
            End Get
        End Property

        Public Property FileFullName() As String
            Get
                Return strFileName
            End Get
            Set(file As String)
                strFileName = file
            End Set
        End Property

        Public Property FileTimeTag() As Date
            Get
                Return dFileTimeTag
            End Get
            Set(value As Date)
                dFileTimeTag = value
            End Set
        End Property

        Public Property Title() As String
            Get
                Return strTitle
            End Get
            Set(value As String)
                strTitle = value
            End Set
        End Property

        Public Property PseudoAnalysis() As Boolean
            Get
                Return _pseudoAnalysis
            End Get
            Set(value As Boolean)
                _pseudoAnalysis = value
            End Set
        End Property

        Public Property Pseudo3D_DeformedVolumeVsTime() As List(Of Double())
            Get
                Return _pseudo3D_DeformedVolumeVsTime
            End Get
            Set(value As List(Of Double()))
                _pseudo3D_DeformedVolumeVsTime = value
            End Set
        End Property

        Public Property Pseudo3D_FluxCumulativeVsTimeAtTop() As List(Of Double())
            Get
                Return _pseudo3D_FluxCumulativeVsTimeAtTop
            End Get
            Set(value As List(Of Double()))
                _pseudo3D_FluxCumulativeVsTimeAtTop = value
            End Set
        End Property

        Public Property Pseudo3D_FluxCumulativeVsTimeAtBottom() As List(Of Double())
            Get
                Return _pseudo3D_FluxCumulativeVsTimeAtBottom
            End Get
            Set(value As List(Of Double()))
                _pseudo3D_FluxCumulativeVsTimeAtBottom = value
            End Set
        End Property

        Public Property SelectedProjection() As Integer
            Get
                Return _selectedProjection
            End Get
            Set(projection As Integer)
                _selectedProjection = projection
            End Set
        End Property

        Public ReadOnly Property TotalNumberOfRegions() As Integer
            Get
                Return _regionNames.Count
            End Get
        End Property

        ''' <summary>
        ''' Count of region-layer names. It is passed to the layer settings objects, and
        ''' SYMENIAValidate_ContourLines uses it to decide whether to run at all.
        ''' </summary>
        Public ReadOnly Property TotalNumberOfRegionLayers() As Integer
            Get
                Return _regionLayerNames.Count
            End Get
        End Property

        Public ReadOnly Property TotalNumberOfLayers() As Integer
            Get
                Return _layerNames.Count
            End Get
        End Property

        Public Property Width() As Double
            Get
                Return Width1D
            End Get
            Set(value As Double)
                Width1D = value
            End Set
        End Property

        Public Property Center() As Double
            Get
                Return Center1D
            End Get
            Set(value As Double)
                Center1D = value
            End Set
        End Property

        ''' <summary>
        ''' These three name lists are left out of XML and exposed read-only, so callers fill them
        ''' through the returned list objects.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property LayerNames() As List(Of String)
            Get
                Return _layerNames
            End Get
        End Property

        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property RegionNames() As List(Of String)
            Get
                Return _regionNames
            End Get
        End Property

        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property RegionLayerNames() As List(Of String)
            Get
                Return _regionLayerNames
            End Get
        End Property

        Public Property SelectedTimeAndStageIndexes() As List(Of Integer)
            Get
                Return _selectedTimeAndStageIndexes
            End Get
            Set(value As List(Of Integer))
                _selectedTimeAndStageIndexes = value
            End Set
        End Property

        Public Property SelectedRegionLayers() As List(Of String)
            Get
                Return _selectedRegionLayers
            End Get
            Set(value As List(Of String))
                _selectedRegionLayers = value
            End Set
        End Property

        ''' <summary>
        ''' Saved under the XML element name Entities. Dispose and the validation methods walk this
        ''' collection.
        ''' </summary>
        <Xml.Serialization.XmlArray("Entities")>
        Public Property UserEntities() As EntityCollection
            Get
                Return _userEntities
            End Get
            Set(value As EntityCollection)
                _userEntities = value
            End Set
        End Property

        ''' <summary>
        ''' Repairs loaded data in a fixed order. Parents are set first, then keys above 99999 are
        ''' checked and may be renumbered. The slice and isosurface template checks come after that,
        ''' because the isosurface step copies the first general isosurface's key, which renumbering
        ''' can change. Colour lists, contour lines, labels, flow lines, particles and vectors
        ''' follow.
        ''' </summary>
        Public Sub SYMENIAValidate(objSYMENIAModel As LanroRenModel)
            SYMENIAValidate_EntityTree()
            SYMENIAValidate_IndexIDs(objSYMENIAModel)
            SYMENIAValidate_Slices(objSYMENIAModel)
            SYMENIAValidate_IsoSurfaces(objSYMENIAModel)
            SYMENIAValidate_ColorMapData()
            SYMENIAValidate_ContourLines(objSYMENIAModel.svFEModelDataSource, objSYMENIAModel.viewTemplate)
            SYMENIAValidate_ContourLabels(objSYMENIAModel)
            SYMENIAValidate_FlowLines()
            SYMENIAValidate_ParticleTracking()
            SYMENIAValidate_Vectors(objSYMENIAModel)
        End Sub

        ''' <summary>
        ''' Walks the entity tree depth first. Keys above 99999 are offered to
        ''' SYMENIAValidate_InsertIndexID, and when it returns False the entity gets a new key from
        ''' GetUniqueIndexID. Keys at or below 99999 are never changed.
        ''' </summary>
        Private Sub InsertIndexIDFromCollection(ds As SYMENIADataSource,
                                                collection As EntityCollection)
            If collection IsNot Nothing Then
                For i As Integer = 0 To collection.Count - 1
                    If collection(i).Key > 99999 AndAlso Not ds.SYMENIAValidate_InsertIndexID(collection(i).Key) Then
                        Dim uniqueID As Integer = ds.GetUniqueIndexID
                        collection(i).Key = uniqueID
                    End If

                    If TypeOf collection(i) Is GroupingEntity Then
                        InsertIndexIDFromCollection(ds, CType(collection(i), GroupingEntity).Collection)
                    End If
                Next i
            End If
        End Sub

        ''' <summary>
        ''' Sets Parent only for the direct children of top-level grouping entities, and only when
        ''' it is missing; deeper levels are not visited.
        ''' </summary>
        Private Sub SYMENIAValidate_EntityTree()
            If UserEntities IsNot Nothing Then
                For Each entity As EntityBase In UserEntities
                    If TypeOf entity Is GroupingEntity Then
                        Dim col As EntityCollection = CType(entity, GroupingEntity).Collection
                        For Each bNode As EntityBase In col
                            If bNode.Parent Is Nothing Then
                                ' The child's Parent becomes the collection that holds it, not the
                                ' grouping entity.
                                bNode.Parent = col
                            End If
                        Next
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Renumbering runs only when svFEModelDataSource exists, because that source checks keys
        ''' and issues new ones.
        ''' </summary>
        Private Sub SYMENIAValidate_IndexIDs(objSYMENIAModel As LanroRenModel)
            If objSYMENIAModel.svFEModelDataSource IsNot Nothing Then
                InsertIndexIDFromCollection(objSYMENIAModel.svFEModelDataSource, UserEntities)
            End If
        End Sub

        Private Sub SYMENIAValidate_Slices(objSYMENIAModel As LanroRenModel)
            ' Runs only when svFEModelDataSource, the user entities and the custom view template
            ' all exist. Each slice in the group keyed 60006 whose contour template key has no
            ' template in the custom view template gets a copy of template 398 from the view
            ' template under that same key, so the slice keeps its key.
            If objSYMENIAModel.svFEModelDataSource IsNot Nothing AndAlso _userEntities IsNot Nothing AndAlso objSYMENIAModel.svBEModelDataSource.CustomViewTemplate IsNot Nothing Then
                For Each guidName As EntityBase In _userEntities
                    Select Case guidName.Key
                        Case 60006 'SLICE
                            For Each modelSlice As ModelSlice In CType(guidName, GroupingEntity).Collection
                                If modelSlice.ContourSettings IsNot Nothing AndAlso Not objSYMENIAModel.svBEModelDataSource.CustomViewTemplate.AllContourTemplates.ExistsByKey(modelSlice.ContourSettings.ContourTemplateKey) Then
                                    Dim contourTemplate As ContourTemplate = New ContourTemplate(objSYMENIAModel.viewTemplate.AllContourTemplates.ItemByKey(398))
                                    contourTemplate.Key = modelSlice.ContourSettings.ContourTemplateKey
                                    contourTemplate.Name = "ContourSettings_" & modelSlice.ContourSettings.ContourTemplateKey
                                    objSYMENIAModel.svBEModelDataSource.CustomViewTemplate.AllContourTemplates.Add(contourTemplate)
                                End If
                            Next modelSlice
                    End Select
                Next guidName
            End If
        End Sub

        ''' <summary>
        ''' In the group keyed 60010, a general isosurface whose template key is not custom is
        ''' pointed at the first isosurface's key, the same rule InitializeEachLayer uses. Any key
        ''' still missing from the custom view template then gets a copy of template 398 under that
        ''' key.
        ''' </summary>
        Private Sub SYMENIAValidate_IsoSurfaces(objSYMENIAModel As LanroRenModel)
            If objSYMENIAModel.svFEModelDataSource IsNot Nothing AndAlso _userEntities IsNot Nothing AndAlso objSYMENIAModel.svBEModelDataSource.CustomViewTemplate IsNot Nothing Then
                For Each guidName As EntityBase In _userEntities
                    Select Case guidName.Key
                        Case 60010
                            For Each isosurface As Isosurfaces In CType(guidName, GroupingEntity).Collection
                                If Not TemplateBase.IsTemplateKeyCustom(isosurface.ContourSettings.ContourTemplateKey) Then
                                    isosurface.ContourSettings.ContourTemplateKey = CType(guidName, GroupingEntity).Collection(0).Key
                                End If

                                If isosurface.ContourSettings IsNot Nothing AndAlso Not objSYMENIAModel.svBEModelDataSource.CustomViewTemplate.AllContourTemplates.ExistsByKey(isosurface.ContourSettings.ContourTemplateKey) Then
                                    Dim contourTemplate As ContourTemplate = New ContourTemplate(objSYMENIAModel.viewTemplate.AllContourTemplates.ItemByKey(398))
                                    contourTemplate.Key = isosurface.ContourSettings.ContourTemplateKey
                                    contourTemplate.Name = "GeneralIsoContourTemplate" & isosurface.ContourSettings.ContourTemplateKey
                                    objSYMENIAModel.svBEModelDataSource.CustomViewTemplate.AllContourTemplates.Add(contourTemplate)
                                End If
                            Next isosurface
                    End Select
                Next guidName
            End If
        End Sub

        ''' <summary>
        ''' Pads the other lists to the length of _colorMapVariableSchemes: missing reversed flags
        ''' become False, and missing iso schemes and flags copy the zone entries at the same
        ''' positions. Reversed flags are padded first because the last loop reads them. Example: 3
        ''' schemes and 1 flag give two added False flags.
        ''' </summary>
        Private Sub SYMENIAValidate_ColorMapData()
            While _colorMapVariableReversed.Count < _colorMapVariableSchemes.Count
                _colorMapVariableReversed.Add(False)
            End While

            While _colorMapVariableSchemesIso.Count < _colorMapVariableSchemes.Count
                _colorMapVariableSchemesIso.Add(_colorMapVariableSchemes(_colorMapVariableSchemesIso.Count))
            End While

            While _colorMapVariableReversedIso.Count < _colorMapVariableSchemes.Count
                _colorMapVariableReversedIso.Add(_colorMapVariableReversed(_colorMapVariableReversedIso.Count))
            End While
        End Sub
        ''' <summary>
        ''' Adds any missing specific contour line that the analysis kinds present require. It then
        ''' makes every layer's line template custom: each line key that is not custom is replaced
        ''' by a new unique key whose template copies the old one, with the key appended to its
        ''' name. Entries are read, changed and written back to their list positions.
        ''' </summary>
        Private Sub SYMENIAValidate_ContourLines(svDataSource As SYMENIAFrontEndModelSource,
                                             viewTemplate As LanroRenTemplate)
            Dim isCurvilinear As Boolean

            ' This method should be called when setting defults on initialization
            If TotalNumberOfRegionLayers < 1 Then
                ' Without region layers, nothing is added and no template is made custom.
                Exit Sub
            End If

            ' Starts True for anything that is not one-dimensional. For flux or solid models it
            ' turns False when there is no head initial condition, and the resulting flag is also
            ' passed to the chemistry, heat and air pressure lines.
            isCurvilinear = svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso
                            svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V

            If svDataSource.HasSVFlux OrElse
               svDataSource.HasSVSolid Then
                If isCurvilinear Then
                    Dim ic As SYMENIAInitialConditions.INITIAL_CONDITIONS = svDataSource.InitialCondition(IC_VARIABLE_TYPE.SVFlux_Head, -1, -1)
                    If ic.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE Then
                        isCurvilinear = False
                    End If
                End If

                ' Flux or solid models get a water table line when none exists yet.
                If IsNothing(GetContourLineSettings(LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.WATERTABLE)) Then
                    AddContourLineSettings(New WaterTableContourLine(TotalNumberOfRegionLayers,
                                                                     svDataSource.GlobalModelSettings.UnitType,
                                                                     isCurvilinear))
                End If
            End If

            If svDataSource.HasChemFlux AndAlso
                IsNothing(GetContourLineSettings(LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.CONTAMINANTFRONT)) Then
                AddContourLineSettings(New ContaminantFrontContourLine(TotalNumberOfRegionLayers, svDataSource.GlobalModelSettings.UnitType, isCurvilinear))
            End If

            ' Heat models get both a freezing front line and an ice front line, each only if it is
            ' missing.
            If svDataSource.HasSVHeat Then
                If IsNothing(GetContourLineSettings(LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.FREEZINGFRONT)) Then
                    AddContourLineSettings(New FreezingFrontContourLine(TotalNumberOfRegionLayers,
                                                                        svDataSource.GlobalModelSettings.UnitType, isCurvilinear))
                End If

                If IsNothing(GetContourLineSettings(LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.ICEFRONT)) Then
                    AddContourLineSettings(New IceFrontContourLine(TotalNumberOfRegionLayers,
                                                                   svDataSource.GlobalModelSettings.UnitType, isCurvilinear))
                End If
            End If
            If svDataSource.HasSVAirFlow AndAlso
                IsNothing(GetContourLineSettings(LayerSettingStructures.SPECIFIC_CONTOUR_LINE_TYPE.AIRPRESSUREFRONT)) Then
                AddContourLineSettings(New AirPressureFrontContourLine(TotalNumberOfRegionLayers,
                                                                       svDataSource.GlobalModelSettings.UnitType, isCurvilinear))
            End If
            ' Every specific contour line's layers are read as WATER_TABLE entries, whichever line
            ' type owns them.
            For Each contourLine As LayerContourLineSettings In _contourLines
                For i As Integer = 0 To contourLine.LayerInfoList.Count - 1
                    Dim linfo As LayerSettingStructures.WATER_TABLE = contourLine.LayerInfoList(i)
                    If Not TemplateBase.IsTemplateKeyCustom(linfo.lineKey) Then
                        Dim newKey As Integer = svDataSource.GetUniqueIndexID
                        Dim temp As LineViewTemplate = viewTemplate.AllLineViewTemplates.ItemByKey(linfo.lineKey)
                        'Copy old Template and add to custom one
                        Dim tmp As LineViewTemplate = New LineViewTemplate(newKey,
                                                                           temp.Name + newKey.ToString,
                                                                           temp)

                        viewTemplate.AllLineViewTemplates.Add(tmp)
                        linfo.lineKey = newKey
                    End If
                    contourLine.LayerInfoList(i) = linfo
                Next i
            Next

            ' Mesh and region layers each carry a single line key.
            For i As Integer = 0 To meshLayerInfo.LayerInfoList.Count - 1
                Dim linfo As LayerSettingStructures.MESH = meshLayerInfo.LayerInfoList(i)
                If Not TemplateBase.IsTemplateKeyCustom(linfo.lineKey) Then
                    Dim newKey As Integer = svDataSource.GetUniqueIndexID
                    Dim temp As LineViewTemplate = viewTemplate.AllLineViewTemplates.ItemByKey(linfo.lineKey)
                    'Copy old Template and add to custom one
                    Dim tmp As LineViewTemplate = New LineViewTemplate(newKey,
                                                                           temp.Name + newKey.ToString,
                                                                           temp)

                    viewTemplate.AllLineViewTemplates.Add(tmp)
                    linfo.lineKey = newKey
                End If
                meshLayerInfo.LayerInfoList(i) = linfo
            Next i

            For i As Integer = 0 To regionLayerInfo.LayerInfoList.Count - 1
                Dim linfo As LayerSettingStructures.REGION = regionLayerInfo.LayerInfoList(i)
                If Not TemplateBase.IsTemplateKeyCustom(linfo.lineKey) Then
                    Dim newKey As Integer = svDataSource.GetUniqueIndexID
                    Dim temp As LineViewTemplate = viewTemplate.AllLineViewTemplates.ItemByKey(linfo.lineKey)
                    'Copy old Template and add to custom one
                    Dim tmp As LineViewTemplate = New LineViewTemplate(newKey,
                                                                           temp.Name + newKey.ToString,
                                                                           temp)

                    viewTemplate.AllLineViewTemplates.Add(tmp)
                    linfo.lineKey = newKey
                End If
                regionLayerInfo.LayerInfoList(i) = linfo
            Next i

            ' Cross layers carry two line keys, compression and extension, and each is made custom
            ' separately.
            For i As Integer = 0 To crossLayerInfo.LayerInfoList.Count - 1
                Dim linfo As LayerSettingStructures.CROSS = crossLayerInfo.LayerInfoList(i)
                If Not TemplateBase.IsTemplateKeyCustom(linfo.compressionLineKey) Then
                    Dim newKey As Integer = svDataSource.GetUniqueIndexID
                    Dim temp As LineViewTemplate = viewTemplate.AllLineViewTemplates.ItemByKey(linfo.compressionLineKey)
                    'Copy old Template and add to custom one
                    Dim tmp As LineViewTemplate = New LineViewTemplate(newKey,
                                                                           temp.Name + newKey.ToString,
                                                                           temp)

                    viewTemplate.AllLineViewTemplates.Add(tmp)
                    linfo.compressionLineKey = newKey
                End If
                If Not TemplateBase.IsTemplateKeyCustom(linfo.extensionLineKey) Then
                    Dim newKey As Integer = svDataSource.GetUniqueIndexID
                    Dim temp As LineViewTemplate = viewTemplate.AllLineViewTemplates.ItemByKey(linfo.extensionLineKey)
                    'Copy old Template and add to custom one
                    Dim tmp As LineViewTemplate = New LineViewTemplate(newKey,
                                                                           temp.Name + newKey.ToString,
                                                                           temp)

                    viewTemplate.AllLineViewTemplates.Add(tmp)
                    linfo.extensionLineKey = newKey
                End If
                crossLayerInfo.LayerInfoList(i) = linfo
            Next i


        End Sub

        ''' <summary>
        ''' Applies only to one-dimensional models. Every zone in every state of the group keyed
        ''' 60007 is set to a single default label, and its labels are regenerated.
        ''' </summary>
        Private Sub SYMENIAValidate_ContourLabels(objSYMENIAModel As LanroRenModel)
            If objSYMENIAModel.svFEModelDataSource IsNot Nothing Then
                If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                    If _userEntities IsNot Nothing Then
                        For Each guidName As EntityBase In _userEntities
                            If guidName.Key = 60007 Then
                                For Each states As AcuMeshFEAState In CType(guidName, GroupingEntity).Collection
                                    For Each col As ZoneNode In states.Collection
                                        If col.ContourSettings IsNot Nothing Then
                                            col.ContourSettings.DefaultLabelCount = 1
                                            col.ContourSettings.SetDefaultLabels()
                                        End If
                                    Next col
                                Next states
                            End If
                        Next guidName
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Supplies a default arrowhead when none is set, then always refreshes the flow line
        ''' colour map.
        ''' </summary>
        Private Sub SYMENIAValidate_FlowLines()
            If flowLineLayerInfo.arrowHead Is Nothing Then
                flowLineLayerInfo.arrowHead = New CADDEF.ARROWHEAD(New CADDEF.OBJECTSIZE(CADDEF.OBJECTSCALING.PERCENTAGE, 10), 0.4F, 1.0F, False, False)
            End If

            flowLineLayerInfo.UpdateColorMap()
        End Sub

        ''' <summary>
        ''' Same arrowhead default as for flow lines, without a colour map refresh.
        ''' </summary>
        Private Sub SYMENIAValidate_ParticleTracking()
            If particlePathLayerInfo.arrowHead Is Nothing Then
                particlePathLayerInfo.arrowHead = New CADDEF.ARROWHEAD(New CADDEF.OBJECTSIZE(CADDEF.OBJECTSCALING.PERCENTAGE, 10), 0.4F, 1.0F, False, False)
            End If
        End Sub

        ''' <summary>
        ''' Fills missing line sizes with percentage defaults of 1, 30 and 100, and replaces a zero
        ''' arrowhead key with 180. Each entry is copied out, changed and written back to its
        ''' position.
        ''' </summary>
        Private Sub SYMENIAValidate_Vectors(objSYMENIAModel As LanroRenModel)
            If vectorLayerInfo.LayerInfoList IsNot Nothing Then
                For i As Integer = 0 To vectorLayerInfo.LayerInfoList.Count - 1
                    Dim layerInfo As LayerSettingStructures.VECTOR_LINE = vectorLayerInfo.LayerInfoList(i)
                    If layerInfo.minLineSize Is Nothing Then
                        layerInfo.minLineSize = New CADDEF.OBJECTSIZE(CADDEF.OBJECTSCALING.PERCENTAGE, 1.0!)
                    End If
                    If layerInfo.lineSize Is Nothing Then
                        layerInfo.lineSize = New CADDEF.OBJECTSIZE(CADDEF.OBJECTSCALING.PERCENTAGE, 30.0!)
                    End If
                    If layerInfo.maxLineSize Is Nothing Then
                        layerInfo.maxLineSize = New CADDEF.OBJECTSIZE(CADDEF.OBJECTSCALING.PERCENTAGE, 100.0!)
                    End If
                    If layerInfo.arrowHeadKey = 0 Then
                        layerInfo.arrowHeadKey = 180
                    End If
                    vectorLayerInfo.LayerInfoList(i) = layerInfo
                Next
            End If
        End Sub

        Private Sub SYMENIAValidate_ValueBlanking()
            If ValueBlankingSettings.LayerInfoList IsNot Nothing Then
                For Each obj As Object In ValueBlankingSettings.LayerInfoList
                    Dim layerInfo As LayerSettingStructures.VALUE_BLANKING = CType(obj, LayerSettingStructures.VALUE_BLANKING)
                    layerInfo.isConstant = True
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns True when tb is a line view template whose key is used by a specific contour
        ''' line layer, a mesh layer, a region layer, or either line of a cross layer. These are the
        ''' same keys that SYMENIAValidate_ContourLines makes custom. Any other template type gives
        ''' False.
        ''' </summary>
        Public Function IsSpecialBackEndTemplate(tb As TemplateBase) As Boolean
            If _contourLines IsNot Nothing Then
                For Each contourLine As LayerContourLineSettings In _contourLines
                    If contourLine.LayerInfoList IsNot Nothing Then
                        For Each layerInfo As LayerSettingStructures.WATER_TABLE In contourLine.LayerInfoList
                            If layerInfo.lineKey = tb.Key AndAlso TypeOf tb Is LineViewTemplate Then
                                Return True
                            End If
                        Next
                    End If
                Next
            End If

            If meshLayerInfo IsNot Nothing Then
                For Each layerInfo As LayerSettingStructures.MESH In meshLayerInfo.LayerInfoList
                    If layerInfo.lineKey = tb.Key AndAlso TypeOf tb Is LineViewTemplate Then
                        Return True
                    End If
                Next
            End If

            If regionLayerInfo IsNot Nothing Then
                For Each layerInfo As LayerSettingStructures.REGION In regionLayerInfo.LayerInfoList
                    If layerInfo.lineKey = tb.Key AndAlso TypeOf tb Is LineViewTemplate Then
                        Return True
                    End If
                Next
            End If

            If crossLayerInfo IsNot Nothing Then
                For Each layerInfo As LayerSettingStructures.CROSS In crossLayerInfo.LayerInfoList
                    If (layerInfo.compressionLineKey = tb.Key OrElse layerInfo.extensionLineKey = tb.Key) AndAlso TypeOf tb Is LineViewTemplate Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Function

        ''' <summary>
        ''' Only 2D models qualify. Trimmed, lower-cased names are counted against sx, sy, sxy, s1
        ''' and s3, and the result is True once five hits are seen. Each hit counts, so a name
        ''' listed twice adds two.
        ''' </summary>
        Public Function HasMohrCircleStresses() As Boolean
            Dim variableCount As Integer
            Dim rightVariableCount As Integer
            Dim stresPresent As Boolean

            If Not SystemType() = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return False
            End If

            stresPresent = False
            If IsNothing(VariableNames) Then
                Return False
            End If

            With VariableNames
                rightVariableCount = 0
                For variableCount = 0 To .Count - 1
                    Select Case LCase(Trim(.Item(variableCount)))
                        Case "sx", "sy", "sxy", "s1", "s3"
                            rightVariableCount = rightVariableCount + 1
                            If rightVariableCount = 5 Then
                                stresPresent = True
                            End If
                    End Select
                Next variableCount
            End With

            Return stresPresent
        End Function

        ''' <summary>
        ''' Derives the system type from coordinate names. Each name is upper-cased and cut at its
        ''' first space, so "X [m]" counts as X, and the first matching rule wins. X, Y and Z give
        ''' 3D; R and Z give axisymmetric; X and Y give 2D; X alone or Y alone give the
        ''' one-dimensional types; anything else gives 2D. Example: R, Z and X give AXISMMETRIC.
        ''' </summary>
        Private Sub CheckFor3DVariables()
            ' Check for Any DataSource. May not be SV DataSource.

            If VariableNames Is Nothing OrElse VariableNames.Count = 0 Then
                _systemType = GeneralDEF.SYSTEM_TYPE.NULL
                Return
            End If

            Dim hasX As Boolean = False
            Dim hasY As Boolean = False
            Dim hasZ As Boolean = False
            Dim hasR As Boolean = False

            For Each s As String In VariableNames
                s = s.ToUpper()
                If s.Contains(" ") Then
                    s = s.Substring(0, s.IndexOf(" "))
                End If

                Select Case s
                    Case "X", "XM"
                        hasX = True
                    Case "Y", "YM"
                        hasY = True
                    Case "Z", "ZM"
                        hasZ = True
                    Case "R", "RM"
                        hasR = True
                End Select
            Next s

            If hasX AndAlso hasY AndAlso hasZ Then
                _systemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
            ElseIf hasR AndAlso hasZ Then
                _systemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
            ElseIf hasX AndAlso hasY Then
                _systemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
            ElseIf hasX Then
                _systemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
            ElseIf hasY Then
                _systemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
            Else
                _systemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
            End If
        End Sub

#Region "IDispose Interface"
        ' To detect redundant calls
        Private disposedValue As Boolean

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Disposes only the top-level FilledEntity items in UserEntities, each inside a write
            ' lock, and only when disposing is True; nested entities are not visited.
            ' disposedValue is set on every call, so a second call does nothing.
            If Not disposedValue Then
                If disposing AndAlso _userEntities IsNot Nothing Then
                    For Each entityObj As FilledEntity In _userEntities.OfType(Of FilledEntity)()
                        Using New EntityWriteLockBase(entityObj)
                            If entityObj IsNot Nothing Then
                                entityObj.Dispose()
                            End If
                        End Using
                    Next
                End If
            End If
            disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
        End Sub
#End Region

    End Class

End Namespace
