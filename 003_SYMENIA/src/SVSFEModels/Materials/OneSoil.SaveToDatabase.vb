' Saves one soil material and all its property sets to the database, keeps the soil keys of child
' objects in line with the parent, decrypts the soil's text fields for a project level, and hands
' hashing to LanroRenMaterial. SaveOneMaterialToSVDatabase first adds the base soil record through
' the DBController singleton. It stops only if that step fails. After that it writes each property
' set in turn through DBController or a per-property helper. Several of these writes are keyed by
' the children's own SoilGUID values, and UpdateSoilGUID copies the parent's keys into them.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Xml.Serialization
Imports NLog
Imports SYMENIA.Model
Imports SYMENIA.RenleLor5
Imports SYMENIA.SVFEFramework.framework
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.SVUnsat
Imports SYMENIA.SVSFEModels.SVUnsat.FunctionsBase


Namespace SVSFEModels.Materials
Partial Public Class OneSoil
    Implements ICloneable
    Implements AcceptsVisitors

#Region "Functions To Save Material in Database"
    ''' <summary>
    ''' Returns False only when addSoilSample fails, and then nothing else is written. The results
    ''' of most later calls are not checked, so True means the base soil record was added. It does
    ''' not mean every property set was stored.
    ''' </summary>
    Public Function SaveOneMaterialToSVDatabase() As Boolean
        'save information on tblSoil
        'save the gsd dataset on tbl grain size

        If Not DBController.Instance().addSoilSample(Me) Then
            Return False
        End If

        ' The distribution record is replaced whenever a distribution exists, even if it has no
        ' dataset rows.
        If GrainsizeDistribution IsNot Nothing Then
            DBController.Instance().ReplaceGSDistribution(GrainsizeDistribution)

            If GrainsizeDistribution.GSDataset IsNot Nothing Then
                ' Old dataset rows for the distribution's SoilGUID are deleted first, and new rows
                ' are inserted only if the delete reports success. A failed delete keeps the old
                ' rows and skips the new ones.
                If (DBController.Instance().DeleteGSDataSet(GrainsizeDistribution.SoilGUID)) Then
                    DBController.Instance().ReplaceGSDataset(GrainsizeDistribution.GSDataset)
                End If

            End If
        End If

        'save the classification in the table
        If Classification IsNot Nothing Then
            DBController.Instance().InsertClassification(Classification)
        End If


        'Volumetric
        DBController.Instance().InsertVolumeMess(Me)

        'save material to determine the swcc and ksat
        'swcc
        If SoilSettings_SVFlux IsNot Nothing Then
            GeneralCode.InsertMaterialSWCCIntoDB(Me)
        End If

        ' The saturated-permeability record is written only for a positive user ksat, so zero or a
        ' negative value skips it. InsertMaterialPermIntoDB below runs in every case, even when
        ' SoilSettings_SVFlux is Nothing.
        If SoilSettings_SVFlux IsNot Nothing AndAlso SoilSettings_SVFlux.ksatUser > 0 Then
            'Perm-Sat
            GeneralCode.InsertMaterialSaturatedPermeabliltyIntoDB(Me)
        End If

        GeneralCode.InsertMaterialPermIntoDB(Me)


        'save material to determine the compressibility
        CompressionHelper.SaveOneCompressionRecord(Me)

        'save material to determine the shrinkage curve
        ShrinkageHelper.SaveOneShrinkageInDB(Me, "", False)

        'save material to  k(void) ratio curve
        kVoidHelper.SaveOnekVoidRecord(Me)

        'save shear strength
        If (DBController.Instance().ReplaceOneShearStrength(Me)) Then
            ' Direct-shear data is written only after the shear-strength replace succeeds and the
            ' soil has a shear box.
            If aSlopeSoil.ShearBox IsNot Nothing Then
                DirectShearHelper.SaveOneDirectShearInDB(Me, "", False)
            End If
        End If

        'unfrozen water content curve
        UnfrozenWaterContentHelper.SaveOneUnfrozenInDB(Me, False, "")

        'specific heat
        SpecificHeatHelper.SaveOneSpecificHeatInDB(Me, False, "")

        'save material Thermal
        ThermalHelper.SaveOneThermalInDB(Me, False, "")

        'save lab data
        If (SoilData IsNot Nothing) Then

            'save lab data for swcc
            GeneralCode.InsertMaterialSWCCLabDataIntoDB(Me)

            'save lab data for ksat
            GeneralCode.InsertMaterialPermLabDataIntoDB(Me)

            'save lab data for compressibility
            CompressionHelper.InsertCompressionLabDataIntoDB(Me)
            ' Rebound lab data is stored by its own call, separate from the loading-curve
            ' compression data above it.
            CompressionHelper.InsertReboundLabDataIntoDB(Me)

            ' Same delete-then-insert pattern as the grain-size dataset, keyed by the soil's own
            ' SoilGUID.
            If DBController.Instance().DeleteShrinkageLabData(Me.SoilGUID) Then
                DBController.Instance().InsertShrinkageLabData(Me)
            End If

        End If

        Return True

    End Function

#End Region

#Region "DataBase Functions"

    ''' <summary>
    ''' Copies the parent's SoilGUID and SoilID into each child property object that exists, so
    ''' records saved for the children carry the same keys as the soil. Children that are Nothing
    ''' are skipped.
    ''' </summary>
    Public Sub UpdateSoilGUID()
        If Me Is Nothing Then
            Exit Sub
        End If

        If GrainsizeDistribution IsNot Nothing Then
            GrainsizeDistribution.SoilGUID = SoilGUID
            GrainsizeDistribution.Soil_Id = SoilID

            If GrainsizeDistribution.GSDataset IsNot Nothing Then
                For Each gsd In GrainsizeDistribution.GSDataset
                    ' Rows already holding the parent's GUID keep their current SoilID. Only rows
                    ' with a different GUID get both keys rewritten.
                    If gsd.SoilGUID <> Me.SoilGUID Then

                        gsd.SoilGUID = Me.SoilGUID
                        gsd.SoilID = Me.SoilID
                    End If

                Next
            End If
        End If
        If Classification IsNot Nothing Then
            Classification.SoilGUID = SoilGUID
            Classification.SoilID = SoilID
        End If
        If Shrinkage IsNot Nothing Then
            Shrinkage.SoilGUID = SoilGUID
            Shrinkage.Soil_ID = SoilID
        End If

        If kVoid IsNot Nothing Then
            kVoid.SoilGUID = SoilGUID
            kVoid.Soil_ID = SoilID
        End If
        If Compression IsNot Nothing Then
            Compression.SoilGUID = SoilGUID
            Compression.Soil_ID = SoilID
        End If
        If UnfrozenWaterContent IsNot Nothing Then
            UnfrozenWaterContent.SoilGUID = SoilGUID
            UnfrozenWaterContent.Soil_ID = SoilID
        End If
        If SpecificHeat IsNot Nothing Then
            SpecificHeat.SoilGUID = SoilGUID
            SpecificHeat.Soil_ID = SoilID
        End If
        ' Shear box and triaxial data sit under aSlopeSoil, so both need it to be present before
        ' their keys are set.
        If aSlopeSoil IsNot Nothing Then

            If aSlopeSoil.ShearBox IsNot Nothing Then
                aSlopeSoil.ShearBox.SoilGUID = SoilGUID
                aSlopeSoil.ShearBox.Soil_ID = SoilID
            End If
        End If
        If aSlopeSoil IsNot Nothing Then
            If aSlopeSoil.ShearTriaxial IsNot Nothing Then
                aSlopeSoil.ShearTriaxial.SoilGUID = SoilGUID
                aSlopeSoil.ShearTriaxial.Soil_ID = SoilID
            End If
        End If
        If Diffusion IsNot Nothing Then
            Diffusion.SoilGUID = SoilGUID
            Diffusion.Soil_ID = SoilID
        End If
        If Adsorption IsNot Nothing Then
            Adsorption.SoilGUID = SoilGUID
            Adsorption.Soil_ID = SoilID
        End If


    End Sub
