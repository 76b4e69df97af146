' Counts where this soil is used in a model, formats that usage as text for the material list, and
' maps the soil's selected permeability, SWCC and stress-strain methods to the settings object for
' that method. Get_MaterialAppliedCount walks every region, stage and layer. It then adds
' boundary-condition, material-mesh and block-model matches, and fills any lists the caller passes
' in. GetAppliedString calls it with fresh lists and picks a text template from the counts, the
' solver and the system type, optionally adding the suffix from
' GetAppliedEvneRaDiscontinuityString. The lookup functions switch on an enum to one per-method
' settings member and return a fixed default for cases they don't list. GetStageVar and
' GetStageVariableIndex share StageVariableList, create it when it is missing and append a default
' entry when an ID is not found.
Option Strict Off
Imports SYMENIA.CalroTec.Extensions.LinqExtensions
Imports SYMENIA.CalroTec.Utilities.GeneralDEF
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCC
Imports SYMENIA.SVSFEModels.Materials.SVSolid
Imports SYMENIA.SVSFEModels.EvneRa.Common

Namespace SVSFEModels.Materials
Partial Public Class OneSoil
    Implements ICloneable, AcceptsVisitors

    ''' <summary>
    ''' counts the total times this soil is applied, for soil materiall list.
    ''' </summary>
    ''' <param name="RegionList"></param>
    ''' <param name="StageList"></param>
    ''' <param name="LayerList"></param>
    ''' <param name="BCCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Get_MaterialAppliedCount(
                                            svDataSource As SYMENIAFrontEndModelSource,
                                            Optional ByRef RegionList As List(Of Integer) = Nothing,
                                            Optional ByRef StageList As List(Of Integer) = Nothing,
                                            Optional ByRef LayerList As List(Of Integer) = Nothing,
                                            Optional ByRef BCCount As Integer = Nothing,
                                            Optional ByRef MvmList As List(Of Integer) = Nothing,
                                            Optional ByRef blockModel As Boolean = False) As Integer

        'items in StageList has incremental values starting with 1.
        Dim TotalApplied As Integer = 0
        Dim oneReg As OneRegion
        Dim theKeySoilIndex As Integer
        ' Both counts start at 1 so the nested loops below still run once for non-GP solvers and
        ' for 2D models.
        Dim StageCount As Integer = 1
        Dim LayerCount As Integer = 1
        ' For the GP solver the stage count comes from StageInfoList. An empty list gets one
        ' default stage added to the model, a lasting side effect, and StageCount stays 1.
        If svDataSource.CurrentSolver = GlobalSettings.SOLVER.GP Then
            If svDataSource.GlobalModelSettings IsNot Nothing AndAlso
                    svDataSource.GlobalModelSettings.StageInfoList IsNot Nothing Then
                If svDataSource.GlobalModelSettings.StageInfoList.Count <= 0 Then
                    svDataSource.GlobalModelSettings.StageInfoList.Add(New GeneralDEF.MODEL_STAGE_SETTINGs(svDataSource))
                Else
                    StageCount = svDataSource.GlobalModelSettings.StageInfoList.Count
                End If
            End If
        End If

        ' The layer count is one less than the surface count, so 4 surfaces give 3 layers. With 0
        ' or 1 surfaces LayerCount is 0 or less and the inner loop never runs, so no region is
        ' counted in 3D.
        If svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION Then
            LayerCount = svDataSource.SurfaceInfoList.Count - 1
        End If
        ' Each region, stage and layer combination that resolves to this soil adds one to the
        ' total. A region using the soil in 2 layers over 3 stages therefore adds 6. The lists
        ' only take distinct IDs, which is why GetAppliedString reports list sizes rather than
        ' this total.
        For i = 0 To svDataSource.RegionInfoList.Count - 1
            oneReg = svDataSource.RegionInfoList(i)
            For s = 0 To StageCount - 1
                For j = 0 To LayerCount - 1
                    If svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION Then
                        ' If a region has fewer layer soil entries than there are layers, sidx
                        ' stays 0 for the missing layers.
                        Dim sidx As Integer = 0
                        If oneReg.RegionLayerSoilIndex.Count > j Then
                            Debug.Assert(oneReg.RegionLayerSoilIndex.Count > j)
                            sidx = oneReg.RegionLayerSoilIndex(j)
                        End If
                        ' The helper receives the zero-based region position (RegionID - 1), layer
                        ' j, the layer's soil index and stage s. The key it returns is compared
                        ' with this soil's SoilIndex.
                        theKeySoilIndex = GeneralCode.RegionLayerStageSoilIndex(svDataSource, oneReg.RegionID - 1, j, sidx, s, False)
                        If SoilIndex = theKeySoilIndex Then
                            TotalApplied += 1
                            If Not IsNothing(RegionList) AndAlso Not RegionList.Contains(oneReg.RegionID) Then RegionList.Add(oneReg.RegionID)
                            ' Layer and stage numbers are stored 1-based (j + 1, s + 1), matching
                            ' the note that StageList values start at 1.
                            If Not IsNothing(LayerList) AndAlso Not LayerList.Contains(j + 1) Then LayerList.Add(j + 1)
                            If Not IsNothing(StageList) AndAlso Not StageList.Contains(s + 1) Then StageList.Add(s + 1)
                        End If
                    Else
                        ' In 2D LayerCount is 1, so this branch runs once per stage with layer 0
                        ' and the region's single RegionSoilIndex. LayerList is never filled in
                        ' 2D.
                        theKeySoilIndex = GeneralCode.RegionLayerStageSoilIndex(svDataSource, oneReg.RegionID - 1, 0, oneReg.RegionSoilIndex, s, False)
                        If SoilIndex = theKeySoilIndex Then
                            TotalApplied += 1
                            If Not IsNothing(RegionList) AndAlso Not RegionList.Contains(oneReg.RegionID) Then RegionList.Add(oneReg.RegionID)
                            If Not IsNothing(StageList) AndAlso Not StageList.Contains(s + 1) Then StageList.Add(s + 1)
                        End If
                    End If

                Next j
            Next s
        Next i

        'maybe should only do this for seep/w, but we don't show material list for fehm other than chemflux, so for now just do and test for chemflux only. 
        If svDataSource.CurrentSolver = GlobalSettings.SOLVER.FEHM AndAlso GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
            ' Only for FEHM with ChemFlux: boundary-condition usages are added to the total and
            ' reported through BCCount. In every other case BCCount keeps the value the caller
            ' passed in.
            Dim tempBCcount = GeneralCode.ChemFluxWR_BCUsageCount(svDataSource, SoilIndex)
            TotalApplied += tempBCcount
            BCCount = tempBCcount
        End If

        ' itemCount starts at -1 so the first mesh is position 0. MvmList receives the zero-based
        ' positions of meshes whose SoilKey matches, one entry per match.
        If svDataSource.MaterialMeshes IsNot Nothing Then
            Dim itemCount As Integer = -1
            For Each aMater As MaterialMesh In svDataSource.MaterialMeshes
                itemCount += 1
                If SoilIndex = aMater.SoilKey Then
                    TotalApplied += 1
                    If MvmList IsNot Nothing Then
                        MvmList.Add(itemCount)
                    End If
                End If
            Next
        End If

        'BlockModel
        If Not svDataSource.BlockModel Is Nothing Then
            ' Block-model values are matched by SoilName, not by index, and each matching value
            ' adds one. blockModel is only ever set to True here, never reset, so callers should
            ' pass False.
            If (svDataSource.BlockModelEnt?.Enabled).HasValueAndTrue() Then
                For Each item As String In svDataSource.BlockModel.GetValues
                    If SoilName = item Then
                        blockModel = True
                        TotalApplied += 1
                    End If
                Next
            End If
        End If


        'Slope3D

        If svDataSource.GlobalModelSettings?.SolidModelSettings?.Pseudo3DAnalysis Then
            If Not svDataSource.Pseudo3DModel Is Nothing Then
                ' In a pseudo-3D analysis every count gathered above is thrown away and only
                ' FILLING depositional filling steps count. RegionList, StageList, LayerList,
                ' MvmList and blockModel keep what was already added to them.
                TotalApplied = 0
                ' If Pseudo3DModel is Nothing the earlier total is kept. Otherwise only FILLING
                ' steps whose soilKey equals SoilIndex count, and every other action type is
                ' ignored.
                For i = 0 To svDataSource.Pseudo3DModel.DepositionalFillingData.Count - 1
                    If svDataSource.Pseudo3DModel.DepositionalFillingData(i).actionType = Pseudo3D.Pseudo3DModelSettings.StageActionType.FILLING Then
                        If svDataSource.Pseudo3DModel.DepositionalFillingData(i).soilKey = SoilIndex Then
                            TotalApplied += 1
                        End If
                    End If

                Next
            End If
        End If


        'soil count not coming from boudaries.... maybe from pore water pressure
        Return TotalApplied
    End Function
    ''' <summary>
    ''' Pile-model overload: counts soil layers whose SoilIndex matches and returns "N Layers". It
    ''' returns "0" when the layer list is missing, empty or has no match.
    ''' </summary>
    Public Function GetAppliedString(svDataSource As SYMENIAPileModelSource) As String
        If svDataSource.SoilLayerList Is Nothing OrElse svDataSource.SoilLayerList.Count = 0 Then Return "0"

        Dim Count As Integer = 0
        For i = 0 To svDataSource.SoilLayerList.Count - 1
            If svDataSource.SoilLayerList(i).SoilIndex = SoilIndex Then
                Count += 1
            End If
        Next i
        If Count > 0 Then
            Return Count & " Layers"
        End If
        Return "0"
    End Function
    ''' <summary>
    ''' Front-end overload: builds a short usage summary such as "2 Stages, 3 Regions" from the
    ''' lists filled by Get_MaterialAppliedCount.
    ''' </summary>
    Public Function GetAppliedString(svDataSource As SYMENIAFrontEndModelSource, Optional blnEvneRaDiscontinuity As Boolean = False) As String

        Dim theDiscontinuity As String = ""
        ' The discontinuity text is computed first so it can be appended to a template, or
        ' returned on its own when the soil has no other use.
        If blnEvneRaDiscontinuity Then
            theDiscontinuity = GetAppliedEvneRaDiscontinuityString(svDataSource)
        End If

        Dim blc As Boolean = False

        '2. do the soil applied list
        Dim RegList As New List(Of Integer)
        Dim StageList As New List(Of Integer)
        Dim LayerList As New List(Of Integer)
        Dim mvmList As New List(Of Integer)
        Dim bcCount As Integer = 0

        ' The new, empty lists are passed ByRef. Afterwards their Counts give the distinct
        ' regions, stages, layers and mesh positions that use this soil.
        Dim theCount As Integer = Get_MaterialAppliedCount(svDataSource,
                                                           RegList, StageList, LayerList, bcCount, mvmList, blc)

        If theCount > 0 Then
            ' totalGPstages is read the same way as StageCount in Get_MaterialAppliedCount, and it
            ' is 1 for non-GP solvers. An empty GP stage list has already had one stage added by
            ' that call, so the count here is 1.
            Dim totalGPstages As Integer = 1
            If svDataSource.CurrentSolver = GlobalSettings.SOLVER.GP Then
                If svDataSource.GlobalModelSettings IsNot Nothing AndAlso svDataSource.GlobalModelSettings.StageInfoList IsNot Nothing Then
                    totalGPstages = svDataSource.GlobalModelSettings.StageInfoList.Count
                End If
            End If
            ' The block prefix is only used by the single-stage 3D templates without boundary
            ' conditions. Every other template drops it.
            Dim blocktext As String = If(blc, "Block Model, ", "")
            'For svsolid use pseudo3D analysis
            If svDataSource.GlobalModelSettings?.SolidModelSettings?.Pseudo3DAnalysis Then
                ' In pseudo-3D, theCount is the number of FILLING steps, reported as stages
                ' in a single region.
                Return theCount.ToString & " Stages, 1 Region"
            End If

            ' Templates are tried in order and the first match wins. Example: 3D, one stage,
            ' bcCount 2, regions {1,3}, layers {1,2} gives "2 Regions, 2 Layers, 2 Boundary
            ' Conditions". This branch leaves out block and MVM details.
            If totalGPstages = 1 AndAlso svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso bcCount > 0 Then
                Return CStr(RegList.Count) & " Regions, " & CStr(LayerList.Count) & " Layers, " & CStr(bcCount) & " Boundary Conditions" & theDiscontinuity
            End If

            If totalGPstages = 1 AndAlso svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' The MVM count is shown whenever the model has any material meshes, even if none
                ' of them use this soil, which gives "0 MVMs".
                If (svDataSource.MaterialMeshes IsNot Nothing AndAlso svDataSource.MaterialMeshes.Count > 0) Then
                    Return blocktext & CStr(RegList.Count) & " Regions, " & CStr(LayerList.Count) & " Layers, " & CStr(mvmList.Count) & " MVMs" & theDiscontinuity
                Else
                    Return blocktext & CStr(RegList.Count) & " Regions, " & CStr(LayerList.Count) & " Layers" & theDiscontinuity
                End If
            End If

            ' Multi-stage 3D reports stages, regions and layers only. Boundary-condition, MVM and
            ' block-model usage are not shown.
            If totalGPstages > 1 AndAlso svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return CStr(StageList.Count) & " Stages, " & CStr(RegList.Count) & " Regions, " & CStr(LayerList.Count) & " Layers" & theDiscontinuity
            End If

            ' Only 2D models reach here, because every 3D case has already returned above.
            If totalGPstages = 1 AndAlso bcCount > 0 Then
                Return CStr(RegList.Count) & " Regions, " & CStr(bcCount) & " Boundary Conditions" & theDiscontinuity
            End If

            If totalGPstages = 1 Then
                Return CStr(RegList.Count) & " Regions" & theDiscontinuity
            End If
            If totalGPstages > 1 Then
                Return CStr(StageList.Count) & " Stages, " & CStr(RegList.Count) & " Regions" & theDiscontinuity
            End If
        Else 'Not in soil applied list, but in BCC list
            ' When nothing else counts but discontinuities exist, the leading separator is
            ' removed, so ", 3 Discontinuities" becomes "3 Discontinuities".
            If theDiscontinuity <> "" Then
                Return Trim(theDiscontinuity).TrimStart(","c, " "c)
            End If
        End If

        ' Reached when the count is zero and there is no discontinuity text.
        Return "0"
    End Function
    ''' <summary>
    ''' In 3D models with slope data, counts specified wedges and specified general surfaces whose
    ''' Discontinuity_Soil_Index equals SoilIndex. The result starts with ", " so it can be appended
    ''' directly, for example ", 2 Discontinuities". It is "" when there are none or the model is
    ''' 2D.
    ''' </summary>
    Public Function GetAppliedEvneRaDiscontinuityString(svDataSource As SYMENIAFrontEndModelSource) As String
        Dim theCount As Integer = 0

        'is it for slope3D
        If svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION Then
            'Slope3D
            'wedge list
            If Not svDataSource.slpSlope3D Is Nothing Then
                ' The wedge list and the surface list are counted separately and summed, so one
                ' soil used by 1 wedge and 2 surfaces gives 3.
                If svDataSource.slpSlope3D.Specified_WedgeList IsNot Nothing AndAlso
                        svDataSource.slpSlope3D.Specified_WedgeList.Count > 0 Then
                    For i As Integer = 0 To svDataSource.slpSlope3D.Specified_WedgeList.Count - 1
                        Dim aWedge As Slope_DEF.Wedge = svDataSource.slpSlope3D.Specified_WedgeList(i)
                        If SoilIndex = aWedge.Discontinuity_Soil_Index Then
                            theCount += 1
                        End If
                    Next
                End If

                'specified surface list
                If Not svDataSource.slpSlope3D Is Nothing Then
                    If svDataSource.slpSlope3D.Specified_GeneralSurfaceList IsNot Nothing AndAlso
                            svDataSource.slpSlope3D.Specified_GeneralSurfaceList.Count > 0 Then
                        For i As Integer = 0 To svDataSource.slpSlope3D.Specified_GeneralSurfaceList.Count - 1
                            Dim aSurface As OneSurface = svDataSource.slpSlope3D.Specified_GeneralSurfaceList(i)
                            If SoilIndex = aSurface.Discontinuity_Soil_Index Then
                                theCount += 1
                            End If
                        Next
                    End If
                End If
            End If
        End If

        If theCount > 0 Then
            Return ", " & theCount & " Discontinuities"
        Else
            Return ""
        End If
    End Function

    'kMin, fro use check
    'if the value is 0, then maybe means by nothing, which is same to 0. This is for old models.
    Public Function kMin() As Double
        ' Without SVFlux settings the result is 0. For a listed estimation method the kmin comes
        ' from that method's permeability object.
        If SoilSettings_SVFlux Is Nothing Then Return 0.0#
        Select Case SoilSettings_SVFlux.permMethod
            Case Permeability.PERM_METHOD.BrooksAndCorey
                Return SeepPermeabilityBC.kmin
            Case Permeability.PERM_METHOD.PeltatraAndXing
                Return SeepPermeabilityFX.kmin
            Case Permeability.PERM_METHOD.Gardner
                Return SeepPermeabilityG.kmin
            Case Permeability.PERM_METHOD.LeongAndRahardjo
                Return SeepPermeabilityLeong.kmin
            Case Permeability.PERM_METHOD.ModifiedCampbell
                Return SeepPermeabilityMcamp.kmin
            Case Permeability.PERM_METHOD.Campbell
                Return SeepPermeabilityCamp.kmin
            Case Permeability.PERM_METHOD.VanGenuchtenAndMualem
                Return SeepPermeabilityVG.kmin
            Case Permeability.PERM_METHOD.Peltatra2PointMethod
                Return SeepPermeabilityF2PM.kmin
            Case Permeability.PERM_METHOD.ConstantExpression
                'handled below
            Case Else
                'false case
        End Select
        ' ConstantExpression and any unlisted method fall through to the general non-estimation
        ' kmin, or 0 when that is unset.
        Dim minMaterial = SoilSettings_General.kmin_NonEstimationMethod
        If minMaterial.HasValue Then Return minMaterial
        Return 0.0#
    End Function


    ''' <summary>
    ''' Reports whether kmin is applied for the selected permeability method. ModifiedCampbell
    ''' always returns True whatever its settings say, while Campbell, ConstantExpression and
    ''' unlisted methods return False.
    ''' </summary>
    Public Function ApplykMin() As Boolean
        Select Case SoilSettings_SVFlux.permMethod
            Case Permeability.PERM_METHOD.BrooksAndCorey
                Return SeepPermeabilityBC.applyKmin
            Case Permeability.PERM_METHOD.PeltatraAndXing
                Return SeepPermeabilityFX.applyKmin
            Case Permeability.PERM_METHOD.Gardner
                Return SeepPermeabilityG.applyKmin
            Case Permeability.PERM_METHOD.LeongAndRahardjo
                Return SeepPermeabilityLeong.applyKmin
            Case Permeability.PERM_METHOD.ModifiedCampbell
                Return True 'This is ModifiedCampbell
            Case Permeability.PERM_METHOD.VanGenuchtenAndMualem
                Return SeepPermeabilityVG.applyKmin
            Case Permeability.PERM_METHOD.Peltatra2PointMethod
                Return SeepPermeabilityF2PM.applyKmin
        End Select
        Return False
    End Function

    ''' <summary>
    ''' LaboratoryData always writes DATA. Each other listed method defers to the Write_Option of
    ''' its own SWCC object, and unlisted methods default to EQUATION.
    ''' </summary>
    Public Function Get_SWCCWriteOption(theswccMethod As SWCC.SWCC_METHOD) As WRITEOPTION
        Select Case theswccMethod

            Case SWCC.SWCC_METHOD.LaboratoryData
                Return WRITEOPTION.DATA
            Case SWCC.SWCC_METHOD.BrooksAndCorey
                Return SeepSoilBC.Write_Option
            Case SWCC.SWCC_METHOD.PeltatraAndXing
                Return SeepSoilFX.Write_Option
            Case SWCC.SWCC_METHOD.Gardner
                Return SeepSoilG.Write_Option
            Case SWCC.SWCC_METHOD.GitiranaAndPeltatra
                Return SeepSoilGF.Write_Option
            Case SWCC.SWCC_METHOD.vanGenuchten
                Return SeepSoilVG.Write_Option
            Case SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                Return SeepSoilVGM.Write_Option
            Case SWCC.SWCC_METHOD.Peltatra2PointMethod
                Return SeepSoilF2PM.Write_Option
            Case SWCC.SWCC_METHOD.PeltatraBimodal
                Return SeepSoilFB.Write_Option
            Case SWCC.SWCC_METHOD.Vu
                Return SeepSoilVU.Write_Option
            Case SWCC.SWCC_METHOD.Constant_FEHM
                Return SeepSoilConstantFEHM.Write_Option
            Case SWCC.SWCC_METHOD.Linear_FEHM
                Return SeepSoilLinFEHM.Write_Option
            Case SWCC.SWCC_METHOD.LinearMinRlp_FEHM
                Return SeepSoilLinMinRlpFEHM.Write_Option
            Case SWCC.SWCC_METHOD.Corey_FEHM
                Return SeepSoilCoreyFEHM.Write_Option
            Case SWCC.SWCC_METHOD.vanGenuchten_FEHM
                Return SeepSoilVGFEHM.Write_Option
            Case SWCC.SWCC_METHOD.vanGenuchtenBimodal_FEHM
                Return SeepSoilVGBFEHM.Write_Option
            Case SWCC.SWCC_METHOD.Burdine
                Return SeepSoilB.Write_Option
            Case Else

        End Select
        Return WRITEOPTION.EQUATION
    End Function

    ''' <summary>
    ''' Returns the AEV only when the selected SWCC method is listed here and its object reports the
    ''' AEV as valid. Unlisted methods, such as laboratory data, Vu and the FEHM variants, return
    ''' Nothing, the same result as an invalid AEV.
    ''' </summary>
    Public Function GetAirEntrySuction() As Double?
        If SoilSettings_SVFlux Is Nothing Then Return Nothing
        If SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.BrooksAndCorey AndAlso SeepSoilBC.IsAEVValid() Then Return SeepSoilBC.AEV
        If SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.PeltatraAndXing AndAlso SeepSoilFX.IsAEVValid() Then Return SeepSoilFX.AEV
        If SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.Gardner AndAlso SeepSoilG.IsAEVValid() Then Return SeepSoilG.AEV
        If SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.GitiranaAndPeltatra AndAlso SeepSoilGF.IsAEVValid() Then Return SeepSoilGF.AEV
        If SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.vanGenuchten AndAlso SeepSoilVG.IsAEVValid() Then Return SeepSoilVG.AEV
        If SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.vanGenuchtenAndMualem AndAlso SeepSoilVGM.IsAEVValid() Then Return SeepSoilVGM.AEV
        If SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.Peltatra2PointMethod AndAlso SeepSoilF2PM.IsAEVValid() Then Return SeepSoilF2PM.AEV
        If SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.PeltatraBimodal AndAlso SeepSoilFB.IsAEVValid() Then Return SeepSoilFB.AEV
        If SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.Burdine AndAlso SeepSoilB.IsAEVValid() Then Return SeepSoilB.AEV
        Return Nothing
    End Function

    ''' <summary>
    ''' used for model calculator variable
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSoilVarName() As String
        ' The name is rebuilt from SoilName on each call rather than stored, so renaming the soil
        ' changes the calculator variable name.
        Return GeneralCode.NameNonLetterDigitReplace(SoilName)
    End Function

    'using for data management display.
    Public Function GetStageVar(theSolver As GlobalSettings.SOLVER, variableID As Integer) As VariablesStageable.STAGE_VARIABLES
        ' Only the GP solver keeps per-soil stage variables, and a matching variableID returns the
        ' stored entry. For any other solver an existing list is discarded, which removes stored
        ' stage data as a side effect.
        Dim aVar As VariablesStageable.STAGE_VARIABLES = Nothing
        If theSolver = GlobalSettings.SOLVER.GP Then
            If IsNothing(StageVariableList) Then StageVariableList = New ArrayList
            For i = 0 To StageVariableList.Count - 1
                aVar = StageVariableList(i)
                If aVar.variableID = variableID Then
                    Return aVar
                End If
            Next
        Else
            If Not IsNothing(StageVariableList) Then StageVariableList = Nothing
        End If


        ' Default entry: not included, monte_carlo distribution, software NULL and an empty stage
        ' value list. It is stored only under GP, so other solvers get a new, unstored default on
        ' every call.
        aVar = New VariablesStageable.STAGE_VARIABLES
        aVar.variableID = variableID
        aVar.softwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL
        aVar.include = False
        aVar.method = VariablesStageable.DISTRIBUTION_METHOD.monte_carlo
        aVar.stageValueList = New ArrayList
        If theSolver = GlobalSettings.SOLVER.GP Then
            StageVariableList.Add(aVar)
        End If

        Return aVar
    End Function
    ''' <summary>
    ''' Returns the list position for variableID under any solver, creating the list and appending a
    ''' default entry when needed. Example: with 2 entries and no match, a new entry is added and 2
    ''' is returned.
    ''' </summary>
    Public Function GetStageVariableIndex(variableID As Integer) As Integer

        Dim aVar As VariablesStageable.STAGE_VARIABLES = Nothing
        If IsNothing(StageVariableList) Then StageVariableList = New ArrayList

        For i = 0 To StageVariableList.Count - 1
            aVar = StageVariableList(i)
            If aVar.variableID = variableID Then
                Return i
            End If
        Next

        aVar = New VariablesStageable.STAGE_VARIABLES
        aVar.variableID = variableID
        aVar.softwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL
        aVar.include = False
        aVar.method = VariablesStageable.DISTRIBUTION_METHOD.monte_carlo
        aVar.stageValueList = New ArrayList
        StageVariableList.Add(aVar)
        Return StageVariableList.Count - 1
    End Function

