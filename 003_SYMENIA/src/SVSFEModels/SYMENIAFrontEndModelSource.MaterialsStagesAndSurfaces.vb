' Adds lookups and upkeep for the front-end model's regions, soils, chemistry components, stages,
' plots, surfaces and slip-plane keys. Material searches scan SoilInfoList first and then the base
' class's TotalMaterialList, returning the first match, and SoilByKey finally falls back to the
' entity registry. Stage and plot time methods rewrite GlobalModelSettings.StageInfoList and
' OutputSettings.PlotSettingList, some only after the user answers a MessageBox. In a 3D
' SystemType the layers are the gaps between consecutive surfaces, so layer loops stop at surface
' count minus two, while every other system type acts as one surface and one layer. NextSolrotorId
' keeps a running counter in SolrotorKeyIndex between calls.
Option Strict Off
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SYMENIASettings
Imports SYMENIA.GlobalSettings
Imports GP = SYMENIA.SVSFEModels.GeneralDEF

Namespace SVSFEModels
Partial Public Class SYMENIAFrontEndModelSource
    Inherits SYMENIADataSource

    ''' <summary>
    ''' Items are written as Region elements of type OneRegion, and every caller here casts them to
    ''' OneRegion.
    ''' </summary>
    ' <XmlArray("Regions")>
    ' <XmlArrayItem(GetType(OneRegion), ElementName:="Region")>
    ' Public RegionInfoList As ArrayList   ' this is used for FE analysis

    '[Surfaces]
    ' <XmlArray("Surfaces")>
    ' <XmlArrayItem(GetType(OneSurface), ElementName:="Surface")>
    ' Public SurfaceInfoList As List(Of OneSurface)

    Public Function Get1DLeftPoint() As Double?
        ' Finds the smallest left x reported by any region, skipping regions whose Get1DLeftX
        ' returns Nothing. For regions reporting 2.5, Nothing and -1.0 the result is -1.0.
        Dim idx As Integer
        Dim MinimumX As Double = Double.MaxValue
        Dim LeftX As Double?
        For idx = 0 To RegionInfoList.Count - 1
            LeftX = CType(RegionInfoList(idx), OneRegion).Get1DLeftX()
            If LeftX IsNot Nothing AndAlso LeftX <= MinimumX Then
                MinimumX = LeftX.Value
            End If
        Next
        ' MinimumX still holding its Double.MaxValue start means no region reported a value, which
        ' includes an empty region list, so Nothing is returned.
        If MinimumX <> Double.MaxValue Then
            Return MinimumX
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Mirror of Get1DLeftPoint, keeping the largest right x with Double.MinValue as the start
    ''' value. For regions reporting 3.0 and 7.5 the result is 7.5, and with no reported values it
    ''' returns Nothing.
    ''' </summary>
    Public Function Get1DRightPoint() As Double?
        Dim idx As Integer
        Dim MaximumX As Double = Double.MinValue
        Dim RightX As Double?
        For idx = 0 To RegionInfoList.Count - 1
            RightX = CType(RegionInfoList(idx), OneRegion).Get1DRightX()
            If RightX IsNot Nothing AndAlso RightX > MaximumX Then
                MaximumX = RightX.Value
            End If
        Next
        If MaximumX <> Double.MinValue Then
            Return MaximumX
        Else
            Return Nothing
        End If
    End Function

    Public Function GetOneMaterialInRegionLayer(regionIndex As Integer, surfaceIndex As Integer) As SYMENIA.SVSFEModels.Materials.OneSoil
        ' In 3D the soil comes from the region's per-layer list at surfaceIndex; otherwise
        ' surfaceIndex is ignored and the region's single RegionSoilIndex is used. Nothing is
        ' returned when no material in TotalMaterialList has a matching SoilIndex.
        Dim aRegion As OneRegion = GetOneRegion(regionIndex)
        If SystemType = GP.SYSTEM_TYPE.THREE_DIMMENSION Then
            ' When GetSurfaceCount is below 2 this loop runs zero times, so a 3D model with fewer
            ' than two surfaces always gets Nothing here.
            For layIdx As Integer = 0 To GetSurfaceCount() - 2
                For Each aSoil As SYMENIA.SVSFEModels.Materials.OneSoil In TotalMaterialList()
                    ' Checking surfaceIndex against the region's layer list first avoids indexing
                    ' past its end. A region with 2 layer entries asked for surfaceIndex 2 gets no
                    ' match.
                    If (surfaceIndex <= (aRegion.RegionLayerSoilIndex.Count - 1)) AndAlso (aSoil.SoilIndex = aRegion.RegionLayerSoilIndex(surfaceIndex)) Then
                        Return aSoil
                    End If
                Next
            Next
        Else
            For Each aSoil As SYMENIA.SVSFEModels.Materials.OneSoil In TotalMaterialList()
                If aSoil.SoilIndex = aRegion.RegionSoilIndex Then
                    Return aSoil
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The model's own soils come before the base class materials. Concat is lazy, so callers
    ''' enumerate whatever the two lists hold at the time they iterate.
    ''' </summary>
    Public Overrides Function TotalMaterialList() As IEnumerable(Of SYMENIA.SVSFEModels.Materials.OneSoil)
        Return SoilInfoList.Concat(MyBase.TotalMaterialList)
    End Function

    Public Function GetMaterialByParentObjectGUID(ParentObjectGUID As Guid) As SYMENIA.SVSFEModels.Materials.OneSoil

        ' The empty GUID is treated as no link and returns Nothing without searching. Otherwise
        ' soils without LinkInfo are skipped, and SoilInfoList is searched before the base
        ' materials, so the first matching link wins.
        If ParentObjectGUID = Guid.Empty Then
            Return Nothing
        Else
            For Each entity As SYMENIA.SVSFEModels.Materials.OneSoil In SoilInfoList
                If Not entity.LinkInfo Is Nothing Then
                    If entity.LinkInfo.ParentObjectGUID = ParentObjectGUID Then
                        Return entity
                    End If
                End If
            Next
            For Each entity As SYMENIA.SVSFEModels.Materials.OneSoil In MyBase.TotalMaterialList
                If Not entity.LinkInfo Is Nothing Then
                    If entity.LinkInfo.ParentObjectGUID = ParentObjectGUID Then
                        Return entity
                    End If
                End If
            Next
            Return Nothing
        End If

    End Function

    Public Function GetMaterialByGUID(ByVal sGUID As Guid) As SYMENIA.SVSFEModels.Materials.OneSoil

        ' Same search order as GetMaterialByParentObjectGUID but matched on the soil's own
        ' SoilGUID. The empty GUID short-circuits to Nothing.
        If sGUID = Guid.Empty Then
            Return Nothing
        Else
            For Each entity As SYMENIA.SVSFEModels.Materials.OneSoil In SoilInfoList
                If (entity.SoilGUID = sGUID) Then
                    Return entity
                End If
            Next
            For Each entity As SYMENIA.SVSFEModels.Materials.OneSoil In MyBase.TotalMaterialList
                If (entity.SoilGUID = sGUID) Then
                    Return entity
                End If
            Next
            Return Nothing
        End If
    End Function

    '-------------------------------------------------------------------
    '   SOIL FUNCTIONS
    '-------------------------------------------------------------------
    Public Overrides Function SoilByKey(ByVal key As Integer) As SYMENIA.SVSFEModels.Materials.OneSoil
        ' Negative keys never match and return Nothing at once. Otherwise the key is compared with
        ' SoilIndex in SoilInfoList, then in the base materials, then resolved through the entity
        ' registry.
        If key < 0 Then
            Return Nothing
        End If
        For Each entity As SYMENIA.SVSFEModels.Materials.OneSoil In SoilInfoList
            If (entity.SoilIndex = key) Then
                Return entity
            End If
        Next
        For Each entity As SYMENIA.SVSFEModels.Materials.OneSoil In MyBase.TotalMaterialList
            If (entity.SoilIndex = key) Then
                Return entity
            End If
        Next
        ' Fallback for keys held by no soil list: when the key maps to a Material entity, that
        ' entity's MaterialCurrent is returned; any other entity type, or none, gives Nothing.
        Dim sType As SYMENIA.SYMENIAEntities.EntityBase = Me.EntityFromKey(key)

        If (TypeOf sType Is SYMENIA.SYMENIAEntities.Material) Then
            Return CType(sType, SYMENIA.SYMENIAEntities.Material).MaterialCurrent
        End If
        Return Nothing
    End Function

    '[Soils]
    ' <XmlArray("Soils")>
    ' <XmlArrayItem(GetType(Materials.OneSoil), ElementName:="Soil")>
    ' Public SoilInfoList As List(Of Materials.OneSoil)

    ' <XmlArray("SVChemFehmComp")>
    ' <XmlArrayItem(GetType(Materials.SVChem.SOIL_SVCHEM_FEHMCOMP), ElementName:="SVChemFehmComp")>
    ' Public SVChemFehmCompList As ArrayList

    Public Sub DeleteOneSoil(ByVal materialIndex As Integer)
        ' Removes the first soil whose SoilIndex equals materialIndex, clears references to that
        ' index through RemoveMaterialIndexReference, and drops the initial-condition variable
        ' grids keyed by the soil's VWCSAT and KSAT keys when SVFlux settings exist. When no soil
        ' matches, nothing changes.
        For idx As Integer = 0 To SoilInfoList.Count - 1
            Dim aSoil As Materials.OneSoil = CType(SoilInfoList.Item(idx), Materials.OneSoil)
            If aSoil.SoilIndex = materialIndex Then
                SoilInfoList.RemoveAt(idx)
                Me.RemoveMaterialIndexReference(materialIndex)
                '@ Initial condition
                If Not IsNothing(aSoil.SoilSettings_SVFlux) Then
                    Me.InitialConditionSettings.Delete_VariableGrid(aSoil.SoilSettings_SVFlux.VWCSAT_VGKey)
                End If
                ' Both branches leave the loop straight after the removal, so RemoveAt never
                ' shifts an item the loop would still visit. Without SVFlux settings neither grid
                ' is deleted.
                If IsNothing(aSoil.SoilSettings_SVFlux) Then
                    Exit For
                Else
                    Me.InitialConditionSettings.Delete_VariableGrid(aSoil.SoilSettings_SVFlux.KSAT_VGKey)
                    Exit Sub
                End If

            End If
        Next
    End Sub
    Public Function GetMaterialInfoIndex(ByVal materialIndex As Integer) As Integer
        ' Gives the position inside SoilInfoList only, not inside TotalMaterialList. For soils
        ' with indexes 3 and 7, asking for 7 returns 1, and an index held by no soil returns -1.
        For idx As Integer = 0 To SoilInfoList.Count - 1
            Dim aSoil As Materials.OneSoil = CType(SoilInfoList.Item(idx), Materials.OneSoil)
            If materialIndex = aSoil.SoilIndex Then
                Return idx

            End If
        Next
        Return -1
    End Function

    Public Function checkMaterialName(ByVal materialName As String) As String
        ' Makes materialName unique by appending one more than the largest numeric suffix found
        ' among soils named base plus number. It reads a deep clone of SoilInfoList, and when the
        ' clone is Nothing the name is returned unchanged.
        Dim listOfMaterials As List(Of SYMENIA.SVSFEModels.Materials.OneSoil) = CloneExtensions.DeepClone(SoilInfoList, True)
        Dim iSoilIdx As Integer = 0
        Dim nSoil As Materials.OneSoil = Nothing
        Dim numberList As New ArrayList
        Dim returnMaterialName As String
        If Not listOfMaterials Is Nothing Then
            'check to confirm code doesn't already exists
            For iSoilIdx = 0 To listOfMaterials.Count - 1
                nSoil = listOfMaterials(iSoilIdx)

                If (nSoil.SoilName.Trim() <> materialName.Trim()) Then
                    ' Only names that start with the requested base and whose remainder passes
                    ' IsNumeric count. "Clay Loam" for base "Clay" has remainder " Loam" and is
                    ' ignored.
                    If (nSoil.SoilName.IndexOf(materialName) = 0) Then
                        If IsNumeric(nSoil.SoilName.Substring(materialName.Length())) Then
                            If nSoil.SoilName.Substring(materialName.Length()) = "" Then
                                numberList.Add(0)
                            Else
                                numberList.Add(nSoil.SoilName.Substring(materialName.Length()))
                            End If
                        End If
                    End If
                ElseIf ((nSoil.SoilName.Trim() = materialName.Trim())) Then
                    '-- name is duplicate
                    '-- all base names are in the list
                    '-- get the substring after the base
                    '-- if it is nothing then add zero to the array
                    '-- else add the substring to the list
                    If nSoil.SoilName.Substring(materialName.Length()) = "" Then
                        numberList.Add(0)
                    Else
                        numberList.Add(nSoil.SoilName.Substring(materialName.Length()))
                    End If
                End If
            Next
            If numberList.Count > 0 Then
                ' Item 0 is taken as the largest suffix after this sort. With "Clay", "Clay2" and
                ' "Clay5" present and the comparer putting the largest first, the suffixes 0, 2
                ' and 5 give "Clay6".
                numberList.Sort(New SYMENIABaseClass.SortNumberDescending())
                returnMaterialName = (materialName & (CInt(numberList.Item(0)) + 1).ToString())
            Else
                ' No existing soil shares the base, so the requested name is free as it stands.
                returnMaterialName = materialName
            End If
            Return returnMaterialName
        Else
            Return materialName
        End If
    End Function

    Public Function duplicateMaterialName(ByVal oneSoil As SYMENIA.SVSFEModels.Materials.OneSoil, ByVal materialName As String) As Boolean
        ' True when a soil other than oneSoil, told apart by SoilIndex, already has the same
        ' trimmed name. Excluding oneSoil lets a soil keep its own name, and the comparison is
        ' case-sensitive.
        Dim listOfMaterials As List(Of SYMENIA.SVSFEModels.Materials.OneSoil) = CloneExtensions.DeepClone(SoilInfoList, True)
        Dim iSoilIdx As Integer = 0
        Dim nSoil As Materials.OneSoil = Nothing
        Dim returnVal As Boolean = False
        If Not listOfMaterials Is Nothing Then
            'check to confirm code does not exists
            For iSoilIdx = 0 To listOfMaterials.Count - 1
                nSoil = listOfMaterials(iSoilIdx)
                If nSoil.SoilIndex <> oneSoil.SoilIndex Then
                    If (nSoil.SoilName.Trim() = materialName.Trim()) Then
                        returnVal = True
                        Exit For
                    End If
                End If
            Next
        End If
        Return returnVal
    End Function

    Public Function getComponentObject(ByVal componentName As String) As Materials.SVChem.SOIL_SVCHEM_FEHMCOMP
        ' An empty name returns Nothing. Matching lower-cases both names, so "Water" finds a
        ' component named "WATER", and the first match in list order is returned.
        If componentName = "" Then
            Return Nothing
        End If
        Dim newSVChemFehmComp As Materials.SVChem.SOIL_SVCHEM_FEHMCOMP
        For intno As Integer = 0 To SVChemFehmCompList.Count - 1
            newSVChemFehmComp = CType(SVChemFehmCompList(intno), Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            If newSVChemFehmComp.CompName.ToLower = componentName.ToLower Then
                Return newSVChemFehmComp
            End If
        Next
        Return Nothing
    End Function

    Public Function getComponentObject(ByVal componentID As Integer) As Materials.SVChem.SOIL_SVCHEM_FEHMCOMP
        ' An ID of -1 returns Nothing without a search; any other ID returns the first component
        ' whose CompID matches.
        If componentID = -1 Then
            Return Nothing
        End If
        Dim newSVChemFehmComp As Materials.SVChem.SOIL_SVCHEM_FEHMCOMP
        For intno As Integer = 0 To SVChemFehmCompList.Count - 1
            newSVChemFehmComp = CType(SVChemFehmCompList(intno), Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            If newSVChemFehmComp.CompID = componentID Then
                Return newSVChemFehmComp
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes only the first component with this CompID and stops at once, which keeps the loop
    ''' index valid after RemoveAt. An ID held by no component leaves the list unchanged.
    ''' </summary>
    Public Sub DeleteOneComponent(ByVal componentID As Integer)
        Dim newSVChemFehmComp As Materials.SVChem.SOIL_SVCHEM_FEHMCOMP
        For intno As Integer = 0 To SVChemFehmCompList.Count - 1
            newSVChemFehmComp = CType(SVChemFehmCompList(intno), Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            If newSVChemFehmComp.CompID = componentID Then
                SVChemFehmCompList.RemoveAt(intno)
                Exit Sub
            End If
        Next
    End Sub

    Public Sub Update_StageInfoListTimes(ByVal newStageInfoList As List(Of GP.MODEL_STAGE_SETTINGs))
        ' Copies duration and the min, max and increment times from newStageInfoList by position.
        ' newStageInfoList needs at least as many entries as StageInfoList or indexing it throws.
        For idx = 0 To GlobalModelSettings.StageInfoList.Count - 1
            GlobalModelSettings.StageInfoList(idx).Duration = newStageInfoList(idx).Duration
            GlobalModelSettings.StageInfoList(idx).timeMin = newStageInfoList(idx).timeMin
            GlobalModelSettings.StageInfoList(idx).timeMax = newStageInfoList(idx).timeMax
            GlobalModelSettings.StageInfoList(idx).timeIncr = newStageInfoList(idx).timeIncr
        Next
    End Sub
    Public Sub UpdateTimesToModelTimes(ByVal oldStartTime As Double, ByVal oldEndTime As Double)
        ' Only transient problems are touched. The old times must be the values captured before
        ' the model times changed; each time that differs from the model value triggers its own
        ' Yes/No prompt before the matching plot update runs.
        If TransientProblem Then
            If oldStartTime <> GlobalModelSettings.ModelSettings.StartTime Then
                'ask user if they want to change all any result specification start time to the model start time
                If MessageBox.Show(Language.Translate("TR_AutomaticallyUpdateAnyResultSpecificationStartTimeToThisStartTime") & Environment.NewLine & Environment.NewLine & GlobalModelSettings.ModelSettings.StartTime, Language.Translate("TR_TimeUpdate"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Update_AllPlots_StartTime()
                End If
            End If
            If oldEndTime <> GlobalModelSettings.ModelSettings.EndTime Then
                'ask user if they want to change all any result specification end time to the model end time
                If MessageBox.Show(Language.Translate("TR_AutomaticallyUpdateAnyResultSpecificationEndTimeToThisEndTime") & Environment.NewLine & Environment.NewLine & GlobalModelSettings.ModelSettings.EndTime, Language.Translate("TR_TimeUpdate"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Update_AllPlots_EndTime()
                End If
            End If
        End If
    End Sub
    Public Sub UpdateTimesToModelTimesAuto(ByVal oldStartTime As Double, ByVal oldEndTime As Double)
        ' Same checks as UpdateTimesToModelTimes but applies the plot updates without asking the
        ' user.
        If TransientProblem Then
            If oldStartTime <> GlobalModelSettings.ModelSettings.StartTime Then
                Update_AllPlots_StartTime()
            End If
            If oldEndTime <> GlobalModelSettings.ModelSettings.EndTime Then
                Update_AllPlots_EndTime()
            End If

        End If
    End Sub
    Public Sub Update_AllPlots_StartTime()
        Dim pData As GP.PLOT_SETTINGS = Nothing
        ' Only plots using START_INCREMENT_END_TIMES take the model start time; plots with any
        ' other time option keep their own start.
        For Index As Integer = 0 To Me.OutputSettings.PlotSettingList.Count - 1
            pData = CType(Me.OutputSettings.PlotSettingList.Item(Index), GP.PLOT_SETTINGS)
            If pData.TimeOption = GP.TIME_OPTIONS.START_INCREMENT_END_TIMES Then
                pData.StartTime = GlobalModelSettings.ModelSettings.StartTime
            End If
        Next
    End Sub
    Public Sub Update_AllPlots_EndTime()
        Dim pData As GP.PLOT_SETTINGS = Nothing
        ' Only plots using START_INCREMENT_END_TIMES take the model end time; the others keep
        ' theirs.
        For Index As Integer = 0 To Me.OutputSettings.PlotSettingList.Count - 1
            pData = CType(Me.OutputSettings.PlotSettingList.Item(Index), GP.PLOT_SETTINGS)
            If pData.TimeOption = GP.TIME_OPTIONS.START_INCREMENT_END_TIMES Then
                pData.EndTime = GlobalModelSettings.ModelSettings.EndTime
            End If
        Next
    End Sub
    Public Sub CheckPlotTimeIncrements()
        Dim pData As GP.PLOT_SETTINGS = Nothing
        Dim failedList As String = String.Empty
        Dim failedPlots As Integer = 0
        Dim maxFailedPlots As Integer = 30
        If Not (Me.OutputSettings.PlotSettingList Is Nothing) Then
            ' Flags plots using MODEL_STARTANDEND_TIMES whose time increment is larger than the
            ' model end time. Up to 30 titles are listed, and the rest are only counted, so 35
            ' failing plots show 30 titles and "(5 more not listed)". A Nothing plot list skips
            ' everything.
            For Index As Integer = 0 To Me.OutputSettings.PlotSettingList.Count - 1
                pData = CType(Me.OutputSettings.PlotSettingList.Item(Index), GP.PLOT_SETTINGS)
                If pData.TimeOption = GP.TIME_OPTIONS.MODEL_STARTANDEND_TIMES Then
                    If pData.TimeIncrement > GlobalModelSettings.ModelSettings.EndTime Then
                        If failedPlots < maxFailedPlots Then
                            failedList = failedList & vbNewLine & "- " & pData.Title
                        End If
                        failedPlots = failedPlots + 1
                    End If
                End If
            Next
            If failedPlots > maxFailedPlots Then
                failedList = failedList & vbNewLine & vbNewLine & "(" & (failedPlots - maxFailedPlots).ToString() & " more not listed)"
            End If
            ' failedList is non-empty exactly when at least one plot failed, since the first 30
            ' failures each add a title line.
            If failedList <> String.Empty Then
                'ask user if they want to reset plot
                If MessageBox.Show(Language.Translate("TR_TheFollowingPlotsHaveATimeIncrementThatExceedsTheModelDuration_", failedPlots.ToString()) & vbNewLine & vbNewLine & Language.Translate("Do you want to reset the time increments to the defaults?" & vbNewLine & "(Note: The time increments may be adjusted manually using the Results Plot Manager and the Graph Manager.)" & vbNewLine & failedList), Language.Translate("TR_TimeUpdate"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    ' On Yes every plot in the list is reset to defaults through
                    ' Set_DefaultPlotUpdateMethod, not only the flagged ones.
                    For Index As Integer = 0 To Me.OutputSettings.PlotSettingList.Count - 1
                        pData = CType(Me.OutputSettings.PlotSettingList.Item(Index), GP.PLOT_SETTINGS)
                        SYMENIAOutputSettings.Set_DefaultPlotUpdateMethod(Me, pData)
                    Next
                End If
            End If
        End If
    End Sub
    Public Sub UpdateModelStageSettingTimes(oldUnits As String, newUnits As String)
        ' Converts each stage's duration and its min, max and increment times from oldUnits to
        ' newUnits through GP.UNITS.ConvertTime.
        Dim stageInfoList As List(Of GP.MODEL_STAGE_SETTINGs) = GlobalModelSettings.StageInfoList
        For stageInfoListIdx = 0 To stageInfoList.Count - 1
            Dim stageInfo As GP.MODEL_STAGE_SETTINGs = stageInfoList(stageInfoListIdx)
            stageInfo.Duration = GP.UNITS.ConvertTime(oldUnits, newUnits, stageInfo.Duration)
            stageInfo.timeMin = GP.UNITS.ConvertTime(oldUnits, newUnits, stageInfo.timeMin)
            stageInfo.timeMax = GP.UNITS.ConvertTime(oldUnits, newUnits, stageInfo.timeMax)
            stageInfo.timeIncr = GP.UNITS.ConvertTime(oldUnits, newUnits, stageInfo.timeIncr)
        Next
    End Sub
    Public Sub Disable_MaterialWeightGeneratesExcessPWP(ApplyBBar As Boolean)
        Dim aSoil As SYMENIA.SVSFEModels.Materials.OneSoil = Nothing
        Dim aCount As Integer = 0
        ' Runs only when ApplyBBar is False and SoilInfoList has soils; base class materials are
        ' not checked. It clears AddBbarToPiezValue on each soil that had it set and counts them,
        ' so 3 soils with the flag on and 1 off give a count of 3.
        If Not ApplyBBar AndAlso Not SoilInfoList Is Nothing AndAlso SoilInfoList.Count > 0 Then
            For idx = 0 To Me.SoilInfoList.Count - 1
                aSoil = Me.SoilInfoList(idx)
                If aSoil.aSlopeSoil.AddBbarToPiezValue Then
                    aSoil.aSlopeSoil.AddBbarToPiezValue = False
                    aCount = aCount + 1
                End If
            Next
            ' A single warning names the count, and none is shown when no soil had the flag set.
            If Not aCount = 0 Then
                MessageBox.Show(Language.Translate("TR_Materialweightgeneratesexcessporepressure") & " " & Language.Translate("TR_HasBeenDisabledFor{param1}Materials", aCount.ToString()), Language.Translate("TR_Materialweightgeneratesexcessporepressure"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub
    Public Sub Disable_VerticalLoadGeneratesEPP(ApplyBBar As Boolean)
        ' When ApplyBBar is False, turns off the seismic load's excess pore-water pressure option
        ' and warns the user, but only if it was on.
        If Not ApplyBBar Then
            If Me.GlobalModelSettings.SlopeAnalysisSettings.SeismicLoad.blnExcessPWP Then
                Me.GlobalModelSettings.SlopeAnalysisSettings.SeismicLoad.blnExcessPWP = False
                MessageBox.Show(Language.Translate("TR_VerticalLoadGeneratesEPP") & " " & Language.Translate("TR_HasBeenDisabled"), Language.Translate("SeismicLoads"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub
    '[Surfaces]

    Public Function HasOneSurface(surfaceIndex As Integer) As Boolean
        ' In 3D a surface index is valid from 0 to count minus one; in any other system type every
        ' index, negatives included, is accepted.
        If SystemType = GP.SYSTEM_TYPE.THREE_DIMMENSION Then
            Return surfaceIndex > -1 AndAlso surfaceIndex < SurfaceInfoList.Count
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' In 3D the layer count is the number of gaps between surfaces, so 4 surfaces give 3 layers
    ''' and an empty list gives -1. Other system types always report one layer.
    ''' </summary>
    Public Function GetSurfaceLayersCount() As Integer
        If SystemType = GP.SYSTEM_TYPE.THREE_DIMMENSION Then
            Return SurfaceInfoList.Count - 1
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Raw surface count in 3D; other system types always report one surface, even though
    ''' SurfaceInfoList is not read.
    ''' </summary>
    Public Function GetSurfaceCount() As Integer
        If SystemType = GP.SYSTEM_TYPE.THREE_DIMMENSION Then
            Return SurfaceInfoList.Count
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Zero-based direct access with no range check, so an out-of-range index throws from the list
    ''' indexer.
    ''' </summary>
    Public Function GetOneSurface(surfaceIndex As Integer) As OneSurface
        Return SurfaceInfoList(surfaceIndex)
    End Function

    ''' <summary>
    ''' One-based counterpart of GetOneSurface: number 1 returns item 0, and 0 or a number past the
    ''' end returns Nothing.
    ''' </summary>
    Public Function Get_OneSurface(ByVal intSurfaceNumber As Integer) As OneSurface
        Dim oneSurfaceInfo As OneSurface
        For idx As Integer = 0 To SurfaceInfoList.Count - 1
            oneSurfaceInfo = SurfaceInfoList.Item(idx)
            If idx = intSurfaceNumber - 1 Then
                Return oneSurfaceInfo
            End If
        Next

        Return Nothing
    End Function
    Public Sub CleanRegionStage()
        Try
            ' Keeps one layer outside 3D and surface count minus one in 3D. Every region first
            ' reallocates its layer stage settings, and only then is each region's layer soil list
            ' trimmed to that size.
            Dim layersCount As Integer = 1
            If (SystemType = GP.SYSTEM_TYPE.THREE_DIMMENSION) Then
                layersCount = SurfaceInfoList.Count - 1
            End If
            For Index As Integer = 0 To RegionInfoList.Count - 1
                Dim aRegion As OneRegion = CType(RegionInfoList.Item(Index), OneRegion)
                aRegion.ReallocateLayerStageSettings(Me, True)
            Next
            For Index As Integer = 0 To RegionInfoList.Count - 1
                Dim aRegion As OneRegion = CType(RegionInfoList.Item(Index), OneRegion)
                If (aRegion.RegionLayerSoilIndex.Count > layersCount) Then
                    ' Removing from the end backwards keeps the indexes still to be visited valid.
                    ' With 4 surfaces, layersCount is 3, so a region with 5 entries loses entries
                    ' 4 and 3.
                    For layerIdx As Integer = aRegion.RegionLayerSoilIndex.Count - 1 To layersCount Step -1
                        aRegion.RegionLayerSoilIndex.RemoveAt(layerIdx)
                    Next
                End If
            Next

        Catch ex As Exception
            ' Any exception is shown in a message box rather than passed up, so regions handled
            ' before the failure keep their changes.
            MessageBox.Show(ex.ToString(), "Clean Region Stages", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Public Sub Reset_StageSettings()
        ' Applies only to the GP solver, only for non-transient problems, and only when at least
        ' one stage exists; every other case returns without changes.
        If Not (Me.CurrentSolver() = GlobalSettings.SOLVER.GP) Then
            Return
        End If
        If Me.TransientProblem = True Then
            Return
        End If
        If Me.GlobalModelSettings Is Nothing OrElse Me.GlobalModelSettings.StageInfoList Is Nothing OrElse Me.GlobalModelSettings.StageInfoList.Count = 0 Then
            Return
        End If
        Dim stageInfo As GP.MODEL_STAGE_SETTINGs
        Me.HasLinearElasticMaterialsOnly()
        'adjust stages to be steady state
        For idx = 0 To Me.GlobalModelSettings.StageInfoList.Count - 1
            ' Each stage is marked steady state, given default time increments for this model, and
            ' stored back into the list at the same position.
            stageInfo = Me.GlobalModelSettings.StageInfoList(idx)
            stageInfo.bSteady = True
            stageInfo.SetDefaultTimeIncrements(Me)
            Me.GlobalModelSettings.StageInfoList(idx) = stageInfo
        Next

    End Sub

    Public Function Get_StageFromStateTime(currentStateNumber As Integer) As Integer
        ' Outside the GP solver, and for steady GP problems, the state number is used directly as
        ' the stage index.
        Dim stageIndex As Integer = currentStateNumber
        If (Me.CurrentSolver = GlobalSettings.SOLVER.GP) Then
            If Not Me.TransientProblem Then
                Return stageIndex
            Else
                ' For transient GP problems the stage comes from the time of the zone attached to
                ' the first node of this FEA state. The result is one less than what
                ' Get_StageFromTime_Transient returns, and when the state, its first node or the
                ' zone's time index is missing, the state number is kept.
                Dim fea_state As SYMENIAEntities.AcuMeshFEAState = CType(Me.FEAStates(currentStateNumber), SYMENIAEntities.AcuMeshFEAState)
                If Not fea_state Is Nothing Then
                    If Not fea_state.Collection(0) Is Nothing Then
                        Dim zn As Geometry.Zoned = CType(fea_state.Collection(0), SYMENIAEntities.ZoneNode).Zone
                        If (zn.HasTimeIndex) Then
                            stageIndex = Me.GlobalModelSettings.Get_StageFromTime_Transient(zn.CurrentTime) - 1
                        End If
                        zn = Nothing
                    End If
                End If
            End If
        End If
        Return stageIndex
    End Function
    Public Function IsSkemptonParameters_Set_In_Stage(ByVal aRegion As OneRegion, surfaceIndex As Integer, phaseIndex As Integer) As Boolean
        ' Only a positive soil index is looked up; 0 and negative values give False. The soil is
        ' resolved through SoilByKey, so it may come from either soil list or the entity fallback.
        Dim soilIdx As Integer = aRegion.Get_RegionSoil_In_Stage(surfaceIndex, phaseIndex)
        If soilIdx > 0 Then
            'not water table
            Dim curSoil As Materials.OneSoil = Me.SoilByKey(soilIdx)
            If Not IsNothing(curSoil) Then
                If curSoil.SoilSettings_SVSolid.IsSkemptonParameterSet() Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    Public Function IsSkemptonParameters_Set_In_Stage_Region(ByVal regionName As String, surfaceIndex As Integer, stageIndex As Integer) As Boolean
        ' An unknown region name, shown by a negative index, or a region lookup that returns
        ' Nothing gives False; otherwise the result of IsSkemptonParameters_Set_In_Stage is
        ' returned.
        Dim regionIndex As Integer = Me.GetRegionIndex(regionName)
        If regionIndex < 0 Then
            Return False
        End If
        Dim aRegion As OneRegion = Me.GetOneRegion(regionIndex)
        If Not IsNothing(aRegion) Then
            If Me.IsSkemptonParameters_Set_In_Stage(aRegion, surfaceIndex, stageIndex) Then
                Return True
            Else
                Return False
            End If
        End If
        Return False
    End Function
    Public Function IsAnyRegionConstructed_ForStage(ByVal stageIndex As Integer) As Boolean
        ' In 3D every layer between consecutive surfaces is checked for every region; other system
        ' types check layer 0 only. The first region added at this stage returns True, and no
        ' regions, or fewer than two surfaces in 3D, give False.
        If (Me.SystemType = GP.SYSTEM_TYPE.THREE_DIMMENSION) Then
            For surfaceIndex As Integer = 0 To Me.SurfaceInfoList.Count - 2
                ' regIdx runs from 1, so minus one is needed to read the zero-based list.
                For regIdx As Integer = 1 To Me.RegionInfoList.Count
                    Dim aRegion As OneRegion = CType(Me.RegionInfoList(regIdx - 1), OneRegion)
                    If aRegion.RegionNewlyAddedAtThisStage(surfaceIndex, stageIndex) Then
                        'this region is newly constructed in this region
                        Return True
                    End If
                Next
            Next
        Else
            Dim surfaceIndex As Integer = 0
            For regIdx As Integer = 1 To Me.RegionInfoList.Count
                Dim aRegion As OneRegion = CType(Me.RegionInfoList(regIdx - 1), OneRegion)
                If (aRegion.RegionNewlyAddedAtThisStage(surfaceIndex, stageIndex)) Then
                    'newly constructed
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    Public Function IsAnyRegionExcavated_ForStage(ByVal stageIndex As Integer) As Boolean
        ' Same layer and region scan as IsAnyRegionConstructed_ForStage, but true on the first
        ' layer excavated at this stage.
        If (Me.SystemType = GP.SYSTEM_TYPE.THREE_DIMMENSION) Then
            For surfaceIndex As Integer = 0 To Me.SurfaceInfoList.Count - 2
                For regIdx As Integer = 1 To Me.RegionInfoList.Count
                    Dim aRegion As OneRegion = CType(Me.RegionInfoList(regIdx - 1), OneRegion)
                    If aRegion.RegionLayerExcavatedAtThisStage(surfaceIndex, stageIndex) Then
                        'this is an excavation stage
                        Return True
                    End If
                Next
            Next
        Else
            Dim surfaceIndex As Integer = 0
            For regIdx As Integer = 1 To Me.RegionInfoList.Count
                Dim aRegion As OneRegion = CType(Me.RegionInfoList(regIdx - 1), OneRegion)
                If (aRegion.RegionLayerExcavatedAtThisStage(surfaceIndex, stageIndex)) Then
                    'excavated region
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    Public Function IsAnyRegionConstructedorExcavated_ForStage(ByVal stageIndex As Integer) As Boolean
        ' Combines the two scans above: a region layer that is either newly added or excavated at
        ' this stage returns True on the first hit.
        If (Me.SystemType = GP.SYSTEM_TYPE.THREE_DIMMENSION) Then
            For surfaceIndex As Integer = 0 To Me.SurfaceInfoList.Count - 2
                For regIdx As Integer = 1 To Me.RegionInfoList.Count
                    Dim aRegion As OneRegion = CType(Me.RegionInfoList(regIdx - 1), OneRegion)
                    If (aRegion.RegionNewlyAddedAtThisStage(surfaceIndex, stageIndex) OrElse aRegion.RegionLayerExcavatedAtThisStage(surfaceIndex, stageIndex)) Then
                        'this is a construction or excavation stage
                        Return True
                    End If
                Next
            Next
        Else
            Dim surfaceIndex As Integer = 0
            For regIdx As Integer = 1 To Me.RegionInfoList.Count
                Dim aRegion As OneRegion = CType(Me.RegionInfoList(regIdx - 1), OneRegion)
                If (aRegion.RegionNewlyAddedAtThisStage(surfaceIndex, stageIndex) OrElse aRegion.RegionLayerExcavatedAtThisStage(surfaceIndex, stageIndex)) Then
                    'this is a construction or excavation stage
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    ' should have 10000 slip planes in a model

    ''' <summary>
    ''' Returns the next free slip plane key and advances SolrotorKeyIndex past it.
    ''' </summary>
    Public Function NextSolrotorId() As Integer
        ' SolrotorKeyIndex persists between calls, so consecutive calls hand out increasing keys.
        ' Keys already held by an entity are skipped, and the loop keeps going until a free key
        ' turns up, so at least one of the 10000 keys must be free. If SolrotorKeyIndex is 5 and
        ' base plus 5 is taken but base plus 6 is free, base plus 6 is returned and the counter
        ' ends at 7.
        Dim id As Integer = -1
        Do
            id = SLIP_PLANE_BASE_KEY + SolrotorKeyIndex
            SolrotorKeyIndex += 1
            ' The counter wraps after 9999, so ids stay within 70000 to 79999. For example,
            ' SolrotorKeyIndex 9999 yields 79999 and the counter goes back to 0.
            If SolrotorKeyIndex >= 10000 Then
                SolrotorKeyIndex = 0
            End If
        Loop While (EntityFromKey(id) IsNot Nothing)
        Return id
    End Function

End Class
End Namespace
