' Works out which slope-analysis capabilities a 3D slope model uses and reports each one through
' the inherited Start call, sometimes with a sub-key and a count or setting value. The constructor
' caches the model's data source, its slope analysis settings and the 3D slope object, and every
' detection routine reads those shared fields. StartFeatures runs the routines in a fixed order:
' the rotor routine first, then an early exit for child models, then geometry, search methods,
' slip direction, loads, supports, sensitivity or probability, and other settings. An exception in
' any routine is logged, and the routines after it do not run.
Imports SYMENIA.SVSFEModels.EvneRa
Imports SYMENIA.CalroTec.Extensions

Namespace FeatureTracking.Analysis
    Public Class Slope3D
        Inherits SlopeCommon
        Dim model As SYMENIA.Model.LanroRenModel
        Dim ds As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource
        Dim sas As SVSFEModels.EvneRa.Common.AnalysisSettings
        Dim slp As SVSFEModels.EvneRa.S3D.Model.Slope3D
        Dim logger As NLog.Logger = NLog.LogManager.GetCurrentClassLogger()

        ''' <summary>
        ''' The fields keep the references that the model exposes at construction time. If the model
        ''' later points at a different data source, settings object or slope object, this instance
        ''' still reads the old ones.
        ''' </summary>
        Public Sub New(_model As SYMENIA.Model.LanroRenModel)
            MyBase.New(_model)
            model = _model
            ds = model.svFEModelDataSource
            sas = ds.GlobalModelSettings.SlopeAnalysisSettings
            slp = ds.slpSlope3D
        End Sub

        ''' <summary>
        ''' The base features are recorded before the try block, so an exception below cannot stop
        ''' them from being recorded.
        ''' </summary>
        Public Overrides Sub StartFeatures()
            MyBase.StartFeatures()
            Try

                StartSOLROTOR()
                ' StartSOLROTOR must run before this check so a child model still records its child
                ' feature; nothing else is recorded for a child.
                If ds.SolrotorMode = SVSFEModels.SOLROTORModes.Child Then Exit Sub

                ' These routines only read the cached fields. Their order matters only because an
                ' exception in one skips all of the routines after it.
                StartGeometry()
                StartSearchMethods()
                StartSlipDirection()
                StartLoads()
                StartSupports()
                StartSensProb()
                StartOtherSettings()

            Catch ex As Exception
                logger.Error(ex, "Error while detecting Slope3D features.")
            End Try
        End Sub

        Private Sub StartGeometry()
            Dim numSurfaces As Integer = ds.SurfaceInfoList.Count

            ' Only nodes of type MESH or NONE that have a mesh with a point list are counted. For
            ' example, meshes of 60,000 and 50,000 points sum to 110,000, which exceeds the
            ' 100,000 threshold, so the total is reported as the value.
            Dim numSurfacePoints As Integer = ds.SurfaceEntities.OfType(Of SYMENIAEntities.GeometryNode) _
                .Where(Function(s) ((s.DataType = SYMENIAEntities.GeometryNode.GEOMETRY_DATA_TYPE.MESH OrElse s.DataType = SYMENIAEntities.GeometryNode.GEOMETRY_DATA_TYPE.NONE) _
                        AndAlso s.UniMesh IsNot Nothing AndAlso s.UniMesh.Points IsNot Nothing)).Sum(Function(s) s.UniMesh.Points.Count)
            If numSurfacePoints > 1000 * 100 Then
                Start(VendorCode.BENTLEY_FEATURE.F1774, VendorCode.BENTLEY_FEATURE_SUBKEY.NUM_SURFACE_POINTS, numSurfacePoints.ToString)
            End If

            If Not ds.MaterialMeshes.IsNullOrEmpty Then
                ' The feature is recorded when at least one material mesh is enabled. A collection
                ' that holds only disabled meshes records nothing.
                If (ds.MaterialMeshes.OfType(Of SYMENIAEntities.MaterialMesh).Where(Function(mvm) mvm.Enabled).Count > 0) Then
                    Start(VendorCode.BENTLEY_FEATURE.F1771)
                End If
            End If

            If ds.BlockModel IsNot Nothing Then
                ' When BlockModelEnt is Nothing, the null-conditional yields Nothing, and Or False
                ' keeps it Nothing, which If treats as false. The feature is therefore recorded
                ' only when the entity exists, is enabled and is valid.
                If ds.BlockModelEnt?.Enabled Or False Then
                    If ds.BlockModelEnt?.IsValid Or False Then
                        Start(VendorCode.BENTLEY_FEATURE.F1772)
                    End If
                End If
            End If


            If ds.GlobalModelSettings.SlopeAnalysisSettings.IsBlastDisturbanceUsed Then
                Start(VendorCode.BENTLEY_FEATURE.F1777)
            End If
        End Sub

        Private Sub StartSearchMethods()
            ' At most one of these search-method features is recorded per run, and it is chosen by
            ' the single configured method.
            Select Case sas.SearchMethod
                Case Common.Constant.SEARCH_METHOD.GridAndTangent
                    Start(VendorCode.BENTLEY_FEATURE.F1634)
                Case Common.Constant.SEARCH_METHOD.EntryAndExit3D
                    Start(VendorCode.BENTLEY_FEATURE.F1633)
                Case Common.Constant.SEARCH_METHOD.SlopeSearch3D
                    Start(VendorCode.BENTLEY_FEATURE.F1635)
                Case Common.Constant.SEARCH_METHOD.CuckooSearch_Ellipsoid
                    Start(VendorCode.BENTLEY_FEATURE.F1636)
                Case Common.Constant.SEARCH_METHOD.FullySpecified3D
                    Start(VendorCode.BENTLEY_FEATURE.F1638)
                Case Common.Constant.SEARCH_METHOD.MovingWedges
                    Start(VendorCode.BENTLEY_FEATURE.F1637)

                ' The combined methods record nothing in this Select. Their component surfaces are
                ' reported only by the specified-list checks below, and only when the matching
                ' flag is set and the list is non-empty.
                Case Common.Constant.SEARCH_METHOD.EntryAndExitAndWedge
                Case Common.Constant.SEARCH_METHOD.GridAndTangentAndWedge
                Case Common.Constant.SEARCH_METHOD.GridAndTangentAndGeneralSlipSurface
                Case Common.Constant.SEARCH_METHOD.GridAndTangentAndWedgeAndGeneralSlipSurface
            End Select
            ' A specified list counts only when its checkbox flag is set, so a populated list with
            ' its box unchecked records nothing.
            If sas.blnChecked_Ellipsoid AndAlso (Not slp.Specified_EllipsoidList.IsNullOrEmpty) Then
                Start(VendorCode.BENTLEY_FEATURE.F1631)
            End If

            If sas.blnChecked_GeneralSurfaces AndAlso (Not slp.Specified_GeneralSurfaceList.IsNullOrEmpty) Then
                Start(VendorCode.BENTLEY_FEATURE.F1630)
            End If

            If sas.blnChecked_Wedges AndAlso (Not slp.Specified_WedgeList.IsNullOrEmpty) Then
                Start(VendorCode.BENTLEY_FEATURE.F1629)
            End If

            If SVSFEModels.EvneRa.S3D.SlopeUtils.IsHybridEllipsoidInUse(ds) Then
                Start(VendorCode.BENTLEY_FEATURE.F1755)
            End If

            If sas.blnOptimize Then
                Start(VendorCode.BENTLEY_FEATURE.F1632, VendorCode.BENTLEY_FEATURE_SUBKEY.OPTIMIZATION_ITERS_MULT,
                           sas.IterationsMult3d.ToString)
            End If

            If Not ds.BeddingGuides.IsNullOrEmpty Then
                Dim numBeds As Integer = ds.BeddingGuides.Count
                Dim numInterp As Integer = ds.slpSlope3D.NumInterpBeddingsBetweenGuides
                ' The reported value is the number of bedding surfaces, not the number of guides.
                ' With 3 guides and 2 interpolated beddings between each pair, it is (3 - 1) * (2
                ' + 1) = 6. A single guide gives 0.
                Dim numSurfaces As Integer = (numBeds - 1) * (numInterp + 1)
                Start(VendorCode.BENTLEY_FEATURE.F1757, VendorCode.BENTLEY_FEATURE_SUBKEY.NUM_BEDDING_GUIDES, numSurfaces.ToString)
                If ds.GlobalModelSettings.SlopeAnalysisSettings.BeddingsShapeMass Then
                    Start(VendorCode.BENTLEY_FEATURE.F1773)
                End If
            End If
        End Sub

        Private Sub StartSlipDirection()
            If sas.RotationEnabled Then
                ' When the angle list is Nothing, the count falls back to 1, so enabling rotation
                ' always reports at least one angle.
                Start(VendorCode.BENTLEY_FEATURE.F1649, VendorCode.BENTLEY_FEATURE_SUBKEY.NUM_ROTATION_ANGLES, If(sas.RotationAngles?.Count, 1).ToString)
                If sas.blnEndPointAsRotationCenter Then
                    Start(VendorCode.BENTLEY_FEATURE.F1699)
                End If
                If sas.blnOptimizeRotationAngle Then
                    Start(VendorCode.BENTLEY_FEATURE.F1703)
                End If
            End If
            ' With CSD enabled, exactly one of F1702 and F1701 is recorded, depending on UseGao.
            ' Only the Gao branch passes an iteration count.
            If sas.EnableCSD Then
                Start(VendorCode.BENTLEY_FEATURE.F1700)
                If sas.UseGao Then
                    Start(VendorCode.BENTLEY_FEATURE.F1702, VendorCode.BENTLEY_FEATURE_SUBKEY.NUM_GAO_ITERATIONS, sas.MaxGaoIterations.ToString)
                Else
                    Start(VendorCode.BENTLEY_FEATURE.F1701)
                End If

            End If
        End Sub

        Private Sub StartSupports()
            If Not slp.SupportList.IsNullOrEmpty Then
                ' Each support's type comes from looking up its property ID in the support
                ' property list. The Distinct call means each type is recorded at most once,
                ' however many supports share it.
                Dim distinctTypes As List(Of Common.Slope_DEF.SUPPORT_TYPE) = (From support In slp.SupportList Select SVSFEModels.EvneRa.Common.Reinforcement.GetReinforcementProperty(support.PropertyID, slp.SupportPropertyList, False).supportType).Distinct.ToList
                If distinctTypes.Contains(Common.Slope_DEF.SUPPORT_TYPE.END_ANCHORED) Then
                    Start(VendorCode.BENTLEY_FEATURE.F1744)
                End If
                If distinctTypes.Contains(Common.Slope_DEF.SUPPORT_TYPE.GROUTED_TIEBACK) Then
                    Start(VendorCode.BENTLEY_FEATURE.F1745)
                End If
                If distinctTypes.Contains(Common.Slope_DEF.SUPPORT_TYPE.GROUTED_TIEBACK_WITH_FRICTION) Then
                    Start(VendorCode.BENTLEY_FEATURE.F1746)
                End If
                If distinctTypes.Contains(Common.Slope_DEF.SUPPORT_TYPE.SOIL_NAIL) Then
                    Start(VendorCode.BENTLEY_FEATURE.F1747)
                End If
                If distinctTypes.Contains(Common.Slope_DEF.SUPPORT_TYPE.GEOTEXTILE) Then
                    Start(VendorCode.BENTLEY_FEATURE.F1748)
                End If
                If distinctTypes.Contains(Common.Slope_DEF.SUPPORT_TYPE.MICRO_PILE) Then
                    Start(VendorCode.BENTLEY_FEATURE.F1749)
                End If
                If distinctTypes.Contains(Common.Slope_DEF.SUPPORT_TYPE.SOIL_NAIL_HONGKONG_PRACTICE) Then
                    Start(VendorCode.BENTLEY_FEATURE.F1750)
                End If
                If distinctTypes.Contains(Common.Slope_DEF.SUPPORT_TYPE.USER_DEFINED) Then
                    Start(VendorCode.BENTLEY_FEATURE.F1751)
                End If
            End If
        End Sub

        Private Sub StartLoads()
            If Not slp.DistributedLoadList.IsNullOrEmpty Then
                Start(VendorCode.BENTLEY_FEATURE.F1741)
            End If
            If Not slp.PointLoadList.IsNullOrEmpty Then
                Start(VendorCode.BENTLEY_FEATURE.F1756)
            End If
            ' This block runs only when a seismic load exists.
            If sas.SeismicLoad IsNot Nothing Then
                ' Horizontal and spectral pseudo-static loads are recorded only when neither
                ' displacement nor Ky calculation is active. Advanced seismic being disabled, or
                ' its settings being Nothing, counts as both being inactive. A non-zero horizontal
                ' coefficient takes precedence over the spectral flag.
                If Not sas.EnableAdvancedSeismic OrElse sas.advancedSeismicAnalysisSettings Is Nothing OrElse Not sas.advancedSeismicAnalysisSettings.EnableDisplacementCalculation Then
                    If Not sas.EnableAdvancedSeismic OrElse sas.advancedSeismicAnalysisSettings Is Nothing OrElse Not sas.advancedSeismicAnalysisSettings.EnableKyCalculation Then
                        If sas.SeismicLoad.SeismicCoefficient_H <> 0 Then
                            Start(VendorCode.BENTLEY_FEATURE.F1742)
                        ElseIf sas.SeismicLoad.blnUseSpectralPseudoStatic Then
                            Start(VendorCode.BENTLEY_FEATURE.F1743)
                        End If
                    End If
                End If
                If sas.SeismicLoad.SeismicCoefficient_V <> 0 Then
                    Start(VendorCode.BENTLEY_FEATURE.F1742) ' Seems like vertical load is not considered when enableDisplacementCalc or enableKyCalc even when UI says it will
                End If

            End If
        End Sub

        Private Sub StartSOLROTOR()
            ' The child check is independent of the master check below. Recording F1692 here is
            ' what keeps a child model from reporting nothing at all after StartFeatures exits
            ' early.
            If ds.SolrotorMode = SYMENIA.SVSFEModels.SOLROTORModes.Child Then
                Start(VendorCode.BENTLEY_FEATURE.F1692)
            End If
            If ds.IsSOLROTORMaster Then
                ' The value is the mean number of rotation angles across all slip planes,
                ' collected recursively. For example, planes with 3 and 4 angles report 3.5,
                ' formatted by Double.ToString.
                Dim avgNumAngles As Double = ds.SlipPlanes.GetEntitiesRecursive(Of SYMENIAEntities.SlipPlane)().Average(Function(sp) sp.NumRotationAngles)
                Start(VendorCode.BENTLEY_FEATURE.F1651, VendorCode.BENTLEY_FEATURE_SUBKEY.NUM_ROTATION_ANGLES, avgNumAngles.ToString)
                ' Within master mode, the three-dimensional mode records F1694 plus exactly one of
                ' the slicing features. Every other mode records only F1693.
                If ds.SolrotorMode = SYMENIA.SVSFEModels.SOLROTORModes.ThreeDimensional Then
                    Start(VendorCode.BENTLEY_FEATURE.F1694)
                    If ds.GlobalModelSettings.SolrotorSettings.SliceByColumns Then
                        Start(VendorCode.BENTLEY_FEATURE.F1698)
                    Else
                        Start(VendorCode.BENTLEY_FEATURE.F1697)
                    End If
                Else
                    Start(VendorCode.BENTLEY_FEATURE.F1693)
                End If
            End If
        End Sub

        Private Sub StartSensProb()
            Dim pss As Common.Slope_DEF.ProbabilityANDSensitivitySettings = sas.ProbabilityAndSensitivitySettings
            ' Without probability and sensitivity settings, nothing is recorded, even when a
            ' statistic method is selected. Statistic methods other than these two also record
            ' nothing.
            If pss IsNot Nothing Then
                If sas.StatisticAnalysisMethod = Common.Constant.STATISTIC_METHOD.Sensitivity Then
                    Start(VendorCode.BENTLEY_FEATURE.F1708)

                    If pss.blnSensitivityTwoway Then
                        Start(VendorCode.BENTLEY_FEATURE.F1709)
                    End If
                ElseIf sas.StatisticAnalysisMethod = Common.Constant.STATISTIC_METHOD.Probability Then
                    Start(VendorCode.BENTLEY_FEATURE.F1704)

                    ' Sample methods other than these three record no sampling feature, but F1704
                    ' is still recorded.
                    Select Case pss.SampleMethodIndex
                        Case Common.Constant.PROBABILITY_SAMPLE_METHOD.Latin_Hypercube
                            Start(VendorCode.BENTLEY_FEATURE.F1706)
                        Case Common.Constant.PROBABILITY_SAMPLE_METHOD.Monte_Carlo
                            Start(VendorCode.BENTLEY_FEATURE.F1705)
                        Case Common.Constant.PROBABILITY_SAMPLE_METHOD.PEM
                            Start(VendorCode.BENTLEY_FEATURE.F1707)
                    End Select

                    ' Any critical slip surface location other than Variable records F1696.
                    If pss.CSSLocation = Common.Constant.CRITICAL_SLIPSURFACE_LOCATION.Variable Then
                        Start(VendorCode.BENTLEY_FEATURE.F1695) ' BRANDOM
                    Else
                        Start(VendorCode.BENTLEY_FEATURE.F1696)
                    End If
                End If
            End If
        End Sub

        Private Sub StartOtherSettings()
            ' The check uses the product of the two grid counts. For example, 400 by 300 gives
            ' 120,000, which exceeds 100,000 and records the feature, while 300 by 300 gives
            ' 90,000 and does not.
            If (sas.nX * sas.nY) > 1000 * 100 Then
                Start(VendorCode.BENTLEY_FEATURE.F1770)
            End If

            If sas.CarveMassFromVolume Then
                Start(VendorCode.BENTLEY_FEATURE.F1762)
            End If

            If sas.SolverMultithreading Then
                Start(VendorCode.BENTLEY_FEATURE.F1763)
            End If

            If sas.EnableFosMapCalculation Then
                Start(VendorCode.BENTLEY_FEATURE.F1764)
            End If

            If sas.blnEliminateSlipSurfaces Then
                Start(VendorCode.BENTLEY_FEATURE.F1767)
            End If

            If sas.ConsiderVSS Then
                Start(VendorCode.BENTLEY_FEATURE.F1768)
            End If

            If sas.ExcludeOutSideColumnSlipSurfaces Then
                Start(VendorCode.BENTLEY_FEATURE.F1769)
            End If

            If sas.AdjustBoundary Then
                Start(VendorCode.BENTLEY_FEATURE.F1761)
            End If

            ' Combinatorial modes other than these three record no combinatorial feature.
            If sas.Combinatorial = Common.AnalysisSettings.CombinatorialSlipModes.One Then
                Start(VendorCode.BENTLEY_FEATURE.F1758)
            ElseIf sas.Combinatorial = Common.AnalysisSettings.CombinatorialSlipModes.EveryCombination Then
                Start(VendorCode.BENTLEY_FEATURE.F1759)
            ElseIf sas.Combinatorial = Common.AnalysisSettings.CombinatorialSlipModes.AllAtOnce Then
                Start(VendorCode.BENTLEY_FEATURE.F1760)
            End If

        End Sub
    End Class
End Namespace
