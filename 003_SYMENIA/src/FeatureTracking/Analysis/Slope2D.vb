' Detects which 2D slope-analysis options a model uses and reports each one through the inherited
' Start method. The constructor caches the model, its data source, its slope analysis settings and
' its 2D slope object. StartFeatures then runs the base detection before a fixed sequence of
' checks: SOLROTOR, geometry, search methods, spatial variability, loads, supports,
' sensitivity/probability and other settings. Each check reads the cached settings or slope lists,
' and a given condition maps to one feature code. A child SOLROTOR model stops after its own
' marker, and any exception is logged so it does not reach the caller.
Imports Bentley.GeometryNET.Spatial
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.CommonConstants
Imports SYMENIA.SVSFEModels.SYMENIADat
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.S2D
Imports SYMENIA.SVSFEModels.EvneRa.S2D.Model
Imports SYMENIA.SVSFEModels.SOLROTORModel
Imports SYMENIA.VendorCode
Imports SYMENIA.SYMENIAAuthorization
Imports SYMENIA.SVCommanUIUtilities
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSFEModels.EvneRa.Common.Constant
Imports SYMENIA.SVSFEModels.EvneRa.Common.RFEM
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF
Imports SYMENIA.Model
Namespace FeatureTracking.Analysis
''' <summary>
''' Every field is assigned once in the constructor, so the cached settings reflect the model as it
''' was at construction time.
''' </summary>
Public Class Slope2D
    Inherits SlopeCommon

    Dim model As LanroRenModel
    Dim ds As SYMENIAFrontEndModelSource
    Dim sas As AnalysisSettings
    Dim slp As SVSFEModels.EvneRa.S2D.Model.Slope2D

    Dim logger As NLog.Logger = NLog.LogManager.GetCurrentClassLogger()

    ''' <summary>
    ''' Initiate feature detection for a specific slope solver
    ''' </summary>
    ''' <param name="model">Slope model</param>
    Public Sub New(ByVal model As LanroRenModel)
        MyBase.New(model)
        Me.model = model
        ds = model.svFEModelDataSource
        sas = ds.GlobalModelSettings.SlopeAnalysisSettings
        slp = ds.slpSlope2D
    End Sub

    Public Overrides Sub StartFeatures()
        MyBase.StartFeatures()
        Try
            ' StartSOLROTOR must run first so a child model is marked before the early return. Child
            ' models skip all other slope detection.
            StartSOLROTOR()
            If ds.SolrotorMode = SOLROTORModes.Child Then
                Return
            End If
            StartGeometry()
            StartSearchMethods()
            StartSpatialVariability()
            StartLoads()
            StartSupports()
            StartSensProb()
            StartOtherSettings()


        Catch ex As Exception
            logger.Error(ex, "Error while detecting Slope2D features.")
        End Try
    End Sub

    Private Sub StartGeometry()

    End Sub

    ''' <summary>
    ''' The slip-surface shape marks either F1624 or F1625. The composite option is only examined
    ''' for circular surfaces, so a non-circular model with blnCompositeIncluded set marks no
    ''' composite code.
    ''' </summary>
    Private Sub StartSearchMethods()
        ' Slip surface type
        If sas.SlipSurfaceType = SLIP_TYPE.Circular Then
            Start(BENTLEY_FEATURE.F1624)
            ' Composite slip suface 
            If sas.blnCompositeIncluded Then
                Start(BENTLEY_FEATURE.F1626)
            End If
        Else
            Start(BENTLEY_FEATURE.F1625)
        End If

        ' Check for reverse curvature
        If sas.blnCrackforReverseCurvature Then
            Start(BENTLEY_FEATURE.F1627)
        End If

        ' Optimize surface search
        If sas.blnOptimize Then
            Start(BENTLEY_FEATURE.F1628)
        End If

        ' A search method missing from this list marks nothing. The circular and non-circular
        ' cuckoo variants both map to F1646.
        Select Case sas.SearchMethod
            Case SEARCH_METHOD.GridRadius
                Start(BENTLEY_FEATURE.F1639)
            Case SEARCH_METHOD.EntryAndExit
                Start(BENTLEY_FEATURE.F1640)
            Case SEARCH_METHOD.FullySpecified
                Start(BENTLEY_FEATURE.F1641)
            Case SEARCH_METHOD.GridandPoint
                Start(BENTLEY_FEATURE.F1642)
            Case SEARCH_METHOD.GridandLine
                Start(BENTLEY_FEATURE.F1643)
            Case SEARCH_METHOD.SlopeSearch
                Start(BENTLEY_FEATURE.F1644)
            Case SEARCH_METHOD.AutoRefineSearch
                Start(BENTLEY_FEATURE.F1645)
            Case SEARCH_METHOD.CuckooSearch_Circular
                Start(BENTLEY_FEATURE.F1646)
            Case SEARCH_METHOD.CuckooSearch_NonCircular
                Start(BENTLEY_FEATURE.F1646)
            Case SEARCH_METHOD.Block
                Start(BENTLEY_FEATURE.F1647)
            Case SEARCH_METHOD.GrecoMethod
                Start(BENTLEY_FEATURE.F1648)
            Case SEARCH_METHOD.PathSearch
                Start(BENTLEY_FEATURE.F1649)
            Case SEARCH_METHOD.Dynamic
                Start(BENTLEY_FEATURE.F1650)
        End Select

        ' The code carries the number of bedding guides as a string subkey; for example, three
        ' guides send "3".
        If ds.BeddingGuides.IsNullOrEmpty() = False Then
            Dim num = ds.BeddingGuides.Count
            Start(BENTLEY_FEATURE.F1757, BENTLEY_FEATURE_SUBKEY.NUM_BEDDING_GUIDES, num.ToString)
        End If

    End Sub

    ''' <summary>
    ''' Only One_D and Two_D produce codes, so any other variability type marks nothing. Each branch
    ''' adds at most one sub-type code, either the 1D spatial type or the 2D covariance function.
    ''' </summary>
    Private Sub StartSpatialVariability()
        If sas.SpatialVariabilityType = SPATIAL_VARIABILITY_TYPE.One_D Then
            Start(BENTLEY_FEATURE.F1677)
            If sas.SpatiaVariability.Spatial1DType = Constant.SPATIAL_TYPE.Distance Then
                Start(BENTLEY_FEATURE.F1679)
            ElseIf sas.SpatiaVariability.Spatial1DType = SPATIAL_TYPE.Each_Slice Then
                Start(BENTLEY_FEATURE.F1678)
            End If
        ElseIf sas.SpatialVariabilityType = SPATIAL_VARIABILITY_TYPE.Two_D Then
            Start(BENTLEY_FEATURE.F1680)
            If sas.SpatiaVariability.ConvarianceFunctionType = RFEM.CONVARIANCE_FUNCTION_TYPE.dlavx2 Then
                Start(BENTLEY_FEATURE.F1681)
            ElseIf sas.SpatiaVariability.ConvarianceFunctionType = RFEM.CONVARIANCE_FUNCTION_TYPE.dlsep2 Then
                Start(BENTLEY_FEATURE.F1682)
            ElseIf sas.SpatiaVariability.ConvarianceFunctionType = RFEM.CONVARIANCE_FUNCTION_TYPE.dlspx2 Then
                Start(BENTLEY_FEATURE.F1683)
            ElseIf sas.SpatiaVariability.ConvarianceFunctionType = RFEM.CONVARIANCE_FUNCTION_TYPE.dlafr2 Then
                Start(BENTLEY_FEATURE.F1684)
            ElseIf sas.SpatiaVariability.ConvarianceFunctionType = RFEM.CONVARIANCE_FUNCTION_TYPE.dlsfr2 Then
                Start(BENTLEY_FEATURE.F1685)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resolves each support's PropertyID against slp.supportPropertyList to get its support type,
    ''' then removes duplicates. Each type present is therefore marked once, however many supports
    ''' use it; for example, three soil nails and one geotextile mark F1747 and F1748 once each.
    ''' </summary>
    Private Sub StartSupports()
        If Not slp.SupportList.IsNullOrEmpty Then
            Dim reinforcementTypes As List(Of SUPPORT_TYPE) = (From support As SUPPORT In slp.SupportList Select Reinforcement.GetReinforcementProperty(support.PropertyID, slp.supportPropertyList, False).supportType).Distinct().ToList

            If reinforcementTypes.Contains(SUPPORT_TYPE.END_ANCHORED) Then
                Start(BENTLEY_FEATURE.F1744)
            End If

            If reinforcementTypes.Contains(SUPPORT_TYPE.GROUTED_TIEBACK) Then
                Start(BENTLEY_FEATURE.F1745)
            End If

            If reinforcementTypes.Contains(SUPPORT_TYPE.GROUTED_TIEBACK_WITH_FRICTION) Then
                Start(BENTLEY_FEATURE.F1746)
            End If

            If reinforcementTypes.Contains(SUPPORT_TYPE.SOIL_NAIL) Then
                Start(BENTLEY_FEATURE.F1747)
            End If

            If reinforcementTypes.Contains(SUPPORT_TYPE.GEOTEXTILE) Then
                Start(BENTLEY_FEATURE.F1748)
            End If

            If reinforcementTypes.Contains(SUPPORT_TYPE.MICRO_PILE) Then
                Start(BENTLEY_FEATURE.F1749)
            End If

            If reinforcementTypes.Contains(SUPPORT_TYPE.SOIL_NAIL_HONGKONG_PRACTICE) Then
                Start(BENTLEY_FEATURE.F1750)
            End If

            If reinforcementTypes.Contains(SUPPORT_TYPE.USER_DEFINED) Then
                Start(BENTLEY_FEATURE.F1751)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A load counts only when its magnitude is non-zero, so lists holding only zero-magnitude
    ''' loads mark nothing. A distributed load qualifies when either its EP or its SP magnitude is
    ''' non-zero.
    ''' </summary>
    Private Sub StartLoads()
        If slp.DistributedLoadList.IsNullOrEmpty = False Then
            If slp.DistributedLoadList.Any(Function(load) load.MagnitudeOfEP <> 0 OrElse load.MagnitudeOfSP <> 0) Then
                Start(BENTLEY_FEATURE.F1741)
            End If
        End If

        If slp.LineLoadList.IsNullOrEmpty = False Then
            If slp.LineLoadList.Any(Function(load) load.Magnitude <> 0) Then
                Start(BENTLEY_FEATURE.F1740)
            End If
        End If
        ' Seismic codes need both a seismic load object and the advanced-seismic switch. Within
        ' that, a non-zero vertical coefficient and the spectral pseudo-static option are checked
        ' independently.
        If sas.SeismicLoad IsNot Nothing AndAlso sas.EnableAdvancedSeismic Then
            If sas.SeismicLoad.SeismicCoefficient_V <> 0 Then
                Start(BENTLEY_FEATURE.F1742)
            End If

            If sas.SeismicLoad.blnUseSpectralPseudoStatic Then
                Start(BENTLEY_FEATURE.F1743)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The child code is marked here so that StartFeatures can still return early for child models.
    ''' </summary>
    Private Sub StartSOLROTOR()
        If ds.SolrotorMode = SOLROTORModes.Child Then
            Start(BENTLEY_FEATURE.F1778)
        End If

        If ds.IsSOLROTORMaster Then
        End If
    End Sub

    ''' <summary>
    ''' Without probability/sensitivity settings, nothing is marked, even if StatisticAnalysisMethod
    ''' is set. The early return after the sensitivity branch keeps the sensitivity and probability
    ''' codes apart.
    ''' </summary>
    Private Sub StartSensProb()
        Dim vsettings = sas.ProbabilityAndSensitivitySettings

        If vsettings Is Nothing Then
            Return
        End If

        If sas.StatisticAnalysisMethod = STATISTIC_METHOD.Sensitivity Then
            Start(BENTLEY_FEATURE.F1674)
            If vsettings.blnSensitivityTwoway Then
                Start(BENTLEY_FEATURE.F1675)
            End If
            Return
        End If

        If sas.StatisticAnalysisMethod = STATISTIC_METHOD.Probability Then
            Start(BENTLEY_FEATURE.F1670)
            ' A sample method outside these three marks no sampling code, but the probability code
            ' F1670 is already marked.
            Select Case vsettings.SampleMethodIndex
                Case PROBABILITY_SAMPLE_METHOD.Latin_Hypercube
                    Start(BENTLEY_FEATURE.F1672)
                Case PROBABILITY_SAMPLE_METHOD.Monte_Carlo
                    Start(BENTLEY_FEATURE.F1671)
                Case PROBABILITY_SAMPLE_METHOD.PEM
                    Start(BENTLEY_FEATURE.F1673)
            End Select

            ' Any critical slip surface location other than Fixed marks F1696.
            If vsettings.CSSLocation = CRITICAL_SLIPSURFACE_LOCATION.Fixed Then
                Start(BENTLEY_FEATURE.F1695)
            Else
                Start(BENTLEY_FEATURE.F1696)
            End If
        End If
    End Sub

    Private Sub StartOtherSettings()

    End Sub

End Class

End Namespace
