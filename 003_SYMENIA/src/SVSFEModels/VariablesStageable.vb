' Keeps two shared, fixed catalogs of stageable variables: per-soil local variables and model-wide
' global factors. The shared constructor fills both once, and they are looked up by ID (plus
' software for globals) or by name. A model's staging settings live in STAGE_VARIABLES objects,
' held in each soil's StageVariableList or in the data source's GlobalStageVariables. Each object
' keeps an ArrayList of STAGE_VALUE entries that StageValue fills on demand, taking defaults from
' Get_GlobalStageValueDefault for global variables. The Delete helpers trim those lists to the
' model's stage count, Correct_BIG discards non-positive BIG values so defaults get rebuilt, and
' the Check helpers report whether any soil has a variable included.
Imports System.Xml.Serialization


Namespace SVSFEModels

#Region "Vars to Stage"


    ''' <summary>
    ''' Used only as a container: every catalog member is Shared, so no instance state of this class
    ''' is read or written.
    ''' </summary>
    <Serializable>
    Public Class VariablesStageable
#Region "Structs"
        ''' <summary>
        ''' One local catalog entry for a soil parameter. Lookups match on variableID alone and
        ''' return the first hit, so IDs must stay unique within the local catalog.
        ''' </summary>
        <Serializable>
        Public Structure VARIABLE_STAGEABLE_LOCAL
            Public variableID As Integer
            Public softwareID As GlobalSettings.SYMENIA_SOFTWARE
            Public variableName As String
            Public description As String
            Public available As Boolean 'available and stageable (fully implemented), not all SWCC parameters will be available in StageVariableList
            Public UnitType As String 'The variables unittype
            Public ForSWCC As Boolean 'wether s particular Variabel is used for certain SWCC methods
            ''' <summary>
            ''' None for entries whose ForSWCC is False; otherwise the SWCC method the parameter
            ''' belongs to.
            ''' </summary>
            Public SWCCMethod As Materials.SVFlux.SWCC.SWCC_METHOD
        End Structure
        ''' <summary>
        ''' One global catalog entry. It is identified by the pair of variableID and softwareID,
        ''' because IDs 2 and 3 repeat for several softwares.
        ''' </summary>
        <Serializable>
        Public Structure VARIABLE_STAGEABLE_GLOBAL
            Public variableID As Integer
            Public softwareID As GlobalSettings.SYMENIA_SOFTWARE
            Public variableName As String
            Public description As String
        End Structure
        <Serializable>
        Public Enum DISTRIBUTION_METHOD As Integer
            point_3 = 1
            point_5 = 2
            monte_carlo = 3
            log_normal = 4
            triangular = 5
            uniform = 6
            exponential = 7
            Beta = 8
            Gamma = 9
            poisson = 10
        End Enum
        ''' <summary>
        ''' One staged value keyed by stage number. Its position in stageValueList does not have to
        ''' match the stage number.
        ''' </summary>
        <Serializable>
        Public Structure STAGE_VALUE
            Public stage As Integer
            Public value As Double
        End Structure
        ''' <summary>
        ''' A class rather than a structure, so an instance fetched from an ArrayList is the stored
        ''' object itself and calls on it change the list's entry.
        ''' </summary>
        <Serializable>
        Public Class STAGE_VARIABLES
            Public softwareID As GlobalSettings.SYMENIA_SOFTWARE
            Public variableID As Integer
            Public include As Boolean
            Public method As DISTRIBUTION_METHOD = DISTRIBUTION_METHOD.point_3
            Public start As Double
            Public increment As Double
            Public [end] As Double
            Public mean As Double
            Public SDeviation As Double
            Public seed As Double
            Public argA As Double
            Public argB As Double
            Public argC As Double
            ''' <summary>
            ''' Because the ArrayList is untyped, these attributes let XmlSerializer write each
            ''' entry as a StageValue element and read it back as STAGE_VALUE.
            ''' </summary>
            <XmlArray("StageValues")>
            <XmlArrayItem("StageValue", GetType(STAGE_VALUE))>
            Public stageValueList As ArrayList ' the values that are destined for Each Stage
            ''' <summary>
            ''' Returns the value stored for intStage, or creates, stores and returns a default when
            ''' no entry has that stage. The default is the global value for the model's STAGES
            ''' count when blnGlobal is True, else 0. svDataSource is only read on the global path,
            ''' so it must be supplied whenever blnGlobal is True. Example: a global SVFLUX variable
            ''' asked for stage 2 of 3 on an empty list gets 1000 and keeps it.
            ''' </summary>
            Public Function StageValue(ByVal intStage As Integer, Optional blnGlobal As Boolean = False, Optional svDataSource As SYMENIAFrontEndModelSource = Nothing) As Double
                Dim stageVal As New STAGE_VALUE
                ' The list can be Nothing on a new or deserialized instance, so it is created
                ' before it is searched.
                If IsNothing(stageValueList) Then
                    stageValueList = New ArrayList()
                End If
                For i = 0 To stageValueList.Count - 1
                    ' Unboxing the structure yields a copy; changing stageVal would not alter the
                    ' list entry.
                    stageVal = stageValueList(i)
                    If stageVal.stage = intStage Then
                        Return stageVal.value
                    End If
                Next
                ' Assigning Nothing to a structure resets every field to its default, dropping the
                ' copy left over from the last loop pass.
                stageVal = Nothing
                stageVal.stage = intStage
                If blnGlobal Then
                    stageVal.value = Get_GlobalStageValueDefault(softwareID, svDataSource, svDataSource.GlobalModelSettings.SelectData.STAGES, intStage)
                Else
                    stageVal.value = 0
                End If
                ' New entries go to the end, so list order follows the order in which stages were
                ' first requested, not stage number.
                stageValueList.Add(stageVal)
                Return stageVal.value
            End Function
            ''' <summary>
            ''' Keeps only the first STAGES entries by position and removes the rest. Which stages
            ''' survive therefore depends on the order StageValue added them. Example: STAGES 3 with
            ''' 5 entries removes indices 3 and 4, while STAGES 3 with 2 entries removes nothing.
            ''' stageValueList must not be Nothing here.
            ''' </summary>
            Public Sub DeleteStageValues(ByVal svDataSource As SYMENIAFrontEndModelSource)
                ' Both checks keep RemoveRange away from a negative start index or a negative
                ' count, either of which it rejects with an exception.
                If svDataSource.GlobalModelSettings.SelectData.STAGES >= 0 AndAlso (stageValueList.Count - svDataSource.GlobalModelSettings.SelectData.STAGES) >= 0 Then
                    stageValueList.RemoveRange(svDataSource.GlobalModelSettings.SelectData.STAGES, stageValueList.Count - svDataSource.GlobalModelSettings.SelectData.STAGES)
                End If
            End Sub
        End Class
#End Region
#Region "Variables"
        ''' <summary>
        ''' Excluded from XML so the catalogs are never written into a model file; the shared
        ''' constructor rebuilds them instead.
        ''' </summary>
        <XmlIgnore>
        Public Shared ReadOnly Property LocalVariableStageableList As ArrayList
            Get
                Return _LocalVariableStageableList
            End Get
        End Property
        <XmlIgnore>
        Public Shared ReadOnly Property GlobalVariableStageableList As ArrayList
            Get
                Return _GlobalVariableStageableList
            End Get
        End Property
        ''' <summary>
        ''' Filled only by the shared constructor and exposed read-only. The ArrayList itself stays
        ''' modifiable by any holder of the reference.
        ''' </summary>
        Private Shared _LocalVariableStageableList As ArrayList
        Private Shared _GlobalVariableStageableList As ArrayList
#End Region
#Region "Constructors"
        ''' <summary>
        ''' Runs once, before any shared member is first used. The lists must exist before the Add
        ''' calls append to them. The global catalog ends with 9 entries: ID 1 for SVFLUX only, and
        ''' IDs 2 and 3 for each of SVFLUX, SVHEAT, SVAIRFLOW and CHEMFLUX.
        ''' </summary>
        Shared Sub New()
            _LocalVariableStageableList = New ArrayList
            _GlobalVariableStageableList = New ArrayList
            AddLocalVariables()
            AddGlobalVariables(1, GlobalSettings.SYMENIA_SOFTWARE.SVFLUX)
            AddGlobalVariables(2, GlobalSettings.SYMENIA_SOFTWARE.SVFLUX)
            AddGlobalVariables(3, GlobalSettings.SYMENIA_SOFTWARE.SVFLUX)
            AddGlobalVariables(2, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT)
            AddGlobalVariables(3, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT)
            AddGlobalVariables(2, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW)
            AddGlobalVariables(3, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW)
            AddGlobalVariables(2, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX)
            AddGlobalVariables(3, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX)
        End Sub
