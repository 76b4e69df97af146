' Works out which licensed features a slope model uses and reports each one to the license manager
' once. The constructor caches the model's data source, its slope analysis settings and its 3D
' slope object. StartFeatures then runs fixed checks in order: dimension, unit system, geometry,
' materials, analysis methods, initial conditions and other settings. Each check calls Start for
' the feature codes that match. Start keeps a per-instance dictionary, so the license manager is
' called only on the first request for a code and later requests just raise a counter. An
' exception during detection is logged and swallowed, so codes started before the failure stay
' started and the later checks are skipped.
Imports NLog
Imports SYMENIA.CalroTec.Extensions

Namespace FeatureTracking.Analysis
Public Class SlopeCommon
    Private model As SYMENIA.Model.LanroRenModel
    Private ds As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource
    ''' <summary>
    ''' Counts how many times each feature code has been requested on this instance. A key being
    ''' present means the license manager was already called for that code. The dictionary is never
    ''' cleared, so calling StartFeatures twice on the same instance does not report anything again.
    ''' </summary>
    Private startedFeatures As New Dictionary(Of VendorCode.BENTLEY_FEATURE, Integer)
    Private sas As SYMENIA.SVSFEModels.EvneRa.Common.AnalysisSettings
    Private slp As SYMENIA.SVSFEModels.EvneRa.S3D.Model.Slope3D
    Private logger As Logger = LogManager.GetCurrentClassLogger()

    ''' <summary>
    ''' Data source, settings and slope object are read once here. If the model later swaps in a
    ''' different data source object, this instance keeps using the one read now.
    ''' </summary>
    Public Sub New(model As SYMENIA.Model.LanroRenModel)
        Me.model = model
        ds = model.svFEModelDataSource
        sas = ds.GlobalModelSettings.SlopeAnalysisSettings
        slp = ds.slpSlope3D
    End Sub

    Public Overridable Sub StartFeatures()
        Try
            ' Child-mode models return before any feature is started, so nothing is reported for
            ' them.
            If ds.SolrotorMode = SYMENIA.SVSFEModels.SOLROTORModes.Child Then
                Exit Sub
            End If

            Start(VendorCode.BENTLEY_FEATURE.F1790)

            ' Only the two listed system types add a dimension feature; any other value starts
            ' neither.
            If ds.SystemType = SYMENIA.SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Start(VendorCode.BENTLEY_FEATURE.F1795)  'slope3d           
            ElseIf ds.SystemType = SYMENIA.SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Start(VendorCode.BENTLEY_FEATURE.F1794) 'slope2d
            End If

            ' Every unit type other than imperial falls into the Else branch.
            If ds.GetUnitType() = SYMENIA.SVSFEModels.GeneralDEF.UNIT_TYPE.IMPERIAL Then
                Start(VendorCode.BENTLEY_FEATURE.F1798)
            Else
                Start(VendorCode.BENTLEY_FEATURE.F1799)
            End If

            StartGeometry()
            StartMaterials()
            StartAnalysisMethods()

            ' Initial-condition features are handed to a separate object built on the same model.
            ' Its requests are not counted in this instance's dictionary.
            Dim ic As New InitialConditions(model, True)

            ic.MarkFeatures()

            StartOtherSettings()
        Catch ex As Exception
            logger.Error(ex, "Error while detecting Slope 3D/2D features.")
        End Try
    End Sub

    ''' <summary>
    ''' Only the first request for a code reaches the license manager; repeats only increment the
    ''' count. For example, three Mohr-Coulomb materials produce one StartFeature call for F1712,
    ''' with a stored count of 3.
    ''' </summary>
    Protected Sub Start(f As VendorCode.BENTLEY_FEATURE)
        If (startedFeatures.ContainsKey(f)) Then
            startedFeatures(f) += 1
            Exit Sub
        End If

        ' The dictionary entry is written after the call. If StartFeature throws, the code is not
        ' recorded and the exception reaches the handler in StartFeatures.
        SYMENIA.SYMENIAAuthorization.LicenseManager.StartFeature(model, f)
        startedFeatures(f) = 1
    End Sub

    ''' <summary>
    ''' The subkey value is sent only on the first request for a code. Later requests with a
    ''' different value only increment the count, so the reported value is the one from the first
    ''' request.
    ''' </summary>
    Protected Sub Start(f As VendorCode.BENTLEY_FEATURE, key As VendorCode.BENTLEY_FEATURE_SUBKEY, value As String)
        If (startedFeatures.ContainsKey(f)) Then
            startedFeatures(f) += 1
            Exit Sub
        End If

        SYMENIA.SYMENIAAuthorization.LicenseManager.StartFeature(model, f, key, value)
        startedFeatures(f) = 1
    End Sub

    Private Sub StartGeometry()
        Dim numRegions As Integer = Me.ds.RegionInfoList.Count

        ' Sums the point counts of every GeometryNode in OriginalRegionEntities; other entity
        ' types are ignored. For example, regions of 40, 35 and 30 points give 105, which exceeds
        ' 100, so F1775 is started with the value "105". A total of exactly 100 starts nothing.
        Dim regionPointCount = ds.OriginalRegionEntities.OfType(Of SYMENIA.SYMENIAEntities.GeometryNode)() _
                                                        .Select(Function(r) r.Points).Sum(Function(poly) poly.Count)

        If regionPointCount > 100 Then
            Start(VendorCode.BENTLEY_FEATURE.F1775, VendorCode.BENTLEY_FEATURE_SUBKEY.NUM_REGION_POINTS, regionPointCount.ToString())
        End If

    End Sub

    Private Sub StartAnalysisMethods()
        ' Each checked index of blnAnalysisMethodSelected maps to exactly one method feature code.
        ' Selecting several methods starts several codes.
        If (sas.blnAnalysisMethodSelected(0)) Then
            Start(VendorCode.BENTLEY_FEATURE.F1655)
        End If

        If (sas.blnAnalysisMethodSelected(1)) Then
            Start(VendorCode.BENTLEY_FEATURE.F1656)
        End If

        If (sas.blnAnalysisMethodSelected(2)) Then
            Start(VendorCode.BENTLEY_FEATURE.F1657)
        End If

        If (sas.blnAnalysisMethodSelected(7)) Then
            Start(VendorCode.BENTLEY_FEATURE.F1658)
        End If

        If (sas.blnAnalysisMethodSelected(8)) Then
            Start(VendorCode.BENTLEY_FEATURE.F1659) 'Morgenstern-Price

            ' A missing Morgenstern-Price side function starts no extra feature.
            Dim LamdaMP = sas.SideFnLamdaMP
            If LamdaMP IsNot Nothing Then
                With LamdaMP
                    ' The side function counts as customized unless it is half-sine with exactly
                    ' two vertices, (0,1) and (1,1). OrElse short-circuits, so the vertex array is
                    ' indexed only when there are exactly two vertices. A half-sine function with
                    ' vertices (0,1) and (1,0.5) starts F1652.
                    If (LamdaMP.SideFnType <> SYMENIA.SVSFEModels.EvneRa.Common.Constant.SIDE_FUNCTION_TYPE.Half_sine OrElse LamdaMP.nVertexFn <> 2 OrElse Not (LamdaMP.pVertexFn(0).X = 0 AndAlso LamdaMP.pVertexFn(0).Y = 1 AndAlso LamdaMP.pVertexFn(1).X = 1 AndAlso LamdaMP.pVertexFn(1).Y = 1)) Then
                        Start(VendorCode.BENTLEY_FEATURE.F1652) ' input lamda functions with MP method
                    End If
                End With
            End If

        End If

        If (sas.blnAnalysisMethodSelected(9)) Then
            Start(VendorCode.BENTLEY_FEATURE.F1660) 'GLE 

            Dim LamdaGLE = sas.SideFnLamdaGLE
            If LamdaGLE IsNot Nothing Then
                With LamdaGLE
                    ' GLE adds a second test on the lambda vertex list: it must hold 12 entries
                    ' that start at -0.2 and end at 2. Both tests use exact equality. A list of 10
                    ' entries, or one ending at 1.5, starts F1653 even if the side function is the
                    ' default half-sine.
                    If (.SideFnType <> SYMENIA.SVSFEModels.EvneRa.Common.Constant.SIDE_FUNCTION_TYPE.Half_sine OrElse .nVertexFn <> 2 OrElse Not (.pVertexFn(0).X = 0 AndAlso .pVertexFn(0).Y = 1 AndAlso .pVertexFn(1).X = 1 AndAlso .pVertexFn(1).Y = 1)) OrElse
                                (.nVertexLamda <> 12 OrElse Not (.pVertexLamda(0) = -0.2 AndAlso .pVertexLamda.Last = 2)) Then
                        Start(VendorCode.BENTLEY_FEATURE.F1653) 'input lamda function with GLE method
                    End If
                End With
            End If

        End If

        If (sas.blnAnalysisMethodSelected(10)) Then
            Start(VendorCode.BENTLEY_FEATURE.F1661) 'sarma

            ' Sarma uses the same default side-function test as Morgenstern-Price, but reads the
            ' settings property directly rather than through a local.
            If sas.SideFnLamdaSarma IsNot Nothing Then
                With sas.SideFnLamdaSarma
                    If (.SideFnType <> SYMENIA.SVSFEModels.EvneRa.Common.Constant.SIDE_FUNCTION_TYPE.Half_sine OrElse .nVertexFn <> 2 OrElse Not (.pVertexFn(0).X = 0 AndAlso .pVertexFn(0).Y = 1 AndAlso .pVertexFn(1).X = 1 AndAlso .pVertexFn(1).Y = 1)) Then
                        Start(VendorCode.BENTLEY_FEATURE.F1654) 'Input Lamda Functions with Sarma Method
                    End If
                End With
            End If

        End If

        If (sas.blnAnalysisMethodSelected(4)) Then
            Start(VendorCode.BENTLEY_FEATURE.F1662) 'spencer method
        End If

        If (sas.blnAnalysisMethodSelected(5)) Then
            Start(VendorCode.BENTLEY_FEATURE.F1663) 'janbu method
        End If

        If (sas.blnAnalysisMethodSelected(6)) Then
            Start(VendorCode.BENTLEY_FEATURE.F1664) 'janbu corrected
        End If

        If (sas.blnAnalysisMethodSelected(13)) Then
            Start(VendorCode.BENTLEY_FEATURE.F1665) 'ordinary method
        End If

        If (sas.blnAnalysisMethodSelected(11)) Then
            Start(VendorCode.BENTLEY_FEATURE.F1666) 'uplift wedge
        End If

        If (sas.blnAnalysisMethodSelected(12)) Then
            Start(VendorCode.BENTLEY_FEATURE.F1667) 'fangs method 
        End If

        'additional features

        If (sas.blnAnalysisMethodSelected(10) OrElse sas.blnAnalysisMethodSelected(7) OrElse sas.blnAnalysisMethodSelected(8)) Then
            ' Applies when Sarma, index 7 or Morgenstern-Price is selected. The lambda bounds are
            ' compared with -0.1 and 5 using IsWithinTolerance at 0.001. A maximum of 4.5 falls
            ' outside and starts F1780.
            If (Not sas.sngLambda_Min.IsWithinTolerance(-0.1, 0.001) OrElse Not sas.sngLambda_Max.IsWithinTolerance(5, 0.001)) Then
                Start(VendorCode.BENTLEY_FEATURE.F1780) 'slice optimizer lamda
            End If
        End If

    End Sub

    Private Sub StartMaterials()
        ' Each applied material is checked separately. Several materials with the same strength
        ' type request the same code, which is started once and counted per material.
        For Each curSoil In Me.ds.GetModelAppliedMaterials()
            ' A material without slope soil data yields Nothing here, which GetValueOrDefault
            ' turns into False.
            If (curSoil.aSlopeSoil?.blnUseDifferentSoilAboveWT).GetValueOrDefault Then
                Start(VendorCode.BENTLEY_FEATURE.F1676)    'use different soil above wt
            End If

            ' Each listed strength type maps to one code. A strength type not listed here starts
            ' no strength feature.
            Select Case (curSoil.MaterialStrengthIndex)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
                    Start(VendorCode.BENTLEY_FEATURE.F1712)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Strength
                    Start(VendorCode.BENTLEY_FEATURE.F1713)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Function
                    Start(VendorCode.BENTLEY_FEATURE.F1714)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Bilinear
                    Start(VendorCode.BENTLEY_FEATURE.F1715)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_1
                    Start(VendorCode.BENTLEY_FEATURE.F1716)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_2
                    Start(VendorCode.BENTLEY_FEATURE.F1717)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Curved_Mohr_Coulomb
                    Start(VendorCode.BENTLEY_FEATURE.F1718)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Undrained_Strength
                    Start(VendorCode.BENTLEY_FEATURE.F1719)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength
                    Start(VendorCode.BENTLEY_FEATURE.F1720)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio
                    Start(VendorCode.BENTLEY_FEATURE.F1721)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.SHANSEP
                    Start(VendorCode.BENTLEY_FEATURE.F1722)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Frictional_Undrained
                    Start(VendorCode.BENTLEY_FEATURE.F1723)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Non_Strength
                    Start(VendorCode.BENTLEY_FEATURE.F1724)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Bedrock
                    Start(VendorCode.BENTLEY_FEATURE.F1725)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Shear_Normal_Function
                    Start(VendorCode.BENTLEY_FEATURE.F1726)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model
                    Start(VendorCode.BENTLEY_FEATURE.F1727)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen
                    Start(VendorCode.BENTLEY_FEATURE.F1728)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Barton_Bandis
                    Start(VendorCode.BENTLEY_FEATURE.F1729)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1
                    Start(VendorCode.BENTLEY_FEATURE.F1730)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2
                    Start(VendorCode.BENTLEY_FEATURE.F1731)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3
                    Start(VendorCode.BENTLEY_FEATURE.F1732)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4
                    Start(VendorCode.BENTLEY_FEATURE.F1733)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib
                    Start(VendorCode.BENTLEY_FEATURE.F1734)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear
                    Start(VendorCode.BENTLEY_FEATURE.F1735)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli
                    Start(VendorCode.BENTLEY_FEATURE.F1736)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar
                    Start(VendorCode.BENTLEY_FEATURE.F1737)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili
                    Start(VendorCode.BENTLEY_FEATURE.F1738)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao
                    Start(VendorCode.BENTLEY_FEATURE.F1739)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined
                    Start(VendorCode.BENTLEY_FEATURE.F1993)
            End Select

        Next
    End Sub

    Private Sub StartOtherSettings()
        ' Back analysis counts only when its settings object exists and is enabled.
        If (sas.objBackAnalysis IsNot Nothing AndAlso sas.objBackAnalysis.blnEnable) Then
            Start(VendorCode.BENTLEY_FEATURE.F1752)
        End If

        If (sas.blnUseSteffensenIteration) Then
            Start(VendorCode.BENTLEY_FEATURE.F1765)
        End If

        If (sas.blnCheck_M_Alpha) Then
            Start(VendorCode.BENTLEY_FEATURE.F1766)
        End If

        If (sas.blnApplyRapidDrawDown) Then
            Start(VendorCode.BENTLEY_FEATURE.F1668) 'rapid drawdown

            ' The drawdown distance option is checked only inside the rapid drawdown branch. If
            ' rapid drawdown is off, F1669 is not started whatever this flag holds.
            If (sas.blnApplyRapidDrawDownDistance) Then
                Start(VendorCode.BENTLEY_FEATURE.F1669)
            End If
        End If

        ' The 2D slope's design-code settings are used when a 2D slope exists; otherwise the 3D
        ' slope's are used.
        Dim euroCode = If(ds.slpSlope2D IsNot Nothing, ds.slpSlope2D.euroCode, ds.slpSlope3D.euroCode)

        ' With no design-code settings, no design standard feature is started. A standard not
        ' listed below also starts nothing.
        If (euroCode IsNot Nothing) Then
            Select Case (euroCode.DesignStardard)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Eurocode7.DESIGN_STANDARD.APP1_C1
                    Start(VendorCode.BENTLEY_FEATURE.F1686)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Eurocode7.DESIGN_STANDARD.APP1_C2
                    Start(VendorCode.BENTLEY_FEATURE.F1687)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Eurocode7.DESIGN_STANDARD.APP2
                    Start(VendorCode.BENTLEY_FEATURE.F1688)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Eurocode7.DESIGN_STANDARD.APP3
                    Start(VendorCode.BENTLEY_FEATURE.F1689)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Eurocode7.DESIGN_STANDARD.BS_8006
                    Start(VendorCode.BENTLEY_FEATURE.F1690)
                Case SYMENIA.SVSFEModels.EvneRa.Common.Eurocode7.DESIGN_STANDARD.USER
                    Start(VendorCode.BENTLEY_FEATURE.F1691)
            End Select
        End If

        ' If the advanced seismic settings are missing, the null-conditional yields Nothing and
        ' the feature is not started.
        If (sas.advancedSeismicAnalysisSettings?.EnableDisplacementCalculation).HasValueAndTrue Then
            Start(VendorCode.BENTLEY_FEATURE.F1710)
        End If

        If (sas.advancedSeismicAnalysisSettings?.EnableKyCalculation).HasValueAndTrue Then
            Start(VendorCode.BENTLEY_FEATURE.F1711)
        End If

        ' Liquefaction is a plain flag on the analysis settings, so it needs no null check.
        If (sas.blnPerformLiquefaction) Then
            Start(VendorCode.BENTLEY_FEATURE.F1776)
        End If

        ' This reads the same displacement flag as the F1710 check. Enabling displacement
        ' calculation therefore starts both F1710 and F1779.
        If (sas.advancedSeismicAnalysisSettings?.EnableDisplacementCalculation).GetValueOrDefault Then
            Start(VendorCode.BENTLEY_FEATURE.F1779)
        End If
    End Sub
End Class
End Namespace
