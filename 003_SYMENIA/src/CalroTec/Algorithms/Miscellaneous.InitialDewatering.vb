' Applies an initial dewatering step to a staged model whose regions are built one per stage with
' no excavation. Each construction stage followed by a stage that builds nothing gains the soil's
' dewatering duration, taken from that next stage. Each Weibull or power-function soil with
' dewatering enabled is cloned by one of the two private functions, which reshape its compression
' curve toward a lower void ratio, refit it and reset its limit stress. The resulting void ratio
' drop of each dewatered region becomes a vertical strain used to shift region elevations. Then
' the clones replace the original soils and a remesh is flagged.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SYMENIAProcedures
Imports SYMENIA.SYMENIAUtilities
Imports NLog
Imports SYMENIA.CalroTec.General

Namespace CalroTec.Algorithms
Partial Public Class Miscellaneous

#Region "Perform Initial Dewatering on Geoelements"

    ''' <summary>
    ''' Perform initial dewatering on regions whose soil uses the weibull or power function model and has initial dewatering selected
    ''' </summary>
    ''' <param name="theObjModel"></param>
    ''' <remarks></remarks>
    Public Shared Sub performInitialDewatering(ByVal theObjModel As SYMENIA.Model.LanroRenModel)
        'loop through regions and collect all regions that are constructed prior to the first excavation stage
        Dim dictExcavationFollowedByConstruction As New SortedDictionary(Of Integer, Integer) 'stageid, regionid
        ' listStageIDs and listConstructionRegions are filled together, so entry k of each names
        ' the same stage and region; the dictionary gives lookup by stage, the lists give order.
        Dim listStageIDs As New List(Of Integer)
        Dim listConstructionRegions As New List(Of Integer)
        For i = 0 To theObjModel.svFEModelDataSource.RegionInfoList.Count - 1
            Dim objRegion As SVSFEModels.OneRegion = theObjModel.svFEModelDataSource.RegionInfoList.Item(i)
            ' The index j doubles as the stage index that keys the dictionary and is compared
            ' against StageInfoList positions below.
            For j = 0 To objRegion.LayerStageSettings(0).Count - 1
                Dim oneREGION_STAGE_SETTINGS = objRegion.LayerStageSettings(0)(j)
                ' Only the first layer's stage settings are read. Any excavated stage in any
                ' region, a region constructed in two stages, or two regions constructed in one
                ' stage, ends the routine before the model is changed.
                If oneREGION_STAGE_SETTINGS.blnConstructed Then
                    'one region can't be constructed twice, and one stage can't construct two regions
                    If dictExcavationFollowedByConstruction.ContainsValue(objRegion.RegionID) OrElse dictExcavationFollowedByConstruction.ContainsKey(j) Then
                        Exit Sub
                    Else
                        ' Keyed by stage index, so each stage may hold only one constructed
                        ' region.
                        dictExcavationFollowedByConstruction.Add(j, objRegion.RegionID)
                        ' Both lists are handed together to the ascending bubble sort below, so
                        ' that in the elevation pass entry i+1 is the region built in the next
                        ' construction stage after entry i.
                        listStageIDs.Add(j)
                        listConstructionRegions.Add(objRegion.RegionID)
                    End If
                ElseIf oneREGION_STAGE_SETTINGS.blnExcavated Then
                    Exit Sub
                End If
            Next
        Next
        'sort by stage
        SYMENIAUtilities.Algorithms.Bubble_Sort_Ascending_ForIntegerList(listStageIDs.Count, listConstructionRegions, listStageIDs)
        'scan through stages
        'if the stage after this stage has no region constructed, move the dewatering duration into this stage
        Dim lstInsertDewateringRegion As New List(Of Integer)
        ' The loop stops at Count-2 because stage i+1 is read, so a construction in the last stage
        ' never moves duration. A stage is changed only if it constructs a region and the next
        ' stage constructs none: with regions built in stages 0 and 1 and nothing in stage 2, only
        ' stage 1 qualifies.
        For i = 0 To theObjModel.svFEModelDataSource.GlobalModelSettings.StageInfoList.Count - 2
            If Not dictExcavationFollowedByConstruction.ContainsKey(i) Then
                Continue For
            End If
            If dictExcavationFollowedByConstruction.ContainsKey(i + 1) Then
                Continue For
            Else
                Dim intRegionID As Integer = dictExcavationFollowedByConstruction.Item(i)
                For j = 0 To theObjModel.svFEModelDataSource.RegionInfoList.Count - 1
                    Dim objRegion As SVSFEModels.OneRegion = theObjModel.svFEModelDataSource.RegionInfoList.Item(j)
                    ' The list check keeps a region from moving duration twice; the list also
                    ' decides which construction regions are shifted in the elevation pass.
                    If objRegion.RegionID = intRegionID AndAlso Not lstInsertDewateringRegion.Contains(objRegion.RegionID) Then
                        'check soil
                        Dim objSoil As SVSFEModels.Materials.OneSoil = Nothing
                        For intSoilloop = 0 To theObjModel.svFEModelDataSource.SoilInfoList.Count - 1
                            objSoil = theObjModel.svFEModelDataSource.SoilInfoList.Item(intSoilloop)
                            If objSoil.SoilIndex = objRegion.RegionSoilIndex Then
                                ' The soil clones below use the same model-type and flag test, so
                                ' each region added here has a clone built for its soil.
                                If (objSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.WEIBULLFUNCTION AndAlso objSoil.SoilSettings_SD_WB.blnIncludeInitialDewatering) OrElse (objSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.POWER_FUNCTION AndAlso objSoil.SoilSettings_SD_Power_Function.blnIncludeInitialDewatering) Then
                                    'dewatering
                                    lstInsertDewateringRegion.Add(objRegion.RegionID)
                                    'move the dewatering duration from the next stage to this stage
                                    If objSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.WEIBULLFUNCTION Then
                                        ' Duration is moved, not added: stage i gains what stage
                                        ' i+1 loses, so the total is unchanged. With durations 10
                                        ' and 30 and a dewatering duration of 5, the stages become
                                        ' 15 and 25.
                                        theObjModel.svFEModelDataSource.GlobalModelSettings.StageInfoList.Item(i).Duration += objSoil.SoilSettings_SD_WB.sngInitialDewateringDuration
                                        theObjModel.svFEModelDataSource.GlobalModelSettings.StageInfoList.Item(i + 1).Duration -= objSoil.SoilSettings_SD_WB.sngInitialDewateringDuration
                                    ElseIf objSoil.SoilModelType = Materials.SVSolid.MODEL_THEORY.POWER_FUNCTION Then
                                        theObjModel.svFEModelDataSource.GlobalModelSettings.StageInfoList.Item(i).Duration += objSoil.SoilSettings_SD_Power_Function.sngInitialDewateringDuration
                                        theObjModel.svFEModelDataSource.GlobalModelSettings.StageInfoList.Item(i + 1).Duration -= objSoil.SoilSettings_SD_Power_Function.sngInitialDewateringDuration
                                    End If
                                    'round e-0 to e-3
                                    theObjModel.svFEModelDataSource.GlobalModelSettings.StageInfoList.Item(i).Duration = Math.Round(theObjModel.svFEModelDataSource.GlobalModelSettings.StageInfoList.Item(i).Duration, 3)
                                    ' Rounding to three decimals clears small floating-point
                                    ' residue left by the subtraction, e.g. 24.9999999 becomes 25.
                                    theObjModel.svFEModelDataSource.GlobalModelSettings.StageInfoList.Item(i + 1).Duration = Math.Round(theObjModel.svFEModelDataSource.GlobalModelSettings.StageInfoList.Item(i + 1).Duration, 3)
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        Next
        'modify soil parameters
        'generate new soil for those modified soils, copy the current soil and change the initial void ratio and compression curve
        Dim listModifiedSoils As New List(Of SVSFEModels.Materials.OneSoil)
        ' listModifiedSoils stays in position with SoilInfoList: one entry per soil, Nothing where
        ' no dewatering applies, so later loops match by SoilIndex and skip Nothing.
        For i = 0 To theObjModel.svFEModelDataSource.SoilInfoList.Count - 1
            Dim objOneSoil As SVSFEModels.Materials.OneSoil = theObjModel.svFEModelDataSource.SoilInfoList.Item(i)
            If objOneSoil.SoilModelType = SVSFEModels.Materials.SVSolid.MODEL_THEORY.WEIBULLFUNCTION AndAlso objOneSoil.SoilSettings_SD_WB.blnIncludeInitialDewatering Then
                ' Each clone call also writes the computed initial void ratio back into the
                ' original soil, which the elevation pass reads as the void ratio before
                ' dewatering.
                listModifiedSoils.Add(performDewateringOnWeibullSoil(theObjModel, objOneSoil))
            ElseIf objOneSoil.SoilModelType = SVSFEModels.Materials.SVSolid.MODEL_THEORY.POWER_FUNCTION AndAlso objOneSoil.SoilSettings_SD_Power_Function.blnIncludeInitialDewatering Then
                listModifiedSoils.Add(performDewateringOnPowerSoil(theObjModel, objOneSoil))
            Else
                listModifiedSoils.Add(Nothing)
            End If
        Next
        'get elevation info of region and consolidate region
        Dim dblMin, dblMax, dblConsolidateRegionElevShiftFactor As Double
        ' Construction regions are walked in stage order, and only those that moved duration are
        ' handled; a region whose stage was followed by another construction, or whose soil has no
        ' dewatering, is not shifted.
        For i = 0 To listConstructionRegions.Count - 1
            If Not lstInsertDewateringRegion.Contains(listConstructionRegions.Item(i)) Then
                Continue For
            End If
            Dim objRegion As SVSFEModels.OneRegion = Nothing
            For j = 0 To theObjModel.svFEModelDataSource.RegionInfoList.Count - 1
                Dim candidateRegion As SVSFEModels.OneRegion = theObjModel.svFEModelDataSource.RegionInfoList.Item(j)
                If candidateRegion.RegionID = listConstructionRegions.Item(i) Then
                    objRegion = candidateRegion
                    Exit For
                End If
            Next
            ' dblVoidRatio1 comes from the soil still in SoilInfoList, which holds e0 set by the
            ' clone step; dblVoidRatio2 is the clone's e1. The soils are swapped only after this
            ' pass, and that order is what lets both values be read here.
            Dim dblVoidRatio1, dblVoidRatio2 As Double
            For j = 0 To theObjModel.svFEModelDataSource.SoilInfoList.Count - 1
                Dim objOneSoil As SVSFEModels.Materials.OneSoil = theObjModel.svFEModelDataSource.SoilInfoList.Item(j)
                If objOneSoil.SoilIndex = objRegion.RegionSoilIndex Then
                    dblVoidRatio1 = objOneSoil.SoilSettings_General.VoidRatio
                    Exit For
                End If
            Next
            For j = 0 To listModifiedSoils.Count - 1
                If listModifiedSoils.Item(j) IsNot Nothing AndAlso listModifiedSoils.Item(j).SoilIndex = objRegion.RegionSoilIndex Then
                    dblVoidRatio2 = listModifiedSoils.Item(j).SoilSettings_General.VoidRatio
                    Exit For
                End If
            Next
            getRegionMinMax(theObjModel.svFEModelDataSource, listConstructionRegions.Item(i), dblMin, dblMax)
            ' The factor is the volumetric strain, change of void ratio over (1 + e0): with e0 =
            ' 1.0 and e1 = 0.8 it is 0.2 / 2 = 0.1.
            dblConsolidateRegionElevShiftFactor = (Math.Abs(dblVoidRatio2 - dblVoidRatio1)) / (1 + dblVoidRatio1)
            ' The first call passes the region's own vertical extent with the strain factor and no
            ' offset. The offset for the region above is then its height times the factor: a
            ' region 10 units high with factor 0.1 gives 1.0.
            ShiftAllRegionElevations(theObjModel, dblMin, dblMax, dblConsolidateRegionElevShiftFactor, 0, False)
            'get elevation shift by multiplying the height of consolidated region by factor to shift regions above/not including
            Dim dblShiftByThisForRegionAbove As Double = (dblMax - dblMin) * dblConsolidateRegionElevShiftFactor
            ' Only when another construction region follows in stage order is its extent read and
            ' passed, with a factor of 1 and the offset from the region below.
            If i + 1 <= listConstructionRegions.Count - 1 Then
                getRegionMinMax(theObjModel.svFEModelDataSource, listConstructionRegions.Item(i + 1), dblMin, dblMax)
                ShiftAllRegionElevations(theObjModel, dblMin, dblMax, 1, dblShiftByThisForRegionAbove, True)
            End If
        Next
        'update
        updateSVSolidInitialValues(theObjModel, listModifiedSoils)
        ' The original soils are replaced in place by their clones only here, after
        ' updateSVSolidInitialValues has received the clone list and after the elevation pass has
        ' read the originals' void ratios.
        For i = 0 To theObjModel.svFEModelDataSource.SoilInfoList.Count - 1
            Dim objOneSoil As SVSFEModels.Materials.OneSoil = theObjModel.svFEModelDataSource.SoilInfoList.Item(i)
            For j = 0 To listModifiedSoils.Count - 1
                If listModifiedSoils.Item(j) IsNot Nothing AndAlso listModifiedSoils.Item(j).SoilIndex = objOneSoil.SoilIndex Then
                    theObjModel.svFEModelDataSource.SoilInfoList.Item(i) = listModifiedSoils.Item(j)
                End If
            Next
        Next

        ' Region elevations and soils have changed, so the mesh is flagged for rebuilding.
        theObjModel.svFEModelDataSource.obsaLorSource.NeedToReMesh = True
    End Sub
    ''' <summary>
    ''' Builds a dewatered copy of a power-function soil and returns Nothing if dewatering is off or
    ''' the model type differs; of theSoil itself, only its general void ratio is written.
    ''' </summary>
    Private Shared Function performDewateringOnPowerSoil(ByVal theObjModel As SYMENIA.Model.LanroRenModel, ByVal theSoil As SVSFEModels.Materials.OneSoil) As Materials.OneSoil
        Dim aNewSoil As SVSFEModels.Materials.OneSoil = SYMENIAUtilities.Miscelllaneous.CloneObject(theSoil)

        Dim objSYMENIAFrontEndModelSource As SYMENIAFrontEndModelSource = theObjModel.svFEModelDataSource

        Dim solidModelSettings = objSYMENIAFrontEndModelSource.GlobalModelSettings.SolidModelSettings
        Dim dblLimBase, dblLimExponent As Double
        If Not aNewSoil.SoilSettings_SD_Power_Function.blnIncludeInitialDewatering Then
            Return Nothing
        End If
        If aNewSoil.SoilModelType <> Materials.SVSolid.MODEL_THEORY.POWER_FUNCTION Then
            Return Nothing
        End If
        ' interval is the void ratio lost during dewatering, rate times duration: a rate of 0.01
        ' over 20 gives 0.2, so e0 = 1.0 yields e1 = 0.8.
        Dim interval As Double = CDbl(aNewSoil.SoilSettings_SD_Power_Function.sngRateofChangeOfVoidRatio) * CDbl(aNewSoil.SoilSettings_SD_Power_Function.sngInitialDewateringDuration)
        Dim dblOrig_E0 As Double = getInitialVoidRatio(theObjModel, theSoil)
        Dim dblOrig_E1 As Double = dblOrig_E0 - interval
        ' This is the relative change of void ratio, negative when interval is positive: (0.8 -
        ' 1.0) / 1.0 = -0.2. It scales the curve below.
        Dim dblTargetVoidRatio As Double = (dblOrig_E1 - dblOrig_E0) / dblOrig_E0
        Dim iNumPoints As Integer = 50
        Dim sngPrevLimP As Single = CSng(aNewSoil.SoilSettings_SD_Power_Function.Lim_p)
        Dim dblMerge As Double = 500 '[psf] or 24 [kPa]
        ' In other unit systems the 500 psf merge becomes about 23.94 kPa.
        If objSYMENIAFrontEndModelSource.GlobalModelSettings.UnitType <> GeneralDEF.UNIT_TYPE.IMPERIAL Then
            dblMerge = dblMerge / 20.885 'convert from psf to kPa
        End If
        ' incrementStep spaces stresses geometrically from Lim_p toward dblMerge: with Lim_p = 5
        ' and dblMerge = 500 the ratio is 100 and the step is 100^(1/50), about 1.096. The loop
        ' stops one step short and dblMerge is appended, giving 51 points.
        Dim incrementStep As Double = (dblMerge / sngPrevLimP) ^ (1 / iNumPoints)
        Dim listNewStress As New List(Of Double)
        Dim listNewStrain As New List(Of Double)
        For i = 0 To iNumPoints - 1
            ' Stresses are rounded to three decimals, and the curve value is computed from the
            ' rounded stress.
            listNewStress.Add(Math.Round(sngPrevLimP * incrementStep ^ i, 3))
            listNewStrain.Add(aNewSoil.SoilSettings_SD_Power_Function.Ap * listNewStress.Item(i) ^ aNewSoil.SoilSettings_SD_Power_Function.Bp)
        Next
        listNewStress.Add(dblMerge)
        listNewStrain.Add(aNewSoil.SoilSettings_SD_Power_Function.Ap * dblMerge ^ aNewSoil.SoilSettings_SD_Power_Function.Bp)
        Dim listNewVoidRatio As New List(Of Double)
        For i = 0 To listNewStress.Count - 1
            ' utemp is a log-scale weight: 1 at Lim_p, 0 at the dewatering merge stress and 0.5
            ' halfway in log terms. Below the merge stress the curve value is scaled by 1 + utemp
            ' * target, so with target -0.2 it drops 20% at Lim_p, 10% halfway and not at all at
            ' the merge stress; at or above it the curve is kept.
            Dim utemp As Double = Math.Log(aNewSoil.SoilSettings_SD_Power_Function.sngInitialDewateringStressMerge / listNewStress.Item(i)) / Math.Log(aNewSoil.SoilSettings_SD_Power_Function.sngInitialDewateringStressMerge / aNewSoil.SoilSettings_SD_Power_Function.Lim_p)
            If listNewStress.Item(i) < aNewSoil.SoilSettings_SD_Power_Function.sngInitialDewateringStressMerge Then
                listNewVoidRatio.Add(listNewStrain.Item(i) * (1 + utemp * dblTargetVoidRatio))
            Else
                listNewVoidRatio.Add(listNewStrain.Item(i))
            End If
        Next
        '*******************************************************************************
        'Modify comp net normal stress, comp void ratio
        '*******************************************************************************
        If aNewSoil.SoilData.ComtNet_Normal_Stress Is Nothing Then
            ' The lists are created when absent so that the Clear and AddRange below have a
            ' target.
            aNewSoil.SoilData.ComtNet_Normal_Stress = New List(Of Double)
        End If
        If aNewSoil.SoilData.ComtVoid_Ratio Is Nothing Then
            aNewSoil.SoilData.ComtVoid_Ratio = New List(Of Double)
        End If
        ' The existing compression data is replaced outright, so the solver sees only the reshaped
        ' points.
        aNewSoil.SoilData.ComtNet_Normal_Stress.Clear()
        aNewSoil.SoilData.ComtNet_Normal_Stress.AddRange(listNewStress)
        aNewSoil.SoilData.ComtVoid_Ratio.Clear()
        aNewSoil.SoilData.ComtVoid_Ratio.AddRange(listNewVoidRatio)
        ' The solver's returned soil replaces the clone, and the Ap and Bp read below come from
        ' it.
        aNewSoil = SYMENIAUtilities.SYMENIAMaterialSolver.ExecuteMaterialSolver(theObjModel, aNewSoil, SVSFEModels.GeneralDEF.FITTING_ESTIMATION_NAME.POWER_SOIL, True)
        ' The original soil is written too: it now carries e0, which performInitialDewatering
        ' reads as the void ratio before dewatering.
        theSoil.SoilSettings_General.VoidRatio = dblOrig_E0
        aNewSoil.SoilSettings_General.VoidRatio = dblOrig_E1
        ' Lim_p is the stress at which the fitted curve e = Ap * stress ^ Bp reaches e1.
        dblLimBase = aNewSoil.SoilSettings_SD_Power_Function.Ap
        dblLimExponent = aNewSoil.SoilSettings_SD_Power_Function.Bp
        ' Example: Ap = 2, Bp = -0.5 and e1 = 0.8 give (0.8 / 2)^(-2) = 6.25, and 2 * 6.25^(-0.5)
        ' = 0.8.
        aNewSoil.SoilSettings_SD_Power_Function.Lim_p = (dblOrig_E1 / dblLimBase) ^ (1 / dblLimExponent)
        Return aNewSoil
    End Function
    ''' <summary>
    ''' Follows the same steps as the power-function version, but uses the curve from genu_weibull,
    ''' 10 stress intervals (11 points) and the WEIBULL_SOIL fitting; it returns Nothing unless the
    ''' soil is Weibull with dewatering on.
    ''' </summary>
    Private Shared Function performDewateringOnWeibullSoil(ByVal theObjModel As SYMENIA.Model.LanroRenModel, ByVal theSoil As SVSFEModels.Materials.OneSoil) As Materials.OneSoil
        Dim aNewSoil As SVSFEModels.Materials.OneSoil = SYMENIAUtilities.Miscelllaneous.CloneObject(theSoil)
        Dim objSYMENIAFrontEndModelSource As SYMENIAFrontEndModelSource = theObjModel.svFEModelDataSource
        Dim solidModelSettings = objSYMENIAFrontEndModelSource.GlobalModelSettings.SolidModelSettings
        Dim dblLimE0, dblLimDivisor, dblLimFactor, dblLimExponent As Double
        If Not aNewSoil.SoilSettings_SD_WB.blnIncludeInitialDewatering Then
            Return Nothing
        End If
        If aNewSoil.SoilModelType <> Materials.SVSolid.MODEL_THEORY.WEIBULLFUNCTION Then
            Return Nothing
        End If
        Dim interval As Double = CDbl(aNewSoil.SoilSettings_SD_WB.sngRateofChangeOfVoidRatio) * CDbl(aNewSoil.SoilSettings_SD_WB.sngInitialDewateringDuration)
        Dim dblOrig_E0 As Double = getInitialVoidRatio(theObjModel, theSoil)
        Dim dblOrig_E1 As Double = dblOrig_E0 - interval
        Dim dblTargetVoidRatio As Double = (dblOrig_E1 - dblOrig_E0) / dblOrig_E0
        ' With Lim_wb = 5 and dblMerge = 500 the step is 100^(1/10), about 1.585, giving stresses
        ' 5, 7.92, 12.56 and so on, and then 500.
        Dim iNumPoints As Integer = 10
        Dim sngPrevLimWb As Single = CSng(aNewSoil.SoilSettings_SD_WB.Lim_wb)
        Dim dblMerge As Double = 500 '[psf] or 24 [kPa]
        If objSYMENIAFrontEndModelSource.GlobalModelSettings.UnitType <> GeneralDEF.UNIT_TYPE.IMPERIAL Then
            dblMerge = dblMerge / 20.885 'convert from psf to kPa
        End If
        Dim incrementStep As Double = (dblMerge / sngPrevLimWb) ^ (1 / iNumPoints)
        Dim listNewStress As New List(Of Double)
        Dim listNewStrain As New List(Of Double)
        For i = 0 To iNumPoints - 1
            listNewStress.Add(Math.Round(sngPrevLimWb * incrementStep ^ i, 3))
            listNewStrain.Add(SVSFEModels.GeneralCode.genu_weibull(listNewStress.Item(i), aNewSoil.SoilSettings_SD_WB.Awb, aNewSoil.SoilSettings_SD_WB.Bwb, aNewSoil.SoilSettings_SD_WB.Ewb, aNewSoil.SoilSettings_SD_WB.Fwb))
        Next
        listNewStress.Add(dblMerge)
        listNewStrain.Add(SVSFEModels.GeneralCode.genu_weibull(dblMerge, aNewSoil.SoilSettings_SD_WB.Awb, aNewSoil.SoilSettings_SD_WB.Bwb, aNewSoil.SoilSettings_SD_WB.Ewb, aNewSoil.SoilSettings_SD_WB.Fwb))
        Dim listNewVoidRatio As New List(Of Double)
        For i = 0 To listNewStress.Count - 1
            ' This is the same log weight as in the power version, now measured against Lim_wb;
            ' the denominator is nonzero only while Lim_wb differs from the merge stress.
            Dim utemp As Double = Math.Log(aNewSoil.SoilSettings_SD_WB.sngInitialDewateringStressMerge / listNewStress.Item(i)) / Math.Log(aNewSoil.SoilSettings_SD_WB.sngInitialDewateringStressMerge / aNewSoil.SoilSettings_SD_WB.Lim_wb)
            If listNewStress.Item(i) < aNewSoil.SoilSettings_SD_WB.sngInitialDewateringStressMerge Then
                listNewVoidRatio.Add(listNewStrain.Item(i) * (1 + utemp * dblTargetVoidRatio))
            Else
                listNewVoidRatio.Add(listNewStrain.Item(i))
            End If
        Next
        '*******************************************************************************
        'Modify comp net normal stress, comp void ratio
        '*******************************************************************************
        If aNewSoil.SoilData.ComtNet_Normal_Stress Is Nothing Then
            aNewSoil.SoilData.ComtNet_Normal_Stress = New List(Of Double)
        End If
        If aNewSoil.SoilData.ComtVoid_Ratio Is Nothing Then
            aNewSoil.SoilData.ComtVoid_Ratio = New List(Of Double)
        End If
        aNewSoil.SoilData.ComtNet_Normal_Stress.Clear()
        aNewSoil.SoilData.ComtNet_Normal_Stress.AddRange(listNewStress)
        aNewSoil.SoilData.ComtVoid_Ratio.Clear()
        aNewSoil.SoilData.ComtVoid_Ratio.AddRange(listNewVoidRatio)
        ' The solver's returned soil replaces the clone, and the Awb, Bwb, Ewb and Fwb read below
        ' come from it.
        aNewSoil = SYMENIAUtilities.SYMENIAMaterialSolver.ExecuteMaterialSolver(theObjModel, aNewSoil, SVSFEModels.GeneralDEF.FITTING_ESTIMATION_NAME.WEIBULL_SOIL, True)
        ' As in the power version, the original soil is given e0 for the elevation pass.
        theSoil.SoilSettings_General.VoidRatio = dblOrig_E0
        aNewSoil.SoilSettings_General.VoidRatio = dblOrig_E1
        ' Lim_wb is the stress at which the fitted curve e = Awb - Bwb * exp(-Ewb * stress ^ Fwb)
        ' reaches e1.
        dblLimE0 = aNewSoil.SoilSettings_SD_WB.Awb
        dblLimDivisor = aNewSoil.SoilSettings_SD_WB.Bwb
        dblLimFactor = aNewSoil.SoilSettings_SD_WB.Ewb
        dblLimExponent = aNewSoil.SoilSettings_SD_WB.Fwb
        ' Example: Awb = 1.2, Bwb = 0.5, Ewb = 0.1, Fwb = 1 and e1 = 0.9 give (1.2 - 0.9) / 0.5 =
        ' 0.6 and -ln 0.6 / 0.1, about 5.11; then 1.2 - 0.5 * exp(-0.511) = 0.9.
        aNewSoil.SoilSettings_SD_WB.Lim_wb = (-Math.Log((dblLimE0 - dblOrig_E1) / dblLimDivisor) / dblLimFactor) ^ (1 / dblLimExponent)
        Return aNewSoil
    End Function


#End Region

End Class
End Namespace
