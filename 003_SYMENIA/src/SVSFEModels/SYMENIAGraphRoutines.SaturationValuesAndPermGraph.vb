' Computes soil-water characteristic values at a suction limit taken from a fitting method, and
' builds a conductivity (or air conductivity, or sorption) graph for one soil.
' Calc_ValuesAtSaturationSuction gets the suction limits for the chosen SWCC method from
' GeneralCode, then gets that method's saturated water content, fitting parameters and, where
' used, residual content, and returns the water content and curve slope through ByRef outputs.
' Seep_Graph_Perm reads display units from the model and prepares ksat. It calls
' Seep_Digi_Perm_Total once per permeability method, adds each resulting series to the graph, and
' finishes the graph with axis titles chosen by product and method. Both functions report success
' as a Boolean.
#Region "Imports"

Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports SYMENIA.Utilities
Imports SYMENIA.Model
Imports System.Collections.Generic
Imports SYMENIA.SVSFEModels.SVSFEModelData
Imports SYMENIA.SVSFEModels.Materials.SVFlux

#End Region 'Imports

Namespace SVSFEModels

    Partial Public Class SYMENIAGraphRoutines

        ''' <summary>
        ''' Returns True only when the method has a case and every lookup in that case succeeds;
        ''' theVWC and theStorage then hold the water content and slope at suction SA. When a lookup
        ''' fails, control falls out of the Select, and a VB Function that reaches its end without a
        ''' Return yields False.
        ''' </summary>
        Public Shared Function Calc_ValuesAtSaturationSuction(ByVal theswccMethod As SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD, ByVal unittype As GeneralDEF.UNIT_TYPE, ByVal aSoil As SVSFEModels.Materials.OneSoil, ByRef theVWC As Double, ByRef theStorage As Double) As Boolean

            ' SA is the suction at which both values are evaluated. SA_Min is a lower limit that
            ' only the PeltatraAndXing formulas and the PeltatraBimodal slope use.
            Dim SA As Double
            Dim SA_Min As Double

            ' Supplies SA and SA_Min for this method, unit type and soil, before any case
            ' evaluates the curve.
            GeneralCode.Get_FitEstimationLimits(theswccMethod, unittype, aSoil, SA, SA_Min)

            ' Outputs are reset first, so any False return leaves both at zero rather than at the
            ' caller's earlier values.
            theVWC = 0.0
            theStorage = 0 'May replace by SWRCMEthod to check other scenarios of saturated volumetric function.

            ' Each case follows the same chain: saturated content thetas, then the method's
            ' fitting parameters (plus residual content where the case asks for one), then VWC and
            ' slope at SA. A failed lookup skips the assignments.
            Select Case theswccMethod
                Case SWCC.SWCC_METHOD.PeltatraAndXing
                    Dim thetas As Double
                    If GeneralCode.Get_Theta_S(aSoil, False, thetas) Then
                        Dim A As Double 'Fitting parameters
                        Dim N As Double
                        Dim M As Double
                        Dim C As Double
                        ' Find_Param fills as many outputs as the method needs, here four; this
                        ' case fetches no residual content.
                        If GeneralCode.Find_Param(SWCC.SWCC_METHOD.PeltatraAndXing, aSoil, -1, False, A, N, M, C) Then
                            ' genu_vwc reads its parameter slots by position, and each method
                            ' fills them differently. Here they hold A, N, M, C and SA_Min, while
                            ' the van Genuchten case below puts theta_r and 0 in the last two.
                            theVWC = GeneralCode.genu_vwc(SA, A, N, M, C, SA_Min, SWCC.SWCC_METHOD.PeltatraAndXing, thetas)
                            theStorage = GeneralCode.Curve_1_Slope(SA, thetas, A, N, M, C, SA_Min)
                            Return True
                        End If
                    End If
                Case SWCC.SWCC_METHOD.vanGenuchten
                    Dim thetas As Double
                    If GeneralCode.Get_Theta_S(aSoil, False, thetas) Then
                        Dim a As Double
                        Dim n As Double
                        Dim m As Double
                        Dim theta_r As Double
                        ' Both the parameters and the residual content must be found; AndAlso
                        ' skips the residual lookup when the parameter lookup fails.
                        If GeneralCode.Find_Param(SWCC.SWCC_METHOD.vanGenuchten, aSoil, -1, False, a, n, m) AndAlso
                            GeneralCode.Get_ResidualVWC(SWCC.SWCC_METHOD.vanGenuchten, aSoil, False, 0, False, theta_r) Then
                            theVWC = GeneralCode.genu_vwc(SA, a, n, m, theta_r, 0, SWCC.SWCC_METHOD.vanGenuchten, thetas)
                            theStorage = GeneralCode.Curve_2_Slope(SA, thetas, a, n, m, theta_r)
                            Return True
                        End If
                    End If
                Case SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                    Dim thetas As Double
                    If GeneralCode.Get_Theta_S(aSoil, False, thetas) Then
                        Dim a As Double
                        Dim n As Double
                        Dim theta_r As Double
                        If GeneralCode.Find_Param(SWCC.SWCC_METHOD.vanGenuchtenAndMualem, aSoil, -1, False, a, n) AndAlso
                            GeneralCode.Get_ResidualVWC(SWCC.SWCC_METHOD.vanGenuchtenAndMualem, aSoil, False, 0, False, theta_r) Then
                            ' This method fetches no m, so theta_r moves into the fourth slot and
                            ' 1 fills the fifth, unlike the plain van Genuchten call above.
                            theVWC = GeneralCode.genu_vwc(SA, a, n, theta_r, 1, 0, SWCC.SWCC_METHOD.vanGenuchtenAndMualem, thetas)
                            theStorage = GeneralCode.Curve_3_Slope(SA, thetas, a, n, theta_r)
                            Return True
                        End If
                    End If
                Case SWCC.SWCC_METHOD.Gardner
                    Dim thetas As Double
                    If GeneralCode.Get_Theta_S(aSoil, False, thetas) Then
                        Dim A As Double
                        Dim N As Double
                        Dim theta_r As Double
                        ' Gardner parameters are received in the order N, A and are passed to
                        ' genu_vwc and Curve_5_Slope in that same order.
                        If GeneralCode.Find_Param(SWCC.SWCC_METHOD.Gardner, aSoil, -1, False, N, A) AndAlso
                            GeneralCode.Get_ResidualVWC(SWCC.SWCC_METHOD.Gardner, aSoil, False, 0, False, theta_r) Then
                            theVWC = GeneralCode.genu_vwc(SA, N, A, theta_r, 1.0, 0.0, SWCC.SWCC_METHOD.Gardner, thetas)
                            theStorage = GeneralCode.Curve_5_Slope(SA, thetas, N, A, theta_r)
                            Return True
                        End If
                    End If
                Case SWCC.SWCC_METHOD.BrooksAndCorey
                    Dim thetas As Double
                    If GeneralCode.Get_Theta_S(aSoil, False, thetas) Then
                        Dim hb As Double
                        Dim lambda As Double
                        Dim theta_r As Double
                        If GeneralCode.Find_Param(SWCC.SWCC_METHOD.BrooksAndCorey, aSoil, -1, False, hb, lambda) AndAlso
                            GeneralCode.Get_ResidualVWC(SWCC.SWCC_METHOD.BrooksAndCorey, aSoil, False, 0, False, theta_r) Then
                            ' Brooks and Corey uses its own VWC routine and has no slope routine
                            ' here, so storage stays 0.0 even on success.
                            theVWC = GeneralCode.genu_12_vwc(SA, hb, lambda, theta_r, thetas)
                            theStorage = 0.0
                            Return True
                        End If
                    End If
                Case SWCC.SWCC_METHOD.PeltatraBimodal
                    Dim thetas As Double
                    If GeneralCode.Get_Theta_S(aSoil, False, thetas) Then
                        Dim sub_1_theta_s As Double
                        Dim a_1 As Double
                        Dim n_1 As Double
                        Dim m_1 As Double
                        Dim a_2 As Double
                        Dim n_2 As Double
                        Dim m_2 As Double
                        Dim C_2 As Double
                        ' Eight parameters come back from one call in the order declared above.
                        ' SWCC_Bi then receives them in a different order, with m_2 right after
                        ' thetas, plus the soil's unit.
                        If GeneralCode.Find_Param(SWCC.SWCC_METHOD.PeltatraBimodal, aSoil, -1, False, a_1, n_1, m_1, sub_1_theta_s, a_2, n_2, m_2, C_2) Then
                            theVWC = GeneralCode.SWCC_Bi(SA, thetas, m_2, a_1, n_1, m_1, sub_1_theta_s, a_2, n_2, C_2, aSoil.SoilUnit)
                            ' The slope uses the single-curve Curve_1_Slope with the first
                            ' parameter set, C_2 and SA_Min.
                            theStorage = GeneralCode.Curve_1_Slope(SA, thetas, a_1, n_1, m_1, C_2, SA_Min)
                            Return True
                        End If
                    End If
                Case SWCC.SWCC_METHOD.GitiranaAndPeltatra
                    Dim thetas As Double
                    If GeneralCode.Get_Theta_S(aSoil, False, thetas) Then
                        Dim a As Double
                        Dim n As Double
                        Dim b As Double
                        Dim psi_c As Double
                        ' This method fetches no residual content; psi_c goes to both the VWC and
                        ' slope routines, and the slope routine is given no thetas.
                        If GeneralCode.Find_Param(SWCC.SWCC_METHOD.GitiranaAndPeltatra, aSoil, -1, False, a, n, b, psi_c) Then
                            theVWC = GeneralCode.genu_15_vwc(SA, a, n, b, psi_c, thetas)
                            theStorage = GeneralCode.Curve_8_Slope(SA, a, n, b, psi_c)
                            Return True
                        End If
                    End If

                ' Methods not listed above return False immediately, with both outputs still zero.
                Case Else
                    Return False
            End Select

        End Function

        ''' <summary>
        ''' Returns the result of Graph_Finish_Specific when at least one series was added,
        ''' otherwise False. The optional ByRef arguments kSquared, SuctionList and KList are handed
        ''' on to Seep_Digi_Perm_Total unchanged by this function.
        ''' </summary>
        Public Shared Function Seep_Graph_Perm(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                               ByVal currentSoil As Materials.OneSoil, ByRef objGraph As SYMENIAGraphSource,
                                               ByVal PermMethodList As List(Of SVSFEModels.Materials.SVFlux.Permeability.PERM_METHOD),
                                               ByVal SWCCMethodList As List(Of SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD),
                                               ByVal blnShowMsg As Boolean, ByVal objSYMENIAModel As Model.LanroRenModel,
                                               Optional ByVal intStage As Integer = -1,
                                               Optional ByVal calledFromAcuMesh As Boolean = False,
                                               Optional ByRef kSquared As String = "",
                                               Optional ByVal currentTimestep As Integer = -1,
                                               Optional ByVal currentStateNumber As Integer = -1,
                                               Optional ByVal currentRegionIndex As Integer = -1,
                                               Optional ByVal currentLayerName As String = "",
                                               Optional ByRef SuctionList As List(Of Double) = Nothing,
                                               Optional ByRef KList As List(Of Double) = Nothing,
                                               Optional ByVal blnDataPointsInsteadEquationForMatVer As Boolean = False) As Boolean

            ' vPermList, the three name indices and vPermNumPoints are passed to
            ' Seep_Digi_Perm_Total and then to GraphicsServer_Series, carrying each series'
            ' description between the two calls; they are reused on every loop pass.
            Dim vPermList As String, vStrNameX_SWCC As Integer, vStrNameY_SWCC As Integer, vStrNameY2_SWCC As Integer, vPermNumPoints As Integer
            Dim numcurves_Drained_1 As Integer, bln_Drained_1 As Integer, i As Integer
            Dim adsorptionUnits As String = ""
            Dim concentrationUnits As String = ""
            Dim airPressureUnits As String = ""
            Dim airConductivityUnits As String = ""
            ' Point count passed to Seep_Digi_Perm_Total for every curve.
            Dim NumPoints_ As Integer = 300
            'Unit should come from objLanroRenModel
            If objSYMENIAModel IsNot Nothing AndAlso objSYMENIAModel.svFEModelDataSource IsNot Nothing AndAlso objSYMENIAModel.svFEModelDataSource.ModelProcessDetailsList IsNot Nothing Then
                ' Units are read only when the model, its FE data source and its process-details
                ' list all exist. Otherwise the strings stay empty and the titles below show empty
                ' parentheses, e.g. "Soil suction ()". Stress units label the pressure axes and
                ' velocity units label the conductivity axes.
                airPressureUnits = GeneralDEF.UNITS.GetUnits(softwareID, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, "Stress", "")

                airConductivityUnits = GeneralDEF.UNITS.GetUnits(softwareID, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, "velocity", "")

                ' This test reads the global SoftwareID, not the softwareID argument; adsorption
                ' and concentration units only appear in the CHEMFLUX titles below.
                If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then

                    adsorptionUnits = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, "Adsorption", "")
                    concentrationUnits = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, "Concentration", "")

                End If
            End If

            numcurves_Drained_1 = 0
            'Ksat1 vs Suction data
            vPermList = ""

            objGraph.SetAxisType(True, True, False)
            Dim varNames As New List(Of String)
            Dim meshFileName As String = ""
            ' Variable names and the mesh file name are looked up only for calls from the mesh
            ' path; otherwise an empty list and an empty string are passed on.
            If calledFromAcuMesh Then

                varNames = objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)
                meshFileName = objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.FileFullName
            End If
            ' One ksat value, taken from the soil's user setting, is shared by every curve in the
            ' loop.
            Dim ksat As Double = currentSoil.SoilSettings_SVFlux.ksatUser

            'apply viscosity to ksat value (if apllicable)
            If objSYMENIAModel IsNot Nothing AndAlso objSYMENIAModel.svFEModelDataSource IsNot Nothing Then
                ApplyViscosityToKsat(objSYMENIAModel.svFEModelDataSource, ksat)
            End If

            ' One curve per permeability method. SWCCMethodList(i) is paired with
            ' PermMethodList(i), so SWCCMethodList needs at least as many entries as
            ' PermMethodList.
            For i = 0 To PermMethodList.Count - 1
                Dim xArray As New List(Of Double)
                Dim yArray As New List(Of Double)
                Dim darcyQArray As New List(Of Double) 'NOT RELEVANT AND NOT USED. EMPTY LIST

                ' Returns an integer that is positive when data was produced and fills xArray and
                ' yArray with points. The minimum-k flag and value come from the soil, and the FE
                ' data source is passed as Nothing when there is no model.
                bln_Drained_1 = Seep_Digi_Perm_Total(softwareID, currentSoil, PermMethodList(i), SWCCMethodList(i), ksat, currentSoil.ApplykMin(), currentSoil.kMin(),
                                                     xArray, yArray, vPermList, vStrNameX_SWCC, vStrNameY_SWCC, vStrNameY2_SWCC, vPermNumPoints, NumPoints_,
                                                     blnShowMsg, If(objSYMENIAModel IsNot Nothing, objSYMENIAModel.svFEModelDataSource, Nothing), intStage, calledFromAcuMesh, varNames, meshFileName, kSquared,
                                                     currentTimestep, currentStateNumber, currentRegionIndex, currentLayerName, SuctionList, KList, blnDataPointsInsteadEquationForMatVer)
                If bln_Drained_1 > 0 Then
                    ' numcurves_Drained_1 holds the result of the latest GraphicsServer_Series
                    ' call; methods that return 0 leave it unchanged. One later series that adds
                    ' curves is therefore enough for the graph to be finished below.
                    numcurves_Drained_1 = GraphicsServer_Series(objGraph, bln_Drained_1, xArray, yArray, darcyQArray, False, vPermList, vStrNameX_SWCC, vStrNameY_SWCC, vStrNameY2_SWCC, ",", 0, 0, 0, vPermNumPoints, 2, 2, currentSoil.SoilUnit)
                End If
            Next

            ' Titles depend first on the product and then, for seepage, on the methods. CHEMFLUX
            ' plots sorption against concentration, SVAIRFLOW plots air conductivity against pore
            ' air pressure, and otherwise conductivity is plotted against pore water pressure or
            ' soil suction.
            If numcurves_Drained_1 > 0 Then
                'Default the last two parms to TRUE
                'Graph:    Pressure Head (or Corresponding Water Content) (bars) versus Hydraulic Conductivity (m/s) 
                If softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
                    ' Unlike the other three variants, this one uses AXISTYPEOPTION.NONE instead
                    ' of the standard pressure range.
                    Seep_Graph_Perm = Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "", "Concentration (" & concentrationUnits & ")",
                                        "Sorb (" & adsorptionUnits & ")", "Sorb (" & adsorptionUnits & ")",
                                        True, True, False, True,
                                        10, 1, 1,
                                        10, 1, 1,
                                        10, 1, 1,
                                        10, "",
                                        True, 0.0F, 1.0F, 1, 1,
                                        True, 0.0F, 1.0F, 1, 1,
                                        True, 0.0F, 1.0F, 1, 1,
                                        "0e+0", "General", "General", True, True, True, False, 1)
                Else
                    If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                        Seep_Graph_Perm = Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.STANDARD_PRESSURE_RANGE, 16, "", "Pore Air Pressure (" & airPressureUnits & ")",
                                        "Air conductivity (" & airConductivityUnits & ")", "Air conductivity (" & airConductivityUnits & ")",
                                        True, True, False, True,
                                        10, 1, 1,
                                        10, 1, 1,
                                        10, 1, 1,
                                        10, "",
                                        True, 0.0F, 1.0F, 1, 1,
                                        True, 0.0F, 1.0F, 1, 1,
                                        True, 0.0F, 1.0F, 1, 1,
                                        "0e+0", "General", "General", True, True, True, False, 1)
                    Else

                        ' If any listed method is SolverResults_NegativeSuction, the X axis is
                        ' titled as pore water pressure, even when the list also holds other
                        ' methods.
                        If PermMethodList.Contains(Materials.SVFlux.Permeability.PERM_METHOD.SolverResults_NegativeSuction) = True Then 'show negative pressure head
                            Seep_Graph_Perm = Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.STANDARD_PRESSURE_RANGE, 16, "", "Pore Water Pressure (" & airPressureUnits & ")",
                           "Hydraulic conductivity (" & airConductivityUnits & ")", "Soil suction (" & airPressureUnits & ")",
                           True, True, True, True,
                           10, 1, 1,
                           10, 1, 1,
                           10, 1, 1,
                           10, "",
                           True, 0.0F, 1.0F, 1, 1,
                           True, 0.0F, 1.0F, 1, 1,
                           True, 0.0F, 1.0F, 1, 1,
                           "0e+0", "General", "General", True, True, True, False, 1)
                        Else


                            ' This suction graph differs from the pore-water-pressure one only in
                            ' its X title, a 0 instead of 1 at the end of the second number group,
                            ' and "0e+0" as the second format string.
                            Seep_Graph_Perm = Graph_Finish_Specific(objGraph, SYMENIAGraphSource.AXISTYPEOPTION.STANDARD_PRESSURE_RANGE, 16, "", "Soil suction (" & airPressureUnits & ")",
                                        "Hydraulic conductivity (" & airConductivityUnits & ")", "Soil suction (" & airPressureUnits & ")",
                                        True, True, True, True,
                                        10, 1, 1,
                                        10, 1, 0,
                                        10, 1, 1,
                                        10, "",
                                        True, 0.0F, 1.0F, 1, 1,
                                        True, 0.0F, 1.0F, 1, 1,
                                        True, 0.0F, 1.0F, 1, 1,
                                        "0e+0", "0e+0", "General", True, True, True, False, 1)
                        End If

                    End If
                End If
            Else
                ' With no curves the function returns False, and the translated warning is shown
                ' only when blnShowMsg is True.
                If blnShowMsg Then
                    System.Windows.Forms.MessageBox.Show(GlobalSettings.Language.Translate("NoDataToGraph", Nothing, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("TR_Graph", Nothing, Nothing, Nothing, Nothing, Nothing) & " " & GlobalSettings.Language.Translate("TR_HydraulicConductivity", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                Return False
            End If

        End Function

    End Class

End Namespace
