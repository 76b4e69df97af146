' Converts parsed Slide input blocks for materials, strength functions, probabilistic variables
' and anchors into SYMENIA model data. The shared flag modelInMemory picks the target: when it is
' False, ProcessSoils edits the XML document held in MyXML; when it is True, ProcessSoils and
' ProcessAnchors fill myModel.svFEModelDataSource from the prepared convertedSoilArray and
' convertedSupportTypes. The probability and sensitivity routines look up soils in SoilInfoList by
' material number, so that list must already hold the converted soils, as the in-memory path of
' ProcessSoils leaves it. Both routines map each Slide property index to the same property slot,
' which keeps their per-soil flags aligned. Problems with the input are reported through MakeLog
' rather than stopping the import.
Imports System.Xml
Imports SYMENIA.CLI
Imports ExcelDataReader
Imports NLog
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports System.Data.SQLite
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.CalroTec.Geometry

Namespace SlideConverter
Partial Public Class ImportSlideFile

    ''' <summary>
    ''' Builds an optimizeSurfaces block from "key: value" lines. Each key is trimmed and
    ''' lowercased, so "Max_Iterations : 20" matches "max_iterations" and stores 20. Only the text
    ''' between the first and second colon is used as the value. A line with no colon has no element
    ''' 1 after Split, so it throws. A value that does not convert to the field's type throws
    ''' through CType; nothing here catches it.
    ''' </summary>
    Private Function GetOptimizeSurfaces(lines As List(Of String)) As SlideBlocks.optimizeSurfaces
        Dim optimizeSurfaces As New SlideBlocks.optimizeSurfaces
        For i As Integer = 0 To lines.Count - 1
            ' The key is lowercased so case differences in the file do not matter, but the value
            ' keeps its case.
            Dim strKey As String = lines.Item(i).Split(":").First.Trim.ToLower
            Dim strValue As String = lines.Item(i).Split(":")(1).Trim
            Select Case strKey
                Case "min_delta_fos"
                    optimizeSurfaces.min_delta_fos = CType(strValue, Double)
                    MakeLog("Optimize surfaces option keyword '" & strKey & "' could not be converted.")
                Case "step_reduction_factor"
                    optimizeSurfaces.step_reduction_factor = CType(strValue, Double)
                    MakeLog("Optimize surfaces option keyword '" & strKey & "' could not be converted.")
                Case "max_iterations"
                    optimizeSurfaces.max_iterations = CType(strValue, Integer)
                Case "convex_surfaces_only"
                    optimizeSurfaces.convex_surfaces_only = CType(strValue, Integer)
                    MakeLog("Optimize surfaces option keyword '" & strKey & "' could not be converted.")
                Case "which_surface"
                    optimizeSurfaces.which_surface = CType(strValue, Integer)
                    MakeLog("Optimize surfaces option keyword '" & strKey & "' could not be converted.")
                Case "less_than_fs"
                    optimizeSurfaces.less_than_fs = CType(strValue, Double)
                    MakeLog("Optimize surfaces option keyword '" & strKey & "' could not be converted.")
                Case "snap_distance"
                    optimizeSurfaces.snap_distance = CType(strValue, Double)
                    MakeLog("Optimize surfaces option keyword '" & strKey & "' could not be converted.")
                Case "snap_distance_auto"
                    optimizeSurfaces.snap_distance_auto = CType(strValue, Integer)
                    MakeLog("Optimize surfaces option keyword '" & strKey & "' could not be converted.")
                Case "do_snap"
                    optimizeSurfaces.do_snap = CType(strValue, Integer)
                    MakeLog("Optimize surfaces option keyword '" & strKey & "' could not be converted.")
                Case "use_checks"
                    optimizeSurfaces.use_checks = CType(strValue, Integer)
                    MakeLog("Optimize surfaces option keyword '" & strKey & "' could not be converted.")
                Case "max_concave_angle"
                    optimizeSurfaces.max_concave_angle = CType(strValue, Double)
                    MakeLog("Optimize surfaces option keyword " & strKey & "' could not be converted.")
                Case "use_max_concave_angle"
                    optimizeSurfaces.use_max_concave_angle = CType(strValue, Integer)
                    MakeLog("Optimize surfaces option keyword '" & strKey & "' could not be converted.")
                Case "total_concave_angle"
                    optimizeSurfaces.total_concave_angle = CType(strValue, Double)
                    MakeLog("Optimize surfaces option keyword '" & strKey & "' could not be converted.")
                Case "use_total_concave_angle"
                    optimizeSurfaces.use_total_concave_angle = CType(strValue, Integer)
                    MakeLog("Optimize surfaces option keyword '" & strKey & "' could not be converted.")
                ' Unknown keys are logged and skipped, and the returned object keeps its default
                ' value for every field that was not named.
                Case Else
                    MakeLog("Optimize Surfaces block keyWord not supported: " & strKey)
            End Select
        Next

        Return optimizeSurfaces
    End Function

    ''' <summary>
    ''' Creates one soil per Slide material. The XML path clones a template node and fills it from
    ''' the raw material properties and types. The in-memory path replaces each list entry with its
    ''' converted soil and attaches shear-normal or anisotropic function data by function name.
    ''' numberOfMaterials must not exceed the lengths of the parallel arrays in matprops and
    ''' mattypes, nor the sizes of SoilInfoList and convertedSoilArray.
    ''' </summary>
    Public Sub ProcessSoils(matprops As SlideBlocks.MaterialProperties, _
                            mattypes As SlideBlocks.MaterialTypes,
                            numberOfMaterials As Integer)

        If modelInMemory = False Then

            ' Absolute XPath to the first Soil node, which serves as the template for every
            ' material.
            Dim SoilsPath As String = "/SVSXMLModel/SYMENIA_Front_End_Model/Soils/Soil"

            ' SelectSingleNode returns Nothing when the template is absent, so the document must
            ' contain it before this runs.
            Dim Soils As XmlNode = MyXML.SelectSingleNode(SoilsPath)

            ' Appends numberOfMaterials - 1 copies of the template so that the parent ends with
            ' one Soil node per material. With 3 materials, two clones are added, giving nodes
            ' 0..2. With 0 or 1 materials the loop does not run.
            For i = 1 To numberOfMaterials - 1
                Soils.ParentNode.AppendChild(Soils.Clone)
            Next
            For i As Integer = 0 To numberOfMaterials - 1

                ' getMatType(0) is always used, so every soil is written with the "Mohr_Coulomb"
                ' type. The colour becomes "ARGBColor:255:r:g:b" with full alpha; for example red
                ' 200, green 100 and blue 50 give "ARGBColor:255:200:100:50".
                XMLHelper.ChangeSoilBlocks(i, SoilsPath, _
                                           getMatType(0), _
                                           matprops.MaterialNames(i), _
                                           "ARGBColor:255:" & matprops.reds(i).ToString & ":" & matprops.greens(i).ToString & ":" & _
                                           matprops.blues(i).ToString, _
                                           mattypes.cs(i),
                                           mattypes.phis(i),
                                           mattypes.uws(i))
            Next


            ' The XML path ends here; the in-memory code below applies only when modelInMemory is
            ' True.
            Return
        End If

        For i As Integer = 0 To numberOfMaterials - 1

            ' The current list entry is read only to keep its SoilIndex. All its other data is
            ' replaced by the converted soil.
            Dim soil As OneSoil = myModel.svFEModelDataSource.SoilInfoList.Item(i)

            Dim soilIndex As Integer = soil.SoilIndex

            soil = convertedSoilArray(i)

            ' Restoring the original SoilIndex keeps references to this soil by index valid after
            ' the swap.
            soil.SoilIndex = soilIndex


            ' Only the two function-based strength models need extra vertex data. All other models
            ' keep what the converted soil already holds.
            Select Case soil.MaterialStrengthIndex
                Case Constant.MATERIAL_STRENGTH_INDEX.Shear_Normal_Function
                    ' Searches the parallel funcNames, funcVertices and funcData lists for the
                    ' function named by this material. The first match wins. If no name matches,
                    ' the soil's function data is left unchanged.
                    For j = 0 To _blocks.strengthFunctions.funcData.Count - 1
                        If _blocks.strengthFunctions.funcNames(j) = mattypes.funcNames(i) Then
                            Dim shearNormalFunction As New MaterialStrength.Shear_Normal_Function
                            shearNormalFunction.nVertex = _blocks.strengthFunctions.funcVertices(j)
                            ' The array holds nVertex points. A count of 0 gives an empty array,
                            ' and a data list shorter than the vertex count throws inside the
                            ' loop.
                            Dim points(0 To shearNormalFunction.nVertex - 1) As SIMPLE_3D_POINT_F
                            For k = 0 To _blocks.strengthFunctions.funcVertices(j) - 1
                                ' Each data line is split on spaces with empty entries dropped,
                                ' and tokens 1 and 3 are taken as X and Y. For example "a 10 b 25"
                                ' gives X = 10 and Y = 25. The strings are converted implicitly,
                                ' so a non-numeric token throws.
                                points(k).X = _blocks.strengthFunctions.funcData(j)(k).Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)(1)
                                points(k).Y = _blocks.strengthFunctions.funcData(j)(k).Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)(3)
                            Next

                            shearNormalFunction.pVertex = points
                            soil.aSlopeSoil.MaterialStrength.ShearNormalFunction = shearNormalFunction
                            Exit For
                        End If
                    Next
                ' The anisotropic function stores, for each vertex, an angle plus a Mohr-Coulomb
                ' pair (c and Phai).
                Case Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Function


                    For j = 0 To _blocks.strengthFunctions.funcData.Count - 1
                        If _blocks.strengthFunctions.funcNames(j) = mattypes.funcNames(i) Then
                            Dim AnisoFunc As New MaterialStrength.Anisotropic_Function
                            AnisoFunc.nVertex = _blocks.strengthFunctions.funcVertices(j)
                            Dim ang(0 To AnisoFunc.nVertex - 1) As Double
                            Dim mc(0 To AnisoFunc.nVertex - 1) As MaterialStrength.Mohr_Coulomb_Strength
                            For k = 0 To _blocks.strengthFunctions.funcVertices(j) - 1
                                ' The same token layout is used with three values: tokens 1, 3 and
                                ' 5 become angle, c and Phai. "a 30 b 5 c 25" gives angle 30, c 5
                                ' and Phai 25.
                                ang(k) = _blocks.strengthFunctions.funcData(j)(k).Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)(1)
                                mc(k).c = _blocks.strengthFunctions.funcData(j)(k).Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)(3)
                                mc(k).Phai = _blocks.strengthFunctions.funcData(j)(k).Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)(5)
                            Next

                            AnisoFunc.pAngle = ang
                            AnisoFunc.pMC = mc
                            soil.aSlopeSoil.MaterialStrength.AnisotropicFunction = AnisoFunc
                            Exit For
                        End If
                    Next
            End Select

            ' Writing the soil back puts the updated value into the list at position i.
            myModel.svFEModelDataSource.SoilInfoList(i) = soil
        Next


    End Sub


    ''' <summary>
    ''' Turns Slide material random variables into probabilistic settings on each soil. Entry i
    ''' names a soil by list position (materialNumbers), a Slide property index
    ''' (materialProperties), a distribution code and its relative max, relative min and standard
    ''' deviation. The parallel arrays must each have at least num entries.
    ''' </summary>
    Public Sub processMaterialProbability(materialRandomVars As SlideBlocks.materialRandomVars)

        Dim matTypeIndex As Integer
        Dim i As Integer
        Dim matIndex As Integer
        For i = 0 To materialRandomVars.num - 1

            ' materialNumbers(i) is used directly as a SoilInfoList position, so it must be in
            ' range.
            Dim soil As OneSoil = myModel.svFEModelDataSource.SoilInfoList.Item(materialRandomVars.materialNumbers(i))

            ' A soil's probability data is created lazily on its first random variable, so later
            ' variables for the same soil add to the same arrays.
            If soil.ProbStatData Is Nothing Then
                soil.ProbStatData = New PROB_STAT_DATA
                ' All three arrays are sized to the property count that PROB_STAT_DATA reports for
                ' EVNERA. ReDim to n - 1 gives n elements. Slot indices below go up to 46, so that
                ' count must exceed 46 or the assignment at the end throws.
                Dim nProbabilityParameters As Integer = soil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.EVNERA)
                ReDim Preserve soil.ProbStatData.blnProbabilityPropertyChecked(nProbabilityParameters - 1)
                ReDim Preserve soil.ProbStatData.ProbabilityParameters(nProbabilityParameters - 1)
                ReDim Preserve soil.ProbStatData.blnSensitivityPropertyChecked(nProbabilityParameters - 1)
            End If

            ' Maps the Slide property index to the internal property slot. Some properties use a
            ' different slot for certain strength models. For example, property 1 maps to slot 1
            ' by default, slot 20 for Anisotropic_Strength and slot 44 for Anisotropic_Linear_2.
            ' This table must match the one in processMaterialSensitivity.
            matIndex = materialRandomVars.materialProperties(i)
            Select Case matIndex
                Case 0

                    ' The ifs below test different strength models, so at most one override
                    ' applies, and otherwise slot 0 remains.
                    matTypeIndex = 0
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                        matTypeIndex = 6
                    End If
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        matTypeIndex = 19
                    End If
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        matTypeIndex = 40
                    End If
                Case 1
                    matTypeIndex = 1
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        matTypeIndex = 20
                    End If
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        matTypeIndex = 44
                    End If
                Case 2
                    matTypeIndex = 2
                Case 4
                    matTypeIndex = 21
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        matTypeIndex = 41
                    End If
                Case 5
                    matTypeIndex = 22
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        matTypeIndex = 45
                    End If
                Case 6
                    matTypeIndex = 23
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        matTypeIndex = 46
                    End If
                Case 7
                    matTypeIndex = 8
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen Then
                        matTypeIndex = 13
                    End If
                Case 8
                    matTypeIndex = 11
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen Then
                        matTypeIndex = 16
                    End If
                Case 9
                    matTypeIndex = 10
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen Then
                        matTypeIndex = 15
                    End If
                Case 10
                    matTypeIndex = 18
                Case 11
                    matTypeIndex = 28
                Case 12
                    matTypeIndex = 3
                Case 13
                    matTypeIndex = 4
                Case 14
                    matTypeIndex = 5
                Case 15
                    matTypeIndex = 36
                Case 16
                    matTypeIndex = 37
                Case 17
                    matTypeIndex = 38
                Case 24
                    matTypeIndex = 7
                Case 25
                    matTypeIndex = 39
                Case 37
                    matTypeIndex = 42
                Case 38
                    matTypeIndex = 43
                Case 39
                    matTypeIndex = 29
                ' Unmapped properties get slot -1, which skips the parameter assignment below;
                ' only a log entry is written. Indices 3, 26 to 30 and 33 and 34, for example,
                ' reach the generic message through the inner Case Else.
                Case Else
                    matTypeIndex = -1
                    Select Case materialRandomVars.materialProperties(i)
                        Case 23
                            MakeLog("Probabilistic analyses for the Ru coeffiecint not available, material: " & soil.SoilName)
                        Case 18
                            MakeLog("Could not apply probabilistic parameters to Powercurve Waviness factor, material: " & soil.SoilName)
                        Case 19
                            MakeLog("Could not apply probabilistic parameters to Hyperbolic material model, material: " & soil.SoilName)
                        Case 20
                            MakeLog("Could not apply probabilistic parameters to Hyperbolic material model, material: " & soil.SoilName)
                        ' Indices 21 and 22 jump to the generic "not available" message shared
                        ' with the inner Case Else.
                        Case 21, 22
                            GoTo NotAvailable
                        Case 31, 32, 35, 36
                            MakeLog("Could not apply probabilistic parameters to Drained/Undrained material model, material: " & soil.SoilName)
                        Case Else