#End Region
#Region "FrontEndModel Stageables"
        ''' <summary>
        ''' Fills the name and description key for one ID and software pair and appends the entry.
        ''' ID 1 takes any software. IDs 2 and 3 are added only for the four softwares named below;
        ''' SVSOLID, other softwares and other IDs add nothing.
        ''' </summary>
        Private Shared Sub AddGlobalVariables(ByVal vid As Integer, ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE)
            Dim varGlobal As New VARIABLE_STAGEABLE_GLOBAL
            varGlobal.variableID = vid
            varGlobal.softwareID = softwareID
            Select Case varGlobal.variableID
                Case 1
                    varGlobal.variableName = "BIG"
                    varGlobal.description = "TR_ReviewByPressureExternalBoundaryFactor"
                Case 2
                    Select Case softwareID
                        Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                            Exit Sub
                        Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                            varGlobal.variableName = "BIG_TUNNEL"
                            varGlobal.description = "TR_ReviewTunnelFactor"
                        Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                            varGlobal.variableName = "BIG_TUNNEL_SVHeat"
                            varGlobal.description = "TR_TemperatureTunnelFactor"
                        Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                            varGlobal.variableName = "BIG_TUNNEL_SVAirFlow"
                            varGlobal.description = "TR_AirPressureTunnelFactor"
                        Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                            varGlobal.variableName = "BIG_TUNNEL_ChemFlux"
                            varGlobal.description = "TR_ConcentrationTunnelFactor"
                        Case Else
                            Exit Sub
                    End Select
                Case 3
                    Select Case softwareID
                        Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                            Exit Sub
                        Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                            varGlobal.variableName = "BIG_WELL"
                            varGlobal.description = "TR_ReviewWellFactor"
                        Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                            varGlobal.variableName = "BIG_WELL_SVHeat"
                            varGlobal.description = "TR_TemperatureWellFactor"
                        Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                            varGlobal.variableName = "BIG_WELL_AirFlow"
                            varGlobal.description = "TR_AirPressureWellFactor"
                        Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                            varGlobal.variableName = "BIG_WELL_ChemFlux"
                            varGlobal.description = "TR_ConcentrationWellFactor"
                        Case Else
                            Exit Sub
                    End Select
                Case Else
                    Exit Sub
            End Select
            ' Reached only when a case above set a name; every other path leaves through Exit Sub.
            _GlobalVariableStageableList.Add(varGlobal)
        End Sub
        ''' <summary>
        ''' Searches for a match on both software and ID. On a miss, Return Nothing yields a default
        ''' structure with variableID 0 and no name, which callers can tell apart because catalog
        ''' IDs start at 1.
        ''' </summary>
        Public Shared Function GetOneGlobalVariable(variableID As Integer, softwareID As GlobalSettings.SYMENIA_SOFTWARE) As VARIABLE_STAGEABLE_GLOBAL
            Dim oneGlobalVariable As VARIABLE_STAGEABLE_GLOBAL
            For i = 0 To _GlobalVariableStageableList.Count - 1
                oneGlobalVariable = _GlobalVariableStageableList(i)
                If oneGlobalVariable.softwareID = softwareID AndAlso oneGlobalVariable.variableID = variableID Then
                    Return oneGlobalVariable
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Trims every global variable's stage values to the current stage count. Unlike
        ''' Delete_StageValues, it leaves each include flag unchanged. Returns True in every case,
        ''' including when there are no global variables.
        ''' </summary>
        Public Shared Function Delete_GlobalStageValues(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            If IsNothing(svDataSource.GlobalStageVariables) Then Return True
            Dim aStageVariable As STAGE_VARIABLES
            For i = 0 To svDataSource.GlobalStageVariables.Count - 1
                aStageVariable = svDataSource.GlobalStageVariables(i)
                aStageVariable.DeleteStageValues(svDataSource)
                svDataSource.GlobalStageVariables(i) = aStageVariable
            Next
            Return True
        End Function
        ''' <summary>
        ''' Starts from the generic table value and, for SVHEAT only, rescales it by the model's
        ''' default tunnel heat performance. Other softwares get the table value unchanged.
        ''' </summary>
        Public Shared Function Get_GlobalStageValueDefault(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal intTotalStages As Integer, ByVal intStage As Integer) As Double
            Dim dblResult As Double = Get_GlobalStageValueDefault(intTotalStages, intStage)
            If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                Dim dblDefaultTunnelHeatPerformance As Double = SVHeat.HeatModelSettings.DefaultTunnelHeatPerformance(svDataSource)
                ' Example: stage 1 of 2 gives 1000 × P / 1000 = P, and the last stage's 10000
                ' becomes 10 × P, where P is the default performance.
                dblResult = dblResult * dblDefaultTunnelHeatPerformance / 1000
            End If
            Return dblResult
        End Function
        ''' <summary>
        ''' For 2 to 5 stages, the last stage gets 10000 and each earlier stage a tenth of the next.
        ''' With 4 stages the values are 10, 100, 1000 and 10000. A single stage gets 1000. With
        ''' more than 5 stages, stages 1 to 4 get 1, 10, 100 and 1000, and every later stage gets
        ''' 10000. Stage numbers of 0 or below also fall to 10000.
        ''' </summary>
        Public Shared Function Get_GlobalStageValueDefault(ByVal intTotalStages As Integer, ByVal intStage As Integer) As Double
            Select Case intStage
                Case 1
                    If intTotalStages = 1 Then
                        Return 1000
                    ElseIf intTotalStages = 2 Then
                        Return 1000
                    ElseIf intTotalStages = 3 Then
                        Return 100
                    ElseIf intTotalStages = 4 Then
                        Return 10
                    Else
                        Return 1
                    End If
                Case 2
                    If intTotalStages = 2 Then
                        Return 10000
                    ElseIf intTotalStages = 3 Then
                        Return 1000
                    ElseIf intTotalStages = 4 Then
                        Return 100
                    Else
                        Return 10
                    End If
                Case 3
                    If intTotalStages = 3 Then
                        Return 10000
                    ElseIf intTotalStages = 4 Then
                        Return 1000
                    Else
                        Return 100
                    End If
                Case 4
                    If intTotalStages = 4 Then
                        Return 10000
                    Else
                        Return 1000
                    End If
                Case Else
                    Return 10000
            End Select
        End Function
        ''' <summary>
        ''' Looks for BIG (ID 1) global stage values that are zero or negative, and clears the first
        ''' list found with one. Returns True when it cleared a list, False otherwise.
        ''' </summary>
        Public Shared Function Correct_BIG(ByRef svDataSource As SYMENIAFrontEndModelSource) As Boolean
            If Not IsNothing(svDataSource.GlobalStageVariables) AndAlso svDataSource.GlobalStageVariables.Count > 0 Then
                Dim aStageVariable As STAGE_VARIABLES = Nothing
                Dim blnErrorFound As Boolean = False
                For i = 0 To svDataSource.GlobalStageVariables.Count - 1
                    aStageVariable = svDataSource.GlobalStageVariables(i)
                    ' Only ID 1 entries are examined, and softwareID is not compared; the catalog
                    ' registers ID 1 for SVFLUX only.
                    If aStageVariable.variableID = 1 AndAlso Not IsNothing(aStageVariable.stageValueList) AndAlso aStageVariable.stageValueList.Count > 0 Then
                        For j = 0 To aStageVariable.stageValueList.Count - 1
                            Dim aStageValue As STAGE_VALUE = aStageVariable.stageValueList(j)
                            If aStageValue.value <= 0 Then
                                blnErrorFound = True
                                Exit For
                            End If
                        Next
                    End If
                    ' Tested after each variable, so the method returns on the first offending
                    ' list; any later ones stay as they are.
                    If blnErrorFound Then
                        ' With the list empty, the next StageValue call with blnGlobal True
                        ' rebuilds each stage from the default table.
                        aStageVariable.stageValueList.Clear()
                        svDataSource.GlobalStageVariables(i) = aStageVariable
                        Return True
                    End If
                Next
            End If
            Return False
        End Function
#End Region
#Region "Material Stagable Variables Handler"
        'localStorageVariables
        Private Shared Sub AddLocalVariables()
            ' Builds 28 entries, all SVFLUX, with IDs 1 to 11, 49 to 58 and 64 to 70. One
            ' structure is reused throughout. Add stores a boxed copy, so later edits don't reach
            ' earlier entries. Fields that are not reassigned carry over, however, so SWCCMethod
            ' set here stays None through ID 3 until ID 4 sets it.
            Dim varLocal As New VARIABLE_STAGEABLE_LOCAL
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.None
            varLocal.variableID = 1
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "ksat"
            varLocal.description = "Saturated Hydraulic Conductivity"
            varLocal.available = True
            varLocal.UnitType = "hc"
            varLocal.ForSWCC = False
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 2
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "Mcampbell p"
            varLocal.description = "Modified Campbell p"
            varLocal.available = True
            varLocal.UnitType = "none"
            varLocal.ForSWCC = False
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 3
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "Leong p"
            varLocal.description = "Leong and Rahardjo p"
            varLocal.available = True
            varLocal.UnitType = "none"
            varLocal.ForSWCC = False
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 4
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "af"
            varLocal.description = "Peltatra and Xing a"
            varLocal.available = True
            varLocal.UnitType = "stress"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 5
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "nf"
            varLocal.description = "Peltatra and Xing n"
            varLocal.available = True
            varLocal.UnitType = "none"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 6
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "avg"
            varLocal.description = "van Genuchten a"
            varLocal.available = True
            varLocal.UnitType = "inversestress"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 7
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "nvg"
            varLocal.description = "van Genuchten n"
            varLocal.available = True
            varLocal.UnitType = "none"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 8
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "am"
            varLocal.description = "van Genuchten and Mualem a"
            varLocal.available = True
            varLocal.UnitType = "inversestress"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 9
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "nm"
            varLocal.description = "van Genuchten and Mualem n"
            varLocal.available = True
            varLocal.UnitType = "none"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 10
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "ag"
            varLocal.description = "Gardner a"
            varLocal.available = True
            varLocal.UnitType = "inversestress"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.Gardner
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 11
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "ng"
            varLocal.description = "Gardner n"
            varLocal.available = True
            varLocal.UnitType = "none"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.Gardner
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 49
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "ac"
            varLocal.description = "Brooks and Corey a"
            varLocal.available = True
            varLocal.UnitType = "stress"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 50
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "nc"
            varLocal.description = "Brooks and Corey n"
            varLocal.available = True
            varLocal.UnitType = "none"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.BrooksAndCorey
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 51
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            ' IDs 51 to 54 are catalogued as unavailable and have empty descriptions.
            varLocal.variableName = "Yb"
            varLocal.description = ""
            varLocal.available = False
            varLocal.UnitType = "stress"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.GitiranaAndPeltatra
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 52
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "Yres"
            varLocal.description = ""
            varLocal.available = False
            varLocal.UnitType = "stress"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.GitiranaAndPeltatra
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 53
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "Sres"
            varLocal.description = ""
            varLocal.available = False
            varLocal.UnitType = "none"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.GitiranaAndPeltatra
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 54
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "agg"
            varLocal.description = ""
            varLocal.available = False
            varLocal.UnitType = "none"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.GitiranaAndPeltatra
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 55
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "AEVf2p"
            varLocal.description = "Peltatra 2-Point - Air-Entry Suction"
            varLocal.available = True
            varLocal.UnitType = "stress"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.Peltatra2PointMethod
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 56
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "AEVSatf2p"
            varLocal.description = "Peltatra 2-Point - Air-Entry Saturation"
            varLocal.available = True
            varLocal.UnitType = "%"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.Peltatra2PointMethod
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 57
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "Satresf2p"
            varLocal.description = "Peltatra 2-Point - Residual Saturation"
            varLocal.available = True
            varLocal.UnitType = "%"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.Peltatra2PointMethod
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 58
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "Sucresf2p"
            varLocal.description = "Peltatra 2-Point - Residual Suction"
            varLocal.available = True
            varLocal.UnitType = "stress"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.Peltatra2PointMethod
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 64
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "afb"
            varLocal.description = "Peltatra Bimodal - afb"
            varLocal.available = True
            varLocal.UnitType = "stress"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 65
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "nfb"
            varLocal.description = "Peltatra Bimodal - nfb"
            varLocal.available = True
            varLocal.UnitType = "none"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 66
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "mfb"
            varLocal.description = "Peltatra Bimodal - mfb"
            varLocal.available = True
            varLocal.UnitType = "none"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 67
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "jfb"
            varLocal.description = "Peltatra Bimodal - jfb"
            varLocal.available = True
            varLocal.UnitType = "pressure"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 68
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "kfb"
            varLocal.description = "Peltatra Bimodal - kfb"
            varLocal.available = True
            varLocal.UnitType = "none"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 69
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "lfb"
            varLocal.description = "Peltatra Bimodal - lfb"
            varLocal.available = True
            varLocal.UnitType = "none"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal
            _LocalVariableStageableList.Add(varLocal)
            varLocal.variableID = 70
            varLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
            varLocal.variableName = "s"
            varLocal.description = "Peltatra Bimodal - Split"
            varLocal.available = True
            varLocal.UnitType = "none"
            varLocal.ForSWCC = True
            varLocal.SWCCMethod = Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal
            _LocalVariableStageableList.Add(varLocal)
        End Sub
        ''' <summary>
        ''' Matches on ID only, ignoring software. On a miss, Return Nothing gives a default entry
        ''' with variableID 0 and no name.
        ''' </summary>
        Public Shared Function GetOneLocalVariable(variableID As Integer) As VARIABLE_STAGEABLE_LOCAL
            Dim oneLocalVariable As VARIABLE_STAGEABLE_LOCAL
            For i = 0 To _LocalVariableStageableList.Count - 1
                oneLocalVariable = _LocalVariableStageableList(i)
                If oneLocalVariable.variableID = variableID Then
                    Return oneLocalVariable
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' An empty string comes back both for an unknown ID and for IDs 51 to 54, so it does not
        ''' prove the ID is missing.
        ''' </summary>
        Public Shared Function GetOneLocalVariableDescription(variableID As Integer) As String
            Dim oneLocalVariable As VARIABLE_STAGEABLE_LOCAL
            For i = 0 To _LocalVariableStageableList.Count - 1
                oneLocalVariable = _LocalVariableStageableList(i)
                If oneLocalVariable.variableID = variableID Then
                    Return oneLocalVariable.description
                End If
            Next
            Return ""
        End Function
        ''' <summary>
        ''' False covers unknown IDs as well as IDs 1 to 3, whose ForSWCC is False.
        ''' </summary>
        Public Shared Function GetOneLocalVariableSWCC(variableID As Integer) As Boolean
            Dim oneLocalVariable As VARIABLE_STAGEABLE_LOCAL
            For i = 0 To _LocalVariableStageableList.Count - 1
                oneLocalVariable = _LocalVariableStageableList(i)
                If oneLocalVariable.variableID = variableID Then
                    Return oneLocalVariable.ForSWCC
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Compares names case-insensitively through ToLower, so "KSAT" finds ID 1. strVar must not
        ''' be Nothing. -1 signals no match, since every catalog ID is positive.
        ''' </summary>
        Public Shared Function GetVariableID(strVar As String) As Integer
            Dim oneLocalVariable As VARIABLE_STAGEABLE_LOCAL
            For i = 0 To _LocalVariableStageableList.Count - 1
                oneLocalVariable = _LocalVariableStageableList(i)
                If oneLocalVariable.variableName.ToLower = strVar.ToLower Then
                    Return oneLocalVariable.variableID
                End If
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Returns the entry's unit tag, such as "stress" or "%", or an empty string for an unknown
        ''' ID.
        ''' </summary>
        Public Shared Function GetLocalUnitType(variableID As Integer) As String
            Dim oneLocalVariable As VARIABLE_STAGEABLE_LOCAL
            For i = 0 To _LocalVariableStageableList.Count - 1
                oneLocalVariable = _LocalVariableStageableList(i)
                If oneLocalVariable.variableID = variableID Then
                    Return oneLocalVariable.UnitType
                End If
            Next
            Return ""
        End Function
        ''' <summary>
        ''' Trims each soil's stage values to the current stage count and sets include to False.
        ''' Afterwards Check_AnyStagedVars returns False until a variable is included again. Every
        ''' soil's StageVariableList must be non-Nothing.
        ''' </summary>
        Public Shared Function Delete_StageValues(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            For i = 0 To svDataSource.SoilInfoList.Count - 1
                Dim aSoil As Materials.OneSoil = svDataSource.SoilInfoList(i)
                For j = 0 To aSoil.StageVariableList.Count - 1
                    Dim aStageVariable As STAGE_VARIABLES = aSoil.StageVariableList(j)
                    aStageVariable.DeleteStageValues(svDataSource)
                    aStageVariable.include = False
                    aSoil.StageVariableList(j) = aStageVariable
                Next
            Next
            Return True
        End Function

        ''' <summary>
        ''' Whether a variable is passed to GetStageVar depends on the model. Its software must be
        ''' in ModelProcessDetailsList, or it must be an SVFLUX variable in a model that has
        ''' EvneRa. Always returns True.
        ''' </summary>
        Public Shared Function AddStageVariables(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As Materials.OneSoil) As Boolean
            ' Created first so that a soil without stage variables still has a list when
            ' GetStageVar runs.
            If IsNothing(aSoil.StageVariableList) Then
                aSoil.StageVariableList = New System.Collections.ArrayList
            End If
            Dim vLocal As VARIABLE_STAGEABLE_LOCAL
            For i = 0 To LocalVariableStageableList.Count - 1
                vLocal = LocalVariableStageableList(i)
                If svDataSource.ModelProcessDetailsList.Contains(vLocal.softwareID) OrElse (svDataSource.HasEvneRa AndAlso vLocal.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) Then
                    ' The value GetStageVar returns is not used here.
                    aSoil.GetStageVar(svDataSource.CurrentSolver, vLocal.variableID)
                End If
            Next
            Return True
        End Function
        ''' <summary>
        ''' Returns True on the first entry whose include flag is set. The cast requires every list
        ''' entry to be a STAGE_VARIABLES; a Nothing or empty list gives False.
        ''' </summary>
        Public Shared Function Check_StagingChoosen(ByVal aSoil As Materials.OneSoil) As Boolean
            If Not IsNothing(aSoil.StageVariableList) AndAlso aSoil.StageVariableList.Count > 0 Then
                For i = 0 To aSoil.StageVariableList.Count - 1
                    If CType(aSoil.StageVariableList(i), STAGE_VARIABLES).include Then Return True
                Next
            End If
            Return False
        End Function
        ''' <summary>
        ''' True if any soil in SoilInfoList has at least one included stage variable. SoilInfoList
        ''' must not be Nothing.
        ''' </summary>
        Public Shared Function Check_AnyStagedVars(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            For i = 0 To svDataSource.SoilInfoList.Count - 1
                If Check_StagingChoosen(svDataSource.SoilInfoList(i)) Then
                    Return True
                End If
            Next
            Return False
        End Function
#End Region
    End Class

#End Region

End Namespace
