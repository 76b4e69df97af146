Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.Materials
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials
Partial Public Class OneSoil
    Implements ICloneable, AcceptsVisitors


    ''' <summary>
    ''' One soil material has a seepage setting;
    ''' </summary>
    'Public Property SoilSettings_SVFlux As SOIL_SVFLUX

    ''' <summary>
    ''' One soil also has all the experimental data for various analysis
    ''' </summary>
    'Public Property SoilData As Soil_Data

    ''' <summary>
    ''' One soil also has specific strength properties for different slope stability formulation
    ''' </summary>
    'Public Property aSlopeSoil As EvneRa.Common.Slope_Soil

    'Public Property HasGrainsize As Boolean
    'Public Property HasSWCC As Boolean
    'Public Property HasPermeability As Boolean

    ''' <summary>
    ''' Flags are only ever set to True here and never cleared, so a flag stays True after its data
    ''' is removed.
    ''' </summary>
    Public Sub UpdateOneMaterialFlags()
        If Not Me.GrainsizeDistribution Is Nothing Then
            ' One validated percentage set, USCS or USDA, is enough.
            If Me.GrainsizeDistribution.IsUSCSPercentageValidated() OrElse
                Me.GrainsizeDistribution.IsUSDAPercentageValidated() Then

                Me.HasGrainsize = True
            End If
        End If
        If Not Me.Classification Is Nothing Then
            If Me.Classification.USDA_Classified OrElse
                Me.Classification.USCS_Classified Then

                Me.Classified = True
            End If
        End If

        ' SoilSettings_SVFlux and SoilData are read with no Nothing check, so both must be
        ' assigned before this call or it throws a NullReferenceException.
        If Me.SoilSettings_SVFlux.swccMethod <> SVFlux.SWCC.SWCC_METHOD.None OrElse
            (Not Me.SoilData.VoledUserSuction Is Nothing AndAlso Me.SoilData.VoledUserSuction.Count > 0) Then

            Me.HasSWCC = True
        End If
        If Validator.IsValidDouble(Me.SoilSettings_SVFlux.ksatUser) Then

            Me.HasPermeability = True
        End If

        ' Presence alone counts; what kVoid holds is not checked.
        If Not Me.kVoid Is Nothing Then
            Me.HaskVoid = True
        End If

        ' Either a chosen fit method or at least one measured point counts; an empty list alone
        ' does not.
        If (Not Me.Compression Is Nothing AndAlso Me.Compression.Compression_Fit_Method <> SVSolid.MODEL_THEORY.NONE) OrElse
            (Not Me.SoilData.ComtNet_Normal_Stress Is Nothing AndAlso Me.SoilData.ComtNet_Normal_Stress.Count > 0) Then
            Me.HasCompression = True

        End If


        If (Not Me.Shrinkage Is Nothing AndAlso Me.Shrinkage.Shrinkage_Fit_Method <> Shrinkage.SHRINKAGE_TYPE.NONE) OrElse
            (Not Me.SoilData.shreGWC Is Nothing AndAlso Me.SoilData.shreGWC.Count > 0) Then
            Me.HasCompression = True

        End If

        If (Not Me.UnfrozenWaterContent Is Nothing AndAlso Me.UnfrozenWaterContent.Unfrozen_Fit_Method <> SVHeat.SFCC_METHOD.None) OrElse
            (Not Me.SoilData.frocUnfrozen_VWC Is Nothing AndAlso Me.SoilData.frocUnfrozen_VWC.Count > 0) Then
            Me.HasUnfrozen = True

        End If

        If Not Me.SpecificHeat Is Nothing AndAlso Me.SpecificHeat.Specific_Fit_Type <> SVFlux.SWCC.SWCC_METHOD.None Then

            Me.HasCompression = True
        End If
        If Not Me.aSlopeSoil Is Nothing Then
            ' Any ShearBox object counts, whatever it contains.
            If Not Me.aSlopeSoil.ShearBox Is Nothing Then

                Me.HasDirectShear = True

            End If
        End If

        If Not Me.aSlopeSoil Is Nothing Then
            If Not Me.aSlopeSoil.ShearTriaxial Is Nothing Then

                Me.HasShearTriaxial = True

            End If
        End If


    End Sub

End Class


End Namespace