#End Region

#Region "Decrypt Material"
    ''' <summary>
    ''' Replaces each text field with the result of DecryptString for Project_Level. Calling it a
    ''' second time passes already-decrypted text through DecryptString again.
    ''' </summary>
    Public Sub DecryptSoilInformation(Project_Level As String)

        Me.SoilName = MaterialInterface.DecryptString(Me.SoilName, Project_Level)
        Me.Description = MaterialInterface.DecryptString(Me.Description, Project_Level)
        Me.Author = MaterialInterface.DecryptString(Me.Author, Project_Level)
        Me.PaperName = MaterialInterface.DecryptString(Me.PaperName, Project_Level)
        Me.Publisher = MaterialInterface.DecryptString(Me.Publisher, Project_Level)
        Me.JournalName = MaterialInterface.DecryptString(Me.JournalName, Project_Level)

        ' The texture names are decrypted only when a classification is attached.
        If Me.Classification IsNot Nothing Then
            Me.Classification.USDA_Texture = MaterialInterface.DecryptString(Me.Classification.USDA_Texture, Project_Level)
            Me.Classification.USCS_Texture = MaterialInterface.DecryptString(Me.Classification.USCS_Texture, Project_Level)
        End If

    End Sub
#End Region
'Method to generate the hash for this single material.
    Function GenerateMaterialHASH() As Boolean
        ' Wraps only this material in an LanroRenMaterial and returns that object's result.
        Return New LanroRenMaterial With {.OneMaterial = Me}.GenerateMaterialHASH()
    End Function
    ''' <summary>
    ''' Uses the same wrapping as GenerateMaterialHASH and returns LanroRenMaterial's verification
    ''' result for this one material.
    ''' </summary>
    Function VerifyMaterialHASH() As Boolean
        Return New LanroRenMaterial With {.OneMaterial = Me}.VerifyMaterialHASH()
    End Function
End Class
End Namespace