NotAvailable:
                            MakeLog("Probabilistic analyses for the SLIDE probabilistic index number: " & materialRandomVars.materialProperties(i) & " not available.")
                    End Select
            End Select

            ' Each mapped variable marks its slot and replaces any earlier parameters in that
            ' slot, so a second variable for the same soil and property overwrites the first.
            If matTypeIndex > -1 Then
                soil.ProbStatData.blnProbabilityPropertyChecked(matTypeIndex) = True
                soil.ProbStatData.ProbabilityParameters(matTypeIndex) = New Slope_DEF.ProbabilityParameters
                ' Distribution codes 2 to 8 map to named methods. Any other code is logged and
                ' falls back to point_3.
                Select Case materialRandomVars.distributionType(i)
                    Case (2)
                        soil.ProbStatData.ProbabilityParameters(matTypeIndex).method = VariablesStageable.DISTRIBUTION_METHOD.monte_carlo
                    Case (3)
                        soil.ProbStatData.ProbabilityParameters(matTypeIndex).method = VariablesStageable.DISTRIBUTION_METHOD.uniform
                    Case (4)
                        soil.ProbStatData.ProbabilityParameters(matTypeIndex).method = VariablesStageable.DISTRIBUTION_METHOD.triangular
                    Case (5)
                        soil.ProbStatData.ProbabilityParameters(matTypeIndex).method = VariablesStageable.DISTRIBUTION_METHOD.Beta
                    Case (6)
                        soil.ProbStatData.ProbabilityParameters(matTypeIndex).method = VariablesStageable.DISTRIBUTION_METHOD.exponential
                    Case (7)
                        soil.ProbStatData.ProbabilityParameters(matTypeIndex).method = VariablesStageable.DISTRIBUTION_METHOD.log_normal
                    Case (8)
                        soil.ProbStatData.ProbabilityParameters(matTypeIndex).method = VariablesStageable.DISTRIBUTION_METHOD.Gamma
                    Case Else
                        MakeLog("Distribution method not recognized for Cohesion property, material: " & soil.SoilName & " Will use normal distribution.")
                        soil.ProbStatData.ProbabilityParameters(matTypeIndex).method = VariablesStageable.DISTRIBUTION_METHOD.point_3
                End Select
                ' Relative max, relative min and standard deviation are copied unchanged from the
                ' Slide block.
                soil.ProbStatData.ProbabilityParameters(matTypeIndex).RelMax = materialRandomVars.relativeMaxs(i)
                soil.ProbStatData.ProbabilityParameters(matTypeIndex).RelMin = materialRandomVars.relativeMins(i)
                soil.ProbStatData.ProbabilityParameters(matTypeIndex).SDeviation = materialRandomVars.standardDeviations(i)
            End If

        Next

    End Sub
    ''' <summary>
    ''' Turns Slide material random variables into sensitivity entries. It uses the same soil
    ''' lookup, lazy array setup and property-slot table as processMaterialProbability, but it marks
    ''' blnSensitivityPropertyChecked and appends one SensitivityParameter per mapped variable to
    ''' the global settings list instead of filling ProbabilityParameters.
    ''' </summary>
    Public Sub processMaterialSensitivity(materialRandomVars As SlideBlocks.materialRandomVars)

        Dim matTypeIndex As Integer
        Dim i As Integer
        Dim matIndex As Integer
        For i = 0 To materialRandomVars.num - 1

            ' materialNumbers(i) is again a SoilInfoList position and must be in range.
            Dim soil As OneSoil = myModel.svFEModelDataSource.SoilInfoList.Item(materialRandomVars.materialNumbers(i))

            ' This setup is identical to the probability path, so whichever routine runs first
            ' creates the arrays and the other reuses them.
            If soil.ProbStatData Is Nothing Then
                soil.ProbStatData = New PROB_STAT_DATA
                Dim nProbabilityParameters As Integer = soil.ProbStatData.TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.EVNERA)
                ReDim Preserve soil.ProbStatData.blnProbabilityPropertyChecked(nProbabilityParameters - 1)
                ReDim Preserve soil.ProbStatData.ProbabilityParameters(nProbabilityParameters - 1)
                ReDim Preserve soil.ProbStatData.blnSensitivityPropertyChecked(nProbabilityParameters - 1)
            End If

            matIndex = materialRandomVars.materialProperties(i)
            ' This table must stay identical to the one in processMaterialProbability so that both
            ' routines flag the same slot for a given property.
            Select Case matIndex
                Case 0

                    matTypeIndex = 0
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                        matTypeIndex = 6
                    End If
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        matTypeIndex = 19
                    End If
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        matTypeIndex = 40
                    End If
                Case 1
                    matTypeIndex = 1
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        matTypeIndex = 20
                    End If
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        matTypeIndex = 44
                    End If
                Case 2
                    matTypeIndex = 2
                Case 4
                    matTypeIndex = 21
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        matTypeIndex = 41
                    End If
                Case 5
                    matTypeIndex = 22
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        matTypeIndex = 45
                    End If
                Case 6
                    matTypeIndex = 23
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        matTypeIndex = 46
                    End If
                Case 7
                    matTypeIndex = 8
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen Then
                        matTypeIndex = 13
                    End If
                Case 8
                    matTypeIndex = 11
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen Then
                        matTypeIndex = 16
                    End If
                Case 9
                    matTypeIndex = 10
                    If soil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen Then
                        matTypeIndex = 15
                    End If
                Case 10
                    matTypeIndex = 18
                Case 11
                    matTypeIndex = 28
                Case 12
                    matTypeIndex = 3
                Case 13
                    matTypeIndex = 4
                Case 14
                    matTypeIndex = 5
                Case 15
                    matTypeIndex = 36
                Case 16
                    matTypeIndex = 37
                Case 17
                    matTypeIndex = 38
                Case 24
                    matTypeIndex = 7
                Case 25
                    matTypeIndex = 39
                Case 37
                    matTypeIndex = 42
                Case 38
                    matTypeIndex = 43
                Case 39
                    matTypeIndex = 29
                ' Unmapped indices give slot -1 and produce only a log entry, with the same
                ' grouping as the probability routine.
                Case Else
                    matTypeIndex = -1
                    Select Case materialRandomVars.materialProperties(i)
                        Case 23
                            MakeLog("Sensitivity analyses for the Ru coeffiecint not available, material: " & soil.SoilName)
                        Case 18
                            MakeLog("Could not apply sensitivity parameters to Powercurve Waviness factor, material: " & soil.SoilName)
                        Case 19
                            MakeLog("Could not apply sensitivity parameters to Hyperbolic material model, material: " & soil.SoilName)
                        Case 20
                            MakeLog("Could not apply sensitivity parameters to Hyperbolic material model, material: " & soil.SoilName)
                        Case 21, 22
                            GoTo NotAvailable
                        Case 31, 32, 35, 36
                            MakeLog("Could not apply sensitivity parameters to Drained/Undrained material model, material: " & soil.SoilName)
                        Case Else
