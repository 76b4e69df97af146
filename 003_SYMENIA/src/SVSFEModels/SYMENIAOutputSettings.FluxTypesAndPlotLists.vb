' Keeps the output settings' plot list and flux-section list in order for a model.
' AutoAdd_DefaultPlots seeds a model with a mesh record, default plots and, for FlexPDE, a
' variable legend. The shared helpers work on a data source or plot passed in, while the instance
' methods work on this object's PlotSettingList and FluxSectionList. Each plot holds one
' comma-separated output variable string per software, edited only through the Get/Add/Remove
' helpers. Flux sections and their history plots are linked only by the plot's DataSetIndex
' equalling the section's FluxSectionID.
Imports System.Xml.Serialization

Namespace SVSFEModels
Partial Public Class SYMENIAOutputSettings

#Region " properties "

    ''' <summary>
    ''' Serializable so it can be saved with the output settings; surfaceNumber starts at -1 rather
    ''' than 0 until it is assigned.
    ''' </summary>
    <Serializable>
    Public Class SURFACE_FLUX

        Public surfaceFluxID As Integer

        Public surfaceNumber As Integer = -1
    End Class


    ''' <summary>
    ''' The XML names are part of the saved file format, so renaming them stops existing files from
    ''' loading. Entries must be OneFluxSection for serialization to handle them.
    ''' </summary>
    ' <XmlArray("Flux_Section_List")>
    ' <XmlArrayItem("One_Flux_Section", GetType(OneFluxSection))>
    ' Public FluxSectionList As ArrayList

    ''' <summary>
    ''' Same format rule as above: entries must be PLOT_SETTINGS.
    ''' </summary>
    ' <XmlArray("Plot_Setting_List")>
    ' <XmlArrayItem("Plot_Settings", GetType(PLOT_SETTINGS))>
    ' Public PlotSettingList As ArrayList

    <Serializable>
    Public Structure FLUX_SECTION_VARIABLE
        ''' <summary>
        ''' AddOneFluxSectionPlots writes this value, as text, into each new plot's Variable field.
        ''' </summary>
        Public VariableIndex As Integer

        ''' <summary>
        ''' Used by AddOneFluxSectionPlots as the base title of the plot it creates, made unique
        ''' through Get_NewPlotTitle.
        ''' </summary>
        Public Description As String

        Public Total As Boolean

        Public Syntax As String

        Public One_DX As Boolean

        Public One_DY As Boolean

        Public Two_D As Boolean

        Public Plan As Boolean

        Public Axisymmetric As Boolean

        Public ThreeD_Extruded As Boolean

        Public ThreeD_Surface As Boolean

        Public UnitType As String

        'To create an axisymmetric section from a two-dimensional section
        Public CreateAsAxisymmetric As Boolean

        Public CreateAsAxiVarID As Integer

        'To create a flux section in 3D base on 2D flux section
        Public CreateAs3D As Boolean

        Public CreateAs3DVarID As Integer

        'To create a 2D section from an axisymmetric section
        Public CreateAs2DFromAxi As Boolean

        Public CreateAs2DFromAxiVarID As Integer

        'Suited only for one-segment temperature gradient calculation.  Always False except for specific variables
        Public ForOneSegment As Boolean

        Public FlexPDE As Boolean

        Public SVCore As Boolean  'this is True for most variables

        Public Fehm As Boolean
    End Structure

#End Region


