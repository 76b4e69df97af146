' Turns one soil material into an ordered list of SQL statement strings that write its sample
' record, station, grain-size, classification, volume-mass, hydraulic, compression, shrinkage,
' thermal, freezing, shear, transport and laboratory data. Nothing is executed here; callers
' receive the strings and run them in list order. Both methods follow one pattern: each section is
' emitted only when its source object is non-null, and each laboratory point set is emitted as a
' delete of the stored set followed by one insert per point. Replaying the list therefore replaces
' a soil's points rather than appending to them. The project ID chooses the sample table, and the
' isDistribution flag adds an UPDATE on that same table.
Option Explicit On
Option Strict On
Imports System
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports SYMENIA.HeavyMath
Imports SYMENIA.PlxMath
Imports SYMENIA.Math
Imports SYMENIA.Utility
Imports NLog
Imports SYMENIA.Logging

Namespace SVSFEModels.Materials
    Partial Public Class OneSoil

        Implements ICloneable, AcceptsVisitors

        ''' <summary>
        ''' Write SQL commands for saving database Material data into Sqlite database
        ''' </summary>
        ''' <param name="isDistribution">decide if it is distribution SQL commands</param>
        ''' <param name="aProj">One Project object</param>
        Public Function SaveOneMaterialToSVCloud(isDistribution As Boolean, aProj As RenleLor5.SV5OneProject) As List(Of String)
            ' Statements are collected in the order they must run. Each delete-set statement is
            ' added before the inserts for that set, so reordering Add calls would let the delete
            ' wipe freshly inserted rows. The method walks the property groups top to bottom:
            ' sample, station, grain size, classification, volume-mass, bitumen, SWCC and
            ' permeability, compression, shrinkage, kVoid, heat, thermal, unfrozen water, shear,
            ' adsorption, diffusion, and finally the raw lab data in SoilData.
            Dim result As New List(Of String)
            ' Instring is a shared scratch buffer. Several helpers fill it by reference, and it is
            ' reassigned before most uses so a section does not re-add text from the one before.
            Dim Instring As String = ""
            ' String.Contains is a case-sensitive substring test. A Project_ID of "X-NCHRP-01"
            ' gives True, while "nchrp" gives False. aProj and its Project_ID must be non-null, or
            ' this line throws before any statement is built.
            Dim isNCHRP As Boolean = aProj.Project_ID.Contains("NCHRP")

            ' Write the soil info.
            Instring = RenleLor5.SQLprovider.insertSoilSample(Me, True)
            ' Replace rewrites every occurrence of the table name in the generated statement. Any
            ' longer table name that begins with "SV5_SoilSampleInfo" would also be renamed.
            If (isNCHRP) Then
                Instring = Instring.Replace("SV5_SoilSampleInfo", "SV5_SoilSampleInfo_NCHRP")
            End If
            ' The sample row is always the first statement, so later statements that reference
            ' this soil's GUID follow its insert.
            result.Add(Instring)

            ' The flag update is added right after the sample insert so it acts on the row just
            ' written. In Visual Basic CInt(True) is -1, so the generated text reads SET
            ' `Distribution`=-1.
            If isDistribution Then
                If (isNCHRP) Then
                    ' The table name here must match the one chosen for the insert above;
                    ' otherwise the update would target a row that was never written.
                    Instring = "UPDATE `SV5_SoilSampleInfo_NCHRP` SET `Distribution`=" & CInt(isDistribution) & " WHERE  `Soil_GUID`=" & SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(SoilGUID, True) & " LIMIT 1;"
                Else
                    Instring = "UPDATE `SV5_SoilSampleInfo` SET `Distribution`=" & CInt(isDistribution) & " WHERE  `Soil_GUID`=" & SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(SoilGUID, True) & " LIMIT 1;"
                End If

                ' When isDistribution is False, no flag statement is emitted at all; the column is
                ' left as the insert wrote it.
                result.Add(Instring)
            End If

            'Write the station info if it is not empty
            If (Not StationGUID = Nothing AndAlso Not StationGUID = Guid.Empty) Then
                ' The station is rebuilt from its GUID and read back from the database, so the
                ' statements carry the stored station fields, not data held on this soil.
                Dim tmpStation As New RenleLor5.SV5OneStation(StationGUID)
                tmpStation.LoadFromDB()

                ' A station whose StationID is Nothing, empty, or only whitespace (Trim gives "")
                ' yields no statements, even though its GUID was set.
                If Not (tmpStation.StationID Is Nothing OrElse tmpStation.StationID.Trim = "") Then
                    ' An insert and an update for the same station are emitted back to back, in
                    ' that order.
                    result.Add(RenleLor5.SQLprovider.InsertOneStation(tmpStation, True))
                    result.Add(RenleLor5.SQLprovider.UpdateOneStation(tmpStation, True))
                End If
            End If

            'write GSD info

            If Not GrainsizeDistribution Is Nothing Then

                ' The grain-size summary statement comes from the DBController singleton rather
                ' than SQLprovider, but it is added to the same list in the same order.
                result.Add(RenleLor5.DBController.Instance().getReplaceGSDisSQL(GrainsizeDistribution, True))
                'record the dataset also
                If Not GrainsizeDistribution.GSDataset Is Nothing Then
                    ' The dataset is cleared by the grain-size object's own SoilGUID, which is the
                    ' key its items are re-added under. An empty GSDataset emits only this delete,
                    ' which removes all stored points.
                    result.Add(RenleLor5.SQLprovider.DeleteGSdataSet(GrainsizeDistribution.SoilGUID, True))
                    For Each GSitem As GrainsizeData In GrainsizeDistribution.GSDataset
                        result.Add(RenleLor5.SQLprovider.ReplaceGSdata(GSitem, True))
                    Next
                End If
            End If

            'write classificaiton info
            If Not Classification Is Nothing Then
                ' The classification statement depends on the project level, so the same soil can
                ' produce different text in different projects.
                Instring = RenleLor5.SQLprovider.insertClassification(Classification, True, aProj.Project_Level)
                ' Backslashes are doubled only in the classification text, so a stored value such
                ' as A\B is written as A\\B inside the SQL literal. No other section applies this
                ' escaping.
                If Instring.Contains("\") Then
                    Instring = Instring.Replace("\", "\\")
                End If
                result.Add(Instring)
            End If

            'write VolumeMass
            result.Add(RenleLor5.SQLprovider.insertVolumeMass(Me, True))

            'Write bitumen
            If Not Bitumen Is Nothing Then
                ' Bitumen appears only in this full method, not in the limited variant below.
                result.Add(RenleLor5.SQLprovider.insertBitumen(Bitumen, True))
            End If

            'Write the soil settings.
            If Not SoilSettings_SVFlux Is Nothing Then
                'Write the SWCC information.
                result.Add(RenleLor5.SQLprovider.InsertSWCC(Me, True))
                ' Under SoilSettings_SVFlux the base SWCC row is inserted first. Each fitting
                ' model or estimation object that exists then adds its own update against that
                ' row, keyed by SoilGUID, and a missing model leaves no statement.
                If Not SeepSWCCEstimationGeneral Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCbase(Me, True))
                End If
                If Not SeepSoilFX Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCFX(SeepSoilFX, SoilGUID, True))
                End If
                If Not SeepSoilF2PM Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCF2P(SeepSoilF2PM, SoilGUID, True))
                End If
                If Not SeepSoilFB Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCFB(SeepSoilFB, SoilGUID, True))
                End If
                If Not SeepSoilVG Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCVG(SeepSoilVG, SoilGUID, True))
                End If
                If Not SeepSoilB Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCB(SeepSoilB, SoilGUID, True))
                End If
                If Not SeepSoilVGM Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCVGM(SeepSoilVGM, SoilGUID, True))
                End If
                If Not SeepSoilG Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCG(SeepSoilG, SoilGUID, True))
                End If
                If Not SeepSoilBC Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCBC(SeepSoilBC, SoilGUID, True))
                End If
                If Not SeepSoilGF Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCGF(SeepSoilGF, SoilGUID, True))
                End If
                If Not SeepSWCCEstimationFW Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationFW(SeepSWCCEstimationFW, SoilGUID, True))
                End If
                If Not SeepSWCCEstimationGL Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationGL(SeepSWCCEstimationGL, SoilGUID, True))
                End If
                If Not SeepSWCCEstimationAP Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationAP(SeepSWCCEstimationAP, SoilGUID, True))
                End If
                If Not SeepSWCCEstimationS Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationS(SeepSWCCEstimationS, SoilGUID, True))
                End If
                If Not SeepSWCCEstimationR Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationR(SeepSWCCEstimationR, SoilGUID, True))
                End If
                If Not SeepSWCCEstimationV Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationV(SeepSWCCEstimationV, SoilGUID, True))
                End If
                If Not SeepSWCCEstimationT Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationT(SeepSWCCEstimationT, SoilGUID, True))
                End If
                If Not SeepSWCCEstimationA Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSWCCEstimationA(SeepSWCCEstimationA, SoilGUID, True))
                End If
            End If

            ' Saturated permeability needs both the flux settings and SeepSaturatedK. When either
            ' is null, neither the insert nor the Ksat update is produced.
            If Not SoilSettings_SVFlux Is Nothing AndAlso Not SeepSaturatedK Is Nothing Then
                'Write the saturated permeability information.
                result.Add(RenleLor5.SQLprovider.InsertSaturatedPermeability(Me, True))
                result.Add(RenleLor5.SQLprovider.UpdatedSaturatedKsat(Me, True))
            End If

            ' As with SWCC, the unsaturated permeability row is inserted first and each present
            ' permeability model adds an update. These updates receive the whole soil (Me) rather
            ' than the model object.
            If Not SoilSettings_SVFlux Is Nothing Then
                'Write the unsaturated permeability information.
                result.Add(RenleLor5.SQLprovider.InsertUnSaturatedKsat(Me, True))
                If Not SeepPermeabilityBC Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermBC(Me, True))
                End If
                If Not SeepPermeabilityCamp Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermCamp(Me, True))
                End If
                If Not SeepPermeabilityFX Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermFX(Me, True))
                End If
                If Not SeepPermeabilityG Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermG(Me, True))
                End If
                If Not SeepPermeabilityKunze Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermKunze(Me, True))
                End If
                If Not SeepPermeabilityLeong Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermLeong(Me, True))
                End If
                If Not SeepPermeabilityM Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermM(Me, True))
                End If
                If Not SeepPermeabilityMcamp Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermMCamp(Me, True))
                End If
                If Not SeepPermeabilityVG Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermVG(Me, True))
                End If
                If Not SeepPermeabilityF2PM Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermF2P(Me, True))
                End If
            End If

            'write compression
            If Not Compression Is Nothing Then
                ' Compression fills the buffer by reference through SaveInDB, so the buffer is
                ' cleared first. A call that writes nothing leaves an empty string in the list.
                Instring = ""
                Compression.SaveInDB(Instring, True)
                result.Add(Instring)
                ' Whenever compression data exists, the four curve-fit updates are always emitted,
                ' whether or not the soil uses each fit.
                result.Add(RenleLor5.SQLprovider.UpdateTwoSlope(Me, True))
                result.Add(RenleLor5.SQLprovider.UpdatePeltatra(Me, True))
                result.Add(RenleLor5.SQLprovider.UpdateWeibull(Me, True))
                result.Add(RenleLor5.SQLprovider.UpdatePower(Me, True))
            End If
            'write Shrinkage
            If Not Shrinkage Is Nothing Then
                Instring = ""
                ' The shrinkage helper writes its statement into Instring by reference; the buffer
                ' was reset just before.
                ShrinkageHelper.SaveOneShrinkageInDB(Me, Instring, True)

                result.Add(Instring)
                ' The estimation and hyperbolic-fit updates pass their fields one by one. Each one
                ' is emitted only when its sub-object exists, independently of the other.
                If Not Shrinkage.Shrinkage_Peltatra_Estimation Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePeltatraPTF(SoilGUID, Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_ash, Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_bsh, Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_csh,
                                                                         Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_Shrinkage_Limit, Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_air_entry_value, Shrinkage.Shrinkage_Peltatra_Estimation.Shrinkage_Estimated_Error,
                                                                         Shrinkage.Shrinkage_Peltatra_Estimation.Shrinkage_Estimated, True))
                End If

                If Not Shrinkage.Shrinkage_Hyperbolic_Fit Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateHyperbolicFit(SoilGUID, Shrinkage.Shrinkage_Hyperbolic_Fit.Ash, Shrinkage.Shrinkage_Hyperbolic_Fit.Bsh, Shrinkage.Shrinkage_Hyperbolic_Fit.Csh, Shrinkage.Shrinkage_Hyperbolic_Fit.Shrinkage_Limit,
                                                                           Shrinkage.Shrinkage_Hyperbolic_Fit.True_air_entry_value, Shrinkage.Shrinkage_Hyperbolic_Fit.Shrinkage_Error, Shrinkage.Shrinkage_Hyperbolic_Fit.Shrinkage_Source, Shrinkage.Shrinkage_Hyperbolic_Fit.Shrinkage_Fit, True))
                End If
            End If

            'write kvoid
            If Not kVoid Is Nothing Then
                Instring = ""
                ' kVoid writes its base statement through SaveInDB in the same by-reference way as
                ' compression.
                kVoid.SaveInDB(Instring, True)
                result.Add(Instring)

                If Not kVoid.Taylor_Estimation Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateTaylorEstimation(SoilGUID, kVoid.Taylor_Estimation.Coefficient, kVoid.Taylor_Estimation.Taylor_Error, kVoid.Taylor_Estimation.Predicted, True))
                End If
                ' The single-power update reads from SoilSettings_Seep_Consolidation, not from
                ' kVoid. It is still emitted only inside the kVoid block, so a soil with
                ' consolidation settings but no kVoid gets none.
                If Not SoilSettings_Seep_Consolidation Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdateSinglePower(SoilGUID, SoilSettings_Seep_Consolidation.C, SoilSettings_Seep_Consolidation.D,
                                                                        SoilSettings_Seep_Consolidation.Consoilidation_Error, SoilSettings_Seep_Consolidation.Consoilidation_Source, SoilSettings_Seep_Consolidation.Consoilidation_Fit, True))
                End If
                ' Any non-null SatKAsVrData emits the delete. The inner Count > 0 test means an
                ' empty list clears the stored lab set without inserting replacements.
                If Not SoilSettings_Seep_Consolidation Is Nothing AndAlso Not SoilSettings_Seep_Consolidation.SatKAsVrData Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.DeletekVoidLabDataSet(SoilGUID, True))
                    If Not SoilSettings_Seep_Consolidation.SatKAsVrData Is Nothing AndAlso
                        SoilSettings_Seep_Consolidation.SatKAsVrData.Count > 0 Then
                        For Each pair As SYMENIAUtilities.TimeSerialData In SoilSettings_Seep_Consolidation.SatKAsVrData
                            ' Each time-series pair becomes one row: KeyValue and VarValue are
                            ' passed as the two data columns alongside SoilGUID and SoilID.
                            result.Add(RenleLor5.SQLprovider.InsertkVoidLabData(SoilGUID, SoilID, pair.KeyValue, pair.VarValue, True))
                        Next
                    End If

                End If
            End If

            'write Heat capacity
            If Not SpecificHeat Is Nothing Then
                Instring = ""
                ' These helpers return a success flag and fill Instring by reference. A statement
                ' is added only when the helper reports success and produced non-empty text. A
                ' False return drops the section without raising an error.
                If SpecificHeatHelper.SaveOneSpecificHeatInDB(Me, True, Instring) Then
                    If Instring <> "" Then
                        result.Add(Instring)
                    End If

                End If
            End If

            'write thermal conductivity
            If Not Thermal Is Nothing Then
                Instring = ""
                ' Thermal conductivity follows the same success-and-non-empty rule as specific
                ' heat.
                If ThermalHelper.SaveOneThermalInDB(Me, True, Instring) Then
                    If Instring <> "" Then
                        result.Add(Instring)
                    End If

                End If
            End If

            'write unfrozen water content
            If Not UnfrozenWaterContent Is Nothing Then
                Instring = ""

                ' The three unfrozen-water fit updates are nested under the helper's success. If
                ' the base save fails, none of them are emitted, even when the fit objects exist.
                If UnfrozenWaterContentHelper.SaveOneUnfrozenInDB(Me, True, Instring) Then
                    If Instring <> "" Then
                        result.Add(Instring)
                    End If


                    If Not Me.UnfrozenWaterContent.Unfrozen_Black_PTF Is Nothing Then
                        With Me.UnfrozenWaterContent.Unfrozen_Black_PTF

                            ' The Black PTF update carries the fit type plus the estimated cooling
                            ' and warming values and their errors in one statement.
                            Instring = RenleLor5.SQLprovider.UpdateBlackPTF(SoilGUID, .Unfrozen_Fit_Type, .Unfrozen_Estimated_Cooling, .Unfrozen_Estimated_Cooling_Error, .Unfrozen_Estimated_Warming, .Unfrozen_Estimated_Warming_Error, True)
                            If Instring <> "" Then
                                result.Add(Instring)
                            End If
                        End With
                    End If

                    If Not Me.UnfrozenWaterContent.Unfrozen_Cooling_Fit Is Nothing Then
                        With Me.UnfrozenWaterContent.Unfrozen_Cooling_Fit
                            ' Cooling and warming fits use parallel parameter sets (afc/nfc/mfc
                            ' versus afw/nfw/mfw). Each is emitted only when its own object
                            ' exists.
                            Instring = RenleLor5.SQLprovider.UpdateCoolingFit(SoilGUID, .Cooling_Data_Source, .afc, .nfc, .mfc, .Cooling_Fit, .Cooling_Fit_Error, True)
                            If Instring <> "" Then
                                result.Add(Instring)
                            End If
                        End With
                    End If

                    If Not Me.UnfrozenWaterContent.Unfrozen_Warming_Fit Is Nothing Then
                        With Me.UnfrozenWaterContent.Unfrozen_Warming_Fit
                            Instring = RenleLor5.SQLprovider.UpdateWarmingFit(SoilGUID, .Warming_Data_Source, .afw, .nfw, .mfw, .Warming_Fit, .Warming_Fit_Error, True)
                            If Instring <> "" Then
                                result.Add(Instring)
                            End If
                        End With
                    End If

                End If
            End If

            'write DirectShear
            If Not aSlopeSoil Is Nothing AndAlso Not aSlopeSoil.ShearBox Is Nothing Then
                ' Direct shear is gated on aSlopeSoil.ShearBox, but the helper is given the whole
                ' soil and fills Instring by reference.
                If SVSFEModels.EvneRa.Common.DirectShearHelper.SaveOneDirectShearInDB(Me, Instring, True) Then
                    If Instring <> "" Then
                        result.Add(Instring)
                    End If
                End If
            End If

            'write ShearTriaxial
            If Not aSlopeSoil Is Nothing AndAlso Not aSlopeSoil.ShearTriaxial Is Nothing Then
                ' Triaxial shear uses the same success-and-non-empty rule, gated on
                ' aSlopeSoil.ShearTriaxial.
                If SVSFEModels.EvneRa.Common.ShearTriaxialHelper.SaveOneShearTriaxialInDB(Me, Instring, True) Then
                    If Instring <> "" Then
                        result.Add(Instring)
                    End If
                End If
            End If

            ' Material strength depends on aSlopeSoil.MaterialStrength and builds its statement
            ' directly from the soil.
            If Not aSlopeSoil Is Nothing AndAlso Not aSlopeSoil.MaterialStrength Is Nothing Then
                'write material strength
                Instring = RenleLor5.SQLprovider.ReplaceOneShearStrength(Me, True)
                If Instring <> "" Then
                    result.Add(Instring)
                End If
            End If

            'write adsorption
            If Not Adsorption Is Nothing Then
                ' Adsorption's replace statement is added only when non-empty.
                Instring = RenleLor5.SQLprovider.ReplaceOneAdsorption(Me, True)
                If Instring <> "" Then
                    result.Add(Instring)
                End If
            End If
            'write diffusion
            If Not Diffusion Is Nothing Then
                ' Diffusion goes through its helper with the same success-and-non-empty rule as
                ' the shear sections.
                If DiffusionHelper.SaveOneDiffusionInDB(Me, Instring, True) Then
                    If Instring <> "" Then
                        result.Add(Instring)
                    End If
                End If
            End If

            ' Inside this block, .SoilData means Me.SoilData. Each raw lab series is replaced as a
            ' whole set: one delete, then one insert per index.
            With Me

                If Not .SoilData Is Nothing Then

                    'update VG swcc lab 
                    If Not (.SoilData.VoledUserSuction Is Nothing) Then
                        ' Which insert is used depends on
                        ' SeepSWCCEstimationGeneral.WaterContent_Type, so that object must be
                        ' non-null whenever VoledUserSuction is set. In both branches the loop
                        ' count comes from the water-content list and suction is read at the same
                        ' index. The suction list must therefore be at least as long: for example,
                        ' three VWC values need three suction values.
                        result.Add(RenleLor5.SQLprovider.DeleteSWCCLabDataSet(SoilGUID, True))
                        If Me.SeepSWCCEstimationGeneral.WaterContent_Type = SVFlux.SWCCEstimation.WATER_CONTENT_TYPE.VWC Then
                            ' VWC branch: each row pairs VoledUserSuction(i) with
                            ' VoledWater_Content(i).
                            For i As Integer = 0 To .SoilData.VoledWater_Content.Count - 1
                                result.Add(RenleLor5.SQLprovider.insertSWCCLabDataVWC(SoilGUID, SoilID, .SoilData.VoledUserSuction(i), .SoilData.VoledWater_Content(i), True))
                            Next
                        Else
                            ' GWC branch: the same suction list is paired with GravWater_Content
                            ' instead.
                            For i As Integer = 0 To .SoilData.GravWater_Content.Count - 1
                                result.Add(RenleLor5.SQLprovider.insertSWCCLabDataGWC(SoilGUID, SoilID, .SoilData.VoledUserSuction(i), .SoilData.GravWater_Content(i), True))
                            Next
                        End If

                    End If

                    'update VG perm lab data
                    If (Not .SoilData.HydeUserSuction Is Nothing) AndAlso (Not .SoilData.HydeUserConductivity Is Nothing) Then
                        ' Permeability lab points need both lists. The loop follows
                        ' HydeUserSuction's count, so conductivity must have at least as many
                        ' entries.
                        result.Add(RenleLor5.SQLprovider.DeletePermLabDataSet(SoilGUID, True))
                        For i As Integer = 0 To .SoilData.HydeUserSuction.Count - 1
                            result.Add(RenleLor5.SQLprovider.insertPermLabData(SoilGUID, SoilID, .SoilData.HydeUserSuction(i), .SoilData.HydeUserConductivity(i), True))
                        Next
                    End If

                    'update compression lab data
                    If (Not .SoilData.ComtNet_Normal_Stress Is Nothing) AndAlso (Not .SoilData.ComtVoid_Ratio Is Nothing) Then
                        ' Compression lab points pair net normal stress with void ratio; the loop
                        ' count comes from the stress list.
                        result.Add(RenleLor5.SQLprovider.DeleteCompressionLabDataSet(SoilGUID, True))
                        For i As Integer = 0 To .SoilData.ComtNet_Normal_Stress.Count - 1
                            result.Add(RenleLor5.SQLprovider.InsertCompressionLabData(SoilGUID, SoilID, .SoilData.ComtNet_Normal_Stress(i), .SoilData.ComtVoid_Ratio(i), True))
                        Next
                    End If

                    'update rebound lab data
                    If (Not .SoilData.RebtNet_Normal_Stress Is Nothing) AndAlso (Not .SoilData.RebtVoid_Ratio Is Nothing) Then
                        ' Rebound data mirrors the compression set, using its own stress and
                        ' void-ratio lists and its own delete.
                        result.Add(RenleLor5.SQLprovider.DeleteReboundLabDataSet(SoilGUID, True))
                        For i As Integer = 0 To .SoilData.RebtNet_Normal_Stress.Count - 1
                            result.Add(RenleLor5.SQLprovider.InsertReboundLabData(SoilGUID, SoilID, .SoilData.RebtNet_Normal_Stress(i), .SoilData.RebtVoid_Ratio(i), True))
                        Next
                    End If

                    'update shrinkage lab data
                    If (Not .SoilData.shreGWC Is Nothing) AndAlso (Not .SoilData.shreVoid_Ratio Is Nothing) Then
                        ' For shrinkage, the loop count comes from shreVoid_Ratio, while shreGWC
                        ' is read at the same index, so GWC must be at least as long.
                        result.Add(RenleLor5.SQLprovider.DeleteShrinkageLabDataSet(SoilGUID, True))
                        For i As Integer = 0 To .SoilData.shreVoid_Ratio.Count - 1
                            result.Add(RenleLor5.SQLprovider.InsertShrinkageLabData(SoilGUID, SoilID, .SoilData.shreGWC(i), .SoilData.shreVoid_Ratio(i), True))
                        Next
                    End If

                    'update unfrozen cooling lab data
                    If (Not .SoilData.frocTemperature Is Nothing) AndAlso (Not .SoilData.frocUnfrozen_VWC Is Nothing) Then
                        ' Cooling and warming unfrozen-water sets are deleted and rewritten
                        ' separately. Each loop is bounded by its temperature list.
                        result.Add(RenleLor5.SQLprovider.DeleteUnfrozenCoolingLabDataSet(SoilGUID, True))
                        For i As Integer = 0 To .SoilData.frocTemperature.Count - 1
                            result.Add(RenleLor5.SQLprovider.InsertUnfrozenCoolingLabData(SoilGUID, SoilID, .SoilData.frocTemperature(i), .SoilData.frocUnfrozen_VWC(i), True))
                        Next
                    End If

                    'update unfrozen warming lab data
                    If (Not .SoilData.frowTemperature Is Nothing) AndAlso (Not .SoilData.frowUnfrozen_VWC Is Nothing) Then
                        result.Add(RenleLor5.SQLprovider.DeleteUnfrozenWarmingLabDataSet(SoilGUID, True))
                        For i As Integer = 0 To .SoilData.frowTemperature.Count - 1
                            result.Add(RenleLor5.SQLprovider.InsertUnfrozenWarmingLabData(SoilGUID, SoilID, .SoilData.frowTemperature(i), .SoilData.frowUnfrozen_VWC(i), True))
                        Next
                    End If


                    'update direct shear lab data
                    If (Not .SoilData.directShearData Is Nothing) Then
                        ' Direct shear and triaxial entries are passed as whole items to the
                        ' insert builder, one statement per item after the delete.
                        result.Add(RenleLor5.SQLprovider.DeleteDirectShearLabDataSet(SoilGUID, True))
                        For index As Integer = 0 To .SoilData.directShearData.Count - 1
                            result.Add(RenleLor5.SQLprovider.InsertDirectShearLabData(.SoilData.directShearData.Item(index), SoilGUID, SoilID, True))
                        Next
                    End If

                    'update shear triaxial
                    If (Not .SoilData.shearTriaxialData Is Nothing) Then
                        result.Add(RenleLor5.SQLprovider.DeleteShearTriaxialLabDataSet(SoilGUID, True))
                        For index As Integer = 0 To .SoilData.shearTriaxialData.Count - 1
                            result.Add(RenleLor5.SQLprovider.InsertShearTriaxialLabData(.SoilData.shearTriaxialData.Item(index), SoilGUID, SoilID, True))
                        Next
                    End If


                    'write adsorption 
                    If (Not .SoilData.adsConcentration Is Nothing) AndAlso (Not .SoilData.adsSoluteSorbed Is Nothing) AndAlso (Not .SoilData.adsSuction Is Nothing) Then
                        ' All three adsorption lists must be present. The loop follows
                        ' adsConcentration, and each row passes concentration, suction, then
                        ' sorbed amount, which is not the order of the null checks above.
                        result.Add(RenleLor5.SQLprovider.DeleteAdsorptionLabDataSet(SoilGUID, True))
                        For i As Integer = 0 To .SoilData.adsConcentration.Count - 1
                            result.Add(RenleLor5.SQLprovider.InsertAdsorptionLabData(SoilGUID, SoilID, .SoilData.adsConcentration(i), .SoilData.adsSuction(i), .SoilData.adsSoluteSorbed(i), True))
                        Next
                    End If

                    'write diffusion 
                    If (Not .SoilData.difeSuction Is Nothing) AndAlso (Not .SoilData.difeDe Is Nothing) Then
                        ' Diffusion points pair suction with the De value, with the loop bounded
                        ' by the suction list.
                        result.Add(RenleLor5.SQLprovider.DeleteDiffusionLabDataSet(SoilGUID, True))
                        For i As Integer = 0 To .SoilData.difeSuction.Count - 1
                            result.Add(RenleLor5.SQLprovider.InsertDiffusionLabData(SoilGUID, SoilID, .SoilData.difeSuction(i), .SoilData.difeDe(i), True))
                        Next
                    End If

                    'Write thermal
                    If (Not .SoilData.theeSuction Is Nothing) AndAlso (Not .SoilData.theeThermal_Conductivity Is Nothing) Then
                        ' Thermal lab points pair suction with thermal conductivity, with the loop
                        ' bounded by the suction list.
                        result.Add(RenleLor5.SQLprovider.DeleteThermalLabDataSet(SoilGUID, True))
                        For i As Integer = 0 To .SoilData.theeSuction.Count - 1
                            result.Add(RenleLor5.SQLprovider.InsertThermalLabData(SoilGUID, SoilID, .SoilData.theeSuction(i), .SoilData.theeThermal_Conductivity(i), True))
                        Next
                    End If

                End If


            End With


            ' The list may hold empty strings from the by-reference helpers whose output is not
            ' checked; callers receive it as built.
            Return result

        End Function


        ''' <summary>
        ''' Write SQL commands for saving NCHRP (Limited) Material data into Sqlite database
        ''' </summary>
        ''' <param name="isDistribution">decide if it is distribution SQL commands</param>
        ''' <param name="aProj">One Project object</param>
        Public Function SaveOneMaterialToSVCloudNCHRP(isDistribution As Boolean, aProj As RenleLor5.SV5OneProject) As List(Of String)
            ' Limited variant of the method above, following the same order and gating. It emits
            ' the sample row and distribution flag, grain size, classification, volume-mass, the
            ' SWCC base row, permeability, and only the SWCC and permeability lab sets. There is
            ' no station, bitumen, compression, shrinkage, thermal, freezing, shear, adsorption or
            ' diffusion output.
            Dim result As New List(Of String)
            Dim Instring As String = ""
            ' As above, aProj.Project_ID must be non-null, and the case-sensitive substring test
            ' chooses the "_NCHRP" table variant.
            Dim isNCHRP As Boolean = aProj.Project_ID.Contains("NCHRP")
            ' Write the soil info.
            Instring = RenleLor5.SQLprovider.insertSoilSample(Me, True)
            If (isNCHRP) Then
                Instring = Instring.Replace("SV5_SoilSampleInfo", "SV5_SoilSampleInfo_NCHRP")
            End If
            result.Add(Instring)

            ' CInt(True) again produces -1 in the generated SET clause.
            If isDistribution Then
                If (isNCHRP) Then
                    Instring = "UPDATE `SV5_SoilSampleInfo_NCHRP` SET `Distribution`=" & CInt(isDistribution) & " WHERE  `Soil_GUID`=" & SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(SoilGUID, True) & " LIMIT 1;"
                Else
                    Instring = "UPDATE `SV5_SoilSampleInfo` SET `Distribution`=" & CInt(isDistribution) & " WHERE  `Soil_GUID`=" & SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(SoilGUID, True) & " LIMIT 1;"
                End If
                result.Add(Instring)
            End If

            'write GSD info

            If Not GrainsizeDistribution Is Nothing Then

                result.Add(RenleLor5.DBController.Instance().getReplaceGSDisSQL(GrainsizeDistribution, True))
                'record the dataset also
                If Not GrainsizeDistribution.GSDataset Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.DeleteGSdataSet(GrainsizeDistribution.SoilGUID, True))
                    For Each GSitem As GrainsizeData In GrainsizeDistribution.GSDataset
                        result.Add(RenleLor5.SQLprovider.ReplaceGSdata(GSitem, True))
                    Next
                End If
            End If

            'write classificaiton info
            If Not Classification Is Nothing Then
                ' Classification text gets the same backslash doubling as in the full method, for
                ' example A\B becomes A\\B.
                Instring = RenleLor5.SQLprovider.insertClassification(Classification, True, aProj.Project_Level)
                If Instring.Contains("\") Then
                    Instring = Instring.Replace("\", "\\")
                End If
                result.Add(Instring)
            End If

            'write VolumeMass
            result.Add(RenleLor5.SQLprovider.insertVolumeMass(Me, True))

            'Write the soil settings.
            If Not SoilSettings_SVFlux Is Nothing Then
                'Write the SWCC information.
                result.Add(RenleLor5.SQLprovider.InsertSWCC(Me, True))
                If Not SeepSWCCEstimationGeneral Is Nothing Then
                    ' Here a single UpdateSWCC statement is emitted instead of UpdateSWCCbase
                    ' followed by per-model updates, so individual SWCC model objects are not
                    ' written by this variant.
                    result.Add(RenleLor5.SQLprovider.UpdateSWCC(Me, True))

                End If

            End If

            ' Saturated and unsaturated permeability sections are the same as in the full method,
            ' including every per-model update.
            If Not SoilSettings_SVFlux Is Nothing AndAlso Not SeepSaturatedK Is Nothing Then
                'Write the saturated permeability information.
                result.Add(RenleLor5.SQLprovider.InsertSaturatedPermeability(Me, True))
                result.Add(RenleLor5.SQLprovider.UpdatedSaturatedKsat(Me, True))
            End If

            If Not SoilSettings_SVFlux Is Nothing Then
                'Write the unsaturated permeability information.
                result.Add(RenleLor5.SQLprovider.InsertUnSaturatedKsat(Me, True))
                If Not SeepPermeabilityBC Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermBC(Me, True))
                End If
                If Not SeepPermeabilityCamp Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermCamp(Me, True))
                End If
                If Not SeepPermeabilityFX Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermFX(Me, True))
                End If
                If Not SeepPermeabilityG Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermG(Me, True))
                End If
                If Not SeepPermeabilityKunze Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermKunze(Me, True))
                End If
                If Not SeepPermeabilityLeong Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermLeong(Me, True))
                End If
                If Not SeepPermeabilityM Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermM(Me, True))
                End If
                If Not SeepPermeabilityMcamp Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermMCamp(Me, True))
                End If
                If Not SeepPermeabilityVG Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermVG(Me, True))
                End If
                If Not SeepPermeabilityF2PM Is Nothing Then
                    result.Add(RenleLor5.SQLprovider.UpdatePermF2P(Me, True))
                End If
            End If


            With Me

                If Not .SoilData Is Nothing Then

                    'update VG swcc lab 
                    If Not (.SoilData.VoledUserSuction Is Nothing) Then
                        result.Add(RenleLor5.SQLprovider.DeleteSWCCLabDataSet(SoilGUID, True))
                        ' SeepSWCCEstimationGeneral must be non-null when suction data exists,
                        ' because its WaterContent_Type picks the VWC or GWC insert. The loops are
                        ' bounded by the water-content list, as in the full method.
                        If Me.SeepSWCCEstimationGeneral.WaterContent_Type = SVFlux.SWCCEstimation.WATER_CONTENT_TYPE.VWC Then
                            For i As Integer = 0 To .SoilData.VoledWater_Content.Count - 1
                                result.Add(RenleLor5.SQLprovider.insertSWCCLabDataVWC(SoilGUID, SoilID, .SoilData.VoledUserSuction(i), .SoilData.VoledWater_Content(i), True))
                            Next
                        Else
                            For i As Integer = 0 To .SoilData.GravWater_Content.Count - 1
                                result.Add(RenleLor5.SQLprovider.insertSWCCLabDataGWC(SoilGUID, SoilID, .SoilData.VoledUserSuction(i), .SoilData.GravWater_Content(i), True))
                            Next
                        End If

                    End If

                    'update VG perm lab data
                    If (Not .SoilData.HydeUserSuction Is Nothing) AndAlso (Not .SoilData.HydeUserConductivity Is Nothing) Then
                        ' Permeability lab points are replaced as a set; HydeUserConductivity must
                        ' be at least as long as HydeUserSuction.
                        result.Add(RenleLor5.SQLprovider.DeletePermLabDataSet(SoilGUID, True))
                        For i As Integer = 0 To .SoilData.HydeUserSuction.Count - 1
                            result.Add(RenleLor5.SQLprovider.insertPermLabData(SoilGUID, SoilID, .SoilData.HydeUserSuction(i), .SoilData.HydeUserConductivity(i), True))
                        Next
                    End If

                End If


            End With


            ' Only the statements above are returned; any other lab series in SoilData is left
            ' untouched in the database by this variant.
            Return result

        End Function

    End Class

End Namespace