NotAvailable:
                            MakeLog("Sensitivity analyses for the SLIDE probabilistic index number: " & materialRandomVars.materialProperties(i) & " not available.")
                    End Select
            End Select

            ' Only mapped properties add a sensitivity entry. The list is appended to rather than
            ' deduplicated, so repeated variables add repeated entries.
            If matTypeIndex > -1 Then
                soil.ProbStatData.blnSensitivityPropertyChecked(matTypeIndex) = True
                ' The parameter records both the soil's own SoilIndex and its list position,
                ' together with the property slot and the relative max and min as the varied
                ' range.
                Dim param As New Slope_DEF.SensitivityParameter With {
                     .SensitivityType = Constant.SENSITIVITY_TYPE.Material,
                     .PropertyIndex = matTypeIndex,
                     .SoilIndex = soil.SoilIndex,
                     .SoilInfoIndex = materialRandomVars.materialNumbers(i),
                         .vMax = materialRandomVars.relativeMaxs(i),
                         .vMin = materialRandomVars.relativeMins(i)}

                myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.
                ProbabilityAndSensitivitySettings.SensitivityParametersList.Add(param)
            End If

        Next

        ' Seismic random variables are not converted. If either the horizontal or the vertical
        ' flag equals 1, one log entry is written after all materials are done.
        If _blocks.seismicRandamVar.isOnHor = 1 Or _blocks.seismicRandamVar.isOnVer = 1 Then
            MakeLog("Could not apply seisemic Sensitivity analyses.")
        End If

    End Sub

    ''' <summary>
    ''' Creates one two-point support per Slide anchor, but only when modelInMemory is True;
    ''' otherwise it does nothing. The parallel anchor arrays (X1s, Y1s, X2s, Y2s, materials) must
    ''' have at least as many entries as anchors.Numbers.
    ''' </summary>
    Public Sub ProcessAnchors(matprops As SlideBlocks.MaterialProperties,
                              anchTypes As SlideBlocks.AnchorTypes,
                              numberOfAnchors As Integer,
                              anchors As SlideBlocks.anchors)

        If modelInMemory = True Then

            ' The support property list is replaced with the converted support types, so
            ' PropertyID values below are positions in that list.
            myModel.svFEModelDataSource.slpSlope2D.supportPropertyList = convertedSupportTypes

            ' Each anchor gives a new support with a fresh ID from GetUniqueIndexID, so IDs do not
            ' depend on anchor numbers.
            For i As Integer = 0 To anchors.Numbers.Count - 1
                Dim supp As New Slope_DEF.SUPPORT
                supp.SupportID = myModel.svFEModelDataSource.GetUniqueIndexID()
                supp.PointStart.X = anchors.X1s(i)
                supp.PointStart.Y = anchors.Y1s(i)
                supp.PointEnd.X = anchors.X2s(i)
                supp.PointEnd.Y = anchors.Y2s(i)

                ' PropertyID is the position of the anchor's material name in AnchorNames. This
                ' assumes convertedSupportTypes follows the same order as AnchorNames.
                supp.PropertyID = anchTypes.AnchorNames.IndexOf(anchors.materials(i))
                ' Every support is assigned to region 1.
                supp.RegionID = 1
                ' The support geometry is a single segment, stored as the start point followed by
                ' the end point.
                supp.LinesList.Add(supp.PointStart)
                supp.LinesList.Add(supp.PointEnd)

                supp.blnSet = True

                myModel.svFEModelDataSource.slpSlope2D.SupportList.Add(supp)

            Next

            ' The in-memory path ends here. With modelInMemory False, the Sub returns without
            ' creating supports.
            Return
        End If
    End Sub

    ''' <summary>
    ''' Maps a Slide material type code to a SYMENIA type name. Only code "0" (Mohr_Coulomb) is
    ''' defined, so any other code throws KeyNotFoundException. The integer 0 passed from
    ''' ProcessSoils is converted implicitly to the key "0".
    ''' </summary>
    Private Function getMatType(typecode As String) As String
        Dim matTypes As New Dictionary(Of String, String) From {{"0", "Mohr_Coulomb"}}
        Return matTypes(typecode)
    End Function

End Class
End Namespace
