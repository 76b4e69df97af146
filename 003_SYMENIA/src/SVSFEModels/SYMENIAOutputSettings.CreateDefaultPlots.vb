' Builds the default set of plots, graphs, reports and climate entries for a model. What it adds
' depends on which simulation package is selected and on which category names appear in the
' caller's list ("Basic Graph Variables", "Basic Plot Variables", "Saturation", "Climate"). The
' model's system type, transient flag, solver, centrifuge setting and solute kinds then decide
' which variables and slices are requested. Every request goes through a helper that returns a
' Boolean, and a False return ends the whole routine, so nothing after a failed request is added.
' Within a package, defaults are requested in the order the calls appear.
#Region "Imports"
Imports SYMENIA.Model
#End Region

Namespace SVSFEModels
Partial Public Class SYMENIAOutputSettings
#Region "Plots"
    ''' <summary>
    ''' softwareID selects the package branch. objSYMENIAModel is the model whose
    ''' svFEModelDataSource is read for every decision. arrTrueEntries is only searched with
    ''' Contains for exact category strings, so any other entries are ignored. blnMsg is forwarded
    ''' unchanged to every AddDefaultPlot call but not to AddDefaultAreaVolume, which gets a literal
    ''' False. With an empty list, nothing is added except what AddVolumesDefaultsSVFLUX adds for
    ''' SVFLUX, since that call is not gated by any category check here.
    ''' </summary>
    Public Shared Sub CreateDefaultPlots(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByRef objSYMENIAModel As LanroRenModel, ByRef arrTrueEntries As ArrayList, Optional ByVal blnMsg As Boolean = True)

        'get number of default plots
        GeneralCode.Get_PlotDefaultCount(softwareID, objSYMENIAModel.svFEModelDataSource)

        ' index is reused as the loop counter for surfaces and regions in separate loops. p counts
        ' soil layers inside one region.
        Dim index As Integer, p As Integer
        ' Holds the region currently being examined in the saturation loops. It is a region
        ' object, not a loop number.
        Dim i As OneRegion
        ' Each Case handles one package: SVFLUX, CHEMFLUX, SVHEAT, SVAIRFLOW, SVSOLID and
        ' SVSEISMIC. There is no Case Else, so any other software ID adds nothing beyond the count
        ' call above.
        Select Case softwareID

            ' SVFLUX requests, in this order: elevation graphs, contour and vector plots, volume
            ' defaults, saturation entries per region, and finally climate.
            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                ' Elevation graphs are requested only for three-dimensional and one-dimensional
                ' horizontal systems. Any other system type adds no graphs in this block.
                If (arrTrueEntries.Contains("Basic Graph Variables")) Then
                    If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        ' The pore-water pressure title comes from the seep variable description
                        ' lookup, while the other titles in this block are literals. The three
                        ' optional arguments left empty here are the ones the plot-variable blocks
                        ' fill with a slice axis.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, SVFlux.SeepVariables.GetVariableDescription("uw"), "uw", , , , blnMsg) Then Exit Sub
                        ' A centrifuge analysis drops Head and Pressure Head but still adds
                        ' pressure, flux and conductivity. For example, a steady 3D centrifuge
                        ' model gets three graphs instead of five.
                        If Not (objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis()) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Head", "h", , , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Pressure Head", "hp", , , , blnMsg) Then Exit Sub
                        End If
                        ' Flux and conductivity are plotted as their y components ("fluxy", "ky")
                        ' in 3D. The one-dimensional horizontal branch below uses the x components
                        ' instead.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "flux", "fluxy", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "k", "ky", , , , blnMsg) Then Exit Sub

                        ' Transient problems add the initial pressure, initial head and volumetric
                        ' water content graphs. A transient 3D model without centrifuge therefore
                        ' ends this block with eight elevation graphs.
                        If (objSYMENIAModel.svFEModelDataSource.TransientProblem) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, SVFlux.SeepVariables.GetVariableDescription("uw0"), "uw0", , , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Initial Head", "h0", , , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "vwc", "vwc", , , , blnMsg) Then Exit Sub
                        End If

                    ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                        ' One-dimensional horizontal graphs mirror the 3D list but never check for
                        ' centrifuge analysis. They use x components for flux and conductivity.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, SVFlux.SeepVariables.GetVariableDescription("uw"), "uw", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Head", "h", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Pressure Head", "hp", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "flux", "fluxx", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "k", "kx", , , , blnMsg) Then Exit Sub

                        If (objSYMENIAModel.svFEModelDataSource.TransientProblem) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, SVFlux.SeepVariables.GetVariableDescription("uw0"), "uw0", , , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Initial Head", "h0", , , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "vwc", "vwc", , , , blnMsg) Then Exit Sub
                        End If

                    End If

                End If

                ' Contour and vector plots. 3D models get paired XZ/YZ slices, axisymmetric models
                ' get r–z plots, and every other system type falls into the final Else.
                If (arrTrueEntries.Contains("Basic Plot Variables")) Then
                    If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        ' In every 3D slice call in this routine, an "XZ" title is paired with "y"
                        ' and a "YZ" title with "x" as the seventh argument. A new slice must
                        ' follow the same pairing or the title and slice will not match.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ " & SVFlux.SeepVariables.GetVariableDescription("uw"), "uw", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ " & SVFlux.SeepVariables.GetVariableDescription("uw"), "uw", "x", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ Head", "h", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ Head", "h", "x", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ Pressure Head", "hp", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ Pressure Head", "hp", "x", , , blnMsg) Then Exit Sub
                        ' One contour of pressure, head and pressure head is added per entry in
                        ' SurfaceInfoList, numbered from 1. For example, with two surfaces the
                        ' second pass adds "Surface 2 Head" with slice "surface2", and the loop
                        ' adds six plots in total. An empty list adds none.
                        For index = 0 To objSYMENIAModel.svFEModelDataSource.SurfaceInfoList.Count - 1
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Surface " & (index + 1) & " " & SVFlux.SeepVariables.GetVariableDescription("uw"), "uw", "surface" & (index + 1), , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Surface " & (index + 1) & " Head", "h", "surface" & (index + 1), , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Surface " & (index + 1) & " Pressure Head", "hp", "surface" & (index + 1), , , blnMsg) Then Exit Sub
                        Next


                        ' Vector plots name their two components as one comma-separated string,
                        ' in-plane horizontal first and z second, matching the slice: x with z on
                        ' the XZ plane, y with z on the YZ plane.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, "XZ Fluxes", "fluxx,fluxz", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, "YZ Fluxes", "fluxy,fluxz", "x", , , blnMsg) Then Exit Sub

                        ' Transient 3D models add six more contours: XZ and YZ slices of initial
                        ' pressure, initial head and volumetric water content.
                        If (objSYMENIAModel.svFEModelDataSource.TransientProblem) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ " & SVFlux.SeepVariables.GetVariableDescription("uw0"), "uw0", "y", , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ " & SVFlux.SeepVariables.GetVariableDescription("uw0"), "uw0", "x", , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ h0", "h0", "y", , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ h0", "h0", "x", , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ vwc", "vwc", "y", , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ vwc", "vwc", "x", , , blnMsg) Then Exit Sub
                        End If

                    ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) Then
                        ' Axisymmetric plots take no slice argument. Fluxes use radial and
                        ' vertical components ("fluxr,fluxz").
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVFlux.SeepVariables.GetVariableDescription("uw"), "uw", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Head", "h", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Pressure Head", "hp", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, "Fluxes", "fluxr,fluxz", , , , blnMsg) Then Exit Sub

                        ' As in 3D, initial values and volumetric water content are added only for
                        ' transient problems in the axisymmetric case.
                        If (objSYMENIAModel.svFEModelDataSource.TransientProblem) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVFlux.SeepVariables.GetVariableDescription("uw0"), "uw0", , , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Initial Head", "h0", , , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "vwc", "vwc", , , , blnMsg) Then Exit Sub
                        End If

                    Else
                        ' Reached by every system type other than 3D and axisymmetric, including
                        ' one-dimensional horizontal and both 2D types. This is the only plot
                        ' branch whose requests depend on the solver.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVFlux.SeepVariables.GetVariableDescription("uw"), "uw", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Head", "h", , , , blnMsg) Then Exit Sub
                        ' The FEHM solver skips pressure head here and, further down, the
                        ' initial-value and water-content contours. A steady FEHM model gets three
                        ' entries (pressure, Head, Fluxes). A steady non-FEHM model gets five, and
                        ' a transient non-FEHM model gets seven.
                        If (objSYMENIAModel.svFEModelDataSource.CurrentSolver() <> GlobalSettings.SOLVER.FEHM) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Pressure Head", "hp", , , , blnMsg) Then Exit Sub
                        End If
                        ' The vector plot in this branch uses x and y components, unlike the r/z
                        ' pair of the axisymmetric branch.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, "Fluxes", "fluxx,fluxy", , , , blnMsg) Then Exit Sub

                        If (objSYMENIAModel.svFEModelDataSource.TransientProblem) Then
                            If (objSYMENIAModel.svFEModelDataSource.CurrentSolver() <> GlobalSettings.SOLVER.FEHM) Then
                                ' In this branch the initial pressure title is the literal
                                ' "Initial PWP" rather than the description lookup used by the
                                ' other branches.
                                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Initial PWP", "uw0", , , , blnMsg) Then Exit Sub
                                If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Initial Head", "h0", , , , blnMsg) Then Exit Sub
                            End If
                        End If

                        ' Unlike the 3D and axisymmetric branches, volumetric water content here
                        ' does not depend on the transient flag; only the solver check gates it.
                        If (objSYMENIAModel.svFEModelDataSource.CurrentSolver() <> GlobalSettings.SOLVER.FEHM) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "vwc", "vwc", , , , blnMsg) Then Exit Sub
                        End If
                    End If

                End If

                ' Called for SVFLUX whatever categories were chosen; the entry list itself is
                ' handed over. A False return ends the routine, so neither saturation nor climate
                ' defaults are added.
                If Not AddVolumesDefaultsSVFLUX(objSYMENIAModel, arrTrueEntries) Then Exit Sub

                ' Saturation entries are area/volume records, one per region, or per region and
                ' soil layer in 3D. Transient problems get a HISTORY entry and steady problems a
                ' REPORT entry, with the same title either way.
                If (arrTrueEntries.Contains("Saturation")) Then

                    'area and volume
                    If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then

                        ' Regions are visited in list order. Region numbers are passed 1-based
                        ' (index + 1), so the first region in RegionInfoList is region 1.
                        For index = 0 To objSYMENIAModel.svFEModelDataSource.RegionInfoList.Count - 1

                            i = objSYMENIAModel.svFEModelDataSource.RegionInfoList(index)

                            ' A region is skipped when it has no polygons or when its layer list
                            ' is Nothing. Both conditions are evaluated because And, not AndAlso,
                            ' is used.
                            If (i.PolygonList.Count > 0) And Not (IsNothing(i.RegionLayerSoilIndex)) Then

                                ' One saturation entry per layer whose soil index is set. For
                                ' example, a region "A" at index 0 with layer soil indices {3, -1,
                                ' 5} yields "Sat - A L1" (region 1, layer 1) and "Sat - A L3"
                                ' (region 1, layer 3). Layer 2 is skipped.
                                For p = 0 To i.RegionLayerSoilIndex.Count - 1
                                    ' -1 in RegionLayerSoilIndex marks a layer that gets no
                                    ' saturation entry.
                                    If (i.RegionLayerSoilIndex(p) <> -1) Then

                                        If (objSYMENIAModel.svFEModelDataSource.TransientProblem) Then
                                            ' The title, "Sat", the 1-based region and layer, and
                                            ' the "Saturation" label are passed. The final False
                                            ' is a literal here, not blnMsg, so this call does not
                                            ' follow the caller's message flag.
                                            If Not AddDefaultAreaVolume(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.HISTORY, "Sat - " & i.RegionName & " L" & (p + 1), "Sat", index + 1, p + 1, "Saturation", False) Then Exit Sub
                                        Else
                                            If Not AddDefaultAreaVolume(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.REPORT, "Sat - " & i.RegionName & " L" & (p + 1), "Sat", index + 1, p + 1, "Saturation", False) Then Exit Sub
                                        End If

                                    End If
                                Next

                            End If

                        Next

                    Else 'not 3d
                        ' Outside 3D there are no layers, so one entry is made per region, and -1
                        ' is passed where the 3D loop passes a layer number.
                        For index = 0 To objSYMENIAModel.svFEModelDataSource.RegionInfoList.Count - 1

                            i = objSYMENIAModel.svFEModelDataSource.RegionInfoList(index)

                            ' Regions with an empty polygon list get no saturation entry.
                            If (i.PolygonList.Count > 0) Then
                                If (objSYMENIAModel.svFEModelDataSource.TransientProblem) Then
                                    If Not AddDefaultAreaVolume(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.HISTORY, "Sat - " & i.RegionName, "Sat", index + 1, -1, "Saturation", False) Then Exit Sub
                                Else
                                    If Not AddDefaultAreaVolume(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.REPORT, "Sat - " & i.RegionName, "Sat", index + 1, -1, "Saturation", False) Then Exit Sub
                                End If
                            End If
                        Next

                    End If
                End If

                ' Climate defaults apply only when the user chose "Climate" and the system is not
                ' three-dimensional. The call's result is not checked, and nothing follows it in
                ' this Case.
                If (arrTrueEntries.Contains("Climate")) AndAlso (objSYMENIAModel.svFEModelDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                    AddDefaultClimate(objSYMENIAModel)
                End If

            ' CHEMFLUX requests graphs and then plots. Each block depends on whether aqueous or
            ' gaseous solutes exist and on advection, so a model with neither solute and no
            ' advection adds nothing here.
            Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                If (arrTrueEntries.Contains("Basic Graph Variables")) Then
                    ' Assigned only when a gaseous solute exists and read only inside that same
                    ' branch. It is scoped to this graph block.
                    Dim leadChemTitle As String

                    ' An aqueous solute adds one concentration ("c") elevation graph, with the
                    ' same call for 3D and one-dimensional horizontal. Other system types get
                    ' none.
                    If (objSYMENIAModel.svFEModelDataSource.HasSVChemAqueousSolute()) Then

                        If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Concentration", "c", , , , blnMsg) Then Exit Sub
                        ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Concentration", "c", , , , blnMsg) Then Exit Sub
                        End If

                    End If

                    ' A gaseous solute adds a gas concentration graph under the variable name "Cg"
                    ' for the same two system types.
                    If (objSYMENIAModel.svFEModelDataSource.HasSVChemGaseousSolute()) Then

                        leadChemTitle = "Cg"

                        If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Gas Concentration", leadChemTitle, , , , blnMsg) Then Exit Sub
                        ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Gas Concentration", leadChemTitle, , , , blnMsg) Then Exit Sub
                        End If

                    End If


                    ' True only when advection is enabled and VWCPresent reports water content for
                    ' this data source. AndAlso means VWCPresent is not called when advection is
                    ' off.
                    Dim advectionSettings As Boolean = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.ChemModelSettings.Advection AndAlso
                            objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.ChemModelSettings.VWCPresent(objSYMENIAModel.svFEModelDataSource)

                    ' The volumetric water content graph needs both the advection setting and one
                    ' of the two graph-capable system types.
                    If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then

                        If advectionSettings Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "vwc", "vwc", , , , blnMsg) Then Exit Sub
                        End If
                    ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                        If (advectionSettings) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "vwc", "vwc", , , , blnMsg) Then Exit Sub
                        End If
                    End If
                End If

                ' Plot defaults for CHEMFLUX. 3D gets XZ/YZ slices, while 2D, plan and
                ' axisymmetric share single-plot calls. One-dimensional horizontal falls through
                ' every condition in this block and gets no plots.
                If (arrTrueEntries.Contains("Basic Plot Variables")) Then

                    ' Aqueous concentration contours use variable "c", with the usual XZ→"y" and
                    ' YZ→"x" slice pairing in 3D.
                    If (objSYMENIAModel.svFEModelDataSource.HasSVChemAqueousSolute()) Then

                        If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ Conc", "c", "y", , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ Conc", "c", "x", , , blnMsg) Then Exit Sub
                        ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION) OrElse (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D) OrElse (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Conc", "c", , , , blnMsg) Then Exit Sub
                        End If

                    End If

                    ' Gaseous concentration contours repeat the aqueous pattern with variable
                    ' "Cg".
                    If (objSYMENIAModel.svFEModelDataSource.HasSVChemGaseousSolute()) Then

                        ' A new local scoped to this If block; it is separate from the one
                        ' declared in the graph block above.
                        Dim leadChemTitle = "Cg"
                        If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then

                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ Gas Conc", leadChemTitle, "y", , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ Gas Conc", leadChemTitle, "x", , , blnMsg) Then Exit Sub

                        ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION) OrElse
                               (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D) OrElse
                               (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) Then

                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Gas Conc", leadChemTitle, , , , blnMsg) Then Exit Sub
                        End If

                    End If

                    ' Recomputed with the same expression as in the graph block, because each
                    ' block declares its own local. Changing the advection rule means changing
                    ' both places.
                    Dim advectionSettings As Boolean = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.ChemModelSettings.Advection AndAlso
                           objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.ChemModelSettings.VWCPresent(objSYMENIAModel.svFEModelDataSource)

                    ' Water-content contours appear only with advection: two slices in 3D, one
                    ' plot for the 2D, plan and axisymmetric types.
                    If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then

                        If (advectionSettings) Then

                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ vwc", "vwc", "y", , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ vwc", "vwc", "x", , , blnMsg) Then Exit Sub
                        End If

                    ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION) OrElse
                           (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D) OrElse
                           (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) Then

                        If (advectionSettings) Then

                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "vwc", "vwc", , , , blnMsg) Then Exit Sub
                        End If

                    End If

                End If

            ' SVHEAT requests elevation graphs and then contour/vector plots. Transient problems
            ' add "uvwc" in each system-type branch.
            Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                If (arrTrueEntries.Contains("Basic Graph Variables")) Then

                    ' 3D graphs cover temperature ("Te"), water content, volumetric heat capacity
                    ' under variable "c", and the y components of thermal flux and conductivity.
                    ' The same name "c" is used under CHEMFLUX for concentration; softwareID
                    ' travels with each call alongside the name.
                    If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Temp", "Te", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "vwc", "vwc", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "VHC", "c", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "flux", "fluxty", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "thermal k", "kty", , , , blnMsg) Then Exit Sub

                        ' Transient heat problems add one "uvwc" graph after the steady set.
                        If (objSYMENIAModel.svFEModelDataSource.TransientProblem) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "uvwc", "uvwc", , , , blnMsg) Then Exit Sub
                        End If

                    ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                        ' One-dimensional horizontal graphs match the 3D list but use x components
                        ' ("fluxtx", "ktx").
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Temp", "Te", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "vwc", "vwc", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "VHC", "c", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "flux", "fluxtx", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "thermal k", "ktx", , , , blnMsg) Then Exit Sub

                        If (objSYMENIAModel.svFEModelDataSource.TransientProblem) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "uvwc", "uvwc", , , , blnMsg) Then Exit Sub
                        End If
                    End If

                End If

                'plot defaults
                If (arrTrueEntries.Contains("Basic Plot Variables")) Then
                    ' 3D heat plots are eight contours and two vectors, plus two "uvwc" contours
                    ' when transient: ten or twelve in total.
                    If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then

                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ Temp", "Te", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ Temp", "Te", "x", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ vwc", "vwc", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ vwc", "vwc", "x", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ VHC", "c", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ VHC", "c", "x", , , blnMsg) Then Exit Sub
                        ' The XZ conductivity slice plots "ktx" and the YZ slice plots "kty", so
                        ' each slice shows the in-plane horizontal component.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ Conductivity", "ktx", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ Conductivity", "kty", "x", , , blnMsg) Then Exit Sub

                        ' Thermal flux vectors pair the in-plane horizontal component with
                        ' "fluxtz", matching each slice's plane.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, "XZ Fluxes", "fluxtx,fluxtz", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, "YZ Fluxes", "fluxty,fluxtz", "x", , , blnMsg) Then Exit Sub

                        ' Transient 3D heat problems add "uvwc" slices on both planes.
                        If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ uvwc", "uvwc", "y", , , blnMsg) Then Exit Sub
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ uvwc", "uvwc", "x", , , blnMsg) Then Exit Sub
                        End If

                    ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) Then

                        ' Axisymmetric heat plots use the radial conductivity "ktr" and
                        ' radial/vertical flux components.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Temp", "Te", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "vwc", "vwc", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "VHC", "c", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Conductivity", "ktr", , , , blnMsg) Then Exit Sub

                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, "Fluxes", "fluxtr,fluxtz", , , , blnMsg) Then Exit Sub

                        ' Only transient axisymmetric heat problems add the "uvwc" contour.
                        If objSYMENIAModel.svFEModelDataSource.TransientProblem Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "uvwc", "uvwc", , , , blnMsg) Then Exit Sub
                        End If

                    Else

                        ' Covers every system type other than 3D and axisymmetric, with x
                        ' conductivity and x/y flux vectors.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Temp", "Te", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "vwc", "vwc", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "VHC", "c", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Conductivity", "ktx", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, "Fluxes", "fluxtx,fluxty", , , , blnMsg) Then Exit Sub

                        ' Transient models in this branch add one "uvwc" contour.
                        If (objSYMENIAModel.svFEModelDataSource.TransientProblem) Then
                            If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "uvwc", "uvwc", , , , blnMsg) Then Exit Sub
                        End If
                    End If
                End If

            ' SVAIRFLOW requests air pressure, velocity and air conductivity graphs, then contour
            ' and vector plots.
            Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                If (arrTrueEntries.Contains("Basic Graph Variables")) Then

                    ' Graphs use the y components ("vay", "kay") in 3D and the x components in
                    ' one-dimensional horizontal. Other system types get no graphs.
                    If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Pressure", "ua", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Velocity", "vay", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "ka", "kay", , , , blnMsg) Then Exit Sub
                    ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "Pressure", "ua", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "velocity", "vax", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, "ka", "kax", , , , blnMsg) Then Exit Sub
                    End If

                End If

                'plot defaults
                If (arrTrueEntries.Contains("Basic Plot Variables")) Then

                    ' 3D gets pressure slices on both planes and velocity vectors pairing the
                    ' in-plane horizontal component with "vaz".
                    If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ Pressure", "ua", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ Pressure", "ua", "x", , , blnMsg) Then Exit Sub

                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, "XZ Velocity", "vax,vaz", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, "YZ Velocity", "vay,vaz", "x", , , blnMsg) Then Exit Sub
                    ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) Then
                        ' Axisymmetric velocity vectors use radial and vertical components; the
                        ' final Else uses x and y.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Pressure", "ua", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, "Velocity", "var,vaz", , , , blnMsg) Then Exit Sub

                    Else

                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Pressure", "ua", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, "Velocity", "vax,vay", , , , blnMsg) Then Exit Sub
                    End If

                    ' Placed after the system-type branches, so the air density contour is added
                    ' for every system type once this category is chosen and the earlier requests
                    ' succeeded.
                    If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "Air density", "pma", , , , blnMsg) Then Exit Sub

                End If

            ' SVSOLID checks "Basic Plot Variables" and "Basic Graph Variables" in several
            ' separate blocks. Stress/displacement plots come first, then 3D graphs, then
            ' effective-stress and pore-pressure plots, then more 3D graphs. Description lookups
            ' also take the system type.
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID

                ' First stress/displacement plot block. Besides the Boolean check, it differs from
                ' the later block only in the variables requested.
                If (arrTrueEntries.Contains("Basic Plot Variables")) Then

                    If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        ' Vertical stress "sz" is sliced on both planes, with titles built from
                        ' the system-type-aware description lookup.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ " & SVSolid.SolidVariables.GetVariableDescription("sz", objSYMENIAModel.svFEModelDataSource.SystemType), "sz", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ " & SVSolid.SolidVariables.GetVariableDescription("sz", objSYMENIAModel.svFEModelDataSource.SystemType), "sz", "x", , , blnMsg) Then Exit Sub
                        ' Displacement vector titles come from the description of the component
                        ' pair itself, with "u,w" on the y slice and "v,w" on the x slice.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, SVSolid.SolidVariables.GetVariableDescription("u,w", objSYMENIAModel.svFEModelDataSource.SystemType), "u,w", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, SVSolid.SolidVariables.GetVariableDescription("v,w", objSYMENIAModel.svFEModelDataSource.SystemType), "v,w", "x", , , blnMsg) Then Exit Sub

                        ' The deformed mesh uses the same literal for title and variable and is
                        ' requested as a GRID_MESH plot rather than a contour.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.GRID_MESH, "Deformed Mesh", "Deformed Mesh", , , , blnMsg) Then Exit Sub
                    ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) Then
                        ' Axisymmetric solid plots use radial and vertical stress with a "u,w"
                        ' displacement vector and no slice.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVSolid.SolidVariables.GetVariableDescription("sr", objSYMENIAModel.svFEModelDataSource.SystemType), "sr", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVSolid.SolidVariables.GetVariableDescription("sz", objSYMENIAModel.svFEModelDataSource.SystemType), "sz", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, SVSolid.SolidVariables.GetVariableDescription("u,w", objSYMENIAModel.svFEModelDataSource.SystemType), "u,w", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.GRID_MESH, "Deformed Mesh", "Deformed Mesh", , , , blnMsg) Then Exit Sub
                    ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D) OrElse (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION) Then
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVSolid.SolidVariables.GetVariableDescription("sx", objSYMENIAModel.svFEModelDataSource.SystemType), "sx", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVSolid.SolidVariables.GetVariableDescription("sy", objSYMENIAModel.svFEModelDataSource.SystemType), "sy", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVSolid.SolidVariables.GetVariableDescription("sxy", objSYMENIAModel.svFEModelDataSource.SystemType), "sxy", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, SVSolid.SolidVariables.GetVariableDescription("u,v", objSYMENIAModel.svFEModelDataSource.SystemType), "u,v", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.GRID_MESH, "Deformed Mesh", "Deformed Mesh", , , , blnMsg) Then Exit Sub
                    End If

                End If

                ' Solid graphs exist only for 3D models. Here they are "sy" and "v". Further graph
                ' blocks below add "syeff", "uw" and "vr".
                If (arrTrueEntries.Contains("Basic Graph Variables")) AndAlso (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                    If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, SVSolid.SolidVariables.GetVariableDescription("sy", objSYMENIAModel.svFEModelDataSource.SystemType), "sy", , , , blnMsg) Then Exit Sub
                    If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, SVSolid.SolidVariables.GetVariableDescription("v", objSYMENIAModel.svFEModelDataSource.SystemType), "v", , , , blnMsg) Then Exit Sub
                End If

                ' Second plot block for SVSOLID: effective vertical stress and pore-water
                ' pressure. It runs only if every request above succeeded.
                If (arrTrueEntries.Contains("Basic Plot Variables")) Then
                    If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ " & SVSolid.SolidVariables.GetVariableDescription("szeff", objSYMENIAModel.svFEModelDataSource.SystemType), "szeff", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ " & SVSolid.SolidVariables.GetVariableDescription("szeff", objSYMENIAModel.svFEModelDataSource.SystemType), "szeff", "x", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ " & SVSolid.SolidVariables.GetVariableDescription("uw", objSYMENIAModel.svFEModelDataSource.SystemType), "uw", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ " & SVSolid.SolidVariables.GetVariableDescription("uw", objSYMENIAModel.svFEModelDataSource.SystemType), "uw", "x", , , blnMsg) Then Exit Sub
                    ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) Then
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVSolid.SolidVariables.GetVariableDescription("szeff", objSYMENIAModel.svFEModelDataSource.SystemType), "szeff", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVSolid.SolidVariables.GetVariableDescription("uw", objSYMENIAModel.svFEModelDataSource.SystemType), "uw", , , , blnMsg) Then Exit Sub
                    ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D) OrElse (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION) Then
                        ' Plan and 2D use "syeff", where 3D and axisymmetric use "szeff".
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVSolid.SolidVariables.GetVariableDescription("syeff", objSYMENIAModel.svFEModelDataSource.SystemType), "syeff", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVSolid.SolidVariables.GetVariableDescription("uw", objSYMENIAModel.svFEModelDataSource.SystemType), "uw", , , , blnMsg) Then Exit Sub
                    End If
                End If

                ' Adds the effective stress and pore-pressure graphs for 3D models after the
                ' second plot block.
                If (arrTrueEntries.Contains("Basic Graph Variables")) AndAlso (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                    If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, SVSolid.SolidVariables.GetVariableDescription("syeff", objSYMENIAModel.svFEModelDataSource.SystemType), "syeff", , , , blnMsg) Then Exit Sub
                    If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, SVSolid.SolidVariables.GetVariableDescription("uw", objSYMENIAModel.svFEModelDataSource.SystemType), "uw", , , , blnMsg) Then Exit Sub
                End If

                ' A separate one-call block for the "vr" graph, gated on the same condition as the
                ' two graph blocks above.
                If (arrTrueEntries.Contains("Basic Graph Variables")) AndAlso (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                    If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ELEVATION, SVSolid.SolidVariables.GetVariableDescription("vr", objSYMENIAModel.svFEModelDataSource.SystemType), "vr", , , , blnMsg) Then Exit Sub
                End If


            ' SVSEISMIC has no graph block. Axisymmetric and one-dimensional horizontal models get
            ' no defaults from this Case.
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC

                'plot defaults
                If (arrTrueEntries.Contains("Basic Plot Variables")) Then

                    ' Seismic 3D plots mirror the SVSOLID 3D set, with titles from the seismic
                    ' description lookup.
                    If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ " & SVSeismic.SeismicVariables.GetVariableDescription("sz", objSYMENIAModel.svFEModelDataSource.SystemType), "sz", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ " & SVSeismic.SeismicVariables.GetVariableDescription("sz", objSYMENIAModel.svFEModelDataSource.SystemType), "sz", "x", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, SVSeismic.SeismicVariables.GetVariableDescription("u,w", objSYMENIAModel.svFEModelDataSource.SystemType), "u,w", "y", , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, SVSeismic.SeismicVariables.GetVariableDescription("v,w", objSYMENIAModel.svFEModelDataSource.SystemType), "v,w", "x", , , blnMsg) Then Exit Sub

                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.GRID_MESH, "Deformed Mesh", "Deformed Mesh", , , , blnMsg) Then Exit Sub
                    ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D) OrElse (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION) Then
                        ' Plan and 2D seismic plots mirror SVSOLID: three stresses, a "u,v" vector
                        ' and the deformed mesh.
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVSeismic.SeismicVariables.GetVariableDescription("sx", objSYMENIAModel.svFEModelDataSource.SystemType), "sx", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVSeismic.SeismicVariables.GetVariableDescription("sy", objSYMENIAModel.svFEModelDataSource.SystemType), "sy", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVSeismic.SeismicVariables.GetVariableDescription("sxy", objSYMENIAModel.svFEModelDataSource.SystemType), "sxy", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.VECTOR, SVSeismic.SeismicVariables.GetVariableDescription("u,v", objSYMENIAModel.svFEModelDataSource.SystemType), "u,v", , , , blnMsg) Then Exit Sub
                        If Not AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.GRID_MESH, "Deformed Mesh", "Deformed Mesh", , , , blnMsg) Then Exit Sub
                    End If

                End If


                'plot defaults
                If (arrTrueEntries.Contains("Basic Plot Variables")) Then

                    ' Nested Ifs replace the Exit Sub checks. Because this is the last work in the
                    ' routine, a False return stops later requests exactly as Exit Sub would.
                    If (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        If AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ " & SVSeismic.SeismicVariables.GetVariableDescription("szeff", objSYMENIAModel.svFEModelDataSource.SystemType), "szeff", "y", , , blnMsg) Then
                            If AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ " & SVSeismic.SeismicVariables.GetVariableDescription("szeff", objSYMENIAModel.svFEModelDataSource.SystemType), "szeff", "x", , , blnMsg) Then
                                If AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "XZ " & SVSeismic.SeismicVariables.GetVariableDescription("uw", objSYMENIAModel.svFEModelDataSource.SystemType), "uw", "y", , , blnMsg) Then
                                    ' The last call's Boolean is not checked; nothing follows it
                                    ' in this branch.
                                    AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, "YZ " & SVSeismic.SeismicVariables.GetVariableDescription("uw", objSYMENIAModel.svFEModelDataSource.SystemType), "uw", "x", , , blnMsg)
                                End If
                            End If
                        End If

                    ElseIf (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D) OrElse (objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION) Then
                        ' Plan and 2D seismic models add the effective stress contour and, if that
                        ' succeeds, the pore-pressure contour.
                        If AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVSeismic.SeismicVariables.GetVariableDescription("syeff", objSYMENIAModel.svFEModelDataSource.SystemType), "syeff", , , , blnMsg) Then
                            AddDefaultPlot(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.CONTOUR, SVSeismic.SeismicVariables.GetVariableDescription("uw", objSYMENIAModel.svFEModelDataSource.SystemType), "uw", , , , blnMsg)
                        End If
                    End If

                End If

        End Select
    End Sub


#End Region

End Class
End Namespace