#Region " Create Default Plots "

    ''' <summary>
    ''' Seeds a model's output with its standard plots. The outer condition is (not 3D AndAlso not
    ''' one-dimension-H) OrElse geometry present, because AndAlso binds tighter than OrElse, so 3D
    ''' and one-dimension-H models get plots only once geometry exists. blnPlotsAdded is only ever
    ''' set to True here, never reset, so the caller's starting value survives when nothing is
    ''' added.
    ''' </summary>
    Public Shared Sub AutoAdd_DefaultPlots(softwareID As GlobalSettings.SYMENIA_SOFTWARE, objSYMENIAModel As Model.LanroRenModel,
                                           Optional ByRef blnPlotsAdded As Boolean = False)

        ' A missing mesh record is created even when the geometry check below later skips all plot
        ' creation.
        If IsNothing(objSYMENIAModel.svFEModelDataSource.OutputSettings.Get_AcuMeshRecord) Then
            Add_AcuMeshDAT(objSYMENIAModel.svFEModelDataSource)
            blnPlotsAdded = True
        End If

        'let's not add base layers when you preview a saved mesh file.
        'Don't add if only want to draw aquifers
        If objSYMENIAModel.svFEModelDataSource.SystemType <> SYSTEM_TYPE.THREE_DIMMENSION AndAlso
                objSYMENIAModel.svFEModelDataSource.SystemType <> SYSTEM_TYPE.ONE_DIMENSION_H OrElse
                    CheckGeometryPresent(objSYMENIAModel.svFEModelDataSource) Then

            'auto add place-value plots to the data source
            If Get_PlotDefinitionCount(softwareID, objSYMENIAModel.svFEModelDataSource) = 0 Then
                ' Default plots are created only when this software has no plot definitions yet,
                ' so repeated calls do not duplicate them. The legend names collected here are
                ' passed to CreateDefaultPlots.
                Dim arlVariableLegends As ArrayList = New ArrayList
                ' Always the first entry, so every default set includes the basic variables.
                arlVariableLegends.Add("Basic Plot Variables")
                ' Saturation plots are added only for transient SVFLUX models where
                ' Check_GsPresent reports a match.
                If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX AndAlso objSYMENIAModel.svFEModelDataSource.TransientProblem AndAlso Check_GsPresent(objSYMENIAModel.svFEModelDataSource) Then
                    arlVariableLegends.Add("Saturation")
                End If
                '========================================
                If objSYMENIAModel.svFEModelDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION AndAlso
                        Not softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
                    ' For 3D models other than SVSOLID, every surface is checked in every region.
                    ' One Climate boundary condition anywhere is enough to add the Climate legend.
                    Dim regionIndex As Integer
                    For regionIndex = 0 To objSYMENIAModel.svFEModelDataSource.RegionInfoList.Count - 1
                        For surfaceIndex As Integer = 0 To objSYMENIAModel.svFEModelDataSource.SurfaceInfoList.Count - 1
                            Dim objSurface As OneSurface = objSYMENIAModel.svFEModelDataSource.SurfaceInfoList(surfaceIndex)
                            ' GetSurfaceBC is asked once per surface and region pair, so the
                            ' number of calls is the region count times the surface count.
                            For Each aBoundaryCondition As BC_FLUX_HEAT_CHEM In objSYMENIAModel.svFEModelDataSource.GetSurfaceBC(softwareID, objSurface.SurfaceID, regionIndex)
                                ' Entries in the returned list may be Nothing and are skipped
                                ' before the indexed type lookup.
                                If Not aBoundaryCondition Is Nothing Then
                                    If aBoundaryCondition(softwareID) = SVSBCSettings.USER_BC_TYPE.Climate Then
                                        ' The Contains check keeps Climate to a single entry,
                                        ' however many surfaces carry a climate condition.
                                        If Not arlVariableLegends.Contains("Climate") Then arlVariableLegends.Add("Climate")
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If
                '========================================
                CreateDefaultPlots(softwareID, objSYMENIAModel, arlVariableLegends, True)
                blnPlotsAdded = True
            End If


            ' Runs even when default plots already existed, so a FlexPDE model that lacks a legend
            ' still gets one on a later call.
            If Add_PlotVarLegend(objSYMENIAModel.svFEModelDataSource) Then
                blnPlotsAdded = True
            End If

        End If
    End Sub

#End Region


#Region " Get Output Variable List "

    ''' <summary>
    ''' Picks the plot's variable list for the given software. Any software ID not listed falls
    ''' through to an empty string, the same value as an empty list.
    ''' </summary>
    Public Shared Function Get_SoftwareOutputVarList(softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                                  aPlot As PLOT_SETTINGS) As String
        Select Case softwareID
            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                Return aPlot.OutputVarListSVFlux
            Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                Return aPlot.OutputVarListChemFlux
            Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                Return aPlot.OutputVarListSVHeat
            Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                Return aPlot.OutputVarListSVAirFlow
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                Return aPlot.OutputVarListSVSolid
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
                Return aPlot.OutputVarListSVSeismic
        End Select

        Return ""
    End Function


    ''' <summary>
    ''' Appends one variable name to the software's list, adding a comma only when the list already
    ''' has content. For example, "" plus "A" gives "A", then adding "B" gives "A,B". Software IDs
    ''' not listed leave the plot unchanged. No duplicate check is made.
    ''' </summary>
    Public Shared Sub Add_SoftwareOutputVarList(softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                             ByRef aPlot As PLOT_SETTINGS, strVar As String)
        Select Case softwareID
            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                If aPlot.OutputVarListSVFlux <> "" Then strVar = "," & strVar
                aPlot.OutputVarListSVFlux &= strVar

            Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                If aPlot.OutputVarListChemFlux <> "" Then strVar = "," & strVar
                aPlot.OutputVarListChemFlux &= strVar

            Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                If aPlot.OutputVarListSVHeat <> "" Then strVar = "," & strVar
                aPlot.OutputVarListSVHeat &= strVar
            Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                If aPlot.OutputVarListSVAirFlow <> "" Then strVar = "," & strVar
                aPlot.OutputVarListSVAirFlow &= strVar
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                If aPlot.OutputVarListSVSolid <> "" Then strVar = "," & strVar
                aPlot.OutputVarListSVSolid &= strVar
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
                If aPlot.OutputVarListSVSeismic <> "" Then strVar = "," & strVar
                aPlot.OutputVarListSVSeismic &= strVar
        End Select
    End Sub


    ''' <summary>
    ''' if nothing, remove all
    ''' </summary>
    Public Shared Sub Remove_SoftwareOutputVarList(softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                                   ByRef aPlot As PLOT_SETTINGS,
                                                   Optional strVar As String = "")

        ' newList starts empty, so an empty strVar writes "" to the list in the Select below.
        Dim newList As String = ""

        ' Only the first entry equal to strVar is handled, because the loop exits on the first
        ' match. Matching is exact and case-sensitive on the split parts.
        If Not strVar = "" Then
            Dim varList As String = Get_SoftwareOutputVarList(softwareID, aPlot)
            Dim vars() As String = varList.Split(",")
            For i As Integer = 0 To vars.Length - 1
                If vars(i) = strVar Then
                    If vars.Length = 1 Then 'remove all
                        newList = ""
                    Else
                        If i = 0 Then
                            ' First entry: the name and the comma after it are cut. For "a,bb,c",
                            ' removing "a" takes Remove(0, 2) and leaves "bb,c".
                            newList = varList.Remove(0, strVar.Length + 1)
                        ElseIf i = vars.Length - 1 Then
                            ' Last entry: the preceding comma and the name are cut from the end.
                            ' For "a,bb,c", removing "c" takes Remove(6 - 1 - 1, 2) and leaves
                            ' "a,bb".
                            newList = varList.Remove(varList.Length - strVar.Length - 1,
                                                     strVar.Length + 1)
                        Else
                            ' Middle entry: the name with both commas becomes one comma, so
                            ' "a,bb,c" without "bb" gives "a,c".
                            newList = varList.Replace("," & strVar & ",", ",")
                        End If
                    End If
                    Exit For
                End If
            Next
        End If

        ' The computed list replaces the software's stored list; other software lists on the plot
        ' are untouched.
        Select Case softwareID
            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                aPlot.OutputVarListSVFlux = newList
            Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                aPlot.OutputVarListChemFlux = newList
            Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                aPlot.OutputVarListSVHeat = newList
            Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                aPlot.OutputVarListSVAirFlow = newList
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                aPlot.OutputVarListSVSolid = newList
            Case GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
                aPlot.OutputVarListSVSeismic = newList
        End Select
    End Sub

#End Region


#Region " List of Variable names for the Variable Legend"

    ''' <summary>
    ''' Returns the first plot of type VariableLegend. When none exists, this calls AddVarLegendPlot
    ''' directly, so unlike Add_PlotVarLegend it makes no FlexPDE check. It then returns whatever
    ''' entry is last in PlotSettingList.
    ''' </summary>
    Public Shared Function Get_PlotVarLegend(svDataSource As SYMENIAFrontEndModelSource) As PLOT_SETTINGS

        Dim aPlot As PLOT_SETTINGS = Nothing
        For index As Integer = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
            aPlot = svDataSource.OutputSettings.PlotSettingList.Item(index)
            If aPlot.PlotType = PLOT_TYPES.VariableLegend Then
                'it does exist
                Return aPlot
            End If
        Next

        'does not exist
        AddVarLegendPlot(svDataSource)
        Return svDataSource.OutputSettings.PlotSettingList.Item(svDataSource.OutputSettings.PlotSettingList.Count - 1)

    End Function

    Public Shared Function Add_PlotVarLegend(ByRef svDataSource As SYMENIAFrontEndModelSource) As Boolean

        ' Only FlexPDE models get a variable legend. The result is True only when a legend was
        ' actually added, which is how AutoAdd_DefaultPlots decides to raise blnPlotsAdded.
        If svDataSource.CurrentSolver <> GlobalSettings.SOLVER.FlexPDE Then Return False

        ' The scan stops at the first legend found, so this method never adds a second legend.
        For index As Integer = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
            Dim aPlot As PLOT_SETTINGS = svDataSource.OutputSettings.PlotSettingList.Item(index)
            If aPlot.PlotType = PLOT_TYPES.VariableLegend Then
                'it does exist
                Return False
            End If
        Next

        'does not exist
        AddVarLegendPlot(svDataSource)

        Return True

    End Function