#Region "3D Model Fitting"

    ''' <summary>
    ''' calculates the maximum initial stress point of the applied model.
    ''' </summary>
    ''' <param name="theSoilModelType"></param>
    ''' <returns></returns>
    Public Function Get_InitialStressLimit(theSoilModelType As MODEL_THEORY) As Double
        ' Returns the limit stored on the settings object for the given model theory. The
        ' thaw-strain theories read from the thaw compression properties of the SVSolid settings,
        ' and any other theory returns 1.0.
        Select Case theSoilModelType
            Case MODEL_THEORY.EXTENDEDPOWERFUNCTION
                Return SoilSettings_SD_EPF.Lim_epf
            Case MODEL_THEORY.LOG_FUNCTION
                Return SoilSettings_SD_Logarithmic_Function.Lim_p
            Case MODEL_THEORY.POWER_FUNCTION
                Return SoilSettings_SD_Power_Function.Lim_p
            Case MODEL_THEORY.WEIBULLFUNCTION
                Return SoilSettings_SD_WB.Lim_wb

            Case MODEL_THEORY.POWER_THAWSTRAIN_FUNCTION
                Return SoilSettings_SVSolid.ThawCompressProp.PowerFunc.Lim_p
            Case MODEL_THEORY.EXTENDED_POWERTHAWSTRAIN_FUNCTION
                Return SoilSettings_SVSolid.ThawCompressProp.ExtendedPowerFunc.Lim_epf
            Case MODEL_THEORY.LOG_THAWSTRAIN_FUNCTION
                Return SoilSettings_SVSolid.ThawCompressProp.LogFunc.Lim_p
            Case MODEL_THEORY.WEIBULL_THAWSTRAIN_FUNCTION
                Return SoilSettings_SVSolid.ThawCompressProp.WeibullFunc.Lim_wb
        End Select

        Return 1.0
    End Function

    ''' <summary>
    ''' get the effective stress based on the assigned model and stress value.
    ''' </summary>
    ''' <param name="theSoilModelType"></param>
    ''' <param name="dblVr"></param>
    ''' <returns></returns>
    Public Function CalculateEffStressfromVr(theSoilModelType As MODEL_THEORY, dblVr As Double) As Double
        ' Handles only the four non-thaw models. Thaw-strain and other theories return 1, so this
        ' is not a full inverse of CalculateVrfromEffStress for those theories.
        Select Case theSoilModelType
            Case MODEL_THEORY.EXTENDEDPOWERFUNCTION
                Return SoilSettings_SD_EPF.CalculateEffStressFromVr(dblVr)
            Case MODEL_THEORY.LOG_FUNCTION
                Return SoilSettings_SD_Logarithmic_Function.CalculateEffStressFromVr(dblVr)
            Case MODEL_THEORY.POWER_FUNCTION
                Return SoilSettings_SD_Power_Function.CalculateEffStressFromVr(dblVr)
            Case MODEL_THEORY.WEIBULLFUNCTION
                Return SoilSettings_SD_WB.CalculateEffStressFromVr(dblVr)
        End Select

        Return 1

    End Function

    ''' <summary>
    ''' get the stress revise value based on the assigned model and total effective stress.
    ''' </summary>
    ''' <param name="theSoilModelType"></param>
    ''' <param name="dblStress"></param>
    ''' <returns></returns>
    Public Function CalculateVrfromEffStress(theSoilModelType As MODEL_THEORY, dblStress As Double) As Double
        ' Covers both the standard and the thaw-strain model families. Any other theory returns 1,
        ' an ordinary-looking value rather than an error, so callers cannot tell an unsupported
        ' theory from a real result.
        Select Case theSoilModelType
            Case MODEL_THEORY.EXTENDEDPOWERFUNCTION
                Return SoilSettings_SD_EPF.CalculateVrfromEffStress(dblStress)
            Case MODEL_THEORY.LOG_FUNCTION
                Return SoilSettings_SD_Logarithmic_Function.CalculateVrfromEffStress(dblStress)
            Case MODEL_THEORY.POWER_FUNCTION
                Return SoilSettings_SD_Power_Function.CalculateVrfromEffStress(dblStress)
            Case MODEL_THEORY.WEIBULLFUNCTION
                Return SoilSettings_SD_WB.CalculateVrfromEffStress(dblStress)
            Case MODEL_THEORY.POWER_THAWSTRAIN_FUNCTION
                Return SoilSettings_SVSolid.ThawCompressProp.PowerFunc.CalculateVrfromEffStress(dblStress)
            Case MODEL_THEORY.EXTENDED_POWERTHAWSTRAIN_FUNCTION
                Return SoilSettings_SVSolid.ThawCompressProp.ExtendedPowerFunc.CalculateVrfromEffStress(dblStress)
            Case MODEL_THEORY.LOG_THAWSTRAIN_FUNCTION
                Return SoilSettings_SVSolid.ThawCompressProp.LogFunc.CalculateVrfromEffStress(dblStress)
            Case MODEL_THEORY.WEIBULL_THAWSTRAIN_FUNCTION
                Return SoilSettings_SVSolid.ThawCompressProp.WeibullFunc.CalculateVrfromEffStress(dblStress)
        End Select

        Return 1
    End Function

#End Region

End Class
End Namespace
