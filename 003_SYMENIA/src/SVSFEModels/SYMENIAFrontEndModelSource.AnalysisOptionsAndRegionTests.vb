Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.GlobalSettings
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities

Namespace SVSFEModels
Partial Public Class SYMENIAFrontEndModelSource
    Inherits SYMENIADataSource

    '*****************************
    ' Model Process Details
    '*****************************

    '''<summary>
    ''' From the UserInterface of SYMENIA Geo Studio
    ''' <para>Each SYMENIA process that is "Active" should be added to this list s.t. the Model Source
    ''' file can determine which models should be saved and which SYMENIA outputs should be processed</para>
    ''' <para>This field is not necessarily include in the fePlus file.  If the field is missing, then it is assumed
    ''' that SVSolid (SVSOLID_GEOSTUDIO) and if it has water it also includes SVFlux (SVFLUX_GEOSTUDIO and SVFLUX_PLANT)</para>
    ''' </summary>
    ''' <remarks>Not sure if PLANT and GEOSTUDIO are used in the XML</remarks>
    ' <XmlArray("ModelProcessDetails_List"), XmlArrayItem(GetType(GlobalSettings.SYMENIA_SOFTWARE), ElementName:="ModelProcessDetailsList")>
    ' Public ModelProcessDetailsList As ArrayList

#Region "Surfaces and Points"

#End Region

#Region "Materials"

    ''' <summary>
    ''' List of materials
    ''' </summary>
    ' <XmlArray("Soils"), XmlArrayItem("Soil", GetType(SYMENIA.SVSFEModels.Materials.OneSoil))> 
    ' Public SoilInfoList As List(Of SYMENIA.SVSFEModels.Materials.OneSoil)

    ''' <summary>
    ''' List of materials definitions by Fehm reference for aqueous and rock materials
    ''' </summary>
    ' <XmlArray("SVChemFehmComp"), XmlArrayItem("SVChemFehmComp", GetType(SYMENIA.SVSFEModels.Materials.SVChem.SOIL_SVCHEM_FEHMCOMP))>
    ' Public SVChemFehmCompList As ArrayList

#End Region

#Region "Output Settings"

    Public Function HasSaturatedConsolidation() As Boolean
        ' This assumes GlobalModelSettings and SolidModelSettings are set. There is no Nothing
        ' check here, unlike HasLargeStrain and HasSSR.
        Return Me.HasSVSolid AndAlso Me.HasSVFlux AndAlso
               GlobalModelSettings.SolidModelSettings.ConsolidationSaturationLevelFormulation = SVSOLID.SolidModelSettings.CONSOLIDATION_SATURATIONLEVEL_FORMULATION.SATURATED
    End Function

    Public Function HasUnsaturatedConsolidation() As Boolean
        Return Me.HasSVSolid AndAlso Me.HasSVFlux AndAlso
                GlobalModelSettings.SolidModelSettings.ConsolidationSaturationLevelFormulation = SVSOLID.SolidModelSettings.CONSOLIDATION_SATURATIONLEVEL_FORMULATION.UNSATURATED
    End Function

    Public Function HasSSR() As Boolean
        ' The solver is compared first. The Nothing checks then guard each settings level before
        ' blnCalculateSSR is read.
        Return CurrentSolver() = SOLVER.GP AndAlso (Not GlobalModelSettings Is Nothing) AndAlso
        (Not GlobalModelSettings.SolidModelSettings Is Nothing) AndAlso GlobalModelSettings.SolidModelSettings.blnCalculateSSR
    End Function