#End Region


#Region " On Mesh Plot "

    ''' <summary>
    ''' Finds the first Problem_Properties plot, or asks Add_PlotModelProperties to create one.
    ''' </summary>
    Public Shared Function Get_PlotModelProperties(svDataSource As SYMENIAFrontEndModelSource) As PLOT_SETTINGS

        Dim aPlot As PLOT_SETTINGS = Nothing
        For index As Integer = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
            aPlot = svDataSource.OutputSettings.PlotSettingList.Item(index)
            If aPlot.PlotType = PLOT_TYPES.Problem_Properties Then
                'it does exist
                Return aPlot
            End If
        Next

        'does not exist
        Add_PlotModelProperties(svDataSource)
        ' This returns the last list entry after the add call. Add_PlotModelProperties adds
        ' nothing when the current solver is not FlexPDE.
        Return svDataSource.OutputSettings.PlotSettingList.Item(svDataSource.OutputSettings.PlotSettingList.Count - 1)

    End Function

    ''' <summary>
    ''' Adds the model-properties plot at most once, and only for FlexPDE. An existing
    ''' Problem_Properties plot ends the sub without adding anything.
    ''' </summary>
    Public Shared Sub Add_PlotModelProperties(svDataSource As SYMENIAFrontEndModelSource)

        If svDataSource.CurrentSolver <> GlobalSettings.SOLVER.FlexPDE Then Exit Sub

        For index As Integer = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
            Dim aPlot As PLOT_SETTINGS = svDataSource.OutputSettings.PlotSettingList.Item(index)
            If aPlot.PlotType = PLOT_TYPES.Problem_Properties Then Exit Sub
        Next

        AddModelPlot(svDataSource)

    End Sub

#End Region


#Region " strTitle "
    ''' <summary>
    ''' Returns tmpName or tmpName followed by a counter, so that no Output_File plot has the same
    ''' title. Comparison is trimmed and case-insensitive, and plots with empty titles are ignored.
    ''' If "Output" and "Output1" exist, the first pass moves to "Output1" and the second to
    ''' "Output2". The third pass finds no match and ends the loop.
    ''' </summary>
    Public Function Get_NewOutputFileName(tmpName As String) As String

        Get_NewOutputFileName = tmpName

        'find the higher output file name
        Dim iPrefix As Integer
        Dim blnUnique, blnExist As Boolean
        Dim tmpPlot As PLOT_SETTINGS = Nothing
        ' With no plot list the name is returned unchanged.
        If Not IsNothing(PlotSettingList) Then
            ' Each match restarts the whole scan, because a suffixed name may equal a title
            ' earlier in the list. The suffix is always added to the original tmpName, never to
            ' the last candidate.
            Do While Not blnUnique
                blnExist = False
                For index As Integer = 0 To PlotSettingList.Count - 1
                    tmpPlot = CType(PlotSettingList(index), PLOT_SETTINGS)
                    If tmpPlot.PlotType = PLOT_TYPES.Output_File AndAlso
                                Not tmpPlot.Title = "" Then
                        If Get_NewOutputFileName.Trim.ToLower = tmpPlot.Title.Trim.ToLower Then
                            iPrefix += 1
                            Get_NewOutputFileName = tmpName & CStr(iPrefix)
                            blnExist = True
                            Exit For
                        End If
                    End If
                Next
                If Not blnExist Then blnUnique = True
            Loop
        End If

        Return Get_NewOutputFileName

    End Function


    ''' <summary>
    ''' Same counter scheme as Get_NewOutputFileName, but checked against every plot that is not an
    ''' Output_File. Plot titles and output file names therefore form separate namespaces and may
    ''' repeat each other.
    ''' </summary>
    Public Function Get_NewPlotTitle(tmpName As String) As String

        Get_NewPlotTitle = tmpName

        'find the higher output file name
        Dim iPrefix As Integer
        Dim blnUnique, blnExist As Boolean
        Dim tmpPlot As PLOT_SETTINGS = Nothing
        If Not IsNothing(PlotSettingList) Then
            Do While Not blnUnique
                blnExist = False
                For index As Integer = 0 To PlotSettingList.Count - 1
                    tmpPlot = CType(PlotSettingList(index), PLOT_SETTINGS)
                    If Not tmpPlot.PlotType = PLOT_TYPES.Output_File AndAlso
                        Not tmpPlot.Title = "" Then
                        If Get_NewPlotTitle.Trim.ToLower = tmpPlot.Title.Trim.ToLower Then
                            iPrefix += 1
                            Get_NewPlotTitle = tmpName & CStr(iPrefix)
                            blnExist = True
                            Exit For
                        End If
                    End If
                Next
                If Not blnExist Then blnUnique = True
            Loop
        End If

        Return Get_NewPlotTitle

    End Function


    ''' <summary>
    ''' Case-insensitive test, without trimming, for an Output_File plot with this title. Passing
    ''' the PlotIndex of the plot being edited skips that plot, so keeping its own title is not
    ''' reported as a clash; -1 checks all plots.
    ''' </summary>
    Public Function Check_OutputFileNameExists(strTitle As String, Optional currentPlotIndex As Integer = -1) As Boolean

        Dim tmpPlot As PLOT_SETTINGS = Nothing
        For index As Integer = 0 To Me.PlotSettingList.Count - 1
            tmpPlot = CType(PlotSettingList(index), PLOT_SETTINGS)
            If tmpPlot.PlotType = PLOT_TYPES.Output_File Then
                If currentPlotIndex = -1 OrElse tmpPlot.PlotIndex <> currentPlotIndex Then
                    If Not IsNothing(tmpPlot.Title) AndAlso Not tmpPlot.Title = "" Then
                        If tmpPlot.Title.ToLower = strTitle.ToLower Then
                            Return True
                        End If
                    End If
                End If
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Return TRUE if found
    ''' </summary>
    Public Function Check_PlotTitleExists(strTitle As String, Optional currentPlotIndex As Integer = -1) As Boolean

        ' Mirrors Check_OutputFileNameExists but looks only at plots that are not Output_File,
        ' with the same exclusion by PlotIndex.
        Dim tmpPlot As PLOT_SETTINGS = Nothing
        For index As Integer = 0 To Me.PlotSettingList.Count - 1
            tmpPlot = CType(PlotSettingList(index), PLOT_SETTINGS)
            If Not tmpPlot.PlotType = PLOT_TYPES.Output_File Then
                If currentPlotIndex = -1 OrElse tmpPlot.PlotIndex <> currentPlotIndex Then
                    If Not IsNothing(tmpPlot.Title) AndAlso Not tmpPlot.Title = "" Then
                        If tmpPlot.Title.ToLower = strTitle.ToLower Then
                            Return True
                        End If
                    End If
                End If
            End If
        Next

        Return False

    End Function

