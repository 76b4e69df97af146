' Builds axis labels, column formats and file extensions for elevation plots, and looks up or
' removes entries in the plot-setting and flux-section lists that a data source's OutputSettings
' holds. Plot lookups key on DataSetIndex, PlotType, RegionID or PlotIndex, and flux-variable
' lookups key on VariableIndex. Every lookup is a linear scan that stops at the first match.
' Delete_PlotsBNIndex first collects the PlotIndex values to remove and then calls DeleteOnePlot
' for each, so the list is not changed while it is being scanned. IsFluxVariableValidForModel
' combines the solver, transient and system-type checks into one answer for a variable.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAControlEditor

Namespace SVSFEModels
Partial Public Class SYMENIAOutputSettings

    ''' <summary>
    ''' The XML element names are part of the saved file format. Every entry must be a
    ''' OneFluxSection, or XmlSerializer fails when it writes the list.
    ''' </summary>
    ' <Xml.Serialization.XmlArray("Flux_Section_List"), Xml.Serialization.XmlArrayItem("One_Flux_Section", GetType(OneFluxSection))>
    ' Public FluxSectionList As System.Collections.ArrayList
    ''' <summary>
    ''' Entries must be PLOT_SETTINGS, the only item type the serializer is told about.
    ''' </summary>
    ' <Xml.Serialization.XmlArray("Plot_Setting_List"), Xml.Serialization.XmlArrayItem("Plot_Settings", GetType(GeneralDEF.PLOT_SETTINGS))>
    ' Public PlotSettingList As System.Collections.ArrayList

    Public Function Get_ElevPlot_GraphLabel(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel, ByVal aPlot As GeneralDEF.PLOT_SETTINGS, ByRef plotOrientation As Integer) As String

        ' Returns the label for the plot's distance axis and sets plotOrientation through ByRef: 1
        ' by default, 0 when the section runs mainly along X. Missing endpoint coordinates count
        ' as 0 in the point list. The X-sorted and Y-sorted copies let the label start from the
        ' smaller coordinate along the dominant direction.
        Dim ptList(1) As SVCommon.Geometry.SIMPLE_3D_POINT_D
        ptList(0) = New SYMENIA.CalroTec.Geometry.SIMPLE_3D_POINT_D(aPlot.X1.GetValueOrDefault(), aPlot.Y1.GetValueOrDefault(), aPlot.Z1.GetValueOrDefault())
        ptList(1) = New SYMENIA.CalroTec.Geometry.SIMPLE_3D_POINT_D(aPlot.X2.GetValueOrDefault(), aPlot.Y2.GetValueOrDefault(), aPlot.Z2.GetValueOrDefault())
        Dim ptListX As New List(Of SYMENIA.CalroTec.Geometry.SIMPLE_3D_POINT_D)(ptList)
        Dim ptListY As New List(Of SYMENIA.CalroTec.Geometry.SIMPLE_3D_POINT_D)(ptList)
        ' Each list has only two points, so after sorting index 0 holds the endpoint with the
        ' lower X (or Y) value.
        ptListX.Sort(AddressOf CompareX)
        ptListY.Sort(AddressOf CompareY)

        ' Orientation 1 covers the cases that don't reset it: a 3D line of constant X, a mainly
        ' vertical line, and the 1D vertical system.
        plotOrientation = 1
        Select Case objSYMENIAModel.svFEModelDataSource.SystemType
            Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                ' Values closer than 0.0001 count as equal. Lines with constant Y or constant X
                ' keep the user's endpoint order in the label.
                If Math.Abs(aPlot.Y1.Value - aPlot.Y2.Value) < 0.0001 Then
                    plotOrientation = 0
                    Get_ElevPlot_GraphLabel = "Distance from (" & aPlot.X1 & "," & aPlot.Y1 & "," & aPlot.Z1 & ") to (" & aPlot.X2 & "," & aPlot.Y2 & "," & aPlot.Z2 & ")"
                ElseIf Math.Abs(aPlot.X1.Value - aPlot.X2.Value) < 0.0001 Then
                    Get_ElevPlot_GraphLabel = "Distance from (" & aPlot.X1 & "," & aPlot.Y1 & "," & aPlot.Z1 & ") to (" & aPlot.X2 & "," & aPlot.Y2 & "," & aPlot.Z2 & ")"
                ElseIf Math.Abs(ptList(0).Y - ptList(1).Y) > Math.Abs(ptList(0).X - ptList(1).X) Then
                    Get_ElevPlot_GraphLabel = "Distance from (" & ptListY(0).X & "," & ptListY(0).Y & "," & ptListY(0).Z & ") to (" & ptListY(1).X & "," & ptListY(1).Y & "," & ptListY(1).Z & ")"
                Else
                    plotOrientation = 0
                    Get_ElevPlot_GraphLabel = "Distance from (" & ptListX(0).X & "," & ptListX(0).Y & "," & ptListX(0).Z & ") to (" & ptListX(1).X & "," & ptListX(1).Y & "," & ptListX(1).Z & ")"
                End If
            Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                ' The 1D vertical label depends on HasLargeStrain; orientation stays 1.
                If objSYMENIAModel.svFEModelDataSource.HasLargeStrain() = True Then
                    Get_ElevPlot_GraphLabel = "Ym"
                Else
                    Get_ElevPlot_GraphLabel = "Y"
                End If
            Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                plotOrientation = 0
                Get_ElevPlot_GraphLabel = "X"
            ' Every remaining system type gets a label with two coordinates and no Z.
            Case Else
                ' A vertical line (X equal, Y differing) is always labelled from the lower Y
                ' upward. It keeps orientation 1.
                If Math.Abs(aPlot.Y1.Value - aPlot.Y2.Value) > 0.0001 AndAlso Math.Abs(aPlot.X1.Value - aPlot.X2.Value) < 0.0001 Then
                    If aPlot.Y1.Value <= aPlot.Y2.Value Then
                        Get_ElevPlot_GraphLabel = "Distance from (" & aPlot.X1 & "," & aPlot.Y1 & ") to (" & aPlot.X2 & "," & aPlot.Y2 & ")"
                    Else
                        Get_ElevPlot_GraphLabel = "Distance from (" & aPlot.X2 & "," & aPlot.Y2 & ") to (" & aPlot.X1 & "," & aPlot.Y1 & ")"
                    End If
                ElseIf Math.Abs(aPlot.X1.Value - aPlot.X2.Value) > 0.0001 AndAlso Math.Abs(aPlot.Y1.Value - aPlot.Y2.Value) < 0.0001 Then
                    plotOrientation = 0
                    Get_ElevPlot_GraphLabel = "Distance from (" & aPlot.X1 & "," & aPlot.Y1 & ") to (" & aPlot.X2 & "," & aPlot.Y2 & ")"
                ElseIf Math.Abs(ptList(0).Y - ptList(1).Y) > Math.Abs(ptList(0).X - ptList(1).X) Then
                    Get_ElevPlot_GraphLabel = "Distance from (" & ptListY(0).X & "," & ptListY(0).Y & ") to (" & ptListY(1).X & "," & ptListY(1).Y & ")"
                Else
                    plotOrientation = 0
                    Get_ElevPlot_GraphLabel = "Distance from (" & ptListX(0).X & "," & ptListX(0).Y & ") to (" & ptListX(1).X & "," & ptListX(1).Y & ")"
                End If
        End Select
    End Function
    ''' <summary>
    ''' Comparison delegate for List.Sort; orders points ascending by X.
    ''' </summary>
    Private Function CompareX(a As SVCommon.Geometry.SIMPLE_3D_POINT_D, b As SVCommon.Geometry.SIMPLE_3D_POINT_D) As Integer
        Return a.X.CompareTo(b.X)
    End Function
    ''' <summary>
    ''' Comparison delegate for List.Sort; orders points ascending by Y.
    ''' </summary>
    Private Function CompareY(a As SVCommon.Geometry.SIMPLE_3D_POINT_D, b As SVCommon.Geometry.SIMPLE_3D_POINT_D) As Integer
        Return a.Y.CompareTo(b.Y)
    End Function
    ''' <summary>
    ''' Gives the column layout for elevation plot output: the "#1" field followed by one coordinate
    ''' field per model dimension. An unrecognised system type gives an empty string.
    ''' </summary>
    Public Function Get_ElevPlot_FileFormat(svDataSource As SYMENIAFrontEndModelSource) As String
        Select Case svDataSource.SystemType
            Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H, GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                Get_ElevPlot_FileFormat = "#1, #x"
            Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION, GeneralDEF.SYSTEM_TYPE.AXISMMETRIC, GeneralDEF.SYSTEM_TYPE.PLAN_2D
                Get_ElevPlot_FileFormat = "#1, #x, #y"
            Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                Get_ElevPlot_FileFormat = "#1, #x, #y, #z"
            Case Else
                Get_ElevPlot_FileFormat = ""
        End Select
    End Function

    ''' <summary>
    ''' Maps a plot type to the extension of its output file. ACUMESH_FILE gives ".dat" and
    ''' TABLE_FILE gives ".tbl". The gradient, transfer, initial-condition, VWC and head-file types
    ''' all share ".trn", and any other type gets ".ext".
    ''' </summary>
    Public Shared Function GetOutputFileExtension(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal theTypeIndex As GeneralDEF.PLOT_INDEX) As String

        Select Case theTypeIndex
            Case GeneralDEF.PLOT_INDEX.ACUMESH_FILE
                GetOutputFileExtension = ".dat"
            Case GeneralDEF.PLOT_INDEX.TABLE_FILE
                GetOutputFileExtension = ".tbl"
            Case GeneralDEF.PLOT_INDEX.GRADIENT_FILE,
                    GeneralDEF.PLOT_INDEX.TRANSFER_FILE,
                    GeneralDEF.PLOT_INDEX.PRIMARY_IC,
                    GeneralDEF.PLOT_INDEX.SVHEAT_VWC,
                    GeneralDEF.PLOT_INDEX.SVFLUX_HEADFILE
                GetOutputFileExtension = ".trn"
            Case Else
                GetOutputFileExtension = ".ext"
        End Select

    End Function
    ''' <summary>
    ''' Returns the list position of the first flux section with the given ID, or -1 when no section
    ''' has that ID. Each entry is cast to OneFluxSection.
    ''' </summary>
    Public Function GetFluxSectionIndex(ByVal intFluxSectionID As Integer) As Integer
        For i = 0 To FluxSectionList.Count - 1
            If CType(FluxSectionList.Item(i), OneFluxSection).FluxSectionID = intFluxSectionID Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Removes only the first plot whose PlotIndex matches and returns True. It returns at once
    ''' after RemoveAt, so the index shift does not affect the loop. If nothing matches, the
    ''' function ends without an explicit return and yields the Boolean default, False.
    ''' </summary>
    Public Shared Function DeleteOnePlot(ByVal plotList As System.Collections.ArrayList, ByVal plotIndex As Integer) As Boolean

        For i = 0 To plotList.Count - 1
            If CType(plotList.Item(i), GeneralDEF.PLOT_SETTINGS).PlotIndex = plotIndex Then
                plotList.RemoveAt(i)
                Return True
            End If
        Next

    End Function
    ''' <summary>
    ''' Removes every plot tied to the region. An absent OutputSettings or plot list is treated as
    ''' having nothing to remove.
    ''' </summary>
    Public Shared Sub DeleteRegionBasedPlots(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal regionID As Integer)
        If svDataSource.OutputSettings Is Nothing Then Exit Sub
        If svDataSource.OutputSettings.PlotSettingList Is Nothing Then Exit Sub
        ' The loop runs backwards so that RemoveAt shifts only entries that have already been
        ' checked. A forward loop would skip the entry after each removal and could run past the
        ' shrunken end.
        For i = svDataSource.OutputSettings.PlotSettingList.Count - 1 To 0 Step -1
            If CType(svDataSource.OutputSettings.PlotSettingList.Item(i), GeneralDEF.PLOT_SETTINGS).RegionID = regionID Then
                svDataSource.OutputSettings.PlotSettingList.RemoveAt(i)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Removes plots for one data-set index. A PlotType of NONE matches every plot type.
    ''' Data-summary plots, both cumulative and instantaneous, are always kept. OutputSettings and
    ''' its plot list must exist, because this method does not test for Nothing.
    ''' </summary>
    Public Shared Sub Delete_PlotsBNIndex(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal intBNIndex As Integer, Optional ByVal PlotType As GeneralDEF.PLOT_TYPES = GeneralDEF.PLOT_TYPES.NONE)

        Dim plotList As New System.Collections.ArrayList
        Dim aPlot As GeneralDEF.PLOT_SETTINGS
        Dim i As Integer
        Dim j As Integer
        Dim countPlot As Integer = 0
        For i = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
            aPlot = svDataSource.OutputSettings.PlotSettingList(i)
            ' First pass only collects PlotIndex values, leaving the list untouched while it is
            ' indexed forward.
            If aPlot.DataSetIndex = intBNIndex Then
                If PlotType = GeneralDEF.PLOT_TYPES.NONE OrElse PlotType = aPlot.PlotType Then
                    If aPlot.TypeIndex <> GeneralDEF.PLOT_INDEX.DATASUMMARY_CUMULATIVE AndAlso aPlot.TypeIndex <> GeneralDEF.PLOT_INDEX.DATASUMMARY_INSTANTANEOUS Then
                        plotList.Add(aPlot.PlotIndex)
                        countPlot += 1
                    End If
                End If
            End If
        Next
        ' Second pass removes plots by PlotIndex. countPlot equals plotList.Count. If two plots
        ' share a PlotIndex, the value is collected twice, and each call removes one of them.
        For j = 0 To countPlot - 1
            DeleteOnePlot(svDataSource.OutputSettings.PlotSettingList, CType(plotList(j), Integer))
        Next

    End Sub

