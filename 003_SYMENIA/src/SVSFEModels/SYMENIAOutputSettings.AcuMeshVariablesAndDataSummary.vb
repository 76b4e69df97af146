' Chooses the default output variables for the AcuMesh output file and looks up, counts, adds and
' updates records in the model's OutputSettings.PlotSettingList. Set_DefaultAcuMeshVars passes
' comma-separated candidate names, picked by software, system type and solver, through
' Add_CSVVariable. That method drops blanks, repeats and names that Variables rejects for the
' AcuMesh output-file plot. BuildStringFromVarArray then joins what is left into each software's
' OutputVarList field. Update_AcuMeshPlot_Vars reruns that selection for the first AcuMesh record
' and stores it back, and TurnOn_AcuMeshRecord switches on its file writing. The Check_ functions
' test a variable string for flux or temperature names, data summary records are found by type
' index or created with a unique ID and a generated title, and the geometry helpers read the
' model's regions and bounding box.
Imports System.Windows.Forms
Imports System.Xml.Serialization

Namespace SVSFEModels

    Partial Public Class SYMENIAOutputSettings
        ''' <summary>
        ''' Base titles handed to Get_NewPlotTitle in Add_DataSummaryRecord, the first for the
        ''' cumulative summary and the second for any other type index; the spelling of the names is
        ''' used as it stands.
        ''' </summary>
        Public Const DEFAULTDATASUMMRAYPLOTTITLE As String = "DataSummary"
        Public Const DEFAULTDATASUMMRAYRATEPLOTTITLE As String = "DataSummaryRate"
        ''' <summary>
        ''' These element names set the XML layout of the saved settings. Renaming them stops files
        ''' that use the current names from loading into this list. The item type is declared
        ''' because ArrayList is untyped, and XmlSerializer can only write item types it has been
        ''' told about.
        ''' </summary>
        ' <XmlArray("Plot_Setting_List")>
        ' <XmlArrayItem("Plot_Settings", GetType(GeneralDEF.PLOT_SETTINGS))>
        ' Public PlotSettingList As System.Collections.ArrayList

        Public Shared Sub Set_DefaultAcuMeshVars(svDataSource As SYMENIAFrontEndModelSource, aPlot As GeneralDEF.PLOT_SETTINGS)
            ' One list is shared by every software section below, so each section clears it before
            ' filling it.
            Dim aryVars As ArrayList = New ArrayList

            ' Each software block runs only when that software appears in ModelProcessDetailsList;
            ' a software that is absent leaves its OutputVarList field on aPlot untouched. Blocks
            ' run in a fixed order: SVFLUX, CHEMFLUX, SVHEAT, SVAIRFLOW, SVSOLID, SVSEISMIC.
            If svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) Then
                aryVars.Clear()

                ' The base list is picked by system type first and solver second. Some pairs add
                ' no base list at all: AXISMMETRIC with a solver other than FEHM or FlexPDE,
                ' ONE_DIMENSION_V with FEHM, and ONE_DIMENSION_H with anything but FlexPDE. For
                ' these pairs, only the Sat and um steps further down can add names.
                If (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                    If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, "h,hp,uw,Sat,vwc,n,fluxx,fluxy,fluxz", aryVars)
                    ElseIf svDataSource.CurrentSolver() = GlobalSettings.SOLVER.GP Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, "hp,kx,ky,kz,fluxx,fluxy,fluxz,gradx,grady,gradz,vwc", aryVars)
                    Else
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, "h,hp,uw,kx,ky,kz,fluxx,fluxy,fluxz,vwc,vx,vy,vz", aryVars)
                    End If
                ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                    If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, "h,hp,uw,Sat,vwc,n,fluxr,fluxz", aryVars)
                    ElseIf svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FlexPDE Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, "h,hp,uw,kr,kz,fluxr,fluxz,vwc,vr,vz", aryVars)
                    End If
                ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                    If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FlexPDE Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, "h,hp,uw,ky,fluxy,vwc,vy", aryVars)
                    ElseIf svDataSource.CurrentSolver() = GlobalSettings.SOLVER.GP Then
                        ' With the GP solver in the vertical 1D case, a centrifuge analysis swaps
                        ' hp for uw; ky, grady and vwc are requested either way.
                        If (svDataSource.HasCentrifugeAnalysis()) Then
                            Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, "uw,ky,grady,vwc", aryVars)
                        Else
                            Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, "hp,ky,grady,vwc", aryVars)
                        End If
                    End If
                ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                    If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FlexPDE Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, "h,hp,uw,kx,fluxx,vwc,vx", aryVars)
                    End If
                Else
                    ' This branch takes every system type not tested above, TWO_DIMMENSION
                    ' included.
                    If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, "h,hp,uw,Sat,vwc,n,fluxx,fluxy", aryVars)
                    ElseIf svDataSource.CurrentSolver() = GlobalSettings.SOLVER.GP Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, "hp,kx,ky,fluxx,fluxy,gradx,grady,vwc", aryVars)
                    Else
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, "h,hp,uw,kx,ky,fluxx,fluxy,vwc,vx,vy", aryVars)
                    End If
                End If
                ' The leading comma yields an empty first item, which Add_CSVVariable skips. For
                ' example, with FlexPDE in 2D, the base list plus ",Sat" plus ",um" gives
                ' "h,hp,uw,kx,ky,fluxx,fluxy,vwc,vx,vy,Sat,um" when every name passes validation.
                ' FEHM lists already hold Sat, and a repeat would be dropped anyway.
                If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FlexPDE OrElse svDataSource.CurrentSolver() = GlobalSettings.SOLVER.GP Then
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, ",Sat", aryVars)
                End If
                If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FlexPDE Then
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, ",um", aryVars)
                End If
                ' If nothing passed validation, the field is set to an empty string rather than
                ' left unchanged.
                aPlot.OutputVarListSVFlux = BuildStringFromVarArray(aryVars)
            End If

            ' Aqueous and gaseous names go into the same list, so with both solutes present, the
            ' gaseous names follow the aqueous ones in one string.
            If svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX) Then
                aryVars.Clear()
                ' The concentration and combined-flux names are added only when an aqueous solute
                ' exists; advection velocities are added only if the Advection flag is also set.
                If (svDataSource.HasSVChemAqueousSolute()) Then
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "c", aryVars)
                    If (svDataSource.GlobalModelSettings.ChemModelSettings.Advection) Then
                        If (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                            Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "vx", aryVars)
                        ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                            Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "vy", aryVars)
                        ElseIf (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                            Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "vx,vy,vz", aryVars)
                        Else
                            Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "vx,vy", aryVars)
                        End If
                    End If

                    ' The combined flux components follow the dimension: one for each 1D
                    ' orientation, three for 3D, and x plus y for any other system type.
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "CombxFlux", aryVars)
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "CombyFlux", aryVars)
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "CombxFlux,CombyFlux,CombzFlux", aryVars)
                    Else
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "CombxFlux,CombyFlux", aryVars)
                    End If

                End If

                ' Like the aqueous part, but gated by IsGasAdvection for the air velocities. A 1D
                ' horizontal model with both solutes and both advection flags set asks for
                ' c,vx,CombxFlux,Cg,vax,gasCombFluxx.
                If (svDataSource.HasSVChemGaseousSolute()) Then
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "Cg", aryVars)

                    If (svDataSource.GlobalModelSettings.ChemModelSettings.GasDiffusion.IsGasAdvection) Then
                        If (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                            Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "vax", aryVars)
                        ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                            Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "vay", aryVars)
                        ElseIf (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                            Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "vax,vay,vaz", aryVars)
                        Else
                            Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "vax,vay", aryVars)
                        End If
                    End If

                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "gasCombFluxx", aryVars)
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "gasCombFluxy", aryVars)
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "gasCombFluxx,gasCombFluxy,gasCombFluxz", aryVars)
                    Else
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, svDataSource, "gasCombFluxx,gasCombFluxy", aryVars)
                    End If

                End If

                aPlot.OutputVarListChemFlux = BuildStringFromVarArray(aryVars)
            End If

            If (svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT)) Then
                aryVars.Clear()
                ' The FEHM solver gets only Te; every other solver gets the dimension-specific
                ' temperature, flux and conductivity names, followed by vwc, ice and the two
                ' optional names below.
                If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, "Te", aryVars)
                Else
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, "Te,Tef,Tep,fluxtx,ktx", aryVars)
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, "Te,Tef,Tep,fluxty,kty", aryVars)
                    ElseIf (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, "Te,Tef,Tep,fluxtx,fluxty,fluxtz,ktx,kty,ktz", aryVars)
                    ElseIf (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, "Te,Tef,Tep,fluxtr,fluxtz,ktr,ktz", aryVars)
                    Else
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, "Te,Tef,Tep,fluxtx,fluxty,ktx,kty", aryVars)
                    End If

                    ' vwc and ice are requested with no further condition here, but like every
                    ' name they still have to pass the validity check in Add_CSVVariable.
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, ",vwc", aryVars)
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, ",ice", aryVars)
                    ' uvwc and C are first tested with Variables.Check_aVariable and only then
                    ' offered to Add_CSVVariable, so each has to pass both checks to be written.
                    If (Variables.Check_aVariable(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, "uvwc", False, False, "", "")) Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, ",uvwc", aryVars)
                    End If
                    If (Variables.Check_aVariable(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, "C", False, False, "", "")) Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, ",C", aryVars)
                    End If

                End If
                aPlot.OutputVarListSVHeat = BuildStringFromVarArray(aryVars)
            End If

            If (svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW)) Then
                aryVars.Clear()
                ' Air flow names depend only on the system type; the solver is not consulted.
                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, svDataSource, "ua,uabs,pma,kax,vax", aryVars)
                ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, svDataSource, "ua,uabs,pma,kay,vay", aryVars)
                ElseIf (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, svDataSource, "ua,uabs,pma,kax,kay,kaz,vax,vay,vaz", aryVars)
                ElseIf (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) Then
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, svDataSource, "ua,uabs,pma,kar,kaz,var,vaz", aryVars)
                Else
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, svDataSource, "ua,uabs,pma,kax,kay,vax,vay", aryVars)
                End If

                aPlot.OutputVarListSVAirFlow = BuildStringFromVarArray(aryVars)
            End If

            If (svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID)) Then

                aryVars.Clear()

                ' ue is requested when either saturated consolidation or Skempton parameters are
                ' present.
                If (svDataSource.HasSaturatedConsolidation OrElse svDataSource.HasSkemptonParameters) Then
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, svDataSource, "ue", aryVars)
                End If

                ' Exactly one of uw or hp is requested, depending on centrifuge analysis; vr is
                ' requested in both cases.
                If (svDataSource.HasCentrifugeAnalysis()) Then
                    'CENTRIFUGE ADDITION
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, svDataSource, "uw,vr", aryVars)
                Else
                    'CENTRIFUGE ADDITION
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, svDataSource, "hp,vr", aryVars)
                End If

                ' A total stress analysis asks for total stresses (sx, sy, sz), and otherwise the
                ' effective-stress forms are used. Vertical 1D keeps only the y component and v,
                ' while 3D adds w.
                If (svDataSource.HasTotalStressAnalysis()) Then
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, svDataSource, "sx,sy,sz,u,v,w", aryVars)
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, svDataSource, "sy,v", aryVars)
                    Else
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, svDataSource, "sx,sy,sz,u,v", aryVars)
                    End If
                Else
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, svDataSource, "sxeff,syeff,szeff,u,v,w", aryVars)
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, svDataSource, "syeff,v", aryVars)
                    Else
                        Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, svDataSource, "sxeff,syeff,szeff,u,v", aryVars)
                    End If
                End If

                ' Shear components are added for 3D (three of them) and TWO_DIMMENSION (one);
                ' other system types, axisymmetric and 1D included, get none.
                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, svDataSource, "sxy,sxz,syz", aryVars)
                ElseIf (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION) Then
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, svDataSource, "sxy", aryVars)
                End If

                ' The SSR names are conditional, while the three yield names are requested for
                ' every SVSOLID model.
                If svDataSource.HasSSR() Then
                    Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, svDataSource, "epsvp,etmax,e1-e3", aryVars)
                End If
                Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, svDataSource, "Yld,YldT,YldS", aryVars)

                aPlot.OutputVarListSVSolid = BuildStringFromVarArray(aryVars)
            End If

            If (svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC)) Then
                aryVars.Clear()

                ' The seismic list is the same for every system type and solver.
                Add_CSVVariable(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, svDataSource, "Ux,Uy,Vx,Vy,Ax,Ay,Xm,Ym", aryVars)

                aPlot.OutputVarListSVSeismic = BuildStringFromVarArray(aryVars)

            End If

        End Sub

        ''' <summary>
        ''' Joins the list items with commas in list order and no padding, for example
        ''' ["h","hp","vwc"] becomes "h,hp,vwc". An empty list returns an empty string.
        ''' </summary>
        Private Shared Function BuildStringFromVarArray(aryVars As ArrayList) As String
            Dim strTemp As String = ""
            Dim lp As Integer

            If aryVars.Count > 0 Then

                For lp = 0 To aryVars.Count - 1
                    ' The comma is put in front of every item except the first, so the result
                    ' never starts or ends with a comma.
                    If strTemp.Length > 0 Then strTemp += ","
                    strTemp += aryVars.Item(lp).ToString
                Next
            End If

            Return strTemp
        End Function

        ''' <summary>
        ''' Appends each name from a comma-separated string to aryVars, but only if the name is not
        ''' blank, not already in the list, and accepted by Variables.IsValid_ForPlotTypeIndex for
        ''' the AcuMesh output-file plot. Names that fail are silently dropped, and the list keeps
        ''' first-seen order.
        ''' </summary>
        Public Shared Sub Add_CSVVariable(softwareID As GlobalSettings.SYMENIA_SOFTWARE, svDataSource As SYMENIAFrontEndModelSource, strVars As String, ByRef aryVars As ArrayList)
            Dim varNames() As String
            Dim lp As Integer

            ' Splitting on commas lets callers use a leading comma. For example, with aryVars =
            ' {"h","hp"} and strVars = ",Sat,hp", the items are "", "Sat" and "hp". The empty item
            ' is skipped, Sat is added if valid, and hp is skipped as a repeat.
            varNames = strVars.Split(","c)

            For lp = 0 To UBound(varNames)
                If varNames(lp) <> "" Then
                    ' ArrayList.Contains compares strings with ordinal, case-sensitive equality,
                    ' so "Sat" and "sat" would both be kept.
                    If aryVars.Contains(varNames(lp)) = False Then
                        ' The duplicate test runs before validation, so a name already in the list
                        ' is never validated a second time.
                        If Variables.IsValid_ForPlotTypeIndex(softwareID, svDataSource, GeneralDEF.PLOT_INDEX.ACUMESH_FILE, GeneralDEF.PLOT_TYPES.Output_File, varNames(lp), False, "", "") Then
                            aryVars.Add(varNames(lp))
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns True when strVars names at least one flux component that fits the model's
        ''' dimension for the given software. The match is a lower-cased substring test, so
        ''' "h,FluxX" counts for SVFLUX in 2D while "h,hp,vwc" does not, and any longer name that
        ''' contains a component also counts.
        ''' </summary>
        Public Shared Function Check_FluxVariablesForAcuMesh(softwareID As GlobalSettings.SYMENIA_SOFTWARE, svDataSource As SYMENIAFrontEndModelSource, strVars As String) As Boolean
            ' Only CHEMFLUX, SVFLUX, SVHEAT and SVAIRFLOW are checked; each mirrors the dimension
            ' split used when the defaults were built.
            Select Case softwareID
                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    If (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                        If strVars.ToLower.Contains("combxflux") Then
                            Return True
                        Else
                            Return False
                        End If
                    ElseIf (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) Then
                        If strVars.ToLower.Contains("combyflux") Then
                            Return True
                        Else
                            Return False
                        End If
                    ElseIf (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                        If strVars.ToLower.Contains("combxflux") OrElse strVars.ToLower.Contains("combyflux") OrElse strVars.ToLower.Contains("combzflux") Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        If strVars.ToLower.Contains("combxflux") OrElse strVars.ToLower.Contains("combyflux") Then
                            Return True
                        Else
                            Return False
                        End If
                    End If

                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        If strVars.ToLower.Contains("fluxx") OrElse strVars.ToLower.Contains("fluxy") OrElse strVars.ToLower.Contains("fluxz") Then
                            Return True
                        Else
                            Return False
                        End If
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                        If strVars.ToLower.Contains("fluxr") OrElse strVars.ToLower.Contains("fluxz") Then
                            Return True
                        Else
                            Return False
                        End If
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                        If strVars.ToLower.Contains("fluxy") Then
                            Return True
                        Else
                            Return False
                        End If
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                        If strVars.ToLower.Contains("fluxx") Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        If strVars.ToLower.Contains("fluxx") OrElse strVars.ToLower.Contains("fluxy") Then
                            Return True
                        Else
                            Return False
                        End If
                    End If

                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        If strVars.ToLower.Contains("fluxtx") OrElse strVars.ToLower.Contains("fluxty") OrElse strVars.ToLower.Contains("fluxtz") Then
                            Return True
                        Else
                            Return False
                        End If
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                        If strVars.ToLower.Contains("fluxtr") OrElse strVars.ToLower.Contains("fluxtz") Then
                            Return True
                        Else
                            Return False
                        End If
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                        If strVars.ToLower.Contains("fluxty") Then
                            Return True
                        Else
                            Return False
                        End If
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                        If strVars.ToLower.Contains("fluxtx") Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        If strVars.ToLower.Contains("fluxtx") OrElse strVars.ToLower.Contains("fluxty") Then
                            Return True
                        Else
                            Return False
                        End If
                    End If

                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        If strVars.ToLower.Contains("vax") OrElse strVars.ToLower.Contains("vay") OrElse strVars.ToLower.Contains("vaz") Then
                            Return True
                        Else
                            Return False
                        End If
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                        If strVars.ToLower.Contains("var") OrElse strVars.ToLower.Contains("vaz") Then
                            Return True
                        Else
                            Return False
                        End If
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                        If strVars.ToLower.Contains("vay") Then
                            Return True
                        Else
                            Return False
                        End If
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                        If strVars.ToLower.Contains("vax") Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        If strVars.ToLower.Contains("vax") OrElse strVars.ToLower.Contains("vay") Then
                            Return True
                        Else
                            Return False
                        End If
                    End If

                ' Any other software, including SVSOLID, SVSEISMIC and NULL, passes without being
                ' checked.
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' Only SVHEAT is tested: the string must contain tef or tep somewhere, case-insensitively.
        ''' "Te,vwc" gives False because "te" holds neither, while "Te,Tef" gives True. Every other
        ''' software gives True.
        ''' </summary>
        Public Shared Function Check_TemperatureVariablesForAcuMesh(softwareID As GlobalSettings.SYMENIA_SOFTWARE, svDataSource As SYMENIAFrontEndModelSource, strVars As String) As Boolean
            If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT AndAlso strVars.ToLower.Contains("tef") = False AndAlso strVars.ToLower.Contains("tep") = False Then
                Return False
            Else
                Return True
            End If

        End Function

        ''' <summary>
        ''' Switches on file writing for the first record that is both an Output_File plot and the
        ''' AcuMesh type index, then stops. It returns False when no such record exists, and later
        ''' matching records are left alone.
        ''' </summary>
        Public Shared Function TurnOn_AcuMeshRecord(ByRef svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Dim lp As Integer
            Dim aPlot As GeneralDEF.PLOT_SETTINGS = Nothing

            ' The list is read without a Nothing check, so PlotSettingList must exist before this
            ' is called.
            For lp = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
                aPlot = svDataSource.OutputSettings.PlotSettingList.Item(lp)
                If aPlot.PlotType = GeneralDEF.PLOT_TYPES.Output_File AndAlso aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.ACUMESH_FILE Then
                    aPlot.WriteOutputFile = True
                    ' The changed record is stored back at the same index before returning, so the
                    ' list slot matches the edited local.
                    svDataSource.OutputSettings.PlotSettingList.Item(lp) = aPlot
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Counts records whose software ID and dataset index both match; the plot type and type
        ''' index are ignored. It returns 0 when nothing matches, and the list must not be Nothing.
        ''' </summary>
        Public Shared Function Get_PlotCount(softwareID As GlobalSettings.SYMENIA_SOFTWARE, svDataSource As SYMENIAFrontEndModelSource, intDatasetIndex As Integer) As Integer
            Dim lp As Integer
            Dim aPlot As GeneralDEF.PLOT_SETTINGS = Nothing
            Dim intCount As Integer = 0

            For lp = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
                aPlot = svDataSource.OutputSettings.PlotSettingList.Item(lp)
                If aPlot.PlotSoftwareID = softwareID AndAlso aPlot.DataSetIndex = intDatasetIndex Then
                    intCount += 1
                End If
            Next

            Return intCount
        End Function

        ''' <summary>
        ''' get a list of plot records with a common scale name
        ''' </summary>
        ''' <param name="svDataSource"></param>
        ''' <param name="strGroupName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Get_PlotGroup(svDataSource As SYMENIAFrontEndModelSource, strGroupName As String) As List(Of GeneralDEF.PLOT_SETTINGS)
            Dim lp As Integer
            Dim aPlot As GeneralDEF.PLOT_SETTINGS = Nothing
            Dim lstPlots As List(Of GeneralDEF.PLOT_SETTINGS) = New List(Of GeneralDEF.PLOT_SETTINGS)

            For lp = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
                aPlot = svDataSource.OutputSettings.PlotSettingList.Item(lp)
                ' Group names are compared case-insensitively, and a record with a blank PlotGroup
                ' never matches, even when strGroupName is blank.
                If aPlot.PlotGroup <> "" AndAlso aPlot.PlotGroup.ToLower = strGroupName.ToLower Then
                    ' For evaporation plots, the SVHEAT test runs only when the SVFLUX test has
                    ' failed, because OrElse short-circuits.
                    If aPlot.PlotType = GeneralDEF.PLOT_TYPES.Evaporation Then
                        'remove evap plots if there is no flux like variable in the model
                        If (ClimateBC.Climate.Add_ClimateVariable(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, aPlot.DataSetIndex, ClimateBC.Climate.GetEBCVar(aPlot.Variable)) OrElse
                            ClimateBC.Climate.Add_ClimateVariable(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, aPlot.DataSetIndex, ClimateBC.Climate.GetEBCVar(aPlot.Variable))) Then
                            lstPlots.Add(aPlot)
                        End If
                    Else
                        lstPlots.Add(aPlot)
                    End If
                End If
            Next
            Return lstPlots
        End Function

        ''' <summary>
        ''' Rebuilds the variable lists of the first AcuMesh record only and returns True. Unlike
        ''' TurnOn_AcuMeshRecord, it matches on type index alone, whatever the plot type. It returns
        ''' False when no record has that type index.
        ''' </summary>
        Public Shared Function Update_AcuMeshPlot_Vars(ByRef svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Dim lp As Integer
            Dim aPlot As GeneralDEF.PLOT_SETTINGS = Nothing

            For lp = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
                aPlot = svDataSource.OutputSettings.PlotSettingList.Item(lp)
                If aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.ACUMESH_FILE Then
                    ' Clearing the software ID means Get_PlotCount and Get_PlotsofTypeIndex match
                    ' this record only when they are asked for NULL.
                    aPlot.PlotSoftwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL
                    Set_DefaultAcuMeshVars(svDataSource, aPlot)
                    ' The rebuilt record is written back into its slot before the early return.
                    svDataSource.OutputSettings.PlotSettingList.Item(lp) = aPlot
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Fills plotList with every record matching both software and type index, in list order,
        ''' and returns how many were found.
        ''' </summary>
        Public Shared Function Get_PlotsofTypeIndex(svDataSource As SYMENIAFrontEndModelSource, softwareID As GlobalSettings.SYMENIA_SOFTWARE, theTypeIndex As GeneralDEF.PLOT_INDEX, ByRef plotList As ArrayList) As Integer
            Dim i As Integer
            Dim aPlot As GeneralDEF.PLOT_SETTINGS = Nothing

            ' The caller's list is cleared first, so a missing PlotSettingList returns 0 with an
            ' empty list rather than stale entries.
            plotList.Clear()
            If IsNothing(svDataSource.OutputSettings.PlotSettingList) = False Then
                For i = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
                    aPlot = svDataSource.OutputSettings.PlotSettingList(i)
                    If aPlot.PlotSoftwareID = softwareID AndAlso aPlot.TypeIndex = theTypeIndex Then
                        plotList.Add(aPlot)
                    End If
                Next
            End If

            Return plotList.Count
        End Function

        ''' <summary>
        ''' Returns the first record with the given type index, whatever its software or plot type,
        ''' or Nothing when the list is missing or nothing matches.
        ''' </summary>
        Public Shared Function Get_DataSummaryRecord(svDataSource As SYMENIAFrontEndModelSource, theTypeIndex As GeneralDEF.PLOT_INDEX) As GeneralDEF.PLOT_SETTINGS
            Dim i As Integer
            Dim aPlot As GeneralDEF.PLOT_SETTINGS = Nothing

            If IsNothing(svDataSource.OutputSettings.PlotSettingList) = False Then
                For i = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
                    aPlot = svDataSource.OutputSettings.PlotSettingList(i)
                    If aPlot.TypeIndex = theTypeIndex Then
                        Return aPlot
                    End If
                Next
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Builds a new data summary record and appends it, creating the plot list if needed.
        ''' Nothing checks for an existing record of the same type index, so calling it twice adds
        ''' two records. It returns False after showing any exception in a message box.
        ''' </summary>
        Public Shared Function Add_DataSummaryRecord(ByRef svDataSource As SYMENIAFrontEndModelSource, theTypeIndex As GeneralDEF.PLOT_INDEX) As Boolean
            Try
                Dim aPlot As New GeneralDEF.PLOT_SETTINGS
                ' The ID comes from GetUniqueIndexID on the model, not from the list position.
                aPlot.PlotIndex = svDataSource.GetUniqueIndexID
                aPlot.PlotSoftwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL
                aPlot.PlotType = GeneralDEF.PLOT_TYPES.Evaporation
                aPlot.TypeIndex = theTypeIndex

                ' Only DATASUMMARY_CUMULATIVE gets the plain title; every other type index gets
                ' the rate title and has IncludeFile turned off.
                If theTypeIndex = GeneralDEF.PLOT_INDEX.DATASUMMARY_CUMULATIVE Then
                    aPlot.Title = svDataSource.OutputSettings.Get_NewPlotTitle(DEFAULTDATASUMMRAYPLOTTITLE)
                Else
                    aPlot.Title = svDataSource.OutputSettings.Get_NewPlotTitle(DEFAULTDATASUMMRAYRATEPLOTTITLE)
                    aPlot.IncludeFile = False
                End If

                aPlot.PlotSolverOption = GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.DISPLAY

                ' The update method is set before the record joins the list, so the record is
                ' added fully set up.
                Set_DefaultPlotUpdateMethod(svDataSource, aPlot)

                ' A model with no plot list yet gets a new ArrayList here, so the first data
                ' summary can always be added.
                If IsNothing(svDataSource.OutputSettings.PlotSettingList) = True Then
                    svDataSource.OutputSettings.PlotSettingList = New ArrayList
                End If
                svDataSource.OutputSettings.PlotSettingList.Add(aPlot)

                Return True
            Catch ex As Exception
                ' Errors are shown to the user and turned into a False return instead of being
                ' raised to the caller.
                MessageBox.Show(ex.ToString, "Add Data Summary", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Refreshes an existing data summary record for the model's current settings (its
        ''' update method). False when the model has no such record.
        ''' </summary>
        Public Shared Function Update_DataSummaryRecord(ByRef svDataSource As SYMENIAFrontEndModelSource, theTypeIndex As GeneralDEF.PLOT_INDEX) As Boolean
            ' Only the first record with this type index is refreshed, because
            ' Get_DataSummaryRecord stops at the first match.
            Dim aPlot As GeneralDEF.PLOT_SETTINGS = Get_DataSummaryRecord(svDataSource, theTypeIndex)
            If IsNothing(aPlot) Then Return False
            Set_DefaultPlotUpdateMethod(svDataSource, aPlot)
            Return True
        End Function

        ''' <summary>
        ''' Plan extent of the model geometry. False when the model has no geometry yet.
        ''' </summary>
        Public Shared Function GetAllGeometryMinMax(svDataSource As SYMENIAFrontEndModelSource, ByRef xMin As Double, ByRef xMax As Double, ByRef yMin As Double, ByRef yMax As Double) As Boolean
            ' When there is no region, the four ByRef bounds are not assigned.
            If Not CheckGeometryPresent(svDataSource) Then Return False
            ' Only the X and Y limits of the 3D box are used; Z is ignored.
            Dim box As SYMENIA.CalroTec.Geometry.BoundingBox3d = svDataSource.ModelGeometricBoundingBox
            xMin = box.MinX : xMax = box.MaxX
            yMin = box.MinY : yMax = box.MaxY
            ' True only if the box is not inverted on either axis. A box from x 0 to 10 and y 5 to
            ' 5 still returns True, because equal limits pass.
            Return xMax >= xMin AndAlso yMax >= yMin
        End Function

        ''' <summary>True when the model holds at least one region.</summary>
        Public Shared Function CheckGeometryPresent(svDataSource As SYMENIAFrontEndModelSource) As Boolean
            ' AndAlso short-circuits, so a Nothing model or Nothing region list returns False
            ' before Count is read.
            Return svDataSource IsNot Nothing AndAlso svDataSource.RegionInfoList IsNot Nothing AndAlso svDataSource.RegionInfoList.Count > 0
        End Function

        ''' <summary>Number of plot records of softwareID (0 when there is no plot list).</summary>
        Public Shared Function Get_PlotDefinitionCount(softwareID As GlobalSettings.SYMENIA_SOFTWARE, svDataSource As SYMENIAFrontEndModelSource) As Integer
            If svDataSource.OutputSettings.PlotSettingList Is Nothing Then Return 0
            ' Unlike Get_PlotCount, this counts records of the software across all datasets.
            ' Cast(Of PLOT_SETTINGS) throws if any list item is of another type.
            Return svDataSource.OutputSettings.PlotSettingList.Cast(Of GeneralDEF.PLOT_SETTINGS).Count(Function(p) p.PlotSoftwareID = softwareID)
        End Function


    End Class

End Namespace
