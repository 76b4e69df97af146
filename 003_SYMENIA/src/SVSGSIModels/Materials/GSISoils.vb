Namespace SVSGSIModels.Materials
    ''' <summary>
    ''' One tabulated function. PointXs and PointYs are parallel lists that GSIDataPtsTOSVDataPts
    ''' reads pair by pair. EstMethod is matched as a string in MatchGSISoilsTOSVSoils.
    ''' </summary>
    Public Class GSISoilFn
        Private _id As Integer
        Public Property ID() As Integer
            Get
                Return _id
            End Get
            Set(ByVal value As Integer)
                _id = value
            End Set
        End Property

        Private _name As String
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        ''' <summary>
        ''' No initializer, so this stays Nothing until set. GSIDataPtsTOSVDataPts copies it with
        ''' New List(Of Double)(...), which throws ArgumentNullException if the function object
        ''' exists but this list was never assigned.
        ''' </summary>
        Private _pointXs As List(Of Double)
        Public Property PointXs() As List(Of Double)
            Get
                Return _pointXs
            End Get
            Set(ByVal value As List(Of Double))
                _pointXs = value
            End Set
        End Property

        Private _pointYs As List(Of Double)
        Public Property PointYs() As List(Of Double)
            Get
                Return _pointYs
            End Get
            Set(ByVal value As List(Of Double))
                _pointYs = value
            End Set
        End Property

        ''' <summary>
        ''' Starts empty. MatchGSISoilsTOSVSoils skips the permeability-method mapping while it is
        ''' empty, so the new soil keeps the method from its setup.
        ''' </summary>
        Private _estMethod As String = ""
        Public Property EstMethod() As String
            Get
                Return _estMethod
            End Get
            Set(ByVal value As String)
                _estMethod = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Turns each GSISoil record into a new OneSoil and appends it to the data source's
    ''' SoilInfoList. curSVSoil is state shared by every private helper. MatchGSISoilsTOSVSoils sets
    ''' it at the top of each pass, so the helpers are only meaningful when called from inside that
    ''' loop.
    ''' </summary>
    Public Class GSISoilMatcher
        ''' <summary>
        ''' This initial empty list is replaced by the constructor argument. The matcher then works
        ''' on the caller's list itself, not a copy.
        ''' </summary>
        Private GSISoilList As New List(Of GSISoil)
        ''' <summary>
        ''' The material currently being built. The helpers read and write it instead of taking it
        ''' as a parameter.
        ''' </summary>
        Private curSVSoil As SYMENIA.SVSFEModels.Materials.OneSoil
        Private svDataSource As SVSFEModels.SYMENIAFrontEndModelSource

        ''' <summary>
        ''' Both arguments are stored as references. Changes made during matching, such as a renamed
        ''' GSISoil.Name, are visible to the caller afterwards.
        ''' </summary>
        Public Sub New(ByVal inGSISoilList As List(Of GSISoil), ByVal theSource As SVSFEModels.SYMENIAFrontEndModelSource)

            GSISoilList = inGSISoilList
            svDataSource = theSource

        End Sub

        ''' <summary>
        ''' For every non-Nothing record, the fixed order is: create the soil, run setup, assign
        ''' index and name, strength model and color, copy data points, then fill each module's
        ''' settings. The soil is added to SoilInfoList only at the end. A failed setup skips just
        ''' that record, but an exception ends the whole loop.
        ''' </summary>
        Public Sub MatchGSISoilsTOSVSoils()
            Try
                For gsiindex As Integer = 0 To (GSISoilList.Count - 1) Step 1
                    Dim GSISoil As GSISoil = GSISoilList(gsiindex)
                    ' Nothing entries are skipped without a message. No soil is created for them.
                    If GSISoil Is Nothing Then
                        Continue For
                    End If

                    'Create a new material.
                    curSVSoil = New SYMENIA.SVSFEModels.Materials.OneSoil(svDataSource)
                    ' SoilData must exist before NewSoilSetup and before GSIDataPtsTOSVDataPts
                    ' writes the suction, conductivity and air lists into it.
                    curSVSoil.SoilData = New SYMENIA.SVSFEModels.SVUnsat.FunctionsBase.Soil_Data()
                    ' When setup reports failure, the user is told and the record is skipped. The
                    ' half-built soil is never added to SoilInfoList.
                    If SYMENIA.SVSFEModels.GeneralCode.NewSoilSetup(svDataSource, curSVSoil) = False Then
                        MessageBox.Show("Error in creating a new soil.", "GSI Soil Import Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Continue For
                    End If
                    ' The index comes from the data source so it stays distinct among that
                    ' source's materials.
                    curSVSoil.SoilIndex = svDataSource.GetUniqueIndexID()

                    ' On a clash, the name is incremented once and written back to the GSISoil
                    ' record. The soil then takes that new name below.
                    If svDataSource.duplicateMaterialName(curSVSoil, GSISoil.Name) Then
                        GSISoil.Name = SYMENIAUtilities.Miscelllaneous.IncrementFileName(GSISoilList(gsiindex).Name)
                    End If

                    ' Give the material a name.
                    curSVSoil.SoilName = GSISoil.Name

                    ' The strength index is set before InitializeMaterial. MatchSlopeWToEvneRa
                    ' later branches on it to decide which strength fields to fill.
                    curSVSoil.MaterialStrengthIndex = GSISoil.SlopeModel
                    SYMENIA.SVSFEModels.EvneRa.Common.MaterialStrength.InitializeMaterial(curSVSoil, svDataSource.GlobalModelSettings.UnitType)
                    ' CUSTOM_COLOR makes the soil use CustomColor, copied from the record, rather
                    ' than a palette color.
                    curSVSoil.FillColorName = SYMENIA.SVSFEModels.SOIL_COLOR.CUSTOM_COLOR
                    curSVSoil.CustomColor = GSISoil.Color

                    ' Data points are copied before the module blocks. MatchAirWToSVAirFlow runs
                    ' afterwards and can replace the air permeability method set here.
                    GSIDataPtsTOSVDataPts(GSISoil)
                    ' Every module block below is guarded by a Nothing check. Only settings
                    ' objects that exist on the new soil receive imported values.
                    If Not curSVSoil.SoilSettings_SVFlux Is Nothing Then
                        curSVSoil.SoilSettings_SVFlux.ksatUser = GSISoil.HdyKSat
                        curSVSoil.SoilSettings_SVFlux.mv = GSISoil.MV
                        If GSISoil.HydKFn IsNot Nothing Then
                            If GSISoil.HydKFn.EstMethod <> "" Then
                                ' "PeltatraXing" maps to PeltatraAndXing and "VanGenuchten" maps
                                ' to VanGenuchtenAndMualem. Any other non-empty string only shows
                                ' a warning and leaves permMethod unchanged.
                                Select Case GSISoil.HydKFn.EstMethod
                                    Case "PeltatraXing"
                                        curSVSoil.SoilSettings_SVFlux.permMethod = SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.PERM_METHOD.PeltatraAndXing
                                    Case "VanGenuchten"
                                        curSVSoil.SoilSettings_SVFlux.permMethod = SYMENIA.SVSFEModels.Materials.SVFlux.Permeability.PERM_METHOD.VanGenuchtenAndMualem
                                    Case Else
                                        MessageBox.Show("Unsupported SEEP/W Estmation Method", "Estation Method", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                End Select
                            End If
                        End If
                    End If
                    If curSVSoil.SoilSettings_CHEMFLUX IsNot Nothing Then
                        ' Zero is accepted for both dispersivities. Negative values leave the
                        ' soil's existing LDisp and TDisp in place.
                        If GSISoil.LongDisp >= 0 Then
                            curSVSoil.SoilSettings_CHEMFLUX.LDisp = GSISoil.LongDisp
                        End If
                        If GSISoil.TransDisp >= 0 Then
                            curSVSoil.SoilSettings_CHEMFLUX.TDisp = GSISoil.TransDisp
                        End If
                        ' This writes a model-wide setting, narrowed to Single, not a per-soil
                        ' one. With several soils, the last one that has a positive DryDensity
                        ' decides the value.
                        If GSISoil.DryDensity > 0 Then
                            Me.svDataSource.GlobalModelSettings.ChemModelSettings.AquFluidDensity = CSng(GSISoil.DryDensity)
                        End If
                        ' Only a positive half-life replaces the soil's existing
                        ' dissolvedHalfLife.
                        If GSISoil.DecayHalfLife > 0 Then
                            curSVSoil.SoilSettings_CHEMFLUX.dissolvedHalfLife = GSISoil.DecayHalfLife
                        End If

                    End If
                    If curSVSoil.SoilSettings_SVHeat IsNot Nothing Then
                        Call MatchTempWToSVHeat(GSISoil)
                    End If
                    If curSVSoil.SoilSettings_AIRFLOW IsNot Nothing Then
                        Call MatchAirWToSVAirFlow(GSISoil)
                    End If
                    If curSVSoil.aSlopeSoil IsNot Nothing Then
                        Call MatchSlopeWToEvneRa(GSISoil)
                    End If
                    If curSVSoil.SoilSettings_SVSolid IsNot Nothing Then
                        Call MatchSlopeWToSVSolid(GSISoil)
                    End If

                    ' The soil is appended only after all module settings are filled.
                    Me.svDataSource.SoilInfoList.Add(curSVSoil)

                Next

            Catch ex As Exception
                ' The full exception text is shown. Soils added in earlier passes stay in
                ' SoilInfoList; the rest of the list is not processed.
                MessageBox.Show(ex.ToString(), "Match GSI Soils to RenleLor Soils Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Copies the imported point lists into new lists, so later edits to a GSISoilFn do not
        ''' reach the soil's data. The thermal and air data are applied only when the matching
        ''' module settings exist.
        ''' </summary>
        Private Sub GSIDataPtsTOSVDataPts(ByVal inGSISoil As GSISoil)
            If inGSISoil.HydKFn IsNot Nothing Then
                curSVSoil.SoilData.HydeUserSuction = New List(Of Double)(inGSISoil.HydKFn.PointXs)
                curSVSoil.SoilData.HydeUserConductivity = New List(Of Double)(inGSISoil.HydKFn.PointYs)
            End If
            If inGSISoil.HydVolWCFn IsNot Nothing Then
                curSVSoil.SoilData.VoledUserSuction = New List(Of Double)(inGSISoil.HydVolWCFn.PointXs)
                curSVSoil.SoilData.VoledWater_Content = New List(Of Double)(inGSISoil.HydVolWCFn.PointYs)
            End If
            If inGSISoil.KFnTemp IsNot Nothing Then
                If curSVSoil.SoilSettings_SVHeat IsNot Nothing Then
                    ' The loop is sized by PointXs and indexes PointYs at the same position, so
                    ' PointYs needs at least as many entries. Example: three X and three Y values
                    ' give three AddConductivityData calls.
                    For index As Integer = 0 To inGSISoil.KFnTemp.PointXs.Count - 1
                        curSVSoil.SoilSettings_SVHeat.ThermalCondProperties.DataBasedConductivity.AddConductivityData(inGSISoil.KFnTemp.PointXs(index), inGSISoil.KFnTemp.PointYs(index))
                    Next
                    ' The conductivity method is switched to laboratory data after the points are
                    ' added, even when the point list is empty.
                    curSVSoil.SoilSettings_SVHeat.ThermalCondProperties.CondMethod = SYMENIA.SVSFEModels.Materials.SVHeat.COND_METHOD.LaboratoryData
                End If
            End If
            If inGSISoil.AirKFn IsNot Nothing Then
                If curSVSoil.SoilSettings_AIRFLOW IsNot Nothing Then
                    If curSVSoil.SoilSettings_AIRFLOW Is Nothing Then
                        curSVSoil.SoilSettings_AIRFLOW = New SYMENIA.SVSFEModels.Materials.SVAirFlow.SOIL_AIRFLOW()
                    End If
                    ' This sets the data-based air permeability. When the data source has SVFlux,
                    ' MatchAirWToSVAirFlow later replaces AirPermMethod with EstimatedByHydroPerm;
                    ' the copied lists remain in SoilData.
                    curSVSoil.SoilSettings_AIRFLOW.kaDataFOV = SYMENIA.SVSFEModels.Materials.SVAirFlow.DATA_FOV.SA
                    curSVSoil.SoilData.AirUserVar = New List(Of Double)(inGSISoil.AirKFn.PointXs)
                    curSVSoil.SoilData.AirUserKa = New List(Of Double)(inGSISoil.AirKFn.PointYs)
                    curSVSoil.SoilSettings_AIRFLOW.AirPermProperties.AirPermMethod = SYMENIA.SVSFEModels.Materials.SVAirFlow.AIR_PERM_METHOD.Data
                End If
            End If

        End Sub

        ''' <summary>
        ''' Each thermal value is nullable and applied only when present and greater than zero.
        ''' Either positive specific heat alone switches HCMethod to constant.
        ''' </summary>
        Private Sub MatchTempWToSVHeat(ByVal inGSISoil As GSISoil)
            If inGSISoil.KUnfrozen IsNot Nothing Then
                If inGSISoil.KUnfrozen > 0 Then
                    curSVSoil.SoilSettings_SVHeat.ThermalCondProperties.ConstantConduct.UnfrozenLamba = inGSISoil.KUnfrozen.Value
                End If
            End If
            If inGSISoil.KFrozen IsNot Nothing Then
                If inGSISoil.KFrozen > 0 Then
                    curSVSoil.SoilSettings_SVHeat.ThermalCondProperties.ConstantConduct.FrozenLamba = inGSISoil.KFrozen.Value
                End If
            End If
            If inGSISoil.UnfrozenSpecHeat IsNot Nothing Then
                If inGSISoil.UnfrozenSpecHeat > 0 Then
                    curSVSoil.SoilSettings_SVHeat.SoilHCProperties.HCMethod = SYMENIA.SVSFEModels.Materials.SVHeat.C_FORMULATION.constant
                    curSVSoil.SoilSettings_SVHeat.SoilHCProperties.ConstantHC.UnfrozenSoilVHC = inGSISoil.UnfrozenSpecHeat.Value
                End If
            End If
            If inGSISoil.FrozenSpecHeat IsNot Nothing Then
                If inGSISoil.FrozenSpecHeat > 0 Then
                    curSVSoil.SoilSettings_SVHeat.SoilHCProperties.HCMethod = SYMENIA.SVSFEModels.Materials.SVHeat.C_FORMULATION.constant
                    curSVSoil.SoilSettings_SVHeat.SoilHCProperties.ConstantHC.FrozenSoilVHC = inGSISoil.FrozenSpecHeat.Value
                End If
            End If

        End Sub

        ''' <summary>
        ''' KRatio and KDirection are copied on every call. With SVFlux present, air permeability is
        ''' estimated from the hydraulic value instead, overriding the Data method set in
        ''' GSIDataPtsTOSVDataPts.
        ''' </summary>
        Private Sub MatchAirWToSVAirFlow(ByVal inGSISoil As GSISoil)
            curSVSoil.SoilSettings_AIRFLOW.kyratio = inGSISoil.KRatio
            curSVSoil.SoilSettings_AIRFLOW.alpha = inGSISoil.KDirection
            If svDataSource.HasSVFlux Then
                curSVSoil.SoilSettings_SVFlux.ksatUser = inGSISoil.HdyKSat
                curSVSoil.SoilSettings_AIRFLOW.AirPermProperties.AirPermMethod = SYMENIA.SVSFEModels.Materials.SVAirFlow.AIR_PERM_METHOD.EstimatedByHydroPerm
                ' This reads back the ksatUser value assigned two lines above, so SatHydroPerm
                ' equals the record's HdyKSat.
                curSVSoil.SoilSettings_AIRFLOW.AirPermProperties.SatHydroPerm = curSVSoil.SoilSettings_SVFlux.ksatUser
            End If
            curSVSoil.SoilSettings_General.satVWC = inGSISoil.SatVWC.Value

        End Sub

        ''' <summary>
        ''' Each value is applied only when it is present and the soil's strength index selects the
        ''' model it belongs to. Values for other models are ignored. Mohr_Coulomb uses unit weight,
        ''' c and phi; Anisotropic_Strength uses ch, cv, Phih, Phiv, theta and unit weight;
        ''' Vertical_Stress_Ratio uses the ratio and minimum strength.
        ''' </summary>
        Private Sub MatchSlopeWToEvneRa(ByVal inGSISoil As GSISoil)
            If inGSISoil.unitWeight IsNot Nothing AndAlso curSVSoil.MaterialStrengthIndex = SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                curSVSoil.SoilSettings_General.UnitWeight = inGSISoil.unitWeight.Value
            End If
            If inGSISoil.Cohension IsNot Nothing AndAlso curSVSoil.MaterialStrengthIndex = SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                curSVSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.c = inGSISoil.Cohension.Value
                curSVSoil.SoilSettings_General.Cohesion = inGSISoil.Cohension.Value
            End If
            If inGSISoil.phi IsNot Nothing AndAlso curSVSoil.MaterialStrengthIndex = SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                curSVSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai = inGSISoil.phi.Value
                ' This only warns. Phi is still stored: for phi = 50 the message appears, and both
                ' Phai and FrictionAngle become 50.
                Phi_isLargerThan_45(inGSISoil.phi.Value)
                curSVSoil.SoilSettings_General.FrictionAngle = inGSISoil.phi.Value
            End If
            If inGSISoil.Cohesion1 IsNot Nothing AndAlso curSVSoil.MaterialStrengthIndex = SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                curSVSoil.aSlopeSoil.MaterialStrength.Anisotropic.ch = inGSISoil.Cohesion1.Value
            End If
            If inGSISoil.Cohesion2 IsNot Nothing AndAlso curSVSoil.MaterialStrengthIndex = SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                curSVSoil.aSlopeSoil.MaterialStrength.Anisotropic.cv = inGSISoil.Cohesion2.Value
            End If
            If inGSISoil.FrictionAngle1 IsNot Nothing AndAlso curSVSoil.MaterialStrengthIndex = SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                curSVSoil.aSlopeSoil.MaterialStrength.Anisotropic.Phih = inGSISoil.FrictionAngle1.Value
            End If
            If inGSISoil.FrictionAngle2 IsNot Nothing AndAlso curSVSoil.MaterialStrengthIndex = SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                curSVSoil.aSlopeSoil.MaterialStrength.Anisotropic.Phiv = inGSISoil.FrictionAngle2.Value
            End If
            If inGSISoil.Angle IsNot Nothing AndAlso curSVSoil.MaterialStrengthIndex = SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                curSVSoil.aSlopeSoil.MaterialStrength.Anisotropic.theta = inGSISoil.Angle.Value
            End If
            If inGSISoil.unitWeight IsNot Nothing AndAlso curSVSoil.MaterialStrengthIndex = SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                curSVSoil.SoilSettings_General.UnitWeight = inGSISoil.unitWeight.Value
            End If
            If inGSISoil.TauSigmaRatio IsNot Nothing AndAlso curSVSoil.MaterialStrengthIndex = SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                curSVSoil.aSlopeSoil.MaterialStrength.VerticalStressRatio.Ratio = inGSISoil.TauSigmaRatio.Value
                curSVSoil.aSlopeSoil.MaterialStrength.VerticalStressRatio.sngMinStrength = inGSISoil.MinStrength.Value

            End If

        End Sub

        ''' <summary>
        ''' The check is strict. Exactly 45 passes silently; 45.1 shows the warning.
        ''' </summary>
        Private Sub Phi_isLargerThan_45(ByVal Value As Double)
            If Value > 45 Then
                MessageBox.Show(GlobalSettings.Language.Translate("TR_ErrorValueMustBeLessThanOrEqualTo{param1}", "45"), GlobalSettings.Language.Translate("Phi"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Sub
        ''' <summary>
        ''' Runs after MatchSlopeWToEvneRa, so a present GravityLoad overwrites any unit weight set
        ''' there.
        ''' </summary>
        Private Sub MatchSlopeWToSVSolid(ByVal inGSISoil As GSISoil)
            If inGSISoil.GravityLoad IsNot Nothing Then
                curSVSoil.SoilSettings_General.UnitWeight = inGSISoil.GravityLoad.Value
            End If
            ' YoungModulus takes precedence over YoungsPrimeModulus. For the hyperbolic model, the
            ' solid object is initialized first and the value goes to InitialElasticModulus;
            ' otherwise it goes to E.
            If inGSISoil.YoungModulus IsNot Nothing Then
                If curSVSoil.SoilModelType = SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.HYPERBOLIC Then
                    curSVSoil.InitilizeSoil_SolidObject()
                    curSVSoil.SoilSettings_SD_H.InitialElasticModulus = inGSISoil.YoungModulus.Value
                Else
                    curSVSoil.SoilSettings_SVSolid.E = inGSISoil.YoungModulus.Value
                End If
            ElseIf inGSISoil.YoungsPrimeModulus IsNot Nothing Then
                If curSVSoil.SoilModelType = SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.HYPERBOLIC Then
                    curSVSoil.InitilizeSoil_SolidObject()
                    curSVSoil.SoilSettings_SD_H.InitialElasticModulus = inGSISoil.YoungsPrimeModulus.Value
                Else
                    curSVSoil.SoilSettings_SVSolid.E = inGSISoil.YoungsPrimeModulus.Value
                End If
            End If
            ' The fallback order is PoissonRatio, then EffectivePoissonsRatio, then a default of
            ' 0.334 when neither is given.
            If inGSISoil.PoissonRatio IsNot Nothing Then
                curSVSoil.SoilSettings_SVSolid.PoissonRatio = inGSISoil.PoissonRatio.Value
            ElseIf inGSISoil.EffectivePoissonsRatio IsNot Nothing Then
                curSVSoil.SoilSettings_SVSolid.PoissonRatio = inGSISoil.EffectivePoissonsRatio.Value
            ElseIf inGSISoil.PoissonRatio Is Nothing AndAlso inGSISoil.EffectivePoissonsRatio Is Nothing Then
                curSVSoil.SoilSettings_SVSolid.PoissonRatio = 0.334
            End If
            If inGSISoil.Cohension IsNot Nothing Then
                curSVSoil.SoilSettings_General.Cohesion = inGSISoil.Cohension.Value
            End If
            ' SD_H is created on demand if it does not exist yet, so Failure_Ratio always has a
            ' target.
            If inGSISoil.RF IsNot Nothing Then
                If curSVSoil.SoilSettings_SD_H Is Nothing Then
                    curSVSoil.InitilizeSoil_SolidObject()
                    curSVSoil.SoilSettings_SD_H.Failure_Ratio = inGSISoil.RF.Value
                Else
                    curSVSoil.SoilSettings_SD_H.Failure_Ratio = inGSISoil.RF.Value
                End If
            End If
            ' The friction angle is copied for the Mohr-Coulomb and hyperbolic models only.
            If curSVSoil.SoilModelType = SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.MOHR_COULOMB OrElse curSVSoil.SoilModelType = SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.HYPERBOLIC Then
                curSVSoil.SoilSettings_General.FrictionAngle = inGSISoil.phi.Value
            End If
            ' Ko is derived from whatever PoissonRatio ended up set above. Example: with the 0.334
            ' default, Ko = 0.334 / 0.666 ≈ 0.5015.
            curSVSoil.SoilSettings_SVSolid.Ko = curSVSoil.SoilSettings_SVSolid.PoissonRatio / (1 - curSVSoil.SoilSettings_SVSolid.PoissonRatio)
        End Sub

    End Class
End Namespace