#End Region

    Public Function HasLSCThawStrain() As Boolean
        ' This reads SolidModelSettings without a Nothing check, so settings must be loaded before
        ' calling.
        Return HasSVSolid AndAlso HasSVFlux AndAlso Me.GlobalModelSettings.SolidModelSettings.LargeStrain AndAlso Me.GlobalModelSettings.SolidModelSettings.IncludeThawStrain
    End Function

    Public Function Has1DGeneralConsolidationLargeStrain() As Boolean
        Return Me.SystemType = SYSTEM_TYPE.ONE_DIMENSION_V AndAlso HasGeneralConsolidation() AndAlso Me.GlobalModelSettings.SolidModelSettings.LargeStrain
    End Function

    Public Function HasLargeStrainConsolidation() As Boolean
        Return HasGeneralConsolidation() AndAlso
               Me.GlobalModelSettings.SolidModelSettings.LargeStrain
    End Function

    Public Function HasSaturatedLargeStrainConsolidation() As Boolean
        Return HasLargeStrainConsolidation() AndAlso
               Me.GlobalModelSettings.SolidModelSettings.ConsolidationSaturationLevelFormulation = SVSOLID.SolidModelSettings.CONSOLIDATION_SATURATIONLEVEL_FORMULATION.SATURATED
    End Function

    Public Function HasPseudo3DConsolidationAnalysis() As Boolean
        Return HasLargeStrainConsolidation() AndAlso
               Me.GlobalModelSettings.SolidModelSettings.Pseudo3DAnalysis
    End Function

    ''' <summary>
    ''' SolidModelSettings is checked for Nothing, so this is safe to call before solid settings
    ''' exist, unlike HasLargeStrainConsolidation.
    ''' </summary>
    Public Function HasLargeStrain() As Boolean
        Return Me.HasSVSolid AndAlso
               (Not IsNothing(Me.GlobalModelSettings.SolidModelSettings)) AndAlso
               Me.GlobalModelSettings.SolidModelSettings.LargeStrain
    End Function

    Public Function HasRebound() As Boolean
        ' Rebound is only considered for ONE_DIMENSION_V models, whatever IncludeRebound says.
        Return Me.HasSVSolid AndAlso
            Me.SystemType = SYSTEM_TYPE.ONE_DIMENSION_V AndAlso
            Me.GlobalModelSettings.SolidModelSettings.IncludeRebound
    End Function

    Public Function HasTotalStressAnalysis() As Boolean
        Return Me.HasSVSolid AndAlso
               (Not IsNothing(Me.GlobalModelSettings.SolidModelSettings)) AndAlso
               Me.GlobalModelSettings.SolidModelSettings.StressAnalysisType = SVSOLID.SolidModelSettings.STRESS_ANALYSIS_TYPE.TOTAL
    End Function

    ''' <summary>
    ''' Okay, so the problem with SYMENIA 2015 was that we hard coded for the user interface.  So we are correctly running consolidation
    ''' models when the soil model was one of the classic models and it was a consolidation and total stress analysis.  The SYMENIA 2015
    ''' code caused us to ignore Skempton parameters that were set if the soil model was not set to a classic model (p.e., hydraulic 
    ''' conductivity or van genuchten).  So in SYMENIA 2016 we need to sort of flip what we are doing and instead should rely on the 
    ''' actual presense of the data and not restrict the dataflow based on what the UI has allowed for.  If there are any files that
    ''' used to not work because of the SYMENIA 2015 UI, then we will have to make some sort of adjust depending on the model version
    ''' t provides that data.
    ''' See ticket #41.
    ''' 2016 02 01
    ''' </summary>
    ''' <returns></returns>
    Public Function HasSkemptonParameters() As Boolean
        ' HasTotalStressAnalysis is tested first because it checks SolidModelSettings for Nothing
        ' before PorePressureEquation is read. A missing or empty soil list returns False.
        If (Me.HasTotalStressAnalysis()) AndAlso
           (Me.GlobalModelSettings.SolidModelSettings.PorePressureEquation = SVSOLID.SolidModelSettings.PORE_PRESSURE_EQUATION.CLASSICSKEMPTON) AndAlso
           (Not IsNothing(Me.SoilInfoList)) AndAlso Me.SoilInfoList.Count > 0 Then
            Dim aOneSoil As SYMENIA.SVSFEModels.Materials.OneSoil = Nothing

            For soilIndex As Integer = 0 To SoilInfoList.Count - 1
                aOneSoil = SoilInfoList(soilIndex)
                ' Only soils applied somewhere in the model count, so a Skempton set on an unused
                ' soil has no effect.
                If (aOneSoil.Get_MaterialAppliedCount(Me) > 0) AndAlso (aOneSoil.SoilSettings_SVSolid.IsSkemptonParameterSet()) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Public Function HasReadHPFromInitWater() As Boolean
        ' HasSkemptonParameters can only be True when HasSVSolid is, so this branch is entered
        ' exactly when HasSVSolid is True. Centrifuge and unsaturated consolidation models never
        ' read pressure head from the initial water.
        If HasSkemptonParameters() OrElse HasSVSolid() Then
            If HasCentrifugeAnalysis() Then
                Return False
            ElseIf HasUnsaturatedConsolidation() Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    Public Function HasCalculateHPFromInitHPandUE() As Boolean
        Return HasSkemptonParameters()
    End Function

    Public Function HasReadHPFromStaticWater() As Boolean
        ' This has the same conditions as HasCalculateHPFromStaticHPandUE. It returns False
        ' whenever deformed static water levels are selected, so it never agrees with
        ' HasReadHPFromDeformedStaticPZ on True.
        If HasSaturatedConsolidation() Then
            If SYMENIAInitialConditions.Has_ICTypeBeenSelected(Me, SYMENIAInitialConditions.IC_VARIABLE_TYPE.Static_Water, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DEFORMEDSTATICWATERLEVELS) Then
                Return False
            ElseIf SYMENIAInitialConditions.Has_ICTypeBeenSelected(Me, SYMENIAInitialConditions.IC_VARIABLE_TYPE.Static_Water, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.GSDEFORMEDSTATICWATERLEVEL) Then
                Return False
            ElseIf HasCentrifugeAnalysis() Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    Public Function HasReadHPFromDeformedStaticPZ() As Boolean
        ' Deformed static piezometric input is used only for saturated consolidation in
        ' TWO_DIMMENSION models; other system types fall back to False.
        If HasSaturatedConsolidation() AndAlso Me.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso SYMENIAInitialConditions.Has_ICTypeBeenSelected(Me, SYMENIAInitialConditions.IC_VARIABLE_TYPE.Static_Water, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DEFORMEDSTATICWATERLEVELS) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function HasCalculateHPFromStaticHPandUE() As Boolean
        If HasSaturatedConsolidation() Then
            If SYMENIAInitialConditions.Has_ICTypeBeenSelected(Me, SYMENIAInitialConditions.IC_VARIABLE_TYPE.Static_Water, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DEFORMEDSTATICWATERLEVELS) Then
                Return False
            ElseIf SYMENIAInitialConditions.Has_ICTypeBeenSelected(Me, SYMENIAInitialConditions.IC_VARIABLE_TYPE.Static_Water, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.GSDEFORMEDSTATICWATERLEVEL) Then
                Return False
            ElseIf HasCentrifugeAnalysis() Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    Public Function HasCalculateHPFromDeformedStaticHPandUE() As Boolean
        If HasSaturatedConsolidation() AndAlso Me.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso SYMENIAInitialConditions.Has_ICTypeBeenSelected(Me, SYMENIAInitialConditions.IC_VARIABLE_TYPE.Static_Water, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DEFORMEDSTATICWATERLEVELS) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function AllowCentrifugeAnalysis() As Boolean
        ' Centrifuge analysis is possible only for saturated, large-strain, ONE_DIMENSION_V
        ' models. HasCentrifugeAnalysis further requires the user flag.
        Return HasSaturatedConsolidation() AndAlso Me.GlobalModelSettings.SolidModelSettings.LargeStrain AndAlso Me.SystemType = SYSTEM_TYPE.ONE_DIMENSION_V
    End Function

    Public Function HasCentrifugeAnalysis() As Boolean
        Return AllowCentrifugeAnalysis() AndAlso Me.GlobalModelSettings.ModelSettings.CentrifugeAnalysis
    End Function

    Public Function HasCentrifugeAnalysisNonConstant() As Boolean
        ' An Alpha_Centrifuge of zero or below counts as the constant case.
        Return HasCentrifugeAnalysis() AndAlso Me.GlobalModelSettings.ModelSettings.Alpha_Centrifuge > 0
    End Function

    Public Function HasConcentrationDensityDependant() As Boolean
        ' PLAN_2D models never use concentration-dependent density, even with dispersion and
        ' density dependence turned on.
        Return Me.HasChemFlux AndAlso Me.SystemType <> SYSTEM_TYPE.PLAN_2D AndAlso Me.HasSVChemAqueousSolute AndAlso Me.GlobalModelSettings.ChemModelSettings.Dispersion AndAlso Me.GlobalModelSettings.ChemModelSettings.DensityDependent
    End Function

    Public Function HasThermalDensityDependant() As Boolean
        Return Me.HasSVFlux AndAlso Me.HasSVHeat AndAlso
                Me.GlobalModelSettings.HeatModelSettings.IncludeConvection AndAlso Me.GlobalModelSettings.FluxModelSettings.ApplyDensityDependentFlow
    End Function


    ''' <summary>
    ''' Is this model one-dimensional (i.e., either its 1D-Horizontal or 1-Vertical)
    ''' </summary>
    Public Function IsOneDimension() As Boolean
        Return (Me.SystemType = SYSTEM_TYPE.ONE_DIMENSION_H) OrElse (Me.SystemType = SYSTEM_TYPE.ONE_DIMENSION_V)
    End Function

    Public Function IsSVFluxOneDimension() As Boolean
        ' This looks at the running software from GlobalSettings.SoftwareID, not at
        ' ModelProcessDetailsList.
        If ((Me.SystemType = SYSTEM_TYPE.ONE_DIMENSION_H) OrElse (Me.SystemType = SYSTEM_TYPE.ONE_DIMENSION_V)) AndAlso (GlobalSettings.SoftwareID = SYMENIA_SOFTWARE.SVFLUX) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function GetCenter1D() As Double
        Dim modelExtent As BoundingBox3d = Me.GetModelExtents()
        If (Not GlobalModelSettings Is Nothing) AndAlso (Not GlobalModelSettings.ModelSettings Is Nothing) Then
            If Me.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                ' Center1DP is a fraction of the model extent along the 1D axis. For example, MinX
                ' 10, MaxX 30 and Center1DP 0.5 give 20. Missing settings or a non-1D system fall
                ' back to the Y midpoint, even for ONE_DIMENSION_H.
                Return (Me.GlobalModelSettings.ModelSettings.Center1DP * (modelExtent.MaxX - modelExtent.MinX)) + modelExtent.MinX
            ElseIf Me.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return (Me.GlobalModelSettings.ModelSettings.Center1DP * (modelExtent.MaxY - modelExtent.MinY)) + modelExtent.MinY
            Else
                Return modelExtent.MidpointY
            End If
        End If
        Return modelExtent.MidpointY
    End Function

    Public Function GetWidth1D() As Double
        Dim modelExtent As BoundingBox3d = Me.GetModelExtents()
        If (Not GlobalModelSettings Is Nothing) AndAlso (Not GlobalModelSettings.ModelSettings Is Nothing) Then
            If Me.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                ' Width1DP is a fraction of the extent. For example, 0.25 over a 20-unit span
                ' gives 5. The fallbacks use 0.2 of the Y extent for every system type.
                Return Me.GlobalModelSettings.ModelSettings.Width1DP * (modelExtent.MaxX - modelExtent.MinX)
            ElseIf Me.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return Me.GlobalModelSettings.ModelSettings.Width1DP * (modelExtent.MaxY - modelExtent.MinY)
            Else
                Return 0.2 * (modelExtent.MaxY - modelExtent.MinY)
            End If
        End If
        Return 0.2 * (modelExtent.MaxY - modelExtent.MinY)
    End Function

    ''' <summary>
    ''' Includes the boundary of the region
    ''' </summary>
    Public Function PointInsideRegions(ByVal x As Double, ByVal y As Double) As Boolean
        ' Any region including the point on its boundary is enough, so the search order does not
        ' matter here.
        Dim regionCollection As SYMENIA.SYMENIAEntities.EntityCollection = Me.GetEntityNonSync(Of GroupingEntity)(ORIGINAL_REGIONS_COLLECTION_KEY).Collection

        For Each oneEntity As GeometryNode In regionCollection
            If oneEntity.PointsCurrent.PointInsideCheckBoundary(x, y) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Added 2012 04 04
    ''' Includes the boundary of the region
    ''' Goes backwards so that inner regions take precedence over outer regions
    ''' </summary>
    Public Function PointInsideRegion(ByVal x As Double, ByVal y As Double) As Integer
        Dim regionCollection As SYMENIA.SYMENIAEntities.EntityCollection = Me.GetEntityNonSync(Of GroupingEntity)(ORIGINAL_REGIONS_COLLECTION_KEY).Collection

        ' The loop runs from last to first so that later, inner regions win. For example, a point
        ' inside both region 0 and region 2 returns 3. The result is 1-based, or -1 when no region
        ' holds the point.
        For regionIndex As Integer = regionCollection.Count - 1 To 0 Step -1
            If DirectCast(regionCollection(regionIndex), GeometryNode).PointsCurrent.PointInsideCheckBoundary(x, y) Then
                Return regionIndex + 1
            End If
        Next

        ' Value to indicate that the point is not inside any region
        Return -1
    End Function

    ''' <summary>
    ''' Added 2014 04 03
    ''' Excludes the boundary of the region
    ''' Goes backwards so that inner regions take precedence over outer regions
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <returns></returns>
    Public Function PointInsideRegionExcludeBoundary(ByVal x As Double, ByVal y As Double) As Integer
        Dim regionCollection = Me.GetEntityNonSync(Of GroupingEntity)(ORIGINAL_REGIONS_COLLECTION_KEY).Collection

        ' Boundary points are not inside here, so a point on a shared edge can return -1 even
        ' though PointInsideRegion finds a region.
        For regionIndex As Integer = regionCollection.Count - 1 To 0 Step -1
            If DirectCast(regionCollection(regionIndex), GeometryNode).PointsCurrent.PointInside(x, y) Then
                Return regionIndex + 1  'the +1 is to adjust for the difference between 0-based indexing in VB and the 1-based indexing in many other parts of the progam
            End If
        Next

        ' Not in any region
        Return -1
    End Function


    ''' <summary>
    ''' Added 2013 02 12
    ''' Includes the boundary of the region
    ''' </summary>
    Public Function PointInsideRegion(ByVal x As Double, ByVal y As Double, ByVal regionIndex As Integer) As Boolean
        Dim regionCollection As SYMENIA.SYMENIAEntities.EntityCollection = Me.GetEntityNonSync(Of GroupingEntity)(ORIGINAL_REGIONS_COLLECTION_KEY).Collection

        ' regionIndex here is 0-based, unlike the 1-based values the other PointInsideRegion
        ' overloads return. Passing one of those results straight in tests the next region, and it
        ' fails on the last one.
        If DirectCast(regionCollection(regionIndex), GeometryNode).PointsCurrent.PointInsideCheckBoundary(x, y) Then
            Return True
        End If

        Return False
    End Function


    ''' <summary>
    ''' Does NOT explicitly check the boundary.  Instead, it relies on PointInsidePolygonIncludeBoundary_DoNotCheckBoundaryExplictly
    ''' </summary>
    Public Function PointInsideRegion_DoNotExplicitlyCheckBoundary(ByVal x As Double, ByVal y As Double, ByVal regionIndex As Integer) As Boolean
        Dim thisRegion As GeometryNode = CType(Me.OriginalRegionEntities(regionIndex), GeometryNode)
        ' The bounding-box test is a cheap filter; the polygon test runs only for points inside
        ' the box. This uses OriginalRegionEntities rather than the grouping-entity collection
        ' used above, and regionIndex is 0-based.
        If thisRegion.BoundingBox.IsPointInBox(x, y) Then
            If thisRegion.PointsCurrent.PointInsidePolygonIncludeBoundary_DoNotCheckBoundaryExplicitly(x, y) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Does NOT explicitly check the boundary.  Instead, it relies on PointInsidePolygonIncludeBoundary_DoNotCheckBoundaryExplictly.
    ''' Moves backwards so that inner regions take precedence over outer regions.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function PointInsideRegion_DoNotExplicitlyCheckBoundary(ByVal x As Double, ByVal y As Double) As Integer
        For regionIndex As Integer = Me.OriginalRegionEntities.Count - 1 To 0 Step -1
            Dim thisRegion As GeometryNode = CType(Me.OriginalRegionEntities(regionIndex), GeometryNode)
            If thisRegion.BoundingBox.IsPointInBox(x, y) Then
                If thisRegion.PointsCurrent.PointInsidePolygonIncludeBoundary_DoNotCheckBoundaryExplicitly(x, y) Then
                    Return regionIndex + 1  'the +1 is to adjust for the difference between 0-based indexing in VB and the 1-based indexing in many other parts of the progam
                End If
            End If
        Next

        ' Not in any region
        Return -1
    End Function


    ''' <summary>
    ''' Determines if the given point is on the boundary of ANY region and if so, returns the region index (1-based index)
    ''' </summary>
    ''' <returns>Returns -1 if the given point is not on a region boundary.  Otherwise, it returns the FIRST region (moving backwards) whose boundary includes the given point</returns>
    ''' <remarks></remarks>
    Public Function PointOnRegionBoundary(ByVal x As Double, ByVal y As Double) As Integer
        For regionIndex As Integer = Me.OriginalRegionEntities.Count - 1 To 0 Step -1
            Dim thisRegion As GeometryNode = CType(Me.OriginalRegionEntities(regionIndex), GeometryNode)
            If thisRegion.BoundingBox.IsPointInBox(x, y) Then
                ' This overload always uses 0.0005 as the tolerance; use the overload below to
                ' choose another.
                If thisRegion.PointsCurrent.PointOnPolygonBoundary(x, y, 0.0005) Then
                    Return regionIndex + 1  'the +1 is to adjust for the difference between 0-based indexing in VB and the 1-based indexing in many other parts of the progam
                End If
            End If
        Next

        ' Not on any region boundary
        Return -1
    End Function

    ''' <summary>
    ''' Determines if the given point is on the boundary of ANY region and if so, returns the region index (1-based index)
    ''' </summary>
    ''' <returns>Returns -1 if the given point is not on a region boundary.  Otherwise, it returns the FIRST region (moving backwards) whose boundary includes the given point</returns>
    ''' <remarks></remarks>
    Public Function PointOnRegionBoundary(ByVal x As Double, ByVal y As Double, ByVal tolerance As Double) As Integer
        For regionIndex As Integer = Me.OriginalRegionEntities.Count - 1 To 0 Step -1
            Dim thisRegion As GeometryNode = CType(Me.OriginalRegionEntities(regionIndex), GeometryNode)
            If thisRegion.BoundingBox.IsPointInBox(x, y) Then
                If thisRegion.PointsCurrent.PointOnPolygonBoundary(x, y, tolerance) Then
                    Return regionIndex + 1  'the +1 is to adjust for the difference between 0-based indexing in VB and the 1-based indexing in many other parts of the progam
                End If
            End If
        Next

        ' Not on any region boundary
        Return -1
    End Function

    ''' <summary>
    ''' Adds a flux section to the output settings
    ''' </summary>
    ''' <param name="aOneFluxSection"></param>
    Public Sub AddOneFluxSection(ByRef aOneFluxSection As OneFluxSection)
        ' There is no duplicate check, so adding the same section twice gives two entries.
        ' OutputSettings and its FluxSectionList must already exist.
        OutputSettings.FluxSectionList.Add(aOneFluxSection)
    End Sub

    Public Function HasLinearElasticMaterialsOnly() As Boolean

        Dim aSoil As SYMENIA.SVSFEModels.Materials.OneSoil
        ' Nothing entries are skipped, and an empty material list returns True.
        Dim mats As IList(Of SYMENIA.SVSFEModels.Materials.OneSoil) = GetModelAppliedMaterials()
        For idx As Integer = 0 To mats.Count - 1
            aSoil = mats(idx)
            If aSoil IsNot Nothing AndAlso aSoil.SoilModelType <> SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.LINEAR_ELASTIC Then
                Return False
            End If
        Next idx

        Return True
    End Function

    ''' <summary>
    ''' Returns TRUE if the current SVFlux model has at least one instace of the given material type
    ''' </summary>
    Public Function HasSVFluxMaterialType(ByVal theType As SYMENIA.SVSFEModels.Materials.SVFlux.SEEP_MATERIAL_TYPE) As Boolean
        Dim aSoil As SYMENIA.SVSFEModels.Materials.OneSoil = Nothing
        Dim regionInfo As SYMENIA.SVSFEModels.OneRegion
        ' Outside 3D, layerCount stays 2, so the layer loop runs once and uses RegionSoilIndex. In
        ' 3D, N surfaces bound N-1 layers; for example, 4 surfaces give layerIndex 0 to 2. With
        ' fewer than 2 surfaces the inner loop does not run and the result is False.
        Dim layerCount As Integer = 2   'Most materials are applied to two layers, so this is the default.  Only if we have a 3D model will the count be different.

        'Is the model properly dimensioned to read layers?
        If Not Me.HasSVFlux Then
            Return False
        End If

        'Get the layer-count (generally 2)
        If Me.SystemType = SYSTEM_TYPE.THREE_DIMMENSION Then
            ' SurfaceInfoList must be set for 3D models.
            layerCount = Me.SurfaceInfoList.Count
        End If

        'Loop through all regions
        For regionIndex As Integer = 0 To Me.RegionInfoList.Count - 1
            regionInfo = DirectCast(Me.RegionInfoList(regionIndex), OneRegion)

            'Loop through through each layer
            For layerIndex As Integer = 0 To layerCount - 2
                If Me.SystemType = SYSTEM_TYPE.THREE_DIMMENSION Then
                    ' A region with fewer layer soil indices than layers skips the lookup for the
                    ' missing layers instead of indexing past the end.
                    If regionInfo.RegionLayerSoilIndex.Count > layerIndex Then
                        aSoil = Me.SoilByKey(regionInfo.RegionLayerSoilIndex(layerIndex))
                    End If
                Else
                    aSoil = Me.SoilByKey(regionInfo.RegionSoilIndex)
                End If

                If Not aSoil Is Nothing Then
                    If aSoil.SoilSettings_SVFlux.MaterialType = theType Then
                        Return True
                    End If
                End If
            Next
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns True if at least one applied material is defined with an ALM strength type
    ''' </summary>
    Public Function HasEvneRaALMMaterialApplied(Optional ByRef foundMaterialType As SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX = SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb) As Boolean
        Dim theSoilModel As SYMENIA.SVSFEModels.Materials.OneSoil

        If Not HasEvneRa() Then
            Return False
        End If

        For i As Integer = 0 To Me.SoilInfoList.Count - 1
            theSoilModel = Me.SoilInfoList(i)
            ' The first applied ALM soil in list order wins. foundMaterialType is written only
            ' when True is returned; otherwise the caller's value is left as it was.
            If SYMENIA.SVSFEModels.EvneRa.Common.Constant.IsAlm(theSoilModel.MaterialStrengthIndex) Then
                If theSoilModel.Get_MaterialAppliedCount(Me) > 0 Then
                    foundMaterialType = theSoilModel.MaterialStrengthIndex
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    Public Function IsActiveTopSurfaceDisplayModeContouringWater() As Boolean
        Return IsTopSurfaceDisplayModeContouringWater(Me.ActiveTopSurfaceDisplayMode)
    End Function

    Public Shared Function IsTopSurfaceDisplayModeContouringWater(topSurfaceDisplayMode As TopSurfaceDisplayModes) As Boolean
        Select Case topSurfaceDisplayMode
            Case TopSurfaceDisplayModes.ElevationWaterDepth, TopSurfaceDisplayModes.FluxSectionAtZeroDepth, TopSurfaceDisplayModes.PiezometricHeadAboveTopSurface, TopSurfaceDisplayModes.WaterDepth, TopSurfaceDisplayModes.WaterPressureAtZeroDepth, TopSurfaceDisplayModes.WaterVelocityAndContour
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Function IsMaterialPropertyVerificationValid() As Boolean
        Return IsMaterialPropertyVerificationValid(Me.ModelProcessDetailsList)
    End Function

    ''' <summary>
    ''' EVNERA is ignored. With two or more other processes, the model is valid only if both SVFLUX
    ''' and SVSOLID are present. With zero or one, it is valid only if that one is SVFLUX or SVHEAT.
    ''' For example, {SVFLUX, EVNERA} gives True, {SVSOLID} gives False, and {SVFLUX, SVHEAT} gives
    ''' False. Duplicates count toward the total, so {SVFLUX, SVFLUX} gives False. A Nothing list
    ''' throws.
    ''' </summary>
    Public Shared Function IsMaterialPropertyVerificationValid(modelProcessDetailsList As ArrayList) As Boolean
        Dim activeModels As New ArrayList
        Dim symeniaSoftware As SYMENIA_SOFTWARE = SYMENIA_SOFTWARE.NULL
        For modelProcessIndex As Integer = 0 To modelProcessDetailsList.Count - 1
            symeniaSoftware = CType(modelProcessDetailsList(modelProcessIndex), SYMENIA_SOFTWARE)
            If symeniaSoftware <> SYMENIA_SOFTWARE.EVNERA Then       'Disregard the EVNERA process
                activeModels.Add(symeniaSoftware)
            End If
        Next

        If activeModels.Count > 1 Then
            If activeModels.Contains(SYMENIA_SOFTWARE.SVFLUX) AndAlso activeModels.Contains(SYMENIA_SOFTWARE.SVSOLID) Then
                Return True
            End If
        Else
            If activeModels.Contains(SYMENIA_SOFTWARE.SVFLUX) OrElse activeModels.Contains(SYMENIA_SOFTWARE.SVHEAT) Then
                Return True
            End If
        End If

        Return False
    End Function

    Public Function UseUnitWeightForSVSOLID() As Boolean
        ' The unit weight is used for every non-consolidation model. For consolidation, it is used
        ' only when K0 loading is the selected stress initial condition.
        If Me.HasGeneralConsolidation Then
            If SYMENIAInitialConditions.Has_ICTypeBeenSelected(Me, SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVSolid_Stress, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.K0_LOADING) Then
                Return True
            End If
        Else
            Return True
        End If
        Return False
    End Function


    Public Function GetUnitType() As GeneralDEF.UNIT_TYPE
        Return Me.GlobalModelSettings.UnitType
    End Function

    Public Function GetTimeUnit() As String
        Return Me.GlobalModelSettings.UnitS.time
    End Function

    Public Function GetVerticalDeformationVar() As String
        ' PLAN_2D and ONE_DIMENSION_H have no vertical deformation variable and get an empty
        ' string.
        If (Me.SystemType = SYSTEM_TYPE.ONE_DIMENSION_V Or Me.SystemType = SYSTEM_TYPE.TWO_DIMMENSION) Then
            Return "v"
        ElseIf (Me.SystemType = SYSTEM_TYPE.AXISMMETRIC Or Me.SystemType = SYSTEM_TYPE.THREE_DIMMENSION) Then
            Return "w"
        Else
            Return ""
        End If

    End Function


    Public Function GetVerticalCoordVar() As String
        If (Me.SystemType = SYSTEM_TYPE.ONE_DIMENSION_V Or Me.SystemType = SYSTEM_TYPE.TWO_DIMMENSION) Then
            Return "y"
        ElseIf (Me.SystemType = SYSTEM_TYPE.AXISMMETRIC Or Me.SystemType = SYSTEM_TYPE.THREE_DIMMENSION) Then
            Return "z"
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' AXISMMETRIC, PLAN_2D and the horizontal 1D models get an empty string.
    ''' </summary>
    Public Function GetVerificationEffStressVar() As String
        If (Me.SystemType = SYSTEM_TYPE.ONE_DIMENSION_V) Then
            Return "syeff"
        ElseIf (Me.SystemType = SYSTEM_TYPE.THREE_DIMMENSION) Then
            Return "pukeff"
        ElseIf (Me.SystemType = SYSTEM_TYPE.TWO_DIMMENSION) Then
            Return "saveeff"
        Else
            Return ""
        End If

    End Function

    Public Function GetVerticalVariableName() As String
        Dim vertVar As String = ""
        Select Case Me.SystemType
            Case SYSTEM_TYPE.PLAN_2D, SYSTEM_TYPE.ONE_DIMENSION_H
                vertVar = ""
            Case SYSTEM_TYPE.AXISMMETRIC, SYSTEM_TYPE.THREE_DIMMENSION
                vertVar = "z"
                ' The scale is written as a divisor of the variable name, for example "z/Z_Scale".
                If Me.GlobalModelSettings.ModelSettings.is_z_scaling Then
                    vertVar += "/Z_Scale"
                End If
            Case Else
                ' The default branch covers ONE_DIMENSION_V and TWO_DIMMENSION and gives "y" or
                ' "y/Y_Scale".
                vertVar = "y"
                If Me.GlobalModelSettings.ModelSettings.is_y_scaling Then
                    vertVar += "/Y_Scale"
                End If
        End Select
        Return vertVar
    End Function

    Public Function GetHorizontalVariableName() As String
        Dim horzVar As String = ""
        Select Case Me.SystemType
            Case SYSTEM_TYPE.ONE_DIMENSION_V, SYSTEM_TYPE.THREE_DIMMENSION
                horzVar = ""
            Case SYSTEM_TYPE.AXISMMETRIC
                ' The radial variable never carries a scale, which matches ApplyHorzScaleMULT
                ' leaving AXISMMETRIC values unscaled.
                horzVar = "r"
            Case Else
                horzVar = "x"
                If Me.GlobalModelSettings.ModelSettings.is_x_scaling Then
                    horzVar += "/X_Scale"
                End If
        End Select
        Return horzVar
    End Function

    ''' <summary>
    ''' Horizontal scaling wins whenever is_x_scaling is set, so vertical scaling is never applied
    ''' here in that case. In a ONE_DIMENSION_V model with both flags set, the value comes back
    ''' unchanged, because ApplyHorzScaleMULT only scales ONE_DIMENSION_H and TWO_DIMMENSION.
    ''' </summary>
    Public Function ApplyScaleMULT(ByVal strValue As String) As String
        If Me.GlobalModelSettings.ModelSettings.is_x_scaling Then
            Return ApplyHorzScaleMULT(strValue)
        Else
            Return ApplyVertScaleMULT(strValue)
        End If
    End Function

    Public Function ApplyVertScaleMULT(ByVal strValue As String) As String
        If Me.GlobalModelSettings.ModelSettings.is_y_scaling AndAlso (Me.SystemType = SYSTEM_TYPE.ONE_DIMENSION_V OrElse Me.SystemType = SYSTEM_TYPE.TWO_DIMMENSION) Then
            ' The value is wrapped in parentheses so a whole expression is scaled. For example,
            ' "a+b" becomes "(a+b)*Y_Scale", not "a+b*Y_Scale".
            Return "(" + strValue + ")*Y_Scale"
        ElseIf Me.GlobalModelSettings.ModelSettings.is_z_scaling AndAlso (Me.SystemType = SYSTEM_TYPE.AXISMMETRIC OrElse Me.SystemType = SYSTEM_TYPE.THREE_DIMMENSION) Then
            Return "(" + strValue + ")*Z_Scale"
        Else
            Return strValue
        End If
    End Function

    Public Function ApplyHorzScaleMULT(ByVal strValue As String) As String
        If Me.GlobalModelSettings.ModelSettings.is_x_scaling AndAlso (Me.SystemType = SYSTEM_TYPE.ONE_DIMENSION_H OrElse Me.SystemType = SYSTEM_TYPE.TWO_DIMMENSION) Then
            Return "(" + strValue + ")*X_Scale"
        Else
            Return strValue
        End If
    End Function

    ''' <summary>
    ''' Same choice as ApplyScaleMULT: with is_x_scaling set, only the horizontal divisor can be
    ''' applied.
    ''' </summary>
    Public Function ApplyScaleDIV(ByVal strValue As String) As String
        If Me.GlobalModelSettings.ModelSettings.is_x_scaling Then
            Return ApplyHorzScaleDIV(strValue)
        Else
            Return ApplyVertScaleDIV(strValue)
        End If
    End Function

    Public Function ApplyVertScaleDIV(ByVal strValue As String) As String
        If Me.GlobalModelSettings.ModelSettings.is_y_scaling AndAlso (Me.SystemType = SYSTEM_TYPE.ONE_DIMENSION_V OrElse Me.SystemType = SYSTEM_TYPE.TWO_DIMMENSION) Then
            Return "(" + strValue + ")/Y_Scale"
        ElseIf Me.GlobalModelSettings.ModelSettings.is_z_scaling AndAlso (Me.SystemType = SYSTEM_TYPE.AXISMMETRIC OrElse Me.SystemType = SYSTEM_TYPE.THREE_DIMMENSION) Then
            Return "(" + strValue + ")/Z_Scale"
        Else
            Return strValue
        End If
    End Function

    Public Function ApplyHorzScaleDIV(ByVal strValue As String) As String
        If Me.GlobalModelSettings.ModelSettings.is_x_scaling AndAlso (Me.SystemType = SYSTEM_TYPE.ONE_DIMENSION_H OrElse Me.SystemType = SYSTEM_TYPE.TWO_DIMMENSION) Then
            Return "(" + strValue + ")/X_Scale"
        Else
            Return strValue
        End If
    End Function

    ''' <summary>
    ''' Copies the user-defined critical time steps from the model settings into the given list.
    ''' Times already in the list are not added again.
    ''' </summary>
    ''' <param name="criticalTimeSteps"></param>
    ''' <remarks></remarks>
    Public Sub CopyCriticalTimeSteps(ByVal criticalTimeSteps As List(Of Double))
        ' Contains uses exact Double equality, so two times that differ only by rounding are both
        ' added. New times are appended after existing ones, without sorting.
        If Me.GlobalModelSettings.ModelSettings.HasUserDefinedCriticalData Then
            For Each criticalTime As Double In Me.GlobalModelSettings.ModelSettings.CriticalTimeSet
                If Not criticalTimeSteps.Contains(criticalTime) Then
                    criticalTimeSteps.Add(criticalTime)
                End If
            Next
        End If
    End Sub

    Public Function IsSVChemAqueousSolute() As Boolean
        Return Me.HasChemFlux AndAlso Me.GlobalModelSettings.ChemModelSettings.IsAqueousSolute
    End Function

    Public Function IsSVChemGaseousSolute() As Boolean
        Return Me.HasChemFlux AndAlso Me.GlobalModelSettings.ChemModelSettings.IsGaseousSolute
    End Function

    Public Function HasSVChemAqueousSolute() As Boolean
        Return Me.HasChemFlux AndAlso Me.GlobalModelSettings.ChemModelSettings.HasAqueousSolute
    End Function

    Public Function HasSVChemGaseousSolute() As Boolean
        Return Me.HasChemFlux AndAlso Me.GlobalModelSettings.ChemModelSettings.HasGaseousSolute
    End Function

    <XmlIgnore()> Public Property IsForAquesousChemBC As Boolean
        Get
            ' The getter rewrites the backing field from the chemistry settings on every read. A
            ' value assigned through Set survives only while the model is neither an aqueous nor a
            ' gaseous solute model. The property is XmlIgnore, so it is never saved.
            If Me.IsSVChemAqueousSolute Then
                _isForAqueousChemBC = True
            ElseIf Me.IsSVChemGaseousSolute Then
                _isForAqueousChemBC = False
            End If
            Return _isForAqueousChemBC
        End Get
        Set(value As Boolean)
            _isForAqueousChemBC = value
        End Set
    End Property

    Public Function GetSVChemFehmWaterMaterialComps() As IList(Of SYMENIA.SVSFEModels.Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
        Dim returnList As List(Of SYMENIA.SVSFEModels.Materials.SVChem.SOIL_SVCHEM_FEHMCOMP) = New List(Of SYMENIA.SVSFEModels.Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
        ' Water components are the aqueous and Henry-phase entries, excluding aqueous complexes.
        ' Every list item must be a SOIL_SVCHEM_FEHMCOMP, or DirectCast throws.
        For idx As Integer = 0 To Me.SVChemFehmCompList.Count - 1
            Dim oneFehmComp As SVSFEModels.Materials.SVChem.SOIL_SVCHEM_FEHMCOMP = DirectCast(Me.SVChemFehmCompList(idx), SVSFEModels.Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            If Not oneFehmComp.IsAqueousComplex Then
                If oneFehmComp.CompPhase = SYMENIA.SVSFEModels.Materials.SVChem.Phase_Designation.aqueous OrElse oneFehmComp.CompPhase = SYMENIA.SVSFEModels.Materials.SVChem.Phase_Designation.henry Then
                    returnList.Add(oneFehmComp)
                End If
            End If
        Next
        Return returnList
    End Function

    Public Function GetSVChemFehmRockMaterialComps() As IList(Of SYMENIA.SVSFEModels.Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
        Dim returnList As List(Of SYMENIA.SVSFEModels.Materials.SVChem.SOIL_SVCHEM_FEHMCOMP) = New List(Of SYMENIA.SVSFEModels.Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
        For idx As Integer = 0 To Me.SVChemFehmCompList.Count - 1
            Dim oneFehmComp As SVSFEModels.Materials.SVChem.SOIL_SVCHEM_FEHMCOMP = DirectCast(Me.SVChemFehmCompList(idx), SVSFEModels.Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            ' Only solid-phase entries are returned. Aqueous complexes are not filtered out here
            ' because they are not in the solid phase check.
            If oneFehmComp.CompPhase = SYMENIA.SVSFEModels.Materials.SVChem.Phase_Designation.solid Then
                returnList.Add(oneFehmComp)
            End If
        Next
        Return returnList
    End Function

End Class
End Namespace
