' Records which licensed features an opened model uses by passing feature codes to
' LicenseManager.MarkFeature. OpenModelFeature is the entry point: it first marks a code for the
' model's system type, then uses IsNewModel to choose between two further passes. A model judged
' new gets codes for its solver, unit system and each analysis module present. Any other model
' gets module codes that depend on its system type and carry the model's source version. Every
' method reads the same model and its svFEModelDataSource and keeps no state of its own between
' calls.
Imports Bentley.MstnPlatformNET.Collections
Imports System.Security.Cryptography
Imports Bentley.GeometryNET.Spatial
Imports Bentley.DgnPlatformNET.Elements
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.Model
Imports System.Windows.Forms
Imports SYMENIA.SVSFEModels.lp
Imports SYMENIA.SVSFEModels.CommonConstants
Imports SYMENIA.VendorCode
Imports SYMENIA.SYMENIAAuthorization


Namespace FeatureTracking.Analysis

Public Class FeatureTrackingHelper

    ''' <summary>
    ''' Returns without marking anything when the model or its data source is missing, because every
    ''' later step reads svFEModelDataSource. The system-type code is marked for every model; after
    ''' that, exactly one of the new or existing passes runs.
    ''' </summary>
    Public Shared Sub OpenModelFeature(ByVal theModel As LanroRenModel)
        If theModel Is Nothing OrElse theModel.svFEModelDataSource Is Nothing Then Exit Sub

        'All Models
        AllModelFeature(theModel)

        'new model?
        If IsNewModel(theModel) Then
            NewModelFeature(theModel)
        Else
            ExistingModelFeature(theModel)
        End If
    End Sub

    ''' <summary>
    ''' Treats a model as new only while its geometry is still close to empty. It needs at most one
    ''' region, and that region must have no polygons and no circles. In 3D it also needs at most
    ''' two surfaces, and both must be CONSTANT when there are two. Zero regions and zero surfaces
    ''' pass. A single surface passes whatever its option. For example, a 3D model with one empty
    ''' region and two surfaces, the second not CONSTANT, returns False. This reads ds.SystemType
    ''' directly, whereas the other methods ask theModel.GetSystemType for the current software ID.
    ''' </summary>
    Public Shared Function IsNewModel(ByVal theModel As LanroRenModel) As Boolean
        Dim ds As SYMENIAFrontEndModelSource = theModel.svFEModelDataSource
        If ds.RegionInfoList.Count > 1 Then Return False
        If ds.RegionInfoList.Count > 0 Then
            Dim regionInfo As OneRegion = ds.RegionInfoList(0)
            If regionInfo.PolygonList.Count > 0 OrElse regionInfo.CircleList.Count > 0 Then Return False
        End If

        ' Two surfaces that are both CONSTANT are still treated as new.
        If ds.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            If ds.SurfaceInfoList.Count > 2 Then Return False
            If ds.SurfaceInfoList.Count > 1 Then
                If ds.SurfaceInfoList(0).SurfaceOption <> GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT Then Return False
                If ds.SurfaceInfoList(1).SurfaceOption <> GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT Then Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Marks exactly one code per call, each with the model's source version under the
    ''' MODEL_VERSION subkey.
    ''' </summary>
    Public Shared Sub AllModelFeature(ByVal theModel As LanroRenModel)
        'system type
        Select Case theModel.GetSystemType(GlobalSettings.SoftwareID)
            Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0006, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
            Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0005, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
            Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0008, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
            Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
                LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0009, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
            Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
                LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0010, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
            ' Any system type not listed above, including values added later, falls here and marks
            ' F0007.
            Case Else
                LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0007, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)

        End Select
    End Sub

    '1. General Loading
    Public Shared Sub NewModelFeature(ByVal theModel As LanroRenModel)
        Select Case theModel.SelectedSolver
            Case GlobalSettings.SOLVER.Geotechnical
                LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0585)
            Case GlobalSettings.SOLVER.GP
                LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0586)
        End Select

        ' A unit type other than METRIC or IMPERIAL marks no unit code; likewise, a solver other
        ' than the two listed marks no solver code.
        Select Case theModel.svFEModelDataSource.GetUnitType()
            Case GeneralDEF.UNIT_TYPE.METRIC
                LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0599)
            Case GeneralDEF.UNIT_TYPE.IMPERIAL
                LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0598)
        End Select

        ' The module checks are independent, so a model with several modules gets one code for
        ' each of them.
        If theModel.svFEModelDataSource.HasSVAirFlow() Then
            LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0587)
        End If

        If theModel.svFEModelDataSource.HasChemFlux() Then
            LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0588)
        End If

        If theModel.svFEModelDataSource.HasSVFlux() Then
            LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0589)
        End If

        If theModel.svFEModelDataSource.HasSVHeat() Then
            LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0590)
        End If

        If theModel.svFEModelDataSource.HasEvneRa() Then
            LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0591)
        End If

        If theModel.svFEModelDataSource.HasSVSolid() Then
            LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0592)
        End If

        If theModel.svFEModelDataSource.HasSVSeismic() Then
            LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0593)
        End If
    End Sub

    '4. Version Crossing Feature
    Public Shared Sub ExistingModelFeature(ByVal theModel As LanroRenModel)
        Select Case theModel.GetSystemType(GlobalSettings.SoftwareID)
            Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                If theModel.svFEModelDataSource.HasSVFlux Then
                    LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0579, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
                End If
                If theModel.svFEModelDataSource.HasGeneralConsolidation Then
                    LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0582, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
                End If
            Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                If theModel.svFEModelDataSource.HasSVFlux Then
                    LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0579, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
                End If
                If theModel.svFEModelDataSource.HasGeneralConsolidation Then
                    LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0582, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
                End If
            Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                If theModel.svFEModelDataSource.HasSVSeismic Then
                    LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0576, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
                End If
                If theModel.svFEModelDataSource.HasEvneRa Then
                    LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0578, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
                End If
                If theModel.svFEModelDataSource.HasSVFlux Then
                    LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0581, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
                End If
                ' joint solver - flux
                If theModel.svFEModelDataSource.HasEvneRa AndAlso theModel.svFEModelDataSource.HasSVFlux Then
                    LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0574, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
                End If
                If theModel.svFEModelDataSource.HasGeneralConsolidation Then
                    LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0584, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
                End If
            ' Axisymmetric, plan and any other non-1D, non-3D type share this set of codes.
            Case Else
                If theModel.svFEModelDataSource.HasSVSeismic Then
                    LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0575, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
                End If
                If theModel.svFEModelDataSource.HasEvneRa Then
                    LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0577, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
                End If
                If theModel.svFEModelDataSource.HasSVFlux Then
                    LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0580, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
                End If
                ' joint solver - flux
                If theModel.svFEModelDataSource.HasEvneRa AndAlso theModel.svFEModelDataSource.HasSVFlux Then
                    LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0573, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
                End If
                If theModel.svFEModelDataSource.HasGeneralConsolidation Then
                    LicenseManager.MarkFeature(theModel, BENTLEY_FEATURE.F0583, BENTLEY_FEATURE_SUBKEY.MODEL_VERSION, theModel.SourceVersion)
                End If
        End Select
    End Sub


End Class
End Namespace