#Region "Check Plot Setting"

    ''' <summary>
    ''' True when some plot for this data set and plot type is not switched off (its solver option
    ''' is not PLOTOFF). The plot must belong to the given software or have no software assigned
    ''' (NULL).
    ''' </summary>
    Public Shared Function Check_BoundaryPlotPresent(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal plotList As System.Collections.ArrayList, ByVal PlotType As GeneralDEF.PLOT_TYPES, ByVal intBNIndex As Integer) As Boolean
        Dim aPlot As GeneralDEF.PLOT_SETTINGS
        For i = 0 To plotList.Count - 1
            aPlot = CType(plotList(i), GeneralDEF.PLOT_SETTINGS)
            If aPlot.PlotSoftwareID = softwareID OrElse aPlot.PlotSoftwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL Then
                If aPlot.DataSetIndex = intBNIndex AndAlso aPlot.PlotType = PlotType AndAlso aPlot.PlotSolverOption() <> GeneralDEF.PLOT_SETTINGS.PLOT_SOLVER_OPTIONS.PLOTOFF Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' True when a plot for this software (or with no software), data set and plot type sits on the
    ''' given layer and region. Unlike Check_BoundaryPlotPresent, this method does not test the
    ''' plot's solver option.
    ''' </summary>
    Public Shared Function Get_BoundaryPlotOnLayerAndRegion(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal PlotType As GeneralDEF.PLOT_TYPES, ByVal intBNIndex As Integer, ByVal intLayer As Integer, ByVal intRegionID As Integer) As Boolean
        Dim aPlot As GeneralDEF.PLOT_SETTINGS
        For i = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
            aPlot = CType(svDataSource.OutputSettings.PlotSettingList(i), GeneralDEF.PLOT_SETTINGS)
            If aPlot.PlotSoftwareID = softwareID OrElse aPlot.PlotSoftwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL Then
                If aPlot.DataSetIndex = intBNIndex AndAlso aPlot.PlotType = PlotType Then
                    ' A RegionID of -1 means the region is unknown. It is resolved from the
                    ' boundary name of the data set before the comparison. If no name is found,
                    ' RegionID stays -1 and matches only when intRegionID is -1.
                    If aPlot.RegionID = -1 Then
                        Dim bnName As String = GeneralCode.Get_BN(svDataSource, aPlot.DataSetIndex, Nothing)
                        If bnName <> "" Then
                            aPlot.RegionID = GeneralCode.Get_RegionFromBN(svDataSource, bnName, Nothing).RegionID
                        End If
                    End If
                    If aPlot.OnLayer = intLayer AndAlso aPlot.RegionID = intRegionID Then
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function
#End Region

#Region "Flux_Section_Variables"
    ''' <summary>
    ''' Finds the first variable with the given index and returns its display text through the
    ''' single-variable overload. Returns an empty string if no variable has that index.
    ''' </summary>
    Public Shared Function Get_FluxVariableDescription(ByVal varList As System.Collections.ArrayList, ByVal varIndex As Integer, ByVal blnWellTunnel As Boolean) As String
        For i = 0 To varList.Count - 1
            If CType(varList(i), FLUX_SECTION_VARIABLE).VariableIndex = varIndex Then
                Return Get_FluxVariableDescription(CType(varList(i), FLUX_SECTION_VARIABLE), blnWellTunnel)
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' For wells and tunnels every "Normal " in the description is removed, so "Normal Water Flux"
    ''' becomes "Water Flux". The match is case-sensitive.
    ''' </summary>
    Public Shared Function Get_FluxVariableDescription(ByVal aVar As FLUX_SECTION_VARIABLE, ByVal blnWellTunnel As Boolean) As String
        If blnWellTunnel Then
            Get_FluxVariableDescription = aVar.Description.Replace("Normal ", "")
        Else
            Get_FluxVariableDescription = aVar.Description
        End If
    End Function
    ''' <summary>
    ''' Returns the variable's ForOneSegment flag. An index that is not in the list gives True, not
    ''' False.
    ''' </summary>
    Public Shared Function Get_FluxVariableForOneSegment(ByVal varList As System.Collections.ArrayList, ByVal varIndex As Integer) As Boolean
        For i = 0 To varList.Count - 1
            If CType(varList(i), FLUX_SECTION_VARIABLE).VariableIndex = varIndex Then Return CType(varList(i), FLUX_SECTION_VARIABLE).ForOneSegment
        Next
        Return True
    End Function
    ''' <summary>
    ''' The variable arrives as text. Only text that passes the number check goes on to the lookup,
    ''' where it is converted implicitly to the Integer index. True only when the variable's unit
    ''' type is "Volume". Non-numeric text or an unknown index gives False.
    ''' </summary>
    Public Shared Function IsAccumulativeFluxVariable(svDataSource As SYMENIAFrontEndModelSource, variable As String) As Boolean
        If SYMENIAUtilities.Validator.ValidateNumber(variable) = True Then
            Return (Get_FluxVariableUnitType(svDataSource.OutputSettings.FluxSectionVariableList, variable) = "Volume")
        End If

        Return False
    End Function
    ''' <summary>
    ''' Same numeric check and lookup as IsAccumulativeFluxVariable, but the unit type must be
    ''' "Flux".
    ''' </summary>
    Public Shared Function IsFluxVariable(svDataSource As SYMENIAFrontEndModelSource, variable As String) As Boolean
        If SYMENIAUtilities.Validator.ValidateNumber(variable) = True Then
            Return (Get_FluxVariableUnitType(svDataSource.OutputSettings.FluxSectionVariableList, variable) = "Flux")
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns the unit-type text of the first variable with this index, or an empty string when
    ''' none matches. The two callers above compare that text with "Volume" and "Flux".
    ''' </summary>
    Public Shared Function Get_FluxVariableUnitType(ByVal varList As System.Collections.ArrayList, ByVal varIndex As Integer) As String
        For i = 0 To varList.Count - 1
            If CType(varList.Item(i), FLUX_SECTION_VARIABLE).VariableIndex = varIndex Then
                Return CType(varList.Item(i), FLUX_SECTION_VARIABLE).UnitType
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Looks the variable up by index and applies the system check. An index not in the list gives
    ''' False through the Nothing test.
    ''' </summary>
    Public Shared Function CheckFluxSectionVariableSystem(ByVal varList As System.Collections.ArrayList, ByVal varIndex As Integer, ByVal SystemType As GeneralDEF.SYSTEM_TYPE) As Boolean
        Return CheckFluxSectionVariableSystem(GetOneFluxSectionVariable(varList, varIndex), SystemType)
    End Function
    ''' <summary>
    ''' Each system type has its own flag on the variable. 3D accepts either the extruded or the
    ''' surface flag. A system type not listed here falls through to False.
    ''' </summary>
    Public Shared Function CheckFluxSectionVariableSystem(ByVal aVar As FLUX_SECTION_VARIABLE, ByVal SystemType As GeneralDEF.SYSTEM_TYPE) As Boolean
        If IsNothing(aVar) Then Return False
        Select Case SystemType
            Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                If aVar.One_DX = True Then
                    Return True
                End If
            Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                If aVar.One_DY = True Then
                    Return True
                End If
            Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
                If aVar.Two_D = True Then
                    Return True
                End If
            Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
                If aVar.Plan = True Then
                    Return True
                End If
            Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
                If aVar.Axisymmetric = True Then
                    Return True
                End If
            Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                If aVar.ThreeD_Extruded = True Then
                    Return True
                End If
                If aVar.ThreeD_Surface = True Then
                    Return True
                End If
        End Select

        Return False
    End Function
    ''' <summary>
    ''' Returns the first variable with this index, or Nothing. The check methods turn Nothing into
    ''' False.
    ''' </summary>
    Public Shared Function GetOneFluxSectionVariable(ByVal varList As System.Collections.ArrayList, ByVal varIndex As Integer) As FLUX_SECTION_VARIABLE
        For i = 0 To varList.Count - 1
            If CType(varList.Item(i), FLUX_SECTION_VARIABLE).VariableIndex = varIndex Then
                Return CType(varList.Item(i), FLUX_SECTION_VARIABLE)
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' The CreateAs* flag getters return False for an unknown index.
    ''' </summary>
    Public Shared Function GetFluxVariableCreateAs3D(ByVal varList As System.Collections.ArrayList, ByVal varIndex As Integer) As Boolean
        For i = 0 To varList.Count - 1
            If CType(varList.Item(i), FLUX_SECTION_VARIABLE).VariableIndex = varIndex Then Return CType(varList.Item(i), FLUX_SECTION_VARIABLE).CreateAs3D
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns the ID of the 3D variable this one maps to. For an unknown index the input index is
    ''' returned, so the variable maps to itself.
    ''' </summary>
    Public Shared Function GetFluxVariableCreateAs3DVar(ByVal varList As System.Collections.ArrayList, ByVal varIndex As Integer) As Integer
        For i = 0 To varList.Count - 1
            If CType(varList.Item(i), FLUX_SECTION_VARIABLE).VariableIndex = varIndex Then Return CType(varList.Item(i), FLUX_SECTION_VARIABLE).CreateAs3DVarID
        Next
        Return varIndex
    End Function
    ''' <summary>
    ''' Same lookup as GetFluxVariableCreateAs3D, reading the CreateAsAxisymmetric flag; False when
    ''' absent.
    ''' </summary>
    Public Shared Function GetFluxVariableCreateAsAxisymmetric(ByVal varList As System.Collections.ArrayList, ByVal varIndex As Integer) As Boolean
        For i = 0 To varList.Count - 1
            If CType(varList.Item(i), FLUX_SECTION_VARIABLE).VariableIndex = varIndex Then Return CType(varList.Item(i), FLUX_SECTION_VARIABLE).CreateAsAxisymmetric
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns the ID of the axisymmetric variable this one maps to, or the input index itself when
    ''' it is not found.
    ''' </summary>
    Public Shared Function GetFluxVariableCreateAsAxiVar(ByVal varList As System.Collections.ArrayList, ByVal varIndex As Integer) As Integer
        For i = 0 To varList.Count - 1
            If CType(varList.Item(i), FLUX_SECTION_VARIABLE).VariableIndex = varIndex Then Return CType(varList.Item(i), FLUX_SECTION_VARIABLE).CreateAsAxiVarID
        Next
        Return varIndex
    End Function
    ''' <summary>
    ''' Reads the CreateAs2DFromAxi flag; False when the index is absent.
    ''' </summary>
    Public Shared Function GetFluxVariableCreateAs2DFromAxi(ByVal varList As System.Collections.ArrayList, ByVal varIndex As Integer) As Boolean
        For i = 0 To varList.Count - 1
            If CType(varList.Item(i), FLUX_SECTION_VARIABLE).VariableIndex = varIndex Then Return CType(varList.Item(i), FLUX_SECTION_VARIABLE).CreateAs2DFromAxi
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns the ID of the 2D variable this one maps to from axisymmetric, or the input index
    ''' itself when it is not found.
    ''' </summary>
    Public Shared Function GetFluxVariableCreateAs2DFromAxiVar(ByVal varList As System.Collections.ArrayList, ByVal varIndex As Integer) As Integer
        For i = 0 To varList.Count - 1
            If CType(varList.Item(i), FLUX_SECTION_VARIABLE).VariableIndex = varIndex Then Return CType(varList.Item(i), FLUX_SECTION_VARIABLE).CreateAs2DFromAxiVarID
        Next
        Return varIndex
    End Function
    ''' <summary>
    ''' Variables marked Total are offered only for transient problems. All other variables are
    ''' offered in any analysis.
    ''' </summary>
    Public Shared Function GetFluxVariableAvailableForTransient(ByVal aVar As FLUX_SECTION_VARIABLE, ByVal blnTransient As Boolean) As Boolean
        If IsNothing(aVar) Then Return False
        If aVar.Total = True Then
            Return blnTransient
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Looks the variable up by index and applies the solver check. An unknown index gives False.
    ''' </summary>
    Public Shared Function GetFluxVariableAvailableForSolver(ByVal varList As System.Collections.ArrayList, ByVal varIndex As Integer, ByVal theSolver As GlobalSettings.SOLVER) As Boolean
        Return GetFluxVariableAvailableForSolver(GetOneFluxSectionVariable(varList, varIndex), theSolver)
    End Function
    ''' <summary>
    ''' The GP solver is checked against the SVCore flag. Any solver not named here gives False.
    ''' </summary>
    Public Shared Function GetFluxVariableAvailableForSolver(ByVal aVar As FLUX_SECTION_VARIABLE, ByVal theSolver As GlobalSettings.SOLVER) As Boolean
        If IsNothing(aVar) Then Return False
        Select Case theSolver
            Case GlobalSettings.SOLVER.FlexPDE
                If aVar.FlexPDE = True Then
                    Return True
                End If
            Case GlobalSettings.SOLVER.GP
                If aVar.SVCore = True Then
                    Return True
                End If
            Case GlobalSettings.SOLVER.FEHM
                If aVar.Fehm = True Then
                    Return True
                End If
        End Select
        Return False
    End Function
    ''' <summary>
    ''' A variable is valid only if the current solver, the transient setting and the system type
    ''' all accept it. The checks run in that order, and the first one that fails returns False.
    ''' </summary>
    Public Shared Function IsFluxVariableValidForModel(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aVar As FLUX_SECTION_VARIABLE) As Boolean
        If IsNothing(aVar) Then Return False
        If GetFluxVariableAvailableForSolver(aVar, svDataSource.CurrentSolver) = False Then
            Return False
        End If
        If GetFluxVariableAvailableForTransient(aVar, svDataSource.TransientProblem) = False Then
            Return False
        End If
        Return CheckFluxSectionVariableSystem(aVar, svDataSource.SystemType)
    End Function

#End Region
End Class

End Namespace
