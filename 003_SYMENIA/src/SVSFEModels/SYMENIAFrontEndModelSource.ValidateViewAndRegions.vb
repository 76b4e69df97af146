Imports SYMENIA.CalroTec.Geometry

Namespace SVSFEModels

    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

#Region "ModelSettings Members"

        ''' <summary>
        ''' The XmlElement and XmlArray names are what saved files hold, so renaming a field is only
        ''' safe while its attribute name stays. Fields without an attribute, such as SourceData,
        ''' are written under the field name itself.
        ''' </summary>
        ' <System.Xml.Serialization.XmlElement("Model_Configurations")>
        ' Public GlobalModelSettings As SVSFEModelSettings
        ''' <summary>
        ''' ArrayList items serialize only as the types listed in XmlArrayItem. XmlSerializer fails
        ''' on any other item type.
        ''' </summary>
        ' <System.Xml.Serialization.XmlArray("Regions")>
        ' <System.Xml.Serialization.XmlArrayItem("Region", GetType(OneRegion))>
        ' Public RegionInfoList As ArrayList
        ' <System.Xml.Serialization.XmlArray("Surfaces")>
        ' <System.Xml.Serialization.XmlArrayItem("Surface", GetType(OneSurface))>
        ' Public SurfaceInfoList As List(Of OneSurface)
        ' <System.Xml.Serialization.XmlArray("WaterTables_2D")>
        ' <System.Xml.Serialization.XmlArrayItem("WaterTable_2D", GetType(OneFeature))>
        ' Public WaterTable2DInfoList As ArrayList
        ' <System.Xml.Serialization.XmlArray("PiezoLines_2D")>
        ' <System.Xml.Serialization.XmlArrayItem("PiezoLine_2D", GetType(OneFeature))>
        ' Public Piezoline2DInfoList As ArrayList

        ' <System.Xml.Serialization.XmlElement("Output_Settings")>
        ' Public OutputSettings As SYMENIAOutputSettings

#End Region

#Region " SYMENIA Supplemental Validations (pre/post serialization)"

        ''' <summary>
        ''' Normalizes the 1D view center and width to fractions of the model extent and resyncs
        ''' elevation contour settings with their template.
        ''' </summary>
        Private Sub SYMENIAValidate_ModelView(viewTemplate As View.LanroRenTemplate)

            Dim tmpCenter1DValue As Double = GlobalModelSettings.ModelSettings.Center1DP
            Dim tmpWidth1DValue As Double = GlobalModelSettings.ModelSettings.Width1DP

            ' With both legacy flags set, the stored values are absolute coordinates. They become
            ' fractions of the model extent along the 1D axis: Y for 1D-V, X for 1D-H. Example: MinY
            ' 10, MaxY 110, center 60 and width 20 give 0.5 and 0.2.
            If GlobalModelSettings.ModelSettings.IsCenter1DLegacyValid AndAlso GlobalModelSettings.ModelSettings.IsWidth1DLegacyValid Then
                Dim bbox As SYMENIA.CalroTec.Geometry.BoundingBox3d = ModelGeometricBoundingBox
                Select Case SystemType
                    Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                        tmpCenter1DValue = (GlobalModelSettings.ModelSettings.Center1DP - bbox.MinY) / (bbox.MaxY - bbox.MinY)
                        tmpWidth1DValue = GlobalModelSettings.ModelSettings.Width1DP / (bbox.MaxY - bbox.MinY)

                    Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                        tmpCenter1DValue = (GlobalModelSettings.ModelSettings.Center1DP - bbox.MinX) / (bbox.MaxX - bbox.MinX)
                        tmpWidth1DValue = GlobalModelSettings.ModelSettings.Width1DP / (bbox.MaxX - bbox.MinX)

                    Case Else

                        ' The 1D center and width variables are defaulted as 0.5, 0.2 for legacy system.

                        tmpCenter1DValue = 0.5
                        tmpWidth1DValue = 0.2

                End Select
            End If
            ' These limits apply to converted and current values alike. A center outside 0..1
            ' resets to 0.5 rather than being clamped, while the width is clamped to 0.02..0.98.
            If tmpCenter1DValue < 0 OrElse tmpCenter1DValue > 1 Then
                tmpCenter1DValue = 0.5
            End If
            If tmpWidth1DValue < 0.02 Then
                tmpWidth1DValue = 0.02
            End If
            If tmpWidth1DValue > 0.98 Then
                tmpWidth1DValue = 0.98
            End If
            GlobalModelSettings.ModelSettings.Center1DP = tmpCenter1DValue
            GlobalModelSettings.ModelSettings.Width1DP = tmpWidth1DValue

            ' The template passed in is searched first, then CustomViewTemplate. If neither holds
            ' the key, the contour settings stay as loaded.
            If Not EleContourSettings Is Nothing Then
                If viewTemplate.AllContourTemplates.ExistsByKey(EleContourSettings.ContourTemplateKey) Then
                    Dim tmpTemplate As View.ContourTemplate = viewTemplate.AllContourTemplates.ItemByKey(EleContourSettings.ContourTemplateKey)
                    EleContourSettings.SynchronizeFromTemplate(tmpTemplate)
                Else
                    If CustomViewTemplate.AllContourTemplates.ExistsByKey(EleContourSettings.ContourTemplateKey) Then
                        Dim tmpTemplate As View.ContourTemplate = CustomViewTemplate.AllContourTemplates.ItemByKey(EleContourSettings.ContourTemplateKey)
                        EleContourSettings.SynchronizeFromTemplate(tmpTemplate)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Migrates legacy initial conditions. It copies legacy variable-grid values into scatter
        ''' data and rewrites or removes entries in the condition list. For solid models it moves 2D
        ''' water tables to piezolines. It also turns each region's by-region list into per-region
        ''' entries.
        ''' </summary>
        Private Sub SYMENIAValidate_InitialConditions()

            Dim tmpICData As SYMENIAInitialConditions.INITIAL_CONDITIONS

            ' Set the default scope for the legacy IC vertical settings
            If InitialConditionSettings.VariableGridList.Count > 0 Then
                Dim tmpVariableGrid As SYMENIAInitialConditions.VARIABLE_GRID

                For i As Integer = 0 To InitialConditionSettings.VariableGridList.Count - 1

                    tmpVariableGrid = InitialConditionSettings.VariableGridList(i)

                    If Not tmpVariableGrid.LegacySY Is Nothing AndAlso tmpVariableGrid.LegacySY.Count > 0 Then
                        For j As Integer = 0 To SourceData.AllScatterData.Count - 1
                            If SourceData.AllScatterData(j).Key = tmpVariableGrid.ScatterKey Then
                                ' k indexes LegacySY, LegacyVS and, for Vector4d data, LegacySZ in
                                ' step with the scatter points. None of those lists may be longer
                                ' than the scatter list. Only the first scatter entry with a
                                ' matching key is updated.
                                For k As Integer = 0 To tmpVariableGrid.LegacySY.Count - 1
                                    If Not IsNothing(SourceData.AllScatterData(j).Scatter3) AndAlso SourceData.AllScatterData(j).Scatter3.Count > 0 Then
                                        CType(SourceData.AllScatterData(j).Scatter3, List(Of Vector3d))(k).Y = tmpVariableGrid.LegacySY(k)
                                        CType(SourceData.AllScatterData(j).Scatter3, List(Of Vector3d))(k).Z = tmpVariableGrid.LegacyVS(k)
                                    ElseIf Not IsNothing(SourceData.AllScatterData(j).Scatter4) AndAlso SourceData.AllScatterData(j).Scatter4.Count > 0 AndAlso Not IsNothing(tmpVariableGrid.LegacySZ) AndAlso tmpVariableGrid.LegacySZ.Count > 0 Then
                                        CType(SourceData.AllScatterData(j).Scatter4, List(Of Vector4d))(k).Y = tmpVariableGrid.LegacySY(k)
                                        CType(SourceData.AllScatterData(j).Scatter4, List(Of Vector4d))(k).Z = tmpVariableGrid.LegacySZ(k)
                                        CType(SourceData.AllScatterData(j).Scatter4, List(Of Vector4d))(k).W = tmpVariableGrid.LegacyVS(k)
                                    End If
                                Next
                                tmpVariableGrid.LegacySY = Nothing
                                tmpVariableGrid.LegacySZ = Nothing
                                tmpVariableGrid.LegacyVS = Nothing
                                ' do not do anything beyond this class name in the scatter data, because the legacy IC values are class-wide unique.
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If

            ' Remove the UH type in the initial condition list and shift to PWP.
            For i As Integer = InitialConditionSettings.InitialConditionList.Count - 1 To 0 Step -1

                tmpICData = InitialConditionSettings.InitialConditionList.Item(i)
                If tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.NONE Then
                    InitialConditionSettings.InitialConditionList.RemoveAt(i)
                Else
                    ' Now that solid is not under symenia, VR/STRESS combo is not valid. set the combo to pwp
                    ' Changing it to stress, since the PWH option is not valid for solid unless SVFlux/heat is present
                    If tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.LEGACY AndAlso tmpICData.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.VR Then tmpICData.ICProcess =
                    SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVSolid_Stress

                    ' Remove the Type option(since it aways varies row by row, changing scope override the type)
                    If tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.LEGACY Then
                        If tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.LEGACY Then
                            tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head
                            tmpICData.ICScope = SYMENIAInitialConditions.IC_SCOPE.PER_REGION
                        Else
                            InitialConditionSettings.InitialConditionList.RemoveAt(i)
                            Continue For
                        End If
                    End If

                    ' validate the initial condition for legacy data to the new process driven approach
                    If tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.LEGACY AndAlso tmpICData.ICProcess <> SYMENIAInitialConditions.IC_VARIABLE_TYPE.LEGACY Then
                        ' For the solid(stress) in legacy file, the initial condition is basically saved within the soil data. So, it does not need to be saved separetely.
                        ' since it is saved within the soil data, even staged condition can be applied differently.
                        If tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVSolid_Stress Then
                            InitialConditionSettings.InitialConditionList.RemoveAt(i)
                            Continue For
                        Else
                            tmpICData.ICScope = SYMENIAInitialConditions.IC_SCOPE.PER_REGION

                            ' We have to check whether the IC was categorized as vr commin from the legacy input or the  soil is applied multiple soil regions where the parameters was different.
                            tmpICData.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.NONE
                            tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE
                        End If
                    End If

                    ' for legacy IC options (average value and  soil pwp) and trn file does not need variable.
                    If HasEvneRa() AndAlso tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVAirFlow_Pressure AndAlso (Not (HasSVAirFlow())) Then
                        InitialConditionSettings.InitialConditionList.RemoveAt(i)
                    Else
                        ' Set the ICvariable by default as PWP variable in 3d special cases
                        ' for example, svair model, pwp is the only variable in 2D, but pwp/pressure in 3D
                        If tmpICData.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.NONE AndAlso tmpICData.ICScope = SYMENIAInitialConditions.IC_SCOPE.NONE Then
                            tmpICData.ICVariable = SYMENIAInitialConditions.Get_ICProcess_DefaultICVariable(tmpICData.ICProcess, HasGeneralConsolidation(), HasSaturatedLargeStrainConsolidation())

                        End If

                        'For Contaminant, a type is never  needed. so for legacy data, assign a type for chemical contaminant auto
                        If (tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.ChemFlux_Concentration OrElse tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.ChemFlux_Gas_Concentration) AndAlso tmpICData.ICType = 0 Then
                            tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CONSTANT
                            tmpICData.ICConstant = 0
                        End If

                        ' Fix legacy settings when geoslope types need to be converted
                        If CurrentSolver() = GlobalSettings.SOLVER.GP AndAlso tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.EXPRESSION Then
                            tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CONSTANT
                            ' ICConstant takes the expression only when it parses as a number;
                            ' otherwise the earlier constant stays.
                            If SYMENIAUtilities.Validator.ValidateNumber(tmpICData.ICExpression) Then
                                tmpICData.ICConstant = tmpICData.ICExpression
                            End If
                        End If

                        ' Runs after the GP conversion above, which has already turned GP
                        ' expression entries into constants. So only EXPRESSION entries under
                        ' SOLVER.NONE are removed here.
                        If CurrentSolver() = GlobalSettings.SOLVER.NONE OrElse CurrentSolver() = GlobalSettings.SOLVER.GP Then
                            If tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.EXPRESSION Then
                                InitialConditionSettings.InitialConditionList.RemoveAt(i)
                                Continue For
                            End If
                        End If

                        ' Example: an acumesh record titled Stage1 gives Stage1.dat. With no
                        ' record, ICFile_New keeps its value while ICOriginalFile_New is still
                        ' cleared.
                        If tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP AndAlso HasEvneRa() AndAlso HasSVFlux() Then
                            If tmpICData.ICType = 0 Then
                                tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DAT_FILE
                                tmpICData.ICOriginalFile_New = ""
                                Dim tmpPlotSetting As GeneralDEF.PLOT_SETTINGS = OutputSettings.Get_AcuMeshRecord()
                                If Not IsNothing(tmpPlotSetting) Then
                                    tmpICData.ICFile_New = tmpPlotSetting.Title & ".dat"
                                End If
                            End If
                        End If

                        If tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVSolid_Stress Then
                            ' for saturatedlargestrain and solid dim, check vr and total stress
                            ' for solid dim, check totalstress.
                            Dim tmpVar As SYMENIAInitialConditions.IC_VARIABLE = SYMENIAInitialConditions.IC_VARIABLE.NONE
                            ' AndAlso binds tighter than OrElse, so there are three alternatives
                            ' here. The first is no general consolidation with a variable other
                            ' than TOTALSTRESS. The second is general consolidation with
                            ' TOTALSTRESS. The third is general consolidation without saturated
                            ' large strain, with VR. Any one of them resets the variable to the
                            ' process default.
                            If ((Not HasGeneralConsolidation())) AndAlso (tmpICData.ICVariable <> SYMENIAInitialConditions.IC_VARIABLE.TOTALSTRESS) OrElse
                        (HasGeneralConsolidation()) AndAlso (tmpICData.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.TOTALSTRESS) OrElse
                        (HasGeneralConsolidation() AndAlso (Not HasSaturatedLargeStrainConsolidation())) AndAlso tmpICData.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.VR Then

                                ' Initital condition variable needs to be "STRESS" with Vector-only option.
                                ' below is old entries that we are fixing.
                                '  the old SVSolidProperty.HasGeneralConsolidation() -> Material.isSaturatedClassic
                                ' In the case of  having Saturatedclasssic. all other solid related ICs changed to VR and STRESS not STrain/Stress. so this code is not hitting
                                tmpICData.ICVariable = SYMENIAInitialConditions.Get_ICProcess_DefaultICVariable(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVSolid_Stress, HasGeneralConsolidation(), HasSaturatedLargeStrainConsolidation())
                            End If
                        End If

                        If tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_Stress Then
                            If tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DAT_FILE AndAlso Not IsNothing(tmpICData.ICFile_New) Then
                                ' AndAlso binds tighter than OrElse, so the Length check guards
                                ' only the ".tri" test. A name containing ".trn" anywhere, in any
                                ' letter case, also matches.
                                If tmpICData.ICFile_New.Length > 0 AndAlso tmpICData.ICFile_New.ToLower().Contains(".tri") OrElse
                            tmpICData.ICFile_New.ToLower().Contains(".trn") Then
                                    Dim tmpPlotSetting As GeneralDEF.PLOT_SETTINGS = OutputSettings.Get_AcuMeshRecord()
                                    If Not IsNothing(tmpPlotSetting) Then
                                        tmpICData.ICFile_New = tmpPlotSetting.Title & ".dat"
                                        tmpICData.ICOriginalFile_New = ""
                                    End If
                                End If
                            End If
                            ' evnera only works with acumesh solver. so convert all ic types into acumesh solver as needed
                            ' acumesh solver can use only dat or reference link

                            If tmpICData.ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DAT_FILE AndAlso tmpICData.ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.REFERENCE_LINK Then
                                tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DAT_FILE
                            End If
                            ' for slope only stress or PWP variables are allowed
                            If tmpICData.ICVariable <> SYMENIAInitialConditions.IC_VARIABLE.TOTALSTRESS Then
                                tmpICData.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.TOTALSTRESS
                            End If
                        End If


                        ' Fix the legacy issue with EvneRa File_Back value to support either new dat and/or trn format when the SVHWF is connected
                        If Me.CurrentSolver() = GlobalSettings.SOLVER.MESH2D Then
                            ' Given the second test, this condition amounts to the process being
                            ' EvneRa_Stress. Those entries were forced to DAT_FILE or
                            ' REFERENCE_LINK above, so under MESH2D every one not using a
                            ' reference link becomes PRIMARY_TRN.
                            If tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DAT_FILE AndAlso Not (tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP) AndAlso
                            (tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_Stress) Then
                                tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.PRIMARY_TRN
                                tmpICData.ICFile_New = ""
                                tmpICData.ICOriginalFile_New = ""
                            End If
                        Else
                            ' Typically, the legacy EvneRa IC for stress could be at, trn or tri stored in  model 1 or model 2 depending on the scenario option.
                            ' Since the legacy structure loses the file type information, the only way to solve it is to keep the file based from options
                            ' option 1 => model1 tri, model 1 .tri => [default condition] (current user's attention step)
                            ' option 2 => model1 tri, [default-condition] => model 1 .tri (later step)
                            ' option 3 => model1 [default-condition], [default-condition] => model 1 .trn  (later step)
                            If Me.CurrentSolver() <> GlobalSettings.SOLVER.NONE Then
                                If tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE OrElse tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.REFERENCE_LINK Then
                                    If Not (tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP) AndAlso
                                    (tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_Stress) Then
                                        tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.ABSOLUTEPATH
                                        tmpICData.ICFile_New = ""
                                        tmpICData.ICOriginalFile_New = ""
                                        tmpICData.ICAbsolutePath = ""
                                    End If
                                End If
                            End If
                        End If

                        ' only line initial condition type may have named grid definition
                        If tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.GRID AndAlso tmpICData.VGKey = -1 Then
                            If (Not IsNothing(InitialConditionSettings.VariableGridList)) AndAlso InitialConditionSettings.VariableGridList.Count > 0 Then
                                ' Links the first grid whose Key is 0, after giving it a new key.
                                ' If no grid has Key 0, VGKey stays -1.
                                For j As Integer = 0 To InitialConditionSettings.VariableGridList.Count - 1
                                    Dim tmpGrid As SYMENIAInitialConditions.VARIABLE_GRID = InitialConditionSettings.VariableGridList(j)
                                    ' assign a valid ID.
                                    If tmpGrid.Key = 0 Then
                                        ' find a unique key
                                        tmpGrid.Key = GetUniqueIndexID()
                                        InitialConditionSettings.VariableGridList(j) = tmpGrid
                                        tmpICData.VGKey = tmpGrid.Key
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            Next

            If (HasSVSolid() AndAlso Not IsCoupledModel()) OrElse (HasSVSolid() AndAlso HasEvneRa()) Then
                ' Visible 2D water tables become piezolines; hidden ones are dropped when the list
                ' is cleared. WaterTable2DInfoList must not be Nothing here.
                If SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso Me.WaterTable2DInfoList.Count > 0 Then
                    If Piezoline2DInfoList Is Nothing Then Piezoline2DInfoList = New ArrayList
                    For i As Integer = 0 To WaterTable2DInfoList.Count - 1
                        Dim tmpWT As OneFeature = WaterTable2DInfoList.Item(i)
                        If tmpWT.Show Then Piezoline2DInfoList.Add(tmpWT)
                    Next i
                    WaterTable2DInfoList.Clear()
                    Dim tmpSVHWFICExist As Boolean = True
                    For i As Integer = 0 To InitialConditionSettings.InitialConditionList.Count - 1
                        tmpICData = InitialConditionSettings.InitialConditionList.Item(i)
                        If tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head AndAlso tmpICData.Active Then
                            tmpSVHWFICExist = False
                        End If
                    Next i
                    ' tmpSVHWFICExist stays True only when no active SVFlux_Head entry exists. In
                    ' that case a per-model head condition from water surfaces is marked active.
                    If tmpSVHWFICExist Then
                        InitialConditionSettings.MarkInitialConditionActive(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head,
                                                               SYMENIAInitialConditions.IC_SCOPE.PER_MODEL,
                                                               SYMENIAInitialConditions.IC_VARIABLE.HEAD,
                                                               SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.WATER_SURFACES, -1, -1)
                    End If
                End If
            End If

            If Not IsNothing(RegionInfoList) Then

                ' by region initial condition option fix for legacy values and variable
                Dim tmpRegion As OneRegion = Nothing
                For i As Integer = 0 To Me.RegionInfoList.Count - 1
                    tmpRegion = Me.RegionInfoList.Item(i)

                    If Not IsNothing(tmpRegion.ByRegionICInfoList) AndAlso tmpRegion.ByRegionICInfoList.Count > 0 Then
                        For j As Integer = 0 To tmpRegion.ByRegionICInfoList.Count - 1
                            Dim tmpData As SYMENIAInitialConditions.BY_REGION_INFO = tmpRegion.ByRegionICInfoList.Item(j)
                            ' NONE and SVSolid_Stress entries are skipped, and they are lost when
                            ' the list is cleared below.
                            If tmpData.BRVariableID <> SYMENIAInitialConditions.IC_VARIABLE_TYPE.NONE AndAlso tmpData.BRVariableID <> SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVSolid_Stress Then


                                ' AndAlso binds tighter than OrElse, so layer 0 is skipped in
                                ' every system. In 3D, layers above SurfaceInfoList.Count - 1 are
                                ' skipped too. Example: 4 surfaces give 3 layers, so layer 4 is
                                ' skipped. Layer -1 passes and is mapped to 1 below.
                                If Not (SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso tmpData.LayerNumber > SurfaceInfoList.Count - 1 OrElse tmpData.LayerNumber = 0) Then
                                    If Not (SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso tmpData.LayerNumber = 0) Then


                                        If tmpData.LayerNumber = -1 Then
                                            tmpData.LayerNumber = 1
                                        End If
                                        If tmpData.BRVariableID = SYMENIAInitialConditions.IC_VARIABLE_TYPE.LEGACY Then
                                            ' all IC variable in the region info must be different because legacy region IC values are related to process
                                            tmpData.BRVariableID = SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head
                                        End If

                                        ' The values below are written into the entry the region
                                        ' returns for this process and layer.
                                        tmpICData = tmpRegion(tmpData.BRVariableID, tmpData.LayerNumber, CurrentSolver, TransientProblem, HasGeneralConsolidation(), HasSaturatedLargeStrainConsolidation())


                                        ' Legacy entries take the PWP variable: CONSTANT without
                                        ' an expression, EXPRESSION with one.
                                        If tmpData.BRType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.LEGACY Then
                                            tmpICData.ICVariable = SYMENIAInitialConditions.IC_VARIABLE.PWP

                                            If IsNothing(tmpData.BRExpression) Then
                                                tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CONSTANT
                                            Else
                                                tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.EXPRESSION
                                            End If
                                        Else
                                            tmpICData.ICVariable = SYMENIAInitialConditions.Get_ICProcess_DefaultICVariable(tmpICData.ICProcess, HasGeneralConsolidation(), HasSaturatedLargeStrainConsolidation())

                                            tmpICData.ICType = tmpData.BRType
                                        End If

                                        ' Should fix the legacy issue with EvneRa File_Back value to support either new dat and/or trn format when the SVHWF is connected
                                        If Me.CurrentSolver() = GlobalSettings.SOLVER.MESH2D Then
                                            If tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DAT_FILE AndAlso Not (tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP) AndAlso
                                            (tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_Stress) Then
                                                tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.PRIMARY_TRN
                                                tmpICData.ICFile_New = ""
                                                tmpICData.ICOriginalFile_New = ""
                                            End If
                                        Else
                                            ' Typically, the legacy EvneRa IC for stress could be at, trn or tri stored in  model 1 or model 2 depending on the scenario option.
                                            ' Since the legacy structure loses the file type information, the only way to solve it is to keep the file based from options
                                            ' option 1 => model1 tri, model 1 .tri => [default condition] (current user's attention step)
                                            ' option 2 => model1 tri, [default-condition] => model 1 .tri (later step)
                                            ' option 3 => model1 [default-condition], [default-condition] => model 1 .trn  (later step)
                                            If Me.CurrentSolver() <> GlobalSettings.SOLVER.NONE Then
                                                If tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE OrElse tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.REFERENCE_LINK Then
                                                    If Not (tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP) AndAlso
                                                       (tmpICData.ICProcess = SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_Stress) Then
                                                        tmpICData.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.ABSOLUTEPATH
                                                        tmpICData.ICFile_New = ""
                                                        tmpICData.ICOriginalFile_New = ""
                                                        tmpICData.ICAbsolutePath = ""
                                                    End If
                                                End If
                                            End If
                                        End If


                                        ' These copies run after the solver block above. So
                                        ' ICFile_New and ICOriginalFile_New end up holding the
                                        ' by-region file names, even where that block had cleared
                                        ' them.
                                        tmpICData.Active = tmpData.Active
                                        tmpICData.ICExpression = tmpData.BRExpression
                                        tmpICData.ICOriginalFile_New = tmpData.BROriginalFile
                                        tmpICData.ICFile_New = tmpData.BRFile
                                        tmpICData.ICConstant = tmpData.BRConstant
                                        tmpICData.Suction_Option = tmpData.Suction_Option
                                        tmpICData.Max_Suction = tmpData.Max_Suction
                                        tmpICData.ICAddedConstant = tmpData.BRAddedConstant
                                        tmpICData.ICAddedExpression = tmpData.BRAddedExpression
                                        tmpICData.ICAddedType = tmpData.BRAddedType
                                    End If
                                End If


                            End If 'If tmpData.BRVariableID
                        Next
                        ' Cleared whether or not any entry was migrated.
                        tmpRegion.ByRegionICInfoList = Nothing
                    End If 'If Not IsNothing(tmpRegion.ByRegionICInfoList

                Next 'region
            End If 'if regioninfoList

        End Sub

        ''' <summary>
        ''' Drops sensitivity parameters whose soil key no longer resolves or whose soil is applied
        ''' nowhere. If any level of the settings chain is Nothing, nothing is checked.
        ''' </summary>
        Private Sub SYMENIAValidate_SensitivityParameters()

            If Not GlobalModelSettings.SlopeAnalysisSettings?.ProbabilityAndSensitivitySettings?.SensitivityParametersList Is Nothing Then
                For i = GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings.SensitivityParametersList.Count - 1 To 0 Step -1
                    Dim sensitivityParameter As EvneRa.Common.Slope_DEF.SensitivityParameter = DirectCast(GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings.SensitivityParametersList(i), EvneRa.Common.Slope_DEF.SensitivityParameter)
                    Dim soil = SoilByKey(sensitivityParameter.SoilIndex)
                    If soil IsNot Nothing AndAlso soil.Get_MaterialAppliedCount(Me) <> 0 Then
                        ' the sensitivity parameter is still active, keep it
                    Else
                        GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings.SensitivityParametersList.RemoveAt(i)
                    End If
                Next
            End If
        End Sub

        ' Fix the legacy maybe-but-maybe-not combininbg logic as a more direct set of checkboxes so it requires less thought on the part of the user.
        Private Sub SYMENIAValidate_SeismicSettings(sourceVersion As Integer)
            If GlobalModelSettings.SlopeAnalysisSettings IsNot Nothing Then
                ' The rules below apply only to files older than version 100300.
                If sourceVersion < 100300 Then
                    ' Return leaves the whole Sub, not just the With block. Once a rule below
                    ' fires, the later rules and the constant/spectral conflict check after this
                    ' block are skipped. The rules are tried in this order: spectral
                    ' pseudo-static, horizontal coefficient above zero, Ky calculation,
                    ' displacement calculation.
                    With GlobalModelSettings.SlopeAnalysisSettings
                        If Not (.EnableAdvancedSeismic) Then
                            ' With SeismicLoad missing, the left side is Nothing, and Nothing Or
                            ' False is still Nothing, which If treats as False. So only an
                            ' explicit True passes, and the unguarded .SeismicLoad access below is
                            ' reached only when SeismicLoad exists.
                            If (.SeismicLoad?.blnUseSpectralPseudoStatic Or False) Then
                                .EnableAdvancedSeismic = True
                                .SeismicLoad.blnUseSpectralPseudoStatic = True
                                If .advancedSeismicAnalysisSettings IsNot Nothing Then .advancedSeismicAnalysisSettings.EnableDisplacementCalculation = False
                                If .advancedSeismicAnalysisSettings IsNot Nothing Then .advancedSeismicAnalysisSettings.EnableKyCalculation = False
                                Return
                            End If
                        End If
                        If Not (.EnableAdvancedSeismic) Then
                            ' A missing SeismicLoad makes this comparison Nothing, which fails the
                            ' If, so the unguarded .SeismicLoad access below always has an object.
                            If (.SeismicLoad?.SeismicCoefficient_H > 0) Then
                                .EnableAdvancedSeismic = True
                                .SeismicLoad.blnUseConstantPseudoStatic = True
                                If .advancedSeismicAnalysisSettings IsNot Nothing Then .advancedSeismicAnalysisSettings.EnableDisplacementCalculation = False
                                If .advancedSeismicAnalysisSettings IsNot Nothing Then .advancedSeismicAnalysisSettings.EnableKyCalculation = False
                                Return
                            End If
                        End If
                        If Not (.EnableAdvancedSeismic) Then
                            If (.advancedSeismicAnalysisSettings?.EnableKyCalculation Or False) Then
                                .EnableAdvancedSeismic = True
                                If .SeismicLoad IsNot Nothing Then .SeismicLoad.blnUseConstantPseudoStatic = False
                                Return
                            End If
                        End If
                        If Not (.EnableAdvancedSeismic) Then
                            If (.advancedSeismicAnalysisSettings?.EnableDisplacementCalculation Or False) Then
                                .EnableAdvancedSeismic = True
                                If .SeismicLoad IsNot Nothing Then .SeismicLoad.blnUseConstantPseudoStatic = False
                                Return
                            End If
                        End If
                        If .EnableAdvancedSeismic Then
                            If (.advancedSeismicAnalysisSettings?.EnableKyCalculation Or False) Then
                                If .SeismicLoad IsNot Nothing Then .SeismicLoad.blnUseConstantPseudoStatic = False
                                Return
                            End If
                        End If
                        If .EnableAdvancedSeismic Then
                            If (.advancedSeismicAnalysisSettings?.EnableDisplacementCalculation Or False) Then
                                If .SeismicLoad IsNot Nothing Then .SeismicLoad.blnUseConstantPseudoStatic = False
                                Return
                            End If
                        End If
                    End With
                End If
                With GlobalModelSettings.SlopeAnalysisSettings
                    ' Handle the case where constant pseudostatic and spectral pseudostatic are both true... not entirely sure
                    ' how that happens. Not sure the fix below is correct, but at least we
                    ' avoid straight up crashes on down-rev source files... which I'm guessing v105 (3.x) files are hitting
                    If .SeismicLoad IsNot Nothing Then
                        ' When both flags are set, spectral wins and constant is turned off.
                        If .SeismicLoad.blnUseConstantPseudoStatic AndAlso .SeismicLoad.blnUseSpectralPseudoStatic Then
                            .SeismicLoad.blnUseConstantPseudoStatic = False
                        End If
                    End If
                End With
            End If
        End Sub

        ''' <summary>
        ''' Validates regions and polygons associated with each region.
        ''' </summary>
        ''' <remarks>
        ''' The focus here are fixes for back-version compat, either due to
        ''' removing or adding individual polygons, one or more regions that 
        ''' may not have at least one polygon, broken life cycles that can 
        ''' generate bad polygon attributes, and fixes to various and sundry 
        ''' problems that have been uncovered over the years.
        ''' </remarks>
        Private Sub SYMENIAValidate_RegionPolygons()

            ' Doing this here because it's only called once in a while. Could
            ' get moved out to a member val just to avoid all the re-allocs.
            Dim originalRegionData As New OriginalRegionEntityCache()
            ' The cache starts empty on every call and fills as the loop reaches each region, so
            ' the name checks only see earlier regions.
            originalRegionData.Clear()

            ' Legacy region IDs are out of sync with what is basically just the
            ' region index in the file/arrays, which is what we actually use as
            ' the actual should-be unique region ID. 
            ' When we are loading pre-3.0 .svz file, we fix the ids.
            ' We do this so logic elsewhere can be more simple... an
            ' entity that has a regionindex member is in that region,
            ' whereas the regionid member, we cannot trust it is a 
            ' reliable identifier to infer an entity and region are
            ' associated, which was problematic when the region id
            ' was unreliable.
            If (Me.RegionInfoList.Count > 0) AndAlso (Me.RegionInfoList(0) IsNot Nothing) AndAlso (DirectCast(Me.RegionInfoList(0), OneRegion).RegionID <> 1) Then
                ' Reorder the region ids to index+1 to match slope reg index based ids
                ' Corresponding polygon regionid values will end up matching at the 
                ' end of the function because caching of original region info has 
                ' been done up through this point before the regions are reordered.
                For i As Integer = 0 To Me.RegionInfoList.Count - 1
                    Dim region As OneRegion = DirectCast(Me.RegionInfoList(i), OneRegion)
                    If (region IsNot Nothing) Then
                        region.RegionID = i + 1
                    End If
                Next i
            End If

            ' Fix region specific visibility, transparency, and hatch options from layers conversion to ft system
            For i As Integer = 0 To Me.RegionInfoList.Count - 1

                Dim layerDeterminedRegion As OneRegion = Me.RegionInfoList(i)

                ' Check for a unique region name
                If (IsBoundaryNameInUse(layerDeterminedRegion.RegionName)) OrElse
                   (GeneralCode.Check_FSNamePresent(Me, layerDeterminedRegion.RegionName)) OrElse
                   (originalRegionData.RegionFromName(Me, layerDeterminedRegion.RegionName) IsNot Nothing) Then
                    layerDeterminedRegion.RegionName = originalRegionData.GetUniqueRegionName(Me)
                End If

                ' put the polygon into the group data list.
                If (layerDeterminedRegion.PolygonList.Count > 0) Then
                    ' Only the first polygon of a region is registered and repaired. A region with
                    ' no polygon registers its circle instead, under the same i * 10 ID because
                    ' PolygonList.Count is 0 there.
                    Dim polygon As OneRegionPolygon = layerDeterminedRegion.PolygonList.Item(0)
                    '  add the polygon.
                    originalRegionData.AddPolygon(i * 10, i, layerDeterminedRegion.RegionID, layerDeterminedRegion.RegionName, 0)

                    If SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V OrElse SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                        SYMENIAValidate_FixExtra1DPolygonPoints(polygon)
                    End If

                    ' nVertex and the array length are reconciled to the smaller of the two.
                    ' nVertex 5 with 7 points trims the array to 5 elements. nVertex 9 with 7
                    ' points sets nVertex to 7. nVertex 0 leaves an empty array.
                    If polygon.nVertex > polygon.pVertex.Length Then
                        polygon.nVertex = polygon.pVertex.Length
                    ElseIf polygon.nVertex < polygon.pVertex.Length Then
                        ReDim Preserve polygon.pVertex(polygon.nVertex - 1)
                    End If
                ElseIf layerDeterminedRegion.CircleList.Count > 0 Then
                    ' at least one boundary is mandatory at the front end for region decomposition
                    '  add the polygon.
                    originalRegionData.AddCircle(i * 10 + layerDeterminedRegion.PolygonList.Count, i, layerDeterminedRegion.RegionID, layerDeterminedRegion.RegionName, 0)
                End If

                ' fix the sink source problem for legacy structure.
                If layerDeterminedRegion.SinkSourceList_SVFlux.Count = 0 AndAlso Not SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    layerDeterminedRegion.SinkSourceList_SVFlux.Add(New OneSinkSource)
                End If
                If layerDeterminedRegion.SinkSourceList_SVAirFlow.Count = 0 AndAlso Not SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    layerDeterminedRegion.SinkSourceList_SVAirFlow.Add(New OneSinkSource)
                End If
                If layerDeterminedRegion.SinkSourceList_SVHeat.Count = 0 AndAlso Not SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    layerDeterminedRegion.SinkSourceList_SVHeat.Add(New OneSinkSource)
                End If

                Do While layerDeterminedRegion.SinkSourceList_SVFlux.Count < layerDeterminedRegion.RegionLayerSoilIndex.Count
                    layerDeterminedRegion.SinkSourceList_SVFlux.Add(New OneSinkSource)
                Loop
                Do While layerDeterminedRegion.SinkSourceList_SVAirFlow.Count < layerDeterminedRegion.RegionLayerSoilIndex.Count
                    layerDeterminedRegion.SinkSourceList_SVAirFlow.Add(New OneSinkSource)
                Loop
                Do While layerDeterminedRegion.SinkSourceList_SVHeat.Count < layerDeterminedRegion.RegionLayerSoilIndex.Count
                    layerDeterminedRegion.SinkSourceList_SVHeat.Add(New OneSinkSource)
                Loop

                ' The layer count is SurfaceInfoList.Count - 1, so 4 surfaces give 3 entries. A
                ' list of the wrong size is rebuilt with every layer visible. With one surface or
                ' none, a missing list stays Nothing.
                If layerDeterminedRegion.LayerVisibility Is Nothing OrElse (Me.SurfaceInfoList.Count > 1 AndAlso layerDeterminedRegion.LayerVisibility.Count <> (Me.SurfaceInfoList.Count - 1)) Then
                    If Me.SurfaceInfoList.Count > 1 Then
                        layerDeterminedRegion.LayerVisibility = New List(Of Boolean)(Me.SurfaceInfoList.Count - 1)
                        For j As Integer = 0 To Me.SurfaceInfoList.Count - 2
                            layerDeterminedRegion.LayerVisibility.Add(True)
                        Next j
                    End If
                End If

                ' Rebuilt at 255 per layer under the same rule as the visibility list.
                If layerDeterminedRegion.LayerTransparency Is Nothing OrElse (Me.SurfaceInfoList.Count > 1 AndAlso layerDeterminedRegion.LayerTransparency.Count <> (Me.SurfaceInfoList.Count - 1)) Then
                    If Me.SurfaceInfoList.Count > 1 Then
                        layerDeterminedRegion.LayerTransparency = New List(Of Byte)(Me.SurfaceInfoList.Count - 1)
                        For j As Integer = 0 To Me.SurfaceInfoList.Count - 2
                            layerDeterminedRegion.LayerTransparency.Add(255)
                        Next j
                    End If
                End If
                ' make sure that water piezoline number and type are fixed on the next changed information
                ' legacy piezoline numbers are settled based the soil information. if not existing, add a number and type.
                If Not layerDeterminedRegion.RegionLayerSoilIndex Is Nothing AndAlso Not layerDeterminedRegion.RegionLayerSoilIndex.Count = 0 AndAlso
                    Not layerDeterminedRegion.RegionLayer_WaterPiezoNumber Is Nothing Then
                    ' Padded to one number per soil layer by repeating the last number, or 1 when
                    ' the list is empty. A Nothing list is not created.
                    Do While layerDeterminedRegion.RegionLayer_WaterPiezoNumber.Count < layerDeterminedRegion.RegionLayerSoilIndex.Count
                        Dim tmpNum As Integer = If(layerDeterminedRegion.RegionLayer_WaterPiezoNumber.Count > 0, layerDeterminedRegion.RegionLayer_WaterPiezoNumber.Last, 1)
                        layerDeterminedRegion.RegionLayer_WaterPiezoNumber.Add(tmpNum)
                    Loop
                End If
                If Not layerDeterminedRegion.RegionLayerSoilIndex Is Nothing AndAlso Not layerDeterminedRegion.RegionLayerSoilIndex.Count = 0 AndAlso
                    Not layerDeterminedRegion.RegionLayer_WaterPiezoType Is Nothing Then
                    ' Padded the same way, defaulting to PIEZOLINE when the list is empty.
                    Do While layerDeterminedRegion.RegionLayer_WaterPiezoType.Count < layerDeterminedRegion.RegionLayerSoilIndex.Count
                        Dim tmpType As GeneralDEF.PIEZOLINE_TYPE = If(layerDeterminedRegion.RegionLayer_WaterPiezoType.Count > 0, layerDeterminedRegion.RegionLayer_WaterPiezoType.Last, GeneralDEF.PIEZOLINE_TYPE.PIEZO_LINE)
                        layerDeterminedRegion.RegionLayer_WaterPiezoType.Add(tmpType)
                    Loop
                End If
                'for slope do not use the layer stage configuration
                If HasEvneRa() AndAlso Not IsCoupledModel() Then layerDeterminedRegion.LayerStageSettings = Nothing

            Next
        End Sub

#End Region

    End Class

End Namespace
