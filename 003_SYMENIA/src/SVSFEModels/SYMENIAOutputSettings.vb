' Holds a model's output settings: flux sections, surface fluxes and plot settings, kept as lists
' that are written to XML, plus a fixed table of twenty flux section output variables that is
' built on construction. The constructor fills the variable table first, then creates the output
' lists according to the software ID read from GlobalSettings at that moment. The two
' plot-variable getters take the rate entry from that table and, for transient problems, the
' matching cumulative entry too. UpdateChemFluxPlots walks the plot list, switches chemistry plot
' variables between aqueous and gas names according to which solutes the data source reports, and
' then calls Update_AcuMeshPlot_Vars. Of the members shown here, only the three lists are written
' to XML; the variable table and the plot-manager flag are marked XmlIgnore.
Imports System.Xml.Serialization
Imports SVCompressor

Namespace SVSFEModels
<Serializable()>
Partial Public Class SYMENIAOutputSettings

    ''' <summary>
    ''' The graph titles and the report titles use the same two strings, so a graph and a report
    ''' made from defaults end up with matching names.
    ''' </summary>
    Public Const DEFAULTBALANCESUMMARYGRAPHTITLE = "BalanceCumulative"
    Public Const DEFAULTBALANCESUMMARYRATEGRAPHTITLE = "BalanceRate"

    Public Const DEFAULTBALANCESUMMARYREPORTTITLE = "BalanceCumulative"
    Public Const DEFAULTBALANCESUMMARYRATEREPORTTITLE = "BalanceRate"

    ''' <summary>
    ''' Typed As Single with the F suffix, so it can be assigned to Single fields without a
    ''' conversion; its value is 1.0.
    ''' </summary>
    Public Const DEFAULTOUTPUTFILEINCREMENT As Single = 1.0F


    ''' <summary>
    ''' The XmlArray and XmlArrayItem names set the element names in saved files, so renaming them
    ''' would stop existing files from loading into this list.
    ''' </summary>
    <XmlArray("Flux_Section_List"), XmlArrayItem("One_Flux_Section", GetType(SVSFEModels.OneFluxSection))>
    Public FluxSectionList As ArrayList

    ''' <summary>
    ''' The item element name "One_Surfac_Flux" is part of the saved file format and must stay
    ''' spelled exactly as it is, or surface fluxes in existing files will not be read back.
    ''' </summary>
    <XmlArray("Surface_Flux_List"), XmlArrayItem("One_Surfac_Flux", GetType(SYMENIAOutputSettings.SURFACE_FLUX))>
    Public SurfaceFluxList As ArrayList

    ''' <summary>
    ''' Each item is serialized as a GeneralDEF.PLOT_SETTINGS element named "Plot_Settings";
    ''' UpdateChemFluxPlots reads this list and assumes it is not Nothing.
    ''' </summary>
    <XmlArray("Plot_Setting_List"), XmlArrayItem("Plot_Settings", GetType(GeneralDEF.PLOT_SETTINGS))>
    Public PlotSettingList As ArrayList

    ''' <summary>
    ''' Created in the field initializer, which VB runs before the constructor body, so the list
    ''' already exists when InitializeFluxSectionVariablesList adds to it.
    ''' </summary>
    Private _fluxSectionVariableList As New ArrayList

    ''' <summary>
    ''' Backing field for isPlotManageOpen; it is runtime UI state only and never saved.
    ''' </summary>
    Private _isPlotManageOpen As Boolean


    ''' <summary>
    ''' Default contructor is used to create the list of flux section variables and the output lists
    ''' </summary>
    Sub New()
        ' The variable table is built for every software ID, before any branch below runs, so the
        ' plot-variable getters can always find their entries even when the output lists stay
        ' Nothing.
        Call InitializeFluxSectionVariablesList()
        ' The choice depends on the global software ID at construction time, so an instance made
        ' before that ID is set gets the lists for whichever ID was current.
        Select Case GlobalSettings.SoftwareID
            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                ' SVFLUX, CHEMFLUX, SVAIRFLOW and SVHEAT all get the same three empty lists; the
                ' branches are identical.
                FluxSectionList = New ArrayList
                PlotSettingList = New ArrayList
                SurfaceFluxList = New ArrayList
            Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                FluxSectionList = New ArrayList
                PlotSettingList = New ArrayList
                SurfaceFluxList = New ArrayList
            Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                FluxSectionList = New ArrayList
                PlotSettingList = New ArrayList
                SurfaceFluxList = New ArrayList
            Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                FluxSectionList = New ArrayList
                PlotSettingList = New ArrayList
                SurfaceFluxList = New ArrayList
            ' SVSOLID and TalbeNo get only a plot list. Their FluxSectionList and
            ' SurfaceFluxList stay Nothing, as do all three lists for any software ID not named
            ' here, so callers must check for Nothing before use.
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
                PlotSettingList = New ArrayList
        End Select

    End Sub

    ''' <summary>
    ''' Builds a fixed table of twenty entries with VariableIndex 1 to 20 in ascending order. Odd
    ''' indices are rate variables (Total False, UnitType "Flux") and each following even index is
    ''' the cumulative partner (Total True, UnitType "Volume"), marked by a leading "T" in Syntax.
    ''' Entries 1 to 10 cover 1D, 2D, plan, axisymmetric and extruded 3D models, 11 to 18 are the
    ''' 3D-surface forms with an "_S_" suffix, and 19 and 20 are net percolation for 1D models only.
    ''' </summary>
    Private Sub InitializeFluxSectionVariablesList()
        ' One variable is filled and added for each entry. Every block assigns every field, so no
        ' value from the previous entry carries into the next one.
        Dim FSVar As SYMENIAOutputSettings.FLUX_SECTION_VARIABLE

        ' The CreateAs...VarID fields link equivalent entries when a model changes type, with -1
        ' meaning there is no counterpart. For example, entry 1 maps to axisymmetric entry 3 and
        ' to 3D entry 11, while entry 3 maps back to 2D entry 1 through CreateAs2DFromAxiVarID.
        FSVar.VariableIndex = 1
        FSVar.Description = "X Component of Flow"
        FSVar.Total = False
        FSVar.Syntax = "XF_"
        FSVar.One_DX = True
        FSVar.One_DY = False
        FSVar.Two_D = True
        FSVar.Plan = True
        FSVar.Axisymmetric = False
        FSVar.ThreeD_Extruded = True
        FSVar.ThreeD_Surface = False
        FSVar.CreateAsAxisymmetric = True
        FSVar.CreateAsAxiVarID = 3
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = True
        FSVar.CreateAs3DVarID = 11
        FSVar.UnitType = "Flux"
        FSVar.ForOneSegment = True
        FSVar.FlexPDE = True
        FSVar.SVCore = False
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)


        ' Cumulative partner of entry 1. Its links point to the cumulative entries 4 and 12, one
        ' above each of the links of entry 1.
        FSVar.VariableIndex = 2
        FSVar.Description = "X Flow Cumulative"
        FSVar.Total = True
        FSVar.Syntax = "TXF_"
        FSVar.One_DX = True
        FSVar.One_DY = False
        FSVar.Two_D = True
        FSVar.Plan = True
        FSVar.Axisymmetric = False
        FSVar.ThreeD_Extruded = True
        FSVar.ThreeD_Surface = False
        FSVar.CreateAsAxisymmetric = True
        FSVar.CreateAsAxiVarID = 4
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = True
        FSVar.CreateAs3DVarID = 12
        FSVar.UnitType = "Volume"
        FSVar.ForOneSegment = True
        FSVar.FlexPDE = True
        FSVar.SVCore = False
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)

        ' Axisymmetric-only rate variable. It has no axisymmetric link of its own but maps back to
        ' 2D entry 1, and it shares 3D entry 11 with entry 1.
        FSVar.VariableIndex = 3
        FSVar.Description = "R Component of Flow"
        FSVar.Total = False
        FSVar.Syntax = "RF_"
        FSVar.One_DX = False
        FSVar.One_DY = False
        FSVar.Two_D = False
        FSVar.Plan = False
        FSVar.Axisymmetric = True
        FSVar.ThreeD_Extruded = False
        FSVar.ThreeD_Surface = False
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        ' Together with entries 4, 7 and 8, these back-links reverse the axisymmetric links of
        ' entries 1, 2, 5 and 6: 3 to 1, 4 to 2, 7 to 5 and 8 to 6.
        FSVar.CreateAs2DFromAxi = True
        FSVar.CreateAs2DFromAxiVarID = 1
        FSVar.CreateAs3D = True
        FSVar.CreateAs3DVarID = 11
        FSVar.UnitType = "Flux"
        FSVar.ForOneSegment = True
        FSVar.FlexPDE = True
        FSVar.SVCore = False
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)


        FSVar.VariableIndex = 4
        FSVar.Description = "R Flow Cumulative"
        FSVar.Total = True
        FSVar.Syntax = "TRF_"
        FSVar.One_DX = False
        FSVar.One_DY = False
        FSVar.Two_D = False
        FSVar.Plan = False
        FSVar.Axisymmetric = True
        FSVar.ThreeD_Extruded = False
        FSVar.ThreeD_Surface = False
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = True
        FSVar.CreateAs2DFromAxiVarID = 2
        FSVar.CreateAs3D = True
        FSVar.CreateAs3DVarID = 12
        FSVar.UnitType = "Volume"
        FSVar.ForOneSegment = True
        FSVar.FlexPDE = True
        FSVar.SVCore = False
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)

        ' The Y entries 5 and 6 map to axisymmetric Z entries 7 and 8, so Y in a 2D model is
        ' treated as the axial Z direction in an axisymmetric one.
        FSVar.VariableIndex = 5
        FSVar.Description = "Y Component of Flow"
        FSVar.Total = False
        FSVar.Syntax = "YF_"
        FSVar.One_DX = False
        FSVar.One_DY = True
        FSVar.Two_D = True
        FSVar.Plan = True
        FSVar.Axisymmetric = False
        FSVar.ThreeD_Extruded = True
        FSVar.ThreeD_Surface = False
        FSVar.CreateAsAxisymmetric = True
        FSVar.CreateAsAxiVarID = 7
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = True
        FSVar.CreateAs3DVarID = 13
        FSVar.UnitType = "Flux"
        FSVar.ForOneSegment = True
        FSVar.FlexPDE = True
        FSVar.SVCore = False
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)

        FSVar.VariableIndex = 6
        FSVar.Description = "Y Flow Cumulative"
        FSVar.Total = True
        FSVar.Syntax = "TYF_"
        FSVar.One_DX = False
        FSVar.One_DY = True
        FSVar.Two_D = True
        FSVar.Plan = True
        FSVar.Axisymmetric = False
        FSVar.ThreeD_Extruded = True
        FSVar.ThreeD_Surface = False
        FSVar.CreateAsAxisymmetric = True
        FSVar.CreateAsAxiVarID = 8
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = True
        FSVar.CreateAs3DVarID = 14
        FSVar.UnitType = "Volume"
        FSVar.ForOneSegment = True
        FSVar.FlexPDE = True
        FSVar.SVCore = False
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)

        ' Unlike the R entries, the Z entries are valid both in axisymmetric and in extruded 3D
        ' models. They map to the surface entries 15 and 16 when a model becomes 3D.
        FSVar.VariableIndex = 7
        FSVar.Description = "Z Component of Flow"
        FSVar.Total = False
        FSVar.Syntax = "ZF_"
        FSVar.One_DX = False
        FSVar.One_DY = False
        FSVar.Two_D = False
        FSVar.Plan = False
        FSVar.Axisymmetric = True
        FSVar.ThreeD_Extruded = True
        FSVar.ThreeD_Surface = False
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = True
        FSVar.CreateAs2DFromAxiVarID = 5
        FSVar.CreateAs3D = True
        FSVar.CreateAs3DVarID = 15
        FSVar.UnitType = "Flux"
        FSVar.ForOneSegment = True
        FSVar.FlexPDE = True
        FSVar.SVCore = False
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)


        FSVar.VariableIndex = 8
        FSVar.Description = "Z Flow Cumulative"
        FSVar.Total = True
        FSVar.Syntax = "TZF_"
        FSVar.One_DX = False
        FSVar.One_DY = False
        FSVar.Two_D = False
        FSVar.Plan = False
        FSVar.Axisymmetric = True
        FSVar.ThreeD_Extruded = True
        FSVar.ThreeD_Surface = False
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = True
        FSVar.CreateAs2DFromAxiVarID = 6
        FSVar.CreateAs3D = True
        FSVar.CreateAs3DVarID = 16
        FSVar.UnitType = "Volume"
        FSVar.ForOneSegment = True
        FSVar.FlexPDE = True
        FSVar.SVCore = False
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)

        ' The normal-flow pair 9 and 10 applies to every model type except 3D surface, so it needs
        ' no axisymmetric or 2D links. It is also the only pair with ForOneSegment False among
        ' entries 1 to 10, and the only one there with SVCore and Fehm True.
        FSVar.VariableIndex = 9
        FSVar.Description = "Normal Flow"
        FSVar.Total = False
        FSVar.Syntax = "NF_"
        FSVar.One_DX = True
        FSVar.One_DY = True
        FSVar.Two_D = True
        FSVar.Plan = True
        FSVar.Axisymmetric = True
        FSVar.ThreeD_Extruded = True
        FSVar.ThreeD_Surface = False
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = True
        FSVar.CreateAs3DVarID = 17
        FSVar.UnitType = "Flux"
        ' Entries 1 to 8 set this flag True and entries 9 to 20 set it False.
        FSVar.ForOneSegment = False
        FSVar.FlexPDE = True
        FSVar.SVCore = True
        FSVar.Fehm = True
        FluxSectionVariableList.add(FSVar)

        FSVar.VariableIndex = 10
        FSVar.Description = "Normal Flow Cumulative"
        FSVar.Total = True
        FSVar.Syntax = "TNF_"
        FSVar.One_DX = True
        FSVar.One_DY = True
        FSVar.Two_D = True
        FSVar.Plan = True
        FSVar.Axisymmetric = True
        FSVar.ThreeD_Extruded = True
        FSVar.ThreeD_Surface = False
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = True
        FSVar.CreateAs3DVarID = 18
        FSVar.UnitType = "Volume"
        FSVar.ForOneSegment = False
        FSVar.FlexPDE = True
        FSVar.SVCore = True
        FSVar.Fehm = True
        FluxSectionVariableList.add(FSVar)


        ' Entries 11 to 18 are targets only: their CreateAs flags are all False and their IDs all
        ' -1, so they are reached from entries 1 to 10 through CreateAs3DVarID and have no links
        ' of their own.
        FSVar.VariableIndex = 11
        FSVar.Description = "X Component of Flow"
        FSVar.Total = False
        FSVar.Syntax = "XF_S_"
        FSVar.One_DX = False
        FSVar.One_DY = False
        FSVar.Two_D = False
        FSVar.Plan = False
        FSVar.Axisymmetric = False
        FSVar.ThreeD_Extruded = False
        FSVar.ThreeD_Surface = True
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = False
        FSVar.CreateAs3DVarID = -1
        FSVar.UnitType = "Flux"
        FSVar.ForOneSegment = False
        FSVar.FlexPDE = True
        FSVar.SVCore = False
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)


        FSVar.VariableIndex = 12
        FSVar.Description = "X Flow Cumulative"
        FSVar.Total = True
        FSVar.Syntax = "TXF_S_"
        FSVar.One_DX = False
        FSVar.One_DY = False
        FSVar.Two_D = False
        FSVar.Plan = False
        FSVar.Axisymmetric = False
        FSVar.ThreeD_Extruded = False
        FSVar.ThreeD_Surface = True
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = False
        FSVar.CreateAs3DVarID = -1
        FSVar.UnitType = "Volume"
        FSVar.ForOneSegment = False
        FSVar.FlexPDE = True
        FSVar.SVCore = False
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)

        FSVar.VariableIndex = 13
        FSVar.Description = "Y Component of Flow"
        FSVar.Total = False
        FSVar.Syntax = "YF_S_"
        FSVar.One_DX = False
        FSVar.One_DY = False
        FSVar.Two_D = False
        FSVar.Plan = False
        FSVar.Axisymmetric = False
        FSVar.ThreeD_Extruded = False
        FSVar.ThreeD_Surface = True
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = False
        FSVar.CreateAs3DVarID = -1
        FSVar.UnitType = "Flux"
        FSVar.ForOneSegment = False
        FSVar.FlexPDE = True
        FSVar.SVCore = False
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)


        FSVar.VariableIndex = 14
        FSVar.Description = "Y Flow Cumulative"
        FSVar.Total = True
        FSVar.Syntax = "TYF_S_"
        FSVar.One_DX = False
        FSVar.One_DY = False
        FSVar.Two_D = False
        FSVar.Plan = False
        FSVar.Axisymmetric = False
        FSVar.ThreeD_Extruded = False
        FSVar.ThreeD_Surface = True
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = False
        FSVar.CreateAs3DVarID = -1
        FSVar.UnitType = "Volume"
        FSVar.ForOneSegment = False
        FSVar.FlexPDE = True
        FSVar.SVCore = False
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)

        FSVar.VariableIndex = 15
        FSVar.Description = "Z Component of Flow"
        FSVar.Total = False
        FSVar.Syntax = "ZF_S_"
        FSVar.One_DX = False
        FSVar.One_DY = False
        FSVar.Two_D = False
        FSVar.Plan = False
        FSVar.Axisymmetric = False
        FSVar.ThreeD_Extruded = False
        FSVar.ThreeD_Surface = True
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = False
        FSVar.CreateAs3DVarID = -1
        FSVar.UnitType = "Flux"
        FSVar.ForOneSegment = False
        FSVar.FlexPDE = True
        FSVar.SVCore = False
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)


        FSVar.VariableIndex = 16
        FSVar.Description = "Z Flow Cumulative"
        FSVar.Total = True
        FSVar.Syntax = "TZF_S_"
        FSVar.One_DX = False
        FSVar.One_DY = False
        FSVar.Two_D = False
        FSVar.Plan = False
        FSVar.Axisymmetric = False
        FSVar.ThreeD_Extruded = False
        FSVar.ThreeD_Surface = True
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = False
        FSVar.CreateAs3DVarID = -1
        FSVar.UnitType = "Volume"
        FSVar.ForOneSegment = False
        FSVar.FlexPDE = True
        FSVar.SVCore = False
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)

        ' The surface normal-flow pair 17 and 18 is the 3D target of entries 9 and 10, and it
        ' keeps their SVCore and Fehm flags set to True.
        FSVar.VariableIndex = 17
        FSVar.Description = "Normal Flow"
        FSVar.Total = False
        FSVar.Syntax = "NF_S_"
        FSVar.One_DX = False
        FSVar.One_DY = False
        FSVar.Two_D = False
        FSVar.Plan = False
        FSVar.Axisymmetric = False
        FSVar.ThreeD_Extruded = False
        FSVar.ThreeD_Surface = True
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = False
        FSVar.CreateAs3DVarID = -1
        FSVar.UnitType = "Flux"
        FSVar.ForOneSegment = False
        FSVar.FlexPDE = True
        FSVar.SVCore = True
        FSVar.Fehm = True
        FluxSectionVariableList.add(FSVar)

        FSVar.VariableIndex = 18
        FSVar.Description = "Normal Flow Cumulative"
        FSVar.Total = True
        FSVar.Syntax = "TNF_S_"
        FSVar.One_DX = False
        FSVar.One_DY = False
        FSVar.Two_D = False
        FSVar.Plan = False
        FSVar.Axisymmetric = False
        FSVar.ThreeD_Extruded = False
        FSVar.ThreeD_Surface = True
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = False
        FSVar.CreateAs3DVarID = -1
        FSVar.UnitType = "Volume"
        FSVar.ForOneSegment = False
        FSVar.FlexPDE = True
        FSVar.SVCore = True
        FSVar.Fehm = True
        FluxSectionVariableList.add(FSVar)

        ' Net percolation is valid only for 1D models. It has no CreateAs links, so it has no
        ' counterpart when a model changes type. SVCore is True but Fehm is False, unlike normal
        ' flow.
        FSVar.VariableIndex = 19
        FSVar.Description = "Net Percolation"
        FSVar.Total = False
        FSVar.Syntax = "NP_"
        FSVar.One_DX = True
        FSVar.One_DY = True
        FSVar.Two_D = False
        FSVar.Plan = False
        FSVar.Axisymmetric = False
        FSVar.ThreeD_Extruded = False
        FSVar.ThreeD_Surface = False
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = False
        FSVar.CreateAs3DVarID = -1
        FSVar.UnitType = "Flux"
        FSVar.ForOneSegment = False
        FSVar.FlexPDE = True
        FSVar.SVCore = True
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)


        FSVar.VariableIndex = 20
        FSVar.Description = "Net Percolation Cumulative"
        FSVar.Total = True
        FSVar.Syntax = "TNP_"
        FSVar.One_DX = True
        FSVar.One_DY = True
        FSVar.Two_D = False
        FSVar.Plan = False
        FSVar.Axisymmetric = False
        FSVar.ThreeD_Extruded = False
        FSVar.ThreeD_Surface = False
        FSVar.CreateAsAxisymmetric = False
        FSVar.CreateAsAxiVarID = -1
        FSVar.CreateAs2DFromAxi = False
        FSVar.CreateAs2DFromAxiVarID = -1
        FSVar.CreateAs3D = False
        FSVar.CreateAs3DVarID = -1
        FSVar.UnitType = "Volume"
        FSVar.ForOneSegment = False
        FSVar.FlexPDE = True
        FSVar.SVCore = True
        FSVar.Fehm = False
        FluxSectionVariableList.add(FSVar)
    End Sub

    ''' <summary>
    ''' Renames chemistry plot variables in place to match the solutes the data source has: "c0" and
    ''' "c" become "Cg0" and "Cg" when there is no aqueous solute, and "Cg" and "Cg0" go back to "c"
    ''' and "c0" when there is no gaseous solute.
    ''' </summary>
    Public Sub UpdateChemFluxPlots(ByVal svDataSource As SYMENIAFrontEndModelSource)
        Dim PLOT As GeneralDEF.PLOT_SETTINGS
        Dim svChemBaseVar As String = "Cg"
        Dim svChemBaseDefault As String = svChemBaseVar & "0"
        Dim FilterList As New List(Of GeneralDEF.PLOT_SETTINGS)

        ' PlotSettingList must not be Nothing here, or reading Count throws. The constructor
        ' creates it for every software ID it names.
        For i = 0 To PlotSettingList.Count - 1
            PLOT = CType(PlotSettingList(i), GeneralDEF.PLOT_SETTINGS)
            ' Plots that belong to other software are left alone, even when their variable name
            ' matches one of the names below.
            If PLOT.PlotSoftwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
                ' Only the first matching branch runs for each plot, so one call moves a variable
                ' by at most one step. For example, "c" with no aqueous solute becomes "Cg", and a
                ' later call with no gaseous solute would turn it back into "c".
                If PLOT.Variable = "c0" AndAlso svDataSource.HasSVChemAqueousSolute() = False Then     ' {Aqueous, SoilGas}
                    PLOT.Variable = svChemBaseDefault
                ElseIf PLOT.Variable = "c" AndAlso svDataSource.HasSVChemAqueousSolute() = False Then   ' {Aqueous, SoilGas}
                    PLOT.Variable = svChemBaseVar
                ElseIf PLOT.Variable = svChemBaseVar AndAlso svDataSource.HasSVChemGaseousSolute() = False Then  ' {SoilGas}
                    PLOT.Variable = "c"
                ElseIf PLOT.Variable = svChemBaseDefault AndAlso svDataSource.HasSVChemGaseousSolute() = False Then  ' {SoilGas}
                    PLOT.Variable = "c0"
                End If
            End If
        Next
        ' Called once on every call, whether or not any plot was renamed, with the same data
        ' source.
        Update_AcuMeshPlot_Vars(svDataSource)
    End Sub


    ''' <summary>
    ''' After solving the Net Percolation or Flux Section, these are the two variables to create a graph with
    ''' </summary>
    ''' <param name="TransientProblem"></param>
    ''' <returns></returns>
    Public Function GetFluxSectionPlotVariable(ByVal TransientProblem As Boolean) As ArrayList
        ' The result holds one FLUX_SECTION_VARIABLE for steady problems and two for transient
        ' ones, always with the rate entry first.
        Dim PlotVariableArray As New ArrayList
        Dim FV As SYMENIAOutputSettings.FLUX_SECTION_VARIABLE

        ' Entry 9 is the normal-flow rate variable. Entry 10, its cumulative partner, is added
        ' only below for transient problems.
        FV = GetOneFluxSectionVariable(FluxSectionVariableList, 9)
        PlotVariableArray.Add(FV)
        ' A cumulative value is only added for transient runs, so steady-state graphs get just the
        ' rate variable.
        If TransientProblem Then
            FV = GetOneFluxSectionVariable(FluxSectionVariableList, 10)
            PlotVariableArray.Add(FV)
        End If
        Return PlotVariableArray
    End Function

    ''' <summary>
    ''' Mirrors GetFluxSectionPlotVariable but uses the net percolation pair 19 and 20 from the same
    ''' table.
    ''' </summary>
    Public Function GetNetPercolationPlotVariable(ByVal TransientProblem As Boolean) As ArrayList
        Dim PlotVariableArray As New ArrayList
        Dim FV As SYMENIAOutputSettings.FLUX_SECTION_VARIABLE
        ' Entries 19 and 20 exist only for 1D models, and this method looks them up without
        ' checking the model type.
        FV = GetOneFluxSectionVariable(FluxSectionVariableList, 19)
        PlotVariableArray.Add(FV)
        If TransientProblem Then
            FV = GetOneFluxSectionVariable(FluxSectionVariableList, 20)
            PlotVariableArray.Add(FV)
        End If
        Return PlotVariableArray
    End Function

    ''' <summary>
    ''' Left out of XML because the constructor rebuilds the table. It is read-only, but callers
    ''' receive the list itself and can change its contents.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property FluxSectionVariableList() As ArrayList
        Get
            Return _fluxSectionVariableList
        End Get
    End Property

    ''' <summary>
    ''' Left out of XML, so whether the plot manager is open is never saved and is False on any
    ''' newly constructed instance.
    ''' </summary>
    <XmlIgnore()>
    Public Property isPlotManageOpen() As Boolean
        Get
            Return _isPlotManageOpen
        End Get
        Set(ByVal value As Boolean)
            _isPlotManageOpen = value
        End Set
    End Property

End Class
End Namespace