#End Region


#Region " VariableListChangeable "

    ''' <summary>
    ''' Four type indices have a fixed variable list and give False; every other index gives True.
    ''' </summary>
    Public Shared Function IsVarListChangeable_ForTypeIndex(theTypeIndex As PLOT_INDEX) As Boolean

        If theTypeIndex = PLOT_INDEX.PRIMARY_IC OrElse
                theTypeIndex = PLOT_INDEX.SVHEAT_VWC OrElse
                theTypeIndex = PLOT_INDEX.SVFLUX_HEADFILE OrElse
                theTypeIndex = PLOT_INDEX.GRADIENT_FILE Then

            Return False
        Else
            Return True
        End If

    End Function

#End Region

    ''' <summary>
    ''' Only returns Flux Sections.  i.e. Not Net Percolation
    ''' </summary>
    Public Function GetFluxSectionList() As List(Of OneFluxSection)

        ' Entries are cast to OneFluxSection by For Each, and only Flux types are kept. A missing
        ' FluxSectionList gives an empty list, not Nothing.
        Dim outList As New List(Of OneFluxSection)

        If FluxSectionList IsNot Nothing Then
            For Each aFluxSection As OneFluxSection In FluxSectionList
                If aFluxSection.FluxType = OneFluxSection.FluxSectionType.Flux Then
                    outList.Add(aFluxSection)
                End If
            Next
        End If

        Return outList

    End Function

    ''' <summary>
    ''' Counterpart of GetFluxSectionList that keeps only NetPercolation entries, again returning an
    ''' empty list when there are none.
    ''' </summary>
    Public Function GetPercolations() As List(Of OneFluxSection)

        Dim outList As New List(Of OneFluxSection)
        If FluxSectionList Is Nothing Then Return outList
        For Each aFluxSection As OneFluxSection In FluxSectionList
            If aFluxSection.FluxType = OneFluxSection.FluxSectionType.NetPercolation Then
                outList.Add(aFluxSection)
            End If
        Next

        Return outList

    End Function

    ''' <summary>
    ''' Returns the first net percolation section, or creates one when addIfMissing is True. Nothing
    ''' is returned, and nothing is created, unless the list exists and the model is 3D, has SVFlux
    ''' and has something to draw.
    ''' </summary>
    Public Function GetOneNetPercolation(svDataSource As SYMENIAFrontEndModelSource,
                                         addIfMissing As Boolean) As OneFluxSection

        If FluxSectionList Is Nothing Then Return Nothing
        If svDataSource.SystemType <> SYSTEM_TYPE.THREE_DIMMENSION Then Return Nothing
        If Not svDataSource.HasSVFlux Then Return Nothing
        If Not svDataSource.HasSomethingToDraw Then Return Nothing

        Dim found As OneFluxSection = Nothing
        For i As Integer = 0 To FluxSectionList.Count - 1
            found = DirectCast(FluxSectionList(i), OneFluxSection)
            If found.FluxType = OneFluxSection.FluxSectionType.NetPercolation Then
                Return found
            End If
        Next

        If addIfMissing Then
            ' The section's FluxType and default values are set before AddOneFluxSectionPlots
            ' reads them. That call picks the variable set by FluxType and links each plot to the
            ' section by FluxSectionID.
            found = New OneFluxSection(svDataSource)
            found.FluxType = OneFluxSection.FluxSectionType.NetPercolation
            found.Reset_NetPercolation(svDataSource)
            AddOneFluxSectionPlots(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, found)
            ' The section is added to FluxSectionList only after its plots are in PlotSettingList.
            FluxSectionList.Add(found)
            Return found
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Adds one history plot per plot variable of the section (net percolation 19/20 or normal
    ''' flow 9/10; the cumulative one only for transient problems), tied to the section by its ID.
    ''' </summary>
    Public Sub AddOneFluxSectionPlots(softwareID As GlobalSettings.SYMENIA_SOFTWARE, svDataSource As SYMENIAFrontEndModelSource, aFluxSection As OneFluxSection)
        ' Creates the plot list if needed, so callers may pass settings that have none yet.
        If PlotSettingList Is Nothing Then PlotSettingList = New ArrayList()
        Dim plotVariables As ArrayList
        If aFluxSection.FluxType = OneFluxSection.FluxSectionType.NetPercolation Then
            plotVariables = GetNetPercolationPlotVariable(svDataSource.TransientProblem)
        Else
            plotVariables = GetFluxSectionPlotVariable(svDataSource.TransientProblem)
        End If
        For Each aVar As FLUX_SECTION_VARIABLE In plotVariables
            Dim aPlot As New PLOT_SETTINGS()
            ' Each plot takes a fresh index from the data source, so two plots for the same
            ' section never share a PlotIndex.
            aPlot.PlotIndex = svDataSource.GetUniqueIndexID()
            aPlot.PlotSoftwareID = softwareID
            aPlot.PlotType = PLOT_TYPES.Flux_Section
            aPlot.TypeIndex = PLOT_INDEX.HISTORY
            ' This is the only link from the plot back to its flux section; changing FluxSectionID
            ' later breaks it.
            aPlot.DataSetIndex = aFluxSection.FluxSectionID
            aPlot.Variable = aVar.VariableIndex.ToString()
            ' Get_NewPlotTitle also sees plots added earlier in this loop, so two variables with
            ' the same Description get different titles.
            aPlot.Title = Get_NewPlotTitle(aVar.Description)
            aPlot.IsDefault = True
            PlotSettingList.Add(aPlot)
        Next
    End Sub

    ''' <summary>
    ''' Counts afresh the model's plots that carry observed values for verification, by kind, into
    ''' the project database entry. Plots without observed values are not counted.
    ''' </summary>
    Public Shared Sub GetVerificationResultsStatistics(objSYMENIAModel As Model.LanroRenModel, oneModel As SYMENIAProjectAndModel.OneModel)
        ' Every counter is cleared first, so a model with no settings or no plot list reports
        ' zeros rather than old values.
        Dim settings As SYMENIAOutputSettings = objSYMENIAModel.svFEModelDataSource.OutputSettings
        oneModel.ResetVerificationResultsStatistics()
        oneModel.NumVerificationGraphs = 0
        oneModel.NumVerResults_ExternalData = 0
        If settings Is Nothing OrElse settings.PlotSettingList Is Nothing Then Return
        For Each aPlot As PLOT_SETTINGS In settings.PlotSettingList
            ' Only plots with at least one observed value are counted, both in the total and in
            ' exactly one category.
            If aPlot.ObservedValueList Is Nothing OrElse aPlot.ObservedValueList.Count = 0 Then Continue For
            oneModel.NumVerificationGraphs += 1
            Select Case aPlot.PlotType
                Case PLOT_TYPES.Flux_Section : oneModel.NumVerResults_Flux += 1
                Case PLOT_TYPES.Boundary_Flux : oneModel.NumVerResults_BoundaryFlux += 1
                Case PLOT_TYPES.Flux_Surface : oneModel.NumVerResults_SurfaceFlux += 1
                Case PLOT_TYPES.Well : oneModel.NumVerResults_Well += 1
                Case PLOT_TYPES.Tunnel : oneModel.NumVerResults_Tunnel += 1
                Case PLOT_TYPES.Piezometer : oneModel.NumVerResults_PZHistory += 1
                Case PLOT_TYPES.Review_Boundary : oneModel.NumVerResults_Review += 1
                Case PLOT_TYPES.NaturalBC_Data, PLOT_TYPES.Evaporation, PLOT_TYPES.Global_Evaporation : oneModel.NumVerResults_ClimateHistory += 1
                Case PLOT_TYPES.AtPoint, PLOT_TYPES.AtBoundary, PLOT_TYPES.AtGroundSurface
                    ' Point-type plots count as history when their TypeIndex is HISTORY, and as
                    ' range results otherwise.
                    If aPlot.TypeIndex = PLOT_INDEX.HISTORY Then oneModel.NumVerResults_PointHistory += 1 Else oneModel.NumVerResults_Range += 1
                ' Any plot type not listed above is counted as external data.
                Case Else : oneModel.NumVerResults_ExternalData += 1
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Counts NetPercolation entries in FluxSectionList, giving 0 when the list is missing.
    ''' </summary>
    Public Function GetNetPercolationnCount() As Integer

        Dim outCount As Integer = 0

        If Me.FluxSectionList IsNot Nothing Then
            For i As Integer = 0 To FluxSectionList.Count - 1
                If DirectCast(FluxSectionList(i), OneFluxSection).FluxType = OneFluxSection.FluxSectionType.NetPercolation Then
                    outCount += 1
                End If
            Next
        End If

        Return outCount

    End Function

    ''' <summary>
    ''' Gives the FluxSectionList position of the first NetPercolation entry, or -1 when there is
    ''' none or the list is missing.
    ''' </summary>
    Public Function GetNetPercolationIndex() As Integer

        If Me.FluxSectionList IsNot Nothing Then
            For i As Integer = 0 To FluxSectionList.Count - 1
                If DirectCast(FluxSectionList(i), OneFluxSection).FluxType = OneFluxSection.FluxSectionType.NetPercolation Then
                    Return i
                End If
            Next
        End If

        Return -1

    End Function

End Class

End Namespace
